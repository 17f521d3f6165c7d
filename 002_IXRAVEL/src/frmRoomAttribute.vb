' Shows and edits one room's settings from the cached room list, then sends the changes to the
' server. The form loads everything from the cached RoomInfo entry for intRoomID, and the caller
' must set that field before Load. The room master may edit everything. A master agent may only
' set the room lock, and other users see a masked lock code. Each action builds a byte packet that
' starts with the 2-byte room ID, with text fields Unicode-encoded and encrypted with the session
' key. The form sends the packet, asks the server for fresh room info, and later fills the
' controls again from the cache.
Imports System.Text

Public Class frmRoomAttribute

    ''' <summary>
    ''' Must be set before the form loads. Every handler looks up the cached room through this ID
    ''' and puts its two BitConverter bytes first in each packet.
    ''' </summary>
    Public intRoomID As UShort

    Private Sub frmRoomAttribute_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        WriteRoomAttribute()

    End Sub

    ''' <summary>
    ''' Fills all controls from the cached room entry, and can be called again after a change. It
    ''' only switches controls on and never off, so the master gets every edit control and an agent
    ''' only the lock controls.
    ''' </summary>
    Private Sub WriteRoomAttribute()

        Dim intRoomArrayID As Integer = GetRoomArrayID(Me.intRoomID)
        Dim intCount As Integer

        With IXRAVELNet.MusicWorld.RoomInfo(intRoomArrayID)

            Me.txtRoomName.Text = .RoomName

            Me.Text = "房间属性 - " & .RoomName
            Me.txtMaster.Text = .MasterNickName & "(" & .MasterID & ")"
            ' DateDiff counts whole days from now to the end date, so the remaining count goes
            ' negative once the validity period has passed.
            Me.txtMasterValidTime.Text = Format(.MasterValidStartTime, "yy年MM月dd日") & " - " & Format(.MasterValidEndTime, "yy年MM月dd日") & "  剩余:" & DateDiff(DateInterval.Day, Now, .MasterValidEndTime) & "天"

            Me.nudMaxNum.Value = .MaxNum
            Me.nudMinLevel.Value = .MinLevel
            Me.nudMaxLevel.Value = .MaxLevel

            Me.chkLockRoom.Checked = .LockRoom
            Me.chkWebPlay.Checked = .WebPlay
            Me.txtRoomRemarks.Text = .RoomRemarks

            '//检查是否是房间主人
            If IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID = .MasterID Then

                '是房间主人

                Me.txtRoomName.Enabled = True
                Me.cbxMasterAgent.Enabled = True

                ' Each agent becomes one row: the display text is the nickname and member ID, plus
                ' tags for not activated or blocked, and the value is the member ID. The delete
                ' handler reads that value back through SelectedValue.
                Dim dtMasterAgent As New DataTable("MasterAgent")
                dtMasterAgent.Columns.Add(New DataColumn("text", GetType(String)))
                dtMasterAgent.Columns.Add(New DataColumn("value", GetType(Integer)))

                For intCount = 0 To .MasterAgent.Length - 1

                    Dim _strInfo As String
                    _strInfo = .MasterAgent(intCount).NickName & "(" & .MasterAgent(intCount).MemberID & ")"

                    If Not .MasterAgent(intCount).Activation Then
                        _strInfo = _strInfo & " 未激活"
                    End If

                    If .MasterAgent(intCount).Closed Then
                        _strInfo = _strInfo & " 被封锁"
                    End If

                    dtMasterAgent.Rows.Add(New Object() {_strInfo, .MasterAgent(intCount).MemberID})

                Next

                With Me.cbxMasterAgent

                    .DisplayMember = "text"
                    .ValueMember = "value"
                    .DataSource = dtMasterAgent

                End With

                Me.btnDeleteCurrentMasterAgent.Enabled = True
                Me.txtNewMasterAgent.Enabled = True
                Me.btnAddMasterAgent.Enabled = True
                Me.nudMinLevel.Enabled = True
                Me.nudMaxLevel.Enabled = True
                Me.chkLockRoom.Enabled = True
                Me.btnSubmitLockRoom.Enabled = True
                Me.txtLockCode.Text = .LockCode
                Me.txtLockCode.Enabled = True
                Me.chkWebPlay.Enabled = True
                Me.txtRoomRemarks.Enabled = True
                Me.btnSave.Enabled = True

            Else

                ' Only master agents see the real lock code. Everyone else gets a fixed
                ' 20-asterisk mask, so its length tells nothing about the real code.
                If IsMasterAgent(Me.intRoomID, IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID) Then

                    Me.chkLockRoom.Enabled = True
                    Me.btnSubmitLockRoom.Enabled = True
                    Me.txtLockCode.Text = .LockCode
                    Me.txtLockCode.Enabled = True

                Else

                    Me.txtLockCode.Text = New String("*"c, 20)

                End If

            End If

        End With

    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click

        Me.Close()
        Me.Dispose()

    End Sub

    ''' <summary>
    ''' Sends the lock state and lock code, then asks the server for fresh room info.
    ''' </summary>
    Private Sub btnSubmitLockRoom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSubmitLockRoom.Click

        Me.txtLockCode.Text = Me.txtLockCode.Text.Trim()

        ' A locked room needs a code, but unlocking with an empty code passes this check.
        If Me.chkLockRoom.Checked Then
            If Me.txtLockCode.Text = "" Then

                MsgBox("房间锁定时，必须设置锁房密码", MsgBoxStyle.Exclamation, "IXRAVEL 必须设置锁房密码")
                Return

            End If
        End If

        Dim bytTempData() As Byte
        Dim bytData() As Byte
        Dim intPosition As Integer
        Dim bytDataLength As Byte

        Dim intIndex As Integer

        Dim strLockCode As String = ""
        Dim strOldLockCode As String

        '必须是房间主人或房间主人代理才能设置锁房密码
        intIndex = GetRoomArrayID(Me.intRoomID)
        With IXRAVELNet.MusicWorld.RoomInfo(intIndex)

            ' The old code comes from the cache as last loaded, and it goes into the packet beside
            ' the new one.
            strOldLockCode = .LockCode

            ' If the user is neither master nor agent, strLockCode stays empty, so an encrypted
            ' empty string is sent as the new code.
            If IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID = .MasterID Or IsMasterAgent(Me.intRoomID, IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID) Then
                strLockCode = Me.txtLockCode.Text
            End If

        End With

        '房间编号
        bytTempData = BitConverter.GetBytes(Me.intRoomID)
        ReDim bytData(bytTempData.Length - 1)

        bytTempData.CopyTo(bytData, 0)
        intPosition = bytTempData.Length

        '//锁房密码
        bytTempData = Encrypt(Encoding.Unicode.GetBytes(strLockCode.ToCharArray), IXRAVELNet.MusicWorld.CurrentUserInfo.SessionKey)
        ' Layout: room ID (2), code length (1), lock flag (1), encrypted new code, old-code length
        ' (1), encrypted old code. The length byte comes before the flag, but the code bytes come
        ' after it. An encrypted block longer than 255 bytes would overflow the Byte length and
        ' throw.
        bytDataLength = bytTempData.Length
        ' The upper bound gives length 2+2+n. With a 16-byte block, the array is 20 bytes: ID at
        ' 0-1, length at 2, flag at 3 and code at 4-19.
        ReDim Preserve bytData(bytData.Length + 2 + bytDataLength - 1)

        bytData(intPosition) = bytDataLength
        intPosition += 1

        '//锁房标志
        bytData(intPosition) = IIf(Me.chkLockRoom.Checked, 1, 0)
        intPosition += 1

        bytTempData.CopyTo(bytData, intPosition)
        intPosition += bytTempData.Length

        '确保锁房密码一致
        bytTempData = Encrypt(Encoding.Unicode.GetBytes(strOldLockCode.ToCharArray), IXRAVELNet.MusicWorld.CurrentUserInfo.SessionKey)
        bytDataLength = bytTempData.Length
        ' Here Length+n is used as the upper bound, which adds n+1 bytes: one for the length
        ' prefix and n for the data. With n=16, 20 grows to 37.
        ReDim Preserve bytData(bytData.Length + bytDataLength)

        bytData(intPosition) = bytDataLength
        intPosition += 1

        bytTempData.CopyTo(bytData, intPosition)
        intPosition += bytTempData.Length

        IXRAVELNet.SendToServer(ModuleID.MemberShip, clsNet.NetSubCode.LockRoom, bytData, False)

        '立即向服务器请求房间信息，更新缓冲区
        IXRAVELNet.RequestRoomInfo(Me.GetRoomIDString(Me.intRoomID))

    End Sub

    ''' <summary>
    ''' Builds the key for RequestRoomInfo from the cached room as "ClassID;ZoneID;0". For class 3
    ''' and zone 7 that is "3;7;0".
    ''' </summary>
    Private Function GetRoomIDString(ByVal intRoomID As Integer) As String

        Dim intRoomIndex As Integer

        intRoomIndex = GetRoomArrayID(intRoomID)

        With IXRAVELNet.MusicWorld.RoomInfo(intRoomIndex)
            Return .ClassID & ";" & .ZoneID & ";0"
        End With

    End Function

    ''' <summary>
    ''' Layout: room ID (2), name length (1), encrypted name, min level, max level, web-play flag,
    ''' remarks length as a 2-byte UShort, encrypted remarks. The remarks get a wider length field
    ''' than the name.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click

        If Me.nudMinLevel.Value > Me.nudMaxLevel.Value Then

            MessageBox(_frmMusicWorld, "最小级别不能大于最大级别", MsgBoxStyle.Exclamation, "IXRAVEL - 级别错误")
            Return

        End If

        Dim bytTempData() As Byte
        Dim bytData() As Byte
        Dim intPosition As Integer
        Dim bytDataLength As Byte

        '房间编号
        bytTempData = BitConverter.GetBytes(Me.intRoomID)
        ReDim bytData(bytTempData.Length - 1)

        bytTempData.CopyTo(bytData, 0)
        intPosition = bytTempData.Length

        '房间名称
        bytTempData = Encrypt(Encoding.Unicode.GetBytes(Me.txtRoomName.Text.Trim.ToCharArray), IXRAVELNet.MusicWorld.CurrentUserInfo.SessionKey)
        bytDataLength = bytTempData.Length
        ' The +4 covers the name length byte and the three 1-byte fields after the name. With a
        ' 16-byte name, the length is 22: name at 3-18, min at 19, max at 20, flag at 21.
        ReDim Preserve bytData(bytData.Length + 4 + bytDataLength - 1)

        bytData(intPosition) = bytDataLength
        intPosition += 1

        bytTempData.CopyTo(bytData, intPosition)
        intPosition += bytTempData.Length

        '级别
        bytData(intPosition) = Convert.ToByte(Me.nudMinLevel.Value)
        intPosition += 1

        bytData(intPosition) = Convert.ToByte(Me.nudMaxLevel.Value)
        intPosition += 1

        '互联网广播
        bytData(intPosition) = IIf(Me.chkWebPlay.Checked, 1, 0)
        intPosition += 1

        '房间介绍
        bytTempData = Encrypt(Encoding.Unicode.GetBytes(Me.txtRoomRemarks.Text.Trim.ToCharArray), IXRAVELNet.MusicWorld.CurrentUserInfo.SessionKey)

        Dim ushtDataLength As UShort
        ' Converting to UShort throws if the encrypted remarks are longer than 65535 bytes.
        ushtDataLength = bytTempData.Length
        Dim bytTempData2() As Byte
        bytTempData2 = BitConverter.GetBytes(ushtDataLength)

        ' Grows the array by exactly the two length bytes, and the next ReDim adds the remarks.
        ' With the 22-byte example and 40 bytes of remarks, the array ends at 64 bytes.
        ReDim Preserve bytData(bytData.Length + bytTempData2.Length - 1)

        bytTempData2.CopyTo(bytData, intPosition)
        intPosition += bytTempData2.Length


        ReDim Preserve bytData(bytData.Length + bytTempData.Length - 1)
        bytTempData.CopyTo(bytData, intPosition)
        intPosition += bytTempData.Length

        IXRAVELNet.SendToServer(ModuleID.MemberShip, clsNet.NetSubCode.RoomAttribute, bytData, False)

        IXRAVELNet.RequestRoomInfo(Me.GetRoomIDString(Me.intRoomID))

    End Sub

    ''' <summary>
    ''' Adds a master agent by member ID, and also sends the current user's ID so the server gets
    ''' both.
    ''' </summary>
    Private Sub btnAddMasterAgent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddMasterAgent.Click

        Me.txtNewMasterAgent.Text = Me.txtNewMasterAgent.Text.Trim

        ' IsNumeric only checks the text. The ID is still sent as encrypted Unicode text, not as a
        ' number.
        If IsNumeric(Me.txtNewMasterAgent.Text) Then

            Dim bytTempData() As Byte
            Dim bytData() As Byte
            Dim intPosition As Integer
            Dim bytDataLength As Byte

            '房间编号
            bytTempData = BitConverter.GetBytes(Me.intRoomID)
            ReDim bytData(bytTempData.Length - 1)

            bytTempData.CopyTo(bytData, 0)
            intPosition = bytTempData.Length

            '新代理主人ID
            bytTempData = Encrypt(Encoding.Unicode.GetBytes(Me.txtNewMasterAgent.Text.Trim.ToCharArray), IXRAVELNet.MusicWorld.CurrentUserInfo.SessionKey)
            bytDataLength = bytTempData.Length
            ' Upper bound Length+1+n-1 grows the array by the length byte plus n data bytes.
            ReDim Preserve bytData(bytData.Length + 1 + bytDataLength - 1)

            bytData(intPosition) = bytDataLength
            intPosition += 1

            bytTempData.CopyTo(bytData, intPosition)
            intPosition += bytTempData.Length

            bytTempData = Encrypt(Encoding.Unicode.GetBytes(CStr(IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID).Trim.ToCharArray), IXRAVELNet.MusicWorld.CurrentUserInfo.SessionKey)
            bytDataLength = bytTempData.Length
            ReDim Preserve bytData(bytData.Length + 1 + bytDataLength - 1)

            bytData(intPosition) = bytDataLength
            intPosition += 1

            bytTempData.CopyTo(bytData, intPosition)
            intPosition += bytTempData.Length

            IXRAVELNet.SendToServer(ModuleID.MemberShip, clsNet.NetSubCode.AddMasterAgent, bytData, False)

            IXRAVELNet.RequestRoomInfo(Me.GetRoomIDString(Me.intRoomID))

            ' As after removing a deputy, the list is rebuilt once the refreshed room info is in.
            Threading.Thread.Sleep(2000)
            Me.WriteRoomAttribute()

            Me.txtNewMasterAgent.Text = ""

        Else

            MsgBox("新代理主人ID必须是数字", MsgBoxStyle.Exclamation, "IXRAVEL - 增加代理主人")
            Return

        End If

    End Sub

    ''' <summary>
    ''' Removes the agent selected in the combo box. It uses the same layout as adding one: room ID,
    ''' then two length-prefixed encrypted IDs.
    ''' </summary>
    Private Sub btnDeleteCurrentMasterAgent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteCurrentMasterAgent.Click

        Dim bytTempData() As Byte
        Dim bytData() As Byte
        Dim intPosition As Integer
        Dim bytDataLength As Byte

        '房间编号
        bytTempData = BitConverter.GetBytes(Me.intRoomID)
        ReDim bytData(bytTempData.Length - 1)

        bytTempData.CopyTo(bytData, 0)
        intPosition = bytTempData.Length

        '代理主人ID
        bytTempData = Encrypt(Encoding.Unicode.GetBytes(CStr(Me.cbxMasterAgent.SelectedValue).Trim.ToCharArray), IXRAVELNet.MusicWorld.CurrentUserInfo.SessionKey)
        bytDataLength = bytTempData.Length
        ReDim Preserve bytData(bytData.Length + 1 + bytDataLength - 1)

        bytData(intPosition) = bytDataLength
        intPosition += 1

        bytTempData.CopyTo(bytData, intPosition)
        intPosition += bytTempData.Length

        bytTempData = Encrypt(Encoding.Unicode.GetBytes(CStr(IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID).Trim.ToCharArray), IXRAVELNet.MusicWorld.CurrentUserInfo.SessionKey)
        bytDataLength = bytTempData.Length
        ReDim Preserve bytData(bytData.Length + 1 + bytDataLength - 1)

        bytData(intPosition) = bytDataLength
        intPosition += 1

        bytTempData.CopyTo(bytData, intPosition)
        intPosition += bytTempData.Length

        IXRAVELNet.SendToServer(ModuleID.MemberShip, clsNet.NetSubCode.DeleteMasterAgent, bytData, False)

        IXRAVELNet.RequestRoomInfo(Me.GetRoomIDString(Me.intRoomID))

        ' This is the same two-second wait as in the add handler, so the rebuilt list reflects the
        ' cache after the pause.
        Threading.Thread.Sleep(2000)
        Me.WriteRoomAttribute()

    End Sub

    ''' <summary>
    ''' Reloads the form from the cache each time the list opens. Resetting DataSource rebuilds the
    ''' rows, so the selection may change.
    ''' </summary>
    Private Sub cbxMasterAgent_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxMasterAgent.DropDown

        Me.WriteRoomAttribute()

    End Sub

End Class
