''' <summary>
''' J2 退出：以用户方式启动 IXRAVEL，在 MIDI 键盘上弹过、歌曲正在演奏时选 文件 > 退出，Sub Main 走完并以退出码 0 结束。
''' </summary>
Public Class ExitTests

    ''' <summary>在主窗口上按 Alt+F、向下打开文件菜单，再依次按 keys。</summary>
    Private Shared Sub FileMenu(ByVal window As String, ByVal ParamArray keys() As String)
        ' Alt+F goes to the given window. The later keys are sent to whatever has focus, starting
        ' with Down to open the menu, and each waits 500 ms so the menu can react.
        PressKey(window, "alt+f")
        For Each k In {"Down"}.Concat(keys)
            Threading.Thread.Sleep(500)
            XDoTool("key " & k)
        Next
    End Sub

    <Fact>
    Public Sub ExitWhilePlayingAfterKeyboardInputEndsTheProgram()
        Dim folder As String = NewInstallFolder()
        Dim song As String = Path.Combine(folder, "2.mid")
        File.Copy(Path.Combine(BuildFolder, "ServerData", "midi", "2.mid"), song)
        ' The copied song is stored as the first recent file. The File menu keys later open it,
        ' and the test then waits for a window titled with its name.
        SaveSetting("IXRAVEL", "CurrentFile", "1", song)                  '最近的文件的第一项
        Dim midiIn As String = Path.Combine(folder, "midi-in.txt"), midiOut As String = Path.Combine(folder, "midi-out.txt")
        File.WriteAllText(midiIn, "")
        ' The child started by WithClient inherits these variables from the test process. Its MIDI
        ' input is read from the first file and its output written to the second.
        Environment.SetEnvironmentVariable("IXRAVEL_MIDI_IN", midiIn)
        Environment.SetEnvironmentVariable("IXRAVEL_MIDI_OUT", midiOut)
        WithClient(folder,
            Sub(client)
                Assert.Contains("frmMIDIPlayer", WaitForPlayer())
                ' Note-on for note 3C at velocity 64, then the matching note-off. The output check
                ' looks for the note-off's bytes.
                File.AppendAllText(midiIn, "90 3C 64" & vbLf & "80 3C 40" & vbLf)  '在 MIDI 键盘上弹一下，音符到了 MIDI 输出
                Assert.True(StandInServer.WaitFor(Function() File.Exists(midiOut) AndAlso File.ReadAllText(midiOut).Contains(" 80 3C 40")))
                FileMenu(WaitForWindow("IXRAVEL"), "f", "Return")
                Dim main As String = WaitForWindow("IXRAVEL - 2", 10)
                PressKey(main, "space")                                           '开始演奏(约 7 秒)
                Threading.Thread.Sleep(4000)
                ' The process ends only after the score box is confirmed. WaitForExit(20000)
                ' returns False if it has not ended within 20 seconds.
                FileMenu(main, "x")                                               '演奏中退出：先结束演奏、显示成绩
                Dim score As String = WaitForWindow("您的成绩 - 2.mid", 20)
                Assert.NotEqual("", score)
                PressKey(score, "Return")
                Assert.True(client.WaitForExit(20000))
                Assert.Equal(0, client.ExitCode)
            End Sub)
    End Sub
End Class
