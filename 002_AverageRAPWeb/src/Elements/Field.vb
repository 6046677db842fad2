' Describes a form field element that carries a target element name, a value and a Required flag
' alongside the base Object and Invoke strings.
Namespace Elements
Class Field
    Inherits ElementBase

    Enum FireEvents
        None = 0
        onKeypress = 1
    End Enum

    Sub New()
        ' Invoke and Object have already been set to empty by the base constructor. Element is not
        ' set here, so it stays Nothing, while Value starts empty.
        Invoke = String.Empty
        [Object] = String.Empty
        Value = String.Empty
        Required = False
    End Sub

    Private _Required As Boolean
    Public Property Required As Boolean
        Get
            Return _Required
        End Get
        Set(value As Boolean)
            _Required = value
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
