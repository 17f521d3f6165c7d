' Lists the local MIDI files recorded in a local XML store in a read-only grid, lets the user
' filter them by level and keyword, and opens, plays or inspects the selected one. On load the
' form builds the grid columns, refreshes the XML store, restores the saved level filter, fills
' the grid and then closes the shared instrument. On dispose it stops playback, reopens the
' instrument and writes the level settings back. WriteMIDIInfo is the only path that fills the
' grid: it copies matching XML rows into a new DataTable whose column names match the grid
' columns' DataPropertyName values, and each action that can change the data calls it again. The
' context menu is rebuilt each time it opens, based on the player's status and whether a row is
' current.
Imports System.IO
Public Class frmLocalMIDIResource
    ''' <summary>
    ''' Attached to the grid in Load; its items are cleared and recreated on every Opening event, so
    ''' items added anywhere else would be lost.
    ''' </summary>
    Private MIDIFileMenu As New ContextMenuStrip '右键菜单
    ''' <summary>
    ''' One player serves the whole life of the form; its Status decides whether the menu offers
    ''' Play or Stop, and the Disposed handler stops it.
    ''' </summary>
    Private MIDIFileAPIPlayer As New clsMIDIFileAPIPlayer
    ' Read when the form is made, before it turns modal: under Mono the main window's menu reads
    ' as disabled while a modal dialog is up.
    Private bolFileMenuEnabled As Boolean = _frmMain.ms.Items("FileMenu").Enabled
    ''' <summary>
    ''' Runs after the Close and Dispose calls in btnExit_Click and OpenMIDIFile. It mirrors Load in
    ''' reverse: Load closes the instrument as its last step, so this reopens it once playback has
    ''' stopped.
    ''' </summary>
    Private Sub frmLocalMIDIResource_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed

        ''在窗体关闭时，停止播放本地MIDI
        MIDIFileAPIPlayer.StopMidi()
        '将通用乐器 恢复到被占用到之前
        IXRAVELInstrument.Open()
        '保存用户设置，比如指定的MIDI等级，是否显示指定MIDI等级
        Dim MemberXML As New clsMemberInfoXML(IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID)
        ' Built from the same MemberID that Load reads, so the level filter round-trips per
        ' member.
        MemberXML.ShowMIDILevel = nudMIDILevel.Value
        MemberXML.SpecifyShowMIDILevel = cbxMIDILevel.Checked
    End Sub

    ''' <summary>
    ''' Order matters here. DrawMIDIInfo must run before WriteMIDIInfo because the grid columns are
    ''' bound by DataPropertyName. The XML refresh must come first so newly found files appear, and
    ''' the saved settings must be restored first because the filter reads cbxMIDILevel and
    ''' nudMIDILevel.
    ''' </summary>
    Private Sub frmLocalMIDIResource_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '先绘制列名
        DrawMIDIInfo()
        Dim LocalMIDIFileXMLFile As New clsLocalMIDIFileXML
        LocalMIDIFileXMLFile.RefreshLocalMIDIFileXML() '刷新xml文件，把新添加的文件放入xml
        Dim MemberXML As New clsMemberInfoXML(IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID)
        '显示用户设置，比如指定的MIDI等级，是否显示指定MIDI等级
        ' NumericUpDown throws if the saved level is outside 0 to 10.
        nudMIDILevel.Value = MemberXML.ShowMIDILevel
        ' When this value differs from the designer default, CheckedChanged fires and sets
        ' nudMIDILevel.Enabled to match.
        cbxMIDILevel.Checked = MemberXML.SpecifyShowMIDILevel

        WriteMIDIInfo() '把MIDI文件信息显示到列表
        AddHandler MIDIFileMenu.Opening, AddressOf ShowMIDIFileMenu
        dgvMIDIInfo.ContextMenuStrip = MIDIFileMenu
        ' Calls the Opening handler once directly so the menu has its items and enabled state
        ' before it is first shown; the CancelEventArgs is never cancelled.
        ShowMIDIFileMenu(MIDIFileMenu, New System.ComponentModel.CancelEventArgs)

        '关闭通用乐器
        IXRAVELInstrument.Close()
    End Sub
    ''' <summary>
    ''' Handles MIDIFileMenu.Opening. Rebuilding on every opening lets the Play or Stop item follow
    ''' the player's current status.
    ''' </summary>
    Private Sub ShowMIDIFileMenu(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ''构建右键菜单
        Me.MIDIFileMenu.Items.Clear()

        Dim ShowMIDIFileAttributeMenu, OpenMIDIFileMenu As ToolStripMenuItem

        ' Stopped offers Play and Playing offers Stop. Any other value adds neither item.
        Select Case MIDIFileAPIPlayer.Status
            Case clsMIDIFileAPIPlayer.enumMIDIPlayerStatus.Stopped
                Dim PlayLocalMIDIMenu As Object
                PlayLocalMIDIMenu = New ToolStripMenuItem("播放MIDI", Nothing, AddressOf PlayMIDIFile)
                MIDIFileMenu.Items.Add(PlayLocalMIDIMenu)
            Case clsMIDIFileAPIPlayer.enumMIDIPlayerStatus.Playing
                Dim StopPlayMenu As Object
                StopPlayMenu = New ToolStripMenuItem("停止MIDI", Nothing, AddressOf StopPlayMIDIFile)
                MIDIFileMenu.Items.Add(StopPlayMenu)
        End Select


        OpenMIDIFileMenu = New ToolStripMenuItem("打开MIDI", Nothing, AddressOf OpenMIDIFileMenu_Click)
        MIDIFileMenu.Items.Add(OpenMIDIFileMenu)
        ' Uses the snapshot taken when the form was created, not the main menu's live state.
        If bolFileMenuEnabled = True Then
            OpenMIDIFileMenu.Enabled = True
        Else
            OpenMIDIFileMenu.Enabled = False
        End If

        ShowMIDIFileAttributeMenu = New ToolStripMenuItem("详细信息", Nothing, AddressOf MIDIFileAttribute)
        MIDIFileMenu.Items.Add(ShowMIDIFileAttributeMenu)
        ' This enables or disables the whole menu strip, not just the details item, so with no
        ' current row (for example an empty grid) none of the items can be used. That is what lets
        ' the click handlers below read CurrentRow without a check.
        If IsNothing(dgvMIDIInfo.CurrentRow) = False Then
            MIDIFileMenu.Enabled = True
        Else
            MIDIFileMenu.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Passes the full path from the hidden MIDIFileName column. The grid is rebuilt after the
    ''' modal dialog closes, so any edits made there show up.
    ''' </summary>
    Private Sub MIDIFileAttribute(ByVal sender As System.Object, ByVal e As System.EventArgs)
        '显示MIDI文件信息
        Dim frmMIDIFileAttribute As New frmMIDIFileAttribute
        frmMIDIFileAttribute.strType = "LocalMIDIFile"

        frmMIDIFileAttribute.MIDIFileName = dgvMIDIInfo.CurrentRow.Cells("MIDIFileName").Value
        frmMIDIFileAttribute.ShowDialog()
        WriteMIDIInfo() '重新写人数据，可能修改了文件信息
    End Sub
    ''' <summary>
    ''' Reads CurrentRow without a null check; the menu is disabled when there is none.
    ''' </summary>
    Private Sub OpenMIDIFileMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        '打开MIDI文件，单开一个音乐窗口
        OpenMIDIFile(dgvMIDIInfo.CurrentRow.Cells("MIDIFileName").Value)
    End Sub
    ''' <summary>
    ''' Hides the music-world window and hands the path to the main window. It then closes and
    ''' disposes this form, which runs the Disposed handler, so the main window's OpenMIDI runs
    ''' while the instrument is still closed and the instrument reopens only afterwards.
    ''' </summary>
    Private Sub OpenMIDIFile(ByVal strMIDIFile As String)
        '打开MIDI文件，单开一个音乐窗口
        _frmMusicWorld.Hide()
        _frmMain.OpenMIDI(strMIDIFile)
        Close()
        Dispose() '关闭当前窗口

    End Sub

    ''' <summary>
    ''' The menu switches back to Play only when it is next opened and rebuilt.
    ''' </summary>
    Private Sub StopPlayMIDIFile(ByVal sender As System.Object, ByVal e As System.EventArgs)
        '停止播放MIDI文件
        MIDIFileAPIPlayer.StopMidi()
    End Sub
    ''' <summary>
    ''' Plays the full path from the hidden column, not the displayed file name.
    ''' </summary>
    Private Sub PlayMIDIFile(ByVal sender As System.Object, ByVal e As System.EventArgs)
        '播放MIDI文件播放选中的MIDI文件
        MIDIFileAPIPlayer.PlayMidiFile(dgvMIDIInfo.CurrentRow.Cells("MIDIFileName").Value)
    End Sub
#Region "绘制资源列表"
    ''' <summary>
    ''' Called once, from Load. Each column's Name and DataPropertyName equal a DataTable column
    ''' name in WriteMIDIInfo, so binding fills these configured columns. The cell lookups by
    ''' "MIDIFileName" elsewhere depend on these names.
    ''' </summary>
    Private Sub DrawMIDIInfo()
        With dgvMIDIInfo
            .DefaultCellStyle.WrapMode = DataGridViewTriState.True      '允许显示多行文本
            .BackgroundColor = Color.White  '背景白色
            .BorderStyle = BorderStyle.Fixed3D  '外观立体化
            .RowHeadersVisible = False   '第一列变白
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect    '选择整行
            .MultiSelect = False    '只可以单行选择
            .AllowUserToResizeColumns = False  '禁止用户改变列大小
            .AllowUserToResizeRows = False  '禁止用户改变行大小
            .AllowUserToAddRows = False  '禁止用户添加行
            .ReadOnly = True '只读,不能编辑

            .Columns.Add("ID", "编号")
            With .Columns("ID")
                .DataPropertyName = "ID"    '设置绑定之字段
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter   '列名居中对齐
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter   '内容居中对齐
                .SortMode = DataGridViewColumnSortMode.Automatic '自动排序，点击标题可以实现排序
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells   '根据内容自动改变列的宽度 
            End With
            ' Hidden column holding the full path; the open, play and details actions all read it
            ' from CurrentRow.
            .Columns.Add("MIDIFileName", "MIDI名称")
            With .Columns("MIDIFileName")
                .DataPropertyName = "MIDIFileName"    '设置绑定之字段
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter   '列名居中对齐
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft   '内容离中对齐
                .SortMode = DataGridViewColumnSortMode.Automatic ' 自动排序，点击标题可以实现排序
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells   '根据内容自动改变列的宽度 
                .Visible = False '不可见
            End With
            ' Visible name column, filled with Path.GetFileName of the full path.
            .Columns.Add("MIDIOnlyFileName", "MIDI名称")
            With .Columns("MIDIOnlyFileName")
                .DataPropertyName = "MIDIOnlyFileName"    '设置绑定之字段
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter   '列名居中对齐
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft   '内容离中对齐
                .SortMode = DataGridViewColumnSortMode.Automatic ' 自动排序，点击标题可以实现排序
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells   '根据内容自动改变列的宽度 
            End With

            .Columns.Add("Level", "级别")
            With .Columns("Level")
                .DataPropertyName = "Level"    '设置绑定之字段
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter   '列名居中对齐
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter   '内容居中对齐
                .SortMode = DataGridViewColumnSortMode.Automatic ' 自动排序，点击标题可以实现排序
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells   '根据内容自动改变列的宽度 
            End With
            .Columns.Add("Rating", "评分")
            With .Columns("Rating")
                .DataPropertyName = "Rating"    '设置绑定之字段
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter   '列名居中对齐
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter   '内容居中对齐
                .SortMode = DataGridViewColumnSortMode.Automatic ' 自动排序，点击标题可以实现排序
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells   '根据内容自动改变列的宽度 
            End With

            .Columns.Add("Difficulty", "难度")
            With .Columns("Difficulty")
                .DataPropertyName = "Difficulty"    '设置绑定之字段
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter   '列名居中对齐
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter   '内容居中对齐
                .SortMode = DataGridViewColumnSortMode.Automatic ' 自动排序，点击标题可以实现排序
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells   '根据内容自动改变列的宽度 
            End With
            .Columns.Add("Fingers", "指法")
            With .Columns("Fingers")
                .DataPropertyName = "Fingers"    '设置绑定之字段
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter   '列名居中对齐
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter   '内容居中对齐
                .SortMode = DataGridViewColumnSortMode.Automatic '自动排序，点击标题可以实现排序
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells   '根据内容自动改变列的宽度 
            End With
            .Columns.Add("MIDILength", "长度")
            With .Columns("MIDILength")
                .DataPropertyName = "MIDILength"    '设置绑定之字段
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter   '列名居中对齐
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter   '内容居中对齐
                .SortMode = DataGridViewColumnSortMode.Automatic ''自动排序，点击标题可以实现排序
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells   '根据内容自动改变列的宽度 
            End With
            .Columns.Add("DownloadNum", "下载")
            With .Columns("DownloadNum")
                .DataPropertyName = "DownloadNum"    '设置绑定之字段
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter   '列名居中对齐
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter   '内容居中对齐
                .SortMode = DataGridViewColumnSortMode.Automatic ''自动排序，点击标题可以实现排序
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells   '根据内容自动改变列的宽度 
            End With

            .Columns.Add("ReviewNum", "评论")
            With .Columns("ReviewNum")
                .DataPropertyName = "ReviewNum"    '设置绑定之字段
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter   '列名居中对齐
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter   '内容居中对齐
                .SortMode = DataGridViewColumnSortMode.Automatic ''自动排序，点击标题可以实现排序
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells   '根据内容自动改变列的宽度 
            End With
            .Columns.Add("Rank", "排名")
            With .Columns("Rank")
                .DataPropertyName = "Rank"    '设置绑定之字段
                .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter   '列名居中对齐
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter   '内容居中对齐
                .SortMode = DataGridViewColumnSortMode.Automatic ''自动排序，点击标题可以实现排序
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells   '根据内容自动改变列的宽度 
            End With
        End With
    End Sub
    ''' <summary>
    ''' Makes user text match literally inside a DataTable LIKE pattern. Brackets and the % and *
    ''' wildcards are wrapped in brackets, and a single quote is doubled so it cannot close the
    ''' string literal. Example: 50%'s becomes 50[%]''s.
    ''' </summary>
    Private Function EscapeFilterLike(ByVal strValue As String) As String
        '转义过滤表达式中的特殊字符
        Dim sbValue As New System.Text.StringBuilder
        For Each chValue As Char In strValue
            Select Case chValue
                Case "["c, "]"c, "%"c, "*"c
                    sbValue.Append("[").Append(chValue).Append("]")
                Case "'"c
                    sbValue.Append("''")
                Case Else
                    sbValue.Append(chValue)
            End Select
        Next
        Return sbValue.ToString
    End Function
    ''' <summary>
    ''' Builds a new DataTable on every call and binds it in place of the previous one. ID,
    ''' DownloadNum and ReviewNum are Int32 so the grid's automatic sort orders them numerically;
    ''' the other columns hold formatted text, so they are strings.
    ''' </summary>
    Private Sub WriteMIDIInfo()
        ''把MIDI文件信息读入DataGridView
        Dim dtMIDIFile As New DataTable
        dim dcAdd as DataColumn

        dcAdd = New DataColumn("ID")
        dcAdd.DataType = Type.GetType("System.Int32")
        dtMIDIFile.Columns.Add(dcAdd)

        dcAdd = New DataColumn("MIDIFileName")
        dcAdd.DataType = Type.GetType("System.String")
        dtMIDIFile.Columns.Add(dcAdd)

        dcAdd = New DataColumn("MIDIOnlyFileName")
        dcAdd.DataType = Type.GetType("System.String")
        dtMIDIFile.Columns.Add(dcAdd)

        dcAdd = New DataColumn("Level")
        dcAdd.DataType = Type.GetType("System.String")
        dtMIDIFile.Columns.Add(dcAdd)

        dcAdd = New DataColumn("Rating")
        dcAdd.DataType = Type.GetType("System.String")
        dtMIDIFile.Columns.Add(dcAdd)

        dcAdd = New DataColumn("Difficulty")
        dcAdd.DataType = Type.GetType("System.String")
        dtMIDIFile.Columns.Add(dcAdd)

        dcAdd = New DataColumn("Fingers")
        dcAdd.DataType = Type.GetType("System.String")
        dtMIDIFile.Columns.Add(dcAdd)

        dcAdd = New DataColumn("MIDILength")
        dcAdd.DataType = Type.GetType("System.String")
        dtMIDIFile.Columns.Add(dcAdd)

        dcAdd = New DataColumn("DownloadNum")
        dcAdd.DataType = Type.GetType("System.Int32")
        dtMIDIFile.Columns.Add(dcAdd)

        dcAdd = New DataColumn("ReviewNum")
        dcAdd.DataType = Type.GetType("System.Int32")
        dtMIDIFile.Columns.Add(dcAdd)

        dcAdd = New DataColumn("Rank")
        dcAdd.DataType = Type.GetType("System.String")
        dtMIDIFile.Columns.Add(dcAdd)

        Dim dsMIDIFile As New DataSet
        Dim drMIDIFile(), drMIDIResult, drScore() As DataRow
        ' The code below expects the loaded DataSet to contain the tables LocalMIDIFile and
        ' HighestScore.
        dsMIDIFile = ReadXmlFileToDataSet(strLocalMIDIXMLFile)  '读取本地MIDI的xml文件

        ' Level -1 marks entries whose details have not been filled in; the display further down
        ' also shows -1 as blank. The requests go out per row, but this call keeps using the
        ' DataSet already read above.
        drMIDIFile = dsMIDIFile.Tables("LocalMIDIFile").Select("ID>0 and Level=-1", "ID") '取得所有新加的MIDI
        Dim i As Integer
        If drMIDIFile.Length > 0 Then '有新加的MIDI向服务器请求详细信息
            For i = 0 To drMIDIFile.Length - 1
                IXRAVELNet.RequestMIDIDetailsInfo(drMIDIFile(i)("ID"), drMIDIFile(i)("EditTime"))
                IXRAVELNet.RequestMIDIDynamicInfo(drMIDIFile(i)("ID"))
                ' A personal high score is requested only when a member is logged in, that is,
                ' when MemberID is above 0.
                If IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID > 0 Then '登陆了向服务器请求个人成绩
                    IXRAVELNet.RequestMIDIHighestScore(drMIDIFile(i)("ID"), IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID)
                End If
            Next i
        End If
        ''h获取需要按级别过滤条件
        Dim strMIDIFilter As String = ""
        ' Builds the level condition from the spinner value, for example Level=3.
        If cbxMIDILevel.Checked = True Then
            strMIDIFilter = "Level=" & nudMIDILevel.Value
        End If
        ''获取MIDI名过滤条件
        txtMIDIName.Text = txtMIDIName.Text.Trim
        ' The textbox is trimmed and written back above, so a keyword of only spaces adds no
        ' condition.
        If txtMIDIName.Text <> "" Then
            Dim strKeyword As String = EscapeFilterLike(txtMIDIName.Text)
            ' The keyword is matched as a substring of any of five fields. When a level condition
            ' already exists, the OR group is put in parentheses so the AND applies to all five,
            ' for example Level=3 and (Title like '%rain%' or ...). An empty filter string selects
            ' every row.
            If strMIDIFilter = "" Then
                strMIDIFilter = "Title like '%" & strKeyword & "%' or MIDIAlias like '%" & strKeyword & "%' or Author like '%" & strKeyword & "%' or Category like '%" & strKeyword & "%' or Remarks like '%" & strKeyword & "%'"
            Else
                strMIDIFilter = strMIDIFilter & " and (Title like '%" & strKeyword & "%' or MIDIAlias like '%" & strKeyword & "%' or Author like '%" & strKeyword & "%' or Category like '%" & strKeyword & "%' or Remarks like '%" & strKeyword & "%')"


            End If
        End If
        '获取最终要将哪些MIDI显示在列表
        drMIDIFile = dsMIDIFile.Tables("LocalMIDIFile").Select(strMIDIFilter, "ID")
        Dim j As Integer
        ' Filtered rows are already sorted by ID; each new row is added first and then filled
        ' through index Count - 1, which is that new row.
        If drMIDIFile.Length > 0 Then
            For j = 0 To drMIDIFile.Length - 1
                drMIDIResult = dtMIDIFile.NewRow
                dtMIDIFile.Rows.Add(drMIDIResult)
                dtMIDIFile.Rows(dtMIDIFile.Rows.Count - 1)("ID") = drMIDIFile(j)("ID")
                dtMIDIFile.Rows(dtMIDIFile.Rows.Count - 1)("MIDIFileName") = drMIDIFile(j)("MIDIFileName")
                ' Keeps only the file name for display, for example C:\midi\song.mid gives
                ' song.mid.
                dtMIDIFile.Rows(dtMIDIFile.Rows.Count - 1)("MIDIOnlyFileName") = Path.GetFileName(drMIDIFile(j)("MIDIFileName"))
                ' Shows the -1 "not yet filled in" level as blank.
                dtMIDIFile.Rows(dtMIDIFile.Rows.Count - 1)("Level") = IIf(drMIDIFile(j)("Level") = -1, "", drMIDIFile(j)("Level"))
                dtMIDIFile.Rows(dtMIDIFile.Rows.Count - 1)("Rating") = drMIDIFile(j)("Rating")
                ' Two decimal places, for example 2.5 is shown as 2.50.
                dtMIDIFile.Rows(dtMIDIFile.Rows.Count - 1)("Difficulty") = Format(drMIDIFile(j)("Difficulty"), "0.00")
                dtMIDIFile.Rows(dtMIDIFile.Rows.Count - 1)("Fingers") = IIf(drMIDIFile(j)("Fingers") = True, "√", "")
                ' MIDILength is in milliseconds. It is divided by 1000, added to midnight and
                ' shown as minutes and seconds: 185000 gives 03:05. Because only minutes and
                ' seconds are shown, 3700000 ms (one hour 100 seconds) shows as 01:40.
                dtMIDIFile.Rows(dtMIDIFile.Rows.Count - 1)("MIDILength") = Format(DateAdd(DateInterval.Second, drMIDIFile(j)("MIDILength") / 1000, CDate("0:0")), "mm:ss")
                dtMIDIFile.Rows(dtMIDIFile.Rows.Count - 1)("DownloadNum") = drMIDIFile(j)("DownloadNum")
                dtMIDIFile.Rows(dtMIDIFile.Rows.Count - 1)("ReviewNum") = drMIDIFile(j)("ReviewNum")
                ' When nobody is logged in the filter asks for MemberID 0. Among matching scores,
                ' the best hit rate wins, then the best score, and that row's Rank is shown.
                drScore = dsMIDIFile.Tables("HighestScore").Select("ID=" & drMIDIFile(j)("ID") & " and MemberID=" & IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID & "", "HitRate desc,Score desc")
                If drScore.Length > 0 Then
                    dtMIDIFile.Rows(dtMIDIFile.Rows.Count - 1)("Rank") = drScore(0)("Rank")
                Else
                    dtMIDIFile.Rows(dtMIDIFile.Rows.Count - 1)("Rank") = ""
                End If

            Next

        End If
        ' Btn Open is enabled only when at least one row is shown, so its handler always has a
        ' current row.
        dgvMIDIInfo.DataSource = dtMIDIFile
        If dtMIDIFile.Rows.Count > 0 Then
            btnOpen.Enabled = True
        Else
            btnOpen.Enabled = False
        End If


        ' Resized after binding because the content has just changed.
        dgvMIDIInfo.AutoResizeColumns()
        dgvMIDIInfo.AutoResizeRows()
        ' Counts the filtered rows, not every entry in the XML.
        lblMIDIFileNum.Text = "MIDI文件数：" & drMIDIFile.Length
    End Sub
