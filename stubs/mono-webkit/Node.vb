' Stand-in for the browser engine: the DOM node members that Mono's WebBrowser control can reach.
' Only Owner and equality are used; the rest throw NotSupportedException.

''' <summary>An HtmlAgilityPack node of a page loaded by the stand-in WebBrowser.</summary>
Public MustInherit Class Node
    Implements INode

    Friend Page As Document
    Friend ReadOnly Html As HtmlNode

    Protected Sub New(page As Document, html As HtmlNode)
        Me.Page = page
        Me.Html = html
    End Sub

    Public MustOverride ReadOnly Property Owner As IDocument Implements INode.Owner

    Public Overrides Function Equals(obj As Object) As Boolean Implements INode.Equals
        Return TypeOf obj Is Node AndAlso CType(obj, Node).Html Is Html
    End Function

    Public Overrides Function GetHashCode() As Integer Implements INode.GetHashCode
        Return Html.GetHashCode()
    End Function

    Public Function InsertBefore(child As INode, refChild As INode) As INode Implements INode.InsertBefore
        Throw New NotSupportedException
    End Function
    Public Function ReplaceChild(child As INode, oldChild As INode) As INode Implements INode.ReplaceChild
        Throw New NotSupportedException
    End Function
    Public Function RemoveChild(child As INode) As INode Implements INode.RemoveChild
        Throw New NotSupportedException
    End Function
    Public Function AppendChild(child As INode) As INode Implements INode.AppendChild
        Throw New NotSupportedException
    End Function
    Public Sub FireEvent(name As String) Implements INode.FireEvent
        Throw New NotSupportedException
    End Sub
    ''' <summary>
    ''' Handlers cannot be attached in this stub, while a browser node keeps them and calls them on
    ''' its events.
    ''' </summary>
    Public Sub AttachEventHandler(name As String, handler As EventHandler) Implements INode.AttachEventHandler
        Throw New NotSupportedException
    End Sub
    Public Sub DetachEventHandler(name As String, handler As EventHandler) Implements INode.DetachEventHandler
        Throw New NotSupportedException
    End Sub
    Public Sub AttachEventHandler(name As String, handler As [Delegate]) Implements INode.AttachEventHandler
        Throw New NotSupportedException
    End Sub
    Public Sub DetachEventHandler(name As String, handler As [Delegate]) Implements INode.DetachEventHandler
        Throw New NotSupportedException
    End Sub
    Public ReadOnly Property Attributes As IAttributeCollection Implements INode.Attributes
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public ReadOnly Property ChildNodes As INodeList Implements INode.ChildNodes
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public ReadOnly Property FirstChild As INode Implements INode.FirstChild
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public ReadOnly Property LastChild As INode Implements INode.LastChild
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public ReadOnly Property LocalName As String Implements INode.LocalName
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public ReadOnly Property [Next] As INode Implements INode.Next
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public ReadOnly Property Parent As INode Implements INode.Parent
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public ReadOnly Property Previous As INode Implements INode.Previous
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public ReadOnly Property Type As NodeType Implements INode.Type
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public Property Value As String Implements INode.Value
        Get
            Throw New NotSupportedException
        End Get
        Set(value As String)
            Throw New NotSupportedException
        End Set
    End Property
    Public ReadOnly Property AccessibleObject As IntPtr Implements INode.AccessibleObject
        Get
            Throw New NotSupportedException
        End Get
    End Property

    ''' <summary>
    ''' These events are declared but never raised in this stub, where a browser raises them on user
    ''' input.
    ''' </summary>
    Public Event Click As NodeEventHandler Implements INode.Click
    Public Event DoubleClick As NodeEventHandler Implements INode.DoubleClick
    Public Event KeyDown As NodeEventHandler Implements INode.KeyDown
    Public Event KeyPress As NodeEventHandler Implements INode.KeyPress
    Public Event KeyUp As NodeEventHandler Implements INode.KeyUp
    Public Event MouseDown As NodeEventHandler Implements INode.MouseDown
    Public Event MouseEnter As NodeEventHandler Implements INode.MouseEnter
    Public Event MouseLeave As NodeEventHandler Implements INode.MouseLeave
    Public Event MouseMove As NodeEventHandler Implements INode.MouseMove
    Public Event MouseOver As NodeEventHandler Implements INode.MouseOver
    Public Event MouseUp As NodeEventHandler Implements INode.MouseUp
    Public Event OnFocus As NodeEventHandler Implements INode.OnFocus
    Public Event OnBlur As NodeEventHandler Implements INode.OnBlur

End Class

''' <summary>The elements that a lookup returns; Mono's control only enumerates them.</summary>
Public Class ElementCollection
    Inherits ArrayList
    Implements IElementCollection

    Friend Sub New(page As Document, nodes As IEnumerable(Of HtmlNode))
        For Each html As HtmlNode In nodes
            If html.NodeType = HtmlNodeType.Element Then Add(New Element(page, html))
        Next
    End Sub

    Public Property Element(index As Integer) As IElement Implements IElementCollection.Item
        Get
            Return CType(MyBase.Item(index), IElement)
        End Get
        Set(value As IElement)
            Throw New NotSupportedException
        End Set
    End Property
    Public Property Node(index As Integer) As INode Implements INodeList.Item
        Get
            Return CType(MyBase.Item(index), INode)
        End Get
        Set(value As INode)
            Throw New NotSupportedException
        End Set
    End Property
    Public Function Hash() As Integer Implements IElementCollection.GetHashCode, INodeList.GetHashCode
        Return GetHashCode()
    End Function

End Class
