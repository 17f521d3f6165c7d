' Stand-in for the music world's game server and its web site, which can't be had here.
' It speaks IXRAVEL's protocol (main/sub codes, see 002_IXRAVEL/src/clsNet.vb) through the project's own
' UDTClient.vb on 127.0.0.1 and serves the web addresses the program uses with HttpListener on 127.0.0.1.
' Every answer is computed from its own data file (ServerData\ServerData.xml: members, room tree, MIDI
' catalogue with files, scores, reviews, the newest client it offers) and the requests.
'
' Start:  mono IXRAVELServer.exe [-data <folder>] [-port <udt port>] [-web <http port>]
'         defaults: the ServerData folder beside the exe, 7701, 7780 (IXRAVEL's App.config defaults).
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading

Module ServerMain

    Public DataFolder As String
    Public DataFile As String
    Public Data As XDocument
    Public DataLock As New Object
    Public UdtPort As Integer = 7701
    Public WebPort As Integer = 7780

    Private Udt As IXRAVEL_UDT.UDTClient
    Private Sessions As New Dictionary(Of String, Session)          'key: client endpoint "127.0.0.1:port"
    Private ReadOnly Rand As New Random

    ''' <summary>One logged-in client.</summary>
    Public Class Session
        Public EP As IPEndPoint
        Public MemberID As Integer
        Public Key() As Byte
        Public RoomID As Integer
        Public IsManager As Boolean
        Public IsMIDI As Boolean
        Public IsMic As Boolean
        Public NATType As Byte
    End Class

    ''' <summary>Console log; a closed console does not stop the server.</summary>
    Public Sub Log(ByVal text As String)
        Try
            Console.WriteLine(Now.ToString("HH:mm:ss") & " " & text)
        Catch
        End Try
    End Sub

    Sub Main(ByVal args() As String)
        DataFolder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ServerData")
        For i As Integer = 0 To args.Length - 2
            Select Case args(i).ToLowerInvariant
                Case "-data" : DataFolder = Path.GetFullPath(args(i + 1))
                Case "-port" : UdtPort = CInt(args(i + 1))
                Case "-web" : WebPort = CInt(args(i + 1))
            End Select
        Next
        DataFile = Path.Combine(DataFolder, "ServerData.xml")
        Data = XDocument.Load(DataFile)

        Udt = New IXRAVEL_UDT.UDTClient(UdtPort)
        ServerWeb.Start()
        Log("IXRAVELServer (stand-in) UDT 127.0.0.1:" & UdtPort & "  web http://127.0.0.1:" & WebPort & "/  data " & DataFolder)

        Do
            Dim ep As IPEndPoint = Nothing
            Dim msg() As Byte = Udt.Receive(ep)
            If msg Is Nothing OrElse msg.Length < 2 Then Continue Do
            Try
                SyncLock DataLock
                    HandleMessage(msg, ep)
                End SyncLock
            Catch ex As Exception
                Log("error (" & msg(0) & "," & msg(1) & ") from " & ep.ToString & ": " & ex.Message)
            End Try
        Loop
    End Sub

