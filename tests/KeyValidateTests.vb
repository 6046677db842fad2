Imports Average.EasyWebWriter

''' <summary>Refusals only: no test computes a valid key.</summary>
Public Class KeyValidateTests

    <Fact>
    Public Sub KeyOfWrongLengthThrows()
        ' Five characters against the required 23, which is four groups of five digits plus three
        ' dashes.
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Function() New KeyValidate("12345"))
        Assert.Equal("A chave de validação deve ter 23 posições", ex.Message)
    End Sub

    <Fact>
    Public Sub WrongKeyAndMissingKeyAreRefused()
        Assert.False(New KeyValidate("00000-00000-00000-00000").ValidadeKey())
        ' A KeyValidate built with no key must be refused as well.
        Assert.False(New KeyValidate().ValidadeKey())
    End Sub

End Class
