' Runs the music-world window in two states. The first is a room browser, where a tree of zones
' and a grid of rooms are filled from IXRAVELNet.MusicWorld.RoomInfo. The second is an in-room
' chat view with a member tree and a send box. Server requests are fire-and-poll: a click records
' a request time, clears a receive flag and enables a timer, and each Tick either consumes the
' reply once the flag is set or resends until more than 10 seconds have passed. Room-management
' menu actions build byte packets of room ID plus length-prefixed encrypted member IDs for
' SendToServer, and chat text goes out as RTF, directly or batched through a proxy.
Imports IXRAVEL.modMain
Imports IXRAVEL.clsNet

Public Class frmMusicWorld
    ''' <summary>
    ''' Rebuilt on each click of btnSendKeyType, so its items reflect the current send-key setting
    ''' every time it is shown.
    ''' </summary>
    Private cmsSendKeyType As New ContextMenuStrip
    ''' <summary>
    ''' cmsRoomInfo, cmsUserInfo, rtxtListMenu and rtxtSendMenu are attached in Load and cleared and
    ''' refilled in their Opening handlers, so enabled and checked states match the selection at the
    ''' moment a menu opens.
    ''' </summary>
    Private cmsRoomInfo As New ContextMenuStrip
    Private cmsUserInfo As New ContextMenuStrip
    Private rtxtListMenu As New ContextMenuStrip
    Private rtxtSendMenu As New ContextMenuStrip
    ''' <summary>
    ''' Set by rtxtSend_KeyDown when an Enter keystroke sent the message; rtxtSend_KeyUp then clears
    ''' the box and resets it, which removes the line break the keystroke typed after the send.
    ''' </summary>
    Private bolClearRtxtSendEnterKey As Boolean
    ''' <summary>
    ''' True only while Load fills the font combo boxes; both SelectedIndexChanged handlers do
    ''' nothing while it is set.
    ''' </summary>
    Private bolFormLoad As Boolean

    ''' <summary>
    ''' Lock icon shown in the grid's lock column for rooms whose RoomInfo entry has LockRoom set.
    ''' </summary>
    Private imgLockRoom As Image = Image.FromStream(GetEmbeddedResource("IXRAVEL.LockRoom.png"))
    ''' <summary>
    ''' A blank 16x16 bitmap used for unlocked rooms, so the cell still holds an image of the same
    ''' size but shows nothing.
    ''' </summary>
    Private imgUnLockRoom As Image = New Bitmap(16, 16)

    ''' <summary>
    ''' The node last highlighted by NodeMouseHover, returned to white when the pointer moves to
    ''' another node.
    ''' </summary>
    Private tViewUserInfoMousePreNode As TreeNode

    ''' <summary>
    ''' Flashes the root node's text after load; a System.Timers.Timer with no SynchronizingObject,
    ''' as here, raises Elapsed on a thread-pool thread, which is why its handler changes the text
    ''' through SetControlProperty.
    ''' </summary>
    Friend WithEvents timeRefreshtviewRoomInfo As New System.Timers.Timer

    ''' <summary>
    ''' Rebuilds the toolbar each time the form is activated: only the hide button while the room
    ''' list is visible, otherwise hide and exit-room buttons plus a fresh member tree. Items are
    ''' cleared first so repeated activation never duplicates buttons.
    ''' </summary>
    Private Sub frmMusicWorld_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If Me.gbxRoomInfo.Visible Then
            tsTop.Items.Clear()
            tsTop.Items.Add("隐藏音乐世界", Nothing, AddressOf HideMusicWorld)
            tsTop.Items(0).Name = "HideMusicWorld"
            tspTop.Join(tsTop)
        Else
            tsTop.Items.Clear()
            tsTop.Items.Add("隐藏音乐世界", Nothing, AddressOf HideMusicWorld)
            tsTop.Items(0).Name = "HideMusicWorld"
            tspTop.Join(tsTop)

            tsTop.Items.Add("退出房间", Nothing, AddressOf ExitRoom)
            tsTop.Items(1).Name = "ExitRoom"
            tspTop.Join(tsTop)
            RefreshUserInfo()
        End If

    End Sub

    Private Sub frmMusicWorld_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer
        Dim rootNode As TreeNode

        ' Guards the font combo handlers so that filling the lists below does not change
        ' rtxtSend's font or assign preferences.
        bolFormLoad = True

        ' Both panels share the same full-form rectangle; only Visible decides which one the user
        ' sees, and timerRequestLoginRoom_Tick flips them after a room login.
        With Me.gbxRoomInfo
            .Top = 0
            .Left = 0
            .Width = Me.Width
            .Height = Me.Height
            .Visible = True
        End With
        With Me.gbxInRoom
            .Top = 0
            .Left = 0
            .Width = Me.Width
            .Height = Me.Height
        End With

        Me.tviewRoomInfo.Width = 240
        ' Height 0 starts the font bar hidden; ShowOrHideFontBar toggles it between 0 and 28, with
        ' tslFont.Tag recording the state.
        Me.panelFont.Height = 0


        AddHandler cmsRoomInfo.Opening, AddressOf cmsRoomInfo_Opening
        Me.dgvRoomInfo.ContextMenuStrip = cmsRoomInfo
        ' Calling the Opening handler once builds the menu items up front, and each later opening
        ' rebuilds them. rtxtSendMenu below is only attached and is first built when it opens.
        cmsRoomInfo_Opening(cmsRoomInfo, New System.ComponentModel.CancelEventArgs)

        AddHandler cmsUserInfo.Opening, AddressOf cmsUserInfo_Opening
        Me.tViewUserInfo.ContextMenuStrip = cmsUserInfo
        cmsUserInfo_Opening(cmsUserInfo, New System.ComponentModel.CancelEventArgs)

        AddHandler rtxtListMenu.Opening, AddressOf rtxtListMenu_Opening
        Me.rtxtList.ContextMenuStrip = rtxtListMenu
        rtxtListMenu_Opening(rtxtListMenu, New System.ComponentModel.CancelEventArgs)

        AddHandler rtxtSendMenu.Opening, AddressOf rtxtSendMenu_Opening
        Me.rtxtSend.ContextMenuStrip = rtxtSendMenu

        tviewRoomInfo.Nodes.Clear()
        tviewRoomInfo.ShowRootLines = False
        rootNode = New TreeNode
        ' The root's tag "0;0;0" uses the class;zone;room key format that every room tree node
        ' carries; double-clicking it sends this key to RequestRoomInfo.
        rootNode = Me.tviewRoomInfo.Nodes.Add("YOPOYA音乐世界")
        rootNode.ImageIndex = 0
        rootNode.Tag = "0;0;0"

        ' Nine text changes at 500 ms, then a tenth tick stops the timer, about five seconds after
        ' Start.
        timeRefreshtviewRoomInfo.Interval = 500
        timeRefreshtviewRoomInfo.Start()

        ' Grid columns must exist before EnumRoom binds a DataTable, and the image list must exist
        ' before RefreshUserInfo assigns image keys.
        DrawRoomInfo()
        CreattViewUserInfoImageList()

        tViewUserInfo.ShowLines = False
        tViewUserInfo.ShowPlusMinus = False
        tViewUserInfo.ShowRootLines = False
        tViewUserInfo.ShowNodeToolTips = True

        ' Names are copied in FontFamily.Families order and then added to the combo in reverse, so
        ' the last family is listed first.
        Dim arrstrFamilies(FontFamily.Families.Length - 1) As String

        For Each family As FontFamily In FontFamily.Families
            arrstrFamilies(i) = family.Name
            i += 1
        Next

        For i = arrstrFamilies.Length - 1 To 0 Step -1
            Me.cbxFontName.Items.Add(arrstrFamilies(i))
        Next

        ' Sizes 8 to 22 give 15 choices; cbxFontSize_SelectedIndexChanged turns the chosen item
        ' back into a Single.
        For i = 8 To 22
            Me.cbxFontSize.Items.Add(i)
        Next

        bolFormLoad = False
    End Sub

    ''' <summary>
    ''' Rebuilt each time the menu opens; copy is disabled when nothing is selected, while
    ''' select-all and clear are offered regardless.
    ''' </summary>
    Private Sub rtxtListMenu_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        rtxtListMenu.Items.Clear()

        Dim Copy = New ToolStripMenuItem("复制", Nothing, AddressOf rtxtListCopyMenu)
        rtxtListMenu.Items.Add(Copy)
        ' Index Count - 1 is the item just added, the copy entry.
        If Me.rtxtList.SelectionLength = 0 Then
            Me.rtxtListMenu.Items(Me.rtxtListMenu.Items.Count - 1).Enabled = False
        End If

        Dim SelectAll = New ToolStripMenuItem("全部选择", Nothing, AddressOf rtxtListSelectAllMenu)
        rtxtListMenu.Items.Add(SelectAll)

        ' A "-" text makes ToolStrip add a separator rather than a button.
        rtxtListMenu.Items.Add("-")

        Dim Clear = New ToolStripMenuItem("清屏", Nothing, AddressOf rtxtListClearMenu)
        rtxtListMenu.Items.Add(Clear)
    End Sub

    Private Sub rtxtListCopyMenu()
        rtxtList.Copy()
    End Sub

    Private Sub rtxtListSelectAllMenu()
        rtxtList.SelectAll()
    End Sub
    Private Sub rtxtListClearMenu()
        rtxtList.Clear()
    End Sub

    ''' <summary>
    ''' Cut and copy need a selection in rtxtSend; paste and select-all stay enabled, and the font
    ''' entry shows or hides the font bar.
    ''' </summary>
    Private Sub rtxtSendMenu_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        rtxtSendMenu.Items.Clear()

        Dim Cut = New ToolStripMenuItem("剪切", Nothing, AddressOf rtxtSendCutMenu)
        rtxtSendMenu.Items.Add(Cut)
        If Me.rtxtSend.SelectionLength = 0 Then
            Me.rtxtSendMenu.Items(Me.rtxtSendMenu.Items.Count - 1).Enabled = False
        End If

        Dim Copy = New ToolStripMenuItem("复制", Nothing, AddressOf rtxtSendCopyMenu)
        rtxtSendMenu.Items.Add(Copy)
        If Me.rtxtSend.SelectionLength = 0 Then
            Me.rtxtSendMenu.Items(Me.rtxtSendMenu.Items.Count - 1).Enabled = False
        End If

        Dim Paste = New ToolStripMenuItem("粘贴", Nothing, AddressOf rtxtSendPasteMenu)
        rtxtSendMenu.Items.Add(Paste)

        Dim SelectAll = New ToolStripMenuItem("全部选择", Nothing, AddressOf rtxtSendSelectAllMenu)
        rtxtSendMenu.Items.Add(SelectAll)

        rtxtSendMenu.Items.Add("-")

        Dim Font = New ToolStripMenuItem("字体", Nothing, AddressOf rtxtSendFontMenu)
        rtxtSendMenu.Items.Add(Font)
    End Sub
    Private Sub rtxtSendCutMenu()
        rtxtSend.Cut()
    End Sub
    Private Sub rtxtSendCopyMenu()
        rtxtSend.Copy()
    End Sub
    Private Sub rtxtSendPasteMenu()
        rtxtSend.Paste()
    End Sub
    Private Sub rtxtSendSelectAllMenu()
        rtxtSend.SelectAll()
    End Sub
    Private Sub rtxtSendFontMenu()
        ShowOrHideFontBar()
    End Sub

    ''' <summary>
    ''' Creates the grid's columns once by hand. Each DataPropertyName equals a column name of the
    ''' DataTable that EnumRoom builds, which is how the bound data lands in these preset columns.
    ''' The hidden RoomID column carries the key used by EnterRoom, RoomAttribute and
    ''' CellFormatting.
    ''' </summary>
    Private Sub DrawRoomInfo()
        Dim dgvCol As DataGridViewImageColumn

        With dgvRoomInfo
            .BackgroundColor = Color.White
            .BorderStyle = BorderStyle.Fixed3D
            .RowHeadersVisible = False
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .MultiSelect = False
            .AllowUserToResizeColumns = False
            .AllowUserToResizeRows = False

            .Columns.Add("RoomID", "房间ID")
            .Columns("RoomID").DataPropertyName = "RoomID"
            .Columns("RoomID").Visible = False

            ' The lock column is an image column; its bound value is replaced in
            ' dgvRoomInfo_CellFormatting by imgLockRoom or imgUnLockRoom.
            dgvCol = New DataGridViewImageColumn()
            .Columns.Add(dgvCol)
            dgvCol.HeaderText = "锁"
            dgvCol.Name = "imgLockRoom"
            dgvCol.DataPropertyName = "imgLockRoom"
            .Columns("imgLockRoom").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("imgLockRoom").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            ' Sorting is disabled on each shown column, so the row order stays the order of
            ' RoomInfo.
            .Columns("imgLockRoom").SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns("imgLockRoom").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

            .Columns.Add("RoomName", "房间名称")
            .Columns("RoomName").DataPropertyName = "RoomName"
            .Columns("RoomName").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("RoomName").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns("RoomName").SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns("RoomName").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

            .Columns.Add("RoomMaster", "房间主人")
            .Columns("RoomMaster").DataPropertyName = "RoomMaster"
            .Columns("RoomMaster").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("RoomMaster").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns("RoomMaster").SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns("RoomMaster").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

            .Columns.Add("OnlineNum", "在线人数")
            .Columns("OnlineNum").DataPropertyName = "OnlineNum"
            .Columns("OnlineNum").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("OnlineNum").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("OnlineNum").SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns("OnlineNum").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

            .Columns.Add("LevelRange", "级别范围")
            .Columns("LevelRange").DataPropertyName = "LevelRange"
            .Columns("LevelRange").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("LevelRange").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("LevelRange").SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns("LevelRange").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

            .Columns.Add("Rank", "总排行")
            .Columns("Rank").DataPropertyName = "Rank"
            .Columns("Rank").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Rank").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Rank").SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns("Rank").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

            .Columns.Add("NewRank", "最近排行")
            .Columns("NewRank").DataPropertyName = "NewRank"
            .Columns("NewRank").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("NewRank").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("NewRank").SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns("NewRank").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            .Columns("NewRank").ToolTipText = "最近30天排名"

            .Columns.Add("Remark", "备注")
            .Columns("Remark").DataPropertyName = "Remark"
            .Columns("Remark").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Remark").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns("Remark").SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns("Remark").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        End With

    End Sub

    ''' <summary>
    ''' Clears the member tree and adds two top-level nodes, keyed UsersInRoom (captioned with the
    ''' current room's name) and MyFriends. When the current room ID has no RoomInfo entry it
    ''' returns with the tree left empty, and RefreshUserInfo then finds no UsersInRoom node and
    ''' adds nothing.
    ''' </summary>
    Private Sub DrawUserInfo()
        Dim rootNode As New TreeNode
        Dim intArrayID As Integer

        tViewUserInfo.Nodes.Clear()

        intArrayID = GetRoomArrayID(IXRAVELNet.MusicWorld.CurrentUserInfo.RoomID)
        If intArrayID < 0 Then
            Exit Sub
        End If

        rootNode = tViewUserInfo.Nodes.Add("UsersInRoom", IXRAVELNet.MusicWorld.RoomInfo(intArrayID).RoomName)
        ' Top-level nodes use the state image for the expand arrow and the blank Null image as
        ' icon; AfterExpand and AfterCollapse switch the state key later.
        rootNode.StateImageKey = "Collapse"
        rootNode.ImageKey = "Null"
        rootNode.SelectedImageKey = "Null"

        rootNode = tViewUserInfo.Nodes.Add("MyFriends", "我的好友")
        rootNode.StateImageKey = "Collapse"
        rootNode.ImageKey = "Null"
        rootNode.SelectedImageKey = "Null"
    End Sub

    ''' <summary>
    ''' Polls every 500 ms after a request. A reply stops polling and builds the tree. After more
    ''' than 10 whole seconds since the request, it gives up and sets ConnectServerStatus to 连接超时.
    ''' Otherwise the request is sent again on each tick, so a silent server receives about twenty
    ''' requests.
    ''' </summary>
    Private Sub timerRequestRoomInfo_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerRequestRoomInfo.Tick
        With IXRAVELNet
            If .MusicWorld.RoomInfoReceiveStatus = True Then
                Me.timerRequestRoomInfo.Enabled = False

                ' EnumDir is given the class, zone and room IDs held in MusicWorld for the request
                ' and uses them to locate the tree node to fill.
                EnumDir(.MusicWorld.RequestClassID, .MusicWorld.RequestZoneID, .MusicWorld.RequestRoomID)
                Me.tviewRoomInfo.Cursor = System.Windows.Forms.Cursors.Default
            Else
                If DateAndTime.DateDiff(DateInterval.Second, .MusicWorld.RequestRoomInfotime, DateAndTime.Now) > 10 Then
                    .MusicWorld.ConnectServerStatus = ConnectServerStatusCode.连接超时
                    Me.timerRequestRoomInfo.Enabled = False
                    Me.tviewRoomInfo.Cursor = System.Windows.Forms.Cursors.Default
                Else
                    ' The resend reads the tree's current selection, so the query follows
                    ' whichever node is selected at this tick.
                    IXRAVELNet.RequestRoomInfo(CStr(Me.tviewRoomInfo.SelectedNode.Tag))
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Polls UserInfoReceiveStatus; resetting it to False after the rebuild means each time it
    ''' becomes True yields exactly one rebuild.
    ''' </summary>
    Private Sub timerRefreshUserInfo_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerRefreshUserInfo.Tick
        If IXRAVELNet.MusicWorld.UserInfoReceiveStatus = True Then
            RefreshUserInfo()

            IXRAVELNet.MusicWorld.UserInfoReceiveStatus = False
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the member tree from MusicWorld.UserInfo while keeping the selection. Before
    ''' DrawUserInfo clears the tree, the selection is saved as names: a top-level node by its key,
    ''' and a member node by its parent's key plus the member ID stored in its Tag, which is also
    ''' the child's key. After the rebuild the same keys are looked up again.
    ''' </summary>
    Private Sub RefreshUserInfo()
        Dim i As Integer
        Dim MemberInfo As stucMemberInfo
        Dim intArrayID As Integer

        intArrayID = GetRoomArrayID(IXRAVELNet.MusicWorld.CurrentUserInfo.RoomID)

        Dim SelectedNodeName As String = ""
        Dim SelectedNodeParentName As String = ""
        If Not tViewUserInfo.SelectedNode Is Nothing Then
            If tViewUserInfo.SelectedNode.Parent Is Nothing Then
                SelectedNodeName = tViewUserInfo.SelectedNode.Name
            Else
                SelectedNodeParentName = tViewUserInfo.SelectedNode.Parent.Name
                Dim OldMemberInfo As stucMemberInfo
                OldMemberInfo = CType(tViewUserInfo.SelectedNode.Tag, stucMemberInfo)
                SelectedNodeName = OldMemberInfo.MemberID
            End If
        End If

        DrawUserInfo()

        Dim UserInRoomNode As TreeNode
        Dim ChildNode As TreeNode

        UserInRoomNode = tViewUserInfo.Nodes.Item("UsersInRoom")
        If Not UserInRoomNode Is Nothing Then
            UserInRoomNode.Nodes.Clear()

            With IXRAVELNet
                ' Caption example: a room named "Jazz" with 3 members and MaxNum 20 shows
                ' "Jazz(3/20)"; a Nothing UserInfo counts as 0.
                UserInRoomNode.Text = .MusicWorld.RoomInfo(intArrayID).RoomName & "(" & If(.MusicWorld.UserInfo Is Nothing, 0, .MusicWorld.UserInfo.Length) & "/" & .MusicWorld.RoomInfo(intArrayID).MaxNum & ")"
                If Not .MusicWorld.UserInfo Is Nothing Then
                    For i = 0 To .MusicWorld.UserInfo.Length - 1
                        ' Each member node's key and image key are the member ID as text, so the
                        ' portrait added to the shared image list under that key becomes its icon.
                        ChildNode = UserInRoomNode.Nodes.Add(CStr(.MusicWorld.UserInfo(i).MemberID), .MusicWorld.UserInfo(i).NickName & "  " & .MusicWorld.UserInfo(i).Signature)
                        CreatMemberPortraitInImageList(.MusicWorld.UserInfo(i).MemberID)
                        ChildNode.ImageKey = CStr(.MusicWorld.UserInfo(i).MemberID)
                        ChildNode.SelectedImageKey = CStr(.MusicWorld.UserInfo(i).MemberID)
                        ' The role checks run in a fixed order and each true one overwrites
                        ' StateImageKey, so the last match wins: Manager, MasterAgent, Master,
                        ' Mic, then MIDI. The tooltip instead collects every role, so a room
                        ' master holding the mic shows the RoomMic icon and a tooltip ending "
                        ' 房间主人 获得麦克".
                        ChildNode.StateImageKey = "Null"
                        ChildNode.ToolTipText = .MusicWorld.UserInfo(i).NickName & ":"

                        ' A fresh stucMemberInfo snapshot goes into the node's Tag; the context
                        ' menu and the room-management actions read roles and ID from it, not from
                        ' UserInfo.
                        MemberInfo = New stucMemberInfo
                        MemberInfo.MemberID = CStr(.MusicWorld.UserInfo(i).MemberID)
                        MemberInfo.MemberNickName = .MusicWorld.UserInfo(i).NickName

                        If .MusicWorld.UserInfo(i).IsRoomManager = True Then
                            ChildNode.StateImageKey = "RoomManager"
                            ChildNode.ToolTipText = ChildNode.ToolTipText & " 房间管理员"

                            MemberInfo.IsRoomManager = True
                        End If
                        If .MusicWorld.UserInfo(i).IsRoomMasterAgent = True Then
                            ChildNode.StateImageKey = "RoomMasterAgent"
                            ChildNode.ToolTipText = ChildNode.ToolTipText & " 房间代理主人"

                            MemberInfo.IsRoomMasterAgent = True
                        End If
                        If .MusicWorld.UserInfo(i).IsRoomMaster = True Then
                            ChildNode.StateImageKey = "RoomMaster"
                            ChildNode.ToolTipText = ChildNode.ToolTipText & " 房间主人"

                            MemberInfo.IsRoomMaster = True
                        End If

                        If .MusicWorld.UserInfo(i).IsRoomMic = True Then
                            ChildNode.StateImageKey = "RoomMic"
                            ChildNode.ToolTipText = ChildNode.ToolTipText & " 获得麦克"

                            MemberInfo.IsRoomMic = True
                        End If
                        If .MusicWorld.UserInfo(i).IsRoomMIDI = True Then
                            ChildNode.StateImageKey = "RoomMIDI"
                            ChildNode.ToolTipText = ChildNode.ToolTipText & " 获得键盘"

                            MemberInfo.IsRoomMIDI = True
                        End If
                        ChildNode.BackColor = Color.White
                        ChildNode.Tag = MemberInfo
                    Next
                End If
            End With

            ' Nodes.Item with a key returns Nothing when no node has that key, so a member who has
            ' left simply ends with no selection.
            If SelectedNodeParentName = "" Then
                tViewUserInfo.SelectedNode = tViewUserInfo.Nodes.Item(SelectedNodeName)
            Else
                tViewUserInfo.SelectedNode = tViewUserInfo.Nodes.Item(SelectedNodeParentName).Nodes.Item(SelectedNodeName)
            End If

            ' Expand raises AfterExpand, which sets the node's arrow to Expand.
            UserInRoomNode.Expand()
        End If
    End Sub

    ''' <summary>
    ''' 成员列表的图标：Null、展开/折叠状态和房间角色，其后 CreatMemberPortraitInImageList 按会员号加入头像。
    ''' </summary>
    Private Sub CreattViewUserInfoImageList()
        Dim imgList As New ImageList
        ' All eight keys get blank 16x16 bitmaps, and the same list serves as both ImageList and
        ' StateImageList, so any key works as icon or state image.
        For Each strKey As String In New String() {"Null", "Collapse", "Expand", "RoomManager", "RoomMasterAgent", "RoomMaster", "RoomMic", "RoomMIDI"}
            imgList.Images.Add(strKey, New Bitmap(16, 16))
        Next
        tViewUserInfo.ImageList = imgList
        tViewUserInfo.StateImageList = imgList
    End Sub

    ''' <summary>
    ''' Adds a member's portrait to the tree's image list unless one is already stored under that
    ''' ID. Only numeric keys are compared, so named keys such as Null or RoomMaster are skipped;
    ''' key "1024" matches member 1024 and prevents a second GetUserPortrait call.
    ''' </summary>
    Private Sub CreatMemberPortraitInImageList(ByVal intMemberID As Integer)
        Dim bolIsExist As Boolean
        Dim imgPortrait As Image
        Dim strObjectName As String

        For Each strObjectName In tViewUserInfo.ImageList.Images.Keys
            If IsNumeric(strObjectName) = True Then
                If CDbl(strObjectName) = intMemberID Then
                    bolIsExist = True
                    Exit For
                End If
            End If
        Next
        If bolIsExist = False Then
            imgPortrait = GetUserPortrait(intMemberID)
            tViewUserInfo.ImageList.Images.Add(CStr(intMemberID), imgPortrait)
        End If
    End Sub

    ''' <summary>
    ''' Starts a room-list request for the selected tree node. The time and the cleared flag set
    ''' here are what timerRequestRoomInfo_Tick compares against when it decides between consuming,
    ''' resending and timing out, and that tick also restores the cursor.
    ''' </summary>
    Private Sub tviewRoomInfo_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tviewRoomInfo.DoubleClick
        tviewRoomInfo.Cursor = Cursors.WaitCursor
        With IXRAVELNet.MusicWorld
            .RequestRoomInfotime = DateAndTime.Now
            .RoomInfoReceiveStatus = False
        End With
        IXRAVELNet.RequestRoomInfo(CStr(tviewRoomInfo.SelectedNode.Tag))
        timerRequestRoomInfo.Enabled = True
    End Sub

    ''' <summary>
    ''' Uses the same polling scheme for a room login. On a reply it swaps the room browser for the
    ''' chat view, rebuilds the toolbar with hide and exit buttons, and empties both text boxes.
    ''' After more than 10 seconds it stops and restores the grid cursor without changing any
    ''' status; otherwise it resends with the stored room ID and lock code.
    ''' </summary>
    Private Sub timerRequestLoginRoom_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerRequestLoginRoom.Tick
        With IXRAVELNet
            If .MusicWorld.LoginRoomReceiveStatus = True Then
                timerRequestLoginRoom.Enabled = False

                gbxRoomInfo.Visible = False
                gbxInRoom.Visible = True

                tsTop.Items.Clear()
                tsTop.Items.Add("隐藏音乐世界", Nothing, AddressOf HideMusicWorld)
                tsTop.Items(0).Name = "HideMusicWorld"

                tsTop.Items.Add("退出房间", Nothing, AddressOf ExitRoom)
                tsTop.Items(1).Name = "ExitRoom"
                tspTop.Join(tsTop)

                rtxtList.Text = ""
                rtxtSend.Text = ""
            Else
                If DateAndTime.DateDiff(DateInterval.Second, .MusicWorld.RequestLoginRoomtime, DateAndTime.Now) > 10 Then
                    Me.timerRequestLoginRoom.Enabled = False
                    SetControlProperty(_frmMusicWorld, _frmMusicWorld.dgvRoomInfo, "Cursor", Cursors.Default)
                Else
                    ' Room IDs travel as UShort, so a value outside 0 to 65535 makes CUShort
                    ' throw.
                    IXRAVELNet.RequestLoginRoom(CUShort(.MusicWorld.RequestLoginRoomID), .MusicWorld.LoginRoomLockCode)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Merges a room-info reply into the tree. It selects the node whose tag matches the requested
    ''' IDs, adds a child for each RoomInfo entry with RoomID 0 that is not there yet (IsInTree
    ''' refreshes the counts of those that are), and prunes stale children. Entries with a nonzero
    ''' RoomID then go to EnumRoom for the grid; an exception is shown in a message box and the grid
    ''' is still refreshed.
    ''' </summary>
    Private Sub EnumDir(ByVal IntClassID As Integer, ByVal intZoneID As Integer, ByVal intRoomID As Integer)
        Dim roomNode As TreeNode = FindSelectedNode(IntClassID, intZoneID, intRoomID)
        Me.tviewRoomInfo.SelectedNode = roomNode

        Dim newNode As TreeNode
        Dim childNode As TreeNode
        Try
            Dim i As Integer
            For i = 0 To IXRAVELNet.MusicWorld.RoomInfo.Length - 1
                With IXRAVELNet.MusicWorld.RoomInfo(i)
                    If .RoomID = 0 Then
                        If _
                            Not _
                             IsInTree(.ClassID, .ZoneID, .RoomID, .RoomName, .OnlineNum, .MaxNum, roomNode) Then
                            newNode = New TreeNode
                            ' Example: name "A" with 5 online and 30 max gives "A(5/30)".
                            If .OnlineNum = 0 And .MaxNum = 0 Then
                                newNode.Text = .RoomName
                            Else
                                newNode.Text = .RoomName & "(" & .OnlineNum & "/" & .MaxNum & ")"
                            End If

                            ' The tag uses the class;zone;room key that FindSelectedNode, IsInTree
                            ' and the pruning pass compare against.
                            newNode.Tag = CStr(.ClassID) & ";" & CStr(.ZoneID) & ";" & CStr(.RoomID)

                            ' Image 2 is the icon and 3 is shown when selected; the root uses
                            ' index 0.
                            newNode.ImageIndex = 2
                            newNode.SelectedImageIndex = 3
                            ' SelectedNode was set to roomNode above, so new children go under the
                            ' requested node; EnsureVisible expands the path and scrolls to the
                            ' new child.
                            tviewRoomInfo.SelectedNode.Nodes.Add(newNode)
                            tviewRoomInfo.SelectedNode.Nodes(tviewRoomInfo.SelectedNode.Nodes.Count - 1).
                                EnsureVisible()
                        End If
                    End If
                End With
            Next
            ' In this second pass, a child whose key matches no RoomInfo entry is removed. j
            ' reaches RoomInfo.Length only when the inner loop ran out without a match. The loop
            ' walks a copy, so a removal does not skip the next child.
            For Each childNode In roomNode.Nodes.Cast(Of TreeNode).ToArray()
                Dim j As Integer
                For j = 0 To IXRAVELNet.MusicWorld.RoomInfo.Length - 1
                    With IXRAVELNet.MusicWorld.RoomInfo(j)
                        If childNode.Tag = CStr(.ClassID) & ";" & CStr(.ZoneID) & ";" & CStr(.RoomID) Then
                            Exit For
                        End If
                    End With
                Next
                If j = IXRAVELNet.MusicWorld.RoomInfo.Length Then
                    tviewRoomInfo.Nodes.Remove(childNode)
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        EnumRoom()
    End Sub

    ''' <summary>
    ''' Rebuilds the grid data from scratch as a new DataTable of untyped (string) columns. It adds
    ''' one row per RoomInfo entry with a nonzero RoomID, in array order, and binds the table.
    ''' </summary>
    Private Sub EnumRoom()
        Dim dt As New DataTable
        Dim dc As DataColumn
        Dim dr As DataRow

        dc = New DataColumn("RoomID")
        dt.Columns.Add(dc)

        ' The lock column stays empty in the table; dgvRoomInfo_CellFormatting supplies the
        ' picture from RoomInfo.LockRoom.
        dc = New DataColumn("imgLockRoom")
        dt.Columns.Add(dc)

        dc = New DataColumn("RoomName")
        dt.Columns.Add(dc)

        dc = New DataColumn("RoomMaster")
        dt.Columns.Add(dc)

        dc = New DataColumn("OnlineNum")
        dt.Columns.Add(dc)

        dc = New DataColumn("LevelRange")
        dt.Columns.Add(dc)

        dc = New DataColumn("Rank")
        dt.Columns.Add(dc)

        dc = New DataColumn("NewRank")
        dt.Columns.Add(dc)

        dc = New DataColumn("Remark")
        dt.Columns.Add(dc)

        Dim i As Integer
        For i = 0 To IXRAVELNet.MusicWorld.RoomInfo.Length - 1
            With IXRAVELNet.MusicWorld.RoomInfo(i)
                If .RoomID <> 0 Then
                    dr = dt.NewRow
                    dt.Rows.Add(dr)

                    dt.Rows(dt.Rows.Count - 1).Item("RoomID") = .RoomID
                    dt.Rows(dt.Rows.Count - 1).Item("RoomName") = .RoomName
                    ' MasterID 0 leaves the master blank; otherwise, for example, nickname "Host"
                    ' with ID 77 shows "Host(77)".
                    If .MasterID = 0 Then
                        dt.Rows(dt.Rows.Count - 1).Item("RoomMaster") = ""
                    Else
                        dt.Rows(dt.Rows.Count - 1).Item("RoomMaster") = .MasterNickName & "(" & .MasterID & ")"
                    End If
                    ' Online and level cells are text such as "12/50" and "1-9".
                    dt.Rows(dt.Rows.Count - 1).Item("OnlineNum") = .OnlineNum & "/" & .MaxNum
                    dt.Rows(dt.Rows.Count - 1).Item("LevelRange") = .MinLevel & "-" & .MaxLevel

                    ' Rank and NewRank of 0 or less show "-"; IIf evaluates both branches, which
                    ' only involves plain values here.
                    dt.Rows(dt.Rows.Count - 1).Item("Rank") = IIf(.Rank > 0, .Rank, "-")

                    dt.Rows(dt.Rows.Count - 1).Item("NewRank") = IIf(.NewRank > 0, .NewRank, "-")

                    dt.Rows(dt.Rows.Count - 1).Item("Remark") = .RoomRemarks
                End If
            End With
        Next

        ' Replacing DataSource discards the old rows, so each call shows exactly the current
        ' RoomInfo.
        dgvRoomInfo.DataSource = dt
    End Sub


    ''' <summary>
    ''' Searches the whole room tree depth-first for the node whose tag is the "class;zone;room"
    ''' string built from the arguments, checking each top-level node before its subtree. A function
    ''' that reaches End Function without Return yields Nothing, so no match returns Nothing.
    ''' </summary>
    Private Function FindSelectedNode(ByVal intClassID As Integer, ByVal intZoneID As Integer, _
                                      ByVal intRoomID As Integer) As TreeNode
        Dim node As New TreeNode

        For Each node In tviewRoomInfo.Nodes
            If node.Tag = CStr(intClassID) & ";" & CStr(intZoneID) & ";" & CStr(intRoomID) Then
                Return node
            End If

            Dim foundNode As TreeNode = IterativeFindNode(intClassID, intZoneID, intRoomID, node)
            If Not IsNothing(foundNode) Then
                Return foundNode
            End If
        Next
    End Function

    ''' <summary>
    ''' Recursive step of FindSelectedNode: it tests each child and then that child's subtree, so it
    ''' returns the first match in pre-order, or Nothing when the subtree has none.
    ''' </summary>
    Private Function IterativeFindNode(ByVal intClassID As Integer, ByVal intZoneID As Integer, _
                                       ByVal intRoomID As Integer, ByVal node As TreeNode) As TreeNode
        Dim childNode As TreeNode
        For Each childNode In node.Nodes
            If childNode.Tag = CStr(intClassID) & ";" & CStr(intZoneID) & ";" & CStr(intRoomID) Then
                Return childNode
            End If

            Dim foundNode As TreeNode = IterativeFindNode(intClassID, intZoneID, intRoomID, childNode)
            If Not IsNothing(foundNode) Then
                Return foundNode
            End If
        Next
    End Function

    ''' <summary>
    ''' Looks only at the direct children of the given node. On a match it also rewrites the text to
    ''' "Name(online/max)", or the bare name when both are 0, when it differs, so existing nodes get
    ''' fresh counts without being added again.
    ''' </summary>
    Private Function IsInTree(ByVal intClassID As Integer, ByVal intZoneID As Integer, _
                              ByVal intRoomID As Integer, ByVal StrRoomName As String, _
                              ByVal intOnlineNum As Integer, ByVal intMaxNum As Integer, _
                              ByVal node As TreeNode) As Boolean
        Dim childNode As TreeNode
        For Each childNode In node.Nodes
            If childNode.Tag = CStr(intClassID) & ";" & CStr(intZoneID) & ";" & CStr(intRoomID) Then
                ' The same rule as for a new node: with both counts 0 only the name is shown.
                Dim strText As String = If(intOnlineNum = 0 And intMaxNum = 0, StrRoomName, StrRoomName & "(" & intOnlineNum & "/" & intMaxNum & ")")
                If childNode.Text <> strText Then
                    childNode.Text = strText
                End If
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' While the window is visible it pins itself at 0,0 and disables three main-menu entries,
    ''' parking each one's previous Enabled value in that entry's Tag; hiding puts those values
    ''' back.
    ''' </summary>
    Private Sub frmMusicWorld_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible = True Then
            Me.Top = 0
            Me.Left = 0

            _frmMain.ms.Items.Item("FileMenu").Tag = _frmMain.ms.Items.Item("FileMenu").Enabled
            _frmMain.ms.Items.Item("FileMenu").Enabled = False

            _frmMain.ms.Items.Item("TrackMenu").Tag = _frmMain.ms.Items.Item("TrackMenu").Enabled
            _frmMain.ms.Items.Item("TrackMenu").Enabled = False

            _frmMain.ms.Items.Item("ControlMenu").Tag = _frmMain.ms.Items.Item("ControlMenu").Enabled
            _frmMain.ms.Items.Item("ControlMenu").Enabled = False
        Else
            _frmMain.ms.Items.Item("FileMenu").Enabled = CBool(_frmMain.ms.Items.Item("FileMenu").Tag)

            _frmMain.ms.Items.Item("TrackMenu").Enabled = CBool(_frmMain.ms.Items.Item("TrackMenu").Tag)

            _frmMain.ms.Items.Item("ControlMenu").Enabled = CBool(_frmMain.ms.Items.Item("ControlMenu").Tag)

        End If
    End Sub

    ''' <summary>
    ''' Bound as a toolbar click handler; Hide raises VisibleChanged, which restores the main menus.
    ''' </summary>
    Public Sub HideMusicWorld(ByVal sender As Object, ByVal e As EventArgs)
        Me.Hide()
    End Sub

    Private Sub btnSendText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSendText.Click
        SendP2PText(rtxtSend.Rtf)
    End Sub

    ''' <summary>
    ''' Sends one message to every other member in the room and echoes it locally. For each member,
    ''' IfNeedProxySend on the first endpoint picks the route: a direct send to UserEP(0), a direct
    ''' send to P2PUserEP, or collection into ReceiverEPAry, which goes out in one SendP2PText call
    ''' after the loop. The current user's own entry is not sent but passed to
    ''' IXRAVELNet_ReceivedP2PText, so the sender sees the message in the history.
    ''' </summary>
    Private Sub SendP2PText(ByVal RtfText As String)
        ' An empty box is refused with a message. The size check below measures rtxtSend.Rtf as
        ' UTF-16 at two bytes per character, so up to 32767 characters of RTF (65534 bytes) pass.
        If rtxtSend.Text <> "" Then
            Dim intTextLenght As Integer
            Dim strucReceivedP2PTextInfo As strucReceivedP2PTextInfo

            With IXRAVELNet
                intTextLenght = System.Text.Encoding.Unicode.GetBytes(rtxtSend.Rtf.ToCharArray).Length
                If intTextLenght < 65535 Then

                    Dim ReceiverEPAry() As System.Net.IPEndPoint = Nothing
                    Dim i As Integer

                    For i = 0 To .MusicWorld.UserInfo.Length - 1
                        If .MusicWorld.UserInfo(i).MemberID <> .MusicWorld.CurrentUserInfo.MemberID Then
                            Select Case IXRAVELNet.IfNeedProxySend(.MusicWorld.UserInfo(i).UserEP(0))
                                Case NeedProxySend.NotNeedProxySendToEveryone
                                    IXRAVELNet.SendP2PText(RtfText, .MusicWorld.UserInfo(i).UserEP(0), Nothing)
                                Case NeedProxySend.NotNeedProxySendIfUserCanNotTCPConnect
                                    ' In this mode a member whose first endpoint is the proxy
                                    ' endpoint joins the batch, and any other member is sent to
                                    ' directly at their P2PUserEP.
                                    If .MusicWorld.UserInfo(i).UserEP(0).Equals(.MusicWorld.P2PProxyEP) Then
                                        If IsNothing(ReceiverEPAry) = True Then
                                            ' The batch grows by one slot per member: ReDim (0)
                                            ' makes length 1, and each ReDim Preserve to the old
                                            ' Length adds one, so three proxied members give
                                            ' length 3, with the last slot filled each time.
                                            ReDim ReceiverEPAry(0)
                                        Else
                                            ReDim Preserve ReceiverEPAry(ReceiverEPAry.Length)
                                        End If
                                        ReceiverEPAry(ReceiverEPAry.Length - 1) = .MusicWorld.UserInfo(i).UserEP(0)
                                    Else
                                        IXRAVELNet.SendP2PText(RtfText, .MusicWorld.UserInfo(i).P2PUserEP, Nothing)
                                    End If
                                Case NeedProxySend.NeedProxySend
                                    If IsNothing(ReceiverEPAry) = True Then
                                        ReDim ReceiverEPAry(0)
                                    Else
                                        ReDim Preserve ReceiverEPAry(ReceiverEPAry.Length)
                                    End If
                                    ReceiverEPAry(ReceiverEPAry.Length - 1) = .MusicWorld.UserInfo(i).UserEP(0)
                            End Select
                        Else
                            strucReceivedP2PTextInfo.SenderMemberID = .MusicWorld.CurrentUserInfo.MemberID
                            strucReceivedP2PTextInfo.ReceivedTime = DateAndTime.Now
                            strucReceivedP2PTextInfo.ReceivedText = RtfText

                            IXRAVELNet_ReceivedP2PText(strucReceivedP2PTextInfo)
                        End If
                    Next
                    If IsNothing(ReceiverEPAry) = False Then
                        IXRAVELNet.SendP2PText(RtfText, Nothing, ReceiverEPAry)
                    End If
                    ' Clearing here empties the box after a send; KeyUp may clear it again to drop
                    ' the line break from the Enter keystroke.
                    rtxtSend.Text = ""
                Else
                    MsgBox("您要发送的内容太长！", MsgBoxStyle.Exclamation, _
                           "IXRAVEL - 发送内容太长")
                End If
            End With
        Else
            MsgBox("发送内容不能为空，请重新输入。", MsgBoxStyle.Information, _
                    "IXRAVEL - 发送内容不能为空")
        End If
    End Sub

    ''' <summary>
    ''' Only calls NetLogoutRoom; the panels are not switched here.
    ''' </summary>
    Private Sub ExitRoom(ByVal sender As Object, ByVal e As EventArgs)
        IXRAVELNet.NetLogoutRoom()
    End Sub

    Private Sub dgvRoomInfo_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvRoomInfo.CellDoubleClick
        EnterRoom(sender, e)
    End Sub

    ''' <summary>
    ''' Requests a login to the room in the current grid row with an empty lock code and enables
    ''' timerRequestLoginRoom to wait for the answer. The flag is cleared and the time stamped
    ''' before the request because the timer reads both to decide when to stop.
    ''' </summary>
    Private Sub EnterRoom(ByVal sender As Object, ByVal e As EventArgs)
        If dgvRoomInfo.SelectedRows.Count > 0 Then
            If dgvRoomInfo.CurrentRow.Index >= 0 Then
                SetControlProperty(_frmMusicWorld, _frmMusicWorld.dgvRoomInfo, "Cursor", Cursors.WaitCursor)

                With IXRAVELNet
                    IXRAVELNet.MusicWorld.LoginRoomReceiveStatus = False
                    ' The hidden RoomID cell supplies the key; when the context menu is used,
                    ' dgvRoomInfo_CellMouseDown has already made the right-clicked row current.
                    .MusicWorld.RequestLoginRoomID = CInt(dgvRoomInfo.Rows(dgvRoomInfo.CurrentRow.Index).Cells("RoomID").Value)
                    .MusicWorld.RequestLoginRoomtime = DateAndTime.Now
                    IXRAVELNet.MusicWorld.LoginRoomLockCode = ""
                    IXRAVELNet.RequestLoginRoom(CUShort(.MusicWorld.RequestLoginRoomID), IXRAVELNet.MusicWorld.LoginRoomLockCode)
                End With
                timerRequestLoginRoom.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores Enter as the send key in CurrentUserInfo, which rtxtSend_KeyDown reads, and also
    ''' assigns it to a clsMemberInfoXML for the current member.
    ''' </summary>
    Private Sub EnterSend(ByVal sender As Object, ByVal e As EventArgs)
        IXRAVELNet.MusicWorld.CurrentUserInfo.SendTextSetupInfo.SendKeyType = System.Windows.Forms.Keys.Enter

        Dim MemberInfoXML As New clsMemberInfoXML(IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID)
        MemberInfoXML.SendKeyType = System.Windows.Forms.Keys.Enter
    End Sub

    Private Sub CtrlEnterSend(ByVal sender As Object, ByVal e As EventArgs)
        ' Keys.Enter (13) plus Keys.ControlKey (17) is the value 30; btnSendKeyType_Click and
        ' rtxtSend_KeyDown compare against the same sum, so this value marks Ctrl+Enter mode.
        IXRAVELNet.MusicWorld.CurrentUserInfo.SendTextSetupInfo.SendKeyType = (System.Windows.Forms.Keys.Enter + System.Windows.Forms.Keys.ControlKey)

        Dim MemberInfoXML As New clsMemberInfoXML(IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID)
        MemberInfoXML.SendKeyType = (System.Windows.Forms.Keys.Enter + System.Windows.Forms.Keys.ControlKey)
    End Sub

    ''' <summary>
    ''' Rebuilds the two-choice menu on every click and ticks the entry matching the stored send
    ''' key; any other stored value leaves both unticked. The offset -210,-50 places the menu up and
    ''' to the left of the button.
    ''' </summary>
    Private Sub btnSendKeyType_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSendKeyType.Click
        cmsSendKeyType.Items.Clear()

        Dim EnterSendText As New ToolStripMenuItem("按 Enter 键发送消息", Nothing, AddressOf EnterSend)
        EnterSendText.Name = "EnterSendText"
        cmsSendKeyType.Items.Add(EnterSendText)

        Dim CtrlEnterSendText As New ToolStripMenuItem("按 Ctrl + Enter 键发送消息", Nothing, AddressOf CtrlEnterSend)
        CtrlEnterSendText.Name = "CtrlEnterSendText"
        cmsSendKeyType.Items.Add(CtrlEnterSendText)

        EnterSendText.Checked = False
        CtrlEnterSendText.Checked = False

        Select Case IXRAVELNet.MusicWorld.CurrentUserInfo.SendTextSetupInfo.SendKeyType
            Case System.Windows.Forms.Keys.Enter
                EnterSendText.Checked = True
            Case (System.Windows.Forms.Keys.Enter + System.Windows.Forms.Keys.ControlKey)
                CtrlEnterSendText.Checked = True
        End Select

        cmsSendKeyType.Show(CType(sender, Control), -210, -50)

    End Sub

    ''' <summary>
    ''' Any key pressed in the history box moves focus to the send box.
    ''' </summary>
    Private Sub rtxtList_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles rtxtList.KeyDown
        rtxtSend.Focus()
    End Sub

    Private Sub rtxtList_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles rtxtList.Resize
        rtxtListToLastLine()
    End Sub

    Private Sub rtxtList_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rtxtList.TextChanged
        rtxtListToLastLine()
    End Sub

    ''' <summary>
    ''' Puts the caret at a position computed from the text's byte count and scrolls to it; Resize
    ''' and TextChanged call this to keep the newest history in view.
    ''' </summary>
    Private Sub rtxtListToLastLine()
        Me.rtxtList.SelectionStart = System.Text.Encoding.Default.GetByteCount(rtxtList.Text)
        Me.rtxtList.ScrollToCaret()
    End Sub

    ''' <summary>
    ''' Sends only on the combination that matches the stored mode: plain Enter in Enter mode,
    ''' Ctrl+Enter in Ctrl+Enter mode. The RTF is read before SendP2PText so the message is the text
    ''' as it was at key-down, and the flag asks KeyUp to clear the box.
    ''' </summary>
    Private Sub rtxtSend_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles rtxtSend.KeyDown
        Select Case IXRAVELNet.MusicWorld.CurrentUserInfo.SendTextSetupInfo.SendKeyType
            Case System.Windows.Forms.Keys.Enter
                If e.Control = False And e.KeyCode = Keys.Enter Then
                    Dim strRtf As String = rtxtSend.Rtf
                    bolClearRtxtSendEnterKey = True
                    SendP2PText(strRtf)
                End If
            Case (System.Windows.Forms.Keys.Enter + System.Windows.Forms.Keys.ControlKey)
                If e.Control = True And e.KeyCode = Keys.Enter Then
                    Dim strRtf As String = rtxtSend.Rtf
                    bolClearRtxtSendEnterKey = True
                    SendP2PText(strRtf)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Runs after the Enter keystroke has been processed, so clearing here also removes the line
    ''' break it inserted; the flag limits this to Enter presses that sent a message.
    ''' </summary>
    Private Sub rtxtSend_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles rtxtSend.KeyUp
        If e.KeyCode = Keys.Enter And bolClearRtxtSendEnterKey = True Then
            rtxtSend.Clear()
            bolClearRtxtSendEnterKey = False
        End If
    End Sub

    ''' <summary>
    ''' Toggles bold, italic or underline on the send box. A label's Tag of 1 means the style is on:
    ''' a click then restores the panel color, sets Tag 0 and clears the style bit with And Not;
    ''' otherwise it turns the label SteelBlue, sets Tag 1 and adds the bit with Or. The label name
    ''' minus its first three characters picks the case (lblItalic gives Italic), and each change is
    ''' also assigned to clsMemberInfoXML.
    ''' </summary>
    Public Sub lbl_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lblBold.Click, lblItalic.Click, lblUnderline.Click
        Dim MemberInfoXML As New clsMemberInfoXML(IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID)
        If sender.Tag = 1 Then
            sender.backcolor = panelFont.BackColor
            sender.Tag = 0
            Select Case sender.Name.Substring(3)
                Case "Bold"
                    rtxtSend.Font = New Font(rtxtSend.Font, rtxtSend.Font.Style And Not FontStyle.Bold)
                    MemberInfoXML.FontBold = False
                Case "Italic"
                    rtxtSend.Font = New Font(rtxtSend.Font, rtxtSend.Font.Style And Not FontStyle.Italic)
                    MemberInfoXML.FontItalic = False
                Case "Underline"
                    rtxtSend.Font = New Font(rtxtSend.Font, rtxtSend.Font.Style And Not FontStyle.Underline)
                    MemberInfoXML.FontUnderLine = False
            End Select
        Else
            sender.BackColor = Color.SteelBlue
            sender.Tag = 1
            Select Case sender.Name.Substring(3)
                Case "Bold"
                    rtxtSend.Font = New Font(rtxtSend.Font, rtxtSend.Font.Style Or FontStyle.Bold)
                    MemberInfoXML.FontBold = True
                Case "Italic"
                    rtxtSend.Font = New Font(rtxtSend.Font, rtxtSend.Font.Style Or FontStyle.Italic)
                    MemberInfoXML.FontItalic = True
                Case "Underline"
                    rtxtSend.Font = New Font(rtxtSend.Font, rtxtSend.Font.Style Or FontStyle.Underline)
                    MemberInfoXML.FontUnderLine = True
            End Select
        End If
    End Sub

    ''' <summary>
    ''' The hover highlight applies only to labels whose Tag is 0, so an active style keeps its
    ''' SteelBlue background.
    ''' </summary>
    Private Sub lbl_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles lblBold.MouseEnter, lblItalic.MouseEnter, lblUnderline.MouseEnter, lblColor.MouseEnter
        If sender.Tag = 0 Then
            sender.BackColor = Color.DeepSkyBlue
        End If
    End Sub

    Private Sub lbl_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles lblBold.MouseLeave, lblItalic.MouseLeave, lblUnderline.MouseLeave, lblColor.MouseLeave
        If sender.Tag = 0 Then
            sender.BackColor = panelFont.BackColor
        End If
    End Sub

    ''' <summary>
    ''' The dialog opens with the label's color, and its result is applied whether or not the user
    ''' confirms, so a cancel reapplies the label's current color to both controls and to
    ''' clsMemberInfoXML.
    ''' </summary>
    Private Sub lblColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblColor.Click
        Dim dlgColor As New ColorDialog
        dlgColor.Color = sender.ForeColor
        dlgColor.ShowDialog()
        lblColor.ForeColor = dlgColor.Color
        rtxtSend.ForeColor = dlgColor.Color

        Dim MemberInfoXML As New clsMemberInfoXML(IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID)
        MemberInfoXML.ForeColor = dlgColor.Color.ToArgb
    End Sub

    ''' <summary>
    ''' Builds a new font from the chosen family at the current size and assigns its name to
    ''' clsMemberInfoXML.
    ''' </summary>
    Private Sub cbxFontName_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxFontName.SelectedIndexChanged
        If bolFormLoad = False Then
            Me.rtxtSend.Font = New Font(Me.cbxFontName.GetItemText(cbxFontName.SelectedItem), Me.rtxtSend.Font.Size)
            Dim MemberInfoXML As New clsMemberInfoXML(IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID)
            MemberInfoXML.FontName = Me.rtxtSend.Font.Name
        End If
    End Sub

    Private Sub cbxFontSize_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxFontSize.SelectedIndexChanged
        If bolFormLoad = False Then
            ' The item is read back as text and converted with CSng, so item 14 gives 14.0; the
            ' size assigned to clsMemberInfoXML is the font's Size passed through CInt.
            Me.rtxtSend.Font = New Font(Me.rtxtSend.Font.Name, CSng(cbxFontSize.GetItemText(cbxFontSize.SelectedItem)))
            Dim MemberInfoXML As New clsMemberInfoXML(IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID)
            MemberInfoXML.FontSize = CInt(Me.rtxtSend.Font.Size)
        End If
    End Sub

    Private Sub tslFont_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tslFont.Click
        ShowOrHideFontBar()
    End Sub

    ''' <summary>
    ''' tslFont.Tag of 1 means the bar is shown: it is 28 high when shown and 0 when hidden, and
    ''' each call flips the Tag.
    ''' </summary>
    Private Sub ShowOrHideFontBar()
        If Me.tslFont.Tag = 1 Then
            Me.tslFont.Tag = 0
            Me.panelFont.Height = 0

            Me.PanelRtxtList.DockPadding.Bottom = 3
        Else
            Me.tslFont.Tag = 1
            Me.panelFont.Height = 28

            Me.PanelRtxtList.DockPadding.Bottom = 3
        End If
    End Sub

    ''' <summary>
    ''' Supplies the lock column's picture at paint time from the room's LockRoom flag, found
    ''' through the row's hidden RoomID; a room ID with no RoomInfo entry leaves the bound value
    ''' untouched.
    ''' </summary>
    Private Sub dgvRoomInfo_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles dgvRoomInfo.CellFormatting
        Dim intArrayID As Integer

        If dgvRoomInfo.Columns.Item("imgLockRoom").Index = e.ColumnIndex Then
            intArrayID = GetRoomArrayID(CInt(dgvRoomInfo.Rows(e.RowIndex).Cells.Item("RoomID").Value))
            If intArrayID >= 0 Then
                If IXRAVELNet.MusicWorld.RoomInfo(intArrayID).LockRoom = True Then
                    e.Value = imgLockRoom
                Else
                    e.Value = imgUnLockRoom
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Both entries need a selected grid row; without one they are still added, but disabled.
    ''' </summary>
    Private Sub cmsRoomInfo_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        cmsRoomInfo.Items.Clear()

        Dim EnterRoom As New ToolStripMenuItem("进入房间", Nothing, AddressOf Me.EnterRoom)
        EnterRoom.Name = "EnterRoom"
        If Me.dgvRoomInfo.SelectedRows.Count > 0 Then
            EnterRoom.Enabled = True
        Else
            EnterRoom.Enabled = False
        End If
        cmsRoomInfo.Items.Add(EnterRoom)

        Dim RoomAttribute As New ToolStripMenuItem("房间属性", Nothing, AddressOf Me.RoomAttribute)
        RoomAttribute.Name = "RoomAttribute"
        If Me.dgvRoomInfo.SelectedRows.Count > 0 Then
            RoomAttribute.Enabled = True
        Else
            RoomAttribute.Enabled = False
        End If
        cmsRoomInfo.Items.Add(RoomAttribute)
    End Sub

    ''' <summary>
    ''' Builds the member menu from the selected node's Tag snapshot and the current user's own
    ''' roles. Nothing selected gives only a separator; a top-level node gives one item captioned
    ''' with its text and no action. For a member node, a room manager gets keyboard, microphone and
    ''' kick entries, a master, agent or manager gets the manager entry, and a profile entry is
    ''' added for every member node.
    ''' </summary>
    Private Sub cmsUserInfo_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        cmsUserInfo.Items.Clear()

        If Not Me.tViewUserInfo.SelectedNode Is Nothing Then
            If Not Me.tViewUserInfo.SelectedNode.Parent Is Nothing Then
                Dim MemberInfo As New stucMemberInfo
                MemberInfo = CType(Me.tViewUserInfo.SelectedNode.Tag, stucMemberInfo)

                With IXRAVELNet
                    If .MusicWorld.CurrentUserInfo.IsRoomMaster = True Or _
                        .MusicWorld.CurrentUserInfo.IsRoomMasterAgent = True Or _
                            .MusicWorld.CurrentUserInfo.IsRoomManager = True Then
                        If .MusicWorld.CurrentUserInfo.IsRoomManager = True Then
                            Dim AppointMidi As New ToolStripMenuItem("获得键盘", Nothing, AddressOf AppointRoomMIDI)
                            AppointMidi.Name = "AppointMIDI"
                            cmsUserInfo.Items.Add(AppointMidi)
                            ' The checked marks show the member's current grant; AppointRoomMIDI
                            ' and AppointRoomMic read Checked from the clicked item to build the
                            ' request's flag byte.
                            If MemberInfo.IsRoomMIDI = True Then
                                AppointMidi.Checked = True
                            End If

                            Dim AppointMic As New ToolStripMenuItem("获得麦克", Nothing, AddressOf AppointRoomMic)
                            AppointMic.Name = "AppointMic"
                            cmsUserInfo.Items.Add(AppointMic)
                            If MemberInfo.IsRoomMic = True Then
                                AppointMic.Checked = True
                            End If

                            Dim KickOutRoom As New ToolStripMenuItem("请出房间", Nothing, AddressOf Me.KickOutRoom)
                            KickOutRoom.Name = "KickOutRoom"
                            cmsUserInfo.Items.Add(KickOutRoom)

                            ' MemberID is stored as text in the snapshot, so CDbl converts it for
                            ' the comparison with the numeric current ID; this disables kicking
                            ' oneself.
                            If CDbl(MemberInfo.MemberID) = .MusicWorld.CurrentUserInfo.MemberID Then
                                KickOutRoom.Enabled = False
                            End If
                        End If

                        Dim AppointRoomManager As New ToolStripMenuItem("房间管理员", Nothing, AddressOf Me.AppointRoomManager)
                        AppointRoomManager.Name = "AppointRoomManager"
                        cmsUserInfo.Items.Add(AppointRoomManager)
                        ' A member who is already a manager sees this entry checked and disabled.
                        If MemberInfo.IsRoomManager = True Then
                            AppointRoomManager.Checked = True
                            AppointRoomManager.Enabled = False
                        End If
                    End If

                    Dim strFunction As String
                    If IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID = CDbl(MemberInfo.MemberID) Then
                        strFunction = "个人资料"
                    Else
                        strFunction = "查看资料"
                    End If
                    Dim DisplayUserInfo As New ToolStripMenuItem(strFunction, Nothing, AddressOf Me.DisplayUserInfo)
                    DisplayUserInfo.Name = "UserInfo"
                    cmsUserInfo.Items.Add(DisplayUserInfo)
                End With
            Else
                Dim DisplayUserInfo As New ToolStripMenuItem(Me.tViewUserInfo.SelectedNode.Text, Nothing)
                DisplayUserInfo.Name = "UserInfo"
                cmsUserInfo.Items.Add(DisplayUserInfo)
            End If
        Else
            cmsUserInfo.Items.Add("-")
        End If
    End Sub

    ''' <summary>
    ''' Builds the kick request: 2 bytes of room ID, then a length byte and the selected member's ID
    ''' encrypted with the session key, then a length byte and the current user's encrypted ID. With
    ''' 16-byte encrypted IDs, TBytes grows from 2 to 19 to 36 bytes and intIdxPosition ends at 36.
    ''' </summary>
    Private Sub KickOutRoom(ByVal sender As Object, ByVal e As EventArgs)
        Dim MemberInfo As New stucMemberInfo
        MemberInfo = CType(Me.tViewUserInfo.SelectedNode.Tag, stucMemberInfo)

        Dim HBytes() As Byte
        Dim TBytes() As Byte
        Dim intFromMemberIDLength As Byte
        Dim intToMemberIDLength As Byte

        Dim intIdxPosition As Integer

        Dim shortRoomID As UShort
        shortRoomID = IXRAVELNet.MusicWorld.CurrentUserInfo.RoomID
        ' BitConverter gives the UShort as 2 bytes in the machine's byte order.
        HBytes = System.BitConverter.GetBytes(shortRoomID)
        ReDim TBytes(HBytes.Length - 1)
        HBytes.CopyTo(TBytes, 0)
        intIdxPosition = HBytes.Length

        ' Unicode.GetBytes gives UTF-16 bytes, two per character, which are encrypted before they
        ' go into the packet.
        HBytes = Encrypt(System.Text.Encoding.Unicode.GetBytes(MemberInfo.MemberID.Trim.ToCharArray), IXRAVELNet.MusicWorld.CurrentUserInfo.SessionKey)
        ' Each length is kept in one Byte, so an encrypted ID can be at most 255 bytes; a larger
        ' one makes this assignment overflow.
        intFromMemberIDLength = HBytes.Length
        ' ReDim Preserve to Length + 1 + n - 1 adds exactly n + 1 slots: one for the length byte
        ' at intIdxPosition and n for the data copied after it.
        ReDim Preserve TBytes(TBytes.Length + 1 + intFromMemberIDLength - 1)
        TBytes(intIdxPosition) = intFromMemberIDLength
        intIdxPosition = intIdxPosition + 1
        HBytes.CopyTo(TBytes, intIdxPosition)
        intIdxPosition = intIdxPosition + HBytes.Length

        HBytes = Encrypt(System.Text.Encoding.Unicode.GetBytes(CStr(IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID).Trim.ToCharArray), IXRAVELNet.MusicWorld.CurrentUserInfo.SessionKey)
        intToMemberIDLength = HBytes.Length
        ReDim Preserve TBytes(TBytes.Length + 1 + intToMemberIDLength - 1)
        TBytes(intIdxPosition) = intToMemberIDLength
        intIdxPosition = intIdxPosition + 1
        HBytes.CopyTo(TBytes, intIdxPosition)
        intIdxPosition = intIdxPosition + HBytes.Length

        IXRAVELNet.SendToServer(ModuleID.MemberShip, NetSubCode.KickOutRoom, TBytes, False)
    End Sub

    ''' <summary>
    ''' Sends a microphone change for the selected member. Granting is refused when
    ''' IXRAVELNet.MicCount is already 2 or more, while removing a mic skips the check. The packet
    ''' has the kick layout with one flag byte between the two encrypted IDs.
    ''' </summary>
    Private Sub AppointRoomMic(ByVal sender As Object, ByVal e As EventArgs)
        Dim MemberInfo As New stucMemberInfo
        MemberInfo = CType(Me.tViewUserInfo.SelectedNode.Tag, stucMemberInfo)

        If MemberInfo.IsRoomMic = False Then
            Dim intMicCount As Integer = IXRAVELNet.MicCount
            If intMicCount >= 2 Then
                MsgBox("房间中的麦克风数已达到上限" & intMicCount & "个,不能再分配麦克风了!", MsgBoxStyle.Exclamation, "房间中麦克风数已达上限")
                Exit Sub
            End If
        End If

        Dim HBytes() As Byte
        Dim TBytes() As Byte
        Dim intFromMemberIDLength As Byte
        Dim intToMemberIDLength As Byte

        Dim intIdxPosition As Integer

        Dim shortRoomID As UShort
        shortRoomID = IXRAVELNet.MusicWorld.CurrentUserInfo.RoomID
        HBytes = System.BitConverter.GetBytes(shortRoomID)
        ReDim TBytes(HBytes.Length - 1)
        HBytes.CopyTo(TBytes, 0)
        intIdxPosition = HBytes.Length

        HBytes = Encrypt(System.Text.Encoding.Unicode.GetBytes(MemberInfo.MemberID.Trim.ToCharArray), IXRAVELNet.MusicWorld.CurrentUserInfo.SessionKey)
        intFromMemberIDLength = HBytes.Length
        ReDim Preserve TBytes(TBytes.Length + 1 + intFromMemberIDLength - 1)
        TBytes(intIdxPosition) = intFromMemberIDLength
        intIdxPosition = intIdxPosition + 1
        HBytes.CopyTo(TBytes, intIdxPosition)
        intIdxPosition = intIdxPosition + HBytes.Length

        ' ReDim Preserve to the old Length adds one slot for the flag byte.
        ReDim Preserve TBytes(TBytes.Length)
        ' The flag is 0 when the menu item was checked, meaning the member showed IsRoomMic when
        ' the menu opened, and 1 otherwise. With 16-byte IDs the flag sits at index 19 and the
        ' packet is 37 bytes.
        TBytes(intIdxPosition) = IIf(sender.checked = True, 0, 1)
        intIdxPosition = intIdxPosition + 1

        HBytes = Encrypt(System.Text.Encoding.Unicode.GetBytes(CStr(IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID).Trim.ToCharArray), IXRAVELNet.MusicWorld.CurrentUserInfo.SessionKey)
        intToMemberIDLength = HBytes.Length
        ReDim Preserve TBytes(TBytes.Length + 1 + intToMemberIDLength - 1)
        TBytes(intIdxPosition) = intToMemberIDLength
        intIdxPosition = intIdxPosition + 1
        HBytes.CopyTo(TBytes, intIdxPosition)
        intIdxPosition = intIdxPosition + HBytes.Length

        IXRAVELNet.SendToServer(ModuleID.MemberShip, NetSubCode.RoomMic, TBytes, False)
    End Sub

    ''' <summary>
    ''' Uses the same layout and flag byte as AppointRoomMic and is sent as RoomMIDI; no count limit
    ''' is checked for keyboards.
    ''' </summary>
    Private Sub AppointRoomMIDI(ByVal sender As Object, ByVal e As EventArgs)
        Dim MemberInfo As New stucMemberInfo
        MemberInfo = CType(Me.tViewUserInfo.SelectedNode.Tag, stucMemberInfo)

        Dim HBytes() As Byte
        Dim TBytes() As Byte
        Dim intFromMemberIDLength As Byte
        Dim intToMemberIDLength As Byte

        Dim intIdxPosition As Integer

        Dim shortRoomID As UShort
        shortRoomID = IXRAVELNet.MusicWorld.CurrentUserInfo.RoomID
        HBytes = System.BitConverter.GetBytes(shortRoomID)
        ReDim TBytes(HBytes.Length - 1)
        HBytes.CopyTo(TBytes, 0)
        intIdxPosition = HBytes.Length

        HBytes = Encrypt(System.Text.Encoding.Unicode.GetBytes(MemberInfo.MemberID.Trim.ToCharArray), IXRAVELNet.MusicWorld.CurrentUserInfo.SessionKey)
        intFromMemberIDLength = HBytes.Length
        ReDim Preserve TBytes(TBytes.Length + 1 + intFromMemberIDLength - 1)
        TBytes(intIdxPosition) = intFromMemberIDLength
        intIdxPosition = intIdxPosition + 1
        HBytes.CopyTo(TBytes, intIdxPosition)
        intIdxPosition = intIdxPosition + HBytes.Length

        ReDim Preserve TBytes(TBytes.Length)
        TBytes(intIdxPosition) = IIf(sender.checked = True, 0, 1)
        intIdxPosition = intIdxPosition + 1

        HBytes = Encrypt(System.Text.Encoding.Unicode.GetBytes(CStr(IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID).Trim.ToCharArray), IXRAVELNet.MusicWorld.CurrentUserInfo.SessionKey)
        intToMemberIDLength = HBytes.Length
        ReDim Preserve TBytes(TBytes.Length + 1 + intToMemberIDLength - 1)
        TBytes(intIdxPosition) = intToMemberIDLength
        intIdxPosition = intIdxPosition + 1
        HBytes.CopyTo(TBytes, intIdxPosition)
        intIdxPosition = intIdxPosition + HBytes.Length

        IXRAVELNet.SendToServer(ModuleID.MemberShip, NetSubCode.RoomMIDI, TBytes, False)
    End Sub

    ''' <summary>
    ''' Uses the same layout as KickOutRoom with no flag byte and is sent as RoomManager; the menu
    ''' disables this entry for members who are already managers, so it is only reachable for
    ''' members who are not yet managers.
    ''' </summary>
    Private Sub AppointRoomManager(ByVal sender As Object, ByVal e As EventArgs)
        Dim MemberInfo As New stucMemberInfo
        MemberInfo = CType(Me.tViewUserInfo.SelectedNode.Tag, stucMemberInfo)

        Dim HBytes() As Byte
        Dim TBytes() As Byte
        Dim intFromMemberIDLength As Byte
        Dim intToMemberIDLength As Byte

        Dim intIdxPosition As Integer

        Dim shortRoomID As UShort
        shortRoomID = IXRAVELNet.MusicWorld.CurrentUserInfo.RoomID
        HBytes = System.BitConverter.GetBytes(shortRoomID)
        ReDim TBytes(HBytes.Length - 1)
        HBytes.CopyTo(TBytes, 0)
        intIdxPosition = HBytes.Length

        HBytes = Encrypt(System.Text.Encoding.Unicode.GetBytes(MemberInfo.MemberID.Trim.ToCharArray), IXRAVELNet.MusicWorld.CurrentUserInfo.SessionKey)
        intFromMemberIDLength = HBytes.Length
        ReDim Preserve TBytes(TBytes.Length + 1 + intFromMemberIDLength - 1)
        TBytes(intIdxPosition) = intFromMemberIDLength
        intIdxPosition = intIdxPosition + 1
        HBytes.CopyTo(TBytes, intIdxPosition)
        intIdxPosition = intIdxPosition + HBytes.Length

        HBytes = Encrypt(System.Text.Encoding.Unicode.GetBytes(CStr(IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID).Trim.ToCharArray), IXRAVELNet.MusicWorld.CurrentUserInfo.SessionKey)
        intToMemberIDLength = HBytes.Length
        ReDim Preserve TBytes(TBytes.Length + 1 + intToMemberIDLength - 1)
        TBytes(intIdxPosition) = intToMemberIDLength
        intIdxPosition = intIdxPosition + 1
        HBytes.CopyTo(TBytes, intIdxPosition)
        intIdxPosition = intIdxPosition + HBytes.Length

        IXRAVELNet.SendToServer(ModuleID.MemberShip, NetSubCode.RoomManager, TBytes, False)
    End Sub

    ''' <summary>
    ''' Opens the profile dialog modally for the member in the selected node's Tag.
    ''' </summary>
    Private Sub DisplayUserInfo(ByVal sender As Object, ByVal e As EventArgs)
        Dim MemberInfo As stucMemberInfo
        MemberInfo = CType(Me.tViewUserInfo.SelectedNode.Tag, stucMemberInfo)

        My.Forms.frmUserInfo.intMemberID = CInt(MemberInfo.MemberID)
        My.Forms.frmUserInfo.ShowDialog()
    End Sub

    ''' <summary>
    ''' Opens the room properties dialog modally for the current row's room and, after it closes,
    ''' rebuilds the grid from RoomInfo so that any change held there shows.
    ''' </summary>
    Private Sub RoomAttribute(ByVal sender As Object, ByVal e As EventArgs)
        If Me.dgvRoomInfo.SelectedRows.Count > 0 Then
            My.Forms.frmRoomAttribute.intRoomID = CUShort(Me.dgvRoomInfo.Rows(Me.dgvRoomInfo.CurrentRow.Index).Cells.Item("RoomID").Value)
            My.Forms.frmRoomAttribute.ShowDialog()

            EnumRoom()
        End If
    End Sub

    ''' <summary>
    ''' A right click selects the row under the pointer and makes it current, so the context menu
    ''' and EnterRoom act on that room; a RowIndex or ColumnIndex of -1 means a header and is
    ''' skipped.
    ''' </summary>
    Private Sub dgvRoomInfo_CellMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvRoomInfo.CellMouseDown
        If e.Button = Windows.Forms.MouseButtons.Right And e.RowIndex > -1 And e.ColumnIndex > -1 Then
            Me.dgvRoomInfo.CurrentRow.Selected = False
            Me.dgvRoomInfo.Rows.Item(e.RowIndex).Selected = True
            Me.dgvRoomInfo.CurrentCell = Me.dgvRoomInfo.Rows(e.RowIndex).Cells(e.ColumnIndex)
        End If
    End Sub

    ''' <summary>
    ''' The state image on top-level nodes shows the arrow that matches their expanded state.
    ''' </summary>
    Private Sub tViewUserInfo_AfterCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tViewUserInfo.AfterCollapse
        e.Node.StateImageKey = "Collapse"
    End Sub

    Private Sub tViewUserInfo_AfterExpand(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tViewUserInfo.AfterExpand
        e.Node.StateImageKey = "Expand"
    End Sub

    ''' <summary>
    ''' Toggles a node's expansion on selection unless its name equals the one NodeMouseClick last
    ''' stored in the tree's Tag, and marks the selected node with a warm highlight.
    ''' </summary>
    Private Sub tViewUserInfo_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tViewUserInfo.AfterSelect
        If e.Node.Name <> tViewUserInfo.Tag Then
            If e.Node.IsExpanded = True Then
                e.Node.Collapse()
            Else
                e.Node.Expand()
            End If
        End If
        e.Node.BackColor = Color.FromArgb(250, 255, 231, 169)
    End Sub

    ''' <summary>
    ''' A click toggles expansion and records the node's name in the tree's Tag, which AfterSelect
    ''' checks when it decides whether to toggle as well.
    ''' </summary>
    Private Sub tViewUserInfo_NodeMouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tViewUserInfo.NodeMouseClick
        If e.Node.IsExpanded = True Then
            e.Node.Collapse()
        Else
            e.Node.Expand()
        End If

        tViewUserInfo.Tag = e.Node.Name
        tViewUserInfo.SelectedNode = e.Node
    End Sub

    ''' <summary>
    ''' Keeps a single hover highlight: the previous node returns to white before the new one is
    ''' tinted.
    ''' </summary>
    Private Sub tViewUserInfo_NodeMouseHover(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseHoverEventArgs) Handles tViewUserInfo.NodeMouseHover
        If Not tViewUserInfoMousePreNode Is Nothing Then
            tViewUserInfoMousePreNode.BackColor = Color.White
        End If
        e.Node.BackColor = Color.FromArgb(250, 223, 242, 255)
        tViewUserInfoMousePreNode = e.Node
    End Sub

    ''' <summary>
    ''' intFlashCount is Static, so it persists between ticks and is never reset. Odd counts show
    ''' the hint text and even counts the plain name; at 9 the timer stops. The text is set through
    ''' SetControlProperty because Elapsed runs off the UI thread.
    ''' </summary>
    Private Sub timeRefreshtviewRoomInfo_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles timeRefreshtviewRoomInfo.Elapsed
        Static intFlashCount As Integer

        If intFlashCount < 9 Then
            If intFlashCount Mod 2 <> 0 Then
                SetControlProperty(Me, tviewRoomInfo.Nodes(0), "Text", "YOPOYA音乐世界↖(双击展开)")
            Else
                SetControlProperty(Me, tviewRoomInfo.Nodes(0), "Text", "YOPOYA音乐世界")
            End If
        Else
            timeRefreshtviewRoomInfo.Stop()
        End If
        intFlashCount = intFlashCount + 1
    End Sub

    ''' <summary>
    ''' Per-member snapshot stored in a member node's Tag by RefreshUserInfo; MemberID is kept as
    ''' text and converted with CDbl or CInt wherever it is compared or passed on.
    ''' </summary>
    Public Structure stucMemberInfo
        Public MemberID As String
        Public MemberNickName As String
        Public IsRoomMaster As Boolean
        Public IsRoomMasterAgent As Boolean
        Public IsRoomManager As Boolean
        Public IsRoomMIDI As Boolean
        Public IsRoomMic As Boolean
    End Structure
End Class
