' Describes a conditional element that pairs an Element name and an expected Value with a nested
' list of elements. The list starts empty rather than Nothing.
Namespace Elements
Class IfCondition
    Inherits ElementBase


    Sub New()
        ' Runs the base constructor, which empties Object and Invoke.
        MyBase.New()
        Element = String.Empty
        Value = String.Empty
    End Sub

    ''' <summary>
    ''' Typed as ElementBase, so the nested list can hold any element kind, including other
    ''' conditions.
    ''' </summary>
    Private _ElementsList As New List(Of ElementBase)
    Public Property ElementsList As List(Of ElementBase)
        Get
            Return _ElementsList
        End Get
        Set(value As List(Of ElementBase))
            _ElementsList = value
        End Set
    End Property

    Private _Element As String
    Public Property Element As String
        Get
            Return _Element
        End Get
        Set(value As String)
            _Element = value
        End Set
    End Property

    Private _Value As String
    Public Property Value As String
        Get
            Return _Value
        End Get
        Set(value As String)
            _Value = value
        End Set
    End Property

End Class
End Namespace
