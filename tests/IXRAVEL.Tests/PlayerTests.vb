Imports System.Windows.Forms
Imports IXRAVEL.modMain

''' <summary>
''' 在测试进程里按 modMain 的方式启动 IXRAVEL 的主窗口（界面线程上 _frmMain.ShowDialog），
''' 打开测试生成的 MIDI 文件，读 winmm 替身写出的 MIDI 输出文件。问题 4 和 5 的测试共用。
''' </summary>
Friend Module Player
    ''' <summary>
    ''' Fixed names in the temp folder, shared by every test in the process. Boot puts them in
    ''' IXRAVEL_MIDI_OUT and IXRAVEL_MIDI_IN.
    ''' </summary>
    Public ReadOnly MidiOutFile As String = Path.Combine(Path.GetTempPath(), "ixravel-player-out.txt")
    Public ReadOnly MidiInFile As String = Path.Combine(Path.GetTempPath(), "ixravel-player-in.txt")
    Private booted As Boolean

    ''' <summary>Sub Main 的做法：选 MIDI 键盘，打开乐器，再显示主窗口（这里在自己的界面线程上）。</summary>
    Public Sub Boot()
        If booted Then Return
        ' The flag is set before the work starts, so a failed boot is not retried by later test
        ' classes.
        booted = True
        File.WriteAllText(MidiOutFile, "")
        File.WriteAllText(MidiInFile, "")
        ' The variables are set, and both files emptied, before the instrument is opened and the
        ' window is shown.
        Environment.SetEnvironmentVariable("IXRAVEL_MIDI_OUT", MidiOutFile)
        Environment.SetEnvironmentVariable("IXRAVEL_MIDI_IN", MidiInFile)
        ' First throws if no input device has this exact name, which stops the boot early.
        IXRAVELInstrument.InputDeviceName = IXRAVEL.Instrument.InDeviceNames().First(Function(n) n = "USB Midi Cable")
        IXRAVELInstrument.Open()
        ' ShowDialog runs its own message loop on this thread, which becomes the UI thread that Ui
        ' and BeginInvoke target. Making it a background thread lets the test process exit while
        ' the window is still open.
        Dim ui As New Threading.Thread(Sub() _frmMain.ShowDialog())
        ui.IsBackground = True
        ui.Start()
        ' Waits up to 60 seconds for the application to report that booting is complete.
        WaitUntil(Function() bolApplicationBootComplete, 60)
    End Sub

    Public Sub Ui(ByVal action As Action)
        ' Invoke runs the action on the UI thread and returns only when it has finished; an
        ' exception thrown there surfaces in the test.
        _frmMain.Invoke(action)
    End Sub

    Public Function Ui(Of T)(ByVal f As Func(Of T)) As T
        Return CType(_frmMain.Invoke(f), T)
    End Function

    Public Sub WaitUntil(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 20)
        Dim deadline As Date = Now.AddSeconds(seconds)
        ' Polls every 50 ms on the test thread, so any condition that touches controls must wrap
        ' itself in Ui. A condition that is true exactly at the deadline still passes, because it
        ' is checked before the time is.
        Do Until condition()
            If Now > deadline Then Throw New TimeoutException()
            Threading.Thread.Sleep(50)
        Loop
    End Sub

    Public Function MenuItem(ByVal ParamArray names() As String) As ToolStripMenuItem
        ' names(0) is a top-level item of the main menu strip, and each further name goes one
        ' drop-down level deeper.
        Dim item As ToolStripMenuItem = CType(_frmMain.ms.Items(names(0)), ToolStripMenuItem)
        For Each n In names.Skip(1)
            item = CType(item.DropDownItems(n), ToolStripMenuItem)
        Next
        Return item
    End Function

    Public Sub Click(ByVal ParamArray names() As String)
        ' MenuItem runs inside Ui, so the whole walk down the menus happens on the UI thread.
        Ui(Sub() MenuItem(names).PerformClick())
    End Sub

    Public Sub Toolbar(ByVal name As String)
        Ui(Sub() tsTop.Items(name).PerformClick())
    End Sub

    ''' <summary>结束：成绩框是模态的，所以不等它返回。</summary>
    Public Sub StopPlay()
        ' BeginInvoke returns at once; Invoke would block the test until the modal score box
        ' closed.
        _frmMain.BeginInvoke(New Action(Sub() tsTop.Items("StopPlayMIDI").PerformClick()))
    End Sub

    ''' <summary>打开文件（同 打开MIDI文件 对话框确定后），并清空 MIDI 输出。</summary>
    Public Sub Open(ByVal file As String)
        Ui(Sub() _frmMain.OpenMIDI(file))
        ' Opening a file can already send MIDI output, so the file is cleared after it and later
        ' reads only see what follows.
        ClearOut()
    End Sub

    Public Sub ClearOut()
        File.WriteAllText(MidiOutFile, "")
    End Sub

    ''' <summary>MIDI 输出的各行：毫秒、状态、数据1、数据2。</summary>
    Public Function MidiOut() As String()()
        ' Blank lines are skipped. Each row is split on spaces, with the fields as hex text after
        ' the milliseconds.
        Return File.ReadAllLines(MidiOutFile).Where(Function(l) l <> "").Select(Function(l) l.Split(" "c)).ToArray()
    End Function

    ''' <summary>停止后程序以模态框显示成绩，等它出现、取出想要的内容后按 确定（后开的先关）。</summary>
    Public Function CloseScore(Optional ByVal read As Func(Of Form, String) = Nothing) As String
        Dim scores As Form() = {}
        WaitUntil(Function()
                      scores = Ui(Function() Application.OpenForms.Cast(Of Form).Where(Function(f) TypeOf f Is IXRAVEL.frmShowScore AndAlso f.Visible).ToArray())
                      Return scores.Length > 0
                  End Function)
        ' Reads from the newest score box before any box is closed.
        Dim text As String = If(read Is Nothing, "", Ui(Function() read(scores.Last())))
        ' Closes the newest box first and rescans after 300 ms, since closing one can leave or
        ' bring up another.
        Do While scores.Length > 0
            Ui(Sub()
                   With CType(scores.Last(), IXRAVEL.frmShowScore)
                       .cbxUploadHighestScore.Checked = False   ' 上传要登录服务器，不在这里
                       .btnConfirm.PerformClick()
                   End With
               End Sub)
            Threading.Thread.Sleep(300)
            scores = Ui(Function() Application.OpenForms.Cast(Of Form).Where(Function(f) TypeOf f Is IXRAVEL.frmShowScore AndAlso f.Visible).ToArray())
        Loop
        ' Waits until PlayStatus is 0 again before going on.
        WaitUntil(Function() MidiPlayer.PlayStatus = 0)
        ' 关框后 MidiPlayerIni 还在（可能在计时线程上）复位并逐个关音
        WaitQuiet()
        Return text
    End Function

    ''' <summary>等程序把状态变化的善后（清键盘、逐个关音）做完：MIDI 输出停下来。</summary>
    Public Sub WaitQuiet()
        Dim size As Long = -1
        ' Ends only when the output file's length is unchanged across one 500 ms sleep. The first
        ' check always fails, because size starts at -1.
        Do Until size = New FileInfo(MidiOutFile).Length
            size = New FileInfo(MidiOutFile).Length
            Threading.Thread.Sleep(500)
        Loop
    End Sub

    Public Sub Xdo(ByVal args As String)
        ' Waits for xdotool to exit, so the mouse action has been sent before the test goes on.
        Using p As Process = Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False})
            p.WaitForExit()
        End Using
    End Sub

    Public Function ScreenPoint(ByVal c As Control, ByVal x As Integer, ByVal y As Integer) As Drawing.Point
        Return Ui(Function() c.PointToScreen(New Drawing.Point(x, y)))
    End Function

    ''' <summary>
    ''' 测试曲：division 480，3/4 拍，120 拍/分钟，第 2 小节（1440 tick）起 100 拍/分钟。
    ''' 音轨1 Piano：通道1 三角钢琴 C4 D4 E4 F4（每拍一个，以力度 0 的按下作抬起，用 running status），
    ''' 延音踏板；通道2 亮音钢琴 C3 和 C8。音轨2 Bass：通道3 原音贝司，通道10 鼓。
    ''' </summary>
    Public Function WriteSong(Optional ByVal name As String = "song") As String
        ' A unique 8-character folder lets the file keep a plain name like "song.mid", which the
        ' window title shows, without clashing between tests.
        Dim file As String = Path.Combine(Path.GetTempPath(), "ixravel-" & Guid.NewGuid().ToString("N").Substring(0, 8), name & ".mid")
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        ' Ticks are absolute; Smf sorts them and writes the deltas. Note-offs written as 90 status
        ' with velocity 00 share the status of the notes before them, so they come out in running
        ' status.
        Dim piano As New List(Of String) From {"0 FF03 05 5069616E6F", "0 C000", "0 C101", "0 B0407F", "400 B04000",
                                               "1920 916C40", "2100 916C00", "0 913050", "400 913000"}
        ' Semitone steps above 60 give C4, D4, E4 and F4 (60, 62, 64, 65).
        Dim steps() As Integer = {0, 2, 4, 5}
        For i = 0 To 3
            ' For example, i=1 gives "480 903E64", and the next line gives its release "880
            ' 903E00".
            piano.Add(i * 480 & " 90" & Hex(60 + steps(i)) & "64")
            piano.Add(i * 480 + 400 & " 90" & Hex(60 + steps(i)) & "00")
        Next
        IO.File.WriteAllBytes(file, Smf({"0 FF03 04 536F6E67", "0 FF58 04 03021808", "0 FF51 03 07A120", "1440 FF51 03 0927C0"},
                                        piano.ToArray(),
                                        {"0 FF03 04 42617373", "0 C220", "0 92245A", "1000 922400", "0 992A50", "100 992A00"}))
        Return file
    End Function

    ''' <summary>标准 MIDI 文件（格式 1）：每个事件写作 "tick 十六进制字节"，同状态的通道事件省去状态字节（running status）。</summary>
    Public Function Smf(ByVal ParamArray tracks()() As String) As Byte()
        Dim out As New List(Of Byte)(Text.Encoding.ASCII.GetBytes("MThd"))
        ' The header has length 6, format 1 and a one-byte track count (so at most 255 tracks),
        ' then the division 01E0 hex = 480.
        out.AddRange(New Byte() {0, 0, 0, 6, 0, 1, 0, CByte(tracks.Length), 1, &HE0})
        For Each t In tracks
            Dim body As New List(Of Byte)
            Dim last As Integer = 0, status As Integer = -1
            ' Sorting by absolute tick lets callers list events in any order. OrderBy is stable,
            ' so events at the same tick keep their written order.
            For Each ev In t.OrderBy(Function(e) CInt(e.Split(" "c)(0)))
                Dim tick As Integer = CInt(ev.Split(" "c)(0))
                ' Joins every field after the tick into one hex string, so a meta event's length
                ' byte must be given by the caller.
                Dim hx As String = String.Concat(ev.Split(" "c).Skip(1))
                Dim bytes = Enumerable.Range(0, hx.Length \ 2).Select(Function(k) Convert.ToByte(hx.Substring(k * 2, 2), 16)).ToList()
                Dim d As Integer = tick - last
                ' This builds a variable-length delta, low 7 bits last and every earlier byte with
                ' its top bit set. For example, 480 becomes 83 60 hex (3×128 + 96).
                Dim v As New List(Of Byte) From {CByte(d And &H7F)}
                d >>= 7
                While d > 0
                    v.Insert(0, CByte((d And &H7F) Or &H80))
                    d >>= 7
                End While
                body.AddRange(v)
                last = tick
                ' A channel event whose status matches the previous one drops its status byte; a
                ' meta or system event resets status to -1. For example, "0 903C64" followed by
                ' "400 903C00" writes the second as just 3C 00.
                If bytes(0) < &HF0 AndAlso bytes(0) = status Then bytes.RemoveAt(0) Else status = If(bytes(0) < &HF0, bytes(0), -1)
                body.AddRange(bytes)
            Next
            ' Every track ends with a zero-delta end-of-track meta event.
            body.AddRange(New Byte() {0, &HFF, &H2F, 0})
            out.AddRange(Text.Encoding.ASCII.GetBytes("MTrk"))
            ' The track length is four bytes. Reverse turns BitConverter's little-endian order
            ' into the big-endian order the file uses, on little-endian machines.
            out.AddRange(BitConverter.GetBytes(body.Count).Reverse())
            out.AddRange(body)
        Next
        Return out.ToArray()
    End Function
