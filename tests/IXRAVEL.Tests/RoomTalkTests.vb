Imports System.Net
Imports System.Reflection
Imports System.Text
Imports System.Windows.Forms

''' <summary>房间里的成员：程序自己的 clsNet 经 NetworkTests 的替身服务器登录并进入房间；管理动作按 frmMusicWorld 的组包方式发。</summary>
Public Module Room
    ''' <summary>测试类共用的替身服务器，在自己的端口上(27760 起)。</summary>
    Public Class Server
        Implements IDisposable
        ''' <summary>
        ''' Each test class uses its own port so fixtures of different classes do not clash; Nothing
        ''' passes no catalogue callback, unlike ServerMIDITests.Catalogue, which adds songs through
        ''' it.
        ''' </summary>
        Public ReadOnly Srv As New StandInServer(27760, Nothing)
        Public Sub Dispose() Implements IDisposable.Dispose
            Srv.Dispose()
        End Sub
    End Class

    ''' <summary>
    ''' Converts seconds to milliseconds for StandInServer.WaitFor, e.g. 0.3 becomes 300 and the
    ''' default 15 becomes 15000, and returns whether done turned true in time. Pump(Function()
    ''' False, x) never succeeds, so elsewhere it serves purely as a wait of x seconds.
    ''' </summary>
    Public Function Pump(ByVal done As Func(Of Boolean), Optional ByVal seconds As Double = 15) As Boolean
        Return StandInServer.WaitFor(done, CInt(seconds * 1000))
    End Function

    ''' <summary>连接、登录，再进入房间 roomID。</summary>
    Public Function Member(ByVal srv As StandInServer, ByVal user As String, ByVal roomID As Integer) As clsNet
        ' Both the stored RequestLoginRoomID and the request itself carry roomID. The assert waits
        ' up to 15 s for the login reply and for CurrentUserInfo.RoomID to equal roomID, so
        ' callers always get a member that is already inside the room.
        Dim net As clsNet = srv.Client(user)
        net.MusicWorld.RequestLoginRoomID = roomID
        net.RequestLoginRoom(CUShort(roomID), "")
        Assert.True(Pump(Function() net.MusicWorld.LoginRoomReceiveStatus AndAlso net.MusicWorld.CurrentUserInfo.RoomID = roomID), user & " 进入房间")
        Return net
    End Function

    ''' <summary>(1,15) 管理员、(1,16) 键盘、(1,17) 麦克：[RoomID][长度][DES(对象ID)]([标志])[长度][DES(本人ID)]</summary>
    Public Sub Appoint(ByVal net As clsNet, ByVal subCode As Byte, ByVal targetID As Integer, Optional ByVal flag As Integer = -1)
        ' Packet body: the room ID as two BitConverter bytes, then the target's member ID as
        ' UTF-16 decimal text encrypted with the session key and prefixed by its byte length, then
        ' an optional flag byte, then the sender's own ID in the same length-prefixed form. For
        ' target 10002 the plaintext is "10002", ten bytes before encryption.
        Dim key As Byte() = net.MusicWorld.CurrentUserInfo.SessionKey
        Dim data As New List(Of Byte)(BitConverter.GetBytes(CUShort(net.MusicWorld.CurrentUserInfo.RoomID)))
        Dim target As Byte() = Encrypt(Encoding.Unicode.GetBytes(CStr(targetID)), key)
        ' The length prefix is one byte, so CByte throws OverflowException if an encrypted block
        ' ever exceeded 255 bytes.
        data.Add(CByte(target.Length)) : data.AddRange(target)
        ' A negative flag means no flag byte at all: the administrator appointment (subcode 15)
        ' goes out without one, while keyboard and mic appointments pass 1.
        If flag >= 0 Then data.Add(CByte(flag))
        Dim self As Byte() = Encrypt(Encoding.Unicode.GetBytes(CStr(net.MusicWorld.CurrentUserInfo.MemberID)), key)
        data.Add(CByte(self.Length)) : data.AddRange(self)
        ' The reply comes back asynchronously, so callers Pump on the flag it sets (IsRoomManager,
        ' IsRoomMIDI) before relying on the appointment.
        net.SendToServer(1, subCode, data.ToArray, False)
    End Sub

    ''' <summary>退出程序 (1,14) 并关闭连接，服务器上不留下这个成员。</summary>
    Public Sub Leave(ByVal ParamArray nets As clsNet())
        ' Null entries and members without a UDP client are skipped, so Finally blocks can pass
        ' members that were never created.
        For Each n As clsNet In nets
            If n IsNot Nothing AndAlso n.UDPClient IsNot Nothing Then
                ' The exit request carries the session key as its body and is sent only once a key
                ' exists; the 0.3 s wait gives the server time to handle it before the socket
                ' closes.
                If n.MusicWorld.CurrentUserInfo.SessionKey IsNot Nothing Then n.SendToServer(1, 14, n.MusicWorld.CurrentUserInfo.SessionKey, False)
                Pump(Function() False, 0.3)
                n.CloseNet()
            End If
        Next
        ' Runs even when nets is empty, since it acts on the shared room window rather than on any
        ' member.
        _frmMusicWorld.timerRefreshUserInfo.Enabled = False             ' 同程序退出房间：成员列表不再刷新
    End Sub

    ''' <summary>memberID 在 net 自己的成员列表里的地址，先等它进这份列表。</summary>
    Public Function EP(ByVal net As clsNet, ByVal memberID As Integer) As IPEndPoint
        ' The member list fills asynchronously after entering, so this waits up to 15 s for
        ' memberID to appear, then returns the first end point recorded for it.
        Assert.True(Pump(Function() net.GetUserArrayIDFromMemgerID(memberID) >= 0), memberID & " 在成员列表里")
        Return Seen(net, memberID).UserEP(0)
    End Function

    ''' <summary>
    ''' Reads memberID's entry from net's own view of the room, so counters such as
    ''' MIDIReceivePackNum or VoiceReceivePackNum are what net has received from that member.
    ''' </summary>
    Public Function Seen(ByVal net As clsNet, ByVal memberID As Integer) As clsNet.strucUserInfo
        Return net.MusicWorld.UserInfo(net.GetUserArrayIDFromMemgerID(memberID))
    End Function

    ''' <summary>
    ''' A fresh GUID in "N" form (32 hex digits, no dashes) keeps every path unique across runs and
    ''' tests, while name keeps the file name and extension at the end.
    ''' </summary>
    Public Function TempFile(ByVal name As String) As String
        Return Path.Combine(Path.GetTempPath(), "ixravel-room-" & Guid.NewGuid().ToString("N") & "-" & name)
    End Function
End Module

''' <summary>
''' J27 聊天、J28 房间 MIDI、J29 房间语音：两个成员在替身服务器的房间 101 里（爱丽丝是房主，鲍勃是代理房主），
''' 聊天一方是窗体所用的 IXRAVELNet。
''' </summary>
Public Class RoomTalkTests
    Implements IClassFixture(Of Room.Server)
    ''' <summary>
    ''' One server shared by all tests of this class, which is why every test ends with Leave so no
    ''' member lingers for the next one.
    ''' </summary>
    Private ReadOnly Srv As StandInServer

    Public Sub New(ByVal server As Room.Server)
        Srv = server.Srv
    End Sub

    ''' <summary>
    ''' Finds a private instance method of frmMusicWorld by name so tests can call its handlers
    ''' directly; yields Nothing when no such method exists.
    ''' </summary>
    Private Shared Function FormMethod(ByVal name As String) As MethodInfo
        Return GetType(frmMusicWorld).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance)
    End Function

    ''' <summary>J27：在窗体上输入并按“发送”，对方收到带发送者的文本；双方的文本带名字与时间进历史，对方的也进状态栏。</summary>
    <Fact>
    Public Sub ChatSentFromTheRoomWindowReachesTheOtherAndBothHistories()
        Dim alice As clsNet = Nothing, bob As clsNet = Nothing
        ' The member-info file path and the global room window are swapped here and restored in
        ' Finally, so preferences written by the test land in a temporary file and later tests get
        ' their form back.
        Dim saved As String = strMemberInfoXMLFile, form As frmMusicWorld = _frmMusicWorld
        strMemberInfoXMLFile = TempFile("MemberInfo.dat")
        _frmMusicWorld = New frmMusicWorld
        ' The status bar line asserted at the end needs the main window loaded, so it is shown
        ' only when its NetMenu item is missing.
        If _frmMain.ms.Items("NetMenu") Is Nothing Then _frmMain.Show()      ' 状态栏在主窗口 Load 时建
        Try
            alice = Srv.Client("alice")
            StandInServer.AsProgramClient(alice,
                Sub()
                    _frmMusicWorld.Show()                               ' 登录成功时程序显示音乐世界
                    ' The room list is requested and awaited first; only then does the test enter
                    ' room 101.
                    alice.RequestRoomInfo("1;1;0")
                    Assert.True(Pump(Function() alice.MusicWorld.RoomInfoReceiveStatus))
                    alice.MusicWorld.RequestLoginRoomID = 101           ' 同 frmMusicWorld.EnterRoom
                    alice.MusicWorld.RequestLoginRoomtime = Now
                    alice.RequestLoginRoom(101, "")
                    ' Enabling the form's login timer lets the window react to the login reply;
                    ' the following Pump waits for its in-room panel to appear.
                    _frmMusicWorld.timerRequestLoginRoom.Enabled = True
                    Assert.True(Pump(Function() _frmMusicWorld.gbxInRoom.Visible), "房间面板")
                    bob = Member(Srv, "bob", 101)
                    ' Waits until both members are in the first member's list, so the window's
                    ' send has a recipient.
                    Assert.True(Pump(Function() alice.MusicWorld.UserInfo IsNot Nothing AndAlso alice.MusicWorld.UserInfo.Length = 2))
                    Dim got As New List(Of clsNet.strucReceivedP2PTextInfo)
                    AddHandler bob.ReceivedP2PText, Sub(info) got.Add(info)
                    ' Cleared so that lines(0) below is the header of this test's first message.
                    _frmMusicWorld.rtxtList.Clear()
                    _frmMusicWorld.rtxtSend.Text = "hello bob"
                    _frmMusicWorld.btnSendText.PerformClick()
                    Assert.True(Pump(Function() got.Count = 1), "鲍勃收到")
                    ' The text arrives as RTF; loading it into a RichTextBox gives plain text, and
                    ' Trim removes the trailing paragraph break.
                    Dim rtx As New RichTextBox With {.Rtf = got(0).ReceivedText}
                    Assert.Equal(10001, got(0).SenderMemberID)
                    Assert.Equal("hello bob", rtx.Text.Trim)
                    Assert.Equal("", _frmMusicWorld.rtxtSend.Text)
                    ' The reply goes straight to the end point that the second member holds for
                    ' 10001.
                    bob.SendP2PText("{\rtf1\ansi hi alice\par}", EP(bob, 10001), Nothing)
                    Assert.True(Pump(Function() _frmMusicWorld.rtxtList.Text.Contains("hi alice")), _frmMusicWorld.rtxtList.Text)
                    Dim lines As String() = _frmMusicWorld.rtxtList.Lines
                    ' Each history entry is a header line (nickname, ID in brackets, two spaces,
                    ' then the time) followed by the text; the sender's own message comes first
                    ' and the reply's header follows later.
                    Assert.StartsWith("爱丽丝(10001)  ", lines(0))
                    Assert.Equal("hello bob", lines(1))
                    Assert.Contains(lines, Function(l) l.StartsWith("鲍勃(10002)  "))
                    ' The status bar item named rtxtList shows the other member's message as
                    ' "name(id) :text".
                    Assert.StartsWith("鲍勃(10002) :hi alice", _frmMain.tspBottom.Items("rtxtList").Text)
                End Sub)
        Finally
            ' Members leave first, then the temporary window is disposed and the saved globals are
            ' put back.
            Leave(bob, alice)
            _frmMusicWorld.Dispose()
            _frmMusicWorld = form
            _frmMain.Hide()
            strMemberInfoXMLFile = saved
        End Try
    End Sub

    ''' <summary>J27：发送键、粗体、字号存进 MemberInfo.dat，下次登录读回；Ctrl+Enter 时单按 Enter 不发送。</summary>
    <Fact>
    Public Sub ChatPreferencesComeBackAtLoginAndTheSendKeyDecides()
        Dim saved As String = strMemberInfoXMLFile, form As frmMusicWorld = _frmMusicWorld
        strMemberInfoXMLFile = TempFile("MemberInfo.dat")
        Try
            ' A logged-in state without network: own ID 10001, room 101 and a one-entry member
            ' list, enough for the window to show.
            With IXRAVELNet.MusicWorld
                .CurrentUserInfo.MemberID = 10001
                .CurrentUserInfo.RoomID = 101
                .UserInfo = {New clsNet.strucUserInfo With {.MemberID = 10001, .NickName = "爱丽丝"}}
            End With
            Dim first As New frmMusicWorld
            first.Show()
            ' The Ctrl+Enter choice, bold and font size 12 are all written to the temporary
            ' MemberInfo.dat; disposing this first window ends the session.
            FormMethod("CtrlEnterSend").Invoke(first, {Nothing, EventArgs.Empty})
            first.lbl_Click(first.lblBold, EventArgs.Empty)
            first.cbxFontSize.SelectedItem = 12
            first.Dispose()
            ' 下次登录：新的窗体，发送键回到默认，再由 modMain 读 MemberInfo.dat
            _frmMusicWorld = New frmMusicWorld
            _frmMusicWorld.Show()
            ' Resetting SendKeyType to 13 before loading proves that the 30 asserted next comes
            ' from the file and not from leftover state.
            IXRAVELNet.MusicWorld.CurrentUserInfo.SendTextSetupInfo.SendKeyType = 13
            ' LoadMemberInfoXMLFile is a private static member of IXRAVEL.modMain, reached by
            ' reflection and called for member 10001; its effects are checked on the new window.
            GetType(clsNet).Assembly.GetType("IXRAVEL.modMain").GetMethod("LoadMemberInfoXMLFile", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, {10001})
            Assert.Equal(30, IXRAVELNet.MusicWorld.CurrentUserInfo.SendTextSetupInfo.SendKeyType)
            Assert.Equal(1, CInt(_frmMusicWorld.lblBold.Tag))
            Assert.Equal(0, CInt(_frmMusicWorld.lblItalic.Tag))
            Assert.Equal("12", _frmMusicWorld.cbxFontSize.Text)

            _frmMusicWorld.rtxtSend.Text = "two keys"
            ' With Ctrl+Enter chosen, Enter alone must leave the history empty, while Ctrl+Enter
            ' sends the text into it.
            FormMethod("rtxtSend_KeyDown").Invoke(_frmMusicWorld, {_frmMusicWorld.rtxtSend, New KeyEventArgs(Keys.Enter)})
            Assert.Equal("", _frmMusicWorld.rtxtList.Text)
            FormMethod("rtxtSend_KeyDown").Invoke(_frmMusicWorld, {_frmMusicWorld.rtxtSend, New KeyEventArgs(Keys.Control Or Keys.Enter)})
            Assert.Contains("two keys", _frmMusicWorld.rtxtList.Text)
        Finally
            If _frmMusicWorld IsNot form Then _frmMusicWorld.Dispose()
            _frmMusicWorld = form
            ' The shared MusicWorld state set up above is replaced with a fresh structure so later
            ' tests start clean.
            IXRAVELNet.MusicWorld = New clsNet.strucMusicWorld
            strMemberInfoXMLFile = saved
        End Try
    End Sub

    ''' <summary>J28：拿到键盘的鲍勃弹的音按顺序由爱丽丝的乐器奏出；没有键盘的爱丽丝什么也不发。</summary>
    <Fact>
    Public Sub KeyboardHoldersNotesArePlayedByTheOtherMemberInOrder()
        Dim alice As clsNet = Nothing, bob As clsNet = Nothing
        Dim midiOut As String = TempFile("midi-out.txt")
        ' Points the instrument's output at the temporary file, which is read back below.
        Environment.SetEnvironmentVariable("IXRAVEL_MIDI_OUT", midiOut)
        IXRAVELInstrument.Open()
        Try
            alice = Member(Srv, "alice", 101)
            bob = Member(Srv, "bob", 101)
            ' Sent before any keyboard is granted; note 50 (hex 32) must not show up in the
            ' output.
            bob.WriteSendMIDIBuffer(&H90, 50, 100)              ' 还没有键盘：不进缓存
            ' The first member makes itself administrator and, only once IsRoomManager is
            ' confirmed, grants the keyboard (subcode 16, flag 1) to 10002.
            Appoint(alice, 15, 10001)
            Assert.True(Pump(Function() alice.MusicWorld.CurrentUserInfo.IsRoomManager))
            Appoint(alice, 16, 10002, 1)
            Assert.True(Pump(Function() bob.MusicWorld.CurrentUserInfo.IsRoomMIDI))
            ' Four events: note 60 on at 100, note 64 on at 90, note 60 off, and note 64 on with
            ' velocity 0.
            bob.WriteSendMIDIBuffer(&H90, 60, 100)
            bob.WriteSendMIDIBuffer(&H90, 64, 90)
            bob.WriteSendMIDIBuffer(&H80, 60, 0)
            bob.WriteSendMIDIBuffer(&H90, 64, 0)
            alice.WriteSendMIDIBuffer(&H90, 72, 80)
            ' Each output line has a prefix before the first space and hex bytes after it; only
            ' lines whose bytes start with 9 or 8 (note-on, note-off status) are kept, so other
            ' output is ignored.
            Dim notes = Function() File.ReadAllLines(midiOut).Select(Function(l) l.Substring(l.IndexOf(" "c) + 1)).Where(Function(l) l.StartsWith("9") Or l.StartsWith("8")).ToArray
            Assert.True(Pump(Function() File.Exists(midiOut) AndAlso notes().Length >= 4))
            ' Decimal to hex: 60 is 3C, 100 is 64, 64 is 40, 90 is 5A. The velocity-0 note-on must
            ' come out as note-off "80 40 00", order must match sending order, and the
            ' non-holder's note 72 must be absent.
            Assert.Equal({"90 3C 64", "90 40 5A", "80 3C 00", "80 40 00"}, notes())
            Pump(Function() False, 0.5)
            ' The receiver side without a keyboard sent nothing, so the holder's count for 10001
            ' stays 0, while the non-holder's count for 10002 is at least 1.
            Assert.Equal(0, Seen(bob, 10001).MIDIReceivePackNum)
            Assert.True(Seen(alice, 10002).MIDIReceivePackNum >= 1)
        Finally
            Leave(alice, bob)
            IXRAVELInstrument.Close()
        End Try
    End Sub

    ''' <summary>J29：拿到麦克的爱丽丝录到的语音经 Speex 到鲍勃的放音；没有麦克的鲍勃不发语音。</summary>
    <Fact>
    Public Sub MicHoldersSpeechIsHeardByTheOtherMember()
        Dim alice As clsNet = Nothing, bob As clsNet = Nothing
        Dim capture As String = TempFile("mic.raw"), play As String = TempFile("play.raw")
        ' 22050 samples of 2 bytes give 44100 bytes. The sin² envelope swells four times over the
        ' second with peak 8000 around a 300 Hz carrier, so its RMS is about 8000·√(3/16) ≈ 3460,
        ' inside the range asserted below.
        Dim pcm(22050 * 2 - 1) As Byte                            ' 1 秒 22050 Hz 的起伏 300 Hz 音
        For i As Integer = 0 To 22049
            BitConverter.GetBytes(CShort(8000 * Math.Sin(Math.PI * i / 22050 * 4) ^ 2 * Math.Sin(2 * Math.PI * 300 * i / 22050))).CopyTo(pcm, i * 2)
        Next
        File.WriteAllBytes(capture, pcm)
        Environment.SetEnvironmentVariable("IXRAVEL_CAPTURE_FILE", capture)
        Environment.SetEnvironmentVariable("IXRAVEL_PLAYBACK_FILE", play)
        Try
            alice = Member(Srv, "alice", 101)
            bob = Member(Srv, "bob", 101)
            Appoint(alice, 15, 10001)
            Assert.True(Pump(Function() alice.MusicWorld.CurrentUserInfo.IsRoomManager))
            ' After becoming administrator, the first member grants the mic to itself (subcode 17,
            ' flag 1); speech from the capture file then flows to the other member.
            Appoint(alice, 17, 10001, 1)
            ' Waits up to 10 s until playback holds at least 80 % of the input, i.e. 35280 bytes.
            Assert.True(Pump(Function() File.Exists(play) AndAlso New FileInfo(play).Length >= pcm.Length * 0.8, 10), "鲍勃放出的语音")
            Dim heard As Byte() = File.ReadAllBytes(play)
            Dim sum As Double = 0
            ' RMS over all 16-bit played samples; the 1000–8000 range tolerates codec loss but
            ' rejects silence.
            For i As Integer = 0 To heard.Length \ 2 - 1
                sum += CDbl(BitConverter.ToInt16(heard, i * 2)) ^ 2
            Next
            Assert.InRange(Math.Sqrt(sum / (heard.Length \ 2)), 1000, 8000)
            With Seen(bob, 10001)
                ' Requires more than 10 voice packets from 10001 and losses under a tenth of them
                ' by integer division, e.g. 50 received allows at most 4 lost.
                Assert.True(.VoiceReceivePackNum > 10 And .VoiceLostPackNum < .VoiceReceivePackNum \ 10, .VoiceReceivePackNum & "/" & .VoiceLostPackNum)
            End With
            ' Exactly one mic is in use, and the member without one sent no voice, so the count
            ' for 10002 stays 0.
            Assert.Equal(1, alice.MicCount)
            Assert.Equal(0, Seen(alice, 10002).VoiceReceivePackNum)
        Finally
            Leave(alice, bob)
            Environment.SetEnvironmentVariable("IXRAVEL_CAPTURE_FILE", Nothing)
            Environment.SetEnvironmentVariable("IXRAVEL_PLAYBACK_FILE", Nothing)
        End Try
    End Sub

    ''' <summary>直接或代理：任一方为对称型 NAT 或地址不在房间时经服务器代理；代理转来的中文原样、带发送者；别的房间的人发来的不收。</summary>
    <Fact>
    Public Sub RouteIsProxiedForSymmetricNATAndTextKeepsItsSender()
        Dim alice As clsNet = Nothing, bob As clsNet = Nothing, frank As clsNet = Nothing
        Try
            alice = Member(Srv, "alice", 101)
            bob = Member(Srv, "bob", 101)
            ' This third member is in room 301, a different room, and is used for the message that
            ' must be dropped.
            frank = Member(Srv, "frank", 301)
            Dim bobEP As IPEndPoint = EP(alice, 10002)
            ' The peer's real in-room end point goes direct; loopback port 9 belongs to no member
            ' and so needs the proxy.
            Assert.Equal(NeedProxySend.NotNeedProxySendToEveryone, alice.IfNeedProxySend(bobEP))
            Assert.Equal(NeedProxySend.NeedProxySend, alice.IfNeedProxySend(New IPEndPoint(IPAddress.Loopback, 9)))
            ' A symmetric NAT on the peer's side forces the proxy; after resetting it, the same on
            ' the own side does too. It is left set, so the send below is relayed by the server.
            alice.MusicWorld.UserInfo(alice.GetUserArrayIDFromMemgerID(10002)).NATType = IXRAVEL_UDT.UDTClient.NATType.Symmetric
            Assert.Equal(NeedProxySend.NeedProxySend, alice.IfNeedProxySend(bobEP))
            alice.MusicWorld.UserInfo(alice.GetUserArrayIDFromMemgerID(10002)).NATType = 0
            alice.MusicWorld.CurrentUserInfo.NATType = IXRAVEL_UDT.UDTClient.NATType.Symmetric
            Assert.Equal(NeedProxySend.NeedProxySend, alice.IfNeedProxySend(bobEP))

            Dim got As New List(Of clsNet.strucReceivedP2PTextInfo)
            AddHandler bob.ReceivedP2PText, Sub(info) got.Add(info)
            ' The message from the other room must be dropped; the extra 0.5 s wait and the count
            ' of exactly 1 confirm it never arrives.
            frank.SendP2PText("{\rtf1 不在房间}", bobEP, Nothing)
            Const rtf As String = "{\rtf1\ansi 你好，鲍勃 \u20320?\par}"
            alice.SendP2PText(rtf, Nothing, {bobEP})
            Assert.True(Pump(Function() got.Count >= 1))
            Pump(Function() False, 0.5)
            Assert.Equal(1, got.Count)
            Assert.Equal(10001, got(0).SenderMemberID)
            Assert.Equal(rtf, got(0).ReceivedText)
            ' ReceivedTime is stamped on receipt, so it must fall within the last 5 s.
            Assert.InRange(got(0).ReceivedTime, Now.AddSeconds(-5), Now)
        Finally
            Leave(alice, bob, frank)
        End Try
    End Sub

    ''' <summary>收包计数：按发送者与类别（MIDI/语音）分开，包号跳过的算丢失，重复或过时的不算。</summary>
    <Fact>
    Public Sub PacketsAreCountedPerSenderWithGapsLostAndStaleOnesDropped()
        Dim alice As clsNet = Nothing, bob As clsNet = Nothing
        Try
            alice = Member(Srv, "alice", 101)
            bob = Member(Srv, "bob", 101)
            Dim bobEP As IPEndPoint = EP(alice, 10002)
            ' One Speex wideband frame of silence: the input is Frame_Size zero samples of 2 bytes
            ' each, and the second encoder only supplies that size.
            Dim frame As Byte() = New SpeexCodec.SpeexEncoder(SpeexCodec.BandMode.Wide, 8).Encode(New Byte(CInt(New SpeexCodec.SpeexEncoder(SpeexCodec.BandMode.Wide, 8).Frame_Size) * 2 - 1) {})
            For Each kind As Byte In {clsNet.P2PSubCode.MIDI, clsNet.P2PSubCode.Voice}
                ' IDs 1, 2, 6, 3, 6: 1 and 2 count, 6 jumps so 3, 4 and 5 are lost, the late 3 and
                ' the repeated 6 are ignored, giving 3 received and 3 lost for each kind.
                For Each packID As UInteger In {1UI, 2UI, 6UI, 3UI, 6UI}
                    Dim msg As New clsNet.PacketWriter
                    ' Body: sender ID (u32), room (u16), packet number (u32), then the MIDI bytes
                    ' or the voice frame.
                    msg.AddU32(10001) : msg.AddU16(101) : msg.AddU32(packID)
                    If kind = clsNet.P2PSubCode.MIDI Then msg.AddBytes({&H80, 60, 0}) Else msg.AddBytes(frame)
                    Dim proxy As New clsNet.PacketWriter                ' (1,20) 经服务器转发
                    ' The proxy request (1,20) holds the byte 1, the target end point as text and
                    ' a complete P2P message, which the server passes to that end point.
                    proxy.AddU8(1) : proxy.AddStr(bobEP.ToString)
                    proxy.AddBytes(clsNet.BuildMessage(clsNet.MainCodeP2P, kind, msg.ToArray))
                    alice.SendToServer(1, clsNet.NetSubCode.ProxySend, proxy.ToArray, False)
                Next
            Next
            ' Waits until the voice counters total 6; the further 0.3 s lets any stray packet land
            ' before the counts are read.
            Assert.True(Pump(Function() Seen(bob, 10001).VoiceReceivePackNum + Seen(bob, 10001).VoiceLostPackNum >= 6))
            Pump(Function() False, 0.3)
            With Seen(bob, 10001)
                Assert.Equal("3/3/3/3", .MIDIReceivePackNum & "/" & .MIDILostPackNum & "/" & .VoiceReceivePackNum & "/" & .VoiceLostPackNum)
            End With
            ' The receiver's own entry in its list never receives anything.
            Assert.Equal(0, Seen(bob, 10002).MIDIReceivePackNum)

        Finally
            Leave(alice, bob)
        End Try
    End Sub
End Class
