Class Workflow

    Private _StartupList As New List(Of Stepflow)

    Public Property StartupList As List(Of Stepflow)
        Get
            Return _StartupList
        End Get
        Set(value As List(Of Stepflow))
            _StartupList = value
        End Set
    End Property

    Private _MessagesList As New List(Of Message)

    Public Property MessagesList As List(Of Message)
        Get
            Return _MessagesList
        End Get
        Set(value As List(Of Message))
            _MessagesList = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the first message whose TypeMessage equals the argument. Returns Nothing when no
    ''' message matches or the list is empty.
    ''' </summary>
    Public Function FindMessage(typeMessage As String) As Message

        FindMessage = Nothing

        For Each message As Message In MessagesList
            If message.TypeMessage = typeMessage Then
                FindMessage = message
                Exit For
            End If
        Next

    End Function

End Class
