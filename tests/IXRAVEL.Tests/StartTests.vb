''' <summary>
''' J1 启动：IXRAVEL 以用户方式启动，经欢迎画面进入主窗口（菜单、状态栏和演奏窗体）。
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub StartsToMainWindowWithPlayer()
        WithClient(NewInstallFolder(),
            Sub(client)
                ' WaitForPlayer returns the names of the open windows. The player form and the
                ' main window must both appear while the client keeps running.
                Dim names() As String = WaitForPlayer()
                Assert.Contains("frmMIDIPlayer", names)
                Assert.Contains("IXRAVEL", names)
                Assert.False(client.HasExited)
            End Sub)
    End Sub
End Class
