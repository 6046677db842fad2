Imports Average.TranslateFile

''' <summary>
''' Checks that TranslateFile turns a fixed-width request file from the RequestFile module into the
''' RAPWeb input XML. Each test writes a request to the shared temp folder, calls Convert and reads
''' XmlObject back by XPath. The three tests cover the number formats and body items of an Insert
''' request, which message Type each PED letter selects, and the failure on a malformed line.
''' </summary>
Public Class TranslateFileTests

    Private Shared Function Text(doc As XmlDocument, xpath As String) As String
        Return doc.SelectSingleNode(xpath).InnerText
    End Function

    <Fact>
    Public Sub ConvertBuildsTheInputXmlAndSavesIt()
        Dim xmlPath As String = RequestFile.TempPath("convert.xml")
        ' Deleting the old output first means the File.Exists check further down shows that this
        ' Convert call saved the XML.
        File.Delete(xmlPath)
        Dim translate As New TranslateFile(RequestFile.Insert(RequestFile.TempPath("convert.txt"), "PED0001"), xmlPath)

        Assert.True(translate.Convert())
        Dim doc As XmlDocument = translate.XmlObject
        Assert.Equal("Insert", Text(doc, "/RAPWeb/Messages/Message/@Type"))
        Assert.Equal("1", Text(doc, "/RAPWeb/Messages/Message/@Id"))
        Dim header As String = "/RAPWeb/Messages/Message/Header/"
        Assert.Equal("PED0001", Text(doc, header & "IDPedido"))
        ' The 14 CNPJ digits come back with a slash and dash inserted.
        Assert.Equal("12345678/0001-95", Text(doc, header & "Cnpj"))
        Assert.Equal("5", Text(doc, header & "TipoAC"))
        ' Money fields carry two implied decimals, so "0000000123456" becomes 1234,56 with a comma
        ' separator.
        Assert.Equal("1234,56", Text(doc, header & "Frete"))
        Assert.Equal("7,89", Text(doc, header & "Seguro"))
        Assert.Equal("0,00", Text(doc, header & "SubProdutoResiduo"))
        Assert.Equal("11222333/0001-44", Text(doc, header & "CnpjExportador/Cnpj"))
        ' Cap always writes 20 exporter slots, but only the one filled slot becomes an element.
        Assert.Equal(1, doc.SelectNodes(header & "CnpjExportador/Cnpj").Count)

        Dim export As String = "/RAPWeb/Messages/Message/BodyExportation/Item/"
        Assert.Equal("1", Text(doc, export & "ID"))
        Assert.Equal("Insert", Text(doc, export & "Operation"))
        Assert.Equal("84713012", Text(doc, export & "NCM"))
        ' The description is upper-cased and its 750-character padding is removed.
        Assert.Equal("COMPUTADOR PORTÁTIL", Text(doc, export & "DescricaoNCM"))
        ' The quantity has five implied decimals: "00000001250000" becomes 12,50000; the percent
        ' "01050" becomes 10,50.
        Assert.Equal("12,50000", Text(doc, export & "QtdeNCM"))
        Assert.Equal("10000,00", Text(doc, export & "ValorLocal"))
        Assert.Equal("10,50", Text(doc, export & "PercentAgente"))
        Assert.Equal("500,00", Text(doc, export & "ValorSCobertura"))

        Dim importItems As XmlNodeList = doc.SelectNodes("/RAPWeb/Messages/Message/BodyImportation/Item")
        Assert.Equal(2, importItems.Count)
        ' The items keep the file's order, so INS comes first and INC second.
        Assert.Equal("semcobertura", importItems(0)("Cobertura").InnerText)
        Assert.Equal("nao", importItems(0)("Residuo").InnerText)
        Assert.Equal("comcobertura", importItems(1)("Cobertura").InnerText)
        Assert.Equal("sim", importItems(1)("Residuo").InnerText)
        ' The comcobertura item takes TipoAC from the CAP line ("05" becomes 5).
        Assert.Equal("5", importItems(1)("TipoAC").InnerText)
        Assert.Equal("85423190", importItems(1)("NCM").InnerText)
        Assert.True(File.Exists(xmlPath))
        Dim time As Date = Date.ParseExact(Text(doc, "/RAPWeb/DocumentInfo/Time"), "HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        ' Only the time of day is compared, with a tolerance of one minute.
        Assert.InRange(Now.TimeOfDay.Subtract(time.TimeOfDay).TotalMinutes, -1, 1)
    End Sub

    <Theory>
    <InlineData("A", "Update")>
    <InlineData("P", "Postpone")>
    <InlineData("C", "Consult")>
    <InlineData("S", "StatusReturn")>
    Public Sub PedLetterChoosesTheMessageType(letter As String, type As String)
        ' The request holds only a PED line, so no body items are expected.
        Dim translate As New TranslateFile(RequestFile.Write(RequestFile.TempPath("type.txt"), RequestFile.Ped("PED0002", "20260000001", letter)))
        translate.Convert()
        Assert.Equal(type, Text(translate.XmlObject, "/RAPWeb/Messages/Message/@Type"))
        Assert.Equal("20260000001", Text(translate.XmlObject, "/RAPWeb/Messages/Message/Header/IDAto"))
        Assert.Null(translate.XmlObject.SelectSingleNode("/RAPWeb/Messages/Message/BodyExportation/Item"))
    End Sub

    <Fact>
    Public Sub BrokenLineNamesItsNumberAndContent()
        Dim broken As String = "CAP12345678000195SNXX"
        Dim translate As New TranslateFile(RequestFile.Write(RequestFile.TempPath("broken.txt"), RequestFile.Ped("PED0003", "", "I"), broken))
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Function() translate.Convert())
        Assert.Contains("Linha Numero:2", ex.Message)
        Assert.Contains(broken, ex.Message)
        ' A failed conversion leaves XmlObject as Nothing.
        Assert.Null(translate.XmlObject)
    End Sub

End Class
