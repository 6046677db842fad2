''' <summary>
''' Provides the shared base for actions that drive a Windows Forms WebBrowser while holding the
''' message ID, message type and XML node context they work on. NavigateTo and WaitNavigate block
''' the caller and pump the message loop until the DocumentCompleted handler sets the shared
''' NavigateComplete flag. The browser must be assigned through the WebBrowser property before
''' either wait is called. Subclasses override Run and can use GetNodeChild to read child elements
''' of the assigned node.
''' </summary>
Public Class BasicAction

#Region "Controles de Navegação"

    Protected WithEvents _WebBrowser As WebBrowser
    ''' <summary>
    ''' Shared between the DocumentCompleted handler, which sets it, and the two wait loops, which
    ''' clear it and then poll it.
    ''' </summary>
    Private NavigateComplete As Boolean = False

#End Region

#Region "Contextos dos dados"

    Private _MessageID As String
    Private _MessageType As String

    Private _XmlNode As Xml.XmlNode
    Private _XmlAttributes As Xml.XmlAttributeCollection


#End Region

    Public Property XmlAttributes As Xml.XmlAttributeCollection
        Get
            Return _XmlAttributes
        End Get
        Set(value As Xml.XmlAttributeCollection)
            _XmlAttributes = value
        End Set
    End Property

    Public Property XmlNode As Xml.XmlNode
        Get
            Return _XmlNode
        End Get
        Set(value As Xml.XmlNode)
            _XmlNode = value
        End Set
    End Property

    Sub New()
        ' The number 0 is converted to the string "0", so MessageID starts as "0" rather than
        ' empty.
        MessageID = 0
        MessageType = String.Empty
        XmlAttributes = Nothing
        XmlNode = Nothing

    End Sub

    Property MessageID As String
        Get
            Return _MessageID
        End Get
        Set(value As String)
            _MessageID = value
        End Set
    End Property

    Property MessageType As String
        Get
            Return _MessageType
        End Get
        Set(value As String)
            _MessageType = value
        End Set
    End Property

    Public Property WebBrowser As WebBrowser
        Get
            Return _WebBrowser
        End Get
        Set(value As WebBrowser)
            ' Because the field is declared WithEvents, assigning it also moves the
            ' DocumentCompleted handler onto the new browser.
            _WebBrowser = value
        End Set
    End Property


    Private Sub wb_DocumentCompleted(ByVal sender As Object, ByVal e As WebBrowserDocumentCompletedEventArgs) _
               Handles _WebBrowser.DocumentCompleted
        NavigateComplete = True
    End Sub

    Protected Sub NavigateTo(URI As String)
        NavigateComplete = False
        Dim dh As DateTime = Now

        _WebBrowser.Navigate(URI)

        ' DoEvents lets the browser raise DocumentCompleted on this thread; without it the flag
        ' could never change and the loop would only end at the 60-second timeout.
        While Not NavigateComplete
            If Now > dh.AddSeconds(60) Then Throw New Average.RAPWeb.Exceptions.RAPWebWorkingException(Average.RAPWeb.Exceptions.RAPWebWorkingException.RapTypeException.NavigatetimeOut)
            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Application.DoEvents()
        End While

    End Sub

    Protected Sub WaitNavigate(Optional timeWait As Integer = 0)

        Dim dh As DateTime = Now

        ' The flag is cleared after any earlier completion, so only a document that completes
        ' after this call ends the wait.
        NavigateComplete = False

        While Not NavigateComplete
            System.Threading.Thread.Sleep(250)
            ' A timeWait of 0 or less means no limit. For example, with 5 the loop throws after
            ' about 5 seconds, checking every 250 ms.
            If timeWait > 0 And Now > dh.AddSeconds(timeWait) Then Throw New Average.RAPWeb.Exceptions.RAPWebWorkingException(Average.RAPWeb.Exceptions.RAPWebWorkingException.RapTypeException.WhaitTimeout)
            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Application.DoEvents()
        End While

    End Sub

    ''' <summary>
    ''' Scans only the direct children of XmlNode and returns the first whose Name equals elemt, or
    ''' Nothing when none matches. XmlNode must be set before this is called.
    ''' </summary>
    Public Function GetNodeChild(elemt As String) As Xml.XmlNode

        Dim tmpNode As Xml.XmlNode = Nothing

        For Each node As Xml.XmlNode In XmlNode.ChildNodes
            If node.Name = elemt Then
                tmpNode = node
                Exit For
            End If
        Next

        Return tmpNode

    End Function

    ''' <summary>
    ''' The default action does nothing and reports success; subclasses override it.
    ''' </summary>
    Public Overridable Function Run() As Boolean

        Return True

    End Function

End Class
