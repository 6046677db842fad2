' Describes a repeating element that names an element group and holds a nested list of elements.
' Loop is bracketed because it is a keyword.
Namespace Elements
Class [Loop]
    Inherits ElementBase

    ''' <summary>
    ''' The base constructor still empties Object and Invoke. ElementGroup is not set, so it stays
    ''' Nothing.
    ''' </summary>
    Sub New()

    End Sub

    Private _ElementGroup As String
    Public Property ElementGroup As String
        Get
            Return _ElementGroup
        End Get
        Set(value As String)
            _ElementGroup = value
        End Set
    End Property

    Private _ElementsList As New List(Of ElementBase)
    Public Property ElementsList As List(Of ElementBase)
        Get
            Return _ElementsList
        End Get
        Set(value As List(Of ElementBase))
            _ElementsList = value
        End Set
    End Property

End Class
End Namespace
