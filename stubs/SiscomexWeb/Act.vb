' Stand-in for the Siscomex Web drawback site: a drawback act (ato concessório) as the site keeps it.

''' <summary>An act, or a draft of one while its items are being entered.</summary>
Public Class Act
    Public Number As String = String.Empty
    Public Status As String = String.Empty
    Public Registered As Date
    Public Validity As Date
    Public Header As New Specialized.NameValueCollection
    Public ExportItems As New List(Of Specialized.NameValueCollection)
    Public ImportItems As New List(Of Specialized.NameValueCollection)

    ''' <summary>The problems found in what was submitted, one text each.</summary>
    Public Function Problems() As List(Of String)
        Dim found As New List(Of String)
        If Not Text.RegularExpressions.Regex.IsMatch(If(Header("cnpj"), ""), "^\d{8}/\d{4}-\d{2}$") Then
            found.Add(String.Format("CNPJ inválido: {0}.", Header("cnpj")))
        End If
        If ExportItems.Count = 0 Then found.Add("Nenhum item de exportação informado.")
        For Each item In ExportItems.Concat(ImportItems)
            Dim ncm As String = If(item("ncm"), "")
            If Not Text.RegularExpressions.Regex.IsMatch(ncm, "^\d{8}$") Then
                found.Add(String.Format("NCM {0} inválida: a NCM deve ter 8 dígitos.", ncm))
            End If
        Next
        Return found
    End Function
End Class
