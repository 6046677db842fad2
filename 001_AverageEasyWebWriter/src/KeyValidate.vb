Public Class KeyValidate

#Region "Declarations"
    Private _Key As String
#End Region

#Region "Properties"
    ''' <summary>
    ''' Retorna ou define a chave de validação
    ''' </summary>
    Public Property Key() As String
        Get
            Return _Key
        End Get
        Set(ByVal value As String)
            If value.Length <> 23 Then
                Throw New Exception("A chave de validação deve ter 23 posições")
            End If
            _Key = value
        End Set
    End Property
#End Region

#Region "Instace Methods"

    ''' <summary>
    ''' Cria uma nova base para autenticar o usuário
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Cria uma nova base para autenticar o usuário com a chave de validação informada
    ''' </summary>
    Public Sub New(ByVal key As String)
        Me.Key = key
    End Sub

    ''' <summary>
    ''' Valida a chave informada
    ''' </summary>
    Public Function ValidadeKey() As Boolean
        Dim lst As New ArrayList
        Dim cont As Int32 = Now.Second
        'Gera uma chave de validação para cada segundo
        For i As Integer = 0 To 60
            cont -= 1
            If cont <= 0 Then
                cont = 60
            End If
            lst.Add(KeyGen(cont))
        Next

        'Classifica a lista
        lst.Sort()

        If _Key Is Nothing Then
            Return False
        End If

        Return lst.BinarySearch(_Key) >= 0
    End Function

    ''' <summary>
    ''' Gera uma chave de validação com base no segundo enviado
    ''' </summary>
    ''' <param name="Sec">Segundo utilizado na geração da chave</param>
    Private Function KeyGen(ByVal Sec As Int32) As String
        Dim TotalHour As String = Convert.ToString(Now.Day + Now.Hour + Sec)
        Dim result1 As String = CType(Convert.ToInt64(Convert.ToString(60975) + TotalHour) * Sec, String)
        Dim result2 As String = CType(Convert.ToInt64(Convert.ToString(58825) + TotalHour) * Sec, String)
        Dim result3 As String = CType(Convert.ToInt64(Convert.ToString(51235) + Sec.ToString) * Sec, String)
        Dim result4 As String = CType(Convert.ToInt64(Convert.ToString(51237) + Sec.ToString) * Sec, String)

        'Retorna o resultado
        Return result1.Substring(result1.Length - 5, 5) + "-" + result2.Substring(result2.Length - 5, 5) + "-" + _
               result3.Substring(result3.Length - 5, 5) + "-" + result4.Substring(result4.Length - 5, 5)
    End Function

#End Region
End Class
