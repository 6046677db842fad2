''' <summary>
''' Error dialog shown after a failed run: the exception's message and its details, closed by OK.
''' </summary>
Public Class frmError

    Public Sub New(ByVal ex As Exception)
        InitializeComponent()
        lblMsg.Text = ex.Message
        txtDetalhe.Text = ex.ToString
    End Sub

End Class
