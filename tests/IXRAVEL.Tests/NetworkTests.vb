Imports System.Reflection
Imports System.Windows.Forms
Imports IXRAVEL

''' <summary>
''' 替身服务器 build/IXRAVELServer.exe：在自己的端口上、用其数据的临时副本运行；clsNet 经程序的设置(My.Settings)指向它。
''' </summary>
Public Class StandInServer
    Implements IDisposable
    ''' <summary>
    ''' The port actually in use, which may be the base port plus a multiple of 100 after retries.
    ''' </summary>
    Public ReadOnly Port As Integer
    ''' <summary>
    ''' Each instance gets its own temporary folder, so two servers never share data files; Dispose
    ''' deletes it.
    ''' </summary>
    Public ReadOnly DataFolder As String = Path.Combine(Path.GetTempPath(), "ixravel-srv-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly Server As Process
    ''' <summary>
    ''' Every client made by Client is tracked so Dispose can close it.
    ''' </summary>
    Private ReadOnly Clients As New List(Of clsNet)

    ''' <param name="edit">改动数据中的 Client 元素(最新版本、最低版本)</param>
    Public Sub New(ByVal port As Integer, ByVal edit As Action(Of XElement))
        ' Copies the whole ServerData tree, keeping each file's path relative to the source root.
        For Each f In Directory.GetFiles(Path.Combine(BuildFolder, "ServerData"), "*", SearchOption.AllDirectories)
            Dim target As String = DataFolder & f.Substring(Path.Combine(BuildFolder, "ServerData").Length)
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            File.Copy(f, target)
        Next
        ' The callback gets the Client element of ServerData.xml, and the file is saved before the
        ' server starts reading it.
        If edit IsNot Nothing Then
            Dim x = XDocument.Load(Path.Combine(DataFolder, "ServerData.xml"))
            edit(x.Root.Element("Client"))
            x.Save(Path.Combine(DataFolder, "ServerData.xml"))
        End If
        ' Up to five launches on the base port, then +100 up to +400. The web server always takes
        ' Port+1 and clients take Port+10.
        For attempt As Integer = 0 To 4                                    '端口被占用(例如别的测试留下的服务器)时换一组
            Me.Port = port + attempt * 100
            Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(BuildFolder, "IXRAVELServer.exe") & """ -data """ & DataFolder & """ -port " & Me.Port & " -web " & (Me.Port + 1))
            psi.UseShellExecute = False
            psi.RedirectStandardOutput = True
            Server = New Process With {.StartInfo = psi}
            Dim started As New Threading.ManualResetEvent(False)
            AddHandler Server.OutputDataReceived, Sub(s, e) started.Set()  '服务器在端口就绪后写第一行
            Server.Start()
            Server.BeginOutputReadLine()
            started.WaitOne(30000)
            ' If the process is still running 300 ms after its first line, it counts as started;
            ' if it has exited, the next port is tried.
            If Not Server.WaitForExit(300) Then Exit Sub
        Next
        ' Reached only after all five launches have exited.
        Throw New InvalidOperationException("替身服务器没有起来")
    End Sub

    ''' <summary>程序的设置：服务器端口、Web服务器、本机端口(被占用时往后找)</summary>
    Public Sub PointSettings(Optional ByVal serverPort As Integer = 0)
        ' 0 means this server's port; any other value points clients elsewhere, as the no-server
        ' test does with Port+9.
        Global.IXRAVEL.My.MySettings.Default("ServerPort") = If(serverPort = 0, Port, serverPort)
        Global.IXRAVEL.My.MySettings.Default("WebServer") = "127.0.0.1:" & (Port + 1)
        Global.IXRAVEL.My.MySettings.Default("LocalPort") = Port + 10
    End Sub

    ''' <summary>新客户端连接服务器(在当前线程上，事件也在此线程上)，给出用户名时登录</summary>
    Public Function Client(Optional ByVal user As String = Nothing) As clsNet
        ' Settings are reapplied on every call because some tests overwrite them, for example
        ' LocalPort.
        PointSettings()
        Dim net As New clsNet
        Clients.Add(net)
        net.InitializeNet()
        If user IsNot Nothing Then
            net.LoginServer(user, user & "123")
            Assert.True(WaitFor(Function() net.MusicWorld.LoginServerStatus = LoginServerStatusCode.登录成功), user & " 登录")
        End If
        Return net
    End Function

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        ' Errors while closing are ignored, so one bad client cannot stop the server from being
        ' killed and its folder deleted.
        For Each c In Clients
            Try
                c.CloseNet()
            Catch
            End Try
        Next
        If Not Server.HasExited Then Server.Kill()
        ' Waits for the process to end so its files are released before the data folder is
        ' deleted.
        Server.WaitForExit(5000)
        Directory.Delete(DataFolder, True)
    End Sub

    ''' <summary>等待条件成立，其间处理本线程的消息(clsNet 的事件经 BeginInvoke 回到此线程)</summary>
    Public Shared Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal ms As Integer = 15000) As Boolean
        Dim deadline As Date = Now.AddMilliseconds(ms)
        Do
            ' Pumps this thread's message queue so marshalled clsNet callbacks run; without it,
            ' conditions that depend on those events could never become true.
            Application.DoEvents()
            If condition() Then Return True
            Threading.Thread.Sleep(20)
        Loop While Now < deadline
        ' One last check after the deadline, so a condition met during the final 20 ms sleep still
        ' counts.
        Return condition()
    End Function

    ''' <summary>调用对象的私有方法(窗体的按钮与菜单处理程序)</summary>
    Public Shared Function CallPrivate(ByVal target As Object, ByVal name As String, ParamArray args() As Object) As Object
        ' Looks only at non-public instance methods; exceptions thrown by the handler arrive
        ' wrapped in TargetInvocationException.
        Return target.GetType.GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, args)
    End Function

    ''' <summary>一个此刻空闲的本机 UDP 端口(给另起的 UDT 端点用)</summary>
    Public Shared Function FreePort() As Integer
        ' Port 0 lets the OS choose; the socket closes on return, so the port is free only at that
        ' moment.
        Using free As New Net.Sockets.UdpClient(0)
            Return CType(free.Client.LocalEndPoint, Net.IPEndPoint).Port
        End Using
    End Function

    ''' <summary>peer 收到的第一条消息；15 秒内没有则为 Nothing</summary>
    Public Shared Function ReceiveOne(ByVal peer As IXRAVEL_UDT.UDTClient) As Byte()
        Dim got As Byte() = Nothing
        ' Receive runs on a pool thread so the 15-second Wait limits how long this call can take;
        ' on timeout, got stays Nothing.
        Threading.Tasks.Task.Run(Sub()
                                     Dim from As Net.IPEndPoint = Nothing
                                     got = peer.Receive(from)
                                 End Sub).Wait(15000)
        Return got
    End Function

    ''' <summary>在 body 期间让程序的全局 IXRAVELNet 为 net(窗体经它组包发送)</summary>
    Public Shared Sub AsProgramClient(ByVal net As clsNet, ByVal body As Action)
        Dim old As clsNet = modMain.IXRAVELNet
        modMain.IXRAVELNet = net
        Try
            body()
        Finally
            ' Restored even if body throws, so later code sees the previous global client.
            modMain.IXRAVELNet = old
        End Try
    End Sub
End Class

''' <summary>本文件与 MusicWorldTests 的测试类共用的服务器(27740 起)</summary>
Public Class NetworkServer
    Inherits StandInServer
    Public Sub New()
        ' Base port 27740, with the server data left unedited.
        MyBase.New(27740, Nothing)
    End Sub
End Class

''' <summary>
''' 问题9：网络核心。J1 连接服务器、J4 网速来源、J22 登录的各结果、J23 退出登录、J2 退出程序的(1,14)、J3 服务器提供新版客户端。
''' </summary>
Public Class NetworkTests
    Implements IClassFixture(Of NetworkServer)
    Private ReadOnly Srv As StandInServer

    Public Sub New(ByVal server As NetworkServer)
        Srv = server
    End Sub

    <Fact>
    Public Sub ConnectsToTheServerNamedInTheSettings()
        Dim net As clsNet = Srv.Client()
        Dim changes As Integer
        ' Counts status changes after a successful connect, which must stay at zero.
        AddHandler net.ConnectServerStatusChange, Sub() changes += 1
        Assert.Equal(ConnectServerStatusCode.连接服务器成功, net.MusicWorld.ConnectServerStatus)
        Assert.Equal(Srv.Port, net.ServerIPEndPoint.Port)
        Assert.Equal("127.0.0.1:" & (Srv.Port + 1), net.WebServer)
        ' 状态栏的网速取自到服务器的UDT连接
        Assert.True(StandInServer.WaitFor(Function() net.UDPClient.GetUDTConnectID(net.ServerIPEndPoint) >= 0 AndAlso net.UDPClient.arrayUDTConnect(net.UDPClient.GetUDTConnectID(net.ServerIPEndPoint)).NetSpeed > 0))
        Assert.Equal(0, changes)
    End Sub

    <Fact>
    Public Sub RestartedClientOnTheSamePortConnectsAtOnce()
        ' 程序结束后很快重新启动：服务器仍留着这个地址上次的连接(这里由一个只做了握手的套接字留下)
        Dim port As Integer
        ' A raw loopback socket on an OS-chosen port leaves a half-made connection on the server,
        ' then closes.
        Using raw As New Net.Sockets.UdpClient(New Net.IPEndPoint(Net.IPAddress.Loopback, 0))
            port = CType(raw.Client.LocalEndPoint, Net.IPEndPoint).Port
            Dim server As New Net.IPEndPoint(Net.IPAddress.Loopback, Srv.Port)
            For Each packet As Byte() In {New Byte() {1, 1, 0, 0, 0, 0}, New Byte() {0, 0, 0, 0, 0, 0}, New Byte() {1, 3, 1, 0, 0, 0}}     'SYN1，应答SYN2的ACK，SYN3
                raw.Send(packet, 6, server)
                ' A 200 ms pause after each packet gives the server time to record the handshake
                ' state.
                Threading.Thread.Sleep(200)
            Next
        End Using
        Srv.PointSettings()
        ' Reuses the raw socket's port, so the new client connects from the same address as the
        ' leftover connection.
        Global.IXRAVEL.My.MySettings.Default("LocalPort") = port
        Dim again As New clsNet
        Try
            again.InitializeNet()                                           '3秒内无应答则抛出
            ' The reported endpoint shows the connection really came from the reused port.
            Assert.Equal(port, again.MusicWorld.CurrentUserInfo.UserEP(0).Port)
        Finally
            again.CloseNet()
        End Try
    End Sub

    <Fact>
    Public Sub WithoutServerStartSaysSoAndLoginTimesOut()
        Srv.PointSettings(Srv.Port + 9)                                 '此端口上没有服务器
        Dim net As New clsNet
        Try
            ' InitializeNet throws when the server does not answer; the message and the timeout
            ' status are both checked.
            Dim ex = Assert.ThrowsAny(Of Exception)(Sub() net.InitializeNet())
            Assert.Contains("无应答", ex.Message)
            Assert.Equal(ConnectServerStatusCode.连接超时, net.MusicWorld.ConnectServerStatus)
            Dim results As New List(Of Integer)
            AddHandler net.LoginServerStatusChange, Sub() results.Add(net.MusicWorld.LoginServerStatus)
            net.LoginServer("alice", "alice123")
            Assert.Equal(-10, net.MusicWorld.LoginServerStatus)         '等待应答
            ' The 20-second limit is longer than WaitFor's default to allow for the login timeout;
            ' exactly one event with the timeout code is expected.
            Assert.True(StandInServer.WaitFor(Function() results.Count > 0, 20000))
            Assert.Equal({CInt(LoginServerStatusCode.超时)}, results.ToArray)
        Finally
            net.CloseNet()
        End Try
    End Sub

    <Fact>
    Public Sub EachLoginResultHasItsOwnStatus()
        Dim net As clsNet = Srv.Client()
        Dim events As Integer
        AddHandler net.LoginServerStatusChange, Sub() events += 1
        ' A wrong password and an unknown user both give the same status. The last case has spaces
        ' around the name and still succeeds.
        For Each t In {Tuple.Create("alice", "wrong", LoginServerStatusCode.用户或口令错误), Tuple.Create("nobody", "x", LoginServerStatusCode.用户或口令错误),
                       Tuple.Create("carol", "carol123", LoginServerStatusCode.账号未激活), Tuple.Create("dave", "dave123", LoginServerStatusCode.账号被封锁),
                       Tuple.Create(" bob ", "bob123", LoginServerStatusCode.登录成功)}
            ' Snapshot of the counter, so each login has to raise at least one new event.
            Dim before As Integer = events
            net.LoginServer(t.Item1, t.Item2)
            Assert.True(StandInServer.WaitFor(Function() events > before), t.Item1)
            Assert.Equal(t.Item3, CType(net.MusicWorld.LoginServerStatus, LoginServerStatusCode))
            ' Failed logins must leave MemberID at 0.
            If t.Item3 <> LoginServerStatusCode.登录成功 Then Assert.Equal(0, net.MusicWorld.CurrentUserInfo.MemberID)
        Next
        With net.MusicWorld.CurrentUserInfo
            Assert.Equal(10002, .MemberID)
            Assert.Equal("鲍勃", .NickName)
            ' A successful login brings an 8-byte session key; RoomID stays 0 because no room has
            ' been entered yet.
            Assert.Equal(8, .SessionKey.Length)
            Assert.Equal(0, .RoomID)
        End With
    End Sub

    <Fact>
    Public Sub TooOldClientIsRefused()
        Using old As New StandInServer(27780, Sub(c) c.SetAttributeValue("MinVersion", "9.0.0.0"))
            Dim net As clsNet = old.Client()
            net.LoginServer("alice", "alice123")
            Assert.True(StandInServer.WaitFor(Function() net.MusicWorld.LoginServerStatus = LoginServerStatusCode.版本过低))
        End Using
    End Sub

    <Fact>
    Public Sub LogoutResetsStateAndExitMessageEndsTheSession()
        Dim alice As clsNet = Srv.Client("alice")
        Dim bob As clsNet = Srv.Client("bob")
        ' Both clients enter room 101 directly, without fetching a room list first.
        For Each n In {alice, bob}
            n.MusicWorld.RequestLoginRoomID = 101
            n.RequestLoginRoom(101, "")
        Next
        Assert.True(StandInServer.WaitFor(Function() alice.MusicWorld.UserInfo IsNot Nothing AndAlso alice.MusicWorld.UserInfo.Length = 2))

        ' 退出程序：modMain.NetExitApplication 以会话密钥发 (1,14)，服务器结束会话，房间里的人随之减少
        StandInServer.AsProgramClient(bob, AddressOf modMain.NetExitApplication)
        Assert.True(StandInServer.WaitFor(Function() alice.MusicWorld.UserInfo.Length = 1))

        Dim changes As Integer
        AddHandler alice.ConnectServerStatusChange, Sub() changes += 1
        alice.LogoutServer()
        Assert.NotNull(alice.MusicWorld.CurrentUserInfo.SessionKey)      '应答前密钥仍在，(1,14)还能发出
        Assert.True(StandInServer.WaitFor(Function() alice.MusicWorld.LoginServerStatus = LoginServerStatusCode.未登录))
        With alice.MusicWorld
            Assert.Equal(0, .CurrentUserInfo.MemberID)
            Assert.Null(.CurrentUserInfo.SessionKey)
            Assert.Equal(0, .CurrentUserInfo.RoomID)
            Assert.Null(.UserInfo)
        End With
        ' At least one connection status change is expected during logout.
        Assert.True(changes >= 1)
    End Sub

    <Fact>
    Public Sub RegisterAndForgotPasswordLinksOpenTheWebSite()
        Dim log As String = Path.GetTempFileName()
        Dim oldPath As String = Environment.GetEnvironmentVariable("PATH")
        ' PATH gets the stub browser folder prepended with a ':' separator, and the stub writes
        ' each launch to the file named in this variable.
        Environment.SetEnvironmentVariable("IXRAVEL_BROWSER_LOG", log)
        Environment.SetEnvironmentVariable("PATH", Path.GetFullPath(Path.Combine(BuildFolder, "..", "stubs", "browser")) & ":" & oldPath)
        Try
            StandInServer.AsProgramClient(Srv.Client(),
                Sub()
                    For Each link In {"llblApplyUserID_LinkClicked", "llblForgetPassword_LinkClicked"}
                        Dim f As New frmLoginNet
                        StandInServer.CallPrivate(f, link, Nothing, Nothing)
                        ' Each link handler has to dispose the login form.
                        Assert.True(f.IsDisposed)
                    Next
                End Sub)
            Dim site As String = "http://127.0.0.1:" & (Srv.Port + 1)
            ' Waits for both launches to be written; the lines must then match in the order the
            ' links were clicked.
            Assert.True(StandInServer.WaitFor(Function() File.ReadAllLines(log).Length = 2))
            Assert.Equal({"explorer " & site & "/MemberInfo/MemberRegister.aspx", "explorer " & site & "/MemberInfo/MemberLogin.aspx"}, File.ReadAllLines(log))
        Finally
            Environment.SetEnvironmentVariable("PATH", oldPath)
            File.Delete(log)
        End Try
    End Sub

    ''' <summary>只作客户端的 UDT 端点(端口 0，由系统选端口)也能发送：对方收到数据</summary>
    <Fact>
    Public Sub ClientOnlyUDTEndPointSends()
        Dim port As Integer = StandInServer.FreePort()
        Dim peer As New IXRAVEL_UDT.UDTClient(port)
        Dim client As New IXRAVEL_UDT.UDTClient(0)
        Try
            ' A client-only endpoint on port 0 reports all 3 bytes sent, and the peer receives
            ' them unchanged.
            Assert.Equal(3, client.Send({7, 8, 9}, 3, New Net.IPEndPoint(Net.IPAddress.Loopback, port)))
            Assert.Equal(New Byte() {7, 8, 9}, StandInServer.ReceiveOne(peer))
        Finally
            client.Close()
            peer.Close()
        End Try
    End Sub

    <Fact>
    Public Sub MessagesAreMainCodeSubCodeThenPayload()
        ' Two code bytes followed by the payload; with a Nothing payload, only the two code bytes
        ' remain.
        Assert.Equal(New Byte() {1, 14, 9, 8}, clsNet.BuildMessage(1, 14, {9, 8}))
        Assert.Equal(New Byte() {2, 1}, clsNet.BuildMessage(2, 1, Nothing))
    End Sub

    <Fact>
    Public Sub OfferedUpdateIsDownloadedAskedForAndInstalled()
        Dim folder As String = NewInstallFolder()
        Using srv As New StandInServer(27780, Sub(c) c.SetAttributeValue("NewestVersion", "1.0.1.0"))
            Directory.CreateDirectory(Path.Combine(srv.DataFolder, "Update"))
            WriteClientProgram(Path.Combine(srv.DataFolder, "Update", "IXRAVEL.exe"), "1.0.1.0")
            Dim config As String = Path.Combine(folder, "IXRAVEL.exe.config")
            ' Rewrites the installed config so the client uses this server: 7701 becomes the
            ' server port, 7702 the local port (Port+10), and the web address moves to Port+1.
            File.WriteAllText(config, File.ReadAllText(config).Replace(">7701<", ">" & srv.Port & "<").Replace(">7702<", ">" & (srv.Port + 10) & "<").Replace("127.0.0.1:7780", "127.0.0.1:" & (srv.Port + 1)))
            WithClient(folder,
                Sub(client)
                    Dim prompt As String = WaitForWindow("升级 IXRAVEL 客户端", 60)
                    Assert.NotEqual("", prompt)
                    ' Before the prompt is answered, the downloaded program in the install's
                    ' Update folder must already carry the new version.
                    Assert.Equal("1.0.1.0", Reflection.AssemblyName.GetAssemblyName(Path.Combine(folder, "Update", "IXRAVEL.exe")).Version.ToString)
                    PressKey(prompt, "Return")                              '是：退出，启动 Update.exe
                    Assert.True(client.WaitForExit(20000))
                    Dim updater As String = WaitForWindow("IXRAVEL 在线升级", 30)
                    Assert.NotEqual("", updater)
                    PressKey(updater, "Return")                             '确定：安装，提示成功后启动新版本
                    Dim done As String = WaitForWindow("IXRAVEL 客户端升级成功", 30)
                    Assert.NotEqual("", done)
                    PressKey(done, "Return")
                    Dim started As String = Path.Combine(folder, "started.txt")
                    Assert.True(StandInServer.WaitFor(Function() File.Exists(started), 30000))
                    ' The new version writes started.txt on launch with its version string, which
                    ' proves the installed build is the one running.
                    Assert.Equal("1.0.1.0", File.ReadAllText(started))
                End Sub)
        End Using
    End Sub
End Class
