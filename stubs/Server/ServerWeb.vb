' Stand-in for the music world's web site (the real one can't be had): serves on http://127.0.0.1:<web port>/ the
' addresses IXRAVEL uses, computed from ServerData.xml and the files beside it.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading

''' <summary>
''' Runs an HttpListener on a background thread and handles one request at a time under DataLock, so
''' pages always see a consistent view of the shared data. Handle routes each path to HTML pages
''' built from the members, MIDI resources, scores and reviews, to file downloads, or to the MIDI
''' upload, which stamps the file with the next free ID through WithResourceMarker and saves the
''' data.
''' </summary>
Module ServerWeb

    Private Listener As HttpListener

    Public Sub Start()
        Listener = New HttpListener
        Listener.Prefixes.Add("http://127.0.0.1:" & WebPort & "/")
        Listener.Start()
        Dim th As New Thread(AddressOf Serve)
        th.IsBackground = True
        th.Start()
    End Sub

    Private Sub Serve()
        Do
            Dim ctx As HttpListenerContext = Listener.GetContext
            Try
                SyncLock DataLock
                    Handle(ctx)
                End SyncLock
            Catch ex As Exception
                Log("web error " & ctx.Request.Url.ToString & ": " & ex.Message)
                Try
                    Reply(ctx, 500, "text/plain", Encoding.UTF8.GetBytes(ex.Message))
                Catch
                End Try
            End Try
        Loop
    End Sub

    Private Sub Reply(ByVal ctx As HttpListenerContext, ByVal status As Integer, ByVal type As String, ByVal body() As Byte)
        ctx.Response.StatusCode = status
        ctx.Response.ContentType = type
        ctx.Response.ContentLength64 = body.Length
        ctx.Response.OutputStream.Write(body, 0, body.Length)
        ctx.Response.OutputStream.Close()
    End Sub

    Private Sub Page(ByVal ctx As HttpListenerContext, ByVal title As String, ByVal body As String, Optional ByVal status As Integer = 200)
        Dim html As String = "<!DOCTYPE html><html><head><meta charset=""utf-8""><title>" & H(title) & "</title></head><body><h1>" &
            H(title) & "</h1>" & body & "<hr><p><a href=""/"">stand-in web site</a></p></body></html>"
        Reply(ctx, status, "text/html; charset=utf-8", Encoding.UTF8.GetBytes(html))
    End Sub

    Private Function H(ByVal s As String) As String
        Return (s & "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;")
    End Function

    Private Sub Handle(ByVal ctx As HttpListenerContext)
        Dim req As HttpListenerRequest = ctx.Request
        Dim p As String = req.Url.AbsolutePath
        Dim q As Specialized.NameValueCollection = req.QueryString
        Log("web " & req.HttpMethod & " " & req.Url.PathAndQuery)
        Dim parts() As String = p.Trim("/"c).Split("/"c)

        If p = "/" Then
            Page(ctx, "音乐世界", "<p>会员 " & Members.Count & " 人，MIDI资源 " & MIDIs.Count & " 首，房间 " & AllRooms.Count & " 个。</p>" &
                 "<ul><li><a href=""/MemberInfo/MemberRegister.aspx"">注册</a></li><li><a href=""/MemberInfo/MemberLogin.aspx"">登录/找回密码</a></li>" &
                 "<li><a href=""/Manual/Manual.aspx"">用户手册</a></li></ul>")
        ElseIf p.Equals("/MemberInfo/MemberRegister.aspx", StringComparison.OrdinalIgnoreCase) Then
            ' Posting this form only renders the same page again, because Handle reads no form
            ' field, so no member is ever created here.
            Page(ctx, "注册会员", "<p>已有会员 " & Members.Count & " 人。</p><form method=""post""><p>用户名 <input name=""Name""></p><p>口令 <input name=""Password"" type=""password""></p><p>昵称 <input name=""NickName""></p><p><input type=""submit"" value=""注册""></p></form>")
        ElseIf p.Equals("/MemberInfo/MemberLogin.aspx", StringComparison.OrdinalIgnoreCase) Then
            ' Submitting this form only redisplays it, with no password check and no session
            ' created, and the forgotten-password link points nowhere.
            Page(ctx, "会员登录 / 找回口令", "<form method=""post""><p>用户名 <input name=""Name""></p><p>口令 <input name=""Password"" type=""password""></p><p><input type=""submit"" value=""登录""> <a href=""#"">忘记口令?</a></p></form>")
        ElseIf p.Equals("/MemberInfo/MemberDomain.aspx", StringComparison.OrdinalIgnoreCase) Then
            MemberDomain(ctx, q)
        ElseIf p.Equals("/Manual/Manual.aspx", StringComparison.OrdinalIgnoreCase) Then
            Page(ctx, "IXRAVEL 用户手册", "<ol><li>文件 &gt; 打开MIDI文件，选择要练习的曲子。</li><li>按空格键或工具栏「开始」演奏。</li>" &
                 "<li>网络 &gt; 登录音乐世界，进入房间与其他会员交流。</li><li>资源 &gt; 网络MIDI资源：下载与上传MIDI（现有 " & MIDIs.Count & " 首）。</li></ol>")
        ElseIf p.Equals("/ClientPage/ViewMemberRank.aspx", StringComparison.OrdinalIgnoreCase) Then
            MemberRank(ctx, q)
        ElseIf p.Equals("/ClientPage/ViewMIDIReview.aspx", StringComparison.OrdinalIgnoreCase) Then
            MIDIReview(ctx, q)
        ElseIf p.Equals("/ClientPage/ViewMIDIScoreRank.aspx", StringComparison.OrdinalIgnoreCase) Then
            MIDIScoreRank(ctx, q)
        ElseIf p.Equals("/Uploads/UploadMIDI.aspx", StringComparison.OrdinalIgnoreCase) Then
            UploadMIDI(ctx, q)
        ElseIf parts.Length = 6 AndAlso parts(0) = "data" AndAlso parts(1) = "MIDIResourcesData" Then
            ' /data/MIDIResourcesData/yyyy/MM/dd/{ID}.mid: the file of the song created on that day
            Dim midi As XElement = Nothing
            If parts(5).EndsWith(".mid", StringComparison.OrdinalIgnoreCase) AndAlso IsNumeric(Path.GetFileNameWithoutExtension(parts(5))) Then
                midi = FindMIDI(CInt(Path.GetFileNameWithoutExtension(parts(5))))
            End If
            If midi IsNot Nothing AndAlso AD(midi, "CreatTime").ToString("yyyy/MM/dd", Globalization.CultureInfo.InvariantCulture) = parts(2) & "/" & parts(3) & "/" & parts(4) Then
                SendFile(ctx, Path.Combine(DataFolder, A(midi, "File")), "audio/midi")
            Else
                Page(ctx, "404", "<p>没有此MIDI资源。</p>", 404)
            End If
        ElseIf parts.Length = 6 AndAlso parts(0) = "data" AndAlso parts(1) = "memberdata" AndAlso parts(3) = "pics" AndAlso parts(4) = "portrait" Then
            ' /data/memberdata/{id}/pics/portrait/{file}: the member's portrait as named in his data
            Dim m As XElement = If(IsNumeric(parts(2)), FindMember(CInt(parts(2))), Nothing)
            If m IsNot Nothing AndAlso A(m, "Portrait") = parts(5) Then
                SendFile(ctx, Path.Combine(DataFolder, "memberdata", parts(2), parts(5)), "image/png")
            Else
                Page(ctx, "404", "<p>没有此头像。</p>", 404)
            End If
        ElseIf p.Trim("/"c).Equals(A(Data.Root.Element("Client"), "File").Replace("\", "/"), StringComparison.OrdinalIgnoreCase) Then
            SendFile(ctx, Path.Combine(DataFolder, A(Data.Root.Element("Client"), "File")), "application/octet-stream")
        Else
            Page(ctx, "404", "<p>" & H(p) & " 不存在。</p>", 404)
        End If
    End Sub

    Private Sub SendFile(ByVal ctx As HttpListenerContext, ByVal file As String, ByVal type As String)
        If IO.File.Exists(file) Then
            Reply(ctx, 200, type, IO.File.ReadAllBytes(file))
        Else
            Page(ctx, "404", "<p>文件不存在。</p>", 404)
        End If
    End Sub

    ''' <summary>The member must be logged in to the game server (the Key is not checked here).</summary>
    Private Function LoggedInMember(ByVal q As Specialized.NameValueCollection) As XElement
        Dim id As String = q("MemberID")
        If id Is Nothing OrElse Not IsNumeric(id) OrElse q("Key") Is Nothing Then Return Nothing
        If Not HasSession(CInt(id)) Then Return Nothing
        Return FindMember(CInt(id))
    End Function

    Private Sub MemberDomain(ByVal ctx As HttpListenerContext, ByVal q As Specialized.NameValueCollection)
        Dim m As XElement = LoggedInMember(q)
        If m Is Nothing Then
            Page(ctx, "会员中心", "<p>请先登录音乐世界。</p>", 403)
            Exit Sub
        End If
        Dim id As Integer = AI(m, "ID")
        Dim sb As New StringBuilder
        sb.Append("<p>" & H(A(m, "NickName")) & "(" & id & ") 等级 " & AI(m, "Level") & "</p><p>" & H(A(m, "Signature")) & "</p>")
        sb.Append("<h2>我的最好成绩</h2><table border=""1""><tr><th>MIDI</th><th>命中率</th><th>分数</th><th>名次</th></tr>")
        For Each midi As XElement In MIDIs
            Dim ranked = RankedBestScores(AI(midi, "ID"))
            Dim mine As XElement = ranked.FirstOrDefault(Function(x) AI(x, "MemberID") = id)
            If mine IsNot Nothing Then
                sb.Append("<tr><td>" & H(A(midi, "Name")) & "</td><td>" & AI(mine, "HitRate") & "%</td><td>" & AI(mine, "Score") & "</td><td>" & (ranked.IndexOf(mine) + 1) & "</td></tr>")
            End If
        Next
        sb.Append("</table><h2>我上传的MIDI</h2><ul>")
        For Each midi As XElement In MIDIs.Where(Function(x) AI(x, "UploaderID") = id)
            sb.Append("<li>" & H(A(midi, "Name")) & " (" & AI(midi, "DownloadNum") & " 次下载)</li>")
        Next
        sb.Append("</ul>")
        Page(ctx, "会员中心", sb.ToString)
    End Sub

    ''' <summary>Top 100 members by level, then by number of songs with a score.</summary>
    Private Sub MemberRank(ByVal ctx As HttpListenerContext, ByVal q As Specialized.NameValueCollection)
        Dim me1 As XElement = LoggedInMember(q)
        Dim scores = Data.Root.Element("Scores").Elements("Score")
        Dim ranked = Members.Where(Function(m) AB(m, "Activated") And Not AB(m, "Blocked")).
            OrderByDescending(Function(m) AI(m, "Level")).
            ThenByDescending(Function(m) scores.Where(Function(s) AI(s, "MemberID") = AI(m, "ID")).Select(Function(s) AI(s, "MIDIID")).Distinct.Count).
            ThenBy(Function(m) AI(m, "ID")).Take(100).ToList
        Dim sb As New StringBuilder("<table border=""1""><tr><th>名次</th><th>会员</th><th>等级</th><th>有成绩的曲子</th></tr>")
        For i As Integer = 0 To ranked.Count - 1
            Dim id As Integer = AI(ranked(i), "ID")
            Dim mark As String = If(me1 IsNot Nothing AndAlso AI(me1, "ID") = id, " (我)", "")
            sb.Append("<tr><td>" & (i + 1) & "</td><td>" & H(A(ranked(i), "NickName")) & "(" & id & ")" & mark & "</td><td>" & AI(ranked(i), "Level") & "</td><td>" &
                      scores.Where(Function(s) AI(s, "MemberID") = id).Select(Function(s) AI(s, "MIDIID")).Distinct.Count & "</td></tr>")
        Next
        sb.Append("</table>")
        Page(ctx, "会员排行榜", sb.ToString)
    End Sub

    Private Sub MIDIReview(ByVal ctx As HttpListenerContext, ByVal q As Specialized.NameValueCollection)
        Dim midi As XElement = If(IsNumeric(q("ID")), FindMIDI(CInt(q("ID"))), Nothing)
        If midi Is Nothing Then
            Page(ctx, "MIDI评论", "<p>没有此MIDI资源。</p>", 404)
            Exit Sub
        End If
        Dim id As Integer = AI(midi, "ID")
        Dim sb As New StringBuilder("<p>《" & H(A(midi, "Name")) & "》 评分 " & Rating(id) & "，评论 " & Reviews(id).Count & " 条</p><ul>")
        For Each rv As XElement In Reviews(id).OrderByDescending(Function(x) AD(x, "Time"))
            sb.Append("<li>" & H(A(FindMember(AI(rv, "MemberID")), "NickName")) & " " & AD(rv, "Time").ToString("yyyy-MM-dd HH:mm") & " 评分 " & AI(rv, "Rating") & "：" & H(rv.Value) & "</li>")
        Next
        sb.Append("</ul>")
        If LoggedInMember(q) Is Nothing Then sb.Append("<p>登录后可以发表评论。</p>")
        Page(ctx, "MIDI评论", sb.ToString)
    End Sub

    Private Sub MIDIScoreRank(ByVal ctx As HttpListenerContext, ByVal q As Specialized.NameValueCollection)
        Dim midi As XElement = If(IsNumeric(q("ID")), FindMIDI(CInt(q("ID"))), Nothing)
        If midi Is Nothing Then
            Page(ctx, "成绩排行", "<p>没有此MIDI资源。</p>", 404)
            Exit Sub
        End If
        Dim ranked = RankedBestScores(AI(midi, "ID"))
        Dim sb As New StringBuilder("<p>《" & H(A(midi, "Name")) & "》</p><table border=""1""><tr><th>名次</th><th>会员</th><th>命中率</th><th>分数</th><th>时间</th></tr>")
        For i As Integer = 0 To ranked.Count - 1
            sb.Append("<tr><td>" & (i + 1) & "</td><td>" & H(A(FindMember(AI(ranked(i), "MemberID")), "NickName")) & "</td><td>" & AI(ranked(i), "HitRate") & "%</td><td>" &
                      AI(ranked(i), "Score") & "</td><td>" & AD(ranked(i), "Time").ToString("yyyy-MM-dd HH:mm") & "</td></tr>")
        Next
        sb.Append("</table>")
        Page(ctx, "成绩排行", sb.ToString)
    End Sub

    ''' <summary>
    ''' POST multipart/form-data (WebClient.UploadFile) with Uploader, MIDIName, Remarks, Fingers in the query.
    ''' The file gets a new ID written into its first track as the resource marker the client reads.
    ''' </summary>
    Private Sub UploadMIDI(ByVal ctx As HttpListenerContext, ByVal q As Specialized.NameValueCollection)
        If ctx.Request.HttpMethod <> "POST" Then
            Page(ctx, "上传MIDI", "<p>请用IXRAVEL上传。</p>", 405)
            Exit Sub
        End If
        Dim uploader As Integer = If(IsNumeric(q("Uploader")), CInt(q("Uploader")), 0)
        If Not HasSession(uploader) Then
            Page(ctx, "上传MIDI", "<p>请先登录。</p>", 403)
            Exit Sub
        End If
        Dim body() As Byte
        Using ms As New MemoryStream
            ctx.Request.InputStream.CopyTo(ms)
            body = ms.ToArray
        End Using
        Dim fileBytes() As Byte = MultipartFile(body, ctx.Request.ContentType)
        If fileBytes Is Nothing OrElse fileBytes.Length < 22 OrElse Encoding.ASCII.GetString(fileBytes, 0, 4) <> "MThd" Then
            Page(ctx, "上传MIDI", "<p>不是MIDI文件。</p>", 400)
            Exit Sub
        End If
        Dim id As Integer = If(MIDIs.Any, MIDIs.Max(Function(m) AI(m, "ID")), 0) + 1
        Dim marked() As Byte = WithResourceMarker(fileBytes, id)
        Dim rel As String = "midi/" & id & ".mid"
        Directory.CreateDirectory(Path.Combine(DataFolder, "midi"))
        File.WriteAllBytes(Path.Combine(DataFolder, rel), marked)
        Dim name As String = If(q("MIDIName"), "").Trim
        If name = "" Then name = "MIDI " & id
        Dim nowText As String = DateText(Now)
        Data.Root.Element("MIDIs").Add(New XElement("MIDI", New XAttribute("ID", id), New XAttribute("Name", name), New XAttribute("Alias", ""),
            New XAttribute("Author", ""), New XAttribute("Category", ""), New XAttribute("Remarks", If(q("Remarks"), "")), New XAttribute("Level", 0),
            New XAttribute("Fingers", If(q("Fingers") = "1", "true", "false")), New XAttribute("DownloadNum", 0), New XAttribute("CreatTime", nowText),
            New XAttribute("EditTime", nowText), New XAttribute("UploaderID", uploader), New XAttribute("File", rel)))
        SaveData()
        Page(ctx, "上传MIDI", "<p>《" & H(name) & "》上传成功，编号 " & id & "。</p>")
    End Sub

    ''' <summary>The first file part of a multipart/form-data body.</summary>
    Private Function MultipartFile(ByVal body() As Byte, ByVal contentType As String) As Byte()
        Dim i As Integer = contentType.IndexOf("boundary=", StringComparison.OrdinalIgnoreCase)
        If i < 0 Then Return body
        Dim boundary() As Byte = Encoding.ASCII.GetBytes("--" & contentType.Substring(i + 9).Trim(""""c))
        Dim start As Integer = IndexOf(body, boundary, 0)
        If start < 0 Then Return Nothing
        Dim headerEnd As Integer = IndexOf(body, Encoding.ASCII.GetBytes(vbCrLf & vbCrLf), start)
        If headerEnd < 0 Then Return Nothing
        Dim dataStart As Integer = headerEnd + 4
        Dim dataEnd As Integer = IndexOf(body, Encoding.ASCII.GetBytes(vbCrLf).Concat(boundary).ToArray, dataStart)
        If dataEnd < 0 Then Return Nothing
        Dim result(dataEnd - dataStart - 1) As Byte
        Array.Copy(body, dataStart, result, 0, result.Length)
        Return result
    End Function

    Private Function IndexOf(ByVal data() As Byte, ByVal pattern() As Byte, ByVal start As Integer) As Integer
        For i As Integer = start To data.Length - pattern.Length
            Dim ok As Boolean = True
            For j As Integer = 0 To pattern.Length - 1
                If data(i + j) <> pattern(j) Then ok = False : Exit For
            Next
            If ok Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Puts the resource marker (delta 0, meta FF 06 len 12: FF 59 FF 50 FF 59 [ID 4 bytes LE] FF 41) at the start of
    ''' the first track, replacing one already there, and fixes the track length.
    ''' </summary>
    Public Function WithResourceMarker(ByVal midi() As Byte, ByVal id As Integer) As Byte()
        Dim trk As Integer = 14 + 0                                     'header chunk: "MThd" + 4 + 6
        Dim headerLen As Integer = (CInt(midi(4)) << 24) Or (CInt(midi(5)) << 16) Or (CInt(midi(6)) << 8) Or midi(7)
        trk = 8 + headerLen
        If Encoding.ASCII.GetString(midi, trk, 4) <> "MTrk" Then Return midi
        Dim trkLen As Integer = (CInt(midi(trk + 4)) << 24) Or (CInt(midi(trk + 5)) << 16) Or (CInt(midi(trk + 6)) << 8) Or midi(trk + 7)
        Dim events As Integer = trk + 8
        Dim marker As New List(Of Byte) From {&H0, &HFF, &H6, &HC, &HFF, &H59, &HFF, &H50, &HFF, &H59}
        marker.AddRange(BitConverter.GetBytes(CUInt(id)))
        marker.AddRange({CByte(&HFF), CByte(&H41)})
        Dim skip As Integer = 0
        If midi.Length >= events + 16 AndAlso midi(events) = 0 AndAlso midi(events + 1) = &HFF AndAlso midi(events + 2) = 6 AndAlso midi(events + 3) = &HC AndAlso
                midi(events + 4) = &HFF AndAlso midi(events + 5) = &H59 Then skip = 16
        Dim result As New List(Of Byte)
        result.AddRange(midi.Take(events))
        result.AddRange(marker)
        result.AddRange(midi.Skip(events + skip))
        Dim newLen As Integer = trkLen - skip + marker.Count
        result(trk + 4) = CByte((newLen >> 24) And &HFF)
        result(trk + 5) = CByte((newLen >> 16) And &HFF)
        result(trk + 6) = CByte((newLen >> 8) And &HFF)
        result(trk + 7) = CByte(newLen And &HFF)
        Return result.ToArray
    End Function

End Module