#Region "Data helpers"

    Public Function A(ByVal e As XElement, ByVal name As String) As String
        If e Is Nothing OrElse e.Attribute(name) Is Nothing Then Return ""
        Return e.Attribute(name).Value
    End Function

    Public Function AI(ByVal e As XElement, ByVal name As String) As Integer
        Dim s As String = A(e, name)
        If s = "" Then Return 0
        Return CInt(s)
    End Function

    Public Function AB(ByVal e As XElement, ByVal name As String) As Boolean
        Return A(e, name).ToLowerInvariant = "true"
    End Function

    Public Function AD(ByVal e As XElement, ByVal name As String) As Date
        Dim s As String = A(e, name)
        If s = "" Then Return New Date(1900, 1, 1)
        Return Date.Parse(s, Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Function DateText(ByVal d As Date) As String
        Return d.ToString("yyyy-MM-ddTHH:mm:ss", Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Sub SaveData()
        Data.Save(DataFile)
    End Sub

    Public Function Members() As IEnumerable(Of XElement)
        Return Data.Root.Element("Members").Elements("Member")
    End Function

    Public Function FindMember(ByVal id As Integer) As XElement
        Return Members.FirstOrDefault(Function(m) AI(m, "ID") = id)
    End Function

    Public Function AllRooms() As IEnumerable(Of XElement)
        Return Data.Root.Element("Rooms").Descendants("Room")
    End Function

    Public Function FindRoom(ByVal id As Integer) As XElement
        Return AllRooms.FirstOrDefault(Function(r) AI(r, "ID") = id)
    End Function

    Public Function MIDIs() As IEnumerable(Of XElement)
        Return Data.Root.Element("MIDIs").Elements("MIDI")
    End Function

    Public Function FindMIDI(ByVal id As Integer) As XElement
        Return MIDIs.FirstOrDefault(Function(m) AI(m, "ID") = id)
    End Function

    ''' <summary>Best score of each member for a song, ranked by hit rate then score.</summary>
    Public Function RankedBestScores(ByVal midiID As Integer) As List(Of XElement)
        Dim all = Data.Root.Element("Scores").Elements("Score").Where(Function(s) AI(s, "MIDIID") = midiID)
        Dim best = all.GroupBy(Function(s) AI(s, "MemberID")).
            Select(Function(g) g.OrderByDescending(Function(s) AI(s, "HitRate")).ThenByDescending(Function(s) AI(s, "Score")).First)
        Return best.OrderByDescending(Function(s) AI(s, "HitRate")).ThenByDescending(Function(s) AI(s, "Score")).ToList
    End Function

    Public Function Reviews(ByVal midiID As Integer) As List(Of XElement)
        Return Data.Root.Element("Reviews").Elements("Review").Where(Function(r) AI(r, "MIDIID") = midiID).ToList
    End Function

    ''' <summary>Rating 0-5: the rounded average of the reviews' ratings.</summary>
    Public Function Rating(ByVal midiID As Integer) As Integer
        Dim list = Reviews(midiID)
        If list.Count = 0 Then Return 0
        Return CInt(Math.Round(list.Average(Function(r) AI(r, "Rating"))))
    End Function

    Public Function IsActiveAgent(ByVal room As XElement, ByVal memberID As Integer) As Boolean
        For Each ag As XElement In room.Elements("Agent")
            If AI(ag, "ID") = memberID Then
                Dim m As XElement = FindMember(memberID)
                Return m IsNot Nothing AndAlso AB(m, "Activated") AndAlso Not AB(m, "Blocked")
            End If
        Next
        Return False
    End Function

    Public Function SessionOfMember(ByVal memberID As Integer) As Session
        Return Sessions.Values.FirstOrDefault(Function(s) s.MemberID = memberID)
    End Function

    Public Function HasSession(ByVal memberID As Integer) As Boolean
        Return SessionOfMember(memberID) IsNot Nothing
    End Function

    Private Function RoomMembers(ByVal roomID As Integer) As List(Of Session)
        Return Sessions.Values.Where(Function(s) s.RoomID = roomID And roomID <> 0).OrderBy(Function(s) s.MemberID).ToList
    End Function

#End Region

#Region "Messages"

    Private Sub Send(ByVal ep As IPEndPoint, ByVal subCode As Byte, ByVal w As PacketWriter)
        Dim body() As Byte = w.ToArray
        Dim msg(body.Length + 1) As Byte
        msg(0) = 1
        msg(1) = subCode
        body.CopyTo(msg, 2)
        Udt.Send(msg, msg.Length, ep)
    End Sub

    Private Function Decrypt(ByVal data() As Byte, ByVal key() As Byte) As String
        Dim des As New DESCryptoServiceProvider
        des.Key = key
        des.IV = key
        Return Encoding.Unicode.GetString(des.CreateDecryptor.TransformFinalBlock(data, 0, data.Length))
    End Function

    ''' <summary>[1-byte length][DES(UTF-16)] with the session key</summary>
    Private Function ReadSecret(ByVal r As PacketReader, ByVal s As Session) As String
        Dim len As Integer = r.ReadU8
        Return Decrypt(r.ReadBytes(len), s.Key)
    End Function

    Private Sub HandleMessage(ByVal msg() As Byte, ByVal ep As IPEndPoint)
        Dim r As New PacketReader(msg, 2)
        Dim s As Session = Nothing
        Sessions.TryGetValue(ep.ToString, s)
        If msg(0) <> 1 Then Exit Sub
        Select Case msg(1)
            Case 1 : OnStatus(r, ep, s)
            Case 2 : OnLogin(r, ep)
            Case 3, 14                                                  'logout / exit application
                Dim key() As Byte = r.ReadBytes(8)
                If s IsNot Nothing AndAlso key.SequenceEqual(s.Key) Then EndSession(s)
                If msg(1) = 3 Then Send(ep, 3, New PacketWriter)
            Case 4 : OnRoomInfo(r, ep, s)
            Case 5 : If s IsNot Nothing Then OnLoginRoom(r, s)
            Case 7 : If s IsNot Nothing Then LeaveRoom(s)
            Case 8
                Dim w As New PacketWriter
                w.AddU8(NatTypeOf(r.ReadStr, ep))
                w.AddStr(ep.ToString)
                Send(ep, 8, w)
            Case 9, 10, 11, 12 : If s IsNot Nothing Then OnRoomAdmin(msg(1), r, s)
            Case 13 : If s IsNot Nothing Then OnEditUserInfo(r, s)
            Case 15, 16, 17, 18 : If s IsNot Nothing Then OnMemberAction(msg(1), r, s)
            Case 20 : If s IsNot Nothing Then OnProxy(r, s)
            Case 21 : OnMIDIDetails(r, ep)
            Case 22 : OnMIDIDynamic(r, ep)
            Case 23 : OnHighestScore(r, ep)
            Case 24 : If s IsNot Nothing Then OnSaveScore(r, s)
            Case 26 : OnSearchMIDI(r, ep)
            Case 27
                Dim midi As XElement = FindMIDI(CInt(r.ReadU32))
                Dim memberID As Integer = CInt(r.ReadU32)
                If midi IsNot Nothing And s IsNot Nothing AndAlso s.MemberID = memberID Then
                    midi.SetAttributeValue("DownloadNum", AI(midi, "DownloadNum") + 1)
                    SaveData()
                End If
        End Select
    End Sub

    ''' <summary>NotNat when the client's own address is the one seen here, otherwise Symmetric.</summary>
    Private Function NatTypeOf(ByVal reported As String, ByVal ep As IPEndPoint) As Byte
        Return CByte(If(reported = ep.ToString, 0, 4))
    End Function

    Private Sub OnStatus(ByVal r As PacketReader, ByVal ep As IPEndPoint, ByVal s As Session)
        r.ReadBytes(8)                                                  'client version
        Dim key() As Byte = r.ReadBytes(8)
        Dim client As XElement = Data.Root.Element("Client")
        Dim newest As New Version(A(client, "NewestVersion"))
        Dim w As New PacketWriter
        w.AddU16(newest.Major) : w.AddU16(newest.Minor) : w.AddU16(Math.Max(newest.Build, 0)) : w.AddU16(Math.Max(newest.Revision, 0))
        If File.Exists(Path.Combine(DataFolder, A(client, "File"))) Then
            w.AddStr("/" & A(client, "File").Replace("\", "/"))
        Else
            w.AddStr("")
        End If
        w.AddU8(If(s IsNot Nothing AndAlso key.SequenceEqual(s.Key), 1, 0))
        Send(ep, 1, w)
    End Sub

    Private Sub OnLogin(ByVal r As PacketReader, ByVal ep As IPEndPoint)
        Dim name As String = r.ReadStr
        Dim pwdHash() As Byte = r.ReadBytes(16)
        Dim ver As New Version(r.ReadU16, r.ReadU16, r.ReadU16, r.ReadU16)
        Dim localEP As String = r.ReadStr
        Dim m As XElement = Members.FirstOrDefault(Function(x) String.Equals(A(x, "Name"), name, StringComparison.OrdinalIgnoreCase) Or A(x, "ID") = name)
        Dim result As Byte
        If m Is Nothing OrElse Not MD5.Create.ComputeHash(Encoding.Unicode.GetBytes(A(m, "Password"))).SequenceEqual(pwdHash) Then
            result = 2                                                  '用户或口令错误
        ElseIf Not AB(m, "Activated") Then
            result = 3                                                  '账号未激活
        ElseIf ver < New Version(A(Data.Root.Element("Client"), "MinVersion")) Then
            result = 4                                                  '版本过低
        ElseIf AB(m, "Blocked") Then
            result = 5                                                  '账号被封锁
        Else
            result = 1
        End If
        Dim w As New PacketWriter
        w.AddU8(result)
        If result = 1 Then
            Dim old As Session = SessionOfMember(AI(m, "ID"))              'a second login replaces the first
            If old IsNot Nothing Then EndSession(old)
            Dim oldAtEP As Session = Nothing
            If Sessions.TryGetValue(ep.ToString, oldAtEP) Then EndSession(oldAtEP)
            Dim s As New Session With {.EP = ep, .MemberID = AI(m, "ID"), .NATType = NatTypeOf(localEP, ep)}
            ReDim s.Key(7)
            Rand.NextBytes(s.Key)
            Sessions(ep.ToString) = s
            w.AddU32(s.MemberID)
            w.AddBytes(s.Key)
            w.AddStr(A(m, "NickName"))
            w.AddU8(s.NATType)
            w.AddStr(ep.ToString)
        End If
        Log("login " & name & " from " & ep.ToString & " -> " & result)
        Send(ep, 2, w)
    End Sub

    Private Sub EndSession(ByVal s As Session)
        LeaveRoom(s)
        Sessions.Remove(s.EP.ToString)
    End Sub

    ''' <summary>The children of the requested node: classes of the root, zones of a class, rooms of a zone.</summary>
    Private Sub OnRoomInfo(ByVal r As PacketReader, ByVal ep As IPEndPoint, ByVal s As Session)
        Dim classID As Integer = r.ReadU16, zoneID As Integer = r.ReadU16, roomID As Integer = r.ReadU16
        Dim rooms As XElement = Data.Root.Element("Rooms")
        Dim w As New PacketWriter
        w.AddU16(classID) : w.AddU16(zoneID) : w.AddU16(roomID)
        Dim items As New List(Of XElement)
        If classID = 0 Then
            items.AddRange(rooms.Elements("Class"))
        Else
            Dim cls As XElement = rooms.Elements("Class").FirstOrDefault(Function(c) AI(c, "ID") = classID)
            If cls IsNot Nothing Then
                If zoneID = 0 Then
                    items.AddRange(cls.Elements("Zone"))
                Else
                    Dim zone As XElement = cls.Elements("Zone").FirstOrDefault(Function(z) AI(z, "ID") = zoneID)
                    If zone IsNot Nothing Then items.AddRange(zone.Elements("Room"))
                End If
            End If
        End If
        w.AddU16(items.Count)
        For Each item As XElement In items
            WriteRoomItem(w, item, s)
        Next
        Send(ep, 4, w)
    End Sub

    Private Sub WriteRoomItem(ByVal w As PacketWriter, ByVal item As XElement, ByVal s As Session)
        Dim cls, zone As XElement
        Dim roomID As Integer = 0
        Select Case item.Name.LocalName
            Case "Class" : cls = item : zone = Nothing
            Case "Zone" : cls = item.Parent : zone = item
            Case Else : cls = item.Parent.Parent : zone = item.Parent : roomID = AI(item, "ID")
        End Select
        w.AddU16(AI(cls, "ID"))
        w.AddU16(If(zone Is Nothing, 0, AI(zone, "ID")))
        w.AddU16(roomID)
        w.AddStr(A(item, "Name"))
        If roomID = 0 Then                                              'class or zone: totals of its rooms
            Dim rooms = item.Descendants("Room").ToList
            w.AddU16(rooms.Sum(Function(x) RoomMembers(AI(x, "ID")).Count))
            w.AddU16(rooms.Sum(Function(x) AI(x, "MaxNum")))
            w.AddU8(0) : w.AddU8(0) : w.AddU32(0) : w.AddStr("") : w.AddI64(0) : w.AddI64(0) : w.AddU32(0) : w.AddU32(0)
            w.AddStr("") : w.AddU8(0) : w.AddU8(0) : w.AddStr("") : w.AddU8(0)
            Exit Sub
        End If
        Dim masterID As Integer = AI(item, "MasterID")
        w.AddU16(RoomMembers(roomID).Count)
        w.AddU16(AI(item, "MaxNum"))
        w.AddU8(AI(item, "MinLevel"))
        w.AddU8(AI(item, "MaxLevel"))
        w.AddU32(masterID)
        w.AddStr(A(FindMember(masterID), "NickName"))
        w.AddI64(AD(item, "MasterValidStart").Ticks)
        w.AddI64(AD(item, "MasterValidEnd").Ticks)
        'rank: by number of members online, then by room ID; the recent rank by the room's recent score total
        Dim ordered = AllRooms.OrderByDescending(Function(x) RoomMembers(AI(x, "ID")).Count).ThenBy(Function(x) AI(x, "ID")).ToList
        w.AddU32(ordered.IndexOf(item) + 1)
        Dim recent = AllRooms.OrderByDescending(Function(x) AI(x, "RecentPoints")).ThenBy(Function(x) AI(x, "ID")).ToList
        w.AddU32(If(AI(item, "RecentPoints") > 0, recent.IndexOf(item) + 1, 0))
        w.AddStr(A(item, "Remarks"))
        w.AddU8(If(AB(item, "Locked"), 1, 0))
        w.AddU8(If(AB(item, "WebPlay"), 1, 0))
        Dim canSeeCode As Boolean = s IsNot Nothing AndAlso (s.MemberID = masterID Or IsActiveAgent(item, s.MemberID))
        w.AddStr(If(canSeeCode, A(item, "LockCode"), ""))
        Dim agents = item.Elements("Agent").ToList
        w.AddU8(agents.Count)
        For Each ag As XElement In agents
            Dim m As XElement = FindMember(AI(ag, "ID"))
            w.AddU32(AI(ag, "ID"))
            w.AddStr(A(m, "NickName"))
            w.AddU8(If(AB(m, "Activated"), 1, 0))
            w.AddU8(If(AB(m, "Blocked"), 1, 0))
        Next
    End Sub

    Private Sub OnLoginRoom(ByVal r As PacketReader, ByVal s As Session)
        Dim roomID As Integer = r.ReadU16
        Dim code As String = ReadSecret(r, s)
        Dim room As XElement = FindRoom(roomID)
        If room Is Nothing Then Exit Sub
        Dim w As New PacketWriter
        w.AddU16(roomID)
        Dim privileged As Boolean = s.MemberID = AI(room, "MasterID") Or IsActiveAgent(room, s.MemberID)
        If s.RoomID <> roomID Then
            If AB(room, "Locked") And Not privileged Then
                If code = "" Then
                    w.AddU8(1) : Send(s.EP, 5, w) : Exit Sub             'needs the lock code
                ElseIf code <> A(room, "LockCode") Then
                    w.AddU8(2) : Send(s.EP, 5, w) : Exit Sub             'wrong lock code
                End If
            End If
            If RoomMembers(roomID).Count >= AI(room, "MaxNum") Then
                w.AddU8(3) : Send(s.EP, 5, w) : Exit Sub                 'room full
            End If
            LeaveRoom(s)
            s.RoomID = roomID
            s.IsManager = False : s.IsMIDI = False : s.IsMic = False
        End If
        w.AddU8(0)
        WriteUserList(w, roomID)
        Send(s.EP, 5, w)
        PushUserList(roomID, s)
    End Sub

    Private Sub LeaveRoom(ByVal s As Session)
        If s.RoomID = 0 Then Exit Sub
        Dim roomID As Integer = s.RoomID
        s.RoomID = 0
        s.IsManager = False : s.IsMIDI = False : s.IsMic = False
        PushUserList(roomID, Nothing)
    End Sub

    Private Sub WriteUserList(ByVal w As PacketWriter, ByVal roomID As Integer)
        Dim room As XElement = FindRoom(roomID)
        Dim list = RoomMembers(roomID)
        w.AddU16(list.Count)
        For Each s As Session In list
            Dim m As XElement = FindMember(s.MemberID)
            w.AddU32(s.MemberID)
            w.AddStr(A(m, "NickName"))
            w.AddStr(A(m, "Signature"))
            w.AddStr(A(m, "Portrait"))
            w.AddU8(If(A(m, "Sex") = "M", 1, 0))
            w.AddI64(AD(m, "Birth").Ticks)
            w.AddU16(AI(m, "Level"))
            Dim roles As Integer = 0
            If AI(room, "MasterID") = s.MemberID Then roles = roles Or 1
            If IsActiveAgent(room, s.MemberID) Then roles = roles Or 2
            If s.IsManager Then roles = roles Or 4
            If s.IsMIDI Then roles = roles Or 8
            If s.IsMic Then roles = roles Or 16
            w.AddU8(roles)
            w.AddU8(s.NATType)
            w.AddStr(s.EP.ToString)
        Next
    End Sub

    ''' <summary>(1,6) the room's member list to everyone in it except one</summary>
    Private Sub PushUserList(ByVal roomID As Integer, ByVal except As Session)
        For Each member As Session In RoomMembers(roomID)
            If member IsNot except Then
                Dim w As New PacketWriter
                w.AddU16(roomID)
                WriteUserList(w, roomID)
                Send(member.EP, 6, w)
            End If
        Next
    End Sub

    ''' <summary>(1,9) lock, (1,10) attributes, (1,11)/(1,12) add/remove deputy: the forms' layouts</summary>
    Private Sub OnRoomAdmin(ByVal subCode As Byte, ByVal r As PacketReader, ByVal s As Session)
        Dim room As XElement = FindRoom(r.ReadU16)
        If room Is Nothing Then Exit Sub
        Dim isMaster As Boolean = AI(room, "MasterID") = s.MemberID
        Select Case subCode
            Case 9
                Dim len As Integer = r.ReadU8
                Dim locked As Boolean = r.ReadU8 = 1
                Dim newCode As String = Decrypt(r.ReadBytes(len), s.Key)
                Dim oldCode As String = ReadSecret(r, s)
                If Not (isMaster Or IsActiveAgent(room, s.MemberID)) Then Exit Sub
                If oldCode <> A(room, "LockCode") Then Exit Sub         'the code shown must be the current one
                If locked And newCode = "" Then Exit Sub
                room.SetAttributeValue("Locked", If(locked, "true", "false"))
                room.SetAttributeValue("LockCode", newCode)
            Case 10
                If Not isMaster Then Exit Sub
                Dim name As String = ReadSecret(r, s)
                Dim minLevel As Integer = r.ReadU8, maxLevel As Integer = r.ReadU8
                Dim webPlay As Boolean = r.ReadU8 = 1
                Dim len As Integer = r.ReadU16
                Dim remarks As String = Decrypt(r.ReadBytes(len), s.Key)
                If name = "" Or minLevel > maxLevel Then Exit Sub
                room.SetAttributeValue("Name", name)
                room.SetAttributeValue("MinLevel", minLevel)
                room.SetAttributeValue("MaxLevel", maxLevel)
                room.SetAttributeValue("WebPlay", If(webPlay, "true", "false"))
                room.SetAttributeValue("Remarks", remarks)
            Case 11, 12
                Dim agentText As String = ReadSecret(r, s)
                Dim requester As String = ReadSecret(r, s)
                If Not isMaster Or requester <> CStr(s.MemberID) Or Not IsNumeric(agentText) Then Exit Sub
                Dim agentID As Integer = CInt(agentText)
                Dim existing As XElement = room.Elements("Agent").FirstOrDefault(Function(x) AI(x, "ID") = agentID)
                If subCode = 11 Then
                    If existing IsNot Nothing Or FindMember(agentID) Is Nothing Or agentID = s.MemberID Then Exit Sub
                    room.Add(New XElement("Agent", New XAttribute("ID", agentID)))
                ElseIf existing IsNot Nothing Then
                    existing.Remove()
                End If
        End Select
        SaveData()
        PushUserList(AI(room, "ID"), Nothing)
    End Sub

    ''' <summary>(1,13) [member ID 4][nick len 1][sex 1: 0 男][DES nick][sig len 2][DES signature][birth ticks 8]</summary>
    Private Sub OnEditUserInfo(ByVal r As PacketReader, ByVal s As Session)
        Dim memberID As Integer = CInt(r.ReadU32)
        Dim nickLen As Integer = r.ReadU8
        Dim sex As Integer = r.ReadU8
        Dim nick As String = Decrypt(r.ReadBytes(nickLen), s.Key)
        Dim sigLen As Integer = r.ReadU16
        Dim signature As String = Decrypt(r.ReadBytes(sigLen), s.Key)
        Dim birth As New Date(r.ReadI64)
        If memberID <> s.MemberID Or nick = "" Then Exit Sub
        Dim m As XElement = FindMember(memberID)
        m.SetAttributeValue("NickName", nick)
        m.SetAttributeValue("Sex", If(sex = 0, "M", "F"))
        m.SetAttributeValue("Signature", signature)
        m.SetAttributeValue("Birth", birth.ToString("yyyy-MM-dd"))
        SaveData()
        PushUserList(s.RoomID, Nothing)
    End Sub

    ''' <summary>(1,15) manager, (1,16) keyboard, (1,17) mic, (1,18) kick: [room 2][target][flag for 16/17][requester]</summary>
    Private Sub OnMemberAction(ByVal subCode As Byte, ByVal r As PacketReader, ByVal s As Session)
        Dim roomID As Integer = r.ReadU16
        Dim targetText As String = ReadSecret(r, s)
        Dim give As Boolean = True
        If subCode = 16 Or subCode = 17 Then give = r.ReadU8 = 1
        Dim requester As String = ReadSecret(r, s)
        If roomID <> s.RoomID Or requester <> CStr(s.MemberID) Or Not IsNumeric(targetText) Then Exit Sub
        Dim room As XElement = FindRoom(roomID)
        Dim target As Session = RoomMembers(roomID).FirstOrDefault(Function(x) x.MemberID = CInt(targetText))
        If target Is Nothing Then Exit Sub
        Dim isMaster As Boolean = AI(room, "MasterID") = s.MemberID
        Select Case subCode
            Case 15                                                     'master, deputy or manager
                If Not (isMaster Or IsActiveAgent(room, s.MemberID) Or s.IsManager) Then Exit Sub
                target.IsManager = True
            Case 16                                                     'one keyboard per room
                If Not s.IsManager Then Exit Sub
                If give Then
                    For Each x As Session In RoomMembers(roomID)
                        x.IsMIDI = False
                    Next
                End If
                target.IsMIDI = give
            Case 17                                                     'at most two mics
                If Not s.IsManager Then Exit Sub
                If give And Not target.IsMic And RoomMembers(roomID).Where(Function(x) x.IsMic).Count >= 2 Then Exit Sub
                target.IsMic = give
            Case 18
                If Not s.IsManager Or target Is s Or AI(room, "MasterID") = target.MemberID Then Exit Sub
                LeaveRoom(target)
                Dim w As New PacketWriter
                w.AddU16(roomID)
                w.AddU8(1)
                Send(target.EP, 7, w)
                Exit Sub
        End Select
        PushUserList(roomID, Nothing)
    End Sub

    ''' <summary>(1,20) forwards the enclosed message to the listed members of the sender's room</summary>
    Private Sub OnProxy(ByVal r As PacketReader, ByVal s As Session)
        If s.RoomID = 0 Then Exit Sub
        Dim count As Integer = r.ReadU8
        Dim targets As New List(Of String)
        For i As Integer = 1 To count
            targets.Add(r.ReadStr)
        Next
        Dim inner() As Byte = r.ReadBytes(r.Remaining)
        If inner.Length < 2 Then Exit Sub
        For Each t As String In targets
            Dim target As Session = Nothing
            If Sessions.TryGetValue(t, target) AndAlso target.RoomID = s.RoomID AndAlso target IsNot s Then
                Udt.Send(inner, inner.Length, target.EP, inner(0) = 2 And inner(1) = 3)      'voice stays UDP
            End If
        Next
    End Sub

    Private Sub OnMIDIDetails(ByVal r As PacketReader, ByVal ep As IPEndPoint)
        Dim id As Integer = CInt(r.ReadU32)
        Dim midi As XElement = FindMIDI(id)
        Dim w As New PacketWriter
        w.AddU32(id)
        w.AddU8(If(midi Is Nothing, 0, 1))
        If midi IsNot Nothing Then
            w.AddStr(A(midi, "Name")) : w.AddStr(A(midi, "Alias")) : w.AddStr(A(midi, "Author"))
            w.AddStr(A(midi, "Category")) : w.AddStr(A(midi, "Remarks"))
            w.AddU8(AI(midi, "Level")) : w.AddU8(If(AB(midi, "Fingers"), 1, 0))
            w.AddI64(AD(midi, "CreatTime").Ticks) : w.AddI64(AD(midi, "EditTime").Ticks)
            w.AddU32(AI(midi, "UploaderID")) : w.AddStr(A(FindMember(AI(midi, "UploaderID")), "NickName"))
        End If
        Send(ep, 21, w)
    End Sub

    Private Sub OnMIDIDynamic(ByVal r As PacketReader, ByVal ep As IPEndPoint)
        Dim id As Integer = CInt(r.ReadU32)
        Dim midi As XElement = FindMIDI(id)
        If midi Is Nothing Then Exit Sub
        Dim w As New PacketWriter
        w.AddU32(id)
        w.AddU32(AI(midi, "DownloadNum"))
        w.AddU32(Reviews(id).Count)
        w.AddU8(Rating(id))
        Send(ep, 22, w)
    End Sub

    Private Sub OnHighestScore(ByVal r As PacketReader, ByVal ep As IPEndPoint)
        Dim id As Integer = CInt(r.ReadU32)
        Dim memberID As Integer = CInt(r.ReadU32)
        Dim midi As XElement = FindMIDI(id)
        If midi Is Nothing Then Exit Sub
        Dim ranked = RankedBestScores(id)
        Dim w As New PacketWriter
        w.AddU32(id)
        w.AddStr(A(midi, "Name"))
        w.AddU8(AI(midi, "Level"))
        If ranked.Count > 0 Then
            Dim best As XElement = ranked(0)
            w.AddU8(1) : w.AddI64(AD(best, "Time").Ticks) : w.AddU16(AI(best, "HitRate")) : w.AddU32(AI(best, "Score"))
            w.AddU32(1) : w.AddU32(AI(best, "MemberID")) : w.AddStr(A(FindMember(AI(best, "MemberID")), "NickName"))
        Else
            w.AddU8(0)
        End If
        Dim mine As XElement = ranked.FirstOrDefault(Function(x) AI(x, "MemberID") = memberID)
        If mine IsNot Nothing Then
            w.AddU8(1) : w.AddI64(AD(mine, "Time").Ticks) : w.AddU16(AI(mine, "HitRate")) : w.AddU32(AI(mine, "Score"))
            w.AddU32(ranked.IndexOf(mine) + 1)
        Else
            w.AddU8(0)
        End If
        Send(ep, 23, w)
    End Sub

    ''' <summary>(1,24) stored only when better than the member's best (hit rate first, then score)</summary>
    Private Sub OnSaveScore(ByVal r As PacketReader, ByVal s As Session)
        Dim id As Integer = CInt(r.ReadU32)
        Dim memberID As Integer = CInt(r.ReadU32)
        Dim hitRate As Integer = r.ReadU16
        Dim score As Integer = CInt(r.ReadU32)
        If memberID <> s.MemberID Or FindMIDI(id) Is Nothing Or hitRate > 100 Then Exit Sub
        Dim mine As XElement = RankedBestScores(id).FirstOrDefault(Function(x) AI(x, "MemberID") = memberID)
        If mine IsNot Nothing Then
            If hitRate < AI(mine, "HitRate") Or (hitRate = AI(mine, "HitRate") And score <= AI(mine, "Score")) Then Exit Sub
        End If
        Data.Root.Element("Scores").Add(New XElement("Score", New XAttribute("MIDIID", id), New XAttribute("MemberID", memberID),
            New XAttribute("HitRate", hitRate), New XAttribute("Score", score), New XAttribute("Time", DateText(Now))))
        SaveData()
    End Sub

    Public Const PageSize As Integer = 10

    ''' <summary>(1,26) [len 1][UTF-16 keyword][level 1, 255 = any][page 1]</summary>
    Private Sub OnSearchMIDI(ByVal r As PacketReader, ByVal ep As IPEndPoint)
        Dim len As Integer = r.ReadU8
        Dim keyword As String = Encoding.Unicode.GetString(r.ReadBytes(len)).Trim
        Dim level As Integer = r.ReadU8
        Dim page As Integer = Math.Max(1, CInt(r.ReadU8))
        Dim found = MIDIs.Where(Function(m) (keyword = "" OrElse A(m, "Name").IndexOf(keyword, StringComparison.OrdinalIgnoreCase) >= 0 OrElse
                                                 A(m, "Alias").IndexOf(keyword, StringComparison.OrdinalIgnoreCase) >= 0) AndAlso
                                            (level = 255 OrElse AI(m, "Level") = level)).OrderBy(Function(m) AI(m, "ID")).ToList
        Dim pageCount As Integer = Math.Max(1, CInt(Math.Ceiling(found.Count / PageSize)))
        Dim pageItems = found.Skip((page - 1) * PageSize).Take(PageSize).ToList
        Dim w As New PacketWriter
        w.AddU16(pageCount)
        w.AddU8(pageItems.Count)
        For Each m As XElement In pageItems
            Dim id As Integer = AI(m, "ID")
            w.AddU32(id) : w.AddStr(A(m, "Name")) : w.AddU8(AI(m, "Level")) : w.AddU8(If(AB(m, "Fingers"), 1, 0))
            w.AddU32(AI(m, "DownloadNum")) : w.AddU32(Reviews(id).Count) : w.AddU8(Rating(id))
            w.AddI64(AD(m, "CreatTime").Ticks) : w.AddI64(AD(m, "EditTime").Ticks)
            w.AddU32(AI(m, "UploaderID")) : w.AddStr(A(FindMember(AI(m, "UploaderID")), "NickName"))
        Next
        Send(ep, 26, w)
    End Sub

#End Region

End Module
