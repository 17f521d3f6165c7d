Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading

''' <summary>
''' 网络客户端：通过IXRAVEL_UDT与服务器通信，登录、房间、聊天、房间MIDI与语音、MIDI资源信息等。
''' 
''' 消息格式(UDT数据包的用户数据)：[主码 1字节][子码 1字节][内容]
''' 内容中的整数为小端序；字符串为 [长度 2字节][UTF-16字节]，称为Str；时间为Date.Ticks(8字节)。
''' 
''' 主码1(ModuleID.MemberShip)：客户端与服务器之间，子码及内容：
'''   1  状态     客户端→ [版本 4×2字节][会话密钥 8字节,未登录为0]
'''               服务器← [最新客户端版本 4×2字节][Str 下载路径][1字节 会话有效]
'''   2  登录     客户端→ [Str 用户名][口令MD5 16字节][版本 4×2字节][Str 本机地址]
'''               服务器← [1字节 LoginServerStatusCode]，登录成功时后接
'''                       [会员ID 4][会话密钥 8][Str 昵称][1字节 NATType][Str 服务器看到的地址]
'''   3  退出登录 客户端→ [会话密钥 8]       服务器← 空
'''   4  房间目录 客户端→ [ClassID 2][ZoneID 2][RoomID 2]
'''               服务器← [ClassID 2][ZoneID 2][RoomID 2](回显请求)[个数 2]，每项见ReadRoomInfo
'''   5  进入房间 客户端→ [RoomID 2][1字节 长度][DES(锁房密码)]
'''               服务器← [RoomID 2][1字节 结果 0成功 1需要密码 2密码错误 3房间已满]，成功时后接用户列表
'''   6  用户列表 服务器← [RoomID 2] + 用户列表(见ReadUserList)，房间成员或角色变化时推送
'''   7  退出房间 客户端→ [RoomID 2]        服务器← [RoomID 2][1字节 1=被请出房间]
'''   8  NAT类型  客户端→ [Str 本机地址]    服务器← [1字节 NATType][Str 服务器看到的地址]
'''   9..18、26、27 由各窗体组包(见各窗体)；9..13、15..18 的DES字段用会话密钥
'''   20 代理转发 客户端→ [1字节 个数][个数×Str 地址][被转发的完整消息]，服务器原样转给各地址
'''   21 MIDI详细信息 客户端→ [ID 4][EditTime 8]
'''               服务器← [ID 4][1字节 有此资源][Str 名称][Str 别名][Str 作者][Str 分类][Str 备注]
'''                       [1字节 级别][1字节 指法][CreatTime 8][EditTime 8][上传者ID 4][Str 上传者昵称]
'''   22 MIDI动态信息 客户端→ [ID 4]  服务器← [ID 4][下载数 4][评论数 4][1字节 评分]
'''   23 最高成绩 客户端→ [ID 4][会员ID 4]
'''               服务器← [ID 4][Str 名称][1字节 级别]
'''                       [1字节 有总最高][时间 8][命中率 2][分数 4][名次 4][会员ID 4][Str 昵称]
'''                       [1字节 有本人最高][时间 8][命中率 2][分数 4][名次 4]
'''   24 上传最高成绩 客户端→ [ID 4][会员ID 4][命中率 2][分数 4]
'''   26 搜索MIDI 服务器← [页数 2][1字节 个数]，每项 [ID 4][Str 名称][1字节 级别][1字节 指法]
'''                       [下载数 4][评论数 4][1字节 评分][CreatTime 8][EditTime 8][上传者ID 4][Str 上传者昵称]
''' 主码2：房间成员之间(直接发送，或经服务器代理转发)：
'''   1  聊天     [发送者ID 4][RoomID 2][RTF的UTF-16字节]
'''   2  MIDI     [发送者ID 4][RoomID 2][包序号 4][n×(状态,音符,力度)]
'''   3  语音     [发送者ID 4][RoomID 2][包序号 4][Speex帧](UDP发送)
''' </summary>
Public Class clsNet

    ''' <summary>
    ''' Because this is a Structure, its members keep changes only when assigned through this field
    ''' (for example obj.MusicWorld.X = ...). A local copy is only a snapshot. It is written both on
    ''' the receive thread and on the UI thread.
    ''' </summary>
    Public MusicWorld As strucMusicWorld                        '音乐世界状态
    ''' <summary>
    ''' Created in InitializeNet and set to Nothing by CloseNet. SendTo does nothing while it is
    ''' Nothing.
    ''' </summary>
    Public UDPClient As IXRAVEL_UDT.UDTClient                   'UDT连接
    ''' <summary>
    ''' The only sender whose main-code-1 messages HandleMessage accepts. It is also the default
    ''' proxy for every room member.
    ''' </summary>
    Public ServerIPEndPoint As IPEndPoint                       '服务器地址
    Public WebServer As String                                  'Web服务器 host[:port]

    ''' <summary>
    ''' These events are raised inside PostToUI delegates or from Windows Forms timer ticks, so
    ''' handlers normally run on the thread that called InitializeNet. ClearLoginStatus raises on
    ''' its caller's thread.
    ''' </summary>
    Public Event ConnectServerStatusChange()
    Public Event LoginServerStatusChange()
    Public Event ReceivedP2PText(ByVal ReceivedP2PTextInfo As strucReceivedP2PTextInfo)
    Public Event UpdateClient()

    Public Const MainCodeP2P As Byte = 2                        '主码：房间成员之间

    ''' <summary>
    ''' 主码1的子码(9..18、26、27由窗体直接使用)
    ''' </summary>
    Public Enum NetSubCode As Byte
        Status = 1
        Login = 2
        Logout = 3
        RoomInfo = 4
        LoginRoom = 5
        UserList = 6
        LogoutRoom = 7
        NATType = 8
        ''' <summary>
        ''' HandleMessage has no case for sub-codes 9–18, 20, 24 or 27, so server replies with these
        ''' codes are dropped by this class.
        ''' </summary>
        LockRoom = 9
        RoomAttribute = 10
        AddMasterAgent = 11
        DeleteMasterAgent = 12
        EditUserInfo = 13
        ExitApplication = 14
        RoomManager = 15
        RoomMIDI = 16
        RoomMic = 17
        KickOutRoom = 18
        ProxySend = 20
        MIDIDetailsInfo = 21
        MIDIDynamicInfo = 22
        MIDIHighestScore = 23
        SaveMIDIHighestScore = 24
        SearchMIDI = 26
        DownloadMIDI = 27
    End Enum

    ''' <summary>
    ''' 主码2的子码
    ''' </summary>
    Public Enum P2PSubCode As Byte
        ''' <summary>
        ''' Every main-code-2 payload begins with the sender ID (4 bytes) and the room ID (2 bytes).
        ''' HandleMessage checks both before it dispatches on these codes.
        ''' </summary>
        Text = 1
        MIDI = 2
        Voice = 3
    End Enum

    ''' <summary>
    ''' 进入房间的结果
    ''' </summary>
    Public Enum LoginRoomResult As Byte
        ''' <summary>
        ''' RefuseLoginRoom handles every result except 0 and 1. It reports a wrong lock code only
        ''' for 2 and shows "room full" for 3 or any other value.
        ''' </summary>
        Success = 0
        NeedLockCode = 1
        WrongLockCode = 2
        RoomFull = 3
    End Enum

    ''' <summary>
    ''' The status heartbeat doubles as the retry mechanism. timerStatus_Tick sends one on every
    ''' tick, whether the connection is up or not.
    ''' </summary>
    Const STATUS_INTERVAL As Integer = 10000                    '状态消息间隔(ms)
    ''' <summary>
    ''' Measured in seconds, unlike the other constants here. Timeout is noticed only at a tick:
    ''' with a last answer at t=0 and ticks at 10, 20 and 30 s, 30 &gt; 25 first holds at 30 s.
    ''' </summary>
    Const STATUS_TIMEOUT As Integer = 25                        '超过此秒数服务器无应答则为连接超时
    Const CONNECT_WAIT As Integer = 3000                        '启动时等待服务器应答(ms)
    Const LOGIN_TIMEOUT As Integer = 10000                      '登录超时(ms)
    Const LOGOUT_WAIT As Integer = 3000                         '退出登录等待应答(ms)
    ''' <summary>
    ''' With LocalPort 5000, ports 5000 to 5019 are tried, and reaching 5020 throws.
    ''' </summary>
    Const LOCAL_PORT_TRIES As Integer = 20                      '本机端口被占用时依次尝试的个数

    ''' <summary>
    ''' A hidden control created on the thread that calls InitializeNet. BeginInvoke on it runs
    ''' delegates on that thread.
    ''' </summary>
    Private ctlUIThread As Control                              '在UI线程上引发事件
    ''' <summary>
    ''' The window handle given to PlayAudioDevice when playback is first created.
    ''' </summary>
    Private hWndVoiceOwner As IntPtr                            '放音设备的窗口句柄
    Private WithEvents timerStatus As System.Windows.Forms.Timer
    Private WithEvents timerLogin As System.Windows.Forms.Timer
    Private WithEvents timerLogout As System.Windows.Forms.Timer
    Private ThreadReceive As Thread
    Private ThreadSendMIDI As Thread
    ''' <summary>
    ''' Set by each status reply and not reset in this class. Only the wait in InitializeNet uses
    ''' it.
    ''' </summary>
    Private evtServerAnswer As New ManualResetEvent(False)
    ''' <summary>
    ''' Written on the receive thread and read by timerStatus_Tick. Until the first reply it holds
    ''' the default Date, so a tick before any reply counts as a timeout.
    ''' </summary>
    Private dateLastServerAnswer As Date
    ''' <summary>
    ''' Ensures only one update download is started. It is cleared again only when a download fails.
    ''' </summary>
    Private bolUpdateDownloaded As Boolean
    ''' <summary>
    ''' The input box is modal but still pumps messages, so another posted NeedLockCode reply could
    ''' re-enter AskLockCode. This flag stops a second prompt.
    ''' </summary>
    Private bolAskingLockCode As Boolean

    'MIDI发送缓存
    Private listSendMIDIBuffer As New List(Of Byte)
    ''' <summary>
    ''' Incremented just before each MIDI send, so the first packet carries 1. It is not reset when
    ''' the room changes.
    ''' </summary>
    Private uintMIDISendPackID As UInteger
    Private uintVoiceSendPackID As UInteger
    ''' <summary>
    ''' Keys look like "Voice;1234". The dictionary is also the lock object, and it is cleared when
    ''' a new room is entered.
    ''' </summary>
    Private dicReceivePackID As New Dictionary(Of String, UInteger)    '"MIDI;会员ID"/"Voice;会员ID" → 最后收到的包序号

    '语音
    Private WithEvents VoiceCapture As CaptureAndPlayAudio.CaptureAudioDevice
    ''' <summary>
    ''' Created on the first received voice frame in PlayVoice and reused afterwards.
    ''' </summary>
    Private VoicePlay As CaptureAndPlayAudio.PlayAudioDevice
    Private VoiceEncoder As SpeexCodec.SpeexEncoder
    Private VoiceDecoder As SpeexCodec.SpeexDecoder

    ''' <summary>
    ''' 房间中已获得麦克的人数
    ''' </summary>
    Public ReadOnly Property MicCount() As Integer
        Get
            Dim intCount As Integer
            ' The array reference is copied to a local so that a list replaced by another thread
            ' does not change it mid-loop. Outside a room it is Nothing and the count is 0.
            Dim arrayUserInfo() As strucUserInfo = MusicWorld.UserInfo
            If Not arrayUserInfo Is Nothing Then
                For i As Integer = 0 To arrayUserInfo.Length - 1
                    If arrayUserInfo(i).IsRoomMic Then intCount += 1
                Next
            End If
            Return intCount
        End Get
    End Property

