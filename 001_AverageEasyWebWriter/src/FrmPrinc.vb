' Drives one automated Siscomex Web drawback run for a request file named on the command line, and
' writes the result back next to that file. When the form is shown, RunScript validates the
' arguments, converts the input text file to XML, loads the XML script and runs RAPWeb over three
' entries in a fixed order. It then branches on the first entry's message type, updates the panel
' through SetFormOperation, and keeps the result objects in objStatus. The send button runs a
' second RAPWeb pass built from the saved prediagnostic. CreateXMLReturn turns objStatus into the
' output XML, and WriteTxtReturn writes it as a .OK or .ERR file.
Imports Average.DrawbackAutomation
Imports System.Xml
Imports System.IO
Imports Average.RAPWeb
Imports Average.TranslateFile

Public Class FrmPrinc


#Region "Declarations"

    ''' <summary>
    ''' Visual states of the result panel, applied only by SetFormOperation; the numeric values are
    ''' not read anywhere in this class.
    ''' </summary>
    Private Enum Operations
        Run = 0
        DiagnosticOK = 1
        DiagnosticError = 2
        EnvioOK = 4
        Erro = 3
        PostponeOK = 5
        StatusReturn = 6
    End Enum
    ''' <summary>
    ''' Wraps the form's icon list, icon box, title label, send button, message label and icon
    ''' panel; it is handed to each RAPWeb instance the form creates.
    ''' </summary>
    Private _Panel As OperationPanel
    ''' <summary>
    ''' Holds the last completed operation and its result objects; CreateXMLReturn reads it and
    ''' FormClosing tests its Operation.
    ''' </summary>
    Private objStatus As Status
    ''' <summary>
    ''' Engine for the run started from RunScript; it is created in Load and disposed in
    ''' FormClosing.
    ''' </summary>
    Private ObjRAP As RAPWeb.RAPWeb

#End Region

#Region "Properties"

    Public Property OperationPanel() As OperationPanel
        Get
            Return _Panel
        End Get
        Set(ByVal value As OperationPanel)
            _Panel = value
        End Set
    End Property

#End Region