#End Region

    ''' <summary>
    ''' Repeats the Load sequence after the directory dialog closes, so that files in added
    ''' directories enter the XML before the grid is rebuilt.
    ''' </summary>
    Private Sub btnManageMIDIPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnManageMIDIPath.Click
        '管理本地MIDI目录
        Dim frmManageLocalMIDIPath As New frmManageLocalMIDIPath
        frmManageLocalMIDIPath.ShowDialog()
        Dim LocalMIDIFileXMLFile As New clsLocalMIDIFileXML
        LocalMIDIFileXMLFile.RefreshLocalMIDIFileXML() '刷新xml文件，把新添加的文件放入xml
        WriteMIDIInfo()

    End Sub

    ''' <summary>
    ''' Double-clicking a header cell gives RowIndex -1, which the check below ignores.
    ''' </summary>
    Private Sub dgvMIDIInfo_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvMIDIInfo.CellDoubleClick
        '双击打开MIDI文件
        If e.RowIndex < 0 Then Exit Sub
        OpenMIDIFile(dgvMIDIInfo.CurrentRow.Cells("MIDIFileName").Value)
    End Sub

    ''' <summary>
    ''' Right-clicking does not move the current cell by default.
    ''' </summary>
    Private Sub dgvMIDIInfo_CellMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvMIDIInfo.CellMouseDown
        ' Moves the current cell to the first column of the right-clicked row, so CurrentRow,
        ' which every menu action reads, is that row.
        If e.Button = MouseButtons.Right And e.RowIndex >= 0 Then
            '右键选择一个单元格时，也设置所在行为当前选择行
            dgvMIDIInfo.CurrentCell = dgvMIDIInfo.Item(0, e.RowIndex)
            dgvMIDIInfo.Rows(e.RowIndex).Selected = True
        End If
    End Sub

    ''' <summary>
    ''' Dispose raises the Disposed handler, which stops playback, reopens the instrument and saves
    ''' the level settings.
    ''' </summary>
    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Close()
        Dispose()
    End Sub

    ''' <summary>
    ''' The spinner's value is used in the filter only while this box is checked.
    ''' </summary>
    Private Sub cbxMIDILevel_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxMIDILevel.CheckedChanged
        '指定MIDI级别时才可以修改级别
        nudMIDILevel.Enabled = cbxMIDILevel.Checked
    End Sub

    ''' <summary>
    ''' Rebuilding also resends the detail requests for any entries still at level -1, because
    ''' WriteMIDIInfo always does this.
    ''' </summary>
    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        '根据查询条件搜索文件
        WriteMIDIInfo()
    End Sub

    ''' <summary>
    ''' This button is disabled when the grid is empty, so CurrentRow is set here.
    ''' </summary>
    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click
        '打开文件
        OpenMIDIFile(dgvMIDIInfo.CurrentRow.Cells("MIDIFileName").Value)
    End Sub
End Class
