Imports Average.RAPWeb
Imports System.Xml

''' <summary>
''' Reads the analysis status page. It exposes the same values as DrawbackPostpone, but the page
''' positions differ, so the two classes cannot share index numbers. Dates stay at DateTime.MinValue
''' unless parsed.
''' </summary>
Public Class DrawbackStatusAnalise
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
        MyBase.Run()
        If Not WebBrowser.Document.GetElementById("Erro").InnerText Is Nothing Then
            _ErrorMessage = WebBrowser.Document.GetElementById("Erro").InnerText.Trim
        End If

        ' A page with no fieldset, such as an error page, leaves the fieldset's values unread.
        If WebBrowser.Document.GetElementsByTagName("fieldset").Count > 0 Then
            _Diagnostic = WebBrowser.Document.GetElementsByTagName("fieldset").Item(0).InnerText.Trim


            ' Positions 34, 31 and 9 are in the flat descendant list of the first fieldset and follow
            ' this page's layout. Only the first 10 characters of the expiry text are parsed.
            If Not WebBrowser.Document.GetElementsByTagName("fieldset").Item(0).All(34).InnerText Is Nothing Then
                _DataValidade = Convert.ToDateTime(WebBrowser.Document.GetElementsByTagName("fieldset").Item(0).All(34).InnerText.Substring(0, 10), Globalization.CultureInfo.GetCultureInfo("pt-BR"))
            End If
            If Not WebBrowser.Document.GetElementsByTagName("fieldset").Item(0).All(31).InnerText Is Nothing Then
                ' The registration date uses the whole text. Both dates are read as the page shows
                ' them, in the Brazilian form dd/MM/yyyy.
                _DataRegistro = Convert.ToDateTime(WebBrowser.Document.GetElementsByTagName("fieldset").Item(0).All(31).InnerText, Globalization.CultureInfo.GetCultureInfo("pt-BR"))
            End If
            If Not WebBrowser.Document.GetElementsByTagName("fieldset").Item(0).All(9).InnerText Is Nothing Then
                ' Status is kept untrimmed.
                _Status = WebBrowser.Document.GetElementsByTagName("fieldset").Item(0).All(9).InnerText
            End If
        End If

        If Not WebBrowser.Document.GetElementById("identificacao") Is Nothing AndAlso Not WebBrowser.Document.GetElementById("identificacao").InnerText Is Nothing Then
            ' The act number is taken from the second child of "identificacao", not from the
            ' fieldset as in DrawbackPostpone.
            _NumeroAto = WebBrowser.Document.GetElementById("identificacao").Children.Item(1).InnerText.Trim
        End If

        ' This action allows a missing XmlNode. In that case IdPedido is Nothing rather than an
        ' empty string.
        If Not Me.XmlNode Is Nothing Then
            _IdPedido = Me.GetNodeChild("IDPedido").InnerText
        Else
            _IdPedido = Nothing
        End If
        ' Always returns True; the values above carry the outcome.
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
