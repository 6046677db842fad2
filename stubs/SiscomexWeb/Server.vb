' Stand-in for the Siscomex Web drawback site: an HttpListener server on localhost that keeps the acts
' in memory. Acts are registered (Insert) or changed (Update) from a header form and item forms, read on
' a status page, sent for analysis and postponed. Pages are laid out for the readers of
' AverageDrawbackAutomation: "Erro", a first fieldset and "identificacao".
Imports System.Globalization
Imports System.Web

Public Class Server

    Public Const DefaultPort As Integer = 8088
    Private Shared ReadOnly Acts As New Dictionary(Of String, Act)
    Private Shared ReadOnly Drafts As New Dictionary(Of String, Act)
    Private Shared _listener As HttpListener

    ''' <summary>Starts serving on localhost at this port, once per process.</summary>
    Public Shared Sub Start(port As Integer)
        If _listener IsNot Nothing Then Return
        Dim listener As New HttpListener()
        listener.Prefixes.Add(String.Format("http://localhost:{0}/", port))
        listener.Start()
        _listener = listener
        Dim loopThread As New Threading.Thread(AddressOf Listen) With {.IsBackground = True}
        loopThread.Start()
    End Sub

    Private Shared Sub Listen()
        While True
            Dim context As HttpListenerContext = _listener.GetContext()
            Dim page As String
            Try
                Dim form As Specialized.NameValueCollection = HttpUtility.ParseQueryString(context.Request.Url.Query)
                If context.Request.HasEntityBody Then
                    form = HttpUtility.ParseQueryString(New IO.StreamReader(context.Request.InputStream).ReadToEnd())
                End If
                SyncLock Acts
                    page = Answer(context.Request.HttpMethod & " " & context.Request.Url.AbsolutePath, form)
                End SyncLock
            Catch ex As Exception
                context.Response.StatusCode = 500
                page = Layout("Erro", String.Empty, ex.Message)
            End Try
            Dim body As Byte() = Text.Encoding.UTF8.GetBytes(page)
            context.Response.ContentType = "text/html; charset=utf-8"
            context.Response.OutputStream.Write(body, 0, body.Length)
            context.Response.Close()
        End While
    End Sub

    Private Shared Function Answer(request As String, form As Specialized.NameValueCollection) As String
        Dim number As String = If(form("ato"), String.Empty)
        Dim act As Act = Nothing
        Acts.TryGetValue(number, act)
        Select Case request
            Case "GET /"
                Return Layout("Drawback", "<a href=""/ato/novo"">Registrar Ato Concessório</a> <a href=""/ato/status"">Consultar Ato Concessório</a>", String.Empty)
            Case "GET /ato/novo"
                Return HeaderPage(New Act())
            Case "GET /ato/alterar"
                If act Is Nothing Then Return Layout("Alterar Ato", String.Empty, Unknown(number))
                Return HeaderPage(act)
            Case "POST /ato/cabecalho"
                Dim draft As New Act() With {.Number = number, .Header = form}
                Dim key As String = (Drafts.Count + 1).ToString()
                Drafts(key) = draft
                Return ItemsPage(key, draft)
            Case "POST /ato/exportacao", "POST /ato/importacao"
                Dim draft As Act = Drafts(form("rascunho"))
                Dim item As New Specialized.NameValueCollection
                For Each name As String In form.AllKeys
                    If name.EndsWith("Exp") OrElse name.EndsWith("Imp") Then item(name.Substring(0, name.Length - 3)) = form(name)
                Next
                item("cobertura") = form("cobertura")
                If request.EndsWith("exportacao") Then draft.ExportItems.Add(item) Else draft.ImportItems.Add(item)
                Return ItemsPage(form("rascunho"), draft)
            Case "POST /ato/registrar"
                Dim draft As Act = Drafts(form("rascunho"))
                If draft.Number = String.Empty Then
                    draft.Number = Today.ToString("yyyy") & (Acts.Count + 1).ToString("0000000")
                    draft.Registered = Today
                    draft.Validity = Today.AddYears(1)
                    draft.Status = "EM ELABORAÇÃO"
                ElseIf Acts.ContainsKey(draft.Number) Then
                    draft.Registered = Acts(draft.Number).Registered
                    draft.Validity = Acts(draft.Number).Validity
                    draft.Status = Acts(draft.Number).Status
                Else
                    Return Layout("Pré-diagnóstico", String.Empty, Unknown(draft.Number))
                End If
                Acts(draft.Number) = draft
                Return Layout("Pré-diagnóstico", String.Format(
                    "<fieldset><legend>Pré-diagnóstico</legend><p>Ato Concessório {0} registrado em {1} com {2} item(ns) de exportação e {3} de importação. Situação: {4}.</p></fieldset>{5}",
                    draft.Number, Day(draft.Registered), draft.ExportItems.Count, draft.ImportItems.Count, draft.Status, Identification(draft.Number)),
                    String.Join(vbCrLf, draft.Problems()))
            Case "GET /ato/status"
                Return StatusPage(number, act)
            Case "POST /ato/enviar"
                If act IsNot Nothing Then act.Status = "EM ANÁLISE"
                Return StatusPage(number, act)
            Case "GET /ato/prorrogar"
                If act Is Nothing Then Return Layout("Prorrogação", String.Empty, Unknown(number))
                Return Layout("Prorrogação", String.Format(
                    "<p>Ato Concessório {0}, válido até {1}.</p><form method=""post"" action=""/ato/prorrogar""><input type=""hidden"" name=""ato"" value=""{0}""><input type=""submit"" name=""solicitarProrrogacao"" value=""Solicitar Prorrogação""></form>",
                    number, Day(act.Validity)), String.Empty)
            Case "POST /ato/prorrogar"
                If act IsNot Nothing Then act.Validity = act.Validity.AddYears(1)
                Dim shown As Act = If(act, New Act())
                Return Layout("Prorrogação", "<fieldset><legend>Prorrogação</legend><p>Resultado do pedido de prorrogação.</p><table>" &
                    Row4("Número do Ato", number) & Row4("CNPJ", shown.Header("cnpj")) & Row4("Situação", shown.Status) &
                    Row4("Data de Registro", Day(shown.Registered)) & Row4("Nova Data de Validade", Day(shown.Validity)) & "</table></fieldset>",
                    If(act Is Nothing, Unknown(number), String.Empty))
        End Select
        Throw New InvalidOperationException("Página não encontrada: " & request)
    End Function

    Private Shared Function HeaderPage(act As Act) As String
        Dim fields As String = String.Empty
        For Each name As String In {"pedido", "cnpj", "modalidade", "bemCapital", "tipoAC", "frete", "seguro", "residuo"}
            fields &= String.Format("<label>{0} <input type=""text"" name=""{0}"" value=""{1}""></label>", name, HttpUtility.HtmlEncode(act.Header(name)))
        Next
        Return Layout("Ato Concessório", String.Format(
            "<form method=""post"" action=""/ato/cabecalho""><input type=""hidden"" name=""ato"" value=""{0}"">{1}<input type=""submit"" name=""continuar"" value=""Continuar""></form>",
            act.Number, fields), String.Empty)
    End Function

    Private Shared Function ItemsPage(key As String, draft As Act) As String
        Dim hidden As String = String.Format("<input type=""hidden"" name=""rascunho"" value=""{0}"">", key)
        Dim itemFields As String = String.Empty
        For Each name As String In {"ncm", "descricao", "qtde", "valor", "percent"}
            itemFields &= String.Format("<label>{0} <input type=""text"" name=""{0}{{0}}""></label>", name)
        Next
        Return Layout("Itens do Ato", String.Format(
            "<p>{0} item(ns) de exportação e {1} de importação.</p>" &
            "<form method=""post"" action=""/ato/exportacao"">{2}{3}<input type=""text"" name=""semCoberturaExp""><input type=""submit"" name=""incluirExportacao"" value=""Incluir""></form>" &
            "<form method=""post"" action=""/ato/importacao"">{2}{4}<input type=""radio"" name=""cobertura"" value=""semcobertura""><input type=""radio"" name=""cobertura"" value=""comcobertura"">" &
            "<input type=""radio"" name=""residuoImp"" value=""sim""><input type=""radio"" name=""residuoImp"" value=""nao""><input type=""submit"" name=""incluirImportacao"" value=""Incluir""></form>" &
            "<form method=""post"" action=""/ato/registrar"">{2}<input type=""submit"" name=""registrar"" value=""Registrar""></form>",
            draft.ExportItems.Count, draft.ImportItems.Count, hidden, String.Format(itemFields, "Exp"), String.Format(itemFields, "Imp")), String.Empty)
    End Function

    ''' <summary>Status page: descendants 9, 31 and 34 of the first fieldset hold the status and the dates.</summary>
    Private Shared Function StatusPage(number As String, act As Act) As String
        Dim shown As Act = If(act, New Act())
        Return Layout("Situação do Ato", "<fieldset><legend>Ato Concessório</legend><table>" &
            Row3("Número do Ato", number) & "<tr><th><b><i>Situação</i></b></th><td>" & HttpUtility.HtmlEncode(shown.Status) & "</td></tr>" &
            "<tr><th><b>CNPJ</b></th><td>" & HttpUtility.HtmlEncode(shown.Header("cnpj")) & "</td></tr>" &
            Row3("Modalidade", shown.Header("modalidade")) & Row3("Tipo de Ato", shown.Header("tipoAC")) & Row3("Frete", shown.Header("frete")) &
            Row3("Seguro", shown.Header("seguro")) & Row3("Itens de exportação", shown.ExportItems.Count.ToString()) &
            Row3("Data de Registro", Day(shown.Registered)) & Row3("Data de Validade", Day(shown.Validity)) & "</table></fieldset>" &
            Identification(number) &
            String.Format("<form method=""post"" action=""/ato/enviar""><input type=""hidden"" name=""ato"" value=""{0}""><input type=""submit"" name=""enviarAnalise"" value=""Enviar para Análise""></form>", number),
            If(act Is Nothing, Unknown(number), String.Empty))
    End Function

    Private Shared Function Row3(label As String, value As String) As String
        Return String.Format("<tr><th>{0}</th><td>{1}</td></tr>", label, HttpUtility.HtmlEncode(value))
    End Function

    Private Shared Function Row4(label As String, value As String) As String
        Return String.Format("<tr><th><b>{0}</b></th><td>{1}</td></tr>", label, HttpUtility.HtmlEncode(value))
    End Function

    Private Shared Function Identification(number As String) As String
        Return String.Format("<div id=""identificacao""><span>Ato Concessório</span><span>{0}</span></div>", HttpUtility.HtmlEncode(number))
    End Function

    Private Shared Function Unknown(number As String) As String
        Return String.Format("Ato Concessório {0} não encontrado.", number)
    End Function

    Private Shared Function Day(value As Date) As String
        Return If(value = Date.MinValue, String.Empty, value.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture))
    End Function

    Private Shared Function Layout(title As String, body As String, erro As String) As String
        Return String.Format("<html><head><meta charset=""utf-8""><title>Siscomex Web - {0}</title></head><body><h1>Drawback Web</h1><div id=""Erro"">{1}</div>{2}</body></html>",
                             title, HttpUtility.HtmlEncode(erro), body)
    End Function

End Class
