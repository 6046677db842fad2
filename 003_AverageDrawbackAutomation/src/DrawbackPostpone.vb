Imports Average.RAPWeb

''' <summary>
''' Reads the extension request result page. String fields start empty and stay so when nothing is
''' found; the two dates stay at DateTime.MinValue unless parsed.
''' </summary>
Public Class DrawbackPostpone
    Inherits BasicAction

#Region "Private Members"
    Private _ErrorMessage As String = String.Empty
    Private _Diagnostic As String = String.Empty
    Private _NumeroAto As String = String.Empty
    Private _Status As String = String.Empty
    Private _DataRegistro As DateTime
    Private _DataValidade As DateTime
    Private _IdPedido As String
#End Region

#Region "Events"

#End Region

#Region "Overrides"
    Public Overrides Function Run() As Boolean
        ' The base action runs before any part of the page is read.
        MyBase.Run()

        ' An error element with no text leaves the error message empty.
        If Not WebBrowser.Document.GetElementById("Erro").InnerText Is Nothing Then
            _ErrorMessage = WebBrowser.Document.GetElementById("Erro").InnerText.Trim
        End If

        ' The diagnostic is the whole text of the first fieldset, trimmed. A page with no fieldset,
        ' such as an error page, leaves it and the values below unread.
        If WebBrowser.Document.GetElementsByTagName("fieldset").Count > 0 Then
            _Diagnostic = WebBrowser.Document.GetElementsByTagName("fieldset").Item(0).InnerText.Trim


            ' The numbers passed to All are positions in the flat list of descendants of the first
            ' fieldset, so any change in the page layout shifts them. Only the first 10 characters
            ' are parsed as the expiry date, dropping whatever follows.
            If Not WebBrowser.Document.GetElementsByTagName("fieldset").Item(0).All(22).InnerText Is Nothing Then
                _DataValidade = Convert.ToDateTime(WebBrowser.Document.GetElementsByTagName("fieldset").Item(0).All(22).InnerText.Substring(0, 10), Globalization.CultureInfo.GetCultureInfo("pt-BR"))
            End If
            If Not WebBrowser.Document.GetElementsByTagName("fieldset").Item(0).All(18).InnerText Is Nothing Then
                ' Unlike the expiry date, the whole text is parsed. Both dates are read as the page
                ' shows them, in the Brazilian form dd/MM/yyyy.
                _DataRegistro = Convert.ToDateTime(WebBrowser.Document.GetElementsByTagName("fieldset").Item(0).All(18).InnerText, Globalization.CultureInfo.GetCultureInfo("pt-BR"))
            End If
            If Not WebBrowser.Document.GetElementsByTagName("fieldset").Item(0).All(14).InnerText Is Nothing Then
                ' Status and act number are kept untrimmed.
                _Status = WebBrowser.Document.GetElementsByTagName("fieldset").Item(0).All(14).InnerText
            End If
            If Not WebBrowser.Document.GetElementsByTagName("fieldset").Item(0).All(6).InnerText Is Nothing Then
                _NumeroAto = WebBrowser.Document.GetElementsByTagName("fieldset").Item(0).All(6).InnerText
            End If
        End If
        ' The request id comes from GetNodeChild, not from the page.
        _IdPedido = Me.GetNodeChild("IDPedido").InnerText
        ' Always returns True; the outcome is carried by ErrorMessage and the other properties.
        Return True
    End Function
#End Region

#Region "Properties"
    ''' <summary>
    ''' Gets Data de Registro do Diagnóstico
    ''' </summary>
    ''' <value>Retorna DateTime</value>
    ''' <returns>DateTime</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DataRegistro() As DateTime
        Get
            Return _DataRegistro
        End Get
    End Property
    ''' <summary>
    ''' Retrona a Data de Validade do Diagnóstico
    ''' </summary>
    ''' <value>Retorna DateTime</value>
    ''' <returns>DateTime</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DataValidade() As DateTime
        Get
            Return _DataValidade
        End Get
    End Property
    ''' <summary>
    ''' Retorna a Mensagem de Erro caso esta exista
    ''' </summary>
    ''' <value>Retorna string</value>
    ''' <returns>string</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ErrorMessage() As String
        Get
            Return _ErrorMessage
        End Get
    End Property

    ''' <summary>
    ''' Retorna o Diagnostico da Solicitação de Prorrogação
    ''' </summary>
    ''' <value>Retorna string</value>
    ''' <returns>string</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Diagnostic() As String
        Get
            Return _Diagnostic
        End Get
    End Property
    ''' <summary>
    ''' Retorna o Status do Pedido
    ''' </summary>
    ''' <value></value>
    ''' <returns>string</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Status() As String
        Get
            Return _Status
        End Get
    End Property
    ''' <summary>
    ''' Retorna o Numero Ato do Drawback
    ''' </summary>
    ''' <value></value>
    ''' <returns>string</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NumeroAto() As String
        Get
            Return _NumeroAto
        End Get
    End Property
    ''' <summary>
    ''' Retorna o Numero do Pedido do Drawback
    ''' </summary>
    ''' <value>Retorna o Pedido</value>
    ''' <returns>String Pedido</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IdPedido() As String
        Get
            Return _IdPedido
        End Get
    End Property
#End Region
End Class
