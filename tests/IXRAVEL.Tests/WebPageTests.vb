Imports System.Reflection
Imports IXRAVEL

''' <summary>
''' 会员排行榜等窗体的网页：窗体的 WebBrowser 经浏览器引擎替身(stubs/WebBrowserEngine, MONO_BROWSER_ENGINE=webkit)向替身服务器取页。
''' </summary>
Public Class WebPageTests

    ''' <summary>爱丽丝登录后打开会员排行榜：服务器收到带她的会员号与密钥的页面请求</summary>
    <Fact>
    Public Sub MemberRankFetchesTheServerPage()
        Environment.SetEnvironmentVariable("MONO_BROWSER_ENGINE", "webkit")    'Mono 在每个 WebBrowser 创建时读取
        ' The server runs on port 27820. Its private Server process's output lines go into the
        ' log, which is searched for the page request.
        Using srv As New StandInServer(27820, Nothing)
            Dim log As New Concurrent.ConcurrentQueue(Of String)
            Dim server As Process = CType(GetType(StandInServer).GetField("Server", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(srv), Process)
            ' e.Data is Nothing when the output stream ends, hence the null check in the search.
            AddHandler server.OutputDataReceived, Sub(s, e) log.Enqueue(e.Data)
            Dim alice As clsNet = srv.Client("alice")
            StandInServer.AsProgramClient(alice,
                Sub()
                    ' Showing the form makes its WebBrowser request the rank page. The Using block
                    ' disposes the form afterwards.
                    Using rank As New frmViewMemberRank
                        rank.Show()
                        ' Only the path, the member ID and the presence of Key= are checked, not
                        ' the key's value.
                        Dim page As String = "web GET /ClientPage/ViewMemberRank.aspx?MemberID=" & alice.MusicWorld.CurrentUserInfo.MemberID & "&Key="
                        ' On failure, the assert message lists every logged line.
                        Assert.True(StandInServer.WaitFor(Function() log.Any(Function(l) l IsNot Nothing AndAlso l.Contains(page))), String.Join(vbLf, log))
                    End Using
                End Sub)
        End Using
    End Sub
End Class
