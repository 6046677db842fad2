Namespace Exceptions
''' <summary>
''' Exception whose message text is picked once, in the constructor, from a RapTypeException value
''' and cannot be changed afterwards.
''' </summary>
Public Class RAPWebWorkingException
    Inherits Exception

    Private _Message As String
    ''' <summary>
    ''' Overrides the base Message, so callers read the picked text rather than the default
    ''' exception message.
    ''' </summary>
    Public Overrides ReadOnly Property Message As String
        Get
            Return _Message
        End Get
    End Property
    ''' <summary>
    ''' CheckDestination is 2 here but 1 in the Action, Link and URI enums, so values cannot be cast
    ''' across.
    ''' </summary>
    Enum RapTypeException
        None = 0
        NavigatetimeOut = 1
        CheckDestination = 2
        WhaitTimeout = 3
    End Enum

    Public Sub New(ByVal typeException As RapTypeException)
        ' Each known type picks a fixed message text. None gives empty text, and any other value
        ' leaves it Nothing.
        Select Case typeException
            Case RapTypeException.None
                Me._Message = ""

            Case RapTypeException.NavigatetimeOut
                Me._Message = "O tempo maximo para conclusão da navegação foi exedido."

            Case RapTypeException.CheckDestination
                Me._Message = "O endereço de destino esperado para esta operação não foi alcançado."

            Case RapTypeException.WhaitTimeout
                Me._Message = "O tempo maximo para conclusão da operação foi exedido."

        End Select
    End Sub

End Class
End Namespace
