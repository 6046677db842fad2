' Stand-in for the browser engine behind Mono's WebBrowser control: it fetches pages over http:// or
' file://, parses them with HtmlAgilityPack and raises the load events; nothing is drawn.
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Activation
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports System.Runtime.Remoting.Services
Imports Mono.WebBrowser

''' <summary>
''' The class that Mono's WebBrowser control creates (MONO_BROWSER_ENGINE=webkit) and uses as its
''' IWebBrowser and INavigation. Visual Basic cannot declare IWebBrowser's CreateNewWindow event,
''' whose delegate returns a value, so the instance is a proxy that hands each call to the Engine
''' member of the same name.
''' </summary>
<EngineProxy>
Public Class WebBrowser
    Inherits ContextBoundObject
End Class

<AttributeUsage(AttributeTargets.Class)>
Public Class EngineProxyAttribute
    Inherits ProxyAttribute

    Public Overrides Function CreateInstance(serverType As Type) As MarshalByRefObject
        Return CType(New EngineProxy(serverType).GetTransparentProxy(), MarshalByRefObject)
    End Function
End Class

Public Class EngineProxy
    Inherits RealProxy
    Implements IRemotingTypeInfo

    Private ReadOnly _engine As Engine

    Public Sub New(serverType As Type)
        MyBase.New(serverType)
        ' Mono runs a call on a context-bound proxy without Invoke when the calling thread's context is the
        ' proxy's; the finalizer thread at exit has none, as a new proxy has: give the proxy a context of its own.
        GetType(RealProxy).GetField("_targetContext", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Me, New Contexts.Context())
        _engine = New Engine(GetTransparentProxy())
    End Sub

    Public Property TypeName As String Implements IRemotingTypeInfo.TypeName

    Public Function CanCastTo(fromType As Type, o As Object) As Boolean Implements IRemotingTypeInfo.CanCastTo
        Return fromType.IsInterface
    End Function

    ''' <summary>Handlers of the events that the engine never raises are accepted and dropped.</summary>
    Public Overrides Function Invoke(message As IMessage) As IMessage
        If TypeOf message Is IConstructionCallMessage Then
            Return EnterpriseServicesHelper.CreateConstructionReturnMessage(CType(message, IConstructionCallMessage), CType(GetTransparentProxy(), MarshalByRefObject))
        End If
        Dim callMessage As IMethodCallMessage = CType(message, IMethodCallMessage)
        Dim method As MethodInfo = GetType(Engine).GetMethod(callMessage.MethodName, CType(callMessage.MethodSignature, Type()))
        Try
            If method IsNot Nothing Then
                Return New ReturnMessage(method.Invoke(_engine, callMessage.Args), Nothing, 0, callMessage.LogicalCallContext, callMessage)
            ElseIf callMessage.MethodName.StartsWith("add_") OrElse callMessage.MethodName.StartsWith("remove_") Then
                Return New ReturnMessage(Nothing, Nothing, 0, callMessage.LogicalCallContext, callMessage)
            End If
            Throw New NotSupportedException(callMessage.MethodName)
        Catch ex As TargetInvocationException
            Return New ReturnMessage(ex.InnerException, callMessage)
        Catch ex As Exception
            Return New ReturnMessage(ex, callMessage)
        End Try
    End Function
End Class

''' <summary>The members of IWebBrowser and INavigation that Mono's WebBrowser control calls.</summary>
Public Class Engine

    Private ReadOnly _shell As Object
    Private _poster As System.Windows.Forms.Control
    Private _document As Document
    Private _request As Integer

    Public Function Load(handle As IntPtr, width As Integer, height As Integer) As Boolean
        _poster = New System.Windows.Forms.Control()
        Return _poster.Handle <> IntPtr.Zero
    End Function

    ''' <summary>
    ''' Starts a load: LoadStarted at once, the fetch and the other events later from the message loop,
    ''' so that a caller that clears its completion flag after this call still sees them.
    ''' </summary>
    Friend Sub Open(url As String, postData As String)
        If String.IsNullOrEmpty(url) Then url = "about:blank"
        _request += 1
        Dim request As Integer = _request
        RaiseEvent LoadStarted(Me, New LoadStartedEventArgs(url, String.Empty))
        _poster.BeginInvoke(New Action(Sub() Complete(request, url, postData)))
    End Sub

    Private Sub Complete(request As Integer, url As String, postData As String)
        If request <> _request Then Return
        Try
            Dim html As String
            Try
                html = Fetch(url, postData)
            Catch ex As Exception
                html = "<html><body>" & WebUtility.HtmlEncode(ex.Message) & "</body></html>"
            End Try
            _document = New Document(Me, html, url)
            RaiseEvent LoadCommited(Me, New LoadCommitedEventArgs(url))
            RaiseEvent ProgressChanged(Me, New ProgressChangedEventArgs(100, 100))
            RaiseEvent LoadFinished(Me, New LoadFinishedEventArgs(url))
        Catch ex As Exception
            Console.Error.WriteLine(ex)
        End Try
    End Sub

    ''' <summary>Returns the page text; url becomes the address the response came from.</summary>
    Private Shared Function Fetch(ByRef url As String, postData As String) As String
        If url = "about:blank" Then Return "<html><body></body></html>"
        Dim address As New Uri(url)
        If address.IsFile Then Return File.ReadAllText(address.LocalPath)
        Dim request As HttpWebRequest = CType(WebRequest.Create(address), HttpWebRequest)
        request.Proxy = Nothing
        If postData IsNot Nothing Then
            Dim body As Byte() = Text.Encoding.UTF8.GetBytes(postData)
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            Using stream As Stream = request.GetRequestStream()
                stream.Write(body, 0, body.Length)
            End Using
        End If
        Dim response As HttpWebResponse
        Try
            response = CType(request.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            response = CType(ex.Response, HttpWebResponse)
        End Try
        Using response
            url = response.ResponseUri.ToString()
            Dim charset As String = If(String.IsNullOrEmpty(response.CharacterSet), "utf-8", response.CharacterSet)
            Using reader As New StreamReader(response.GetResponseStream(), Text.Encoding.GetEncoding(charset))
                Return reader.ReadToEnd()
            End Using
        End Using
    End Function

    Friend Sub New(shell As Object)
        _shell = shell
    End Sub

    Public ReadOnly Property Navigation As INavigation
        Get
            Return CType(_shell, INavigation)
        End Get
    End Property

    Public ReadOnly Property Document As IDocument
        Get
            Return _document
        End Get
    End Property

    Public Sub Go(url As String)
        Open(url, Nothing)
    End Sub

    ' The control's own calls (size, focus, visibility, disposal): nothing is drawn, so nothing to do.
    Public Sub Resize(width As Integer, height As Integer)
    End Sub
    Public Sub Activate()
    End Sub
    Public Sub Deactivate()
    End Sub
    Public Sub FocusOut()
    End Sub
    Public Sub Shutdown()
    End Sub
    ' The control refreshes (reload if expired) when a dialog disables its form: pages here never expire.
    Public Sub Reload(options As ReloadOption)
    End Sub

    Public Event LoadStarted As LoadStartedEventHandler
    Public Event LoadCommited As LoadCommitedEventHandler
    Public Event ProgressChanged As ProgressChangedEventHandler
    Public Event LoadFinished As LoadFinishedEventHandler

End Class
