''' <summary>
''' Groups the step flows for one message type. TypeMessage is the key that FindMessage matches.
''' </summary>
Class Message

    Private _StepflowList As New List(Of Stepflow)

    Public Property StepflowList As List(Of Stepflow)
        Get
            Return _StepflowList
        End Get
        Set(value As List(Of Stepflow))
            _StepflowList = value
        End Set
    End Property

    Private _TypeMessage As String
    Public Property TypeMessage As String
        Get
            Return _TypeMessage
        End Get
        Set(value As String)
            _TypeMessage = value
        End Set
    End Property


End Class
