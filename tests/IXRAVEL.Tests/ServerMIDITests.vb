Imports System.Net
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' J7(服务器部分)、J30 曲目信息、J31 上传最好成绩、J32 下载 MIDI、J33 上传 MIDI、J34 网页：
''' 爱丽丝作为程序的客户端(IXRAVELNet)登录替身服务器；服务器的曲库另加 9 首练习曲(共 15 首，两页)。
''' </summary>
Public Class ServerMIDITests
    Implements IClassFixture(Of ServerMIDITests.Catalogue), IDisposable

    Public Class Catalogue
        Implements IDisposable
        Public ReadOnly Srv As New StandInServer(27800,
            Sub(client)
                For id As Integer = 7 To 15
                    client.Document.Root.Element("MIDIs").Add(New XElement("MIDI", New XAttribute("ID", id), New XAttribute("Name", "练习曲" & id),
                        New XAttribute("Alias", "Etude " & id), New XAttribute("Level", id Mod 3 + 1), New XAttribute("DownloadNum", 0),
                        New XAttribute("CreatTime", "2026-04-01T10:00:00"), New XAttribute("EditTime", "2026-04-01T10:00:00"),
                        New XAttribute("UploaderID", 10005), New XAttribute("File", "midi/2.mid")))
                Next
            End Sub)
        Public Sub Dispose() Implements IDisposable.Dispose
            Srv.Dispose()
        End Sub
    End Class

    Private ReadOnly Srv As StandInServer
    Private ReadOnly Alice As clsNet
    ''' <summary>
    ''' Field initializers run before the constructor body, so Saved and OldNet capture the globals
    ''' before the constructor replaces them.
    ''' </summary>
    Private ReadOnly Saved As String = strLocalMIDIXMLFile
    Private ReadOnly OldNet As clsNet = IXRAVELNet
    Private ReadOnly Song As String = TempFile("小星星.mid")
    Private ReadOnly LocalXML As clsLocalMIDIFileXML

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each one gets a fresh temporary LocalMIDI.dat,
    ''' a newly logged-in client installed as IXRAVELNet, and its own downloaded copy of resource 1
    ''' as Song.
    ''' </summary>
    Public Sub New(ByVal catalogue As Catalogue)
        Srv = catalogue.Srv
        strLocalMIDIXMLFile = TempFile("LocalMIDI.dat")
        LocalXML = New clsLocalMIDIFileXML
        Alice = Srv.Client("alice")
        IXRAVELNet = Alice
        Call New WebClient().DownloadFile("http://" & Alice.WebServer & "/data/MIDIResourcesData/2026/01/05/1.mid", Song)
    End Sub

    ''' <summary>
    ''' Logs the client out, then restores the program client and the LocalMIDI.dat path captured at
    ''' construction.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Leave(Alice)
        IXRAVELNet = OldNet
        strLocalMIDIXMLFile = Saved
    End Sub

    ''' <summary>不 New：每次 New 都会重写文件，会盖掉接收线程刚写入的应答</summary>
    Private Function Info(ByVal file As String) As clsLocalMIDIFileXML.strucMIDIFileInfo
        Return LocalXML.GetMIDIFileInfoFromXML("LocalMIDIFile", file)
    End Function

    ''' <summary>等应答时只读 LocalMIDI.dat：Info 也会读了再写回整个文件，会盖掉其间写入的应答。取 table 中合 filter 的行里 column 最大的值</summary>
    Private Shared Function Stored(ByVal table As String, ByVal filter As String, ByVal column As String) As Object
        ' Stored("HighestScore", "ID=1", "HitRate") sorts the ID-1 rows by hit rate, descending,
        ' and returns the top value. With no rows it returns Nothing, which late binding compares
        ' as empty or zero, so waiting conditions simply stay false.
        Dim rows() As Data.DataRow = ReadXmlFileToDataSet(strLocalMIDIXMLFile).Tables(table).Select(filter, column & " desc")
        Return If(rows.Length = 0, Nothing, rows(0)(column))
    End Function

    Private Shared Function Titled(ByVal title As String) As String()
        ' xdotool search prints one window ID per line; this keeps the non-empty IDs whose window
        ' name equals title exactly.
        Return XDoTool("search --onlyvisible --name .").Split(ControlChars.Lf).Where(Function(id) id <> "" AndAlso XDoTool("getwindowname " & id).Trim = title).ToArray
    End Function

    ''' <summary>在后台等一个新的、标题为 title 的窗口(主窗口也可能叫 IXRAVEL)，可先输入 typed，再按 keys。</summary>
    Private Shared Function Answer(ByVal title As String, ByVal keys As String, Optional ByVal typed As String = Nothing) As Threading.Tasks.Task
        ' The snapshot taken first keeps an already open window with the same title from being
        ' answered, so Answer must be called before the blocking action that opens the window. The
        ' task polls every 200 ms for up to 20 s and gives up silently, leaving the asserts after
        ' Wait to fail.
        Dim before As String() = Titled(title)
        Return Threading.Tasks.Task.Run(Sub()
                                             Dim deadline As Date = Now.AddSeconds(20)
                                             Dim id As String = Nothing
                                             Do While id Is Nothing AndAlso Now < deadline
                                                 id = Titled(title).FirstOrDefault(Function(w) Not before.Contains(w))
                                                 Threading.Thread.Sleep(200)
                                             Loop
                                             If id Is Nothing Then Return
                                             If typed IsNot Nothing Then XDoTool("windowfocus --sync " & id & " type --delay 20 " & typed)
                                             XDoTool("windowfocus --sync " & id & " key " & keys)
                                         End Sub)
    End Function

    ''' <summary>J30/J7：有资源 ID 的曲子记入库时向服务器要信息，详细、动态信息和最高成绩写进 LocalMIDI.dat，属性对话框显示它们。</summary>
    <Fact>
    Public Sub SongInfoFromTheServerGoesIntoLocalMIDIDatAndTheProperties()
        Dim other As String = TempFile("other.mid")
        File.Copy(Song, other)
        ' Saving a file that carries a resource ID sends the requests; the replies are written
        ' later, so the wait reads through Stored rather than Info.
        Call New clsLocalMIDIFileXML().SaveMIDIFileInfoInXML("LocalMIDIFile", Song)
        Assert.True(Pump(Function() Stored("LocalMIDIFile", "ID=1", "Title") = "小星星" AndAlso Stored("HighestScore", "ID=1", "HitRate") >= 92 AndAlso Stored("LocalMIDIFile", "ID=1", "DownloadNum") >= 12))
        With Info(Song)
            Assert.Equal("莫扎特|儿歌|入门曲|1|2|4", .Author & "|" & .Category & "|" & .Remarks & "|" & .Level & "|" & .ReviewNum & "|" & .Rating)
            Assert.Equal("爱丽丝/爱丽丝", .Uploader.NickName & "/" & .HighestScoreMember.NickName)
        End With
        ' The properties dialog shows the values now stored in LocalMIDI.dat.
        Dim dlg As New frmMIDIFileAttribute With {.strType = "LocalMIDIFile", .MIDIFileName = Song}
        dlg.Show()
        Try
            Assert.Equal(CStr(Info(Song).MemberHighestHitRate), dlg.lblMemberHighestHitRate.Text)
            Assert.Equal("纪录保持者：爱丽丝(10001)", dlg.lblHightestScoreMember.Text)
        Finally
            dlg.Dispose()
        End Try
        ' 应答只写同一 ID 的行；服务器没有的资源不改本地记录
        Alice.RequestMIDIDetailsInfo(99, Now)
        Pump(Function() False, 0.5)
        Assert.Equal("小星星", Info(Song).MIDITitle)
    End Sub

    ''' <summary>J32：按关键字与级别分页搜索，下载到 MIDI\级别级\，服务器计下载次数，曲子进本地库；再下载先问是否覆盖。</summary>
    <Fact>
    Public Sub SearchPagesFiltersAndDownloadsIntoTheLevelFolder()
        Dim dlg As New frmDownloadMIDI
        ' The MIDI folder next to the executable is deleted in Finally only if this test created
        ' it.
        Dim folder As String = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "MIDI")
        Dim hadFolder As Boolean = Directory.Exists(folder)
        dlg.Show()
        Try
            ' A negative level turns the level filter off. Maximum is raised before Value because
            ' NumericUpDown rejects a value above Maximum; the helper waits for the receive timer
            ' to stop, then returns the listed IDs joined by commas.
            Dim search = Function(word As String, level As Integer, page As Integer) As String
                             dlg.txtMIDIName.Text = word
                             dlg.cbxMIDILevel.Checked = level >= 0
                             If level >= 0 Then dlg.nudMIDILevel.Value = level
                             dlg.nudPage.Maximum = 10
                             dlg.nudPage.Value = page
                             dlg.btnSearch.PerformClick()
                             Assert.True(Pump(Function() Not dlg.TimerReceiveMIDIInfo.Enabled))
                             Return String.Join(",", dlg.dgvMIDIInfo.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("ID").Value)))
                         End Function
            ' 还没有搜索结果时，右键菜单的 详细信息 与 播放MIDI 什么也不做
            For Each item In {"MIDIFileAttribute", "PlayMIDIFile"}
                ' With no search results yet, both handlers must return without throwing.
                GetType(frmDownloadMIDI).GetMethod(item, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(dlg, {Nothing, EventArgs.Empty})
            Next
            Assert.Equal("1,2,3,4,5,6,7,8,9,10", search("", -1, 1))
            Assert.Equal("搜索结果 - 1/2 页", dlg.gbxMIDIInfo.Text)
            Assert.StartsWith("11,12,13,14,15", search("", -1, 2))                 ' 上传的测试先跑时还有 16
            ' Level 2 gives 2 and 6 from the base catalogue plus 7, 10 and 13 from the fixture;
            ' with the space-padded keyword only the practice pieces remain.
            Assert.Equal("2,6,7,10,13", search("", 2, 1))
            Assert.Equal("7,10,13", search(" 练习 ", 2, 1))
            Assert.Equal("1", search("twinkle", -1, 1))

            ' 详细信息：试听用的临时副本只作网络曲目记下，它的文件夹不成为本地MIDI目录
            Dim folders = Function() String.Join("|", ReadXmlFileToDataSet(strLocalMIDIXMLFile).Tables("LocalMIDIPath").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))))
            Dim before As String = folders()
            ' Every 200 ms the timer confirms any visible properties dialog so the reflective call
            ' can return; the folder list must be the same afterwards.
            Dim closer As New Timer With {.Interval = 200}
            AddHandler closer.Tick, Sub() Application.OpenForms.OfType(Of frmMIDIFileAttribute).Where(Function(a) a.Visible).ToList().ForEach(Sub(a) a.btnConfirm.PerformClick())
            closer.Start()
            Try
                dlg.dgvMIDIInfo.Rows(0).Selected = True
                GetType(frmDownloadMIDI).GetMethod("MIDIFileAttribute", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(dlg, {Nothing, EventArgs.Empty})
            Finally
                closer.Stop()
            End Try
            Assert.Equal(before, folders())

            Dim download = Sub()
                               dlg.dgvMIDIInfo.Rows(0).Selected = True
                               GetType(frmDownloadMIDI).GetMethod("DownloadMIDIFile", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(dlg, Nothing)
                           End Sub
            ' Song 1 is level 1, so it lands in the "1级" folder; each Answer starts before the
            ' download because the download blocks on its message box.
            Dim saved As String = Path.Combine(folder, "1级", "小星星(1).mid")
            Dim done = Answer("IXRAVEL - MIDI下载", "Return")
            download()
            done.Wait()
            Assert.True(File.Exists(saved))
            Assert.Equal(1, Info(saved).ID)
            Assert.Equal("√", dlg.dgvMIDIInfo.Rows(0).Cells("Downloaded").Value)
            search("twinkle", -1, 1)
            ' The count of 13 here and 14 after the overwrite show that each accepted download
            ' counts once and the refused one not at all.
            Assert.Equal("13", CStr(dlg.dgvMIDIInfo.Rows(0).Cells("DownloadNum").Value))
            ' An old timestamp marks the file: "Tab Return" picks the second button (No) and
            ' leaves it unchanged, while "Return" accepts the overwrite and changes it.
            File.SetLastWriteTime(saved, #1/1/2020#)
            done = Answer("下载确认", "Tab Return")                        ' 否：不覆盖，不计数
            download()
            done.Wait()
            Assert.Equal(#1/1/2020#, File.GetLastWriteTime(saved))
            done = Answer("下载确认", "Return")                            ' 是：覆盖
            Dim ok = Answer("IXRAVEL - MIDI下载", "Return")
            download()
            done.Wait()
            ok.Wait()
            Assert.NotEqual(#1/1/2020#, File.GetLastWriteTime(saved))
            search("twinkle", -1, 1)
            Assert.Equal("14", CStr(dlg.dgvMIDIInfo.Rows(0).Cells("DownloadNum").Value))
        Finally
            dlg.Dispose()
            If Not hadFolder AndAlso Directory.Exists(folder) Then Directory.Delete(folder, True)
        End Try
    End Sub

    ''' <summary>J33：选定的文件显示其音轨，上传时带名字与备注送到 Web 服务器，之后搜索得到它，下载的文件带新的资源 ID。</summary>
    <Fact>
    Public Sub UploadedMIDIIsFoundInTheCatalogue()
        Dim dlg As New frmUploadMIDI
        dlg.Show()
        Try
            Dim upload As String = TempFile("upload.mid")
            File.Copy(Song, upload)
            ' The open-file dialog raised by btnReview gets the path typed in; its track summary
            ' then shows 14 notes.
            Dim done = Answer("打开MIDI文件", "Return", upload)
            dlg.btnReview.PerformClick()
            done.Wait()
            Assert.Equal(upload, dlg.txtMIDIFileName.Text)
            Assert.Contains("音符：14个", dlg.txtMIDIFileInfo.Text)
            dlg.txtMIDIName.Text = "上传的歌"
            dlg.txtRemarks.Text = "备注 & 说明"
            ' The upload's confirmation box is titled IXRAVEL, which is why Answer snapshots
            ' existing windows before waiting.
            done = Answer("IXRAVEL", "Return")
            dlg.btnUpload.PerformClick()
            done.Wait()
            Assert.Equal("上传 MIDI 文件到 IXRAVEL 服务器", dlg.Text)
        Finally
            dlg.Dispose()
        End Try
        ' The flag is reset so the wait sees a fresh reply to this raw search: a byte length, the
        ' UTF-16 keyword, then the bytes 255 and 1.
        frmDownloadMIDI.ReceiverMIDIInfo = False
        Dim word As Byte() = Text.Encoding.Unicode.GetBytes("上传的歌")
        Alice.SendToServer(1, 26, {CByte(word.Length)}.Concat(word).Concat({CByte(255), CByte(1)}).ToArray, False)
        Assert.True(Pump(Function() frmDownloadMIDI.ReceiverMIDIInfo))
        Dim found As frmDownloadMIDI.strucDownloadMIDIInfo = Assert.Single(frmDownloadMIDI.DownloadMIDIInfo)
        Assert.Equal(10001, found.Uploader.MemberID)
        ' The stored copy's URL is built from the creation date as yyyy/MM/dd and the new ID; its
        ' embedded resource ID must equal that ID.
        Dim copy As Byte() = New WebClient().DownloadData("http://" & Alice.WebServer & "/data/MIDIResourcesData/" & found.CreatTime.ToString("yyyy/MM/dd") & "/" & found.ID & ".mid")
        Dim stored As String = TempFile("stored.mid")
        File.WriteAllBytes(stored, copy)
        Dim parsed As New clsMIDIFileInfo With {.MIDIFile = stored}
        Assert.Equal(found.ID, parsed.MidiInfo.MIDIResourceID)
    End Sub

    ''' <summary>J31：演奏结束成绩更好时“确认”把成绩存到服务器，最高成绩更新回 LocalMIDI.dat；更差、相同命中率分数不高、慢速演奏时不可上传。</summary>
    <Fact>
    Public Sub BetterScoreIsUploadedAndOnlyABetterOne()
        Call New clsLocalMIDIFileXML().SaveMIDIFileInfoInXML("LocalMIDIFile", Song)
        ' The stored best hit rate for member 10001 must be 92 before any case below is judged
        ' against it.
        Assert.True(Pump(Function() Stored("HighestScore", "ID=1 AND MemberID=10001", "HitRate") = 92))
        IXRAVELMidiInfo.MIDIFile = Song
        ' Sets played notes, clean hits, clean score and the normal-speed flag on the shared
        ' player, then opens a score window; its upload checkbox's Enabled state shows whether
        ' upload is allowed.
        Dim canUpload = Function(played As Integer, hits As Integer, score As Integer, normalSpeed As Boolean) As frmShowScore
                            MidiPlayer.PlayedNoteCount = played
                            MidiPlayer.HitedNoteInfo = New clsMIDIPlayer.strucHitedNoteInfo With {.cleanHitCount = hits, .cleanHitScore = score}
                            MidiPlayer.UploadScore = normalSpeed
                            Dim dlg As New frmShowScore
                            dlg.Show()
                            Return dlg
                        End Function
        ' Cases: 90 % is below 92 (no); 92 % at score 300 (no); 92 % at 320 (yes, same rate with a
        ' higher score); 95 % at slow speed (no); nothing played (no).
        For Each t In {Tuple.Create(100, 90, 400, True, False), Tuple.Create(100, 92, 300, True, False), Tuple.Create(100, 92, 320, True, True),
                       Tuple.Create(100, 95, 1, False, False), Tuple.Create(0, 0, 0, True, False)}
            Dim dlg As frmShowScore = canUpload(t.Item1, t.Item2, t.Item3, t.Item4)
            Assert.Equal(t.Item5, dlg.cbxUploadHighestScore.Enabled)
            dlg.Dispose()
        Next
        ' 19 of 20 notes gives a 95 % hit rate, shown as "95".
        Dim better As frmShowScore = canUpload(20, 19, 330, True)
        Assert.Equal("95", better.lblYourHitRate.Text)
        better.btnConfirm.PerformClick()
        ' After Confirm, the new rate 95 must reach LocalMIDI.dat, and Info must report own best
        ' 330, rate 95, record 330 and the holder's nickname.
        Assert.True(Pump(Function() Stored("HighestScore", "ID=1 AND MemberID=10001", "HitRate") = 95))
        With Info(Song)
            Assert.Equal("330/95/330/爱丽丝", .YourHighestScore & "/" & .MemberHighestHitRate & "/" & .MemberHighestScore & "/" & .HighestScoreMember.NickName)
        End With
    End Sub

    ''' <summary>J34：会员中心(带会员与密钥)、用户手册、网站交给浏览器打开。</summary>
    <Fact>
    Public Sub WebPagesOpenInTheBrowser()
        Dim log As String = TempFile("browser.log")
        Environment.SetEnvironmentVariable("IXRAVEL_BROWSER_LOG", log)
        Dim pathBefore As String = Environment.GetEnvironmentVariable("PATH")
        ' The stub browser folder is put first on PATH with a ':' separator, so launching a page
        ' writes to the log file named by IXRAVEL_BROWSER_LOG.
        Environment.SetEnvironmentVariable("PATH", Path.GetFullPath(Path.Combine(BuildFolder, "..", "stubs", "browser")) & ":" & pathBefore)
        Try
            For Each menu In {"MemberCenterMenu_Click", "ManualMenu_Click", "IXRAVELSiteMenu_Click"}
                GetType(frmMain).GetMethod(menu, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(_frmMain, {Nothing, EventArgs.Empty})
            Next
            ' Exactly three lines. Sorted by length, descending, they are the member-centre URL
            ' with the member ID and a key made by EncryptString from the session key's hex text,
            ' then the manual page, then the site root.
            Assert.True(Pump(Function() File.Exists(log) AndAlso File.ReadAllLines(log).Length = 3))
            Dim web As String = "explorer http://" & Alice.WebServer
            Assert.Equal({web & "/MemberInfo/MemberDomain.aspx?MemberID=10001&Key=" & EncryptString(BitConverter.ToString(Alice.MusicWorld.CurrentUserInfo.SessionKey), "KEY_HERE"),
                          web & "/Manual/Manual.aspx", web}, File.ReadAllLines(log).OrderBy(Function(l) l.Length).Reverse.ToArray)
        Finally
            ' Only PATH is restored; IXRAVEL_BROWSER_LOG stays set.
            Environment.SetEnvironmentVariable("PATH", pathBefore)
        End Try
    End Sub
End Class
