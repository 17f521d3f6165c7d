''' <summary>
''' J1 启动：IXRAVEL 以用户方式启动，经欢迎画面进入主窗口（菜单、状态栏和演奏窗体）。
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub StartsToMainWindowWithPlayer()
        Dim folder As String = NewInstallFolder()
        Using client As Process = StartProgram(Path.Combine(folder, "IXRAVEL.exe"), folder)
            Try
                Dim deadline As Date = Now.AddSeconds(60)
                Dim names() As String = {}
                Do
                    names = WindowNames()
                    If names.Contains("frmMIDIPlayer") Then Exit Do
                    ' 没有服务器时先以标题为 IXRAVEL 的消息框提示网络连接失败，确认后继续启动
                    Dim message As String = WaitForWindow("IXRAVEL", 1)
                    If message <> "" Then PressKey(message, "Return")
                Loop While Now < deadline
                Assert.Contains("frmMIDIPlayer", names)
                Assert.Contains("IXRAVEL", names)
                Assert.False(client.HasExited)
            Finally
                If Not client.HasExited Then client.Kill()
            End Try
        End Using
    End Sub
End Class
