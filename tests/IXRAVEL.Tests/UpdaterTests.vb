''' <summary>
''' 更新程序 (Update.exe) 的工作：有 Update\IXRAVEL.exe 时显示新旧版本，确定后替换并启动新版本；没有时提示后结束。
''' </summary>
Public Class UpdaterTests

    <Fact>
    Public Sub InstallsWaitingUpdateAndStartsNewClient()
        Dim folder As String = NewFolderWithUpdater()
        Directory.CreateDirectory(Path.Combine(folder, "Update"))
        WriteClientProgram(Path.Combine(folder, "IXRAVEL.exe"), "1.0.0.0")
        WriteClientProgram(Path.Combine(folder, "Update", "IXRAVEL.exe"), "2.0.0.0")

        ' Update.exe gets the install folder as its argument. Return on the first dialog confirms
        ' the update, and Return on the second dismisses the success message.
        Using updater As Process = StartProgram(Path.Combine(folder, "Update.exe"), folder)
            Dim window As String = WaitForWindow("IXRAVEL 在线升级")
            Assert.NotEqual("", window)
            PressKey(window, "Return")
            Dim done As String = WaitForWindow("IXRAVEL 客户端升级成功")
            Assert.NotEqual("", done)
            PressKey(done, "Return")
            Assert.True(updater.WaitForExit(30000))
        End Using

        Assert.Equal(New Version("2.0.0.0"), Reflection.AssemblyName.GetAssemblyName(Path.Combine(folder, "IXRAVEL.exe")).Version)
        ' The waiting copy must be moved out of Update, not copied.
        Assert.False(File.Exists(Path.Combine(folder, "Update", "IXRAVEL.exe")))
        Dim started As String = Path.Combine(folder, "started.txt")
        ' The started client is expected to write its version into started.txt. The loop polls
        ' every 200 ms for up to 30 seconds.
        Dim deadline As Date = Now.AddSeconds(30)
        While Not File.Exists(started) And Now < deadline
            Threading.Thread.Sleep(200)
        End While
        Assert.Equal("2.0.0.0", File.ReadAllText(started))
    End Sub

    <Fact>
    Public Sub NoUpdateWaitingSaysSoAndEnds()
        Dim folder As String = NewFolderWithUpdater()
        Using updater As Process = StartProgram(Path.Combine(folder, "Update.exe"), folder)
            Dim message As String = WaitForWindow("IXRAVEL 客户端升级")
            Assert.NotEqual("", message)
            ' A 1-second wait that returns "" shows the update dialog never opened.
            Assert.Equal("", WaitForWindow("IXRAVEL 在线升级", 1))
            PressKey(message, "Return")
            Assert.True(updater.WaitForExit(30000))
        End Using
        ' Nothing may be installed when no update is waiting.
        Assert.False(File.Exists(Path.Combine(folder, "IXRAVEL.exe")))
    End Sub
End Class