End Module

''' <summary>问题 4：打开、演奏、暂停、结束、速度、小节、定位、A–B、音轨菜单、屏幕琴键。</summary>
Public Class PlayerTests
    Public Sub New()
        Boot()
    End Sub

    <Fact>
    Public Sub OpenShowsSongTracksAndControls()
        Dim song As String = WriteSong()
        Open(song)
        ' The title shows the file name without its extension.
        Assert.Equal("IXRAVEL - song", Ui(Function() _frmMain.Text))
        Dim tracks = Ui(Function() MenuItem("TrackMenu").DropDownItems.Cast(Of ToolStripItem).Select(Function(i) i.Text).ToArray())
        ' Piano counts 6 notes: four on channel 1, plus C3 and C8 on channel 2. Bass counts 2: the
        ' channel 3 bass and the channel 10 drum.
        Assert.Equal({"音轨0(Song)", "音轨1(Piano) (6个音符) 混轨", "音轨2(Bass) (2个音符) 混轨"}, tracks)
        Dim piano = Ui(Function() CType(MenuItem("TrackMenu").DropDownItems(1), ToolStripMenuItem).DropDownItems.Cast(Of ToolStripMenuItem).ToArray())
        Assert.Equal({"通道1(三角钢琴)", "通道2(亮音钢琴)"}, piano.Select(Function(c) c.Text))
        ' 延音踏板只在有踏板事件的通道可用
        Assert.Equal({True, False}, piano.Select(Function(c) c.DropDownItems(3).Enabled))
        Assert.True(Ui(Function() MenuItem("ControlMenu").Enabled AndAlso tsTop.Items("StartPlayMIDI").Enabled))
        ' 主音（出现最多的音）的琴键带上音轨颜色的标记
        Assert.Equal(" ·", Ui(Function() _frmMIDIPlayer.panKey.Controls("Note108").Text))
    End Sub

    <Fact>
    Public Sub RecentFilesListExistingFilesAndReopen()
        Dim gone As String = WriteSong("gone")
        Dim song As String = WriteSong()
        Dim other As String = WriteSong("other")
        ' Files are opened oldest first. gone is then deleted so the rebuilt list has to drop it.
        Open(gone)
        Open(song)
        Open(other)
        File.Delete(gone)
        ' 文件 菜单打开时（DropDownOpening）重建最近的文件（ShowDropDown 在 Mono 下会抓住鼠标，不用）
        Ui(Sub() GetType(IXRAVEL.frmMain).GetMethod("FileMenu_Opening", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(_frmMain, {MenuItem("FileMenu"), EventArgs.Empty}))
        Dim recent = Ui(Function() MenuItem("FileMenu", "CurrentFileMenu").DropDownItems.Cast(Of ToolStripItem).ToArray())
        ' The most recently opened file comes first.
        Assert.Equal({other, song}, recent.Take(2).Select(Function(i) i.Text))
        Assert.DoesNotContain(gone, recent.Select(Function(i) i.Text))
        Ui(Sub() recent(1).PerformClick())
        Assert.Equal(song, IXRAVELMidiInfo.MIDIFile)
    End Sub

    <Fact>
    Public Sub PlayCountsInPlaysInTimePausesAndStops()
        Open(WriteSong())
        Toolbar("StartPlayMIDI")
        ' The toolbar click changes PlayStatus synchronously, so no wait is needed.
        Assert.Equal(MidiPlayStatus.Playing, CType(MidiPlayer.PlayStatus, MidiPlayStatus))
        ' Seeing E4 (40 hex) sent means play is past the count-in and into the melody.
        WaitUntil(Function() MidiOut().Any(Function(m) m(1) = "90" And m(2) = "40"))
        Toolbar("StartPlayMIDI")
        Assert.Equal("继续", Ui(Function() tsTop.Items("StartPlayMIDI").Text))
        Dim paused As Integer = MidiPlayer.TickNum
        Threading.Thread.Sleep(500)
        Assert.Equal(paused, MidiPlayer.TickNum)
        ' The third click resumes, and the song plays to its end, which opens the score box
        ' CloseScore waits for.
        Toolbar("StartPlayMIDI")
        CloseScore()
        Dim out = MidiOut()
        ' 三下预备拍，间隔 0.9 秒
        Assert.Equal({"99", "99", "99"}, out.Take(3).Select(Function(m) m(1)))
        Assert.InRange(CInt(out(1)(0)) - CInt(out(0)(0)), 850, 1000)
        ' 通道1 的四个音按时发出：120 拍/分钟每拍 500 毫秒（暂停的一段除外）
        Dim ons = out.Where(Function(m) m(1) = "90" And m(3) <> "00").ToArray()
        Assert.Equal({"3C", "3E", "40", "41"}, ons.Select(Function(m) m(2)))
        ' 480 ticks at 120 beats per minute is 500 ms, and the range allows for timer jitter.
        Assert.InRange(CInt(ons(1)(0)) - CInt(ons(0)(0)), 470, 560)
        Assert.Contains(out, Function(m) m(1) = "91" And m(2) = "6C")
        Assert.Contains(out, Function(m) m(1) = "92" And m(2) = "24")
        ' 结束后复位
        Assert.Equal(0, MidiPlayer.TickNum)
        Assert.Equal("开始", Ui(Function() tsTop.Items("StartPlayMIDI").Text))
    End Sub

    <Fact>
    Public Sub SpeedsStopAtTheirLimits()
        Open(WriteSong())
        Dim clicks As Integer
        Do While Ui(Function() MenuItem("ControlMenu", "PlaySpeedMenu", "PlaySpeedSlow").Enabled)
            Click("ControlMenu", "PlaySpeedMenu", "PlaySpeedSlow")
            clicks += 1
        Loop
        ' Each slow click adds 10%: 100 + 30×10 = 400.
        Assert.Equal(30, clicks)
        Assert.Equal("演奏速度:400%", Ui(Function() _frmMain.tspBottom.Items("PlaySpeedStatus").Text))
        Click("ControlMenu", "PlaySpeedMenu", "PlaySpeedNormal")
        Do While Ui(Function() MenuItem("ControlMenu", "PlaySpeedMenu", "PlaySpeedQuick").Enabled)
            Click("ControlMenu", "PlaySpeedMenu", "PlaySpeedQuick")
        Loop
        Assert.Equal("演奏速度:10%", Ui(Function() _frmMain.tspBottom.Items("PlaySpeedStatus").Text))
        Click("ControlMenu", "PlaySpeedMenu", "PlaySpeedNormal")
        Do While Ui(Function() MenuItem("ControlMenu", "DownSpeedMenu", "DownSpeedQuick").Enabled)
            Click("ControlMenu", "DownSpeedMenu", "DownSpeedQuick")
        Loop
        Assert.Equal("下落速度:1秒", Ui(Function() _frmMain.tspBottom.Items("DownSpeedStatus").Text))
        Do While Ui(Function() MenuItem("ControlMenu", "DownSpeedMenu", "DownSpeedSlow").Enabled)
            Click("ControlMenu", "DownSpeedMenu", "DownSpeedSlow")
        Loop
        ' At the slowest falling speed, ShowToPlayTime reaches 7000.
        Assert.Equal(7000.0F, MidiPlayer.ShowToPlayTime)
        Click("ControlMenu", "DownSpeedMenu", "DownSpeedNormal")
    End Sub

    <Fact>
    Public Sub BarsAndPositionBarSeek()
        Open(WriteSong())
        Click("ControlMenu", "PlaySpeedMenu", "PlaySpeedSlow")   ' 110%：小节位置按速度放大
        Click("ControlMenu", "CurrentPositionMenu", "NextBarLine")
        ' Bar 2 starts at 1500 ms, and position is scaled by speed: 1500 × 1.1 = 1650.
        Assert.Equal(1650, MidiPlayer.TickNum)
        Assert.Equal(1650, Ui(Function() _frmMIDIPlayer.trkbarPosition.Value))
        Click("ControlMenu", "CurrentPositionMenu", "PreBarLine")
        Assert.Equal(0, MidiPlayer.TickNum)
        Click("ControlMenu", "PlaySpeedMenu", "PlaySpeedNormal")
        ' 拖动滑块到中间：值改变后 TrackBar 发出 Scroll（手工在 Xvfb 上拖动验证过，xdotool 拖动在 Mono 下不稳定）
        Dim bar = _frmMIDIPlayer.trkbarPosition
        Ui(Sub()
               bar.Value = bar.Maximum \ 2
               ' Setting Value from code does not raise Scroll, so OnScroll is raised through
               ' reflection, as a user drag would.
               GetType(TrackBar).GetMethod("OnScroll", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(bar, {EventArgs.Empty})
           End Sub)
        ' The seek lands in the middle third of the song's length.
        Assert.InRange(MidiPlayer.TickNum, CInt(IXRAVELMidiInfo.MidiInfo.MidiLength / 3), CInt(IXRAVELMidiInfo.MidiInfo.MidiLength * 2 / 3))
        Assert.EndsWith(" / 00:02", Ui(Function() _frmMIDIPlayer.lblPosition.Text))
        ' 从这里演奏：已过去的音不再补奏，先响的是 F4
        Toolbar("StartPlayMIDI")
        WaitUntil(Function() MidiOut().Any(Function(m) m(1) = "90"))
        Assert.Equal("41", MidiOut().First(Function(m) m(1) = "90")(2))
        StopPlay()
        CloseScore()
    End Sub

    <Fact>
    Public Sub ABLoopReturnsToAAtB()
        Open(WriteSong())
        Toolbar("SetPositionA")
        Click("ControlMenu", "CurrentPositionMenu", "NextBarLine")
        ' B is set at bar 2's start, 1500 at normal speed. PreBarLine then returns to 0 before the
        ' loop is turned on.
        Toolbar("SetPositionB")
        Click("ControlMenu", "CurrentPositionMenu", "PreBarLine")
        Toolbar("SetAtoB")
        Assert.Equal({0, 1500}, Ui(Function() {_frmMIDIPlayer.trkbarPosition.SegmentStart, _frmMIDIPlayer.trkbarPosition.SegmentEnd}))
        Assert.True(MidiPlayer.AtoB)
        Toolbar("StartPlayMIDI")
        ' Reaching B sends play back to A and pauses there, at tick 0.
        WaitUntil(Function() MidiPlayer.PlayStatus = MidiPlayStatus.Paused)
        Assert.Equal(0, MidiPlayer.TickNum)
        Dim notes = MidiOut().Where(Function(m) m(1) = "90" And m(3) <> "00").Select(Function(m) m(2))
        Assert.Equal({"3C", "3E", "40", "41"}, notes)
        ' Turns the A–B loop off again before stopping, so later tests start without it.
        Toolbar("SetAtoB")
        StopPlay()
        CloseScore()
    End Sub

    <Fact>
    Public Sub TrackMenuHidesAndSilencesAChannel()
        Open(WriteSong())
        Dim ch2 = Ui(Function() CType(CType(MenuItem("TrackMenu").DropDownItems(1), ToolStripMenuItem).DropDownItems(1), ToolStripMenuItem))
        ' Item 0 hides channel 2's notes and item 1 mutes them.
        Ui(Sub() ch2.DropDownItems(0).PerformClick())   ' 显示音符
        Assert.DoesNotContain(arraySprite, Function(s) s.show And (s.note = 48 Or s.note = 108))
        Assert.Contains(arraySprite, Function(s) s.show And s.note = 60)
        Ui(Sub() ch2.DropDownItems(1).PerformClick())   ' 演奏音符
        Toolbar("StartPlayMIDI")
        CloseScore()
        ' 91 is a note-on on channel 2, so none must be sent once it is muted.
        Assert.DoesNotContain(MidiOut(), Function(m) m(1) = "91")
        Assert.Contains(MidiOut(), Function(m) m(1) = "90")
    End Sub

    <Fact>
    Public Sub OnScreenKeyPlaysAndStopsItsNote()
        Dim key As Control = _frmMIDIPlayer.panKey.Controls("Note60")
        ' Clicks 5 px above the bottom of C4's key, centred across its width.
        Dim p As Drawing.Point = ScreenPoint(key, Ui(Function() key.Width) \ 2, Ui(Function() key.Height) - 5)
        ClearOut()
        Xdo("mousemove " & p.X & " " & p.Y & " click 1")
        WaitUntil(Function() MidiOut().Length >= 2, 5)
        ' A single click sends a note-on and then a note-off for 60 (3C).
        Assert.Equal({"90 3C", "80 3C"}, MidiOut().Select(Function(m) m(1) & " " & m(2)))
    End Sub

    <Fact>
    Public Sub EveryKeyHasAFallingNoteColumn()
        ' 88 个键都要有位置：C8（108）在最右，不能落在 0 处
        Assert.True(arrayNoteKeyInfo(87).width > 0 And arrayNoteKeyInfo(87).x > arrayNoteKeyInfo(86).x)
    End Sub

    <Fact>
    Public Sub ParsesRunningStatusTempoAndBars()
        Dim info As New IXRAVEL.clsMIDIFileInfo
        ' Setting MIDIFile parses the file; it is done on the UI thread.
        Ui(Sub() info.MIDIFile = WriteSong())
        With info.MidiInfo
            Dim piano = .TrackInfo(1).EventInfo
            ' running status 的按下/抬起都还原成完整的三字节事件
            Dim d4 = piano.First(Function(e) e.MIDIevent = "903E64")
            Assert.Contains(piano, Function(e) e.MIDIevent = "903E00")
            ' D4 starts at tick 480, which at 500 ms per 480 ticks is 500 ms.
            Assert.Equal(500.0F, d4.StartTime)
            ' Its release at tick 880 comes 400 ticks later: 500 + 400×500/480 ≈ 916.67 ms,
            ' compared to 0 decimals.
            Assert.Equal(500.0F + 400 * 500 / 480, d4.NoteOffTime, 0)
            ' 3/4 拍每小节 1440 tick；第 2 小节起 100 拍/分钟（600000 微秒）
            Assert.Equal(2, .BarLine.Length)
            Assert.Equal({0, 1440}, .BarLine.Select(Function(b) b.StartTick))
            ' Bar 2 starts at tick 1440, and 1440 × 500/480 = 1500 ms.
            Assert.Equal({0.0F, 1500.0F}, .BarLine.Select(Function(b) b.StartTime))
            Assert.Equal({3, 4, 600000}, {CInt(.BarLine(1).Time1), CInt(.BarLine(1).Time2), .BarLine(1).Tempo})
            ' Tick 1920 is 480 ticks into bar 2. At 100 beats per minute that is 480 × 1.25 = 600
            ' ms, so the note starts at 2100 ms.
            Assert.Equal(1500.0F + 480 * 1.25F, piano.First(Function(e) e.MIDIevent = "916C40").StartTime)
        End With
    End Sub

    ''' <summary>开始点与不认识的 Meta 事件（程序名）带着长度跳过，其后的音照常读出；只有不认识的那个先提示一次。</summary>
    <Fact>
    Public Sub ParsingGoesOnAfterCuePointsAndUnlistedMetaEvents()
        Dim file As String = Path.Combine(Path.GetTempPath(), "ixravel-meta-" & Guid.NewGuid().ToString("N") & ".mid")
        ' There is one track: a cue point, a program-name meta event with its length, then two
        ' notes and their releases.
        IO.File.WriteAllBytes(file, Smf({"0 FF07 03 437565", "0 FF08 02 5058", "0 903C64", "480 903C00", "480 903E64", "960 903E00"}))
        Dim info As New IXRAVEL.clsMIDIFileInfo
        ' The parse is posted, not invoked, because it shows a modal message box. The loop below
        ' closes every box on the UI thread and counts them until the parse finishes.
        Dim parsed As IAsyncResult = _frmMain.BeginInvoke(New Action(Sub() info.MIDIFile = file))
        Dim boxes As Integer = 0
        Do Until parsed.IsCompleted
            boxes += Ui(Function()
                            Dim shown = Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name = "MessageBoxForm" AndAlso f.Visible).ToArray()
                            For Each f In shown
                                f.Close()
                            Next
                            Return shown.Length
                        End Function)
            Threading.Thread.Sleep(200)
        Loop
        ' EndInvoke rethrows any exception the parse raised.
        _frmMain.EndInvoke(parsed)
        Assert.Equal(1, boxes)
        ' Velocity > 0 drops the releases, which are written as 90 with velocity 00.
        Assert.Equal({"903C64", "903E64"}, info.MidiInfo.TrackInfo(0).EventInfo.Where(Function(e) e.MIDIevent.StartsWith("90") AndAlso e.Velocity > 0).Select(Function(e) e.MIDIevent))
    End Sub

    ''' <summary>J15：五线谱跟着演奏点在两个和弦之间平移，慢速时也在到达下一个和弦时正好对准它。</summary>
    <Fact>
    Public Sub StaffScrollReachesEachChordAtAnySpeed()
        Open(WriteSong())
        Dim chords() As clsMIDIFileInfo.stucChordInBar = IXRAVELMidiInfo.MidiInfo.BarLine(0).ChordInBar
        ' k is the first chord that starts later than the one before it, at a different staff
        ' position.
        Dim k As Integer = Enumerable.Range(1, chords.Length - 1).First(Function(i) chords(i).StartTime > chords(i - 1).StartTime AndAlso chords(i).StartPosition <> chords(i - 1).StartPosition)
        Try
            Ui(Sub() MidiPlayer.PlaySpeedParameter = 2)
            ' Position scales with speed, as in the bar test, so at speed 2 the chord's start time
            ' doubles.
            MidiPlayer.TickNum = CInt(chords(k).StartTime * 2)
            Dim offset As Integer = Ui(Function() CInt(GetType(IXRAVEL.frmMIDIPlayer).GetMethod("GetCurrentBarOffset", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(_frmMIDIPlayer, {0})))
            ' When play arrives exactly at chord k, the staff offset must line up with that
            ' chord's position.
            Assert.Equal(4 - chords(k).StartPosition, offset)
        Finally
            ' Restores normal speed even when the check fails.
            Click("ControlMenu", "PlaySpeedMenu", "PlaySpeedNormal")
        End Try
    End Sub
End Class