#Region "Events"

    ''' <summary>
    ''' ObjRAP is disposed before the return file is written; the return file is written only if
    ''' some operation has been recorded in objStatus.
    ''' </summary>
    Private Sub FrmPrinc_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ObjRAP.Dispose()
        If objStatus.Operation <> Status.Operations.None Then
            WriteTxtReturn(Me.CreateXMLReturn)
        End If
    End Sub

    ''' <summary>
    ''' Load runs before Shown, so objStatus, the panel and ObjRAP exist by the time RunScript uses
    ''' them.
    ''' </summary>
    Private Sub FrmPrinc_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The minor number is padded to two digits, so version 2.5 shows as "Ver: 2.05".
        Me.Text = String.Format("Easy WebWriter Drawback - Ver: {0:0}.{1:00}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor)
        objStatus = New Status
        Me.OperationPanel = New OperationPanel(Me.iltIcos, Me.pcbIco, Me.lblTit, Me.btnEnvia, Me.lblMsg, pnlIco)
        Me.ObjRAP = New RAPWeb.RAPWeb(Me.Wbr, Me.OperationPanel)

    End Sub

    ''' <summary>
    ''' Sets icon, title, colours, message and the send button's enabled state together for one
    ''' state; a value not listed leaves the panel unchanged.
    ''' </summary>
    Private Sub SetFormOperation(ByVal op As Operations)

        Select Case op

            ' The button stays enabled so a prediagnostic that finished with observations can
            ' still be sent.
            Case Operations.DiagnosticError

                pcbIco.BackgroundImage = Me.iltIcos.Images(0)
                lblTit.Text = "Operação Executada"
                btnEnvia.Enabled = True
                lblMsg.Text = "A operação de preenchimento do Siscomex Web foi concluída com observações." & vbNewLine & _
                              "Verifique as observações e caso queira enviar este Ato para analise clique no botão ao lado."
                pnlIco.BackColor = Color.SteelBlue
                lblTit.BackColor = Color.SteelBlue

            Case Operations.DiagnosticOK

                pcbIco.BackgroundImage = Me.iltIcos.Images(2)
                lblTit.Text = "Operação Executada"
                btnEnvia.Enabled = True
                lblMsg.Text = "A operação de preenchimento do Siscomex Web foi concluída com sucesso." & vbNewLine & _
                              "Caso queira enviar este Ato para analise clique no botão ao lado."
                pnlIco.BackColor = Color.SteelBlue
                lblTit.BackColor = Color.SteelBlue

            ' The button stays enabled after a send, so btnEnvia_Click can run again with the same
            ' saved prediagnostic.
            Case Operations.EnvioOK

                pcbIco.BackgroundImage = Me.iltIcos.Images(2)
                lblTit.Text = "Operação Executada"
                btnEnvia.Enabled = True
                lblMsg.Text = "A operação de Envio do Ato Concessório no Siscomex Web foi concluída com sucesso." & vbNewLine
                pnlIco.BackColor = Color.SteelBlue
                lblTit.BackColor = Color.SteelBlue

            ' The message ends with a line break because RunScript appends the new validity date
            ' right after this call.
            Case Operations.PostponeOK
                pcbIco.BackgroundImage = Me.iltIcos.Images(2)
                lblTit.Text = "Operação Executada"
                btnEnvia.Enabled = False
                lblMsg.Text = "A operação de Prorrogação do Ato Concessório no Siscomex Web foi concluída com sucesso." & vbNewLine
                pnlIco.BackColor = Color.SteelBlue
                lblTit.BackColor = Color.SteelBlue

            Case Operations.Run

                pcbIco.BackgroundImage = Me.iltIcos.Images(1)
                lblTit.Text = "Executando Operação"
                btnEnvia.Enabled = False
                lblMsg.Text = "A operação de preenchimento do Siscomex Web está sendo executada." & vbNewLine & _
                              "Por favor aguarde sua conclusão."
                pnlIco.BackColor = Color.SlateGray
                lblTit.BackColor = Color.SlateGray

            ' WriteTxtReturn compares lblTit.Text with this exact title to choose the .ERR
            ' extension, so the two strings must stay identical.
            Case Operations.Erro

                pcbIco.BackgroundImage = Me.iltIcos.Images(3)
                lblTit.Text = "Erro na Execução"
                btnEnvia.Enabled = False
                lblMsg.Text = "A operação de preenchimento do Siscomex Web não foi concluída."
                pnlIco.BackColor = Color.OrangeRed
                lblTit.BackColor = Color.OrangeRed

            Case Operations.StatusReturn
                pcbIco.BackgroundImage = Me.iltIcos.Images(2)
                lblTit.Text = "Operação Executada"
                btnEnvia.Enabled = False
                lblMsg.Text = "A consulta ao Ato Concessório foi executada com sucesso." & vbNewLine
                pnlIco.BackColor = Color.SteelBlue
                lblTit.BackColor = Color.SteelBlue
        End Select

    End Sub

    ''' <summary>
    ''' Runs once from Shown. Command-line errors end the program; later exceptions are caught below
    ''' and shown through frmError. A False result from ObjRAP.Run leaves the panel in the Run state
    ''' and records nothing.
    ''' </summary>
    Private Sub RunScript()
        Dim ScriptPath As String
        Dim Mes As String
        Dim Prediag As DrawbackPrediagnostic
        Dim StatusAn As DrawbackStatusAnalise
        Dim Postpone As DrawbackPostpone
        Dim Script As XmlDocument
        Dim TranslateTxt As TranslateFile.TranslateFile
        Dim key As KeyValidate

        Try
            ' The command line is expected as "inputfile,key"; for "C:\in\ato.txt,ABC" this gives
            ' two parts, and a path containing a comma gives more than two, which is rejected.
            Dim paramStr = Command.Split(",")
            Try
                If paramStr.Length <> 2 Then
                    MsgBox("Este aplicativo não recebeu o número correto de parametros e por este motivo será fechado.", MsgBoxStyle.Critical, Me.Text)
                    End
                Else
                    ' The key goes to KeyValidate unless it equals the literal compared here.
                    If paramStr(1).ToString <> "TEST_KEY_PLACEHOLDER" Then
                        key = New KeyValidate(paramStr(1).ToString)
                        If key.ValidadeKey = False Then
                            MsgBox("Chave de validação inválida.", MsgBoxStyle.Critical, Me.Text)
                            End
                        End If
                    End If
                End If

            Catch ex As Exception
                MsgBox("Erro de inicialização" & vbNewLine & ex.Message, MsgBoxStyle.Critical, Me.Text)
                End
            End Try

            ' The panel shows the running state before the input file and script are read.
            Me.SetFormOperation(Operations.Run)
            Script = New XmlDocument
            ' Convert fills TranslateTxt.XmlObject from the input text file, and that object
            ' becomes ObjRAP.DataRapt below.
            TranslateTxt = New TranslateFile.TranslateFile
            TranslateTxt.TxtFile = paramStr(0)
            TranslateTxt.Convert()
            Prediag = New DrawbackPrediagnostic
            StatusAn = New DrawbackStatusAnalise
            Postpone = New DrawbackPostpone

            ' The results below are read back by position: index 0 is the prediagnostic, 1 the
            ' status analysis and 2 the postpone, so this order must match those indices.
            ObjRAP.ExecutionList.Add(Prediag)
            ObjRAP.ExecutionList.Add(StatusAn)
            ObjRAP.ExecutionList.Add(Postpone)


            ' A setting that starts with a backslash is taken relative to the application folder,
            ' unless its second character is also a backslash, as in a network path
            ' "\\server\share\Drawback.xml". For example, "\Script\Drawback.xml" becomes
            ' StartupPath & "\Script\Drawback.xml". Any other value is used as given.
            If My.Settings.PathScript.Substring(0, 1) = "\" And My.Settings.PathScript.Substring(1, 1) <> "\" Then
                ScriptPath = Application.StartupPath & My.Settings.PathScript
            Else
                ScriptPath = My.Settings.PathScript
            End If

            ' The whole script file is read into a string and parsed, so a missing file or
            ' malformed XML raises into the outer Catch.
            Script.LoadXml(File.ReadAllText(ScriptPath))


            ObjRAP.DataRapt = TranslateTxt.XmlObject
            ObjRAP.ScriptRapt = Script
            If ObjRAP.Run(False) Then

                ' The branch depends on the MessageType of the first entry. Any value other than
                ' "postpone", "insert" or "update" is treated as a status query.
                Mes = ObjRAP.ExecutionList(0).MessageType.ToLower

                ' A postpone keeps entry 2 as the result, and its DataValidade is appended to the
                ' success message.
                If Mes = "postpone" Then
                    objStatus.Operation = Status.Operations.Postpone
                    objStatus.Postpone = ObjRAP.ExecutionList(2)
                    SetFormOperation(Operations.PostponeOK)
                    lblMsg.Text &= String.Format("A nova data de Validade é : {0} ", objStatus.Postpone.DataValidade)
                    MsgBox("Operação realizada com sucesso.", MsgBoxStyle.Information, Me.Text)
                Else
                    If Mes = "insert" Or Mes = "update" Then
                        ' An empty ErrorMessage on the prediagnostic selects the plain success
                        ' state; any text selects the state that asks the user to review the
                        ' observations.
                        If CType(ObjRAP.ExecutionList(0), DrawbackPrediagnostic).ErrorMessage = String.Empty Then
                            SetFormOperation(Operations.DiagnosticOK)
                            MsgBox("Operação realizada com sucesso.", MsgBoxStyle.Information, Me.Text)
                        Else
                            SetFormOperation(Operations.DiagnosticError)
                            MsgBox("Operação realizada com sucesso." & vbNewLine & "Favor analisar as observações em destaque.", MsgBoxStyle.Exclamation, Me.Text)
                        End If

                        ' The prediagnostic is saved here because btnEnvia_Click later reads
                        ' NumeroAto and IdPedido from it.
                        objStatus.Operation = Status.Operations.Prediagnostico
                        objStatus.Prediagnostic = ObjRAP.ExecutionList(0)
                    Else
                        ' A status query needs no further step, so its return file is written
                        ' right away instead of waiting for the form to close.
                        If CType(ObjRAP.ExecutionList(1), DrawbackStatusAnalise).ErrorMessage = String.Empty Then
                            MsgBox("Operação realizada com sucesso.", MsgBoxStyle.Information, Me.Text)
                        Else
                            MsgBox("Operação realizada com sucesso." & vbNewLine & "Favor analisar as observações em destaque.", MsgBoxStyle.Exclamation, Me.Text)
                        End If

                        SetFormOperation(Operations.StatusReturn)
                        objStatus.Operation = Status.Operations.StatusReturn
                        objStatus.StatusAnalise = ObjRAP.ExecutionList(1)

                        WriteTxtReturn(Me.CreateXMLReturn)
                    End If


                End If

            End If


        Catch ex As Exception
            ' After FormClosing has disposed ObjRAP, an exception is passed over without any error
            ' panel, return file or dialog.
            If ObjRAP.IsDisposed = False Then
                Dim Frm As frmError = New frmError(ex)
                SetFormOperation(Operations.Erro)
                ' SetFormOperation(Erro) must come first, because it sets the title that makes
                ' WriteTxtReturn pick the .ERR extension; the error flag is also passed to
                ' Convert.
                WriteTxtReturn(Me.CreateXMLReturn, True)
                Frm.ShowDialog()
            End If
        End Try
    End Sub

    Private Sub Wbr_Navigated(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatedEventArgs) Handles Wbr.Navigated
        ' Navigations to about:blank leave the title unchanged, so it keeps the last real URL.
        If Me.Wbr.Url.ToString.LastIndexOf("about:blank") = -1 Then
            Me.Text = String.Format("Easy WebWriter Drawback - Ver: {0:0}.{1:00} - {2}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor, Me.Wbr.Url.ToString)
        End If
    End Sub

    Private Sub Wbr_ProgressChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserProgressChangedEventArgs) Handles Wbr.ProgressChanged
        ' Maximum is set before Value so the new Value is checked against the new range. A
        ' progress of -1 marks a finished load and, like one past the maximum, fills the bar.
        Me.prbWb.Maximum = CType(e.MaximumProgress, Integer)
        ' With MaximumProgress 10000 and CurrentProgress -1 the bar is set to 10000; with 2500 it
        ' is set to 2500.
        If e.CurrentProgress < 0 Or e.CurrentProgress > e.MaximumProgress Then
            Me.prbWb.Value = Me.prbWb.Maximum
        Else
            Me.prbWb.Value = CType(e.CurrentProgress, Integer)
        End If
    End Sub

    ''' <summary>
    ''' Shown fires once the form is visible, so the panel and browser are on screen while the
    ''' script runs.
    ''' </summary>
    Private Sub FrmPrinc_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Me.RunScript()
    End Sub

    ''' <summary>
    ''' Sends the saved prediagnostic for analysis, using a fresh RAPWeb with only two entries:
    ''' index 0 prediagnostic and index 1 status analysis. It expects objStatus.Prediagnostic to be
    ''' set, which happens only in the insert/update branch of RunScript, the only path that enables
    ''' this button.
    ''' </summary>
    Private Sub btnEnvia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEnvia.Click

        Try
            Dim RapEnvio As RAPWeb.RAPWeb
            Dim ObjPrediag As DrawbackPrediagnostic
            Dim ObjStatusAnl As DrawbackStatusAnalise
            Dim xmlScript As XmlDocument = New XmlDocument
            Dim xmlData As XmlDocument

            RapEnvio = New RAPWeb.RAPWeb(Me.Wbr, Me.OperationPanel)
            ObjPrediag = New DrawbackPrediagnostic
            ObjStatusAnl = New DrawbackStatusAnalise


            RapEnvio.ExecutionList.Add(ObjPrediag)
            RapEnvio.ExecutionList.Add(ObjStatusAnl)

            ' Uses the same relative-or-absolute rule for PathScript as RunScript.
            If My.Settings.PathScript.Substring(0, 1) = "\" And My.Settings.PathScript.Substring(1, 1) <> "\" Then
                xmlScript.LoadXml(File.ReadAllText(Application.StartupPath & My.Settings.PathScript))
            Else
                xmlScript.LoadXml(File.ReadAllText(My.Settings.PathScript))
            End If

            ' The input data is not the original file but a one-message document built from the
            ' saved act number and request id.
            xmlData = CreateXMLEnviar(objStatus.Prediagnostic.NumeroAto, objStatus.Prediagnostic.IdPedido)
            RapEnvio.DataRapt = xmlData
            RapEnvio.ScriptRapt = xmlScript

            ' The status analysis entry is read after Dispose; the button's state and message are
            ' changed only after Run returns without an exception.
            RapEnvio.Run(True)
            RapEnvio.Dispose()

            ' Marks the operation as sent, so closing the form writes a return message of type
            ' "Complete".
            objStatus.Operation = Status.Operations.Enviado
            objStatus.StatusAnalise = RapEnvio.ExecutionList(1)
            SetFormOperation(Operations.EnvioOK)
            lblMsg.Text &= "O status atual do ato é : " & objStatus.StatusAnalise.Status


            MsgBox(String.Format("O envio do ato número {0} foi efetuado com sucesso.", objStatus.StatusAnalise.NumeroAto), MsgBoxStyle.Information, Me.Text)


        Catch ex As Exception
            ' On failure only the error dialog is shown; objStatus and the panel keep their
            ' previous state.
            Dim Frm As frmError = New frmError(ex)

            Frm.ShowDialog()

        End Try

    End Sub

    ''' <summary>
    ''' Writes xmlDoc beside the input file from the command line, keeping its name and changing its
    ''' extension; "C:\in\ato.txt" becomes "C:\in\ato.OK", or "C:\in\ato.ERR" when the panel shows
    ''' the error title.
    ''' </summary>
    Private Sub WriteTxtReturn(ByVal xmlDoc As XmlDocument, Optional ByVal erro As Boolean = False)

        Dim paramStr = Command.Split(",")
        Dim MyPath As DirectoryInfo
        Dim TranslateTxt As TranslateXMLtoTxt

        TranslateTxt = New TranslateXMLtoTxt
        ' FullName resolves a relative first argument against the current directory before the
        ' extension is changed.
        MyPath = New DirectoryInfo(paramStr(0))
        TranslateTxt.XmlObject = xmlDoc

        If lblTit.Text = "Erro na Execução" Then
            TranslateTxt.TxtFile = Path.ChangeExtension(MyPath.FullName, ".ERR")
        Else
            TranslateTxt.TxtFile = Path.ChangeExtension(MyPath.FullName, ".OK")
        End If

        ' The erro flag is passed unchanged to TranslateXMLtoTxt.Convert.
        TranslateTxt.Convert(erro)

    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Builds the input for the send pass: under the document element from
    ''' CreateDocument("Drawback", "Input") it appends Messages, then one Message with Id 0 and Type
    ''' EnviaAnalise, then a Header holding IDPedido and IDAto.
    ''' </summary>
    Private Function CreateXMLEnviar(ByVal numeroAto As String, ByVal idPedido As String) As XmlDocument

        Dim Translate As TranslateFile.TranslateFile = New TranslateFile.TranslateFile
        Dim ObjXml As XmlDocument = Translate.CreateDocument("Drawback", "Input")
        Dim ElmtMessages As XmlElement
        Dim ElmtRoot As XmlElement
        Dim ElmtMessage As XmlElement
        Dim ElmtHeader As XmlElement
        Dim ElmtField As XmlElement
        Dim Attr As XmlAttribute

        ElmtRoot = ObjXml.DocumentElement
        ElmtMessages = ObjXml.CreateElement("Messages")
        ElmtMessage = ObjXml.CreateElement("Message")
        ElmtHeader = ObjXml.CreateElement("Header")

        ' The Type value EnviaAnalise is what the send pass receives as its message type, unlike
        ' the type read from the original input file.
        Attr = ObjXml.CreateAttribute("Id")
        Attr.InnerText = "0"
        ElmtMessage.Attributes.Append(Attr)
        Attr = ObjXml.CreateAttribute("Type")
        Attr.InnerText = "EnviaAnalise"
        ElmtMessage.Attributes.Append(Attr)

        ElmtField = ObjXml.CreateElement("IDPedido")
        ElmtField.InnerText = idPedido
        ElmtHeader.AppendChild(ElmtField)
        ElmtField = ObjXml.CreateElement("IDAto")
        ElmtField.InnerText = numeroAto
        ElmtHeader.AppendChild(ElmtField)
        ElmtMessage.AppendChild(ElmtHeader)
        ElmtMessages.AppendChild(ElmtMessage)
        ElmtRoot.AppendChild(ElmtMessages)

        Return ObjXml

    End Function

    ''' <summary>
    ''' Builds the output document from objStatus: Messages with Count 1 holding one Message with Id
    ''' 1, whose Type and child elements depend on the recorded operation.
    ''' </summary>
    Private Function CreateXMLReturn() As XmlDocument

        Dim Translate As TranslateFile.TranslateFile = New TranslateFile.TranslateFile
        Dim ObjXml As XmlDocument = Translate.CreateDocument("Drawback", "Output")
        Dim ELMT_ROOT As XmlElement
        Dim ELMT_MESSAGES As XmlElement
        Dim ELMT As XmlElement
        Dim Attr As XmlAttribute

        ELMT_ROOT = ObjXml.DocumentElement
        ELMT_MESSAGES = ObjXml.CreateElement("Messages")
        ELMT = ObjXml.CreateElement("Message")

        ' Count is fixed at 1 because exactly one Message element is appended below.
        Attr = ObjXml.CreateAttribute("Count")
        Attr.InnerText = "1"
        ELMT_MESSAGES.Attributes.Append(Attr)
        Attr = ObjXml.CreateAttribute("Id")
        Attr.InnerText = "1"
        ELMT.Attributes.Append(Attr)

        ' With Operation None no case matches, so the Message keeps only its Id attribute and has
        ' no children; in every case a Warning element is added only when ErrorMessage is not
        ' empty.
        With objStatus
            Select Case .Operation
                ' A prediagnostic writes only the request id, act number and prediagnostic text,
                ' without status or dates.
                Case Status.Operations.Prediagnostico

                    Attr = ObjXml.CreateAttribute("Type")
                    Attr.InnerText = "PreDiagnostic"
                    ELMT.Attributes.Append(Attr)
                    Dim Elmt2 As XmlElement = ObjXml.CreateElement("IDPedido")
                    Elmt2.InnerText = .Prediagnostic.IdPedido
                    ELMT.AppendChild(Elmt2)
                    Elmt2 = ObjXml.CreateElement("IDAto")
                    Elmt2.InnerText = .Prediagnostic.NumeroAto
                    ELMT.AppendChild(Elmt2)
                    Elmt2 = ObjXml.CreateElement("Description")
                    Elmt2.InnerText = .Prediagnostic.Prediagnostic
                    ELMT.AppendChild(Elmt2)
                    If .Prediagnostic.ErrorMessage <> String.Empty Then
                        Elmt2 = ObjXml.CreateElement("Warning")
                        Elmt2.InnerText = .Prediagnostic.ErrorMessage
                        ELMT.AppendChild(Elmt2)
                    End If

                ' After a send the status analysis is written with Type "Complete", using the same
                ' children as the status query case.
                Case Status.Operations.Enviado

                    Attr = ObjXml.CreateAttribute("Type")
                    Attr.InnerText = "Complete"
                    ELMT.Attributes.Append(Attr)
                    Dim Elmt2 As XmlElement = ObjXml.CreateElement("IDPedido")
                    Elmt2.InnerText = .StatusAnalise.IdPedido
                    ELMT.AppendChild(Elmt2)
                    Elmt2 = ObjXml.CreateElement("IDAto")
                    Elmt2.InnerText = .StatusAnalise.NumeroAto
                    ELMT.AppendChild(Elmt2)
                    Elmt2 = ObjXml.CreateElement("Status")
                    Elmt2.InnerText = .StatusAnalise.Status
                    ELMT.AppendChild(Elmt2)
                    Elmt2 = ObjXml.CreateElement("Description")
                    Elmt2.InnerText = .StatusAnalise.Diagnostic
                    ELMT.AppendChild(Elmt2)
                    Elmt2 = ObjXml.CreateElement("DateRegistry")
                    Elmt2.InnerText = .StatusAnalise.DataRegistro
                    ELMT.AppendChild(Elmt2)
                    Elmt2 = ObjXml.CreateElement("DateValidity")
                    Elmt2.InnerText = .StatusAnalise.DataValidade
                    ELMT.AppendChild(Elmt2)
                    If .StatusAnalise.ErrorMessage <> String.Empty Then
                        Elmt2 = ObjXml.CreateElement("Warning")
                        Elmt2.InnerText = .StatusAnalise.ErrorMessage
                        ELMT.AppendChild(Elmt2)
                    End If

                ' Reads the same status, description and date fields from the postpone result
                ' instead of the status analysis.
                Case Status.Operations.Postpone

                    Attr = ObjXml.CreateAttribute("Type")
                    Attr.InnerText = "Postpone"
                    ELMT.Attributes.Append(Attr)
                    Dim Elmt2 As XmlElement = ObjXml.CreateElement("IDPedido")
                    Elmt2.InnerText = .Postpone.IdPedido
                    ELMT.AppendChild(Elmt2)
                    Elmt2 = ObjXml.CreateElement("IDAto")
                    Elmt2.InnerText = .Postpone.NumeroAto
                    ELMT.AppendChild(Elmt2)
                    Elmt2 = ObjXml.CreateElement("Status")
                    Elmt2.InnerText = .Postpone.Status
                    ELMT.AppendChild(Elmt2)
                    Elmt2 = ObjXml.CreateElement("Description")
                    Elmt2.InnerText = .Postpone.Diagnostic
                    ELMT.AppendChild(Elmt2)
                    Elmt2 = ObjXml.CreateElement("DateRegistry")
                    Elmt2.InnerText = .Postpone.DataRegistro
                    ELMT.AppendChild(Elmt2)
                    Elmt2 = ObjXml.CreateElement("DateValidity")
                    Elmt2.InnerText = .Postpone.DataValidade
                    ELMT.AppendChild(Elmt2)
                    If .Postpone.ErrorMessage <> String.Empty Then
                        Elmt2 = ObjXml.CreateElement("Warning")
                        Elmt2.InnerText = .Postpone.ErrorMessage
                        ELMT.AppendChild(Elmt2)
                    End If

                ' Same elements as the sent case; only the Type value differs.
                Case Status.Operations.StatusReturn

                    Attr = ObjXml.CreateAttribute("Type")
                    Attr.InnerText = "StatusReturn"
                    ELMT.Attributes.Append(Attr)
                    Dim Elmt2 As XmlElement = ObjXml.CreateElement("IDPedido")
                    Elmt2.InnerText = .StatusAnalise.IdPedido
                    ELMT.AppendChild(Elmt2)
                    Elmt2 = ObjXml.CreateElement("IDAto")
                    Elmt2.InnerText = .StatusAnalise.NumeroAto
                    ELMT.AppendChild(Elmt2)
                    Elmt2 = ObjXml.CreateElement("Status")
                    Elmt2.InnerText = .StatusAnalise.Status
                    ELMT.AppendChild(Elmt2)
                    Elmt2 = ObjXml.CreateElement("Description")
                    Elmt2.InnerText = .StatusAnalise.Diagnostic
                    ELMT.AppendChild(Elmt2)
                    Elmt2 = ObjXml.CreateElement("DateRegistry")
                    Elmt2.InnerText = .StatusAnalise.DataRegistro
                    ELMT.AppendChild(Elmt2)
                    Elmt2 = ObjXml.CreateElement("DateValidity")
                    Elmt2.InnerText = .StatusAnalise.DataValidade
                    ELMT.AppendChild(Elmt2)
                    If .StatusAnalise.ErrorMessage <> String.Empty Then
                        Elmt2 = ObjXml.CreateElement("Warning")
                        Elmt2.InnerText = .StatusAnalise.ErrorMessage
                        ELMT.AppendChild(Elmt2)
                    End If

            End Select

        End With

        ELMT_MESSAGES.AppendChild(ELMT)
        ELMT_ROOT.AppendChild(ELMT_MESSAGES)

        Return ObjXml

    End Function

#End Region

    ''' <summary>
    ''' Record of the last operation and the result object each kind of operation produced; which
    ''' property is filled depends on Operation.
    ''' </summary>
    Private Class Status

        ''' <summary>
        ''' None is set apart from the other values; it marks that nothing has completed, and
        ''' FormClosing tests for it.
        ''' </summary>
        Public Enum Operations
            None = 100
            Prediagnostico = 0
            Enviado = 1
            Postpone = 2
            StatusReturn = 3
        End Enum

        Private _Operation As Operations
        Private _Prediagnostic As DrawbackPrediagnostic
        Private _StatusAnalise As DrawbackStatusAnalise
        Private _Postpone As DrawbackPostpone

        ''' <summary>
        ''' A new status starts with no operation, so closing the form before any result is recorded
        ''' writes no return file.
        ''' </summary>
        Public Sub New()
            Prediagnostic = Nothing
            StatusAnalise = Nothing
            Operation = Operations.None
        End Sub
        Public Property Operation() As Operations
            Get
                Return _Operation
            End Get
            Set(ByVal value As Operations)
                _Operation = value
            End Set
        End Property
        Public Property Postpone() As DrawbackPostpone
            Get
                Return _Postpone
            End Get
            Set(ByVal value As DrawbackPostpone)
                _Postpone = value
            End Set
        End Property
        Public Property Prediagnostic() As DrawbackPrediagnostic
            Get
                Return _Prediagnostic
            End Get
            Set(ByVal value As DrawbackPrediagnostic)
                _Prediagnostic = value
            End Set
        End Property
        Public Property StatusAnalise() As DrawbackStatusAnalise
            Get
                Return _StatusAnalise
            End Get
            Set(ByVal value As DrawbackStatusAnalise)
                _StatusAnalise = value
            End Set
        End Property
    End Class

End Class
