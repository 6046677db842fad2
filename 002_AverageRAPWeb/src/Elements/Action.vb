' Describes a script element that adds an inner action code and inner text to ElementBase's Object
' and Invoke strings. A new instance starts with action None and empty text.
Namespace Elements
Class Action
    Inherits ElementBase

    ''' <summary>
    ''' The numbers 0 to 2 are set explicitly, and None is both the enum default and the
    ''' constructor's value.
    ''' </summary>
    Enum InnerActionTypes
        None = 0
        CheckDestination = 1
        WaitNavigate = 2
    End Enum

    Sub New()
        InnerAction = InnerActionTypes.None
        InnerText = String.Empty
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


End Class
End Namespace
