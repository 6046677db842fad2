Imports System.Net
Imports Average.DrawbackAutomation
Imports Average.RAPWeb

''' <summary>
''' Runs RAPWeb scripts in a WebBrowser (Mono's control over the browser engine stand-in), against the
''' pages under tests/pages served by a small HTTP server; its /echo page lists what was submitted.
''' </summary>
Public Module Web

    Private _server As HttpListener
    Public ReadOnly Pages As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "pages")

    ''' <summary>The address of a test page on the server.</summary>
    Public Function Page(name As String) As String
        If _server Is Nothing Then
            Dim port As Integer = New Random().Next(20000, 40000)
            _server = New HttpListener()
            _server.Prefixes.Add(String.Format("http://localhost:{0}/", port))
            _server.Start()
            Threading.ThreadPool.QueueUserWorkItem(Sub() Serve(_server))
        End If
        Return _server.Prefixes.First() & name
    End Function

    Private Sub Serve(server As HttpListener)
        While server.IsListening
            Dim context As HttpListenerContext = server.GetContext()
            Dim html As String
            If context.Request.Url.AbsolutePath = "/echo" Then
                Dim form As String = context.Request.Url.Query.TrimStart("?"c)
                If context.Request.HasEntityBody Then form = New StreamReader(context.Request.InputStream).ReadToEnd()
                Dim fields = System.Web.HttpUtility.ParseQueryString(form)
                html = "<html><body><ul>" & String.Join("", fields.AllKeys.Select(Function(k) String.Format("<li id=""{0}"">{1}</li>", k, WebUtility.HtmlEncode(fields(k))))) & "</ul></body></html>"
            Else
                html = File.ReadAllText(Path.Combine(Pages, context.Request.Url.AbsolutePath.TrimStart("/"c)))
            End If
            Dim body As Byte() = Text.Encoding.UTF8.GetBytes(html)
            context.Response.ContentType = "text/html; charset=utf-8"
            context.Response.OutputStream.Write(body, 0, body.Length)
            context.Response.Close()
        End While
    End Sub

    Public Function NewPanel() As OperationPanel
        Dim icons As New ImageList()
        For i As Integer = 0 To 3
            icons.Images.Add(New Drawing.Bitmap(16, 16))
        Next
        Return New OperationPanel(icons, New PictureBox(), New Label(), New Button(), New Label(), New Panel())
    End Function

    ''' <summary>A RAPWeb over a new browser with the script's Workflow and the data's Messages.</summary>
    Public Function NewRAPWeb(browser As WebBrowser, workflow As XElement, data As XElement, ParamArray actions As BasicAction()) As Average.RAPWeb.RAPWeb
        Dim rap As New Average.RAPWeb.RAPWeb(browser, NewPanel())
        rap.ScriptRapt = ToXml(<RAPWeb><%= workflow %></RAPWeb>)
        rap.DataRapt = If(data Is Nothing, Nothing, ToXml(<RAPWeb><%= data %></RAPWeb>))
        rap.ExecutionList.AddRange(actions)
        Return rap
    End Function

    Public Function ToXml(element As XElement) As XmlDocument
        Dim doc As New XmlDocument()
        doc.LoadXml(element.ToString())
        Return doc
    End Function

    ''' <summary>The text of the element with this id on the browser's page.</summary>
    Public Function Field(browser As WebBrowser, id As String) As String
        Dim element As HtmlElement = browser.Document.GetElementById(id)
        Return If(element Is Nothing, Nothing, element.InnerText)
    End Function

    ''' <summary>Opens a page in the browser and waits until it has loaded.</summary>
    Public Sub Open(browser As WebBrowser, url As String)
        Dim loaded As Boolean = False
        Dim handler As WebBrowserDocumentCompletedEventHandler = Sub(sender, e) loaded = True
        AddHandler browser.DocumentCompleted, handler
        browser.Navigate(url)
        While Not loaded
            Application.DoEvents()
        End While
        RemoveHandler browser.DocumentCompleted, handler
    End Sub

    ''' <summary>
    ''' Runs the shipped XML_Navigation.xml on a request file against the Siscomex Web stand-in, with the
    ''' program's list: 0 prediagnostic, 1 status analysis, 2 postpone.
    ''' </summary>
    Public Function RunShippedScript(browser As WebBrowser, requestFile As String, ParamArray actions As BasicAction()) As Boolean
        SiscomexWeb.Server.Start(SiscomexWeb.Server.DefaultPort)
        Dim translate As New Average.TranslateFile.TranslateFile(requestFile)
        translate.Convert()
        Dim rap As New Average.RAPWeb.RAPWeb(browser, NewPanel())
        rap.ScriptRapt = New XmlDocument()
        rap.ScriptRapt.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "XML_Navigation.xml"))
        rap.DataRapt = translate.XmlObject
        rap.ExecutionList.AddRange(actions)
        Return rap.Run()
    End Function

    ''' <summary>Registers an act through the shipped script and returns the prediagnostic read.</summary>
    Public Function Register(browser As WebBrowser, idPedido As String, Optional ncm As String = "84713012") As DrawbackPrediagnostic
        Dim prediagnostic As New DrawbackPrediagnostic()
        Assert.True(RunShippedScript(browser, RequestFile.Insert(RequestFile.TempPath(idPedido & ".txt"), idPedido, ncm),
                                     prediagnostic, New DrawbackStatusAnalise(), New DrawbackPostpone()))
        Return prediagnostic
    End Function

End Module
