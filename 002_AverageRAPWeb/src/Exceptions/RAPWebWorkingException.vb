Namespace Exceptions
Public Class RAPWebWorkingException
    Inherits Exception

    Private Message As String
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
                Me.Message = ""

            Case RapTypeException.NavigatetimeOut
                Me.Message = "O tempo maximo para conclusão da navegação foi exedido."

            Case RapTypeException.CheckDestination
                Me.Message = "O endereço de destino esperado para esta operação não foi alcançado."

            Case RapTypeException.WhaitTimeout
                Me.Message = "O tempo maximo para conclusão da operação foi exedido."

        End Select
    End Sub

End Class
End Namespace
