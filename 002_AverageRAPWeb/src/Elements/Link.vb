' Describes a link element with an inner action code and inner text. A new instance starts with
' action None and empty text.
Namespace Elements
Class Link
    Inherits ElementBase


    ''' <summary>
    ''' A separate enum from the ones in Action and URI with the same name. It has only None and
    ''' CheckDestination, with no navigate or wait step.
    ''' </summary>
    Enum InnerActionTypes
        None = 0
        CheckDestination = 1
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
