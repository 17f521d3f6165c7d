' Searches a server's MIDI resource catalogue, lists the results in a grid, and lets the user
' play, inspect or download the selected entry. A search sends a packed byte request and starts a
' timer that polls the shared ReceiverMIDIInfo flag. Once that flag turns True, WriteMIDIInfo
' rebuilds the grid from the shared DownloadMIDIInfo array and PageCount, which nothing in this
' class assigns. Row actions read the ID, name, level and hidden creation time from the selected
' row. Play and details fetch a copy into My Music through DownloadTempMIDIFile, while download
' stores a named copy under the program's MIDI folder, records it in the local XML and reports it
' to the server. Loading the form closes the instrument and disposing it stops playback and
' reopens it, so the two steps must stay paired.
Imports System.IO

Partial Public Class frmDownloadMIDI
    ''' <summary>
    ''' Search results for the current page; nothing in this class assigns it, and only
    ''' WriteMIDIInfo reads it, turning each element into one grid row in array order.
    ''' </summary>
    Public Shared DownloadMIDIInfo() As strucDownloadMIDIInfo
    ''' <summary>
    ''' Total pages of the last search; WriteMIDIInfo shows it in the group box title and makes it
    ''' nudPage's upper bound.
    ''' </summary>
    Public Shared PageCount As Integer
    ''' <summary>
    ''' Turns True when results are ready; the timer polls it, and both btnSearch_Click and the tick
    ''' reset it to False.
    ''' </summary>
    Public Shared ReceiverMIDIInfo As Boolean

    ''' <summary>
    ''' The items are rebuilt on every opening, so the first item follows the player's status at
    ''' that moment.
    ''' </summary>
    Private DownloadMIDIFileMenu As New ContextMenuStrip      '右键下载
    Private MIDIFileAPIPlayer As New clsMIDIFileAPIPlayer     '播放及停止

    ''' <summary>
    ''' One search result as received. Each field except EditTime and Uploader fills a grid column
    ''' of the same name, with Fingers shown as a tick.
    ''' </summary>
    Public Structure strucDownloadMIDIInfo        '下载MIDI文件信息
        Dim ID As Integer            '编号
        Dim MIDIName As String       'MIDI名称
        Dim Level As Integer         'MIDI级别
        Dim Fingers As Boolean       '指法
        Dim DownloadNum As Integer   '下载次数
        Dim ReviewNum As Integer     '评论数
        Dim Rating As Integer        '评分
        Dim CreatTime As Date        '创建时间
        Dim EditTime As Date         '编辑时间
        Dim Uploader As clsLocalMIDIFileXML.strucMemberInfo    '上传者 MemberID  MemberNickName
    End Structure

    ''' <summary>
    ''' Counterpart of Load: stops any playback and reopens the instrument that Load closed.
    ''' </summary>
    Private Sub frmDownloadMIDI_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        MIDIFileAPIPlayer.StopMidi()
        IXRAVELInstrument.Open()
    End Sub

    ''' <summary>
    ''' The grid columns are built first so that WriteMIDIInfo's DataTable binds to them by
    ''' DataPropertyName. The menu is filled once up front so it already has items when first shown,
    ''' and the instrument stays closed while the form lives.
    ''' </summary>
    Private Sub frmDownloadMIDI_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        DrawMIDIInfo()
        AddHandler DownloadMIDIFileMenu.Opening, AddressOf ShowDownloadMIDIFileMenu
        dgvMIDIInfo.ContextMenuStrip = DownloadMIDIFileMenu
        ShowDownloadMIDIFileMenu(DownloadMIDIFileMenu, New System.ComponentModel.CancelEventArgs())
        IXRAVELInstrument.Close()
    End Sub

    ''' <summary>
    ''' Player status picks Play or Stop as the first item; any other status adds neither, leaving
    ''' only Download and Details. DownloadMIDIFile takes no parameters, and VB's relaxed delegate
    ''' conversion lets AddressOf bind it as a click handler.
    ''' </summary>
    Private Sub ShowDownloadMIDIFileMenu(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim itemMenuDetailInfo, itemMenuPlayMIDI, itemMenuStopMIDI, itemMenuDownloadMIDI As Object

        DownloadMIDIFileMenu.Items.Clear()

        Select Case MIDIFileAPIPlayer.Status
            Case clsMIDIFileAPIPlayer.enumMIDIPlayerStatus.Stopped
                itemMenuPlayMIDI = New ToolStripMenuItem("播放MIDI", Nothing, AddressOf PlayMIDIFile)
                DownloadMIDIFileMenu.Items.Add(itemMenuPlayMIDI)
            Case clsMIDIFileAPIPlayer.enumMIDIPlayerStatus.Playing
                itemMenuStopMIDI = New ToolStripMenuItem("停止MIDI", Nothing, AddressOf StopMIDI)
                DownloadMIDIFileMenu.Items.Add(itemMenuStopMIDI)
        End Select

        itemMenuDownloadMIDI = New ToolStripMenuItem("下载MIDI", Nothing, AddressOf DownloadMIDIFile)
        DownloadMIDIFileMenu.Items.Add(itemMenuDownloadMIDI)

        itemMenuDetailInfo = New ToolStripMenuItem("详细信息", Nothing, AddressOf MIDIFileAttribute)
        DownloadMIDIFileMenu.Items.Add(itemMenuDetailInfo)
    End Sub

    Private Sub MIDIFileAttribute(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Acts on the selected row; CellMouseDown selects the row under a right-click before the
        ' menu opens. On an empty grid there is none.
        If dgvMIDIInfo.SelectedRows.Count = 0 Then Exit Sub
        ' Cell values come back from the untyped DataTable as text and are turned into Date and
        ' Integer by implicit VB conversion; CreatTime is hidden in the grid but needed for the
        ' server path.
        Dim dateCreateTime As Date = dgvMIDIInfo.SelectedRows(0).Cells("CreatTime").Value
        Dim intMIDIFileID As Integer = dgvMIDIInfo.SelectedRows(0).Cells("ID").Value
        Dim strMIDIName As String = dgvMIDIInfo.SelectedRows(0).Cells("MIDIName").Value
        Dim strFilePath As String

        ' Playback stops first, because DownloadTempMIDIFile may delete and rewrite the same My
        ' Music path that PlayMIDIFile handed to the player.
        MIDIFileAPIPlayer.StopMidi()
        strFilePath = DownloadTempMIDIFile(intMIDIFileID, strMIDIName, dateCreateTime)

        If strFilePath <> "" Then
            Dim objLocalMIDIFileXML As New clsLocalMIDIFileXML
            Dim structMIDIFileInfo As New clsLocalMIDIFileXML.strucMIDIFileInfo

            ' The "NetMIDIFile" key matches the strType given to the dialog below. An ID of 0 or
            ' less skips every server request, but the dialog still opens.
            structMIDIFileInfo = objLocalMIDIFileXML.GetMIDIFileInfoFromXML("NetMIDIFile", strFilePath)
            If structMIDIFileInfo.ID > 0 Then
                IXRAVELNet.RequestMIDIDetailsInfo(structMIDIFileInfo.ID, structMIDIFileInfo.EditTime)
                IXRAVELNet.RequestMIDIDynamicInfo(structMIDIFileInfo.ID)
                ' The high score is requested only for a logged-in member, meaning a positive
                ' MemberID.
                If IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID > 0 Then
                    IXRAVELNet.RequestMIDIHighestScore(structMIDIFileInfo.ID, IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID)
                End If
            End If

            Dim frmMIDIFileAttribute As New frmMIDIFileAttribute
            frmMIDIFileAttribute.strType = "NetMIDIFile"
            frmMIDIFileAttribute.MIDIFileName = strFilePath
            frmMIDIFileAttribute.ShowDialog()
        Else
            MsgBox("获得 IXRAVEL 网络MIDI资源《" & strMIDIName & "》详细信息失败。", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "IXRAVEL - 获得 IXRAVEL 网络MIDI资源详细信息")
        End If
    End Sub

    Private Sub StopMIDI(ByVal sender As Object, ByVal e As System.EventArgs)
        MIDIFileAPIPlayer.StopMidi()
    End Sub

    Private Sub PlayMIDIFile(ByVal sender As Object, ByVal e As System.EventArgs)
        If dgvMIDIInfo.SelectedRows.Count = 0 Then Exit Sub
        Dim dateCreateTime As Date = dgvMIDIInfo.SelectedRows(0).Cells("CreatTime").Value
        Dim intMIDIFileID As Integer = dgvMIDIInfo.SelectedRows(0).Cells("ID").Value
        Dim strMIDIName As String = dgvMIDIInfo.SelectedRows(0).Cells("MIDIName").Value
        Dim strFilePath As String

        ' A cached copy whose embedded ID matches is reused, so replaying a tune does not download
        ' it again.
        strFilePath = DownloadTempMIDIFile(intMIDIFileID, strMIDIName, dateCreateTime)

        If strFilePath <> "" Then
            MIDIFileAPIPlayer.PlayMidiFile(strFilePath)
        Else
            MsgBox("播放 IXRAVEL 网络MIDI资源《" & strMIDIName & "》失败。", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "IXRAVEL - 播放 IXRAVEL 网络MIDI资源")
        End If
    End Sub

    ''' <summary>
    ''' Returns the path of ID.mid in the user's My Music folder, or "" when the download throws.
    ''' The server folder comes from the creation date: month 3 formats as "03", so ID 42 is fetched
    ''' as 42.mid from the year/03/day folder.
    ''' </summary>
    Private Function DownloadTempMIDIFile(ByVal intMIDIID As Integer, ByVal strMIDIName As String, ByVal DateCreatTime As Date) As String
        Dim strFilePath, strFileName, strMyMusic, strServerPath, strServerFileName As String
        Dim wcDownloadMIDIFile As System.Net.WebClient
        Dim intCurrentMIDIFileResourceID As Integer

        strServerPath = "http://" & IXRAVELNet.WebServer & "/data/MIDIResourcesData/" & Format(DateCreatTime, "yyyy") & "/" & Format(DateCreatTime, "MM") & "/" & Format(DateCreatTime, "dd")
        strMyMusic = Environment.GetFolderPath(Environment.SpecialFolder.MyMusic)
        strServerFileName = intMIDIID & ".mid"
        strFileName = intMIDIID & ".mid"


        ' A nonempty DirAndMd result is taken to mean a file of that name is present. Its embedded
        ' resource ID then decides between reuse and replacement, and a file without one reads as
        ' 0 and is replaced.
        If DirAndMd(strMyMusic, strFileName) <> "" Then
            intCurrentMIDIFileResourceID = GetMIDIFileResourceID(strMyMusic & "\" & strFileName)
            If intMIDIID = intCurrentMIDIFileResourceID Then
                strFilePath = strMyMusic & "\" & strFileName
                Return strFilePath
            Else
                Kill(strMyMusic & "\" & strFileName)
            End If
        End If

        wcDownloadMIDIFile = New Net.WebClient
        Try
            ' Overwrite is on and the timeout is 100000 ms. Any exception, including a file
            ' missing on the server, becomes the "" failure result.
            My.Computer.Network.DownloadFile(strServerPath & "/" & strServerFileName, strMyMusic & "\" & strFileName, "", "", False, 100000, True)
        Catch ex As Exception
            strFilePath = ""
            Return strFilePath
        End Try
        strFilePath = strMyMusic & "\" & strFileName

        Return strFilePath
    End Function

    ''' <summary>
    ''' Columns are added by name, with DataPropertyName equal to the DataTable column names in
    ''' WriteMIDIInfo. Renaming either side breaks the binding and the Cells("...") lookups in the
    ''' row actions.
    ''' </summary>
    Private Sub DrawMIDIInfo()
        With dgvMIDIInfo
            .DefaultCellStyle.WrapMode = DataGridViewTriState.True     '设置AutoSizeRowsMode无效

            .BackgroundColor = Color.White
            .BorderStyle = BorderStyle.Fixed3D

            .RowHeadersVisible = False            '不显示左边的选定列

            .SelectionMode = DataGridViewSelectionMode.FullRowSelect  ' FullRowSelect 选定行
            .MultiSelect = False                                      '禁止多行选定

            .AllowUserToResizeColumns = False     ' DataGridView控件不能调整列宽
            .AllowUserToResizeRows = False        ' DataGridView控件不能调整行高
            .AllowUserToAddRows = False           '不允许使用者添加行
            .ReadOnly = True                      'DataGridView控件内的单元格不能编辑

            .Columns.Add("ID", "编号")
            .Columns("ID").DataPropertyName = "ID"
            .Columns("ID").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("ID").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("ID").SortMode = DataGridViewColumnSortMode.NotSortable    ' NotSortable 不能排序
            .Columns("ID").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

            .Columns.Add("MIDIName", "MIDI名称")
            .Columns("MIDIName").DataPropertyName = "MIDIName"
            .Columns("MIDIName").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("MIDIName").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns("MIDIName").SortMode = DataGridViewColumnSortMode.NotSortable    ' NotSortable 不能排序
            .Columns("MIDIName").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

            .Columns.Add("Level", "级别")
            .Columns("Level").DataPropertyName = "Level"
            .Columns("Level").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Level").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Level").SortMode = DataGridViewColumnSortMode.NotSortable    ' NotSortable 不能排序
            .Columns("Level").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

            .Columns.Add("Rating", "评分")
            .Columns("Rating").DataPropertyName = "Rating"
            .Columns("Rating").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Rating").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Rating").SortMode = DataGridViewColumnSortMode.NotSortable    ' NotSortable 不能排序
            .Columns("Rating").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

            .Columns.Add("Fingers", "指法")
            .Columns("Fingers").DataPropertyName = "Fingers"
            .Columns("Fingers").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Fingers").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Fingers").SortMode = DataGridViewColumnSortMode.NotSortable    ' NotSortable 不能排序
            .Columns("Fingers").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

            .Columns.Add("DownloadNum", "下载")
            .Columns("DownloadNum").DataPropertyName = "DownloadNum"
            .Columns("DownloadNum").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("DownloadNum").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("DownloadNum").SortMode = DataGridViewColumnSortMode.NotSortable    ' NotSortable 不能排序
            .Columns("DownloadNum").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

            .Columns.Add("ReviewNum", "评论")
            .Columns("ReviewNum").DataPropertyName = "ReviewNum"
            .Columns("ReviewNum").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("ReviewNum").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("ReviewNum").SortMode = DataGridViewColumnSortMode.NotSortable    ' NotSortable 不能排序
            .Columns("ReviewNum").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

            .Columns.Add("CreatTime", "上传时间")
            .Columns("CreatTime").DataPropertyName = "CreatTime"
            .Columns("CreatTime").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("CreatTime").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Columns("CreatTime").SortMode = DataGridViewColumnSortMode.NotSortable    ' NotSortable 不能排序
            .Columns("CreatTime").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            ' Hidden, but the row actions still read it to build the server folder path.
            .Columns("CreatTime").Visible = False

            .Columns.Add("Downloaded", "已下载")
            .Columns("Downloaded").DataPropertyName = "Downloaded"
            .Columns("Downloaded").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Downloaded").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns("Downloaded").SortMode = DataGridViewColumnSortMode.NotSortable    ' NotSortable 不能排序
            .Columns("Downloaded").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

        End With
    End Sub

    ''' <summary>
    ''' Request layout: one length byte, the keyword as UTF-16 bytes, a level byte and a page byte.
    ''' For example, "ab" encodes to 4 bytes, giving the 7-byte message [4, a, 0, b, 0, level,
    ''' page].
    ''' </summary>
    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        Dim bytMsg(), bytMIDIName() As Byte, intMsgIndex As Integer

        txtMIDIName.Text = txtMIDIName.Text.Trim
        bytMIDIName = System.Text.UnicodeEncoding.Unicode.GetBytes(txtMIDIName.Text.ToCharArray())
        ReDim bytMsg(0)

        '搜索关键字
        bytMsg(intMsgIndex) = CByte(bytMIDIName.Length)
        intMsgIndex += 1
        ' The length sits in one byte, so the keyword must encode to 0–255 bytes, at most 127
        ' characters. The array grows from 1 to 1 + length elements, and the copy starts right
        ' after the length byte.
        ReDim Preserve bytMsg(bytMsg.Length + bytMIDIName.Length - 1)
        bytMIDIName.CopyTo(bytMsg, intMsgIndex)
        intMsgIndex += bytMIDIName.Length


        ' ReDim Preserve x(x.Length) adds exactly one slot, at index intMsgIndex, which here takes
        ' the level or 255 when the level selector is disabled.
        ReDim Preserve bytMsg(bytMsg.Length)
        '指定MIDI级别
        If nudMIDILevel.Enabled Then
            bytMsg(intMsgIndex) = CByte(nudMIDILevel.Value)
        Else
            bytMsg(intMsgIndex) = CByte(255)
        End If

        intMsgIndex += 1

        ReDim Preserve bytMsg(bytMsg.Length)
        ' The page must fit in a byte; WriteMIDIInfo raises nudPage's Maximum to PageCount.
        bytMsg(intMsgIndex) = CByte(nudPage.Value)
        intMsgIndex += 1


        ' Clear the flag before sending, so a stale True from an earlier search is not taken as
        ' this reply and a quick reply is not cleared. There is no timeout: the timer keeps
        ' ticking until the flag turns True.
        ReceiverMIDIInfo = False
        IXRAVELNet.SendToServer(ModuleID.MemberShip, clsNet.NetSubCode.SearchMIDI, bytMsg, False)

        TimerReceiveMIDIInfo.Enabled = True
        Me.Text = "从YOPOYA服务器下载MIDI文件 - 正在搜索，请稍候..."
        ' Tag counts the animated dots in the title; resetting it here makes the first waiting
        ' tick show one dot.
        TimerReceiveMIDIInfo.Tag = 0
    End Sub

    ''' <summary>
    ''' Each tick either shows the results and stops the timer, or advances the dots. Tag runs 1, 2,
    ''' 3, 4, 0 and repeats, so the title shows up to four dots.
    ''' </summary>
    Private Sub TimerReceiveMIDIInfo_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerReceiveMIDIInfo.Tick
        If ReceiverMIDIInfo Then
            WriteMIDIInfo()
            ReceiverMIDIInfo = False
            TimerReceiveMIDIInfo.Enabled = False
            Me.Text = "从YOPOYA服务器下载MIDI文件"
        Else

            If TimerReceiveMIDIInfo.Tag < 4 Then
                TimerReceiveMIDIInfo.Tag += 1
            Else
                TimerReceiveMIDIInfo.Tag = 0
            End If
            Me.Text = "从YOPOYA服务器下载MIDI文件 - 正在搜索" & New String(".", TimerReceiveMIDIInfo.Tag)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the whole table from DownloadMIDIInfo on every call, so it also refreshes the
    ''' Downloaded ticks after a download. The columns have no DataType, so every value is stored as
    ''' text.
    ''' </summary>
    Private Sub WriteMIDIInfo()
        Dim objDataTable As New DataTable      'DataTable对象用于设置DataGridView的数据源
        Dim objDataColumn As DataColumn        '暂存中间的表头（列）
        Dim intMIDIFileIndex As Integer         'DownloadMIDIInfo 数组序号 、DataTable对象 objDataTable 的行序号


        objDataColumn = New DataColumn("ID")           '添加列
        objDataTable.Columns.Add(objDataColumn)
        objDataColumn = New DataColumn("MIDIName")           '添加列
        objDataTable.Columns.Add(objDataColumn)
        objDataColumn = New DataColumn("Level")           '添加列
        objDataTable.Columns.Add(objDataColumn)
        objDataColumn = New DataColumn("Rating")           '添加列
        objDataTable.Columns.Add(objDataColumn)
        objDataColumn = New DataColumn("Fingers")           '添加列
        objDataTable.Columns.Add(objDataColumn)
        objDataColumn = New DataColumn("DownloadNum")           '添加列
        objDataTable.Columns.Add(objDataColumn)
        objDataColumn = New DataColumn("ReviewNum")           '添加列
        objDataTable.Columns.Add(objDataColumn)
        objDataColumn = New DataColumn("CreatTime")           '添加列
        objDataTable.Columns.Add(objDataColumn)
        objDataColumn = New DataColumn("Downloaded")           '添加列
        objDataTable.Columns.Add(objDataColumn)

        Dim objLocalMIDIFileXML As New clsLocalMIDIFileXML
        ' An empty result array adds no rows but still updates the title and the page bound.
        For intMIDIFileIndex = 0 To DownloadMIDIInfo.Length - 1
            With DownloadMIDIInfo(intMIDIFileIndex)
                objDataTable.Rows.Add(objDataTable.NewRow())
                objDataTable.Rows(objDataTable.Rows.Count - 1).Item("ID") = .ID
                objDataTable.Rows(objDataTable.Rows.Count - 1).Item("MIDIName") = .MIDIName
                objDataTable.Rows(objDataTable.Rows.Count - 1).Item("Level") = .Level
                objDataTable.Rows(objDataTable.Rows.Count - 1).Item("Rating") = .Rating
                objDataTable.Rows(objDataTable.Rows.Count - 1).Item("Fingers") = IIf(.Fingers, "√", "")
                objDataTable.Rows(objDataTable.Rows.Count - 1).Item("DownloadNum") = .DownloadNum
                objDataTable.Rows(objDataTable.Rows.Count - 1).Item("ReviewNum") = .ReviewNum
                objDataTable.Rows(objDataTable.Rows.Count - 1).Item("CreatTime") = .CreatTime
                ' Downloaded is ticked when the local XML already lists this ID.
                objDataTable.Rows(objDataTable.Rows.Count - 1).Item("Downloaded") = IIf(objLocalMIDIFileXML.MIDIFileInLocalXML(.ID), "√", "")

            End With
        Next intMIDIFileIndex

        gbxMIDIInfo.Text = "搜索结果 - " & nudPage.Value & "/" & PageCount & " 页"
        ' Bounding nudPage keeps the next search's page byte within the page count the server
        ' reported.
        nudPage.Maximum = PageCount

        dgvMIDIInfo.DataSource = objDataTable                                'DataGridView控件对象的数据源为DataTable对象
        dgvMIDIInfo.AutoResizeRows()                                         ' AutoResizeRow 自动调整行高     AutoResizeRows 自动调整所有行高

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Dispose as well as Close, because the Disposed handler is what stops playback and
        ' reopens the instrument.
        Close()
        Dispose()
    End Sub

    Private Sub cbxMIDILevel_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxMIDILevel.CheckedChanged
        ' With the selector disabled, the search sends 255 in place of a level.
        nudMIDILevel.Enabled = cbxMIDILevel.Checked
    End Sub

    Private Sub btnDownload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDownload.Click
        DownloadMIDIFile()
    End Sub

    ''' <summary>
    ''' Shared by the button, the double-click and the context menu. DownloadMIDIFileOperate returns
    ''' "Cancel" when the user declines to overwrite, "" on failure and otherwise the saved path.
    ''' Only a saved path adds the file to the local XML and refreshes the grid.
    ''' </summary>
    Private Sub DownloadMIDIFile()
        Dim dateCreateTime As Date
        Dim intMIDILevel, intMIDIFileID As Integer
        Dim strMIDIName, strFilePath As String

        If dgvMIDIInfo.SelectedRows.Count > 0 Then
            dateCreateTime = dgvMIDIInfo.SelectedRows(0).Cells("CreatTime").Value
            intMIDILevel = dgvMIDIInfo.SelectedRows(0).Cells("Level").Value
            intMIDIFileID = dgvMIDIInfo.SelectedRows(0).Cells("ID").Value
            strMIDIName = dgvMIDIInfo.SelectedRows(0).Cells("MIDIName").Value
            strFilePath = DownloadMIDIFileOperate(dateCreateTime, intMIDILevel, intMIDIFileID, strMIDIName)

            If strFilePath <> "" Then
                If strFilePath = "Cancel" Then
                    Exit Sub
                Else
                    MsgBox("MIDI资源《" & strMIDIName & "》下载成功。", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly Or MsgBoxStyle.DefaultButton1, "IXRAVEL - MIDI下载")
                    Dim objLocalMIDIFileXML As New clsLocalMIDIFileXML
                    objLocalMIDIFileXML.SaveMIDIFileInfoInXML("LocalMIDIFile", strFilePath, True)
                    WriteMIDIInfo()
                End If
            Else
                MsgBox("下载MIDI资源《" & strMIDIName & "》失败。", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "IXRAVEL - MIDI下载")
            End If
        Else
            MsgBox("您尚未指定要下载的MIDI资源。", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "IXRAVEL - MIDI下载")
        End If
    End Sub

    ''' <summary>
    ''' Stores the file in MIDI\&lt;level&gt;级 next to the executable, as
    ''' &lt;name&gt;(&lt;ID&gt;).mid. For example, level 3, name "A:B" and ID 42 give
    ''' MIDI\3级\A_B(42).mid.
    ''' </summary>
    Private Function DownloadMIDIFileOperate(ByVal DateCreatTime As Date, ByVal intLevel As Integer, ByVal intMIDIID As Integer, ByVal strMIDIName As String) As String
        Dim strFilePath, strFileName, strMyMusic, strServerPath, strServerFileName As String
        Dim intCurrentMIDIFileResourceID As Integer

        strServerPath = "http://" & IXRAVELNet.WebServer & "/data/MIDIResourcesData/" & Format(DateCreatTime, "yyyy") & "/" & Format(DateCreatTime, "MM") & "/" & Format(DateCreatTime, "dd")
        ' Built with Path.Combine, as Path.GetDirectoryName gives it back when the library folder
        ' is stored, so the folder is found again on the next download.
        strMyMusic = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "MIDI", intLevel & "级")
        strServerFileName = intMIDIID & ".mid"
        strFileName = ToFileNamePart(strMIDIName) & "(" & intMIDIID & ").mid"


        ' This is the same presence check as in DownloadTempMIDIFile. A copy with the same ID may
        ' hold the user's fingering edits, so replacing it needs a Yes; a copy with a different or
        ' missing embedded ID is removed without asking.
        If DirAndMd(strMyMusic, strFileName) <> "" Then
            intCurrentMIDIFileResourceID = GetMIDIFileResourceID(strMyMusic & "\" & strFileName)
            If intMIDIID = intCurrentMIDIFileResourceID Then
                If MsgBox("本地已有《" & strFileName & "》，下载将覆盖本地的文件，您对该文件指法的修改将丢失，继续下载吗？", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "下载确认") = MsgBoxResult.Yes Then
                    Kill(strMyMusic & "\" & strFileName)
                Else
                    DownloadMIDIFileOperate = "Cancel"
                    Exit Function
                End If
            Else
                Kill(strMyMusic & "\" & strFileName)
            End If
        End If

        Try
            My.Computer.Network.DownloadFile(strServerPath & "/" & strServerFileName, strMyMusic & "\" & strFileName, "", "", False, 100000, True)
        Catch ex As Exception
            DownloadMIDIFileOperate = ""
            Exit Function
        End Try
        ' Only a completed download is reported to the server, together with the current member's
        ' ID.
        SaveDownloadMIDIResourceInfo(intMIDIID, IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID)
        DownloadMIDIFileOperate = Path.Combine(strMyMusic, strFileName)

    End Function

    ''' <summary>
    ''' Replaces each character the platform forbids in file names with "_". A null name gives "",
    ''' which leaves the file named "(ID).mid".
    ''' </summary>
    Private Function ToFileNamePart(ByVal strName As String) As String
        If strName Is Nothing Then Return ""
        For Each chrInvalid As Char In Path.GetInvalidFileNameChars()
            strName = strName.Replace(chrInvalid, "_"c)
        Next
        Return strName
    End Function

    ''' <summary>
    ''' Reads the resource ID embedded in the file's first track. When the fixed bytes at offsets
    ''' 8–17 and 22–23 all match, the four bytes at 18–21 are read as an unsigned integer in
    ''' BitConverter's byte order; otherwise it returns 0. The first track must hold at least 24
    ''' bytes.
    ''' </summary>
    Private Function GetMIDIFileResourceID(ByVal strMIDIFile As String) As Integer
        Dim bytMIDIHead(), bytDelta(), byt4Byte() As Byte
        Dim arrayTrk()() As Byte
        Dim structMIDIInfo As stucMIDIInfoArray

        structMIDIInfo = ReadMIDIFileToArray(strMIDIFile)
        With structMIDIInfo
            bytMIDIHead = .arrayMIDIHead
            arrayTrk = .arrayTrk
        End With
        ReDim bytDelta(3)
        ReDim byt4Byte(3)

        If arrayTrk(0)(8) = &H0 And arrayTrk(0)(9) = &HFF And arrayTrk(0)(10) = &H6 And arrayTrk(0)(11) = &HC And arrayTrk(0)(12) = &HFF And arrayTrk(0)(13) = &H59 And arrayTrk(0)(14) = &HFF And arrayTrk(0)(15) = &H50 And arrayTrk(0)(16) = &HFF And arrayTrk(0)(17) = &H59 And arrayTrk(0)(22) = &HFF And arrayTrk(0)(23) = &H41 Then
            Return BitConverter.ToUInt32(arrayTrk(0), 18)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Sends an 8-byte message: the resource ID, then the downloader's member ID, each as four
    ''' bytes in BitConverter's byte order. For example, ID 1 on a little-endian machine gives 01 00
    ''' 00 00.
    ''' </summary>
    Private Sub SaveDownloadMIDIResourceInfo(ByVal intMIDIID As Integer, ByVal intDownloader As Integer)
        Dim bytMsg(), byt4Byte() As Byte
        Dim intMsgIndex As Integer

        byt4Byte = BitConverter.GetBytes(CType(intMIDIID, UInt32))
        ReDim bytMsg(byt4Byte.Length - 1)
        byt4Byte.CopyTo(bytMsg, 0)
        intMsgIndex += byt4Byte.Length

        byt4Byte = BitConverter.GetBytes(CType(intDownloader, UInt32))
        ReDim Preserve bytMsg(bytMsg.Length + byt4Byte.Length - 1)
        byt4Byte.CopyTo(bytMsg, intMsgIndex)
        intMsgIndex += byt4Byte.Length

        IXRAVELNet.SendToServer(ModuleID.MemberShip, clsNet.NetSubCode.DownloadMIDI, bytMsg, False)
    End Sub

    Private Sub dgvMIDIInfo_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvMIDIInfo.CellDoubleClick
        DownloadMIDIFile()
    End Sub

    ''' <summary>
    ''' Header cells report row index -1 and are ignored. Only the right button changes the
    ''' selection, so a left click keeps the grid's own handling.
    ''' </summary>
    Private Sub dgvMIDIInfo_CellMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvMIDIInfo.CellMouseDown
        If e.RowIndex >= 0 Then
            If e.Button = Windows.Forms.MouseButtons.Right Then
                ' Moving CurrentCell to column 0, the visible ID column, also moves the current
                ' row to the clicked one.
                dgvMIDIInfo.CurrentCell = dgvMIDIInfo(0, e.RowIndex)
                dgvMIDIInfo.Rows(e.RowIndex).Selected = True
            End If
        End If
    End Sub


End Class
