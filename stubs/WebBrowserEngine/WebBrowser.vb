' Stand-in for a web browser engine (a renderer that can't be had here: Mono's gluezilla/WebKit engine),
' loaded by Mono's System.Windows.Forms.WebBrowser through Mono.WebBrowser.Manager when
' MONO_BROWSER_ENGINE=webkit (assembly "mono-webkit", type Mono.WebKit.WebBrowser, cast to IWebBrowser).
' Navigating (Navigation.Go, Reload) fetches the address with an HTTP GET (System.Net.WebClient) and raises
' LoadStarted, LoadCommited, ProgressChanged and LoadFinished; the page is kept as text (Html), nothing is
' drawn and there is no DOM (Document and Window are Nothing). IWebBrowser has an event whose handler returns
' a value, which Visual Basic can't implement, so the engine answers the interface through a RealProxy.
Imports System.Reflection
Imports System.Runtime.Remoting.Activation
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports System.Runtime.Remoting.Services

Namespace Mono.WebKit

    ''' <summary>The type Manager creates: its attribute hands out the engine instead</summary>
    <Engine.Attribute>
    Public Class WebBrowser
        Inherits ContextBoundObject
    End Class

    ''' <summary>Answers IWebBrowser and its INavigation</summary>
    Public Class Engine
        Inherits RealProxy

        Public Class Attribute
            Inherits ProxyAttribute
            Public Overrides Function CreateInstance(ByVal serverType As Type) As MarshalByRefObject
                Return CType(New Engine(GetType(IWebBrowser), Nothing).GetTransparentProxy(), MarshalByRefObject)
            End Function
        End Class

        Private ReadOnly Browser As Engine                                 'for the navigation: its browser
        Private ReadOnly Handlers As New Dictionary(Of String, [Delegate])
        Private Nav As Object
        ''' <summary>The last address fetched and its text</summary>
        Public Url As String = ""
        Public Html As String = ""

        Public Sub New(ByVal face As Type, ByVal browser As Engine)
            MyBase.New(face)
            Me.Browser = browser
        End Sub

        Public Overrides Function Invoke(ByVal msg As IMessage) As IMessage
            If TypeOf msg Is IConstructionCallMessage Then Return EnterpriseServicesHelper.CreateConstructionReturnMessage(CType(msg, IConstructionCallMessage), CType(GetTransparentProxy(), MarshalByRefObject))
            Dim c As IMethodCallMessage = CType(msg, IMethodCallMessage)
            Dim ret As Type = CType(c.MethodBase, MethodInfo).ReturnType
            Dim result As Object = If(ret.IsValueType AndAlso ret IsNot GetType(Void), Activator.CreateInstance(ret), Nothing)
            Dim name As String = c.MethodName
            If name.StartsWith("add_") Then
                Handlers(name.Substring(4)) = [Delegate].Combine(If(Handlers.ContainsKey(name.Substring(4)), Handlers(name.Substring(4)), Nothing), CType(c.Args(0), [Delegate]))
            ElseIf name.StartsWith("remove_") AndAlso Handlers.ContainsKey(name.Substring(7)) Then
                Handlers(name.Substring(7)) = [Delegate].Remove(Handlers(name.Substring(7)), CType(c.Args(0), [Delegate]))
            ElseIf name = "Load" OrElse name = "get_Initialized" Then
                result = True
            ElseIf name = "get_Navigation" Then
                If Nav Is Nothing Then Nav = New Engine(GetType(INavigation), Me).GetTransparentProxy()
                result = Nav
            ElseIf name = "Render" AndAlso TypeOf c.Args(0) Is String Then
                Html = CStr(c.Args(0))
            ElseIf name = "Go" AndAlso TypeOf c.Args(0) Is String Then
                Browser.Fetch(CStr(c.Args(0)))
            ElseIf name = "Reload" AndAlso Browser.Url <> "" Then
                Browser.Fetch(Browser.Url)
            End If
            Return New ReturnMessage(result, Nothing, 0, c.LogicalCallContext, c)
        End Function

        Private Sub Raise(ByVal name As String, ByVal e As EventArgs)
            If Handlers.ContainsKey(name) AndAlso Handlers(name) IsNot Nothing Then Handlers(name).DynamicInvoke(GetTransparentProxy(), e)
        End Sub

        ''' <summary>GET the address and raise the load events as an engine does</summary>
        Private Sub Fetch(ByVal address As String)
            Dim started As New LoadStartedEventArgs(address, "")
            Raise("LoadStarted", started)
            If started.Cancel Then Return
            Url = address
            Try
                Using client As New Net.WebClient With {.Encoding = Text.Encoding.UTF8}
                    Html = client.DownloadString(address)
                End Using
            Catch ex As Net.WebException
                Html = "<html><body>" & ex.Message & "</body></html>"
            End Try
            Raise("LoadCommited", New LoadCommitedEventArgs(address))
            Raise("ProgressChanged", New ProgressChangedEventArgs(1, 1))
            Raise("LoadFinished", New LoadFinishedEventArgs(address))
        End Sub
    End Class

End Namespace
