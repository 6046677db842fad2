Imports Average.RAPWeb
Imports Average.RAPWeb.Exceptions

Public Class RAPWebTests

    ''' <summary>Records each run it is handed, and answers with Result.</summary>
    Private Class Recorder
        Inherits BasicAction
        ''' <summary>
        ''' One entry per Run: the node's name and inner text joined by a colon, or Nothing when no
        ''' XmlNode was set.
        ''' </summary>
        Public Nodes As New List(Of String)
        ''' <summary>
        ''' Lets a test check that each run is handed the RAPWeb's own browser.
        ''' </summary>
        Public Browsers As New List(Of WebBrowser)
        ''' <summary>
        ''' Set to False to make the action fail and stop the run.
        ''' </summary>
        Public Result As Boolean = True
        Public Overrides Function Run() As Boolean
            Nodes.Add(If(XmlNode Is Nothing, Nothing, XmlNode.Name & ":" & XmlNode.InnerText))
            Browsers.Add(WebBrowser)
            Return Result
        End Function
    End Class

    Private Shared Function Startup(url As String) As XElement
        ' A Startup block with a single Execute step whose URI navigates to url.
        Return <Startup><Stepflow Type="Execute"><URI InnerAction="Navigate"><%= url %></URI></Stepflow></Startup>
    End Function

    <Fact>
    Public Sub ScriptFillsAndSubmitsAForm()
        Dim browser As WebBrowser = New WebBrowser()
        ' &amp; in the data literal gives the text José & Cia, which the Nome field must carry
        ' through the form post unchanged.
        Dim rap = NewRAPWeb(browser,
            <Workflow><%= Startup(Page("form.html")) %>
                <Messages><Message Type="Insert"><Stepflow Type="Execute" ElementGroup="Header">
                    <Field Object="filho" Element="Nome"/>
                    <Action Object="enviar" Invoke="click" InnerAction="WhaitNavigate"/>
                </Stepflow></Message></Messages>
            </Workflow>,
            <Messages><Message Id="1" Type="Insert"><Header><Nome>José &amp; Cia</Nome></Header></Message></Messages>)

        Assert.True(rap.Run())
        ' After the click the browser is expected to have followed the submit to the echo page.
        Assert.Equal(Page("echo"), browser.Url.ToString())
        Assert.Equal("José & Cia", Field(browser, "filho"))
        Assert.Equal("Enviar", Field(browser, "enviar"))
        Assert.Null(Field(browser, "outro"))
        ' Fields the script never filled are expected with the values form.html gives them, and
        ' outro and marca not posted at all.
        Assert.Equal("A", Field(browser, "tipo"))
        Assert.Equal("2", Field(browser, "lista"))
        Assert.Null(Field(browser, "marca"))
        Assert.Equal("São Paulo", Field(browser, "texto"))
    End Sub

    <Fact>
    Public Sub FieldValuesComeFromValueAttributeChildAndItemText()
        Dim browser As WebBrowser = New WebBrowser()
        Dim rap = NewRAPWeb(browser,
            <Workflow><%= Startup(Page("form.html")) %>
                <Messages><Message Type="Update">
                    <Stepflow Type="Execute" ElementGroup="MessageRoot">
                        <Field Object="fixo" Element="Id" Value="fixed"/>
                        <Field Object="atributo" Element="Id"/>
                    </Stepflow>
                    <Stepflow Type="Execute" ElementGroup="Header">
                        <Field Object="filho" Element="Cnpj"/>
                        <Field Object="tipo" Element="Tipo"/>
                    </Stepflow>
                    <Stepflow Type="Loop" ElementLoop="Itens">
                        <Field Object="item" Element="NCM"/>
                        <Field Object="marca" Value="s" Element="x"/>
                    </Stepflow>
                    <Stepflow Type="Execute"><Action Object="enviar" Invoke="click" InnerAction="WhaitNavigate"/></Stepflow>
                </Message></Messages>
            </Workflow>,
            <Messages><Message Id="7" Type="Update">
                <Header><Cnpj>12345678/0001-95</Cnpj><Tipo>I</Tipo></Header>
                <Itens><Item>84713012</Item></Itens>
            </Message></Messages>)

        Assert.True(rap.Run())
        Assert.Equal("fixed", Field(browser, "fixo"))
        Assert.Equal("7", Field(browser, "atributo"))
        Assert.Equal("12345678/0001-95", Field(browser, "filho"))
        Assert.Equal("84713012", Field(browser, "item"))
        Assert.Equal("I", Field(browser, "tipo"))
    End Sub

    <Fact>
    Public Sub LinksUrisAndDestinationChecks()
        Dim browser As WebBrowser = New WebBrowser()
        Dim rap = NewRAPWeb(browser,
            <Workflow><%= Startup(Page("form.html")) %>
                <Messages><Message Type="Consult"><Stepflow Type="Execute" ElementGroup="Header">
                    <Link Object="Ir &amp;amp; voltar" Invoke="click" InnerAction="CheckDestination"><%= Page("echo?de=link") %></Link>
                    <URI InnerAction="Navigate" ParameterElements="IDAto|IDPedido"><%= Page("echo?ato={0}&pedido={1}") %></URI>
                    <URI InnerAction="CheckDestination"><%= Page("form.html") %></URI>
                </Stepflow></Message></Messages>
            </Workflow>,
            <Messages><Message Id="1" Type="Consult"><Header><IDPedido>P1</IDPedido><IDAto>20260000001</IDAto></Header></Message></Messages>)

        ' The last step expects form.html while the browser is on the echo page, so Run throws
        ' instead of returning False; the checks after it show that the navigation before it had
        ' already happened.
        Dim ex As RAPWebWorkingException = Assert.Throws(Of RAPWebWorkingException)(Function() rap.Run())
        Assert.Equal("O endereço de destino esperado para esta operação não foi alcançado.", ex.Message)
        Assert.Equal("20260000001", Field(browser, "ato"))
        Assert.Equal("P1", Field(browser, "pedido"))
        Assert.Equal(Page("echo?ato=20260000001&pedido=P1"), browser.Url.ToString())
    End Sub

    <Fact>
    Public Sub LoopRunsPerItemAndIfOnlyWhenValueMatches()
        Dim recorder As New Recorder()
        ' For each Item, list 0 runs once and then again when Tipo equals sim: sim gives two
        ' entries, nao one, sim two, five in all.
        Dim rap = NewRAPWeb(New WebBrowser(),
            <Workflow><Messages><Message Type="Insert">
                <Stepflow Type="Loop" ElementLoop="Itens">
                    <ExecutionList ListIndex="0"/>
                    <IfCondition Element="Tipo" Value="sim"><ExecutionList ListIndex="0"/></IfCondition>
                </Stepflow>
            </Message></Messages></Workflow>,
            <Messages><Message Id="1" Type="Insert"><Itens>
                <Item><Tipo>sim</Tipo></Item><Item><Tipo>nao</Tipo></Item><Item><Tipo>sim</Tipo></Item>
            </Itens></Message></Messages>, recorder)

        Assert.True(rap.Run())
        Assert.Equal({"Item:sim", "Item:sim", "Item:nao", "Item:sim", "Item:sim"}, recorder.Nodes)
    End Sub

    <Fact>
    Public Sub ExitAndFailedActionStopTheRun()
        Dim browser As WebBrowser = New WebBrowser()
        Dim first As New Recorder() With {.Result = False}
        Dim second As New Recorder()
        Dim workflow = <Workflow><Messages><Message Type="Insert">
                           <Stepflow Type="Execute" ElementGroup="Header"><ExecutionList ListIndex="0"/><ExecutionList ListIndex="1"/></Stepflow>
                       </Message><Message Type="Consult">
                           <Stepflow Type="Execute"><RAPCmd ActionType="ExitRAP"/><ExecutionList ListIndex="1"/></Stepflow>
                       </Message></Messages></Workflow>

        ' The first action returns False, so Run returns False and the second ExecutionList never
        ' runs.
        Assert.False(NewRAPWeb(browser, workflow, <Messages><Message Id="1" Type="Insert"><Header>H</Header></Message></Messages>, first, second).Run())
        Assert.Equal({"Header:H"}, first.Nodes)
        Assert.Same(browser, first.Browsers(0))
        ' The recorder is also given the type of the message being processed.
        Assert.Equal("Insert", first.MessageType)
        Assert.Empty(second.Nodes)

        ' ExitRAP comes before ExecutionList 1, so Run returns False without running the second
        ' recorder.
        Assert.False(NewRAPWeb(browser, workflow, <Messages><Message Id="1" Type="Consult"/></Messages>, first, second).Run())
        Assert.Empty(second.Nodes)
    End Sub

    <Fact>
    Public Sub OperationSetsThePanel()
        Dim panel As OperationPanel = NewPanel()
        ' Built directly with a panel rather than through NewRAPWeb, so the script is set through
        ' ScriptRapt.
        Dim rap As New Average.RAPWeb.RAPWeb(New WebBrowser(), panel)
        rap.ScriptRapt = ToXml(<RAPWeb><Workflow><Startup><Stepflow Type="OperationSet">
                                   <Operation Title="Conectando" Message="Aguarde" Image="1" BackColor="SlateGray" SendButton="True"/>
                               </Stepflow></Startup></Workflow></RAPWeb>)

        Assert.True(rap.Run())
        Assert.Equal("Conectando", panel._lblTit.Text)
        Assert.Equal("Aguarde", panel._lblMsg.Text)
        Assert.True(panel._btnEnvia.Enabled)
        Assert.Equal(Drawing.Color.SlateGray, panel._pnlIco.BackColor)
        ' Image="1" selects image index 1 of the list; only the image's type is compared, the same
        ' Type object, not the bitmap itself.
        Assert.Same(panel._iltIcos.Images(1).GetType(), panel._pcbIco.BackgroundImage.GetType())
    End Sub

    <Fact>
    Public Sub MessageTypeMissingFromTheScriptThrows()
        ' The data asks for a Postpone message that the script does not define.
        Dim rap = NewRAPWeb(New WebBrowser(), <Workflow><Messages><Message Type="Insert"/></Messages></Workflow>,
                            <Messages><Message Id="1" Type="Postpone"/></Messages>)
        Assert.ThrowsAny(Of Exception)(Function() rap.Run())
    End Sub

    <Fact>
    Public Sub DisposeReleasesAWaitForTheUser()
        Dim rap = NewRAPWeb(New WebBrowser(), <Workflow><Startup><Stepflow Type="WaitUserAction"/></Startup></Workflow>, Nothing)
        ' A Forms timer ticks only through the message loop, so this test passes only if Run keeps
        ' pumping messages while it waits; Dispose on the tick then ends the wait, and Run returns
        ' False.
        Dim timer As New Timer() With {.Interval = 300, .Enabled = True}
        AddHandler timer.Tick, Sub() rap.Dispose()

        Assert.False(rap.Run())
        Assert.True(rap.IsDisposed)
        timer.Dispose()
    End Sub

End Class