#Region "初始化与状态"

    ''' <summary>
    ''' 打开本机UDT端口并连接服务器。须在UI线程上调用(事件在该线程上引发)。
    ''' 服务器在3秒内无应答时抛出异常，此后仍每10秒重试。
    ''' </summary>
    Public Sub InitializeNet()
        ctlUIThread = New Control
        ctlUIThread.CreateControl()
        ' Reading Handle forces the window handle to be created. That makes IsHandleCreated true,
        ' so PostToUI switches from running directly to BeginInvoke.
        hWndVoiceOwner = ctlUIThread.Handle                     '创建窗口句柄，使BeginInvoke回到本线程

        WebServer = My.Settings.WebServer
        ' IPAddress.Parse throws if the ServerIP setting is not a valid address.
        ServerIPEndPoint = New IPEndPoint(IPAddress.Parse(My.Settings.ServerIP), My.Settings.ServerPort)
        ' Both proxies start as the server. HandleLoginRoom sets P2PProxyEP back to the server on
        ' each room entry.
        MusicWorld.P2PProxySystemEp = ServerIPEndPoint
        MusicWorld.P2PProxyEP = ServerIPEndPoint
        ' The status stays at timeout until a status reply proves the server is reachable.
        MusicWorld.ConnectServerStatus = ConnectServerStatusCode.连接超时

        '本机端口，被占用时依次尝试后面的端口
        Dim intPort As Integer = My.Settings.LocalPort
        ' The port is checked before the UDTClient binds it. Every failed check moves one port up
        ' until LOCAL_PORT_TRIES ports have been tried.
        Do While Not IsUDPPortFree(intPort)
            intPort += 1
            If intPort >= My.Settings.LocalPort + LOCAL_PORT_TRIES Then Throw New Exception("本机UDP端口 " & My.Settings.LocalPort & " 起均被占用")
        Loop
        UDPClient = New IXRAVEL_UDT.UDTClient(intPort)
        ' A placeholder loopback address holding only the local port. The login and NAT-type
        ' replies replace it with the address the server sees, and LoginServer sends element 0.
        MusicWorld.CurrentUserInfo.UserEP = New IPEndPoint() {New IPEndPoint(IPAddress.Parse("127.0.0.1"), intPort)}

        ' The receive thread must be running before SendStatus. Otherwise the reply could not be
        ' handled, evtServerAnswer would never be set, and the wait below would fail.
        ThreadReceive = New Thread(AddressOf ReceiveMessagesThread)
        ThreadReceive.IsBackground = True
        ThreadReceive.Start()
        ThreadSendMIDI = New Thread(AddressOf SendMIDIThread)
        ThreadSendMIDI.IsBackground = True
        ThreadSendMIDI.Start()

        ' Windows Forms timers tick on this thread. Because timerStatus is started before the
        ' wait, heartbeats keep retrying every 10 s even when the exception below is thrown.
        timerStatus = New System.Windows.Forms.Timer
        timerStatus.Interval = STATUS_INTERVAL
        timerStatus.Start()
        timerLogin = New System.Windows.Forms.Timer
        timerLogin.Interval = LOGIN_TIMEOUT
        timerLogout = New System.Windows.Forms.Timer
        timerLogout.Interval = LOGOUT_WAIT

        SendStatus()
        ' This blocks the calling thread for up to 3 s. evtServerAnswer is set before HandleStatus
        ' posts its delegate, so by the time that delegate runs the status is already success and
        ' no ConnectServerStatusChange is raised for this first connect.
        If evtServerAnswer.WaitOne(CONNECT_WAIT) Then
            MusicWorld.ConnectServerStatus = ConnectServerStatusCode.连接服务器成功
        Else
            ' The threads and the status timer are already running at this point. A later status
            ' reply flips the status to success through HandleStatus.
            Throw New Exception("服务器 " & ServerIPEndPoint.ToString & " 无应答")
        End If
    End Sub

    ''' <summary>
    ''' 端口是否空闲(UdpClient允许重复绑定，故以不可重用的套接字试绑定)
    ''' </summary>
    Private Shared Function IsUDPPortFree(ByVal intPort As Integer) As Boolean
        Dim sckTest As New Sockets.Socket(Sockets.AddressFamily.InterNetwork, Sockets.SocketType.Dgram, Sockets.ProtocolType.Udp)
        Try
            ' With address reuse turned off, Bind throws SocketException when the port is already
            ' bound.
            sckTest.SetSocketOption(Sockets.SocketOptionLevel.Socket, Sockets.SocketOptionName.ReuseAddress, False)
            sckTest.Bind(New IPEndPoint(IPAddress.Loopback, intPort))
            Return True
        Catch ex As Sockets.SocketException
            Return False
        Finally
            ' The test socket is closed in every case, which releases the port before UDTClient
            ' binds it.
            sckTest.Close()
        End Try
    End Function

    ''' <summary>
    ''' 关闭连接(测试时使用)
    ''' </summary>
    Public Sub CloseNet()
        ' The timer and voice are stopped first. Aborting the threads raises ThreadAbortException
        ' in their loops, which exit. The client is closed last.
        If Not timerStatus Is Nothing Then timerStatus.Stop()
        StopVoice()
        If Not ThreadReceive Is Nothing Then ThreadReceive.Abort()
        If Not ThreadSendMIDI Is Nothing Then ThreadSendMIDI.Abort()
        ThreadReceive = Nothing
        ThreadSendMIDI = Nothing
        If Not UDPClient Is Nothing Then UDPClient.Close()
        UDPClient = Nothing
    End Sub

    Private Sub timerStatus_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timerStatus.Tick
        ' The event is raised only on the change into the timeout state, not on every late tick.
        If DateDiff(DateInterval.Second, dateLastServerAnswer, Now) > STATUS_TIMEOUT Then
            If MusicWorld.ConnectServerStatus <> ConnectServerStatusCode.连接超时 Then
                MusicWorld.ConnectServerStatus = ConnectServerStatusCode.连接超时
                RaiseEvent ConnectServerStatusChange()
            End If
        End If
        SendStatus()
    End Sub

    Private Sub SendStatus()
        Dim pw As New PacketWriter
        WriteVersion(pw)
        ' Eight zero bytes stand in for the session key when not logged in; ResetLoginState sets
        ' the key to Nothing.
        If MusicWorld.CurrentUserInfo.SessionKey Is Nothing Then
            pw.AddBytes(New Byte(7) {})
        Else
            pw.AddBytes(MusicWorld.CurrentUserInfo.SessionKey)
        End If
        SendToServer(ModuleID.MemberShip, NetSubCode.Status, pw.ToArray, False)
    End Sub

    Private Sub WriteVersion(ByVal pw As PacketWriter)
        Dim ver As Version = Reflection.Assembly.GetExecutingAssembly.GetName.Version
        ' Four 2-byte fields in Major, Minor, Build, Revision order, matching what HandleStatus
        ' reads back for the newest version.
        pw.AddU16(ver.Major)
        pw.AddU16(ver.Minor)
        pw.AddU16(ver.Build)
        pw.AddU16(ver.Revision)
    End Sub

    ''' <summary>
    ''' 状态应答：连接状态、会话是否有效、最新客户端版本
    ''' </summary>
    Private Sub HandleStatus(ByVal pr As PacketReader)
        ' Runs on the receive thread. The reads below must follow the server's reply layout byte
        ' for byte.
        dateLastServerAnswer = Now
        ' VB evaluates constructor arguments left to right, so the four reads fill Major, Minor,
        ' Build and Revision in wire order.
        Dim verNewest As New Version(pr.ReadU16, pr.ReadU16, pr.ReadU16, pr.ReadU16)
        Dim strUpdatePath As String = pr.ReadStr
        Dim bolSessionValid As Boolean = (pr.ReadU8 = 1)

        ' The state changes are made on the UI thread, and each event fires only when its state
        ' actually changes.
        PostToUI(Sub()
                     If MusicWorld.ConnectServerStatus <> ConnectServerStatusCode.连接服务器成功 Then
                         MusicWorld.ConnectServerStatus = ConnectServerStatusCode.连接服务器成功
                         RaiseEvent ConnectServerStatusChange()
                     End If
                     '服务器已不认此会话(例如服务器重启)
                     If MusicWorld.LoginServerStatus = LoginServerStatusCode.登录成功 And Not bolSessionValid Then
                         ' LoginServerStatusCode.登录出错 is not LoginServerStatusCode.登录成功, so
                         ' FinishLogout will not clear it; ClearLoginStatus is what resets the
                         ' session afterwards.
                         MusicWorld.LoginServerStatus = LoginServerStatusCode.登录出错
                         RaiseEvent LoginServerStatusChange()
                     End If
                 End Sub)

        ' A download starts only when the server reports a strictly newer version with a non-empty
        ' path and no download has been started yet in this run.
        If verNewest > Reflection.Assembly.GetExecutingAssembly.GetName.Version And Not bolUpdateDownloaded And strUpdatePath <> "" Then
            bolUpdateDownloaded = True
            ' The download runs on its own background thread so the receive loop is not held up by
            ' the transfer.
            Dim th As New Thread(Sub() DownloadUpdateClient(strUpdatePath, verNewest))
            th.IsBackground = True
            th.Start()
        End If
    End Sub

    ''' <summary>
    ''' 从Web服务器下载新版客户端到 Update\IXRAVEL.exe，成功后引发UpdateClient
    ''' </summary>
    Private Sub DownloadUpdateClient(ByVal strUpdatePath As String, ByVal verNewest As Version)
        Dim strUpdateDir As String = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "Update")
        Dim strUpdateFile As String = Path.Combine(strUpdateDir, "IXRAVEL.exe")
        ' The file downloads to a ".download" name first, so a partial transfer never replaces
        ' Update\IXRAVEL.exe.
        Dim strTempFile As String = strUpdateFile & ".download"
        Try
            Directory.CreateDirectory(strUpdateDir)
            Dim wc As New WebClient
            wc.DownloadFile("http://" & WebServer & strUpdatePath, strTempFile)
            '确认下载的确是更新的版本
            If Reflection.AssemblyName.GetAssemblyName(strTempFile).Version < verNewest Then
                File.Delete(strTempFile)
                Exit Sub
            End If
            ' The old update file is deleted first because File.Move fails when the target exists.
            If File.Exists(strUpdateFile) Then File.Delete(strUpdateFile)
            File.Move(strTempFile, strUpdateFile)
            PostToUI(Sub() RaiseEvent UpdateClient())
        Catch ex As Exception
            Debug.Print(Now() & " DownloadUpdateClient," & ex.Message)
            If File.Exists(strTempFile) Then File.Delete(strTempFile)
            ' With the flag cleared, the next status reply that still reports a newer version
            ' starts another download.
            bolUpdateDownloaded = False                                '下次状态应答时重试
        End Try
    End Sub

