Imports Average.RAPWeb

''' <summary>
''' Reads the prediagnostic result page for the error message, prediagnostic text, act number and
''' request id.
''' </summary>
Public Class DrawbackPrediagnostic
    Inherits BasicAction

#Region "Private Members"
    Private _ErrorMessage As String = String.Empty
    Private _Prediagnostic As String = String.Empty
    Private _NumeroAto As String = String.Empty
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

        ' When the page has no fieldset, the text of the "conteudo" element is used instead,
        ' untrimmed.
        If WebBrowser.Document.GetElementsByTagName("fieldset").Count > 0 Then
            _Prediagnostic = WebBrowser.Document.GetElementsByTagName("fieldset").Item(0).InnerText.Trim
        ElseIf Not WebBrowser.Document.GetElementById("conteudo").InnerText Is Nothing Then
            _Prediagnostic = WebBrowser.Document.GetElementById("conteudo").InnerText
        End If


        If Not WebBrowser.Document.GetElementById("identificacao").InnerText Is Nothing Then
            ' The act number is the second child of "identificacao", trimmed.
            _NumeroAto = WebBrowser.Document.GetElementById("identificacao").Children.Item(1).InnerText.Trim
        End If

        ' The request id comes from GetNodeChild, not from the page.
        _IdPedido = Me.GetNodeChild("IDPedido").InnerText

        ' Always returns True; the outcome is carried by ErrorMessage and the other properties.
        Return True
    End Function
#End Region

#Region "Properties"
    ''' <summary>
    ''' Retorna a Mensagem de Erro caso esta exista
    ''' </summary>
    ''' <value>Retorna string vazio caso sem mensagem de erro</value>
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
    Public ReadOnly Property Prediagnostic() As String
        Get
            Return _Prediagnostic
        End Get
    End Property

    ''' <summary>
    ''' Retorna o Numero de Ato da Prorrogação
    ''' </summary>
    ''' <value>Retorna string</value>
    ''' <returns>string</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NumeroAto() As String
        Get
            Return _NumeroAto
        End Get
    End Property

    Public ReadOnly Property IdPedido() As String
        Get
            Return _IdPedido
        End Get
    End Property
#End Region

End Class
