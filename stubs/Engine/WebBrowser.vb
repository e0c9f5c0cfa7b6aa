' Stand-in for the browser engine (see README, "Stand-ins"). Mono's Windows Forms WebBrowser loads
' it as the assembly mono-webkit when MONO_BROWSER_ENGINE=webkit, creates Mono.WebKit.WebBrowser and
' uses it as a Mono.WebBrowser.IWebBrowser. It draws nothing. Navigation.Go fetches the page through
' the web proxy that http_proxy names (the stand-in server, which has no TLS, so an https address is
' asked over plain HTTP) once the calling code has run, then raises LoadFinished, which Windows
' Forms turns into DocumentCompleted.
' Visual Basic cannot declare IWebBrowser.CreateNewWindow (its delegate returns a value), so the
' engine's objects implement no interface: each is handed out behind a Face, a proxy that answers
' for any interface by calling the object's member of the same name and parameters. What the
' object does not have does nothing and gives the default value.
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Activation
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports System.Runtime.Remoting.Services
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.WebBrowser

Namespace Mono.WebKit
    ''' <summary>What Mono.WebBrowser's Manager creates: an Engine behind its Face.</summary>
    <Face>
    Public Class WebBrowser
        Inherits ContextBoundObject
    End Class

    <AttributeUsage(AttributeTargets.Class)>
    Public Class FaceAttribute
        Inherits ProxyAttribute

        Public Overrides Function CreateInstance(ByVal serverType As Type) As MarshalByRefObject
            Return DirectCast(New Face(New Engine, serverType).GetTransparentProxy(), MarshalByRefObject)
        End Function
    End Class

    Public Class Face
        Inherits RealProxy
        Implements IRemotingTypeInfo

        Private ReadOnly Target As Object

        Public Sub New(ByVal target As Object, Optional ByVal serverType As Type = Nothing)
            MyBase.New(If(serverType, GetType(MarshalByRefObject)))
            Me.Target = target
        End Sub

        Public Shared Function Wrap(ByVal target As Object) As Object
            Return New Face(target).GetTransparentProxy()
        End Function

        Public Property TypeName As String Implements IRemotingTypeInfo.TypeName

        Public Function CanCastTo(ByVal type As Type, ByVal proxy As Object) As Boolean Implements IRemotingTypeInfo.CanCastTo
            Return type.IsInterface
        End Function

        Public Overrides Function Invoke(ByVal message As IMessage) As IMessage
            Dim construction = TryCast(message, IConstructionCallMessage)
            If construction IsNot Nothing Then
                Return EnterpriseServicesHelper.CreateConstructionReturnMessage(construction, DirectCast(GetTransparentProxy(), MarshalByRefObject))
            End If
            Dim asked = DirectCast(message, IMethodCallMessage)
            Dim returns = DirectCast(asked.MethodBase, MethodInfo).ReturnType
            Dim member = Target.GetType().GetMethod(asked.MethodName, DirectCast(asked.MethodSignature, Type()))
            Dim result As Object = Nothing
            Try
                If member IsNot Nothing Then result = member.Invoke(Target, asked.Args)
            Catch ex As TargetInvocationException
                Return New ReturnMessage(ex.InnerException, asked)
            End Try
            If result Is Nothing AndAlso returns.IsValueType AndAlso returns IsNot GetType(Void) Then result = Activator.CreateInstance(returns)
            If result IsNot Nothing AndAlso returns.IsInterface AndAlso Not returns.IsInstanceOfType(result) Then result = Wrap(result)
            Return New ReturnMessage(result, Nothing, 0, asked.LogicalCallContext, asked)
        End Function
    End Class

    ''' <summary>The engine: IWebBrowser and its INavigation.</summary>
    Public Class Engine
        Private Page As Node

        Public Event LoadFinished As LoadFinishedEventHandler

        Public Function Load(ByVal handle As IntPtr, ByVal width As Integer, ByVal height As Integer) As Boolean
            Return True
        End Function

        Public ReadOnly Property Initialized As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property Document As Node
            Get
                Return Page
            End Get
        End Property

        Public ReadOnly Property Navigation As Engine
            Get
                Return Me
            End Get
        End Property

        Public Sub Go(ByVal url As String)
            Open(url, "GET", Nothing)
        End Sub

        ' Fetches the page once the calling code has run, on the thread that asked for it.
        Friend Sub Open(ByVal url As String, ByVal method As String, ByVal form As String)
            Dim later As New Windows.Forms.Timer With {.Interval = 1}
            AddHandler later.Tick, Sub()
                                       later.Dispose()
                                       Fetch(url, method, form)
                                   End Sub
            later.Start()
        End Sub

        Private Sub Fetch(ByVal url As String, ByVal method As String, ByVal form As String)
            Dim html As String
            Try
                Dim request = WebRequest.Create(Regex.Replace(url, "^https:", "http:", RegexOptions.IgnoreCase))
                request.Method = method
                If form IsNot Nothing Then
                    request.ContentType = "application/x-www-form-urlencoded"
                    Dim body = Encoding.UTF8.GetBytes(form)
                    Using stream = request.GetRequestStream()
                        stream.Write(body, 0, body.Length)
                    End Using
                End If
                Using response = request.GetResponse(), reader As New StreamReader(response.GetResponseStream())
                    html = reader.ReadToEnd()
                End Using
            Catch ex As WebException
                html = "<html><body>" & WebUtility.HtmlEncode(ex.Message) & "</body></html>"
            End Try
            Page = New Node(Me, url, html)
            RaiseEvent LoadFinished(Me, New LoadFinishedEventArgs(url))
        End Sub
    End Class

    ''' <summary>
    ''' A page (IDocument, and its own document element) or one of the page's elements (IElement)
    ''' with the attributes of its tag; names are case-insensitive and an absent one reads as "".
    ''' Windows Forms clicks an element by InvokeScript on the page without naming it, so the page
    ''' clicks the element whose attribute was read last: a checkbox or radio button toggles, a
    ''' submit input submits its form.
    ''' </summary>
    Public Class Node
        Private ReadOnly Browser As Engine
        Private ReadOnly Page As Node
        Private ReadOnly Tag As String
        Private ReadOnly Form As Node
        Private ReadOnly Attributes As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly PageUrl, Html As String
        Private ReadOnly Elements As New List(Of Node)
        Private LastRead As Node

        Friend Sub New(ByVal browser As Engine, ByVal url As String, ByVal html As String)
            Me.Browser = browser
            Page = Me
            Tag = "HTML"
            PageUrl = url
            Me.Html = html
            Dim form As Node = Nothing
            For Each found As Match In Regex.Matches(html, "<(/?)([a-zA-Z][a-zA-Z0-9]*)([^>]*)>")
                Dim name = found.Groups(2).Value.ToUpperInvariant()
                If found.Groups(1).Value = "/" Then
                    If name = "FORM" Then form = Nothing
                    Continue For
                End If
                Dim element As New Node(Me, name, found.Groups(3).Value, form)
                Elements.Add(element)
                If name = "FORM" Then form = element
            Next
        End Sub

        Private Sub New(ByVal page As Node, ByVal tag As String, ByVal attributeText As String, ByVal form As Node)
            Browser = page.Browser
            Me.Page = page
            Me.Tag = tag
            Me.Form = form
            For Each found As Match In Regex.Matches(attributeText, "([\w-]+)(?:\s*=\s*(?:""([^""]*)""|'([^']*)'|([^\s""'>]+)))?")
                Attributes(found.Groups(1).Value) = WebUtility.HtmlDecode(found.Groups(2).Value & found.Groups(3).Value & found.Groups(4).Value)
            Next
        End Sub

        Private Function Value(ByVal name As String) As String
            Return If(Attributes.ContainsKey(name), Attributes(name), "")
        End Function

        Public Function GetAttribute(ByVal name As String) As String
            Page.LastRead = Me
            Return Value(name)
        End Function

        Public Sub SetAttribute(ByVal name As String, ByVal text As String)
            Attributes(name) = text
        End Sub

        Public Function GetElementsByTagName(ByVal name As String) As List(Of Object)
            Return Elements.Where(Function(e) Page Is Me AndAlso e.Tag = name.ToUpperInvariant()).Select(AddressOf Face.Wrap).ToList()
        End Function

        Public Function InvokeScript(ByVal script As String) As String
            If script.Contains("click()") AndAlso LastRead IsNot Nothing Then LastRead.Press()
            Return ""
        End Function

        Private Sub Press()
            Dim type = Value("type").ToLowerInvariant()
            If type = "checkbox" OrElse type = "radio" Then
                If Not Attributes.Remove("checked") Then Attributes("checked") = "checked"
            ElseIf type = "submit" AndAlso Form IsNot Nothing Then
                Dim sent = Page.Elements.Where(Function(e) e.Form Is Form AndAlso e.Tag = "INPUT" AndAlso e.Attributes.ContainsKey("name") AndAlso
                                                   (e Is Me OrElse {"", "text", "hidden", "password"}.Contains(e.Value("type").ToLowerInvariant()) OrElse
                                                    (e.Attributes.ContainsKey("checked") AndAlso {"checkbox", "radio"}.Contains(e.Value("type").ToLowerInvariant()))))
                Dim fields = String.Join("&", sent.Select(Function(e) Uri.EscapeDataString(e.Value("name")) & "=" &
                                                              Uri.EscapeDataString(If(e.Attributes.ContainsKey("value"), e.Value("value"), "on"))))
                Dim action = New Uri(New Uri(Page.PageUrl), Form.Value("action")).ToString()
                If Form.Value("method").ToLowerInvariant() = "post" Then
                    Browser.Open(action, "POST", fields)
                Else
                    Browser.Open(action.Split("?"c)(0) & "?" & fields, "GET", Nothing)
                End If
            End If
        End Sub

        Public ReadOnly Property DocumentElement As Node
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property OuterHTML As String
            Get
                Return Html
            End Get
        End Property

        Public ReadOnly Property Url As String
            Get
                Return PageUrl
            End Get
        End Property

        Public ReadOnly Property Title As String
            Get
                Return Regex.Match(Html, "<title>(.*?)</title>", RegexOptions.IgnoreCase Or RegexOptions.Singleline).Groups(1).Value
            End Get
        End Property

        Public ReadOnly Property Owner As Node
            Get
                Return Page
            End Get
        End Property

        Public ReadOnly Property TagName As String
            Get
                Return Tag
            End Get
        End Property
    End Class
End Namespace
