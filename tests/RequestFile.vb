''' <summary>
''' Writes fixed-width drawback request files for the tests, in ISO-8859-1 as the program reads them.
''' </summary>
Public Module RequestFile

    Public Function Ped(idPedido As String, idAto As String, tipo As String) As String
        Return "PED" & idPedido.PadRight(13) & idAto.PadRight(11) & tipo & "N"
    End Function

    ''' <summary>CNPJ, modalidade, bem de capital, tipo AC, frete, seguro (13 digits each), exporters, resíduo.</summary>
    Public Function Cap(cnpj As String, tipoAC As String, frete As String, seguro As String, exporters As String(), residuo As String) As String
        Dim slots As String = String.Empty
        For i As Integer = 0 To 19
            slots &= If(i < exporters.Length, exporters(i), String.Empty).PadRight(14)
        Next
        Return "CAP" & cnpj & "SN" & tipoAC & frete & seguro & slots & residuo
    End Function

    ''' <summary>Code line (CNE, CNI) and its description line (DNE, DNI).</summary>
    Public Function Code(kind As String, ncm As String, operation As String, id As String, description As String) As String
        Return kind & ncm.PadRight(8) & operation & id & vbCrLf & "D" & kind.Substring(1) & description.PadRight(750)
    End Function

    ''' <summary>Item line: quantity (14 digits), value (13), percent (5) and, for exports, value without cover (13).</summary>
    Public Function Item(kind As String, qtde As String, valor As String, percent As String, Optional valorSC As String = "0000000000000") As String
        Return kind & qtde & valor & percent & valorSC
    End Function

    Public Function Write(path As String, ParamArray lines As String()) As String
        File.WriteAllText(path, String.Join(vbCrLf, lines) & vbCrLf, Text.Encoding.GetEncoding(28591))
        Return path
    End Function

    Public Function TempPath(name As String) As String
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "average-tests")
        Directory.CreateDirectory(dir)
        Return IO.Path.Combine(dir, name)
    End Function

    ''' <summary>An Insert request with one export item and one import item of each cover kind.</summary>
    Public Function Insert(path As String, idPedido As String, Optional ncm As String = "84713012") As String
        Return Write(path,
            Ped(idPedido, "", "I"),
            Cap("12345678000195", "05", "0000000123456", "0000000000789", {"11222333000144"}, "0000000000000"),
            Code("CNE", ncm, "I", "001", "Computador portátil"),
            Item("INE", "00000001250000", "0000001000000", "01050", "0000000050000"),
            Code("CNI", "85423190", "I", "002", "Circuito integrado"),
            Item("INS", "00000000300000", "0000000200000", "00000"),
            Item("INC", "00000000100000", "0000000100000", "00025"))
    End Function

End Module