#End Region

#Region "收发"

    ''' <summary>
    ''' 向服务器发送消息：[主码][子码][内容]
    ''' </summary>
    ''' <param name="bolUDPData">True:以UDP包发送(不保证到达)，False:UDT可靠发送</param>
    Public Sub SendToServer(ByVal bytMainCode As Byte, ByVal bytSubCode As Byte, ByVal bytData() As Byte, ByVal bolUDPData As Boolean)
        SendTo(ServerIPEndPoint, bytMainCode, bytSubCode, bytData, bolUDPData)
    End Sub

    Private Sub SendTo(ByVal epTarget As IPEndPoint, ByVal bytMainCode As Byte, ByVal bytSubCode As Byte, ByVal bytData() As Byte, ByVal bolUDPData As Boolean)
        ' Silently drops the message before InitializeNet, after CloseNet, or when the target is
        ' Nothing, for example a member whose address could not be parsed.
        If UDPClient Is Nothing Or epTarget Is Nothing Then Exit Sub
        Dim bytSend() As Byte = BuildMessage(bytMainCode, bytSubCode, bytData)
        UDPClient.Send(bytSend, bytSend.Length, epTarget, bolUDPData)
    End Sub

    ''' <summary>
    ''' 组消息：[主码][子码][内容]
    ''' </summary>
    Public Shared Function BuildMessage(ByVal bytMainCode As Byte, ByVal bytSubCode As Byte, ByVal bytData() As Byte) As Byte()
        Dim intLength As Integer = 0
        If Not bytData Is Nothing Then intLength = bytData.Length
        ' The upper bound intLength + 1 gives intLength + 2 elements: 5 data bytes make a 7-byte
        ' message, and Nothing data makes just the 2 code bytes.
        Dim bytSend(intLength + 1) As Byte
        bytSend(0) = bytMainCode
        bytSend(1) = bytSubCode
        If intLength > 0 Then bytData.CopyTo(bytSend, 2)
        Return bytSend
    End Function

    ''' <summary>
    ''' 接收线程：取出UDT收到的消息并处理
    ''' </summary>
    Private Sub ReceiveMessagesThread()
        Do
            Try
                Dim epSender As IPEndPoint = Nothing
                ' Receive blocks until a message arrives. Messages shorter than the two code bytes
                ' are discarded.
                Dim bytReceive() As Byte = UDPClient.Receive(epSender)
                If Not bytReceive Is Nothing AndAlso bytReceive.Length >= 2 Then
                    HandleMessage(bytReceive, epSender)
                End If
            Catch ex As ThreadAbortException
                Exit Do
            Catch ex As Exception
                Debug.Print(Now() & " clsNet.ReceiveMessagesThread," & ex.Message)
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' 处理一条消息(接收线程)。数据写入MusicWorld，事件与窗体操作转到UI线程。
    ''' </summary>
    Private Sub HandleMessage(ByVal bytReceive() As Byte, ByVal epSender As IPEndPoint)
        ' The reader starts after the main and sub code bytes.
        Dim pr As New PacketReader(bytReceive, 2)
        If bytReceive(0) = ModuleID.MemberShip Then
            ' IPEndPoint.Equals compares both address and port, so main-code-1 messages from room
            ' members or any other port are ignored.
            If Not epSender.Equals(ServerIPEndPoint) Then Exit Sub         '主码1只接受服务器发来的
            ' Set before the Select so the wait in InitializeNet ends even if parsing the reply
            ' fails afterwards.
            If bytReceive(1) = NetSubCode.Status Then evtServerAnswer.Set()
            Select Case bytReceive(1)
                Case NetSubCode.Status
                    HandleStatus(pr)
                Case NetSubCode.Login
                    HandleLogin(pr)
                Case NetSubCode.Logout
                    PostToUI(Sub() FinishLogout())
                Case NetSubCode.RoomInfo
                    HandleRoomInfo(pr)
                Case NetSubCode.LoginRoom
                    HandleLoginRoom(pr)
                Case NetSubCode.UserList
                    Dim intRoomID As Integer = pr.ReadU16
                    ' Room ID 0 means not in a room, so pushes for a room already left, or
                    ' arriving before entry, are dropped.
                    If intRoomID = MusicWorld.CurrentUserInfo.RoomID And intRoomID <> 0 Then
                        SetUserList(ReadUserList(pr))
                    End If
                Case NetSubCode.LogoutRoom
                    Dim intRoomID As Integer = pr.ReadU16
                    ' The kick notice is acted on only for the current room. After NetLogoutRoom
                    ' has already cleared RoomID, the server's plain reply to a voluntary exit is
                    ' ignored.
                    If intRoomID = MusicWorld.CurrentUserInfo.RoomID And intRoomID <> 0 Then
                        PostToUI(Sub()
                                     ResetRoomState()
                                     modMain.MessageBox(_frmMain, "您已被请出房间!", MsgBoxStyle.Exclamation, "IXRAVEL - 请出房间")
                                 End Sub)
                    End If
                Case NetSubCode.NATType
                    ' Written directly from the receive thread. UserEP(0) becomes Nothing if the
                    ' address string has no colon.
                    MusicWorld.CurrentUserInfo.NATType = pr.ReadU8
                    MusicWorld.CurrentUserInfo.UserEP = New IPEndPoint() {ParseEndPoint(pr.ReadStr)}
                Case NetSubCode.MIDIDetailsInfo
                    HandleMIDIDetailsInfo(pr)
                Case NetSubCode.MIDIDynamicInfo
                    HandleMIDIDynamicInfo(pr)
                Case NetSubCode.MIDIHighestScore
                    HandleMIDIHighestScore(pr)
                Case NetSubCode.SearchMIDI
                    HandleSearchMIDI(pr)
            End Select
        ElseIf bytReceive(0) = MainCodeP2P Then
            ' The header of every main-code-2 message is read here; the sub-code branches read
            ' only what follows.
            Dim intSenderID As Integer = pr.ReadU32
            Dim intRoomID As Integer = pr.ReadU16
            If intRoomID = 0 Or intRoomID <> MusicWorld.CurrentUserInfo.RoomID Then Exit Sub
            Dim intUserArrayID As Integer = GetUserArrayIDFromMemgerID(intSenderID)
            ' The sender must appear in the current user list, so messages from anyone outside the
            ' room are dropped.
            If intUserArrayID < 0 Then Exit Sub                             '只接受同一房间成员的
            Select Case bytReceive(1)
                Case P2PSubCode.Text
                    Dim info As strucReceivedP2PTextInfo
                    info.SenderMemberID = intSenderID
                    info.ReceivedTime = Now
                    ' The text has no length prefix, so it takes the rest of the message.
                    info.ReceivedText = pr.ReadUnicodeToEnd
                    PostToUI(Sub() RaiseEvent ReceivedP2PText(info))
                Case P2PSubCode.MIDI
                    CountReceivedPack("MIDI", intSenderID, pr.ReadU32)
                    ' The notes come as 3-byte triples; 1 or 2 trailing bytes are ignored.
                    Do While pr.Remaining >= 3
                        Dim bytStatus As Byte = pr.ReadU8
                        Dim bytNote As Byte = pr.ReadU8
                        Dim bytVelocity As Byte = pr.ReadU8
                        ' The channel bits are masked off and every note plays on channel 0.
                        ' Note-on with velocity 0 counts as note-off: 0x93/60/64 plays, 0x93/60/0
                        ' and 0x83/60/0 stop, and 0xB0 is ignored.
                        If (bytStatus And &HF0) = &H90 And bytVelocity > 0 Then
                            IXRAVELInstrument.PlayNote(0, bytNote, bytVelocity)
                        ElseIf (bytStatus And &HF0) = &H80 Or (bytStatus And &HF0) = &H90 Then
                            IXRAVELInstrument.StopNote(0, bytNote, bytVelocity)
                        End If
                    Loop
                Case P2PSubCode.Voice
                    CountReceivedPack("Voice", intSenderID, pr.ReadU32)
                    ' Everything after the packet number is one Speex frame.
                    PlayVoice(pr.ReadBytes(pr.Remaining))
            End Select
        End If
    End Sub

    ''' <summary>
    ''' 按包序号记录某成员收到与丢失的MIDI/语音包数
    ''' </summary>
    Private Sub CountReceivedPack(ByVal strType As String, ByVal intMemberID As Integer, ByVal uintPackID As UInteger)
        Dim strKey As String = strType & ";" & intMemberID
        Dim intLost As Integer = 0
        SyncLock dicReceivePackID
            If dicReceivePackID.ContainsKey(strKey) Then
                ' Under the lock, a number not greater than the last one seen for this sender and
                ' type is treated as a duplicate or stale packet and is not counted.
                If uintPackID <= dicReceivePackID(strKey) Then Exit Sub     '重复或过时的包
                ' The gap gives the number of lost packets: last 7 and now 10 means 2 lost. The
                ' first packet from a member after the dictionary is cleared counts 0 lost.
                intLost = CInt(uintPackID - dicReceivePackID(strKey) - 1UI)
            End If
            dicReceivePackID(strKey) = uintPackID
        End SyncLock
        ' The index is looked up after the lock is released, and the counters are incremented in
        ' place in the array element.
        Dim intArrayID As Integer = GetUserArrayIDFromMemgerID(intMemberID)
        If intArrayID < 0 Then Exit Sub
        If strType = "MIDI" Then
            MusicWorld.UserInfo(intArrayID).MIDIReceivePackNum += 1
            MusicWorld.UserInfo(intArrayID).MIDILostPackNum += intLost
        Else
            MusicWorld.UserInfo(intArrayID).VoiceReceivePackNum += 1
            MusicWorld.UserInfo(intArrayID).VoiceLostPackNum += intLost
        End If
    End Sub

    ''' <summary>
    ''' 在UI线程上执行(尚无UI线程控件时直接执行)
    ''' </summary>
    Private Sub PostToUI(ByVal action As MethodInvoker)
        ' Before InitializeNet has created the control, the action runs immediately on the calling
        ' thread.
        If ctlUIThread Is Nothing OrElse Not ctlUIThread.IsHandleCreated Then
            action()
        Else
            ' BeginInvoke queues the delegate and returns, so checks inside the posted delegates
            ' see the state at run time, not at receipt.
            ctlUIThread.BeginInvoke(action)
        End If
    End Sub

#End Region

#Region "登录"

    ''' <summary>
    ''' 登录服务器，结果由LoginServerStatusChange事件通知
    ''' </summary>
    Public Sub LoginServer(ByVal strUserID As String, ByVal strPassword As String)
        Dim pw As New PacketWriter
        ' The user ID is trimmed but the password is not. The password is hashed as the MD5 of its
        ' UTF-16LE bytes, giving the 16-byte field.
        pw.AddStr(strUserID.Trim)
        pw.AddBytes(Global.System.Security.Cryptography.MD5.Create.ComputeHash(Encoding.Unicode.GetBytes(strPassword)))
        WriteVersion(pw)
        ' Unless a NAT-type or login reply has replaced it, this is still the loopback placeholder
        ' set in InitializeNet.
        pw.AddStr(MusicWorld.CurrentUserInfo.UserEP(0).ToString)
        ' Logging in again while logged in first drops the old session and room state.
        If MusicWorld.LoginServerStatus = LoginServerStatusCode.登录成功 Then ResetLoginState()
        ' -10 marks a login in progress. timerLogin_Tick and both branches of HandleLogin act only
        ' while the status still holds this value.
        MusicWorld.LoginServerStatus = -10
        ' Stop followed by Start restarts the full 10 s window for this attempt.
        timerLogin.Stop()
        timerLogin.Start()
        SendToServer(ModuleID.MemberShip, NetSubCode.Login, pw.ToArray, False)
    End Sub

    Private Sub timerLogin_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timerLogin.Tick
        ' A one-shot timer. It reports a timeout only if no reply has changed the status from -10
        ' yet.
        timerLogin.Stop()
        If MusicWorld.LoginServerStatus = -10 Then
            MusicWorld.LoginServerStatus = LoginServerStatusCode.超时
            RaiseEvent LoginServerStatusChange()
        End If
    End Sub

    Private Sub HandleLogin(ByVal pr As PacketReader)
        ' A failure result byte is stored unchanged as the LoginServerStatus value.
        Dim intResult As Integer = pr.ReadU8
        If intResult = LoginServerStatusCode.登录成功 Then
            ' Every field is read on the receive thread before posting, because the reader's
            ' position is only valid here.
            Dim intMemberID As Integer = pr.ReadU32
            Dim bytSessionKey() As Byte = pr.ReadBytes(8)
            Dim strNickName As String = pr.ReadStr
            Dim bytNATType As Byte = pr.ReadU8
            Dim epUser As IPEndPoint = ParseEndPoint(pr.ReadStr)
            PostToUI(Sub()
                         ' A reply that arrives after the timeout, or after a logout, finds the
                         ' status changed and is ignored.
                         If MusicWorld.LoginServerStatus <> -10 Then Exit Sub       '已超时或已退出
                         timerLogin.Stop()
                         With MusicWorld.CurrentUserInfo
                             .MemberID = intMemberID
                             .SessionKey = bytSessionKey
                             .NickName = strNickName
                             .NATType = bytNATType
                             .UserEP = New IPEndPoint() {epUser}
                             ' A fresh login always starts outside any room.
                             .RoomID = 0
                         End With
                         MusicWorld.LoginServerStatus = LoginServerStatusCode.登录成功
                         RaiseEvent LoginServerStatusChange()
                         ' ConnectServerStatusChange also fires so views tied to connection state
                         ' refresh after login.
                         RaiseEvent ConnectServerStatusChange()
                     End Sub)
        Else
            PostToUI(Sub()
                         If MusicWorld.LoginServerStatus <> -10 Then Exit Sub
                         timerLogin.Stop()
                         MusicWorld.LoginServerStatus = intResult
                         RaiseEvent LoginServerStatusChange()
                     End Sub)
        End If
    End Sub

    ''' <summary>
    ''' 退出登录。服务器应答或3秒后清除登录状态；在此之前会话密钥仍在，退出程序时的(1,14)可以发出。
    ''' </summary>
    Public Sub LogoutServer()
        ' Without a session key there is nothing to tell the server, so the state is cleared
        ' locally and no event is raised.
        If MusicWorld.CurrentUserInfo.SessionKey Is Nothing Then
            ResetLoginState()
            Exit Sub
        End If
        ' The payload is just the 8-byte session key.
        SendToServer(ModuleID.MemberShip, NetSubCode.Logout, MusicWorld.CurrentUserInfo.SessionKey, False)
        timerLogout.Stop()
        ' Whichever comes first calls FinishLogout: the server's reply, posted from HandleMessage,
        ' or this 3 s fallback. The second call finds the status no longer 登录成功 and does nothing.
        timerLogout.Start()
    End Sub

    Private Sub timerLogout_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timerLogout.Tick
        FinishLogout()
    End Sub

    Private Sub FinishLogout()
        timerLogout.Stop()
        ' This check makes the method idempotent, since it runs from both the reply and the timer.
        If MusicWorld.LoginServerStatus = LoginServerStatusCode.登录成功 Then
            ResetLoginState()
            ' Hides the music world form through SetControlProperty.
            SetControlProperty(_frmMusicWorld, _frmMusicWorld, "Visible", False)
            RaiseEvent ConnectServerStatusChange()
        End If
    End Sub

    ''' <summary>
    ''' 清除登录状态(登录出错后)
    ''' </summary>
    Public Sub ClearLoginStatus()
        ' Used when the status is not 登录成功, a case FinishLogout leaves untouched.
        ResetLoginState()
        RaiseEvent ConnectServerStatusChange()
    End Sub

    Private Sub ResetLoginState()
        ' The room state is cleared first because ResetRoomState stops voice and returns the form
        ' to the room list. Clearing the key afterwards makes the next heartbeat send zero bytes.
        ResetRoomState()
        With MusicWorld.CurrentUserInfo
            .MemberID = 0
            .NickName = ""
            .SessionKey = Nothing
        End With
        MusicWorld.LoginServerStatus = LoginServerStatusCode.未登录
    End Sub

    ''' <summary>
    ''' 本机NAT类型与服务器看到的地址
    ''' </summary>
    Public Sub RequestLocalNATType()
        ' The reply is handled by the NATType case in HandleMessage, which overwrites NATType and
        ' UserEP.
        SendToServer(ModuleID.MemberShip, NetSubCode.NATType, LocalEndPointPacket, False)
    End Sub

    Private Function LocalEndPointPacket() As Byte()
        Dim pw As New PacketWriter
        ' An empty Str is sent when no local address is known.
        If MusicWorld.CurrentUserInfo.UserEP Is Nothing Then
            pw.AddStr("")
        Else
            pw.AddStr(MusicWorld.CurrentUserInfo.UserEP(0).ToString)
        End If
        Return pw.ToArray
    End Function

#End Region

#Region "房间"

    ''' <summary>
    ''' 请求房间目录，strRoomKey为 "ClassID;ZoneID;RoomID"
    ''' </summary>
    Public Sub RequestRoomInfo(ByVal strRoomKey As String)
        ' The key must have three numeric parts. CInt throws on text, and fewer than three parts
        ' throws IndexOutOfRangeException.
        Dim strKey() As String = strRoomKey.Split(";"c)
        Dim pw As New PacketWriter
        pw.AddU16(CInt(strKey(0)))
        pw.AddU16(CInt(strKey(1)))
        pw.AddU16(CInt(strKey(2)))
        SendToServer(ModuleID.MemberShip, NetSubCode.RoomInfo, pw.ToArray, False)
    End Sub

    Private Sub HandleRoomInfo(ByVal pr As PacketReader)
        Dim intClassID As Integer = pr.ReadU16
        Dim intZoneID As Integer = pr.ReadU16
        Dim intRoomID As Integer = pr.ReadU16
        Dim intCount As Integer = pr.ReadU16
        ' A count of 0 gives an upper bound of −1, which makes an empty array rather than Nothing.
        Dim arrayRoomInfo(intCount - 1) As strucRoomInfo
        For i As Integer = 0 To intCount - 1
            arrayRoomInfo(i) = ReadRoomInfo(pr)
        Next
        ' The flag is set last, so a caller polling RoomInfoReceiveStatus finds the array and the
        ' echoed request keys already written.
        MusicWorld.RoomInfo = arrayRoomInfo
        ' These are the echoed request keys, which let the caller tell which request this
        ' directory answers.
        MusicWorld.RequestClassID = intClassID
        MusicWorld.RequestZoneID = intZoneID
        MusicWorld.RequestRoomID = intRoomID
        MusicWorld.RoomInfoReceiveStatus = True
    End Sub

    ''' <summary>
    ''' 房间目录项：[ClassID 2][ZoneID 2][RoomID 2][Str 名称][在线 2][最多 2][最小级别 1][最大级别 1]
    ''' [主人ID 4][Str 主人昵称][有效期起 8][有效期止 8][排行 4][最近排行 4][Str 备注][锁房 1][互联网广播 1]
    ''' [Str 锁房密码(只发给主人与代理主人)][代理主人数 1]，每个代理主人 [ID 4][Str 昵称][已激活 1][被封锁 1]
    ''' </summary>
    Private Function ReadRoomInfo(ByVal pr As PacketReader) As strucRoomInfo
        Dim info As New strucRoomInfo
        With info
            ' The reads must follow the layout in the summary exactly. One wrong width shifts
            ' every later field and every later room in the reply.
            .ClassID = pr.ReadU16
            .ZoneID = pr.ReadU16
            .RoomID = pr.ReadU16
            .RoomName = pr.ReadStr
            .OnlineNum = pr.ReadU16
            .MaxNum = pr.ReadU16
            .MinLevel = pr.ReadU8
            .MaxLevel = pr.ReadU8
            .MasterID = pr.ReadU32
            .MasterNickName = pr.ReadStr
            .MasterValidStartTime = New Date(pr.ReadI64)
            .MasterValidEndTime = New Date(pr.ReadI64)
            .Rank = pr.ReadU32
            .NewRank = pr.ReadU32
            .RoomRemarks = pr.ReadStr
            .LockRoom = (pr.ReadU8 = 1)
            .WebPlay = (pr.ReadU8 = 1)
            ' Empty for anyone except the master and master agents.
            .LockCode = pr.ReadStr
            Dim intAgentCount As Integer = pr.ReadU8
            ' A count of 0 gives an empty MasterAgent array.
            ReDim .MasterAgent(intAgentCount - 1)
            For i As Integer = 0 To intAgentCount - 1
                .MasterAgent(i).MemberID = pr.ReadU32
                .MasterAgent(i).NickName = pr.ReadStr
                .MasterAgent(i).Activation = (pr.ReadU8 = 1)
                .MasterAgent(i).Closed = (pr.ReadU8 = 1)
            Next
        End With
        Return info
    End Function

    ''' <summary>
    ''' 请求进入房间，锁房密码用会话密钥DES加密
    ''' </summary>
    Public Sub RequestLoginRoom(ByVal intRoomID As UShort, ByVal strLockCode As String)
        ' Requires a login, because the lock code is encrypted with the session key.
        If MusicWorld.CurrentUserInfo.SessionKey Is Nothing Then Exit Sub
        Dim pw As New PacketWriter
        pw.AddU16(intRoomID)
        ' Appending "" turns Nothing into an empty string before encoding. The result is encrypted
        ' with the 8-byte session key, and its length is sent in one byte.
        Dim bytLockCode() As Byte = Encrypt(Encoding.Unicode.GetBytes(strLockCode & ""), MusicWorld.CurrentUserInfo.SessionKey)
        pw.AddU8(bytLockCode.Length)
        pw.AddBytes(bytLockCode)
        SendToServer(ModuleID.MemberShip, NetSubCode.LoginRoom, pw.ToArray, False)
    End Sub

    Private Sub HandleLoginRoom(ByVal pr As PacketReader)
        Dim intRoomID As Integer = pr.ReadU16
        Dim bytResult As Byte = pr.ReadU8
        Select Case bytResult
            Case LoginRoomResult.Success
                ' The user list is read first because it follows the result byte only on success.
                Dim arrayUserInfo() As strucUserInfo = ReadUserList(pr)
                ' The form re-sends the request on a timer, so a second success reply for the room
                ' already entered only refreshes the list.
                If MusicWorld.CurrentUserInfo.RoomID = intRoomID Then       '重发请求的重复应答
                    SetUserList(arrayUserInfo)
                    Exit Sub
                End If
                ' A success for a room other than the one last requested is ignored.
                If intRoomID <> MusicWorld.RequestLoginRoomID Then Exit Sub
                ' Voice is stopped and the packet counters cleared, so loss counting in the new
                ' room starts fresh.
                StopVoice()
                SyncLock dicReceivePackID
                    dicReceivePackID.Clear()
                End SyncLock
                ' RoomID is set before SetUserList so the delegate it posts sees the member in a
                ' room and can start voice.
                MusicWorld.CurrentUserInfo.RoomID = intRoomID
                SetUserList(arrayUserInfo)
                MusicWorld.P2PProxyEP = ServerIPEndPoint
                ' Set for the forms, which poll this flag to learn that entry succeeded.
                MusicWorld.LoginRoomReceiveStatus = True
                PostToUI(Sub()
                             _frmMusicWorld.timerRefreshUserInfo.Enabled = True
                             RaiseEvent ConnectServerStatusChange()
                         End Sub)
            Case LoginRoomResult.NeedLockCode
                ' Posted to the UI thread because it opens a modal input box.
                PostToUI(Sub() AskLockCode(intRoomID))
            Case Else
                PostToUI(Sub() RefuseLoginRoom(intRoomID, bytResult))
        End Select
    End Sub

    ''' <summary>
    ''' 锁定的房间：询问锁房密码后重新请求
    ''' </summary>
    Private Sub AskLockCode(ByVal intRoomID As Integer)
        If bolAskingLockCode Or MusicWorld.LoginRoomLockCode <> "" Then Exit Sub    '已在询问，或为之前空密码请求的应答
        ' It acts only while the form's request timer is running, meaning this room is still the
        ' live request.
        If intRoomID <> MusicWorld.RequestLoginRoomID Or Not _frmMusicWorld.timerRequestLoginRoom.Enabled Then Exit Sub
        bolAskingLockCode = True
        ' The re-send timer is paused while the dialog is open so no new requests go out
        ' meanwhile.
        _frmMusicWorld.timerRequestLoginRoom.Enabled = False
        Dim strLockCode As String = InputMessageBox(_frmMusicWorld, "该房间已锁定，请输入锁房密码：", "IXRAVEL - 进入房间", "")
        bolAskingLockCode = False
        ' Empty input cancels the entry. The timer stays off and the cursor is restored, so the
        ' request is abandoned.
        If strLockCode <> "" Then
            MusicWorld.LoginRoomLockCode = strLockCode
            ' The request time is reset so the form's re-send timing starts from this new request.
            MusicWorld.RequestLoginRoomtime = Now
            RequestLoginRoom(CUShort(intRoomID), strLockCode)
            _frmMusicWorld.timerRequestLoginRoom.Enabled = True
        Else
            _frmMusicWorld.dgvRoomInfo.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub RefuseLoginRoom(ByVal intRoomID As Integer, ByVal bytResult As Byte)
        ' Refusals for a room other than the live request, or after the request was abandoned, are
        ' ignored.
        If intRoomID <> MusicWorld.RequestLoginRoomID Or Not _frmMusicWorld.timerRequestLoginRoom.Enabled Then Exit Sub
        _frmMusicWorld.timerRequestLoginRoom.Enabled = False
        _frmMusicWorld.dgvRoomInfo.Cursor = Cursors.Default
        ' The saved lock code is cleared so a later attempt at a locked room can prompt again.
        MusicWorld.LoginRoomLockCode = ""
        If bytResult = LoginRoomResult.WrongLockCode Then
            MsgBox("锁房密码错误，不能进入房间!", MsgBoxStyle.Exclamation, "IXRAVEL - 进入房间")
        Else
            MsgBox("房间已满，不能进入房间!", MsgBoxStyle.Exclamation, "IXRAVEL - 进入房间")
        End If
    End Sub

    ''' <summary>
    ''' 用户列表：[个数 2]，每个用户 [ID 4][Str 昵称][Str 签名][Str 头像文件名][性别 1(1男)][生日 8][等级 2]
    ''' [角色 1: 1主人 2代理主人 4管理员 8键盘 16麦克][NATType 1][Str 地址]
    ''' </summary>
    Private Function ReadUserList(ByVal pr As PacketReader) As strucUserInfo()
        Dim intCount As Integer = pr.ReadU16
        ' A count of 0 gives an empty array.
        Dim arrayUserInfo(intCount - 1) As strucUserInfo
        For i As Integer = 0 To intCount - 1
            With arrayUserInfo(i)
                .MemberID = pr.ReadU32
                .NickName = pr.ReadStr
                .Signature = pr.ReadStr
                .Portrait = pr.ReadStr
                .Sex = (pr.ReadU8 = 1)
                .Birth = New Date(pr.ReadI64)
                .Level = pr.ReadU16
                ' The role byte is a bit set. For example, 0x18 = 8 + 16 means keyboard and mic,
                ' and 9 = 1 + 8 means master with keyboard.
                Dim bytRole As Byte = pr.ReadU8
                .IsRoomMaster = (bytRole And 1) <> 0
                .IsRoomMasterAgent = (bytRole And 2) <> 0
                .IsRoomManager = (bytRole And 4) <> 0
                .IsRoomMIDI = (bytRole And 8) <> 0
                .IsRoomMic = (bytRole And 16) <> 0
                .NATType = pr.ReadU8
                ' If the address string has no colon, UserEP(0) and P2PUserEP become Nothing, and
                ' direct sends to this member are dropped in SendTo.
                .UserEP = New IPEndPoint() {ParseEndPoint(pr.ReadStr)}
                .P2PUserEP = .UserEP(0)
                ' Each member's proxy is the server.
                .P2PProxyEP = ServerIPEndPoint
            End With
        Next
        Return arrayUserInfo
    End Function

    ''' <summary>
    ''' 新的用户列表：保留已有成员的收包计数，更新本人角色，通知窗体刷新
    ''' </summary>
    Private Sub SetUserList(ByVal arrayUserInfo() As strucUserInfo)
        Dim arrayOld() As strucUserInfo = MusicWorld.UserInfo
        ' Entries are matched by MemberID, so a new list sent on a role change keeps each
        ' remaining member's packet statistics.
        For i As Integer = 0 To arrayUserInfo.Length - 1
            If Not arrayOld Is Nothing Then
                For j As Integer = 0 To arrayOld.Length - 1
                    If arrayOld(j).MemberID = arrayUserInfo(i).MemberID Then
                        arrayUserInfo(i).MIDIReceivePackNum = arrayOld(j).MIDIReceivePackNum
                        arrayUserInfo(i).MIDILostPackNum = arrayOld(j).MIDILostPackNum
                        arrayUserInfo(i).VoiceReceivePackNum = arrayOld(j).VoiceReceivePackNum
                        arrayUserInfo(i).VoiceLostPackNum = arrayOld(j).VoiceLostPackNum
                    End If
                Next
            End If
            ' Roles are copied only from the entry with the user's own ID; if that entry is
            ' missing, CurrentUserInfo keeps its previous roles.
            If arrayUserInfo(i).MemberID = MusicWorld.CurrentUserInfo.MemberID Then
                With MusicWorld.CurrentUserInfo
                    .IsRoomMaster = arrayUserInfo(i).IsRoomMaster
                    .IsRoomMasterAgent = arrayUserInfo(i).IsRoomMasterAgent
                    .IsRoomManager = arrayUserInfo(i).IsRoomManager
                    .IsRoomMIDI = arrayUserInfo(i).IsRoomMIDI
                    .IsRoomMic = arrayUserInfo(i).IsRoomMic
                    .NATType = arrayUserInfo(i).NATType
                End With
            End If
        Next
        ' The new array is published before the flag, so pollers that see the flag read the new
        ' list.
        MusicWorld.UserInfo = arrayUserInfo
        MusicWorld.UserInfoReceiveStatus = True
        PostToUI(Sub()
                     ' Voice is started or stopped from the state current when the delegate runs,
                     ' so the most recent list decides.
                     If MusicWorld.CurrentUserInfo.IsRoomMic And MusicWorld.CurrentUserInfo.RoomID <> 0 Then
                         StartVoice()
                     Else
                         StopVoice()
                     End If
                     RaiseEvent ConnectServerStatusChange()
                 End Sub)
    End Sub

    ''' <summary>
    ''' 退出房间
    ''' </summary>
    Public Sub NetLogoutRoom()
        ' The server is told only when in a room. Local state is cleared at once without waiting
        ' for a reply.
        If MusicWorld.CurrentUserInfo.RoomID <> 0 Then
            Dim pw As New PacketWriter
            pw.AddU16(MusicWorld.CurrentUserInfo.RoomID)
            SendToServer(ModuleID.MemberShip, NetSubCode.LogoutRoom, pw.ToArray, False)
        End If
        ResetRoomState()
    End Sub

    ''' <summary>
    ''' 清除房间状态，音乐世界窗体回到房间目录
    ''' </summary>
    Private Sub ResetRoomState()
        ' Called from both the UI thread and the receive thread, as in the kick case.
        StopVoice()
        With MusicWorld.CurrentUserInfo
            .RoomID = 0
            .IsRoomMaster = False
            .IsRoomMasterAgent = False
            .IsRoomManager = False
            .IsRoomMIDI = False
            .IsRoomMic = False
        End With
        ' With UserInfo Nothing, MicCount is 0, lookups return −1, SendToRoom sends nothing, and
        ' incoming P2P messages are rejected.
        MusicWorld.UserInfo = Nothing
        MusicWorld.LoginRoomReceiveStatus = False
        MusicWorld.UserInfoReceiveStatus = False
        ' Notes queued for the old room are discarded so they are never sent.
        SyncLock listSendMIDIBuffer
            listSendMIDIBuffer.Clear()
        End SyncLock
        ' Before InitializeNet there is no form state to update.
        If Not ctlUIThread Is Nothing Then
            PostToUI(Sub()
                         _frmMusicWorld.timerRefreshUserInfo.Enabled = False
                         _frmMusicWorld.gbxInRoom.Visible = False
                         _frmMusicWorld.gbxRoomInfo.Visible = True
                         _frmMusicWorld.dgvRoomInfo.Cursor = Cursors.Default
                         ' Removes the "ExitRoom" toolbar item if present.
                         If tsTop.Items.ContainsKey("ExitRoom") Then tsTop.Items.RemoveByKey("ExitRoom")
                         RaiseEvent ConnectServerStatusChange()
                     End Sub)
        End If
    End Sub

    Public Function GetUserArrayIDFromIPEndPoint(ByVal epUser As IPEndPoint) As Integer
        Dim arrayUserInfo() As strucUserInfo = MusicWorld.UserInfo
        If epUser Is Nothing Or arrayUserInfo Is Nothing Then Return -1
        For i As Integer = 0 To arrayUserInfo.Length - 1
            ' For each member P2PUserEP is checked before UserEP(0), and the first matching member
            ' wins.
            If epUser.Equals(arrayUserInfo(i).P2PUserEP) Then Return i
            If Not arrayUserInfo(i).UserEP Is Nothing Then
                If epUser.Equals(arrayUserInfo(i).UserEP(0)) Then Return i
            End If
        Next
        Return -1
    End Function

    Public Function GetUserArrayIDFromMemgerID(ByVal intMemberID As Integer) As Integer
        Dim arrayUserInfo() As strucUserInfo = MusicWorld.UserInfo
        ' Returns −1 when not in a room or when the ID is not in the list.
        If arrayUserInfo Is Nothing Then Return -1
        For i As Integer = 0 To arrayUserInfo.Length - 1
            If arrayUserInfo(i).MemberID = intMemberID Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' 到某地址的UDT连接的网速(与UDTClient.NetSpeed同单位)，无连接为0
    ''' </summary>
    Public Function GetP2PUDTSpeed(ByVal epUser As IPEndPoint) As Integer
        If UDPClient Is Nothing Or epUser Is Nothing Then Return 0
        ' A negative ID means there is no UDT connection to that address.
        Dim intUDTConnectID As Integer = UDPClient.GetUDTConnectID(epUser)
        If intUDTConnectID < 0 Then Return 0
        Dim intSpeed As Integer = UDPClient.arrayUDTConnect(intUDTConnectID).NetSpeed
        ' The measured speed, together with the server speed, is also stored in the member's
        ' entry.
        Dim intArrayID As Integer = GetUserArrayIDFromIPEndPoint(epUser)
        If intArrayID >= 0 Then
            MusicWorld.UserInfo(intArrayID).P2PUDTNetSpeed = intSpeed
            MusicWorld.UserInfo(intArrayID).P2PProxyNetSpeed = GetServerSpeed()
        End If
        Return intSpeed
    End Function

    Private Function GetServerSpeed() As Integer
        ' Relies on UDPClient being non-Nothing, which GetP2PUDTSpeed checks before calling this.
        Dim intUDTConnectID As Integer = UDPClient.GetUDTConnectID(ServerIPEndPoint)
        If intUDTConnectID < 0 Then Return 0
        Return UDPClient.arrayUDTConnect(intUDTConnectID).NetSpeed
    End Function

#End Region

#Region "房间成员之间：聊天、MIDI、语音"

    ''' <summary>
    ''' 发往某成员是否要经服务器代理：任一方为对称型NAT时须代理，否则直接发送
    ''' </summary>
    Public Function IfNeedProxySend(ByVal epReceiver As IPEndPoint) As NeedProxySend
        Dim intArrayID As Integer = GetUserArrayIDFromIPEndPoint(epReceiver)
        ' An address not found in the user list always goes through the proxy.
        If intArrayID < 0 Then Return NeedProxySend.NeedProxySend
        If MusicWorld.CurrentUserInfo.NATType = IXRAVEL_UDT.UDTClient.NATType.Symmetric Or
                MusicWorld.UserInfo(intArrayID).NATType = IXRAVEL_UDT.UDTClient.NATType.Symmetric Then
            Return NeedProxySend.NeedProxySend
        End If
        Return NeedProxySend.NotNeedProxySendToEveryone
    End Function

    ''' <summary>
    ''' 发送聊天文本：epReceiver非空时直接发给它；epReceivers非空时经服务器代理转发给它们
    ''' </summary>
    Public Sub SendP2PText(ByVal strRtfText As String, ByVal epReceiver As IPEndPoint, ByVal epReceivers() As IPEndPoint)
        Dim pw As New PacketWriter
        pw.AddU32(MusicWorld.CurrentUserInfo.MemberID)
        pw.AddU16(MusicWorld.CurrentUserInfo.RoomID)
        ' The text is sent without a length prefix; the receiver reads to the end.
        pw.AddBytes(Encoding.Unicode.GetBytes(strRtfText))
        If Not epReceiver Is Nothing Then
            ' One call can send both directly and through the proxy.
            SendTo(epReceiver, MainCodeP2P, P2PSubCode.Text, pw.ToArray, False)
        End If
        If Not epReceivers Is Nothing Then
            SendByProxy(epReceivers, MainCodeP2P, P2PSubCode.Text, pw.ToArray, False)
        End If
    End Sub

    ''' <summary>
    ''' 经服务器代理转发：(1,20) [个数][各地址][被转发的消息]
    ''' </summary>
    Private Sub SendByProxy(ByVal epReceivers() As IPEndPoint, ByVal bytMainCode As Byte, ByVal bytSubCode As Byte, ByVal bytData() As Byte, ByVal bolUDPData As Boolean)
        Dim pw As New PacketWriter
        ' The receiver count fits in one byte, and each address is sent as its "address:port"
        ' string.
        pw.AddU8(epReceivers.Length)
        For Each ep As IPEndPoint In epReceivers
            pw.AddStr(ep.ToString)
        Next
        ' The inner message is complete with its own main and sub codes, so the server can relay
        ' it unchanged.
        pw.AddBytes(BuildMessage(bytMainCode, bytSubCode, bytData))
        ' bolUDPData passes through, so proxied voice is also sent without retransmission.
        SendToServer(ModuleID.MemberShip, NetSubCode.ProxySend, pw.ToArray, bolUDPData)
    End Sub

    ''' <summary>
    ''' 发给房间中所有其他成员(按IfNeedProxySend直接或经代理)
    ''' </summary>
    Private Sub SendToRoom(ByVal bytSubCode As Byte, ByVal bytData() As Byte, ByVal bolUDPData As Boolean)
        Dim arrayUserInfo() As strucUserInfo = MusicWorld.UserInfo
        If arrayUserInfo Is Nothing Then Exit Sub
        Dim listProxy As New List(Of IPEndPoint)
        For i As Integer = 0 To arrayUserInfo.Length - 1
            ' The user's own entry is skipped.
            If arrayUserInfo(i).MemberID <> MusicWorld.CurrentUserInfo.MemberID Then
                ' The choice is keyed on UserEP(0), while direct sends go to P2PUserEP.
                If IfNeedProxySend(arrayUserInfo(i).UserEP(0)) = NeedProxySend.NeedProxySend Then
                    listProxy.Add(arrayUserInfo(i).UserEP(0))
                Else
                    SendTo(arrayUserInfo(i).P2PUserEP, MainCodeP2P, bytSubCode, bytData, bolUDPData)
                End If
            End If
        Next
        ' All proxied members share one proxy message instead of one message each.
        If listProxy.Count > 0 Then SendByProxy(listProxy.ToArray, MainCodeP2P, bytSubCode, bytData, bolUDPData)
    End Sub

    ''' <summary>
    ''' 写MIDI发送缓存(演奏线程也会调用)。只有在房间中且获得键盘时才发送。
    ''' </summary>
    Public Sub WriteSendMIDIBuffer(ByVal bytStatus As Byte, ByVal bytNote As Byte, ByVal bytVelocity As Byte)
        ' This check runs outside the lock. Notes written when not in a room, or without the
        ' keyboard role, are dropped.
        If MusicWorld.CurrentUserInfo.RoomID = 0 Or Not MusicWorld.CurrentUserInfo.IsRoomMIDI Then Exit Sub
        SyncLock listSendMIDIBuffer
            listSendMIDIBuffer.Add(bytStatus)
            listSendMIDIBuffer.Add(bytNote)
            listSendMIDIBuffer.Add(bytVelocity)
        End SyncLock
    End Sub

    ''' <summary>
    ''' MIDI发送线程：每5毫秒把缓存中的音符按顺序打成一包发给房间成员
    ''' </summary>
    Private Sub SendMIDIThread()
        Do
            Try
                ' Notes written within about 5 ms go out together. For example, three notes become
                ' one 9-byte block in a single packet.
                Thread.Sleep(5)
                FlushSendMIDIBuffer()
            Catch ex As ThreadAbortException
                Exit Do
            Catch ex As Exception
                Debug.Print(Now() & " clsNet.SendMIDIThread," & ex.Message)
            End Try
        Loop
    End Sub

    Private Sub FlushSendMIDIBuffer()
        Dim bytNotes() As Byte
        SyncLock listSendMIDIBuffer
            If listSendMIDIBuffer.Count = 0 Then Exit Sub
            ' The notes are copied and the buffer cleared under the lock, and sending happens
            ' outside it, so callers writing notes are not blocked by the network.
            bytNotes = listSendMIDIBuffer.ToArray
            listSendMIDIBuffer.Clear()
        End SyncLock
        ' If the room was left after notes were buffered, the batch is dropped without using a
        ' packet number.
        If MusicWorld.CurrentUserInfo.RoomID = 0 Then Exit Sub
        ' Incremented only when a packet is actually sent, so receivers see consecutive numbers
        ' and treat any gap as loss.
        uintMIDISendPackID += 1UI
        Dim pw As New PacketWriter
        pw.AddU32(MusicWorld.CurrentUserInfo.MemberID)
        pw.AddU16(MusicWorld.CurrentUserInfo.RoomID)
        pw.AddU32(uintMIDISendPackID)
        pw.AddBytes(bytNotes)
        SendToRoom(P2PSubCode.MIDI, pw.ToArray, False)
    End Sub

    ''' <summary>
    ''' 获得麦克时开始录音：录音→Speex编码→发给房间成员
    ''' </summary>
    Private Sub StartVoice()
        ' Calling it while already capturing does nothing.
        If Not VoiceCapture Is Nothing Then Exit Sub
        Try
            ' Wideband mode at quality 8. The encoder's frame size sets the capture chunk size
            ' below.
            VoiceEncoder = New SpeexCodec.SpeexEncoder(SpeexCodec.BandMode.Wide, 8)
            Dim devices As New Microsoft.DirectX.DirectSound.CaptureDevicesCollection
            Dim guidDevice As Guid
            Try
                ' An invalid index falls back to device 0. With no devices at all, the fallback
                ' throws, the outer Catch runs, and VoiceCapture stays Nothing.
                guidDevice = devices(MusicWorld.RecordingDeviceIndex).DriverGuid      '声音设置中选定的录音设备
            Catch ex As Exception
                guidDevice = devices(0).DriverGuid
            End Try
            ' Each captured chunk is one encoder frame, so every NewVoice event gives one Speex
            ' packet.
            VoiceCapture = New CaptureAndPlayAudio.CaptureAudioDevice(guidDevice, VoiceEncoder.Frame_Size)
            VoiceCapture.Start()
        Catch ex As Exception
            Debug.Print(Now() & " clsNet.StartVoice," & ex.Message)
            VoiceCapture = Nothing
        End Try
    End Sub

    Private Sub StopVoice()
        ' Only capture is stopped; playback objects created by PlayVoice stay in place.
        If Not VoiceCapture Is Nothing Then
            Try
                VoiceCapture.Stop()
                VoiceCapture.Dispose()
            Catch ex As Exception
                Debug.Print(Now() & " clsNet.StopVoice," & ex.Message)
            End Try
            VoiceCapture = Nothing
        End If
    End Sub

    Private Sub VoiceCapture_NewVoice() Handles VoiceCapture.NewVoice
        ' Frames captured after leaving the room, or after losing the mic role, are not sent.
        If MusicWorld.CurrentUserInfo.RoomID = 0 Or Not MusicWorld.CurrentUserInfo.IsRoomMic Then Exit Sub
        Dim bytPCM() As Byte = CType(VoiceCapture.GetCaptureData, Byte())
        Dim bytSpeex() As Byte = VoiceEncoder.Encode(bytPCM)
        uintVoiceSendPackID += 1UI
        Dim pw As New PacketWriter
        pw.AddU32(MusicWorld.CurrentUserInfo.MemberID)
        pw.AddU16(MusicWorld.CurrentUserInfo.RoomID)
        pw.AddU32(uintVoiceSendPackID)
        pw.AddBytes(bytSpeex)
        ' Voice is sent as plain UDP (True), so lost frames are not resent; the receivers' gap
        ' counting reports them.
        SendToRoom(P2PSubCode.Voice, pw.ToArray, True)
    End Sub

    ''' <summary>
    ''' 解码并播放收到的语音帧(接收线程)
    ''' </summary>
    Private Sub PlayVoice(ByVal bytSpeex() As Byte)
        Try
            ' The decoder and playback device are created on the first frame. A later change to
            ' PlaybackDeviceIndex does not affect the existing device.
            If VoicePlay Is Nothing Then
                VoiceDecoder = New SpeexCodec.SpeexDecoder(SpeexCodec.BandMode.Wide)
                Dim devices As New Microsoft.DirectX.DirectSound.DevicesCollection
                Dim guidDevice As Guid
                Try
                    guidDevice = devices(MusicWorld.PlaybackDeviceIndex).DriverGuid   '声音设置中选定的放音设备
                Catch ex As Exception
                    guidDevice = devices(0).DriverGuid
                End Try
                VoicePlay = New CaptureAndPlayAudio.PlayAudioDevice(guidDevice, hWndVoiceOwner, VoiceDecoder.Frame_Size)
            End If
            ' A frame that fails to decode or play is logged and dropped.
            VoicePlay.Write(VoiceDecoder.Decode(bytSpeex))
        Catch ex As Exception
            Debug.Print(Now() & " clsNet.PlayVoice," & ex.Message)
        End Try
    End Sub

#End Region

#Region "MIDI资源信息"

    Public Sub RequestMIDIDetailsInfo(ByVal intMIDIID As Integer, ByVal dateEditTime As Date)
        Dim pw As New PacketWriter
        pw.AddU32(intMIDIID)
        ' Date values are sent as their Ticks, the same form the handlers read back with New Date.
        pw.AddI64(dateEditTime.Ticks)
        SendToServer(ModuleID.MemberShip, NetSubCode.MIDIDetailsInfo, pw.ToArray, False)
    End Sub

    Public Sub RequestMIDIDynamicInfo(ByVal intMIDIID As Integer)
        Dim pw As New PacketWriter
        pw.AddU32(intMIDIID)
        SendToServer(ModuleID.MemberShip, NetSubCode.MIDIDynamicInfo, pw.ToArray, False)
    End Sub

    Public Sub RequestMIDIHighestScore(ByVal intMIDIID As Integer, ByVal intMemberID As Integer)
        Dim pw As New PacketWriter
        pw.AddU32(intMIDIID)
        pw.AddU32(intMemberID)
        SendToServer(ModuleID.MemberShip, NetSubCode.MIDIHighestScore, pw.ToArray, False)
    End Sub

    ''' <summary>
    ''' 上传最好成绩，命中率(百分数)与分数为窗体上的文本
    ''' </summary>
    Public Sub RequestSaveMIDIHighestScore(ByVal intMIDIID As Integer, ByVal intMemberID As Integer, ByVal strHitRate As String, ByVal strScore As String)
        Dim pw As New PacketWriter
        pw.AddU32(intMIDIID)
        pw.AddU32(intMemberID)
        ' CInt parses the form text. Non-numeric text throws, and "98.5" rounds to even, giving
        ' 98.
        pw.AddU16(CInt(strHitRate))
        pw.AddU32(CInt(strScore))
        SendToServer(ModuleID.MemberShip, NetSubCode.SaveMIDIHighestScore, pw.ToArray, False)
    End Sub

    ''' <summary>
    ''' 写入LocalMIDI.dat中此ID的本地与网络MIDI记录
    ''' </summary>
    Private Sub UpdateLocalMIDIFileXML(ByVal intMIDIID As Integer, ByVal dicValue As Dictionary(Of String, Object))
        Dim objLocalMIDIFileXML As New clsLocalMIDIFileXML          '确保文件与表结构存在
        Dim ds As DataSet = ReadXmlFileToDataSet(strLocalMIDIXMLFile)
        For Each strTable As String In New String() {"LocalMIDIFile", "NetMIDIFile"}
            If Not ds.Tables(strTable) Is Nothing Then
                ' Matching rows in both tables are updated. Each key in dicValue must be a column
                ' name, or the assignment throws.
                For Each dr As DataRow In ds.Tables(strTable).Select("ID=" & intMIDIID)
                    For Each kv As KeyValuePair(Of String, Object) In dicValue
                        dr(kv.Key) = kv.Value
                    Next
                Next
                ds.Tables(strTable).AcceptChanges()
            End If
        Next
        ' The whole file is rewritten on the receive thread for every reply.
        WriteXmlFileFromDataSet(strLocalMIDIXMLFile, ds)
    End Sub

    Private Sub HandleMIDIDetailsInfo(ByVal pr As PacketReader)
        Dim intMIDIID As Integer = pr.ReadU32
        ' When the server lacks the resource, nothing is read further and nothing is written.
        If pr.ReadU8 <> 1 Then Exit Sub                                 '服务器没有此资源
        Dim dicValue As New Dictionary(Of String, Object)
        dicValue("Title") = pr.ReadStr
        dicValue("MIDIAlias") = pr.ReadStr
        dicValue("Author") = pr.ReadStr
        dicValue("Category") = pr.ReadStr
        dicValue("Remarks") = pr.ReadStr
        ' Values are converted to Integer, Boolean and Date to match the stored columns.
        dicValue("Level") = CInt(pr.ReadU8)
        dicValue("Fingers") = (pr.ReadU8 = 1)
        dicValue("CreatTime") = New Date(pr.ReadI64)
        dicValue("EditTime") = New Date(pr.ReadI64)
        dicValue("UploaderID") = CInt(pr.ReadU32)
        dicValue("UploaderNickName") = pr.ReadStr
        UpdateLocalMIDIFileXML(intMIDIID, dicValue)
    End Sub

    Private Sub HandleMIDIDynamicInfo(ByVal pr As PacketReader)
        Dim intMIDIID As Integer = pr.ReadU32
        Dim dicValue As New Dictionary(Of String, Object)
        dicValue("DownloadNum") = CInt(pr.ReadU32)
        dicValue("ReviewNum") = CInt(pr.ReadU32)
        dicValue("Rating") = pr.ReadU8
        UpdateLocalMIDIFileXML(intMIDIID, dicValue)
    End Sub

    Private Sub HandleMIDIHighestScore(ByVal pr As PacketReader)
        Dim intMIDIID As Integer = pr.ReadU32
        Dim strTitle As String = pr.ReadStr
        Dim intLevel As Integer = pr.ReadU8
        Dim MemberHighestScore As New clsLocalMIDIFileXML.strucHighestScore
        Dim YourHighestScore As New clsLocalMIDIFileXML.strucHighestScore
        ' Each score block is optional. An absent block leaves a default strucHighestScore to be
        ' passed on.
        If pr.ReadU8 = 1 Then
            MemberHighestScore.CreatTime = New Date(pr.ReadI64)
            MemberHighestScore.HitRate = pr.ReadU16
            MemberHighestScore.Score = pr.ReadU32
            MemberHighestScore.Rank = pr.ReadU32
            MemberHighestScore.Creater.MemberID = pr.ReadU32
            MemberHighestScore.Creater.NickName = pr.ReadStr
        End If
        If pr.ReadU8 = 1 Then
            YourHighestScore.CreatTime = New Date(pr.ReadI64)
            YourHighestScore.HitRate = pr.ReadU16
            YourHighestScore.Score = pr.ReadU32
            YourHighestScore.Rank = pr.ReadU32
            ' The user's own best score carries the current user's ID and nickname, which the
            ' packet does not repeat.
            YourHighestScore.Creater.MemberID = MusicWorld.CurrentUserInfo.MemberID
            YourHighestScore.Creater.NickName = MusicWorld.CurrentUserInfo.NickName
        End If
        Dim objLocalMIDIFileXML As New clsLocalMIDIFileXML
        objLocalMIDIFileXML.SaveHighestScore(intMIDIID, strTitle, intLevel, MemberHighestScore, YourHighestScore)
    End Sub

    ''' <summary>
    ''' 搜索MIDI的应答，填入frmDownloadMIDI的共享变量
    ''' </summary>
    Private Sub HandleSearchMIDI(ByVal pr As PacketReader)
        Dim intPageCount As Integer = pr.ReadU16
        Dim intCount As Integer = pr.ReadU8
        ' A count of 0 gives an empty array.
        Dim arrayInfo(intCount - 1) As frmDownloadMIDI.strucDownloadMIDIInfo
        For i As Integer = 0 To intCount - 1
            With arrayInfo(i)
                .ID = pr.ReadU32
                .MIDIName = pr.ReadStr
                .Level = pr.ReadU8
                .Fingers = (pr.ReadU8 = 1)
                .DownloadNum = pr.ReadU32
                .ReviewNum = pr.ReadU32
                .Rating = pr.ReadU8
                .CreatTime = New Date(pr.ReadI64)
                .EditTime = New Date(pr.ReadI64)
                .Uploader.MemberID = pr.ReadU32
                .Uploader.NickName = pr.ReadStr
            End With
        Next
        ' ReceiverMIDIInfo is set last, so a form polling it finds the results and page count
        ' already stored.
        frmDownloadMIDI.DownloadMIDIInfo = arrayInfo
        frmDownloadMIDI.PageCount = intPageCount
        frmDownloadMIDI.ReceiverMIDIInfo = True
    End Sub

