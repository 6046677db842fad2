Imports Average.TranslateFile

''' <summary>
''' Checks that TranslateXMLtoTxt writes a result XML document back out as the fixed-width text the
''' program returns. Result builds a document holding a single Message. Convert writes it to
''' result.OK in the temp folder and reads the lines back in ISO-8859-1, so every test overwrites
''' the same file.
''' </summary>
Public Class TranslateXMLtoTxtTests

    ''' <summary>A result document with one Message of this Type and these children, as FrmPrinc builds it.</summary>
    Private Shared Function Result(type As String, ParamArray children As String()) As XmlDocument
        Dim doc As XmlDocument = New TranslateFile().CreateDocument("Drawback", "Output")
        Dim messages As XmlElement = doc.CreateElement("Messages")
        Dim message As XmlElement = doc.CreateElement("Message")
        message.SetAttribute("Id", "1")
        message.SetAttribute("Type", type)
        ' Children come as name and value pairs, so an odd count would index past the end of the
        ' array.
        For i As Integer = 0 To children.Length - 1 Step 2
            message.AppendChild(doc.CreateElement(children(i))).InnerText = children(i + 1)
        Next
        messages.AppendChild(message)
        doc.DocumentElement.AppendChild(messages)
        Return doc
    End Function

    Private Shared Function Convert(doc As XmlDocument, Optional erro As Boolean = False) As String()
        Dim path As String = RequestFile.TempPath("result.OK")
        Assert.True(New TranslateXMLtoTxt(path, doc).Convert(erro))
        Return File.ReadAllLines(path, Text.Encoding.GetEncoding(28591))
    End Function

    <Fact>
    Public Sub PrediagnosticBlockKeepsTextOnOneLine()
        Dim lines As String() = Convert(Result("PreDiagnostic", "IDPedido", "PED0001", "IDAto", "20260000001",
                                               "Description", "Linha 1" & vbCrLf & "Linha 2", "Warning", "NCM inválida"))
        ' PRE lines keep 16 blank characters for the two dates and 50 for the status. The line
        ' break inside Description becomes "|".
        Assert.Equal({"PRE" & "PED0001      " & "20260000001" & Space(16 + 50), "Linha 1|Linha 2", "NCM inválida", "####eof#####"}, lines)
    End Sub

    <Theory>
    <InlineData("Complete", "CPL")>
    <InlineData("Postpone", "PST")>
    <InlineData("StatusReturn", "STS")>
    Public Sub StatusBlocksCarryDatesAndStatus(type As String, code As String)
        Dim lines As String() = Convert(Result(type, "IDPedido", "PED0001", "IDAto", "20260000001", "Status", "EM ANÁLISE",
                                               "Description", "Ato", "DateRegistry", "2026-12-16", "DateValidity", "2027-12-16", "Warning", "Aviso"))
        Assert.Equal(4, lines.Length)
        ' 93 = 3 code + 13 IDPedido + 11 IDAto + 8 + 8 dates + 50 status.
        Assert.Equal(93, lines(0).Length)
        ' ISO dates lose their dashes: 2026-12-16 becomes 20261216.
        Assert.Equal(code & "PED0001      20260000001" & "20261216" & "20271216" & "EM ANÁLISE".PadRight(50), lines(0))
        Assert.Equal("Ato", lines(1))
        Assert.Equal("Aviso", lines(2))
        Assert.Equal("####eof#####", lines(3))
    End Sub

    <Fact>
    Public Sub ErrorGivesAnEmptyFileAndUnknownTypeThrows()
        ' With erro set, the file is written empty and has no eof marker.
        Assert.Empty(Convert(Result("PreDiagnostic", "IDPedido", "1", "IDAto", "2", "Description", "3"), erro:=True))
        Assert.ThrowsAny(Of Exception)(Function() Convert(Result("Other")))

        Dim doc As XmlDocument = Result("PreDiagnostic", "IDPedido", "1", "IDAto", "2", "Description", "3")
        doc.SelectSingleNode("//Messages").AppendChild(doc.CreateElement("Message")).Attributes.Append(doc.CreateAttribute("Type")).Value = "Other"
        Assert.ThrowsAny(Of Exception)(Function() Convert(doc))
        ' The file still has four lines after the throw, so the block for the valid first Message
        ' stays in result.OK.
        Assert.Equal(4, File.ReadAllLines(RequestFile.TempPath("result.OK")).Length)
    End Sub

End Class
