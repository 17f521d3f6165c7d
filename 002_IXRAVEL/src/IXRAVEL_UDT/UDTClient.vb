Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Timers

Namespace IXRAVEL_UDT

''' <summary>
''' Runs a small reliable transport on one UdpClient, with three loops that never end.
''' ReceiveMessagesThread queues raw datagrams in ReceiveBuffer. HandleReceiveMessagesThread parses
''' them, updates connection state and sends ACKs. SendMessagesThread drains each connection's
''' SendBuffer through a sliding window, then drains UDPSendBuffer. The 500 ms timer keeps links
''' alive and retires idle ones. Every packet has type in byte 0, subtype in byte 1, a UInt32 pack
''' ID in bytes 2 to 5 written with BitConverter, and the payload from byte 6.
''' </summary>
Public Class UDTClient
    ''' <summary>
    ''' One socket serves every connection, for sending and receiving. Connections are told apart
    ''' only by the remote IPEndPoint.
    ''' </summary>
    Private udtClient As UdpClient                                     'Socket,接收与发送数据
    ''' <summary>
    ''' Elapsed is raised on a pool thread, so timerRefresh_Elapsed runs alongside the three worker
    ''' threads and touches the same connection array.
    ''' </summary>
    Private WithEvents timerRefresh As Timers.Timer                         '定时器，用于建立连接，保活

    '接收缓存相关
    Private ThreadReceive As Thread                                     '线程，接收 
    ''' <summary>
    ''' Consumes ReceiveBuffer one datagram at a time, oldest first, so packets are parsed in
    ''' arrival order.
    ''' </summary>
    Private ThreadHandleReceive As Thread                               '处理收到的数据
    ''' <summary>
    ''' An array grown by one slot per datagram and shifted left on each removal. Access is guarded
    ''' by its Locked flag through WaitAndLock.
    ''' </summary>
    Private ReceiveBuffer As strucNetBufferArrayInfo                    '接收缓存
    ''' <summary>
    ''' Holds payloads ready for the public Receive. It is guarded by SyncLock LockGate rather than
    ''' a Locked flag.
    ''' </summary>
    Private ReceiveDataBuffer As List(Of strucNetBufferInfo)            '接收返回缓存

    '发送缓存相关
    Private ThreadSend As Thread                                        '线程，发送 
    ''' <summary>
    ''' Raw datagrams queued by Send with UdpDataSend set. They bypass connections, windows and
    ''' ACKs, and each is sent once.
    ''' </summary>
    Private UDPSendBuffer As strucNetBufferArrayInfo                    '直接发送缓存

    ''' <summary>
    ''' The index into this array is the connection ID passed to most methods. DeleteUDTConnect
    ''' compacts the array, so an ID is only meaningful until the next deletion.
    ''' </summary>
    Public arrayUDTConnect() As strucUDTConnect                         '连接信息变量组

    ''' <summary>
    ''' Also serialises ReceiveDataBuffer between HandleReceiveDataPack and Receive, so the same
    ''' object guards two different things.
    ''' </summary>
    Private ReadOnly LockGate As New Object                             '缓存锁的测试与设置在它之下进行
    ''' <summary>
    ''' ACKTimeOut compares ReSendTimes &gt; 6, so a Sender resends a packet seven times and only
    ''' asks for a relink on the eighth timeout.
    ''' </summary>
    Public Const UDP_MAXRETRIES As Byte = 6                             '表示ACK的最大重试次数
    Const SEND_SYN_GAP As Short = 2000                                  '表示保持连接存活，发送间隔(单位ms)
    Const MAX_WAIT_SYN As Short = 10000                                 '表示最大的建立连接等待时间
    ''' <summary>
    ''' CreatLink deletes the connection once ReLinkTimes reaches 3. Only a completed handshake
    ''' (SYN2 handled in INIT state) resets that count.
    ''' </summary>
    Const UDP_MAXRELINKS As Byte = 3                                    '表示ack传送失败后的重试建立连接次数
    ''' <summary>
    ''' Starting retransmit timeout for a new or reset connection. Each first-try ACK lowers it by
    ''' UDP_MINRXT, and each timeout doubles it up to UDP_MAXRXT. For example, 2000 goes to 4000 and
    ''' then stays at 4000, while ACKs take it 2000 → 1800 → … → 200.
    ''' </summary>
    Const UDP_NORMALRXT As Short = 2000                                 '表示标准的超时时间（单位ms）
    Const UDP_MINRXT As Byte = 200                                      '表示最小的超时时间（单位ms）
    Const UDP_MAXRXT As Short = 4000                                    '表示最大的超时时间（单位ms）
    ''' <summary>
    ''' SendWindowSize grows by one per first-try ACK up to this cap and halves on each timeout.
    ''' Because the field is a Byte, the cap also keeps it small.
    ''' </summary>
    Const UDP_MAXSWIN As Byte = 20                                      '表示最大发送窗口

    ''' <summary>
    ''' UDTClient构造器
    ''' </summary>
    ''' <param name="LocalPort">监听端口,送0表示只有客户端(由系统选一个端口)</param>
    ''' <remarks></remarks>
    Sub New(Optional ByVal LocalPort As Integer = 0)
        ' The timer is created even when no socket is opened, but it is only started for a
        ' non-negative port. A negative LocalPort leaves the socket and all threads unset.
        timerRefresh = New Timers.Timer
        ' Port 0 lets the system pick a free port. CreatConnect later reads the chosen port back
        ' from LocalEndPoint to recognise its own address.
        If LocalPort >= 0 Then
            udtClient = New UdpClient(LocalPort)
            timerRefresh.Interval = 500                     '定时0.5秒执行一次，用于保持连接存活等
            timerRefresh.Start()
            '建立线程，用于接收数据
            ThreadReceive = New Thread(AddressOf Me.ReceiveMessagesThread)          '接收线程，用于接收数据
            ThreadReceive.Start()
            '处理收到的数据
            ThreadHandleReceive = New Thread(AddressOf Me.HandleReceiveMessagesThread)          '处理线程，用于处理收到的数据
            ThreadHandleReceive.Start()
            '建立线程，用于发送数据
            ThreadSend = New Thread(AddressOf Me.SendMessagesThread)          '发送线程，用于发送数据
            ThreadSend.Start()
        End If
    End Sub

    ''' <summary>
    ''' Waits until a buffer lock is free and takes it. The test and the set happen under LockGate,
    ''' so two threads never take the same lock together.
    ''' </summary>
    Private Sub WaitAndLock(ByRef bolLocked As Boolean)
        ' A spin lock built on Boolean fields. The flag is passed ByRef so the real structure
        ' field is tested and set inside LockGate. Callers must clear the flag themselves when
        ' done, and must not call it again for a flag they already hold, or the thread spins
        ' forever.
        Do
            SyncLock LockGate
                If Not bolLocked Then
                    bolLocked = True
                    Return
                End If
            End SyncLock
            Thread.Sleep(1)
        Loop
    End Sub

    ''' <summary>
    ''' 发送数据线程函数
    ''' </summary>
    Private Sub SendMessagesThread()
        Dim i As Integer
        ' Each pass gives every connection at most one packet, through ReadSendBuffer, and then
        ' sends at most one raw UDP datagram. One busy connection therefore cannot starve the
        ' others.
        Do While True
            Try
                If Not IsNothing(arrayUDTConnect) Then          '逐个扫描udt连接变量
                    For i = 0 To arrayUDTConnect.Length - 1
                        If Not IsNothing(arrayUDTConnect(i).SendBuffer.Buffer) Then
                            If arrayUDTConnect(i).SendBuffer.Buffer.Count > 0 Then
                                ReadSendBuffer(i)
                            Else
                                Thread.Sleep(1)
                            End If
                        Else
                            Thread.Sleep(1)
                        End If
                    Next i
                Else
                    Thread.Sleep(1)
                End If
                ' Runs after the connection scan on every pass, so raw UDP datagrams are
                ' interleaved with reliable traffic rather than waiting for it.
                If Not UDPSendBuffer.Buffer Is Nothing Then
                    ReadUDPSendBuffer()
                End If
            Catch ex As Exception
                ' An exception can escape ReadSendBuffer while it holds a connection's SendBuffer
                ' lock. Index i still points at that connection, so its flag is cleared here to
                ' let the other threads proceed.
                Debug.Print(Now() & " SendMessagesThread," & ex.Message & vbCrLf) '调试输出
                If Not IsNothing(arrayUDTConnect) Then
                    If i <= arrayUDTConnect.Length - 1 Then
                        If Not IsNothing(arrayUDTConnect(i).SendBuffer.Buffer) Then
                            If arrayUDTConnect(i).SendBuffer.Locked = True Then
                                arrayUDTConnect(i).SendBuffer.Locked = False
                            End If
                        End If
                    End If
                End If
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' 直接发送
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReadUDPSendBuffer()
        ' Dequeues the first raw datagram: it copies the bytes and target, then shifts the array
        ' left by one under the lock. With one item left, the queue becomes Nothing rather than an
        ' empty array, which is what the caller's Nothing check expects.
        Dim bytSend As Byte() = UDPSendBuffer.Buffer(0).Buffer
        Dim epSendnation As IPEndPoint = UDPSendBuffer.Buffer(0).IPEP               '目标
        '锁定
        WaitAndLock(UDPSendBuffer.Locked)
        If UDPSendBuffer.Buffer.Length <= 1 Then                   '删除掉第1个连接信息
            UDPSendBuffer.Buffer = Nothing
        Else
            ' Shifting left and then shrinking the upper bound by one. For example, five entries
            ' become four, with entry 1 now at index 0.
            Array.Copy(UDPSendBuffer.Buffer, 1, UDPSendBuffer.Buffer, 0, UDPSendBuffer.Buffer.Length - 1)
            ReDim Preserve UDPSendBuffer.Buffer(UDPSendBuffer.Buffer.Length - 2)    '数组自动长度自动减1
        End If
        '解锁
        UDPSendBuffer.Locked = False
        '发送数据包
        If udtClient.Client.Poll(-1, SelectMode.SelectWrite) Then
            ' The lock is already released, so the wait in Poll(-1, SelectWrite), which has no
            ' time limit, blocks only this thread and not writers of the queue.
            udtClient.Send(bytSend, bytSend.Length, epSendnation)
        End If
    End Sub

    ''' <summary>
    ''' 读取第i个连接的发送缓存
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReadSendBuffer(ByVal intUDTConnectID As Integer)
        ' Chooses at most one packet of connection intUDTConnectID to transmit, or retransmit, on
        ' this pass. It holds SendBuffer.Locked while choosing and releases it before the socket
        ' call. Chosen packets land in strucSend; if strucSend.Buffer is still Nothing at
        ' SendPack, the thread sleeps 1 ms instead of sending.
        Dim strucSend As New strucNetBufferInfo        '临时变量，准备组发送包
        Dim strucSendUDP_SWindow As StrucUDP_SWindow    '组发送窗口
        Dim arrayPackID() As Byte                       '包ID转换
        Dim intSentUDP_SWindowCount As Integer          '已发送窗口个数
        With arrayUDTConnect(intUDTConnectID)
            WaitAndLock(.SendBuffer.Locked)
            '发送的流程中，第i个连接只发送一个数据包,所以这里只要找到第一个可以发送的包发走就行了
            Dim eACKTimeOutResult As ACKTimeOutResult '定义进行ACK超时处理后的动作，动作表示是否应该再次发送该ACK包，或者断掉再重新建立连接，又或者继续等待
            ' The buffer is scanned in queue order. SYN packets were inserted at index 0 by
            ' WriteSendBuffer, so control packets are looked at before queued DATA.
            For iSendBufferPack As Integer = 0 To .SendBuffer.Buffer.Count - 1    '发送缓存里的包，挨个判断
                ' ACK and raw-UDP entries need no window slot and no ACK. They are removed and
                ' sent once, with no retry.
                If .SendBuffer.Buffer(iSendBufferPack).PackType = PackType.UDPM_ACK Or .SendBuffer.Buffer(iSendBufferPack).PackType = PackType.UDPM_UDPDATA Then         '如果是ACK包，随到随发
                    strucSend = .SendBuffer.Buffer(iSendBufferPack)
                    .SendBuffer.Buffer.Remove(strucSend)
                    Exit For
                End If
                ' A packet already in the window is only resent when its own window entry, matched
                ' by PackID, has timed out. A Wait result moves the scan on to the next buffered
                ' packet.
                If .SendBuffer.Buffer(iSendBufferPack).InWindow Then        '如果已加入发送窗口
                    '搜索发送窗口，找到该元素，无论该包是ACK或SYN包，都还要再发送，所以不用删除，直接发送
                    For iSendWindowPack As Integer = 0 To .UDP_SWindow.Count - 1              '未收到ACK的发送窗口，挨个判断
                        If .UDP_SWindow.Item(iSendWindowPack).SendPackID = .SendBuffer.Buffer(iSendBufferPack).PackID Then
                            '未收到ACK,判断是否超时
                            eACKTimeOutResult = ACKTimeOut(intUDTConnectID, iSendWindowPack)
                            ' ACKTimeOut has already doubled udp_rexmt, halved the window and
                            ' counted the retry before returning ReSend. Here the only job is to
                            ' pick the packet up and jump to SendPack.
                            Select Case eACKTimeOutResult
                                Case ACKTimeOutResult.Wait '如果是等待，直接跳出检查下一个包
                                    Exit For
                                Case ACKTimeOutResult.ReSend
                                    '如果是重发，直接发走
                                    strucSend = .SendBuffer.Buffer(iSendBufferPack)
                                    GoTo SendPack
                                Case ACKTimeOutResult.ReLink
                                    '如果是重连，则准备重连
                                    .SendBuffer.Locked = False
                                    '重新建立连接
                                    CreatLink(intUDTConnectID, CreatLinkType.ReCreatLink)
                                    ' The lock was dropped before CreatLink because
                                    ' FixDataInSendBuffer inside it takes the same lock and would
                                    ' spin forever. It is taken again so the code after SendPack
                                    ' can release it as usual.
                                    WaitAndLock(.SendBuffer.Locked)
                                    Exit For
                            End Select
                        End If
                    Next iSendWindowPack
                Else                        '如果未加入发送窗口
                    '判断发送窗口是否已满
                    intSentUDP_SWindowCount = 0
                    If Not IsNothing(.UDP_SWindow) Then
                        intSentUDP_SWindowCount = .UDP_SWindow.Count
                    End If
                    ' With the default window of 1 and one packet awaiting its ACK, the count 1 is
                    ' not < 1, so the else branch below checks timeouts instead of adding a second
                    ' packet.
                    If intSentUDP_SWindowCount < .SendWindowSize Then '窗口未满
                        '如果不是DATA包，或者是DATA包且连接已建立，则加入发送窗口
                        If .SendBuffer.Buffer(iSendBufferPack).PackType <> PackType.UDPM_DATA Or (.SendBuffer.Buffer(iSendBufferPack).PackType = PackType.UDPM_DATA And .LinkState = LinkState.UDPM_FIN) Then
                            '加入发送窗口，
                            '增加PackID
                            strucSend = .SendBuffer.Buffer(iSendBufferPack)
                            ' The real pack ID is given only now, on entry to the window, and is
                            ' patched into bytes 2 to 5 of the packet. The ID set by
                            ' WriteSendBuffer is therefore replaced. A resend carries the same ID,
                            ' which lets the receiver spot duplicates.
                            strucSend.PackID = .SendPackID
                            arrayPackID = BitConverter.GetBytes(.SendPackID)
                            arrayPackID.CopyTo(strucSend.Buffer, 2)
                            strucSend.InWindow = True
                            .SendBuffer.Buffer(iSendBufferPack) = strucSend
                            ' IDs wrap from UInt32.MaxValue back to 0 rather than overflowing.
                            If .SendPackID < UInt32.MaxValue Then               '未溢出则加1
                                .SendPackID += 1
                            Else
                                .SendPackID = 0                                   '否则=0
                            End If
                            '加入待发送窗口中
                            strucSendUDP_SWindow.SendPackID = strucSend.PackID
                            strucSendUDP_SWindow.PackType = strucSend.PackType
                            strucSendUDP_SWindow.ReSendTimes = 0
                            ' SendTime is in ticks of 100 ns; ACKTimeOut divides the difference by
                            ' 10000 to compare it with udp_rexmt in milliseconds.
                            strucSendUDP_SWindow.SendTime = Now.Ticks
                            If IsNothing(.UDP_SWindow) Then
                                .UDP_SWindow = New List(Of StrucUDP_SWindow)
                            End If
                            .UDP_SWindow.Add(strucSendUDP_SWindow)
                            ' Only one new packet enters the window per call. Growth of the window
                            ' therefore shows up as more packets in flight over successive passes,
                            ' not in a single burst.
                            Exit For
                        Else
                            ' A DATA packet queued before LinkState reaches UDPM_FIN stops the
                            ' scan here. strucSend is left empty, nothing is sent, and everything
                            ' queued behind it waits for the handshake.
                            Exit For
                        End If
                    Else            '窗口满了，检查是否等待确认包，重发包
                        ' When the window is full, only the oldest window entries are examined.
                        ' The first one still within its timeout ends this inner scan with Wait,
                        ' and the outer loop goes on to the next buffered packet.
                        For iSendWindowPack As Integer = 0 To .UDP_SWindow.Count - 1              '未收到ACK的发送窗口，挨个判断
                            '依次检查窗口内的元素是否超时，超时的可以立刻发送，没有超时的则跳过等待一下个单位
                            '时候有ACK超时的需要重发
                            eACKTimeOutResult = ACKTimeOut(intUDTConnectID, iSendWindowPack)
                            Select Case eACKTimeOutResult
                                Case ACKTimeOutResult.Wait '超时了仍在等待
                                    Exit For
                                Case ACKTimeOutResult.ReSend
                                    '如果是重发，因为开始塞窗口时，可能ACK顺序原因，第一个在窗口内的可能已经ACK了
                                    '故应该检查缓存，找到需要重发的数据包重新发出
                                    strucSend = GetPackFromSendBufferByPackID(intUDTConnectID, .UDP_SWindow(iSendWindowPack).SendPackID)
                                    ' GetPackFromSendBufferByPackID looks the packet up by ID
                                    ' because window order and buffer order can differ once ACKs
                                    ' arrive out of order. If no buffered packet matches, the
                                    ' returned structure has a Nothing Buffer and SendPack just
                                    ' sleeps.
                                    GoTo SendPack         '退出整个发送窗口检查流程
                                Case ACKTimeOutResult.ReLink
                                    '如果是重连，则准备重连
                                    .SendBuffer.Locked = False
                                    '重新建立连接
                                    CreatLink(intUDTConnectID, CreatLinkType.ReCreatLink)
                                    WaitAndLock(.SendBuffer.Locked)
                                    Exit For
                            End Select
                        Next iSendWindowPack
                    End If
                End If
            Next iSendBufferPack
' Every path reaches here with SendBuffer.Locked held, by falling out of the loop, by Exit For or
' by GoTo. Releasing it before the socket wait keeps other threads from spinning on it.
SendPack:
            .SendBuffer.Locked = False
            ' A Nothing Buffer means this pass found nothing to send, whether from an empty
            ' choice, a Wait result or a relink.
            If Not IsNothing(strucSend.Buffer) Then         '发送
                If udtClient.Client.Poll(-1, SelectMode.SelectWrite) Then
                    '2013年2月1日增加Try,有偶发无故的Socket已删除或关闭错误
                    Try
                        udtClient.Send(strucSend.Buffer, strucSend.Buffer.Length, strucSend.IPEP)
                    Catch ex As Exception
                        Debug.Print(Now() & " ReadSendBuffer," & ex.Message) '调试输出
                    End Try
                Else                    '如果Socket未准备好，不能发送，则进入下一个循环发送
                End If
            Else                        '停一下
                Thread.Sleep(1)
            End If
        End With
    End Sub

    ''' <summary>
    ''' 通过缓存中的包ID反查包
    ''' </summary>
    ''' <param name="intUDTConnectID"></param>
    ''' <param name="intSendPackID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetPackFromSendBufferByPackID(ByVal intUDTConnectID As Integer, _
                                                   ByVal intSendPackID As Integer) As strucNetBufferInfo
        ' Linear search by PackID over the connection's SendBuffer. It runs under the caller's
        ' SendBuffer lock. When there is no match the function ends without Return, which yields a
        ' default strucNetBufferInfo.
        With arrayUDTConnect(intUDTConnectID)
            For i As Integer = 0 To .SendBuffer.Buffer.Count - 1
                If .SendBuffer.Buffer(i).PackID = intSendPackID Then
                    Return .SendBuffer.Buffer(i)
                End If
            Next
        End With
    End Function

    ''' <summary>
    ''' 判断发送窗口中第i个包是否超时ACK，通过IF来判断是否需要重发，需要重连的，都按TIMEOUT处理
    ''' </summary>
    ''' <param name="intUDTConnectID">udtconnectID</param>
    ''' <param name="intSWindowID">发送窗口中第几个</param>
    ''' <returns>返回是否需要等待，重发还是重连</returns>
    ''' <remarks></remarks>
    Private Function ACKTimeOut(ByVal intUDTConnectID As Integer, _
                                ByVal intSWindowID As Integer) As ACKTimeOutResult
        Dim strucSWindow As StrucUDP_SWindow
        ' Decides the fate of one window entry. Below udp_rexmt it returns Wait. A Sender past
        ' UDP_MAXRETRIES resends gets ReLink. Otherwise it applies backoff: window halved with a
        ' floor of 1, timeout doubled with a cap of 4000. The entry's time is restarted and both
        ' retry counters are raised. Example: window 5, timeout 2000 → window 2, timeout 4000.
        With arrayUDTConnect(intUDTConnectID)
            '获取包发送时间与现在时间的时间差(毫秒)，判断是否超时
            If ((Now.Ticks - .UDP_SWindow(intSWindowID).SendTime) / 10000) >= .udp_rexmt Then
                'ACK超时
                If .ConnectType = ConnectType.Sender And .UDP_SWindow(intSWindowID).ReSendTimes > UDP_MAXRETRIES Then
                    '对于连接方，连续重发6次仍然超时，需要重新建立连接
                    Return ACKTimeOutResult.ReLink                       '返回重连动作
                Else                                          '不需要重新建立连接的情景
                    '修改指数退避时间加倍,
                    .SendWindowSize = .SendWindowSize \ 2           '发送窗口退半
                    ' Integer halving of 1 gives 0, so without this floor a connection would never
                    ' again admit a packet to its window.
                    If .SendWindowSize <= 0 Then
                        .SendWindowSize = 1
                    End If
                    ' The doubling is tested before it is assigned, so udp_rexmt, a UShort, stays
                    ' at most 4000.
                    If (.udp_rexmt * 2) <= UDP_MAXRXT Then
                        .udp_rexmt = .udp_rexmt * 2
                    Else
                        .udp_rexmt = UDP_MAXRXT
                    End If
                    '重设更新发送窗口中第i个的重发时间
                    strucSWindow = .UDP_SWindow(intSWindowID)
                    strucSWindow.SendTime = Now.Ticks
                    strucSWindow.ReSendTimes = .UDP_SWindow(intSWindowID).ReSendTimes + 1             '重发次数加1
                    .UDP_SWindow(intSWindowID) = strucSWindow
                    If .AllReSendTimes < Int32.MaxValue Then            '重发总次数计数
                        .AllReSendTimes += 1
                    End If
                    '重发
                    Return ACKTimeOutResult.ReSend
                End If
            Else
                Return ACKTimeOutResult.Wait
            End If
        End With
    End Function

    ''' <summary>
    ''' 总的Receive接收
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReceiveMessagesThread()
        ' Only SocketException 10054 gets special handling here. Every other exception is printed
        ' and the loop goes on, so this thread runs until it is aborted by Close.
        Dim epSender As IPEndPoint = New IPEndPoint(IPAddress.Any, 0)
        Do While True
            Try
                ' A failed Receive leaves the endpoint as it was, so it is cleared first: the reset
                ' below must not be taken for the previous sender's.
                epSender = New IPEndPoint(IPAddress.Any, 0)
                ' Poll(-1, SelectRead) waits with no time limit for a datagram. The loop therefore
                ' sleeps in the socket rather than spinning.
                If udtClient.Client.Poll(-1, SelectMode.SelectRead) Then
                    Dim bytReceive As Byte() = udtClient.Receive(epSender)          '阻塞线程直到收到一个数据包
                    '将包添加到待处理区
                    WriteReceiveBuffer(bytReceive, epSender)
                End If
            Catch e As SocketException
                '出现10054错误(远程主机强迫关闭连接)时，删除该连接
                If e.ErrorCode = 10054 Then
                    If Not epSender.Equals(New IPEndPoint(0, 0)) Then
                        DeleteUDTConnect(epSender)
                    End If
                End If
            Catch ex As Exception
                Debug.Print(Now() & " ReceiveMessagesThread," & ex.Message & vbCrLf) '调试输出
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' 删除一个UDT连接,如果因某种原因导致删除不完整，可由保活机制清除
    ''' </summary>
    ''' <param name="RemoteIpEndPoint"></param>
    ''' <remarks></remarks>
    Public Sub DeleteUDTConnect(ByVal RemoteIpEndPoint As IPEndPoint)
        ' The send queue and window are emptied first, so that no queued packet goes out after the
        ' disconnect notice.
        DeleteDataInSendBuffer(RemoteIpEndPoint)
        Dim intUDTConnectID As Integer = GetUDTConnectID(RemoteIpEndPoint)        '获取当前TargetIPEndPoint的ID，不存在为-1
        If intUDTConnectID >= 0 Then                            '如果已有UDT连接
            ' The Disconnect SYN is written straight to the socket with Immediately True, because
            ' the connection's queue is about to disappear and nothing would ever drain it.
            SendUDPM_SYN(intUDTConnectID, UDPM_SYN_Type.UDPM_SYN_Disconnect, True)                 '首先发送一个SYN信息，告诉对方断掉连接
            arrayUDTConnect(intUDTConnectID).TargetIPEndPoint = Nothing         '置空：删除断掉的UDT连接
            ' Walking backwards removes every slot whose endpoint is Nothing, including slots
            ' emptied earlier, and shifts later slots down. Removing the last slot leaves a
            ' zero-length array, not Nothing. Any connection ID held elsewhere for a later slot
            ' now points one entry off.
            For i As Integer = arrayUDTConnect.Length - 1 To 0 Step -1
                If IsNothing(arrayUDTConnect(i).TargetIPEndPoint) Then
                    Array.Copy(arrayUDTConnect, i + 1, arrayUDTConnect, i, arrayUDTConnect.Length - i - 1)
                    ReDim Preserve arrayUDTConnect(arrayUDTConnect.Length - 2)
                End If
            Next i
        End If
    End Sub

    ''' <summary>
    ''' 将发送缓存中的包设为非窗口内并清空发送窗口，准备重发
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FixDataInSendBuffer(ByVal intUDTConnectID As Integer)
        ' Used before a new handshake. Every packet is marked as not in the window, so
        ' ReadSendBuffer will admit each one again with a fresh pack ID from the reset SendPackID.
        ' The window list is emptied so no stale timeout fires.
        Dim strucSend As strucNetBufferInfo        '临时变量，准备组发送包
        With arrayUDTConnect(intUDTConnectID)
            WaitAndLock(.SendBuffer.Locked)
            '发送缓存所有设为非窗口内
            If Not IsNothing(.SendBuffer.Buffer) Then
                For iSendBufferPack As Integer = 0 To .SendBuffer.Buffer.Count - 1
                    If .SendBuffer.Buffer(iSendBufferPack).InWindow Then
                        strucSend = .SendBuffer.Buffer(iSendBufferPack)
                        strucSend.InWindow = False
                        .SendBuffer.Buffer(iSendBufferPack) = strucSend
                    End If
                Next
            End If
            ' The lock covers only the buffer walk. UDP_SWindow is cleared outside it.
            .SendBuffer.Locked = False
            '清空发送窗口
            If Not IsNothing(.UDP_SWindow) Then
                .UDP_SWindow.Clear()
            End If
        End With
    End Sub

    ''' <summary>
    ''' 删除发送缓存与发送窗口
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DeleteDataInSendBuffer(ByVal RemoteIpEndPoint As IPEndPoint)
        ' Does nothing when the endpoint has no connection. The connection slot itself is kept;
        ' DeleteUDTConnect removes it afterwards.
        Dim intUDTConnectID As Integer = GetUDTConnectID(RemoteIpEndPoint)        '获取当前TargetIPEndPoint的ID，不存在为-1
        If intUDTConnectID >= 0 Then                            '如果已有UDT连接
            With arrayUDTConnect(intUDTConnectID)
                WaitAndLock(.SendBuffer.Locked)
                '清空发送缓存
                If Not IsNothing(.SendBuffer.Buffer) Then
                    .SendBuffer.Buffer.Clear()
                End If
                .SendBuffer.Locked = False
                '清空发送窗口
                If Not IsNothing(.UDP_SWindow) Then
                    .UDP_SWindow.Clear()
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' 将收到的包存入缓存
    ''' </summary>
    ''' <param name="arrayReceive"></param>
    ''' <param name="epSender"></param>
    ''' <remarks></remarks>
    Private Sub WriteReceiveBuffer(ByVal arrayReceive As Byte(), ByVal epSender As IPEndPoint)
        ' Appends one datagram under ReceiveBuffer.Locked. The first packet creates a one-slot
        ' array.
        WaitAndLock(ReceiveBuffer.Locked)
        If IsNothing(ReceiveBuffer.Buffer) Then
            ReDim ReceiveBuffer.Buffer(0)
        Else
            ' ReDim Preserve to the old length raises the upper bound by one. For example, Length
            ' 3 becomes indexes 0 to 3, and the new datagram goes in index 3.
            ReDim Preserve ReceiveBuffer.Buffer(ReceiveBuffer.Buffer.Length)
        End If
        ReceiveBuffer.Buffer(ReceiveBuffer.Buffer.Length - 1).Buffer = arrayReceive '存入收到的字节数组
        ReceiveBuffer.Buffer(ReceiveBuffer.Buffer.Length - 1).IPEP = epSender       '存入发送者IPendpoint
        ReceiveBuffer.Locked = False
    End Sub

    ''' <summary>
    ''' 处理接收到的数据
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub HandleReceiveMessagesThread()
        ' Polls ReceiveBuffer and handles one datagram per pass. The receive thread only appends,
        ' and this thread only removes, through DeleteFirstReceiveData.
        Do While True
            Try
                If Not IsNothing(ReceiveBuffer.Buffer) Then
                    If ReceiveBuffer.Buffer.Length > 0 Then
                        ReadReceiveBuffer()
                    Else
                        Thread.Sleep(1)
                    End If
                Else
                    Thread.Sleep(1)
                End If
            Catch ex As Exception
                Debug.Print(Now() & " HandleReceiveMessagesThread," & ex.Message & vbCrLf) '调试输出
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' 读接收缓存，
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReadReceiveBuffer()
        Dim bytReceive As Byte()
        Dim epSender As IPEndPoint
        Dim bytData As Byte()       '真实数据缓存
        Dim ePackType As Byte
        Dim ePackSubType As Byte
        Dim uint32PackID As UInt32
        Dim intUDTConnectID As Integer

        ' Takes the oldest datagram and removes it from the queue before acting on it. A datagram
        ' shorter than the 6-byte header is dropped. The lock is released before
        ' DeleteFirstReceiveData because that method takes the same lock.
        WaitAndLock(ReceiveBuffer.Locked)
        '读取第1个包中的信息
        If ReceiveBuffer.Buffer(0).Buffer.Length < 6 Then
            ReceiveBuffer.Locked = False
            DeleteFirstReceiveData()
        Else
            ' Only index 0 is read. The receive thread appends at the end under the same lock, so
            ' the head is not disturbed.
            bytReceive = ReceiveBuffer.Buffer(0).Buffer
            epSender = ReceiveBuffer.Buffer(0).IPEP
            ePackType = bytReceive(0)
            ePackSubType = bytReceive(1)
            ' The pack ID is read with the same BitConverter byte order that WriteSendBuffer and
            ' ReadSendBuffer use to write it.
            uint32PackID = BitConverter.ToUInt32(bytReceive, 2)
            ' The payload is everything after byte 5. A bare 6-byte header gives an empty array
            ' rather than Nothing.
            ReDim bytData(bytReceive.Length - 6 - 1)
            If bytData.Length > 0 Then
                Array.Copy(bytReceive, 6, bytData, 0, bytData.Length)
            End If
            ' The lock is released before any handling, because handling may send packets, delete
            ' connections or wait on other locks.
            ReceiveBuffer.Locked = False
            DeleteFirstReceiveData()
            '过滤掉未知类型的包
            If ePackType <> PackType.UDPM_ACK And ePackType <> PackType.UDPM_DATA And ePackType <> PackType.UDPM_SYN And ePackType <> PackType.UDPM_UDPDATA Then
                ' Bytes whose first value is not one of the four PackType values are ignored after
                ' their removal from the queue.
                Exit Sub
            End If
            ' Raw UDP datagrams are handed over whether or not a connection to the sender exists.
            ' Every other type needs a known connection or a first handshake.
            intUDTConnectID = GetUDTConnectID(epSender)
            If ePackType <> PackType.UDPM_UDPDATA Then
                ' From an unknown endpoint, only a ShackHand1 SYN creates a connection. Any other
                ' packet from such an endpoint is dropped without an ACK.
                If intUDTConnectID < 0 Then           '如果是对方发过来的第一个握手包
                    If ePackType = PackType.UDPM_SYN And ePackSubType = UDPM_SYN_Type.UDPM_SYN_ShackHand1 Then                  '等于对方发过来的第一个握手
                        If IsNothing(arrayUDTConnect) Then
                            ReDim arrayUDTConnect(0)
                        Else
                            ' The array grows by one slot. HandelFistShakeHands fills in that last
                            ' slot, so the new connection's ID is the old Length.
                            ReDim Preserve arrayUDTConnect(arrayUDTConnect.Length)
                        End If
                        HandelFistShakeHands(arrayUDTConnect.Length - 1, epSender)       '处理第一个握手
                    End If
                Else
                    With arrayUDTConnect(intUDTConnectID)
                        ' LinkFreeStartTime is only refreshed for packets that get past
                        ' StopReceive. The timer measures idleness from it, both for keep-alives
                        ' and for deletion.
                        If Not .StopReceive Then    '不是停止接收状态
                            '进行超时重连检查使用，记录包的接收时间
                            .LinkFreeStartTime = Now.Ticks
                            ' The receive window admits only IDs from UDP_RWindow_StartPackID to
                            ' UDP_RWindow_EndPackID, which are equal in the shown code, so exactly
                            ' one ID is expected. ACKs and handshake SYNs 1, 2 and Disconnect
                            ' bypass the check, since their IDs restart with each link.
                            If ePackType = PackType.UDPM_ACK Or (ePackType = PackType.UDPM_SYN And (ePackSubType = UDPM_SYN_Type.UDPM_SYN_ShackHand1 Or ePackSubType = UDPM_SYN_Type.UDPM_SYN_ShackHand2 Or ePackSubType = UDPM_SYN_Type.UDPM_SYN_Disconnect)) Or _
                                (uint32PackID >= .UDP_RWindow_StartPackID And uint32PackID <= .UDP_RWindow_EndPackID) Then         '如果是ACK包或窗口中ID包或第一个链接包，为待处理包
                                If ePackType = PackType.UDPM_DATA Or ePackType = PackType.UDPM_SYN Then 'DATA包或SYN包，需要回复ACK
                                    ' The ACK is sent at once, before the packet is processed. The
                                    ' window then moves to the next ID. For example, accepting ID
                                    ' 7 makes the window 8..8, so data is delivered strictly in
                                    ' order.
                                    SendUDPM_ACK(intUDTConnectID, uint32PackID)                '回复ack包
                                    .UDP_RWindow_StartPackID = uint32PackID + 1
                                    .UDP_RWindow_EndPackID = uint32PackID + 1
                                End If
                                Select Case ePackType
                                    Case PackType.UDPM_ACK          'ACK包
                                        For i As Integer = 0 To .UDP_SWindow.Count - 1
                                            If .UDP_SWindow.Item(i).SendPackID = uint32PackID Then
                                                ' NetSpeed is an exponential average, in ticks, of
                                                ' the send-to-ACK time. For example, an old value of
                                                ' 4000 and a new sample of 2000 give 3000.
                                                .NetSpeed = (.NetSpeed + (Now.Ticks - .UDP_SWindow.Item(i).SendTime)) \ 2      '计算速度，取前后2次的平均值
                                                ' Only an ACK for a packet never resent grows the
                                                ' window and shortens the timeout. After a resend it
                                                ' is unclear which copy is being acknowledged.
                                                If .UDP_SWindow.Item(i).ReSendTimes = 0 Then        '只计算第1次的发-收间差
                                                    '增加发送窗口
                                                    If .SendWindowSize < UDP_MAXSWIN Then           '发送窗口+1
                                                        .SendWindowSize += 1
                                                    End If
                                                    '减小超时等待时间
                                                    If (.udp_rexmt - UDP_MINRXT) >= UDP_MINRXT Then     '每次减200毫秒
                                                        .udp_rexmt = .udp_rexmt - UDP_MINRXT
                                                    Else
                                                        .udp_rexmt = UDP_MINRXT
                                                    End If
                                                End If
                                                ' Only the removal is locked; the search runs
                                                ' unlocked. The lock is needed because
                                                ' ReadSendBuffer and FixDataInSendBuffer also change
                                                ' UDP_SWindow under SendBuffer.Locked.
                                                WaitAndLock(.SendBuffer.Locked)
                                                .UDP_SWindow.Remove(.UDP_SWindow.Item(i))           '收到ACK后移除该发送窗元素
                                                .SendBuffer.Locked = False
                                                Exit For
                                            End If
                                        Next
                                        '收到ACK后移除发送缓存中的包
                                        For i As Integer = 0 To .SendBuffer.Buffer.Count - 1
                                            ' The buffer entry is removed only if it is in the
                                            ' window. An ID left over from before a relink, still
                                            ' sitting outside the window, is not taken out by a
                                            ' late ACK.
                                            If .SendBuffer.Buffer.Item(i).PackID = uint32PackID And .SendBuffer.Buffer.Item(i).InWindow Then
                                                WaitAndLock(.SendBuffer.Locked)
                                                .SendBuffer.Buffer.Remove(.SendBuffer.Buffer.Item(i))           '收到ACK后移除该发送缓存元素
                                                .SendBuffer.Locked = False
                                                Exit For
                                            End If
                                        Next
                                    Case PackType.UDPM_SYN          'SYN包
                                        '处理握手，保活，断连与重连
                                        Select Case ePackSubType
                                            ' A repeated first handshake on a known link resets it
                                            ' in place as the receiving side. It keeps the same
                                            ' slot and ID.
                                            Case UDPM_SYN_Type.UDPM_SYN_ShackHand1  '第一次握手包
                                                HandelFistShakeHands(intUDTConnectID, epSender)
                                            Case UDPM_SYN_Type.UDPM_SYN_ShackHand2  '第二次握手包
                                                ' Only the initiator in INIT state answers with SYN3
                                                ' and moves to FIN. A duplicate SYN2 after that has
                                                ' been acknowledged by the code above but changes
                                                ' nothing.
                                                If .LinkState = LinkState.UDPM_INIT Then
                                                    SendUDPM_SYN(intUDTConnectID, UDPM_SYN_Type.UDPM_SYN_ShackHand3, False) '给发送方发第3次握手包
                                                    .LinkState = LinkState.UDPM_FIN            '设置为FIN，已建立连接
                                                    .ReLinkTimes = 0
                                                End If
                                            Case UDPM_SYN_Type.UDPM_SYN_ShackHand3  '第三次握手包  
                                                ' The receiving side in UDPM_SYN state reaches FIN
                                                ' on SYN3. From then on, DATA packets it queued can
                                                ' enter its send window.
                                                If .LinkState = LinkState.UDPM_SYN Then
                                                    .LinkState = LinkState.UDPM_FIN            '设置为FIN，已建立连接
                                                End If
                                            Case UDPM_SYN_Type.UDPM_SYN_Live  '保活
                                                ' A keep-alive on a link that is not established
                                                ' tells the peer to redo the handshake. The peer's
                                                ' Reconnect handler calls CreatLink.
                                                If .LinkState <> LinkState.UDPM_FIN Then    '如果已建立连接则直接忽略
                                                    SendUDPM_SYN(intUDTConnectID, UDPM_SYN_Type.UDPM_SYN_Reconnect, False) '给发送方发重连请求包
                                                End If
                                            Case UDPM_SYN_Type.UDPM_SYN_Disconnect  '断连
                                                ' The peer asked to disconnect. DeleteUDTConnect
                                                ' also sends a Disconnect SYN back, which the peer,
                                                ' already gone, will treat as coming from an unknown
                                                ' endpoint and ignore.
                                                DeleteUDTConnect(epSender)
                                            Case UDPM_SYN_Type.UDPM_SYN_Reconnect  '重连
                                                '需要重连
                                                CreatLink(intUDTConnectID, CreatLinkType.ReCreatLink)
                                        End Select
                                    Case PackType.UDPM_DATA          'DATA包
                                        HandleReceiveDataPack(bytData, epSender)
                                End Select
                            ElseIf uint32PackID < .UDP_RWindow_StartPackID Then
                                ' An ID below the window is a duplicate, sent again because our
                                ' earlier ACK was lost. It is acknowledged again but not delivered
                                ' twice. An ID above the window falls through and is dropped
                                ' without an ACK, so the sender resends it later.
                                SendUDPM_ACK(intUDTConnectID, uint32PackID)
                            Else        '不在接收窗口中，且不小于接收窗口下限，丢包
                            End If
                        End If
                    End With
                End If
            Else                            'PackType.UDPM_UDPDATA
                'UDP包，直接给程序
                HandleReceiveDataPack(bytData, epSender)
            End If
        End If
    End Sub

    ''' <summary>
    ''' 处理第一个握手
    ''' </summary>
    ''' <param name="intUDTConnectID">连接ID</param>
    ''' <param name="epSender">包来源</param>
    ''' <remarks></remarks>
    Private Sub HandelFistShakeHands(ByVal intUDTConnectID As Integer, _
                                     ByVal epSender As IPEndPoint)

        ' Resets the slot as the receiving side of a new link. Queued packets are kept but moved
        ' out of the window, and they will be renumbered from 0. SYN1 always has ID 0, so ACK 0 is
        ' sent at once. The window then expects ID 1, which is the initiator's SYN3, and SYN2 is
        ' queued.
        With arrayUDTConnect(intUDTConnectID)
            '20140815修改，Fix掉原连接的发送缓存与发送窗口直接ACK重发
            FixDataInSendBuffer(intUDTConnectID)
            '初始化连接信息
            .ConnectType = ConnectType.Receiver
            .TargetIPEndPoint = epSender
            .LinkState = LinkState.UDPM_SYN
            ' This side's own ID sequence restarts at 0, so the SYN2 queued below gets ID 0 in the
            ' initiator's receive window.
            .SendPackID = 0
            .SendWindowSize = 1
            .udp_rexmt = UDP_NORMALRXT
            .UDP_RWindow_StartPackID = 0
            .UDP_RWindow_EndPackID = 0
            .FirstConnectTime = Now.Ticks
            .LinkFreeStartTime = Now.Ticks      '记录第一次连接时间和连接空闲期起始时间
            .StopReceive = False
            '回复ACK
            SendUDPM_ACK(intUDTConnectID, 0)
            '修改接收窗口大小，允许接收1个
            .UDP_RWindow_StartPackID = 1
            .UDP_RWindow_EndPackID = 1
            '发送第二次握手
            SendUDPM_SYN(intUDTConnectID, UDPM_SYN_Type.UDPM_SYN_ShackHand2, False)
        End With
    End Sub

    ''' <summary>
    ''' 删除第一个接收数据
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DeleteFirstReceiveData()
        ' Removes the head of ReceiveBuffer. With one entry left the buffer becomes Nothing, which
        ' HandleReceiveMessagesThread treats as empty.
        WaitAndLock(ReceiveBuffer.Locked)
        If Not IsNothing(ReceiveBuffer.Buffer) Then
            If ReceiveBuffer.Buffer.Length <= 1 Then                   '删除掉第1个连接信息
                ReceiveBuffer.Buffer = Nothing
            Else
                Array.Copy(ReceiveBuffer.Buffer, 1, ReceiveBuffer.Buffer, 0, ReceiveBuffer.Buffer.Length - 1)
                ReDim Preserve ReceiveBuffer.Buffer(ReceiveBuffer.Buffer.Length - 2)    '数组自动长度自动减1
            End If
        End If
        ReceiveBuffer.Locked = False
    End Sub

    ''' <summary>
    ''' 查询第i个UDT连接的ID不存在为-1
    ''' </summary>
    ''' <param name="epConnect"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetUDTConnectID(ByVal epConnect As IPEndPoint) As Integer
        ' Linear search by endpoint equality, meaning address and port. Slots with a Nothing
        ' endpoint are skipped, and the first match wins.
        GetUDTConnectID = -1
        If Not IsNothing(arrayUDTConnect) Then
            For i As Integer = 0 To arrayUDTConnect.Length - 1
                If Not IsNothing(arrayUDTConnect(i).TargetIPEndPoint) Then
                    If arrayUDTConnect(i).TargetIPEndPoint.Equals(epConnect) Then
                        GetUDTConnectID = i
                        Exit Function
                    End If
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' 处理收到的数据包
    ''' </summary>
    ''' <param name="arrayReceive"></param>
    ''' <param name="epSender"></param>
    ''' <remarks></remarks>
    Private Sub HandleReceiveDataPack(ByVal arrayReceive As Byte(), _
                                      ByVal epSender As IPEndPoint)
        ' The ByVal structure copy and the list are only touched inside LockGate, because Receive
        ' on the caller's thread removes from the same list.
        Dim strucReceiveBuffer As New strucNetBufferInfo
        strucReceiveBuffer.Buffer = arrayReceive
        strucReceiveBuffer.IPEP = epSender
        SyncLock LockGate                               'Receive takes from the list on another thread
            If IsNothing(ReceiveDataBuffer) Then
                ReceiveDataBuffer = New List(Of strucNetBufferInfo)
            End If
            ReceiveDataBuffer.Add(strucReceiveBuffer)       '返回数据格式
        End SyncLock
    End Sub

    ''' <summary>
    ''' UDTClient接收函数，可以不断从缓存中获取数据，并返回连接信息
    ''' </summary>
    ''' <param name="remoteEP"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Receive(ByRef remoteEP As IPEndPoint) As Byte()
        ' Blocks the caller, checking every 10 ms, until a payload is queued. It then returns the
        ' oldest payload and sets remoteEP to its sender. There is no timeout, and an empty
        ' payload comes back as a zero-length array.
        Dim bytReceive() As Byte = Nothing
        Dim strucReceiveBuffer As strucNetBufferInfo
        Do While True
            If Not IsNothing(ReceiveDataBuffer) Then
                If ReceiveDataBuffer.Count > 0 Then
                    SyncLock LockGate
                        strucReceiveBuffer = ReceiveDataBuffer(0)
                        remoteEP = strucReceiveBuffer.IPEP        '发送者终端
                        bytReceive = strucReceiveBuffer.Buffer    '接收内容
                        ReceiveDataBuffer.Remove(strucReceiveBuffer)    '清除第一个内容
                    End SyncLock
                    Return bytReceive
                Else                    '队列中为空，增加数据包的获取等待时间
                    Thread.Sleep(10)
                End If
            Else
                Thread.Sleep(10)
            End If
        Loop
    End Function

    ''' <summary>
    ''' 创建到目标的UDT连接，判断目标地址是否为本机的方法：1，目标等于127.0.0.1 2, 目标等于本机各个地址之一，是本机则返回-1
    ''' </summary>
    ''' <param name="epTarget"></param>
    ''' <remarks></remarks>
    Public Function CreatConnect(ByVal epTarget As IPEndPoint) As Integer
        ' Returns -1 when the target is this socket itself, and 0 otherwise, not the connection
        ' ID. Callers look the ID up again with GetUDTConnectID.
        Dim i As Integer
        Dim intIpEndPointID As Integer
        Dim ipepAddress As IPEndPoint
        Dim ipHostEntry As IPHostEntry
        ' A DNS lookup of the local host name runs on every call, to get all local addresses.
        ipHostEntry = Dns.GetHostEntry(Dns.GetHostName)
        '判断地址是不是本机地址，
        For i = 0 To ipHostEntry.AddressList.Length - 1
            '只判断非IPv6地址
            If ipHostEntry.AddressList(i).AddressFamily <> AddressFamily.InterNetworkV6 And Not ipHostEntry.AddressList(i).IsIPv6LinkLocal Then
                ' Each local non-IPv6 address is paired with the port this socket is bound to. A
                ' match on both address and port means the target is this socket.
                ipepAddress = New IPEndPoint(ipHostEntry.AddressList(i), CType(udtClient.Client.LocalEndPoint, IPEndPoint).Port)
                If (epTarget.Equals(ipepAddress) Or epTarget.Equals(New IPEndPoint(IPAddress.Parse("127.0.0.1"), ipepAddress.Port))) Then      'IP和端口都一样,如果是本机IP或127.0.0.1返回-1 
                    Return -1
                End If
            End If
        Next
        '如果非本机地址
        If Not IsNothing(arrayUDTConnect) Then
            ' When no slot matches, the For loop ends with i equal to Length, and the tests that
            ' follow use that to mean "not found".
            For i = 0 To arrayUDTConnect.Length - 1
                If arrayUDTConnect(i).TargetIPEndPoint.Equals(epTarget) Then
                    intIpEndPointID = i
                    Exit For
                End If
            Next
            ' A slot with a Nothing endpoint is reused before the array is grown.
            If i = arrayUDTConnect.Length Then
                For i = 0 To arrayUDTConnect.Length - 1
                    If arrayUDTConnect(i).TargetIPEndPoint.Equals(Nothing) Then
                        arrayUDTConnect(i).TargetIPEndPoint = epTarget
                        intIpEndPointID = i
                        Exit For
                    End If
                Next
                If i = arrayUDTConnect.Length Then
                    ReDim Preserve arrayUDTConnect(arrayUDTConnect.Length)      'array加长
                    arrayUDTConnect(arrayUDTConnect.Length - 1).TargetIPEndPoint = epTarget
                    intIpEndPointID = arrayUDTConnect.Length - 1
                End If
            End If
        Else
            ReDim arrayUDTConnect(0)
            arrayUDTConnect(arrayUDTConnect.Length - 1).TargetIPEndPoint = epTarget
            intIpEndPointID = arrayUDTConnect.Length - 1
        End If

        ' ConnectType is not set here. A newly grown slot has the default value 0, which is
        ' Sender, so the timer's keep-alive logic applies to it.
        With arrayUDTConnect(intIpEndPointID)
            .SendWindowSize = 1
            .udp_rexmt = UDP_NORMALRXT                                          '默认超时时间2000ms
            .UDP_RWindow_StartPackID = 0                                        '默认接收缓存中包ID的窗口下限
            .UDP_RWindow_EndPackID = 0                                          '默认接收缓存中包ID的窗口上限
            .FirstConnectTime = Now.Ticks
            .StopReceive = False                                                '连接建立，开始接收
        End With
        'UDP握手
        CreatLink(intIpEndPointID, CreatLinkType.NewCreatLink)       '发送第一个SYN包
        ' The handshake has only been queued here. Data sent right after this call waits in
        ' SendBuffer until LinkState becomes UDPM_FIN.
        Return 0
    End Function

    ''' <summary>
    ''' 第一次创建连接或重新创建连接
    ''' </summary>
    ''' <param name="intUDTConnectID">第i个连接，准备建立或发送SYN</param>
    ''' <param name="CreatLinkType"></param>
    ''' <remarks></remarks>
    Private Sub CreatLink(ByVal intUDTConnectID As Integer, ByVal CreatLinkType As CreatLinkType)
        ' Restarts the handshake as initiator: the window is cleared, state goes back to INIT and
        ' pack IDs restart at 0. SYN1 is queued at the front of SendBuffer. A relink raises
        ' ReLinkTimes and, on the third attempt in a row, deletes the connection instead.
        With arrayUDTConnect(intUDTConnectID)
            '将发送缓存中的包设为非窗口内并清空发送窗口
            FixDataInSendBuffer(intUDTConnectID)
            If CreatLinkType = CreatLinkType.ReCreatLink Then
                ' Both counters stop at their type's limit instead of overflowing.
                If .ReLinkTimes < 255 Then .ReLinkTimes += 1
                If .AllReLinkTimes < Int32.MaxValue Then
                    .AllReLinkTimes += 1
                End If
                '如果连续重连次数大于等于3，不再重连，删除连接
                If .ReLinkTimes >= UDP_MAXRELINKS Then
                    ' The method ends after deleting, because the slot may have been removed from
                    ' arrayUDTConnect and intUDTConnectID may now point at another connection.
                    DeleteUDTConnect(.TargetIPEndPoint)
                    Exit Sub
                End If
            End If
            ' The receive window is not reset here. It is set again when the peer's SYN2, which
            ' bypasses the window check, is acknowledged.
            .LinkState = LinkState.UDPM_INIT
            .SendPackID = 0                                                     '包ID=0
            '发送第一次握手
            SendUDPM_SYN(intUDTConnectID, UDPM_SYN_Type.UDPM_SYN_ShackHand1, False)
        End With
    End Sub

    ''' <summary>
    ''' 写UDP发送缓存
    ''' </summary>
    ''' <param name="arraySend"></param>
    ''' <param name="epTarget"></param>
    ''' <remarks></remarks>
    Private Sub WriteUDPSendBuffer(ByVal epTarget As EndPoint, _
                                   ByVal arraySend() As Byte)
        '组成一个数据包
        '检查缓存
        Dim byteSend() As Byte
        ' Builds a raw datagram with the same 6-byte header, with type UDPM_UDPDATA and pack ID 0,
        ' and appends it to UDPSendBuffer under its lock. A Nothing payload sends a bare header.
        Dim arrayPackID() As Byte
        '加锁
        WaitAndLock(UDPSendBuffer.Locked)
        If IsNothing(arraySend) Then
            ReDim byteSend(5)           '改为不定长，并去除长度位
        Else
            ' The size is the header plus the payload. For example, a 10-byte payload gives upper
            ' bound 15, which is 16 bytes.
            ReDim byteSend(arraySend.Length + 5)
        End If
        '第1字节包类型定义
        byteSend(0) = PackType.UDPM_UDPDATA
        '第2字节包子类型定义
        byteSend(1) = UDPM_SYN_Type.UDPM_SYN_Null
        '3,4,5,6字节为包ID
        arrayPackID = BitConverter.GetBytes(0UI)
        arrayPackID.CopyTo(byteSend, 2)
        If Not IsNothing(arraySend) Then
            arraySend.CopyTo(byteSend, 6)
        End If

        '写到发送缓存里
        If UDPSendBuffer.Buffer Is Nothing Then
            ReDim UDPSendBuffer.Buffer(0)
        Else
            ReDim Preserve UDPSendBuffer.Buffer(UDPSendBuffer.Buffer.Length)
        End If
        With UDPSendBuffer.Buffer(UDPSendBuffer.Buffer.Length - 1)
            .Buffer = byteSend
            .IPEP = epTarget
            .PackID = 0
            .PackType = PackType.UDPM_UDPDATA
            .PackSubType = UDPM_SYN_Type.UDPM_SYN_Null
            .InWindow = False
        End With
        '解锁
        UDPSendBuffer.Locked = False
    End Sub

    ''' <summary>
    ''' 写发送缓存
    ''' </summary>
    ''' <param name="PackType">包类型ACK/SYN/DATA/UDPDATA</param>
    ''' <param name="PackSubType">包子类型SYN1,2,3,4,5空包//下面为DATA包时包ID    ''' 
    ''' 包第一字节类型，0的第2字节0空包，1SYN第二字节为子类型，类型定义见enum，2DATA第二字节仍为空（第一版，预定义，每一个包DATA包只包含单个用户层数据
    ''' 包类型定义
    ''' 1,SYN第一字节为1
    ''' 子类型定义：1为第1次握手，2为第2次握手，3为第3次握手，，根据state定义获取子类型，但是第2，3类型不记录，只记录1,4/5
    ''' 4,记录重连
    ''' 5,记录主动断开连接
    ''' 2,DATA第一字节为2，第二字节无定义(未来的版本中打算尝试一个包中包含多个用户数据缓存，这里第二字节可能解释DATA包计数
    ''' 后4字节为包ID(bit32整数)，用于回复ACK
    ''' 3,Ack第一字节为0,第二字节无定义(未来可能定义ACK子类型)，后4字节为回复的DATA包ID
    ''' 2014年1月21日增加，添加第1字节3，UDP发送
    ''' </param>
    ''' <param name="intUDTConnectID">第几个连接,发送缓存中增加i信息</param>
    ''' <param name="arraySend">可以为空发送内容，非空包括用户数据</param>
    ''' <param name="ACKPackID">收到ack包的id</param>
    ''' <remarks>并发安全，添加锁</remarks>
    Private Sub WriteSendBuffer(ByVal PackType As PackType, _
                                ByVal PackSubType As UDPM_SYN_Type, _
                                ByVal intUDTConnectID As Integer, _
                                ByVal arraySend() As Byte, _
                                Optional ByVal ACKPackID As UInt32 = 0, _
                                Optional ByVal Immediately As Boolean = False)        '2014年8月28日修改,ACK包包ID,默认等于0
        ' Builds the 6-byte header plus the payload and either sends it at once or queues it on
        ' the connection's SendBuffer, all under SendBuffer.Locked. Queued packets are sent later
        ' by ReadSendBuffer, which assigns the real pack ID when the packet enters the window.
        Dim byteSend() As Byte
        Dim arrayPackID() As Byte
        Dim strucSend As strucNetBufferInfo
        With arrayUDTConnect(intUDTConnectID)
            '检查缓存
            '加锁
            WaitAndLock(.SendBuffer.Locked)
            If IsNothing(arraySend) Then
                ReDim byteSend(5)           '改为不定长，并去除长度位
            Else
                ' ReDim takes the upper bound, so Length + 5 gives Length + 6 bytes.
                ReDim byteSend(arraySend.Length + 5)
            End If
            '第1字节包类型定义
            byteSend(0) = PackType
            '第2字节包子类型定义
            byteSend(1) = PackSubType
            '如果是ACK包，则为回复的包ID
            If PackType = PackType.UDPM_ACK Then
                ' For an ACK, bytes 2 to 5 carry the acknowledged ID. For other packets they stay
                ' 0 until ReadSendBuffer patches in the window ID.
                arrayPackID = BitConverter.GetBytes(ACKPackID)
            Else
                arrayPackID = BitConverter.GetBytes(0UI)
            End If
            '3,4,5,6字节为包ID
            arrayPackID.CopyTo(byteSend, 2)
            If Not IsNothing(arraySend) Then
                arraySend.CopyTo(byteSend, 6)
            End If
            '以上为发送包的组包,构建发送包结构
            strucSend.Buffer = byteSend
            strucSend.IPEP = .TargetIPEndPoint
            ' Provisional only; ReadSendBuffer overwrites PackID when the packet enters the
            ' window.
            strucSend.PackID = .SendPackID
            strucSend.PackType = PackType
            strucSend.PackSubType = PackSubType
            strucSend.InWindow = False
            '加入到发送缓存队列中
            If IsNothing(.SendBuffer.Buffer) Then                   '发送缓存
                .SendBuffer.Buffer = New List(Of strucNetBufferInfo)
            End If
            ' Immediate packets skip the queue and window, so they get no retry and no ACK
            ' tracking. The socket call is made while SendBuffer.Locked is still held.
            If Immediately Then
                If udtClient.Client.Poll(-1, SelectMode.SelectWrite) Then
                    Try
                        udtClient.Send(strucSend.Buffer, strucSend.Buffer.Length, strucSend.IPEP)
                    Catch ex As Exception
                        Debug.Print(Now() & " WriteSendBuffer," & ex.Message) '调试输出
                    End Try
                End If
            Else
                ' SYNs go to the front, so a handshake or control packet is admitted before DATA
                ' already waiting in the queue.
                If PackType = PackType.UDPM_SYN Then
                    .SendBuffer.Buffer.Insert(0, strucSend)
                Else
                    .SendBuffer.Buffer.Add(strucSend)
                End If
            End If
            '解锁
            .SendBuffer.Locked = False
        End With
    End Sub

    ''' <summary>
    ''' 发送SYN包 
    ''' </summary>
    ''' <param name="intUDTConnectID">第几个连接的包</param>
    ''' <param name="SYNType"></param>
    ''' <remarks></remarks>
    Private Sub SendUDPM_SYN(ByVal intUDTConnectID As Integer, _
                             ByVal SYNType As UDPM_SYN_Type, _
                             Optional ByVal Immediately As Boolean = False)
        ' A zero ACK ID and no payload. Queued SYNs are then subject to window admission, timeouts
        ' and resends like DATA.
        WriteSendBuffer(PackType.UDPM_SYN, SYNType, intUDTConnectID, Nothing, 0, Immediately)
    End Sub

    ''' <summary>
    ''' 发送ACK包
    ''' </summary>
    ''' <param name="intUDTConnectID"></param>
    ''' <param name="ACKPackID"></param>
    ''' <remarks></remarks>
    Private Sub SendUDPM_ACK(ByVal intUDTConnectID As Integer, _
                             ByVal ACKPackID As UInt32)
        ' ACKs are always sent immediately. They carry the acknowledged ID in bytes 2 to 5 and are
        ' never resent.
        WriteSendBuffer(PackType.UDPM_ACK, UDPM_SYN_Type.UDPM_SYN_Null, intUDTConnectID, Nothing, ACKPackID, True)
    End Sub

    ''' <summary>
    ''' 关闭所有UDT连接
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Close()
        ' Each connection is sent a Disconnect SYN and removed. Walking backwards keeps the
        ' indices still to be visited valid while DeleteUDTConnect compacts the array.
        If Not IsNothing(arrayUDTConnect) Then
            For i As Integer = arrayUDTConnect.Length - 1 To 0 Step -1
                '断掉所有UDT连接
                DeleteUDTConnect(arrayUDTConnect(i).TargetIPEndPoint)
            Next
        End If
        ' The threads are aborted before the shared fields are set to Nothing, so their loops do
        ' not run against the cleared state.
        ThreadSend.Abort()
        ThreadReceive.Abort()
        ThreadHandleReceive.Abort()

        ' Setting a structure to Nothing resets it to its default, so ReceiveBuffer's Buffer and
        ' Locked fields are cleared as well.
        ReceiveBuffer = Nothing
        ReceiveDataBuffer = Nothing
        arrayUDTConnect = Nothing
        udtClient.Close()
    End Sub

    ''' <summary>
    ''' NET/Socket为同步发送方法，即函数返回表明网络栈拷贝完全部数据后函数才返回，数据已提交网络协议缓存，何时发送已与程序无关，
    ''' udt异步发送函数,稍修改了一下变量名，防止冲突
    ''' </summary>
    ''' <param name="dgram"></param>
    ''' <param name="bytes"></param>
    ''' <param name="endPoint"></param>
    ''' <param name="UdpDataSend"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Send(ByVal dgram() As Byte, _
                         ByVal bytes As Integer, _
                         ByVal endPoint As IPEndPoint, _
                         Optional ByVal UdpDataSend As Boolean = False) As Integer                  'UdpDataSend是否是UDP包
        ' Returns bytes on success and -1 only when the target is this socket. The return value
        ' means the data was queued, not delivered.
        Dim intIpEndPointID As Integer
        Dim intRetVal As Integer
        intRetVal = -1
        ' Reliable sends first find or create the connection, then queue a DATA packet. The first
        ' Send to a new endpoint starts the handshake itself.
        If Not UdpDataSend Then                        '不是发送UDP包，则创建UDT连接
            intIpEndPointID = GetUDTConnectID(endPoint)              '获取idx
            If intIpEndPointID < 0 Then                         '没有则创建；  
                ' CreatConnect gives 0 rather than the index, so the ID is looked up again after
                ' it.
                If CreatConnect(endPoint) < 0 Then
                    Return intRetVal '创建不成功则退出
                End If
                intIpEndPointID = GetUDTConnectID(endPoint)
            End If
            If intIpEndPointID >= 0 Then
                '状态判断 
                WriteSendBuffer(PackType.UDPM_DATA, UDPM_SYN_Type.UDPM_SYN_Null, intIpEndPointID, dgram, , False)
                ' The count is the caller's bytes argument, while the whole dgram array is what
                ' gets queued.
                intRetVal = bytes
            End If
        Else                                        'UDP包，不做处理，直接发送原来的包
            WriteUDPSendBuffer(endPoint, dgram)
            intRetVal = bytes
        End If
        Return intRetVal
    End Function

    ''' <summary>
    ''' 定时保活
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub timerRefresh_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles timerRefresh.Elapsed
        ' Stopping first means a slow pass cannot overlap the next Elapsed event. The timer is
        ' restarted only after the pass, so passes run 500 ms apart from their end.
        timerRefresh.Stop()     '停止计时

        Try
            Dim i As Integer
            If Not IsNothing(arrayUDTConnect) Then
                ' Backwards, because a connection deleted below shifts only the ones already checked.
                For i = arrayUDTConnect.Length - 1 To 0 Step -1
                    With arrayUDTConnect(i)
                        ' Only the initiating side sends keep-alives and relinks. The receiving
                        ' side just deletes the link after long silence.
                        If .ConnectType = ConnectType.Sender Then
                            '连接方：空闲超过2秒则在已建立连接时发送保活SYN包
                            If ((Now.Ticks - .LinkFreeStartTime) / 10000) > SEND_SYN_GAP Then
                                ' After more than 2000 ms without an accepted packet, an
                                ' established link gets an immediate Live SYN. The peer's ACK
                                ' refreshes LinkFreeStartTime.
                                If .LinkState = LinkState.UDPM_FIN Then
                                    SendUDPM_SYN(i, UDPM_SYN_Type.UDPM_SYN_Live, True)
                                End If
                                '检查连接是否超时，超时则主动重连
                                If ((Now.Ticks - .LinkFreeStartTime) / 10000) > MAX_WAIT_SYN Then
                                    '重连
                                    .LinkFreeStartTime = Now.Ticks + 200000000
                                    ' Before relinking, the idle clock is moved 200000000 ticks
                                    ' (20 s) into the future. The next relink therefore needs 30 s
                                    ' of silence instead of 10, which gives the new handshake time
                                    ' to finish.
                                    CreatLink(i, CreatLinkType.ReCreatLink)
                                End If
                            Else
                                Thread.Sleep(1)
                            End If
                        Else
                            ' A receiving side with more than 72000 ms (72 s) of silence is
                            ' deleted, with a Disconnect SYN sent to the peer.
                            If ((Now.Ticks - .LinkFreeStartTime) / 10000) > 72000 Then
                                DeleteUDTConnect(.TargetIPEndPoint)
                            End If
                        End If
                    End With
                Next
            End If
        Catch ex As Exception
        End Try

        timerRefresh.Start()
    End Sub

    ''' <summary>
    ''' Tells CreatLink whether to count the attempt against UDP_MAXRELINKS; NewCreatLink is not
    ''' counted.
    ''' </summary>
    Enum CreatLinkType As Byte
        NewCreatLink = 0
        ReCreatLink = 1
    End Enum

    ''' <summary>
    ''' udtenum类型定义
    ''' </summary>
    ''' <remarks></remarks>
    Enum ACKTimeOutResult As Byte
        ''' <summary>
        ''' ReadSendBuffer keeps waiting on Wait, sends the same packet again on ReSend, and drops
        ''' the lock to restart the handshake on ReLink.
        ''' </summary>
        Wait = 0
        ReSend = 1
        ReLink = 2
    End Enum

    'udp相关enum定义
    Enum NATType As Byte
        NotNat = 0
        FullCone = 1
        IPRestrictedCone = 2
        PorRestrictedCone = 3
        Symmetric = 4
    End Enum

    ''' <summary>
    ''' The value of byte 0 of every datagram. ReadReceiveBuffer ignores any other value.
    ''' </summary>
    Enum PackType As Byte       '数据包类型
        UDPM_ACK = 0
        UDPM_SYN = 1
        UDPM_DATA = 2
        UDPM_UDPDATA = 3
    End Enum

    ''' <summary>
    ''' The initiator goes INIT → FIN on SYN2. The receiver goes SYN → FIN on SYN3. DATA enters a
    ''' send window only in FIN.
    ''' </summary>
    Enum LinkState As Byte
        UDPM_INIT = 0       '第一次握手没有完成
        UDPM_SYN = 1        '接收方收到第一次握手，等待对方完成握手
        UDPM_FIN = 2        '完成握手，可以发送数据
    End Enum

    ''' <summary>
    ''' The value of byte 1 for SYN packets; other packet types carry 0 here.
    ''' </summary>
    Enum UDPM_SYN_Type As Byte          '子类型
        UDPM_SYN_Null = 0
        UDPM_SYN_ShackHand1 = 1
        UDPM_SYN_ShackHand2 = 2
        UDPM_SYN_ShackHand3 = 3
        UDPM_SYN_Live = 4
        UDPM_SYN_Disconnect = 5
        UDPM_SYN_Reconnect = 6
    End Enum

    ''' <summary>
    ''' Set to Receiver by HandelFistShakeHands; Sender is the default value for a new slot.
    ''' </summary>
    Enum ConnectType As Byte    '记录本连接是发起者还是接收者
        Sender = 0                                                              '连接发起者
        Receiver = 1                                                            '连接接收者
    End Enum

    ''发送窗口记录
    ''描述已发送的元素
    Structure StrucUDP_SWindow
        ''' <summary>
        ''' The ID that the matching SendBuffer entry carries in bytes 2 to 5. ACK handling searches
        ''' for it.
        ''' </summary>
        Dim SendPackID As UInt32                  '包的ID
        ''' <summary>
        ''' Ticks of the last send or resend. ACKTimeOut restarts it on each resend, so a timeout
        ''' counts from the most recent copy.
        ''' </summary>
        Dim SendTime As Long                      '包的发送时间
        ''' <summary>
        ''' Raised by ACKTimeOut. Zero at ACK time is what lets the window grow and the timeout
        ''' shrink.
        ''' </summary>
        Dim ReSendTimes As Byte                        '重发次数
        Dim PackType As PackType                    '包第一字节类型，0的第2字节0空包，1SYN第二字节为子类型，类型定义见enum，2DATA第二字节仍为空（第一版，预定义，每一个包DATA包只包含单个用户层数据
        '包类型定义
        '1,SYN第一字节为1
        '        子类型定义：1为第1次握手，2为第2次握手，3为第3次握手，，根据state定义获取子类型，但是第2，3类型不记录，只记录1,4/5
        '        4,记录重连
        '        5,记录主动断开连接
        '2,DATA第一字节为2，第二字节保留(未来的版本中打算尝试一个包中包含多个用户数据缓存，这里第二字节可能解释DATA包计数
        '        后4字节为包ID(bit32整数)，用于回复ACK
        '3,Ack第一字节为0,第二字节保留(未来可能定义ACK子类型)，后4字节为回复的DATA包ID
        '对于其他的udp包来说没有特殊的包ID后的数据
    End Structure

    ''' <summary>
    ''' Array-based queue used for ReceiveBuffer and UDPSendBuffer. Locked is the flag WaitAndLock
    ''' sets. Removal shifts the array left, and the Buffer becomes Nothing when it is emptied.
    ''' </summary>
    Structure strucNetBufferArrayInfo
        '发送缓存相关
        Dim Locked As Boolean                                        '发送缓存锁
        Dim Buffer() As strucNetBufferInfo                           '发送缓存

    End Structure
    
    ''' <summary>
    ''' List-based queue used for each connection's SendBuffer. Locked guards the list and, in the
    ''' shown code, also changes to that connection's UDP_SWindow.
    ''' </summary>
    Structure strucNetBufferArrayListInfo
        '发送缓存相关
        Dim Locked As Boolean                                        '发送缓存锁
        Dim Buffer As List(Of strucNetBufferInfo)                    '发送缓存
    End Structure


    ''' <summary>
    ''' One queued datagram. Buffer holds the full packet including the header, and IPEP is its
    ''' target when sending or its source when received.
    ''' </summary>
    Structure strucNetBufferInfo
        '发送缓存相关
        Dim Buffer() As Byte                        '发送内容 
        Dim IPEP As IPEndPoint                      '发送目标
        Dim PackID As UInt32                             '包ID
        Dim PackType As PackType                    '包第一字节类型，0的第2字节0空包，1SYN第二字节为子类型，类型定义见enum，2DATA第二字节仍为空（第一版，预定义，每一个包DATA包只包含单个用户层数据
        '包类型定义
        '1,SYN第一字节为1
        '        子类型定义：1为第1次握手，2为第2次握手，3为第3次握手，，根据state定义获取子类型，但是第2，3类型不记录，只记录1,4/5
        '        4,记录重连
        '        5,记录主动断开连接
        '2,DATA第一字节为2，第二字节无定义(未来的版本中打算尝试一个包中包含多个用户数据缓存，这里第二字节可能解释DATA包计数
        '        后4字节为包ID(bit32整数)，用于回复ACK
        '3,Ack第一字节为0,第二字节无定义(未来可能定义ACK子类型)，后4字节为回复的DATA包ID
        Dim PackSubType As UDPM_SYN_Type             '子类型0-6
        ''' <summary>
        ''' True from window admission in ReadSendBuffer until FixDataInSendBuffer clears it. It
        ''' decides whether a resend or a fresh admission applies.
        ''' </summary>
        Dim InWindow As Boolean                     '是否已在发送窗口中
        '对于其他的udp包来说没有特殊的包ID后的数据
    End Structure

    '第i个UDT连接信息记录
    Structure strucUDTConnect
        ''' <summary>
        ''' Nothing marks a free slot. CreatConnect reuses such slots and DeleteUDTConnect removes
        ''' them.
        ''' </summary>
        Dim TargetIPEndPoint As IPEndPoint          '目标IPEndPoint
        Dim ConnectType As ConnectType              '连接类型，申请链接建立者/接收连接建立
        Dim LinkState As LinkState                  '连接状态
        ''' <summary>
        ''' The next ID to assign on window admission. It restarts at 0 on each handshake and wraps
        ''' at UInt32.MaxValue.
        ''' </summary>
        Dim SendPackID As UInt32                    '新包ID
        Dim SendWindowSize As Byte                  '发送窗口大小，初始为1，最大为UDP_MAXSWIN
        ''' <summary>
        ''' The retransmit timeout in milliseconds, set to 2000 on each new connection. Backoff
        ''' keeps it at most 4000, and ACK tuning keeps it at least 200.
        ''' </summary>
        Dim udp_rexmt As UShort                      '默认超时重发时间
        Dim SendBuffer As strucNetBufferArrayListInfo
        Dim UDP_SWindow As List(Of StrucUDP_SWindow)    '发送窗口列表
        ''' <summary>
        ''' Start and end are always set to the same value in the shown code, so exactly one ID, the
        ''' next expected one, is accepted.
        ''' </summary>
        Dim UDP_RWindow_StartPackID As UInt32           '最小包ID
        Dim UDP_RWindow_EndPackID As UInt32             '最大包ID
        Dim FirstConnectTime As Long                '第一次建立连接的时间
        ''' <summary>
        ''' Ticks of the last packet accepted from this peer. The timer pushes it into the future on
        ''' a relink to delay the next one.
        ''' </summary>
        Dim LinkFreeStartTime As Long               '连接空闲期时间记录
        Dim AllReSendTimes As Integer               '对此IP连接的总重发次数记录，最大2147483647
        Dim ReLinkTimes As Byte                     '连续重新建立连接的次数，初始为0,最大255
        Dim AllReLinkTimes As Integer               '总重连次数记录，最大2147483647
        ''' <summary>
        ''' An averaged send-to-ACK time in ticks, updated on every ACK that matches a window entry.
        ''' </summary>
        Dim NetSpeed As Integer                     '每次收到ack包后，与上次值取平均保存在这里
        ''' <summary>
        ''' Set to False when a link is set up. While True, packets from this peer are read and
        ''' dropped without an ACK or an idle-time refresh.
        ''' </summary>
        Dim StopReceive As Boolean                  '是否停止接收
    End Structure

End Class
End Namespace