#End Region

#Region "消息读写"

    Private Shared Function ParseEndPoint(ByVal strEndPoint As String) As IPEndPoint
        ' The string is split at the last colon. For "x:4000", x goes to IPAddress.Parse (which
        ' throws if invalid) and 4000 becomes the port; a string with no colon, including "",
        ' gives Nothing.
        Dim intColon As Integer = strEndPoint.LastIndexOf(":"c)
        If intColon < 0 Then Return Nothing
        Return New IPEndPoint(IPAddress.Parse(strEndPoint.Substring(0, intColon)), CInt(strEndPoint.Substring(intColon + 1)))
    End Function

#End Region

    ''' <summary>
    ''' 收到的聊天文本
    ''' </summary>
    Public Structure strucReceivedP2PTextInfo
        Dim SenderMemberID As Integer       '发送者ID
        Dim ReceivedTime As Date            '收到时间
        Dim ReceivedText As String          'RTF文本
    End Structure

    ''' <summary>
    ''' 音乐世界状态
    ''' </summary>
    Public Structure strucMusicWorld
        ''' <summary>
        ''' Also holds −10 while a login is pending.
        ''' </summary>
        Dim LoginServerStatus As LoginServerStatusCode          '登录状态
        Dim ConnectServerStatus As ConnectServerStatusCode      '连接状态
        Dim CurrentUserInfo As strucCurrentUserInfo             '当前用户
        ''' <summary>
        ''' Replaced as a whole by SetUserList. Packet counters are updated in place in its
        ''' elements.
        ''' </summary>
        Dim UserInfo() As strucUserInfo                         '房间中的用户,不在房间时为Nothing
        Dim RoomInfo() As strucRoomInfo                         '最近一次收到的房间目录
        Dim RoomInfoReceiveStatus As Boolean                    '已收到房间目录
        Dim RequestRoomInfotime As Date                         '请求房间目录的时间
        Dim RequestClassID As Integer                           '房间目录应答对应的请求节点
        Dim RequestZoneID As Integer
        Dim RequestRoomID As Integer
        Dim LoginRoomReceiveStatus As Boolean                   '已进入房间
        Dim RequestLoginRoomID As Integer                       '请求进入的房间
        Dim RequestLoginRoomtime As Date                        '请求进入房间的时间
        Dim LoginRoomLockCode As String                         '进入房间的锁房密码
        ''' <summary>
        ''' Set by SetUserList after each new list is stored.
        ''' </summary>
        Dim UserInfoReceiveStatus As Boolean                    '已收到新的用户列表
        Dim P2PProxyEP As IPEndPoint                            '当前代理
        Dim P2PProxySystemEp As IPEndPoint                      '服务器代理
        Dim ServertNetSpeed As Integer                          '与服务器的网速
        Dim RecordingDeviceIndex As Integer                     '录音设备
        Dim RecordingDeviceVolume As Integer
        Dim PlaybackDeviceIndex As Integer                      '放音设备
        Dim PlaybackDeviceVolume As Integer
    End Structure

    ''' <summary>
    ''' 当前登录用户
    ''' </summary>
    Public Structure strucCurrentUserInfo
        Dim MemberID As Integer                                 '0表示未登录
        Dim NickName As String
        ''' <summary>
        ''' Sent with every heartbeat, used as the logout payload, and used as the DES key for room
        ''' lock codes.
        ''' </summary>
        Dim SessionKey() As Byte                                '8字节DES密钥,未登录时为Nothing
        Dim RoomID As Integer                                   '0表示不在房间中
        ''' <summary>
        ''' Only element 0 is read in this class.
        ''' </summary>
        Dim UserEP() As IPEndPoint                              '服务器看到的本机地址
        Dim NATType As IXRAVEL_UDT.UDTClient.NATType
        Dim IsRoomMaster As Boolean
        Dim IsRoomMasterAgent As Boolean
        Dim IsRoomManager As Boolean
        Dim IsRoomMIDI As Boolean
        Dim IsRoomMic As Boolean
        Dim SendTextSetupInfo As strucSendTextSetupInfo
    End Structure

    Public Structure strucSendTextSetupInfo
        Dim SendKeyType As Integer                              '13:Enter,30:Ctrl+Enter
    End Structure

    ''' <summary>
    ''' 房间中的用户
    ''' </summary>
    Public Structure strucUserInfo
        Dim MemberID As Integer
        Dim NickName As String
        Dim Signature As String
        Dim Portrait As String                                  '头像文件名
        Dim Sex As Boolean                                      'True:男
        Dim Birth As Date
        Dim Level As Integer
        Dim IsRoomMaster As Boolean
        Dim IsRoomMasterAgent As Boolean
        Dim IsRoomManager As Boolean
        Dim IsRoomMIDI As Boolean
        Dim IsRoomMic As Boolean
        ''' <summary>
        ''' Only element 0 is used here; it decides whether sends go through the proxy.
        ''' </summary>
        Dim UserEP() As IPEndPoint
        ''' <summary>
        ''' The target of direct sends from SendToRoom.
        ''' </summary>
        Dim P2PUserEP As IPEndPoint
        Dim P2PProxyEP As IPEndPoint
        Dim P2PUDTNetSpeed As Integer
        Dim P2PProxyNetSpeed As Integer
        Dim NATType As IXRAVEL_UDT.UDTClient.NATType
        ''' <summary>
        ''' Carried over from the previous list entry by SetUserList.
        ''' </summary>
        Dim MIDILostPackNum As Integer
        Dim MIDIReceivePackNum As Integer
        Dim VoiceLostPackNum As Integer
        Dim VoiceReceivePackNum As Integer
    End Structure

    ''' <summary>
    ''' 房间目录项：RoomID=0为分类/分区节点
    ''' </summary>
    Public Structure strucRoomInfo
        Dim ClassID As Integer
        Dim ZoneID As Integer
        Dim RoomID As Integer
        Dim RoomName As String
        Dim OnlineNum As Integer
        Dim MaxNum As Integer
        Dim MinLevel As Byte
        Dim MaxLevel As Byte
        Dim MasterID As Integer
        Dim MasterNickName As String
        Dim MasterValidStartTime As Date
        Dim MasterValidEndTime As Date
        Dim Rank As Integer
        Dim NewRank As Integer
        Dim RoomRemarks As String
        Dim LockRoom As Boolean
        Dim WebPlay As Boolean
        ''' <summary>
        ''' Empty unless the viewer is the room master or a master agent.
        ''' </summary>
        Dim LockCode As String
        Dim MasterAgent() As strucMasterAgentInfo
    End Structure

    Public Structure strucMasterAgentInfo
        Dim MemberID As Integer
        Dim NickName As String
        Dim Activation As Boolean
        Dim Closed As Boolean
    End Structure

End Class
