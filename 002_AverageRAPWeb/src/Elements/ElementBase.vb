' Abstract base shared by every script element, holding the Object and Invoke strings. Both start
' empty unless they are passed to the two-argument constructor.
Namespace Elements
MustInherit Class ElementBase

    Private _Object As String
    ''' <summary>
    ''' The name is bracketed because Object is a Visual Basic keyword.
    ''' </summary>
    Public Property [Object] As String
        Get
            Return _Object
        End Get
        Set(value As String)
            _Object = value
        End Set
    End Property


    Private _Invoke As String
    Public Property Invoke As String
        Get
            Return _Invoke
        End Get
        Set(value As String)
            _Invoke = value
        End Set
    End Property

    Sub New()
        [Object] = String.Empty
        Invoke = String.Empty
    End Sub

    Sub New(ByVal [object] As String, ByVal invoke As String)
        Me.Object = [object]
        Me.Invoke = invoke
    End Sub

End Class
End Namespace
