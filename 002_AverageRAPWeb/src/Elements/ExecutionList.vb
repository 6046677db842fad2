Namespace Elements
''' <summary>
''' Adds only ListIndex; the implicit base constructor call leaves Object and Invoke as empty text.
''' </summary>
Class ExecutionList
    Inherits ElementBase

    Sub New()
        ' Starts at -1, below any valid list position.
        _ListIndex = -1
    End Sub


    Private _ListIndex As Integer
    Public Property ListIndex As Integer
        Get
            Return _ListIndex
        End Get
        Set(value As Integer)
            ' Stored without any range check.
            _ListIndex = value
        End Set
    End Property

End Class
End Namespace
