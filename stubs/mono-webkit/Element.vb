' Stand-in for the browser engine: an element of a loaded page, read and changed as Mono's
' WebBrowser control asks (text, attributes, child and descendant elements).

Public Class Element
    Inherits Node
    Implements IElement

    Friend Sub New(page As Document, html As HtmlNode)
        MyBase.New(page, html)
    End Sub

    ''' <summary>Mono's control invokes a member through the element's owner: hand it a document bound to this element.</summary>
    Public Overrides ReadOnly Property Owner As IDocument
        Get
            Return New Document(Page, Html)
        End Get
    End Property

    Public ReadOnly Property All As IElementCollection Implements IElement.All
        Get
            Return New ElementCollection(Page, Html.Descendants())
        End Get
    End Property
    Public ReadOnly Property Children As IElementCollection Implements IElement.Children
        Get
            Return New ElementCollection(Page, Html.ChildNodes)
        End Get
    End Property
    ''' <summary>As in Internet Explorer, an element without text gives Nothing.</summary>
    Public Property InnerText As String Implements IElement.InnerText
        Get
            Dim text As String = HtmlEntity.DeEntitize(Html.InnerText)
            Return If(text = String.Empty, Nothing, text)
        End Get
        Set(value As String)
            ' Setting the text throws in this stub, while a browser replaces the element's
            ' content.
            Throw New NotSupportedException
        End Set
    End Property
    Public Property InnerHTML As String Implements IElement.InnerHTML
        Get
            Return Html.InnerHtml
        End Get
        Set(value As String)
            Throw New NotSupportedException
        End Set
    End Property

    Public Function HasAttribute(name As String) As Boolean Implements IElement.HasAttribute
        Return Html.Attributes(name.ToLowerInvariant()) IsNot Nothing
    End Function
    Public Function GetAttribute(name As String) As String Implements IElement.GetAttribute
        Return HtmlEntity.DeEntitize(Html.GetAttributeValue(name.ToLowerInvariant(), String.Empty))
    End Function

    ''' <summary>
    ''' Changes what the page's form submits. "checked" checks a radio or checkbox ("false" unchecks it),
    ''' and checking a radio unchecks the others of its group.
    ''' </summary>
    Public Sub SetAttribute(name As String, value As String) Implements IElement.SetAttribute
        name = name.ToLowerInvariant()
        If name <> "checked" Then
            Html.SetAttributeValue(name, value)
        ElseIf value = String.Empty OrElse value.ToLowerInvariant() = "false" Then
            Html.Attributes.Remove("checked")
        Else
            If GetAttribute("type").ToLowerInvariant() = "radio" Then
                Dim group As String = Html.GetAttributeValue("name", "")
                ' The group here is every input on the page with the same name, unnamed ones
                ' included, while a browser groups radios by name within one form only.
                For Each radio As HtmlNode In Page.Html.Descendants("input")
                    If radio.GetAttributeValue("name", "") = group Then radio.Attributes.Remove("checked")
                Next
            End If
            Html.SetAttributeValue("checked", "checked")
        End If
    End Sub

    Public Overloads Function GetHashCode() As Integer Implements IElement.GetHashCode
        Return MyBase.GetHashCode()
    End Function

#Region "Not supported"
    Public Overloads Function AppendChild(child As IElement) As IElement Implements IElement.AppendChild
        Throw New NotSupportedException
    End Function
    Public Sub Blur() Implements IElement.Blur
        Throw New NotSupportedException
    End Sub
    Public Sub Focus() Implements IElement.Focus
        Throw New NotSupportedException
    End Sub
    Public Sub ScrollIntoView(alignWithTop As Boolean) Implements IElement.ScrollIntoView
        Throw New NotSupportedException
    End Sub
    Public ReadOnly Property ClientWidth As Integer Implements IElement.ClientWidth, IElement.ClientHeight, IElement.ScrollHeight, IElement.ScrollWidth, IElement.OffsetHeight, IElement.OffsetWidth, IElement.OffsetLeft, IElement.OffsetTop
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public Property ScrollLeft As Integer Implements IElement.ScrollLeft, IElement.ScrollTop, IElement.TabIndex
        Get
            Throw New NotSupportedException
        End Get
        Set(value As Integer)
            Throw New NotSupportedException
        End Set
    End Property
    Public Property OuterText As String Implements IElement.OuterText, IElement.OuterHTML, IElement.Style
        Get
            Throw New NotSupportedException
        End Get
        Set(value As String)
            Throw New NotSupportedException
        End Set
    End Property
    ''' <summary>
    ''' Throws in this stub, while a browser returns the element's descendants with that tag.
    ''' </summary>
    Public Function GetElementsByTagName(name As String) As IElementCollection Implements IElement.GetElementsByTagName
        Throw New NotSupportedException
    End Function
    Public ReadOnly Property TagName As String Implements IElement.TagName
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public ReadOnly Property OffsetParent As IElement Implements IElement.OffsetParent
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public Property Disabled As Boolean Implements IElement.Disabled
        Get
            Throw New NotSupportedException
        End Get
        Set(value As Boolean)
            Throw New NotSupportedException
        End Set
    End Property
    Public ReadOnly Property ContentStream As IO.Stream Implements IElement.ContentStream
        Get
            Throw New NotSupportedException
        End Get
    End Property
#End Region

End Class
