Imports Average.DrawbackAutomation

''' <summary>The shipped script and the page readers against the Siscomex Web stand-in.</summary>
Public Class DrawbackTests

    <Fact>
    Public Sub ShippedScriptRegistersAnInsert()
        ' The assertions below expect an act number made of the current year and seven more
        ' digits, so eleven characters in all; a year of 2026 with 0000001 gives 20260000001.
        Dim prediagnostic As DrawbackPrediagnostic = Register(New WebBrowser(), "PEDINS01")

        Assert.Matches("^" & Today.Year & "\d{7}$", prediagnostic.NumeroAto)
        Assert.Equal("PEDINS01", prediagnostic.IdPedido)
        Assert.Equal(String.Empty, prediagnostic.ErrorMessage)
        ' The summary must name the act, today's date as dd/MM/yyyy and the item counts taken from
        ' the registered order: one export item and two import items.
        Assert.Contains(prediagnostic.NumeroAto & " registrado em " & Today.ToString("dd/MM/yyyy") & " com 1 item(ns) de exportação e 2 de importação", prediagnostic.Prediagnostic)
    End Sub

    <Fact>
    Public Sub ReadersGiveStatusDatesAndPostponement()
        Dim browser As WebBrowser = New WebBrowser()
        ' One browser serves the whole test, so the status page below is opened in the same
        ' browser that did the registration.
        Dim numero As String = Register(browser, "PEDRDR01").NumeroAto
        ' The header carries only IDPedido; the reader is expected to report that same order id
        ' back in IdPedido.
        Dim header As XmlNode = ToXml(<Header><IDPedido>PEDRDR01</IDPedido></Header>).DocumentElement

        ' The reader is handed the browser with the status page already loaded, so Open must come
        ' before Run.
        Open(browser, "http://localhost:8088/ato/status?ato=" & numero)
        Dim status As New DrawbackStatusAnalise() With {.WebBrowser = browser, .XmlNode = header}
        Assert.True(status.Run())
        Assert.Equal({numero, "EM ELABORAÇÃO", "PEDRDR01", String.Empty}, {status.NumeroAto, status.Status, status.IdPedido, status.ErrorMessage})
        ' Registration gives one year of validity; after the postponement below, the same act is
        ' expected to be valid for two.
        Assert.Equal({Today, Today.AddYears(1)}, {status.DataRegistro, status.DataValidade})
        Assert.Contains("12345678/0001-95", status.Diagnostic)

        Dim postpone As New DrawbackPostpone()
        ' The request file holds order PEDRDR01, this act and operation "P"; one instance of each
        ' reader is passed, but only the postponement reader's fields are checked.
        Assert.True(RunShippedScript(browser, RequestFile.Write(RequestFile.TempPath("pst.txt"), RequestFile.Ped("PEDRDR01", numero, "P")),
                                     New DrawbackPrediagnostic(), New DrawbackStatusAnalise(), postpone))
        Assert.Equal({numero, "EM ELABORAÇÃO", "PEDRDR01"}, {postpone.NumeroAto, postpone.Status, postpone.IdPedido})
        ' The registration date stays today while the validity moves from one year to two years
        ' after it.
        Assert.Equal({Today, Today.AddYears(2)}, {postpone.DataRegistro, postpone.DataValidade})
    End Sub

    <Fact>
    Public Sub PageErrorsComeOutAsErrorMessage()
        Dim browser As WebBrowser = New WebBrowser()
        ' The NCM has seven digits, one short of eight, so the page's rejection text must arrive
        ' unchanged as ErrorMessage.
        Assert.Equal("NCM 8471301 inválida: a NCM deve ter 8 dígitos.", Register(browser, "PEDERR01", "8471301").ErrorMessage)

        Open(browser, "http://localhost:8088/ato/status?ato=20009999999")
        Dim status As New DrawbackStatusAnalise() With {.WebBrowser = browser}
        ' Run still returns True on a not-found page: the failure shows only in ErrorMessage, with
        ' IdPedido left Nothing and DataValidade at Date.MinValue.
        Assert.True(status.Run())
        Assert.Equal("Ato Concessório 20009999999 não encontrado.", status.ErrorMessage)
        Assert.Null(status.IdPedido)
        Assert.Equal(Date.MinValue, status.DataValidade)

        Open(browser, "http://localhost:8088/ato/prorrogar?ato=20009999999")
        Dim postpone As New DrawbackPostpone() With {.WebBrowser = browser, .XmlNode = ToXml(<Header><IDPedido>PEDERR01</IDPedido></Header>).DocumentElement}
        status = New DrawbackStatusAnalise() With {.WebBrowser = browser}
        ' And is used rather than AndAlso, so status.Run is still called when postpone.Run returns
        ' False, and both readers read the same not-found page.
        Assert.True(postpone.Run() And status.Run())
        Assert.Equal({"Ato Concessório 20009999999 não encontrado.", String.Empty}, {postpone.ErrorMessage, postpone.Status})
        Assert.Equal({"Ato Concessório 20009999999 não encontrado.", String.Empty}, {status.ErrorMessage, status.NumeroAto})
    End Sub

End Class
