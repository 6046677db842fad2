' Stand-in for the browser engine: a loaded page. Its lookups, and the click that Mono's WebBrowser
' control asks for through an element's owner (links navigate, submit buttons submit their form).

Public Class Document
    Inherits Node
    Implements IDocument

    Private ReadOnly _browser As Engine
    Private ReadOnly _url As String
    Private ReadOnly _target As HtmlNode

    Friend Sub New(browser As Engine, text As String, url As String)
        MyBase.New(Nothing, Parse(text))
        Page = Me
        _browser = browser
        _url = url
    End Sub

    ''' <summary>The owner handed out by an element: the same page, bound to that element.</summary>
    Friend Sub New(page As Document, target As HtmlNode)
        MyBase.New(page, page.Html)
        _browser = page._browser
        _url = page._url
        _target = target
    End Sub

    Private Shared Function Parse(text As String) As HtmlNode
        Dim markup As New HtmlDocument()
        markup.LoadHtml(text)
        Return markup.DocumentNode
    End Function

    Public Overrides ReadOnly Property Owner As IDocument
        Get
            Return Page
        End Get
    End Property
    Public ReadOnly Property Url As String Implements IDocument.Url
        Get
            Return _url
        End Get
    End Property
    Public Function GetElementById(id As String) As IElement Implements IDocument.GetElementById
        Dim found As HtmlNode = Html.OwnerDocument.GetElementbyId(id)
        Return If(found Is Nothing, Nothing, New Element(Page, found))
    End Function
    Public Function GetElementsByTagName(name As String) As IElementCollection Implements IDocument.GetElementsByTagName
        Return New ElementCollection(Page, Html.Descendants(name.ToLowerInvariant()))
    End Function
    Public ReadOnly Property DocumentElement As IElement Implements IDocument.DocumentElement
        Get
            Return New Element(Page, If(Html.Element("html"), Html))
        End Get
    End Property
    Public ReadOnly Property Body As IElement Implements IDocument.Body
        Get
            ' A page without a body element gives an Element over Nothing in this stub, unlike a
            ' browser, whose parser always creates a body.
            Return New Element(Page, Html.Descendants("body").FirstOrDefault())
        End Get
    End Property
    Public ReadOnly Property Links As IElementCollection Implements IDocument.Links
        Get
            Return New ElementCollection(Page, Html.Descendants("a").Where(Function(a) a.Attributes("href") IsNot Nothing))
        End Get
    End Property
    Public Property Title As String Implements IDocument.Title
        Get
            Dim titleNode As HtmlNode = Html.Descendants("title").FirstOrDefault()
            Return If(titleNode Is Nothing, String.Empty, HtmlEntity.DeEntitize(titleNode.InnerText))
        End Get
        Set(value As String)
            ' Setting the title throws in this stub, while a browser sets the page title.
            Throw New NotSupportedException
        End Set
    End Property

    ''' <summary>Mono's control sends "eval ('click()');" here for HtmlElement.InvokeMember("click").</summary>
    Public Function InvokeScript(script As String) As String Implements IDocument.InvokeScript
        ' No script or event handler runs here: only a click on the bound element is acted on, and
        ' the result is always empty, while a browser evaluates the script.
        If _target IsNot Nothing AndAlso script.Contains("click()") Then ClickOn(_target)
        Return String.Empty
    End Function

    Private Sub ClickOn(target As HtmlNode)
        Dim type As String = target.GetAttributeValue("type", If(target.Name = "button", "submit", "text")).ToLowerInvariant()
        If target.Name = "a" AndAlso target.Attributes("href") IsNot Nothing Then
            _browser.Open(Resolve(target.GetAttributeValue("href", "")), Nothing)
        ElseIf (target.Name = "input" OrElse target.Name = "button") AndAlso (type = "submit" OrElse type = "image") Then
            Dim form As HtmlNode = target.Ancestors("form").FirstOrDefault()
            If form IsNot Nothing Then Submit(form, target)
        End If
    End Sub

    ''' <summary>Sends the form's named fields, by GET or POST as the form says, to its action.</summary>
    Private Sub Submit(form As HtmlNode, submitter As HtmlNode)
        Dim fields As New List(Of String)
        For Each field As HtmlNode In form.Descendants()
            Dim name As String = field.GetAttributeValue("name", "")
            If name = String.Empty OrElse field.Attributes("disabled") IsNot Nothing Then Continue For
            Dim value As String = Nothing
            Select Case field.Name
                Case "input"
                    Select Case field.GetAttributeValue("type", "text").ToLowerInvariant()
                        Case "radio", "checkbox"
                            If field.Attributes("checked") IsNot Nothing Then value = Attribute(field, "value", "on")
                        Case "submit", "image", "button", "reset"
                            ' An image submitter sends its name with its value here, while a
                            ' browser sends name.x and name.y click coordinates instead.
                            If field Is submitter Then value = Attribute(field, "value", "")
                        Case "file"
                        Case Else
                            value = Attribute(field, "value", "")
                    End Select
                Case "button"
                    If field Is submitter Then value = Attribute(field, "value", "")
                Case "textarea"
                    ' A value attribute on a textarea wins over its text here; a browser ignores
                    ' that attribute and sends the textarea's content.
                    value = Attribute(field, "value", HtmlEntity.DeEntitize(field.InnerText))
                Case "select"
                    Dim options As List(Of HtmlNode) = field.Descendants("option").ToList()
                    Dim chosen As HtmlNode = If(options.FirstOrDefault(Function(o) o.Attributes("selected") IsNot Nothing), options.FirstOrDefault())
                    ' One option at most is sent, and a value attribute on the select itself wins
                    ' here, while a browser ignores that attribute and sends each selected option
                    ' of a multiple select.
                    value = Attribute(field, "value", If(chosen Is Nothing, Nothing, Attribute(chosen, "value", HtmlEntity.DeEntitize(chosen.InnerText))))
            End Select
            If value IsNot Nothing Then fields.Add(Encode(name) & "=" & Encode(value))
        Next
        Dim data As String = String.Join("&", fields)
        Dim action As String = Resolve(form.GetAttributeValue("action", ""))
        If form.GetAttributeValue("method", "get").ToLowerInvariant() = "post" Then
            _browser.Open(action, data)
        Else
            _browser.Open(action.Split("?"c, "#"c)(0) & "?" & data, Nothing)
        End If
    End Sub

    Private Shared Function Attribute(node As HtmlNode, name As String, fallback As String) As String
        Return If(node.Attributes(name) Is Nothing, fallback, HtmlEntity.DeEntitize(node.Attributes(name).Value))
    End Function

    Private Shared Function Encode(text As String) As String
        Return Uri.EscapeDataString(text).Replace("%20", "+")
    End Function

    Private Function Resolve(address As String) As String
        Return New Uri(New Uri(_url), HtmlEntity.DeEntitize(address)).ToString()
    End Function

#Region "Not supported"
    Public Function CreateAttribute(name As String) As IAttribute Implements IDocument.CreateAttribute
        Throw New NotSupportedException
    End Function
    Public Function CreateElement(name As String) As IElement Implements IDocument.CreateElement
        Throw New NotSupportedException
    End Function
    Public Function GetElement(x As Integer, y As Integer) As IElement Implements IDocument.GetElement
        Throw New NotSupportedException
    End Function
    Public Sub Write(text As String) Implements IDocument.Write
        Throw New NotSupportedException
    End Sub
    Public Overloads Function GetHashCode() As Integer Implements IDocument.GetHashCode
        Return MyBase.GetHashCode()
    End Function
    Public ReadOnly Property Active As IElement Implements IDocument.Active
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public Property ActiveLinkColor As String Implements IDocument.ActiveLinkColor, IDocument.Background, IDocument.BackColor, IDocument.Charset, IDocument.Cookie, IDocument.ForeColor, IDocument.LinkColor, IDocument.VisitedLinkColor
        Get
            Throw New NotSupportedException
        End Get
        Set(value As String)
            Throw New NotSupportedException
        End Set
    End Property
    Public ReadOnly Property Anchors As IElementCollection Implements IDocument.Anchors, IDocument.Applets, IDocument.Forms, IDocument.Images
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public ReadOnly Property DocType As IDocumentType Implements IDocument.DocType
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public ReadOnly Property Domain As String Implements IDocument.Domain
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public ReadOnly Property Implementation As IDOMImplementation Implements IDocument.Implementation
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public ReadOnly Property Stylesheets As IStylesheetList Implements IDocument.Stylesheets
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public ReadOnly Property Window As IWindow Implements IDocument.Window
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public Event LoadStopped As EventHandler Implements IDocument.LoadStopped
#End Region

End Class
