Imports System.Windows.Forms
Imports IXRAVEL
Imports IXRAVEL.modMain

''' <summary>
''' 问题15、16：用户在主窗口里的操作。主窗口同 PlayerTests 在测试进程的界面线程上(Player.Boot)，
''' 程序的 IXRAVELNet 在界面线程上连接替身服务器(27840 起)，同 Sub Main。
''' </summary>
Public Class MainWindowTests
    Implements IClassFixture(Of MainWindowTests.Server)

    ''' <summary>
    ''' An xUnit class fixture: created once before the tests of this class, shared by them, and
    ''' disposed after the last one.
    ''' </summary>
    Public Class Server
        Inherits StandInServer
        Public Sub New()
            MyBase.New(27840, Nothing)
            Boot()
            PointSettings()
            Ui(Sub() IXRAVELNet.InitializeNet())
        End Sub

        Public Overrides Sub Dispose()
            ' The connection closes before the base class stops the server.
            Ui(Sub() IXRAVELNet.CloseNet())
            MyBase.Dispose()
        End Sub
    End Class

    ''' <summary>网络 > 登录YOPOYA音乐世界 打开登录框(模态，不等它返回)，填好后按回车(登录 是 AcceptButton)</summary>
    Private Shared Sub LoginThroughTheDialog(ByVal user As String, ByVal password As String)
        ' BeginInvoke does not wait, so the test thread is free while the modal login form blocks
        ' the UI thread.
        _frmMain.BeginInvoke(New Action(Sub() MenuItem("NetMenu", "EnterMusicWorldMenu").PerformClick()))
        Dim dialog As String = WaitForWindow("YOPOYA用户登录")
        Assert.NotEqual("", dialog)
        Ui(Sub()
               ' Single throws unless exactly one login form is open.
               With Application.OpenForms.OfType(Of frmLoginNet).Single
                   .txtUserID.Text = user
                   .txtPassword.Text = password
               End With
           End Sub)
        PressKey(dialog, "Return")
    End Sub

    ''' <summary>J22：空用户名被拒、登录框留着可改正；口令错误的提示出现、确认后主窗口可用；再以正确口令登录，音乐世界出现</summary>
    <Fact>
    Public Sub FailedLoginShowsItsMessageAndLeavesTheMainWindowUsable()
        ' The fixture is shared and the test order is not fixed, so an earlier login is undone
        ' first.
        If IXRAVELNet.MusicWorld.LoginServerStatus = LoginServerStatusCode.登录成功 Then
            Ui(Sub() IXRAVELNet.LogoutServer())
            WaitUntil(Function() IXRAVELNet.MusicWorld.LoginServerStatus = LoginServerStatusCode.未登录)
        End If
        ' A name made only of a space must count as empty.
        LoginThroughTheDialog(" ", "")
        Dim warning As String = WaitForWindow("用户登录", 20)
        Assert.NotEqual("", warning)
        PressKey(warning, "Return")
        ' Gives the login form time to come back after the warning is confirmed.
        Threading.Thread.Sleep(1000)
        Dim dialog As String = WaitForWindow("YOPOYA用户登录", 5)
        Assert.NotEqual("", dialog)
        Ui(Sub()
               With Application.OpenForms.OfType(Of frmLoginNet).Single
                   .txtUserID.Text = "alice"
                   .txtPassword.Text = "wrong"
               End With
           End Sub)
        PressKey(dialog, "Return")
        Dim message As String = WaitForWindow("IXRAVEL - 用户账号或口令错误", 20)
        Assert.NotEqual("", message)
        PressKey(message, "Return")
        WaitUntil(Function() Ui(Function() _frmMain.Enabled), 10)
        ' After a wrong password, the login form must no longer be visible.
        Assert.False(Ui(Function() Application.OpenForms.OfType(Of frmLoginNet).Any(Function(f) f.Visible)))

        LoginThroughTheDialog("alice", "alice123")
        WaitUntil(Function() Ui(Function() _frmMusicWorld.Visible AndAlso _frmMain.Enabled))
        ' The right password must log in as the member the server answers with.
        Assert.Equal(10001, IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID)
    End Sub

    ''' <summary>J9、J12、J15：打开文件后不点任何地方，Ctrl+S 显示五线谱、Ctrl+PgDn 到下一小节、空格开始演奏</summary>
    <Fact>
    Public Sub ShortcutsActRightAfterAFileIsOpened()
        Open(WriteSong())
        Dim main As String = WaitForWindow(Ui(Function() _frmMain.Text))
        Xdo("key --window " & main & " ctrl+s")                     '按键直接发给主窗口：不点击，不改变焦点
        WaitUntil(Function() MidiPlayer.ShowStaff, 5)
        Xdo("key --window " & main & " ctrl+Next")                  '下一小节(子菜单里的快捷键)
        WaitUntil(Function() MidiPlayer.TickNum = 1500, 5)
        Xdo("key --window " & main & " space")
        WaitUntil(Function() MidiOut().Length > 0, 5)
        StopPlay()
        CloseScore()
    End Sub

    ''' <summary>音乐世界是最前面的 MDI 子窗口(xwininfo 先列出最上层的窗口)</summary>
    Private Shared Sub AssertMusicWorldInFront()
        Dim stack As String() = ProgramOutput("xwininfo", "-root -tree").Split(ControlChars.Lf)
        ' The music world's line must come no later than the player's line. If either form is
        ' missing, FindIndex returns -1 and InRange fails.
        Assert.InRange(Array.FindIndex(stack, Function(l) l.Contains("""frmMusicWorld""")), 0, Array.FindIndex(stack, Function(l) l.Contains("""frmMIDIPlayer""")))
    End Sub

    ''' <summary>J23：隐藏后再显示的音乐世界在最前面；网络 > 退出后再登录，音乐世界也在最前面</summary>
    <Fact>
    Public Sub MusicWorldShownAgainIsInFront()
        ' Logs in only if no earlier test left the shared session logged in.
        If IXRAVELNet.MusicWorld.LoginServerStatus <> LoginServerStatusCode.登录成功 Then LoginThroughTheDialog("alice", "alice123")
        WaitUntil(Function() Ui(Function() _frmMusicWorld.Visible))
        ' Hidden through the toolbar and shown again through the menu, which is the path being
        ' checked.
        Ui(Sub() tsTop.Items("HideMusicWorld").PerformClick())
        Click("NetMenu", "EnterMusicWorldMenu")
        Assert.True(Ui(Function() _frmMusicWorld.Visible))
        AssertMusicWorldInFront()
        Ui(Sub()
               MenuItem("NetMenu").ShowDropDown()                          '菜单打开时 退出YOPOYA音乐世界 才可用
               MenuItem("NetMenu", "LogoutMusicWorldMenu").PerformClick()
           End Sub)
        ' Waits for both the logout and the hiding. Logging in again earlier could find the old
        ' form still visible.
        WaitUntil(Function() IXRAVELNet.MusicWorld.LoginServerStatus = LoginServerStatusCode.未登录 AndAlso Not Ui(Function() _frmMusicWorld.Visible))
        LoginThroughTheDialog("alice", "alice123")
        WaitUntil(Function() Ui(Function() _frmMusicWorld.Visible))
        AssertMusicWorldInFront()
    End Sub
End Class
