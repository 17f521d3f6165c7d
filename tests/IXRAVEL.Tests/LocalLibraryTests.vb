Imports System.Windows.Forms

''' <summary>
''' J20 本地MIDI资源、J21 管理本地MIDI目录、J7 歌曲属性（本地部分）：frmLocalMIDIResource、
''' frmManageLocalMIDIPath、frmMIDIFileAttribute、clsLocalMIDIFileXML（LocalMIDI.dat）、
''' clsMemberInfoXML（MemberInfo.dat）与 clsMIDIFileAPIPlayer（经 winmm 替身的 MCI 试听）。
''' 在测试进程里打开主窗口，对话框像程序那样以 ShowDialog 打开，由计时器操作。
''' </summary>
Public Class LocalLibraryTests
    Implements IDisposable

    ''' <summary>
    ''' A new folder for each test instance holds the redirected data files and the songs. Dispose
    ''' deletes the whole folder.
    ''' </summary>
    Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), "ixravel-library-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Keeps the program's global data paths from before the constructor redirects them, so Dispose
    ''' can put them back.
    ''' </summary>
    Private ReadOnly savedFiles As String() = {strLocalMIDIXMLFile, strMemberInfoXMLFile}
    ''' <summary>
    ''' Holds the first error raised inside a timer handler. Exceptions in Tick handlers never reach
    ''' the test method, so Rethrow raises this one on the test's own call path instead.
    ''' </summary>
    Private failure As Exception
    ''' <summary>
    ''' A Windows Forms timer, so its Tick runs on the UI thread while a modal dialog's loop is
    ''' running.
    ''' </summary>
    Private ReadOnly guard As New Timer With {.Interval = 500}
    Private ReadOnly stuck As New List(Of Form)

    Public Sub New()
        ' 对话框 30 秒还没关（如 Mono 下模态对话框只 Dispose 不 Close 时）就把它隐藏，结束其模态循环，测试不会挂住。
        Dim deadline As Date = Now.AddSeconds(30)
        AddHandler guard.Tick,
            Sub()
                If Now < deadline Then Return
                For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal AndAlso x.Visible).ToArray()
                    ' Only the first timeout becomes the failure. A form hidden in this way is no
                    ' longer visible, so later ticks do not add it again.
                    If failure Is Nothing Then failure = New TimeoutException(f.Name & " did not close")
                    f.Visible = False
                    stuck.Add(f)
                Next
            End Sub
        guard.Start()
        ' Points the program's data files into root, so tests never read or change the real ones.
        ' The MemberInfo subfolder is not created here.
        strLocalMIDIXMLFile = Path.Combine(root, "LocalMIDI.dat")
        strMemberInfoXMLFile = Path.Combine(root, "MemberInfo", "MemberInfo.dat")
        Directory.CreateDirectory(root)
        ' Each test starts with member 0. LevelChoiceIsKeptPerMember compares member 42 with
        ' member 0.
        IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID = 0
        ' Menu items and dialogs are opened from the main window, so it must be shown first.
        _frmMain.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The guard stops first so it cannot hide forms during teardown.
        guard.Stop()
        For Each f As Form In stuck
            f.Dispose()
            ' The main window is enabled again after each stuck dialog. Those dialogs were only
            ' hidden, which can leave their owner disabled.
            _frmMain.Enabled = True
        Next
        _frmMain.Hide()
        ' Lets pending messages from hiding and disposing run before the global state is restored.
        Application.DoEvents()
        IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID = 0
        strLocalMIDIXMLFile = savedFiles(0)
        strMemberInfoXMLFile = savedFiles(1)
        ' Clears the MIDI output log set by LibraryListsFiltersPreviewsAndOpensInThePlayer, so
        ' later playback in this process is not logged there.
        Environment.SetEnvironmentVariable("IXRAVEL_MIDI_OUT", Nothing)
        Directory.Delete(root, True)
    End Sub

    ''' <summary>写一个 480 tick/拍、120 拍/分的单轨 MIDI 文件，每个音 240 tick；id &gt; 0 时带 IXRAVEL 的资源编号标记。</summary>
    Private Shared Function WriteMidi(ByVal target As String, ByVal id As UInteger, ParamArray notes() As Integer) As String
        Directory.CreateDirectory(Path.GetDirectoryName(target))
        ' Each entry is a tick and hex event bytes. The first entry, at tick 0, is the tempo event
        ' behind the 120 beats per minute.
        Dim trk As New List(Of String) From {"0 FF5103 07A120"}
        ' The id is written in the machine's byte order. On a little-endian machine, id 101 gives
        ' "65000000".
        If id > 0 Then trk.Add("0 FF060C FF59FF50FF59 " & BitConverter.ToString(BitConverter.GetBytes(id)).Replace("-", "") & " FF41")
        For i As Integer = 0 To notes.Length - 1
            ' Note i starts at i*240 and stops 240 ticks later, so notes follow each other with no
            ' gap. For note 60 this gives "0 903C64" and "240 803C40", and four notes end at tick
            ' 960.
            trk.Add(i * 240 & " 90" & notes(i).ToString("X2") & "64")
            trk.Add((i + 1) * 240 & " 80" & notes(i).ToString("X2") & "40")
        Next
        File.WriteAllBytes(target, Smf(trk.ToArray()))
        Return target
    End Function

    ''' <summary>把目录写进 LocalMIDI.dat 的 LocalMIDIPath 表（同 管理 对话框存的）。</summary>
    Private Shared Sub StoreFolders(ParamArray folders() As String)
        Dim xml As New clsLocalMIDIFileXML
        Dim ds As DataSet = ReadXmlFileToDataSet(strLocalMIDIXMLFile)
        For Each f As String In folders
            ' Rows are appended without checking for duplicates. With no folders, the table is
            ' read and written back unchanged.
            ds.Tables("LocalMIDIPath").Rows.Add(f)
        Next
        WriteXmlFileFromDataSet(strLocalMIDIXMLFile, ds)
    End Sub

    Private Shared Function StoredFolders() As String
        ' Joins only the last part of each stored folder in table order, for example
        ' "songs,other".
        Return String.Join(",", ReadXmlFileToDataSet(strLocalMIDIXMLFile).Tables("LocalMIDIPath").Rows.Cast(Of DataRow).Select(Function(r) Path.GetFileName(CStr(r(0)))))
    End Function

    Private Shared Function StoredFiles() As String
        ' Sorting the names keeps the result independent of the order the scan stored the files
        ' in.
        Return String.Join(",", ReadXmlFileToDataSet(strLocalMIDIXMLFile).Tables("LocalMIDIFile").Rows.Cast(Of DataRow).Select(Function(r) Path.GetFileName(CStr(r("MIDIFileName")))).OrderBy(Function(n) n))
    End Function

    ''' <summary>服务器回来的曲目信息（标题、级别）存入 LocalMIDI.dat，如 clsNet 收到回复时所做。</summary>
    Private Shared Sub ServerInfo(ByVal id As Integer, ByVal title As String, ByVal level As Integer)
        Dim none As New clsLocalMIDIFileXML.strucHighestScore
        Dim xml As New clsLocalMIDIFileXML
        ' Both score arguments are default structures. Only the id, title and level come from the
        ' caller.
        xml.SaveHighestScore(id, title, level, none, none)
    End Sub

    ''' <summary>类型为 T 的窗体一显示就执行一次 act（模态对话框挡住调用者）；出错时关掉它，留待 Rethrow。</summary>
    Private Sub WhenShown(Of T As Form)(ByVal act As Action(Of T))
        ' The timer must be started before the code that opens the dialog. ShowDialog does not
        ' return to the caller until the form closes.
        Dim deadline As Date = Now.AddSeconds(20)
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                Dim f As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(x) x.Visible)
                ' Keeps polling every 100 ms until a visible T appears or 20 seconds pass. The
                ' timer then stops, so act runs at most once.
                If f Is Nothing AndAlso Now < deadline Then Return
                timer.Stop()
                If f Is Nothing Then failure = New TimeoutException(GetType(T).Name & " did not show") : Return
                Try
                    act(f)
                Catch ex As Exception
                    If failure Is Nothing Then failure = ex
                    ' Closing the form ends its ShowDialog, so the test can reach Rethrow instead
                    ' of waiting for the guard.
                    f.Close()
                End Try
            End Sub
        timer.Start()
    End Sub

    Private Sub Rethrow()
        ' The original exception is kept as the inner exception.
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    Private Shared Function Names(ByVal f As frmLocalMIDIResource) As String
        ' Names appear in the grid's row order, as in "Long.mid,Canon.mid,Minuet.mid".
        Return String.Join(",", f.dgvMIDIInfo.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("MIDIOnlyFileName").Value)))
    End Function

    Private Shared Sub Pick(ByVal f As frmLocalMIDIResource, ByVal name As String)
        ' Making a cell current selects its row. First throws if the name is not listed, and
        ' WhenShown then records the error and closes the form.
        f.dgvMIDIInfo.CurrentCell = f.dgvMIDIInfo.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("MIDIOnlyFileName").Value) = name).Cells(0)
    End Sub

    ''' <summary>右键菜单打开时按当前状态重建，返回其中文字为 text 的项。</summary>
    Private Shared Function ContextItem(ByVal f As frmLocalMIDIResource, ByVal text As String) As ToolStripItem
        Dim menu As ContextMenuStrip = f.dgvMIDIInfo.ContextMenuStrip
        ' Showing the menu raises its Opening handler, which rebuilds the items for the current
        ' row. The item is read before the menu closes.
        menu.Show(f.dgvMIDIInfo, 20, 40)
        Dim item As ToolStripItem = menu.Items.Cast(Of ToolStripItem).FirstOrDefault(Function(i) i.Text = text)
        menu.Close()
        ' Returns Nothing when no item has that text, and the caller's PerformClick then fails
        ' inside WhenShown.
        Return item
    End Function

    ''' <summary>像用户那样先展开主菜单（触发其 Opening 处理），再取其中的项。</summary>
    Private Shared Function MenuItem(ByVal top As String, ByVal name As String) As ToolStripMenuItem
        Dim menu As ToolStripMenuItem = CType(_frmMain.ms.Items(top), ToolStripMenuItem)
        ' Opening the drop-down runs the handlers that enable its items. A PerformClick on an item
        ' that is still disabled does nothing.
        menu.ShowDropDown()
        Return CType(menu.DropDownItems(name), ToolStripMenuItem)
    End Function

    Private Shared Function NoteOns(ByVal log As String) As String()
        If Not File.Exists(log) Then Return {}
        ' Splits each log line on spaces: field 1 is the status byte and field 2 the note in hex.
        ' Only note-ons (90) are kept. For notes 48, 49, ... this gives "30", "31", ...
        Return File.ReadAllLines(log).Select(Function(l) l.Split(" "c)).Where(Function(p) p(1) = "90").Select(Function(p) p(2)).ToArray()
    End Function

    ''' <summary>J20：资源 &gt; 本地MIDI资源 列出所存目录（含子目录）的文件，级别与关键字筛选，右键试听与停止，右键 打开MIDI 放进演奏窗口。</summary>
    <Fact>
    Public Sub LibraryListsFiltersPreviewsAndOpensInThePlayer()
        Dim songs As String = Path.Combine(root, "songs")
        ' Canon (id 101, four notes) and Minuet (id 102, in a subfolder) carry ids. Long has no id
        ' and 40 notes (48 to 87). At 480 ticks per beat and 120 beats per minute, each 240-tick
        ' note lasts 0.25 s, so Long plays for about 10 s.
        Dim canon As String = WriteMidi(Path.Combine(songs, "Canon.mid"), 101, 60, 62, 64, 65)
        WriteMidi(Path.Combine(songs, "sub", "Minuet.mid"), 102, 67, 69, 71)
        WriteMidi(Path.Combine(songs, "Long.mid"), 0, Enumerable.Range(48, 40).ToArray())
        StoreFolders(songs)
        ' The scan lists the files of the stored folder and its subfolder. The server data then
        ' gives Canon level 3 and Minuet level 5.
        Call New clsLocalMIDIFileXML().RefreshLocalMIDIFileXML()
        ServerInfo(101, "Pachelbel Canon", 3)
        ServerInfo(102, "Bach's Minuet", 5)
        Dim log As String = Path.Combine(root, "midi-out.txt")
        ' The program runs inside this process and reads this variable itself, so its MIDI output
        ' is written to the log.
        Environment.SetEnvironmentVariable("IXRAVEL_MIDI_OUT", log)
        Dim listed, byLevel, byWord, both, played, afterStop As String
        Dim openEnabled As Boolean
        WhenShown(Of frmLocalMIDIResource)(
            Sub(f)
                listed = Names(f) & " " & f.lblMIDIFileNum.Text
                ' With the level filter at 5, only Minuet's level matches.
                f.cbxMIDILevel.Checked = True
                f.nudMIDILevel.Value = 5
                f.btnSearch.PerformClick()
                byLevel = Names(f)
                f.cbxMIDILevel.Checked = False
                ' The expected result needs the keyword to match the title with the spaces and
                ' case ignored.
                f.txtMIDIName.Text = " canon "
                f.btnSearch.PerformClick()
                byWord = Names(f)
                ' The level filter is still 5 and the keyword contains an apostrophe. Only Minuet
                ' should pass both filters.
                f.cbxMIDILevel.Checked = True
                f.txtMIDIName.Text = "bach's"
                f.btnSearch.PerformClick()
                both = Names(f)
                f.cbxMIDILevel.Checked = False
                f.txtMIDIName.Text = ""
                ' Clearing both filters brings back the full list before a row is picked.
                f.btnSearch.PerformClick()
                Pick(f, "Long.mid")
                ContextItem(f, "播放MIDI").PerformClick()
                ' 1.5 s covers about six 0.25-s notes. Only the first four are asserted, so timing
                ' jitter does not matter.
                Threading.Thread.Sleep(1500)
                ContextItem(f, "停止MIDI").PerformClick()
                played = String.Join(" ", NoteOns(log))
                ' Another 600 ms gives a note played after stopping time to reach the log. The two
                ' readings must be equal.
                Threading.Thread.Sleep(600)
                afterStop = String.Join(" ", NoteOns(log))
                Pick(f, "Canon.mid")
                Dim open As ToolStripItem = ContextItem(f, "打开MIDI")
                openEnabled = open.Enabled
                ' Assumes the library dialog closes as a result of this click. The later check
                ' expects Canon to be the player's file.
                open.PerformClick()
            End Sub)
        ' PerformClick returns only after the modal library dialog has closed, so the values set
        ' in the handler are ready for the asserts.
        MenuItem("MIDIResourcesMenu", "LocalMIDIResourcesMenu").PerformClick()
        Rethrow()
        Assert.Equal("Long.mid,Canon.mid,Minuet.mid MIDI文件数：3", listed)
        Assert.Equal("Minuet.mid", byLevel)
        Assert.Equal("Canon.mid", byWord)
        Assert.Equal("Minuet.mid", both)
        Assert.StartsWith("30 31 32 33", played)
        Assert.Equal(played, afterStop)
        Assert.True(openEnabled, "打开MIDI is disabled while the library is open")
        Assert.Equal(canon, IXRAVELMidiInfo.MIDIFile)
    End Sub

    ''' <summary>J21：管理 对话框丢掉已不存在的目录、排除一个目录；返回后列表只剩所余目录的文件，资源窗口仍可操作。</summary>
    <Fact>
    Public Sub ManageFoldersPrunesMissingAndDeletes()
        Dim songs As String = Path.Combine(root, "songs"), other As String = Path.Combine(root, "other")
        WriteMidi(Path.Combine(songs, "Canon.mid"), 0, 60)
        WriteMidi(Path.Combine(other, "Etude.mid"), 0, 72)
        ' The "gone" folder is stored but never created.
        StoreFolders(songs, other, Path.Combine(root, "gone"))
        Dim before, shown, after As String
        Dim libraryEnabled As Boolean
        WhenShown(Of frmLocalMIDIResource)(
            Sub(f)
                before = Names(f)
                ' Armed before 管理 is clicked, because that dialog is modal too and blocks the
                ' library handler until it closes.
                WhenShown(Of frmManageLocalMIDIPath)(
                    Sub(m)
                        shown = String.Join(",", m.dgvLocalMIDIPath.Rows.Cast(Of DataGridViewRow).Select(Function(r) Path.GetFileName(CStr(r.Cells(0).Value))))
                        ' Row 1 is "other", since the missing folder has already been dropped from
                        ' the list.
                        m.dgvLocalMIDIPath.CurrentCell = m.dgvLocalMIDIPath.Rows(1).Cells(0)
                        m.btnDeleteLocalMIDIPath.PerformClick()
                        m.btnExit.PerformClick()
                    End Sub)
                f.btnManageMIDIPath.PerformClick()
                ' Read after the manage dialog has returned, to catch a library dialog left
                ' disabled.
                libraryEnabled = f.Enabled
                after = Names(f)
                f.btnExit.PerformClick()
            End Sub)
        MenuItem("MIDIResourcesMenu", "LocalMIDIResourcesMenu").PerformClick()
        Rethrow()
        Assert.Equal("songs,other", shown)
        Assert.Equal("Etude.mid,Canon.mid", before)
        Assert.True(libraryEnabled, "the library stays disabled after 管理 returns")
        Assert.Equal("Canon.mid", after)
        Assert.Equal("songs", StoredFolders())
        Assert.True(_frmMain.Enabled)
    End Sub

    ''' <summary>J7：文件 &gt; 属性 显示打开的歌曲在 LocalMIDI.dat 里的资料；资源窗口的 详细信息 显示同一对话框；关闭后回到原窗口。</summary>
    <Fact>
    Public Sub PropertiesShowTheSongsDataFromTheLibrary()
        ' Canon gets id 101 and level 3, and OpenMIDI loads it into the player so that File > 属性
        ' has a song to show.
        Dim canon As String = WriteMidi(Path.Combine(root, "songs", "Canon.mid"), 101, 60, 62, 64, 65)
        StoreFolders(Path.Combine(root, "songs"))
        Call New clsLocalMIDIFileXML().RefreshLocalMIDIFileXML()
        ServerInfo(101, "Pachelbel Canon", 3)
        _frmMain.OpenMIDI(canon)
        Dim props As String = "", details As String = ""
        ' Both routes are read with the same fields (caption and five labels, joined with "|"), so
        ' the two results can be compared whole.
        Dim read As Func(Of frmMIDIFileAttribute, String) = Function(a) String.Join("|", a.Text, a.lblMIDITitle.Text, a.lblID.Text, a.lblLevel.Text, a.lblNoteNum.Text, a.lblPath.Text)
        WhenShown(Of frmMIDIFileAttribute)(
            Sub(a)
                props = read(a)
                a.btnConfirm.PerformClick()
            End Sub)
        MenuItem("FileMenu", "MIDIFileAttributeMenu").PerformClick()
        Rethrow()
        ' Read after the properties dialog closed, on the test's own call path.
        Dim mainEnabled As Boolean = _frmMain.Enabled
        WhenShown(Of frmLocalMIDIResource)(
            Sub(f)
                WhenShown(Of frmMIDIFileAttribute)(
                    Sub(a)
                        details = read(a)
                        a.btnConfirm.PerformClick()
                    End Sub)
                ' 详细信息 opens the same modal properties dialog from the library, so the nested
                ' handler is armed first.
                ContextItem(f, "详细信息").PerformClick()
                f.btnExit.PerformClick()
            End Sub)
        MenuItem("MIDIResourcesMenu", "LocalMIDIResourcesMenu").PerformClick()
        Rethrow()
        ' 4 is Canon's note count and 101 its id from the marker.
        Assert.Equal("Canon.mid 属性|Pachelbel Canon|101|3|4|" & canon, props)
        Assert.True(mainEnabled, "the main window stays disabled after the properties close")
        Assert.Equal(props, details)
    End Sub

    ''' <summary>新增目录的规则（同 增加本地MIDI目录 按钮）：已收录或其子目录被拒，父目录替换已存的子目录。</summary>
    <Fact>
    Public Sub AddingAFolderRefusesCoveredOnesAndReplacesChildren()
        Dim songs As String = Path.Combine(root, "songs")
        StoreFolders(Path.Combine(songs, "a"), Path.Combine(songs, "b"), Path.Combine(root, "other"))
        Dim xml As New clsLocalMIDIFileXML
        Dim ds As DataSet = ReadXmlFileToDataSet(strLocalMIDIXMLFile)
        ' A stored folder and any folder below it count as covered. A parent of stored folders
        ' does not.
        Assert.True(xml.ISInMIDIPath(Path.Combine(songs, "a"), ds))
        Assert.True(xml.ISInMIDIPath(Path.Combine(songs, "a", "deep"), ds))
        Assert.False(xml.ISInMIDIPath(songs, ds))
        ' Works on the DataSet in memory only. Children a and b are removed, other stays, and
        ' nothing is written to disk.
        xml.DeleteChildOfMIDIPath(songs, ds)
        Assert.Equal(New String() {Path.Combine(root, "other")}, ds.Tables("LocalMIDIPath").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))))
    End Sub

    ''' <summary>重新扫描跟着磁盘走：新文件（含子目录）加入，删掉的文件、不存在的目录及其文件移出。</summary>
    <Fact>
    Public Sub RescanFollowsTheDisk()
        Dim songs As String = Path.Combine(root, "songs"), gone As String = Path.Combine(root, "gone")
        WriteMidi(Path.Combine(songs, "Canon.mid"), 0, 60)
        Dim minuet As String = WriteMidi(Path.Combine(songs, "sub", "Minuet.mid"), 0, 67)
        WriteMidi(Path.Combine(gone, "Gone.mid"), 0, 72)
        StoreFolders(songs, gone)
        Dim xml As New clsLocalMIDIFileXML
        ' The first scan finds files in subfolders too, so the Minuet in sub is included.
        xml.RefreshLocalMIDIFileXML()
        Assert.Equal("Canon.mid,Gone.mid,Minuet.mid", StoredFiles())
        Directory.Delete(gone, True)
        File.Delete(minuet)
        WriteMidi(Path.Combine(songs, "New.mid"), 0, 64)
        ' After deleting and adding files, the rescan must drop the missing folder along with its
        ' file.
        xml.RefreshLocalMIDIFileXML()
        Assert.Equal("Canon.mid,New.mid", StoredFiles())
        Assert.Equal("songs", StoredFolders())
    End Sub

    ''' <summary>LocalMIDI.dat 各表写入再读回：解析出的曲目资料、服务器给的标题级别、全体最好与本人最好成绩。</summary>
    <Fact>
    Public Sub SongTablesAreWrittenAndReadBack()
        Dim canon As String = WriteMidi(Path.Combine(root, "songs", "Canon.mid"), 101, 60, 62, 64, 65)
        Dim xml As New clsLocalMIDIFileXML
        ' Reading a file that is not yet in the library parses it. The id 101 comes from the
        ' marker, and the level stays -1 until server data arrives.
        Dim info As clsLocalMIDIFileXML.strucMIDIFileInfo = xml.GetMIDIFileInfoFromXML("LocalMIDIFile", canon)
        Assert.Equal("101 -1 4 1 1000", String.Join(" ", info.ID, info.Level, info.NoteNum, info.BarNum, info.MIDILength))
        ' Parsing a file also stores its folder.
        Assert.Equal("songs", StoredFolders())
        Dim best As New clsLocalMIDIFileXML.strucHighestScore With {.HitRate = 95, .Score = 800, .Rank = 1, .CreatTime = #1/2/2020#}
        best.Creater.MemberID = 7 : best.Creater.NickName = "Ann"
        Dim mine As New clsLocalMIDIFileXML.strucHighestScore With {.HitRate = 90, .Score = 1000, .Rank = 3, .CreatTime = #1/3/2020#}
        mine.Creater.MemberID = 42
        xml.SaveHighestScore(101, "Pachelbel Canon", 3, best, mine)
        ' The member is switched to 42 only now, before reading. The "your" fields must then come
        ' from the score whose creator is 42.
        IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID = 42
        ' A new instance reads the data back from disk instead of using the first instance's
        ' state.
        info = New clsLocalMIDIFileXML().GetMIDIFileInfoFromXML("LocalMIDIFile", canon)
        Assert.Equal("Pachelbel Canon 3", info.MIDITitle & " " & info.Level)
        Assert.Equal("95 800 1 7 Ann", String.Join(" ", info.MemberHighestHitRate, info.MemberHighestScore, info.MemberRank, info.HighestScoreMember.MemberID, info.HighestScoreMember.NickName))
        Assert.Equal("90 1000 3 2020-01-03", String.Join(" ", info.YourHighestHitRate, info.YourHighestScore, info.YourRank, info.YourHighestScoreCreatTime.ToString("yyyy-MM-dd")))
        ' 磁盘上有、却不是 MIDI 的文件：提示之后当作没有它，不记入库
        Dim bad As String = Path.Combine(root, "songs", "Bad.mid")
        File.WriteAllText(bad, "not midi")
        Dim closer As New Timer With {.Interval = 200}
        ' The "not MIDI" message box is modal, so this timer closes it every 200 ms. The Finally
        ' clause stops the timer whether or not the assertion passes.
        AddHandler closer.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible AndAlso f.Text = "IXRAVEL - 文件不是MIDI格式").ToList().ForEach(Sub(f) f.Close())
        closer.Start()
        Try
            ' A file that is not MIDI gives ID 0.
            Assert.Equal(0, New clsLocalMIDIFileXML().GetMIDIFileInfoFromXML("LocalMIDIFile", bad).ID)
        Finally
            closer.Stop()
        End Try
        Assert.Equal("Canon.mid", StoredFiles())
    End Sub

    ''' <summary>级别选择按会员存入 MemberInfo.dat：登录的会员下次打开资源窗口时还原，别的会员不受影响。</summary>
    <Fact>
    Public Sub LevelChoiceIsKeptPerMember()
        ' Adds no folders, so the library opens with nothing listed.
        StoreFolders()
        Dim restored As String = ""
        IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID = 42
        WhenShown(Of frmLocalMIDIResource)(
            Sub(f)
                f.nudMIDILevel.Value = 4
                f.cbxMIDILevel.Checked = True
                ' Exit is where the level choice is expected to be saved for the logged-in member.
                f.btnExit.PerformClick()
            End Sub)
        MenuItem("MIDIResourcesMenu", "LocalMIDIResourcesMenu").PerformClick()
        WhenShown(Of frmLocalMIDIResource)(
            Sub(f)
                ' Enabled is expected to follow the restored check box.
                restored = f.nudMIDILevel.Value & " " & f.cbxMIDILevel.Checked & " " & f.nudMIDILevel.Enabled
                f.btnExit.PerformClick()
            End Sub)
        MenuItem("MIDIResourcesMenu", "LocalMIDIResourcesMenu").PerformClick()
        Rethrow()
        Assert.Equal("4 True True", restored)
        Dim member As New clsMemberInfoXML(42)
        Assert.Equal("4 True", member.ShowMIDILevel & " " & member.SpecifyShowMIDILevel)
        ' Member 0 must keep the defaults 0 and False, so the stored choice belongs to member 42
        ' alone.
        Dim other As New clsMemberInfoXML(0)
        Assert.Equal("0 False", other.ShowMIDILevel & " " & other.SpecifyShowMIDILevel)
    End Sub
End Class
