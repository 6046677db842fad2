' Describes an address element with an inner action, inner text and a list of parameter element
' names. Unlike Link, its actions include Navigate.
Namespace Elements
Class URI
    Inherits ElementBase

    Enum InnerActionTypes
        None = 0
        CheckDestination = 1
        Navigate = 2
    End Enum

    Sub New()
        InnerText = String.Empty
        InnerAction = InnerActionTypes.None
        ' Created through the backing field so the list starts empty rather than Nothing, and
        ' callers can add names without a null check.
        _ParameterElements = New List(Of String)
    End Sub

    Private _InnerAction As InnerActionTypes
    Public Property InnerAction As InnerActionTypes
        Get
            Return _InnerAction
        End Get
        Set(value As InnerActionTypes)
            _InnerAction = value
        End Set
    End Property

    Private _InnerText As String
    Public Property InnerText As String
        Get
            Return _InnerText
        End Get
        Set(value As String)
            _InnerText = value
        End Set
    End Property

    'ParameterElements
    Private _ParameterElements As List(Of String)
    Public Property ParameterElements As List(Of String)
        Get
            Return _ParameterElements
        End Get
        Set(value As List(Of String))
            _ParameterElements = value
        End Set
    End Property

End Class
End Namespace
