' Writes the messages of an XmlDocument to a fixed-width text file. Convert walks the children of
' the first Messages element, reads the Type attribute to choose a three-letter prefix and which
' child elements to read, and writes four lines for each message: a padded record, the
' description, the warning, and a "####eof#####" separator. The writer opens before anything is
' checked, so the target file is replaced even when nothing is written.
Imports System.Text
Imports System.IO
Imports System.Xml

Public Class TranslateXMLtoTxt

    Private _TxtFile As String
    Public Property TxtFile() As String
        Get
            Return _TxtFile
        End Get
        Set(ByVal value As String)
            _TxtFile = value
        End Set
    End Property

    Private _XmlObject As XmlDocument
    ''' <summary>
    ''' Source document for Convert; it must contain a Messages element for any output to be
    ''' produced.
    ''' </summary>
    Public Property XmlObject() As XmlDocument
        Get
            Return _XmlObject
        End Get
        Set(ByVal value As XmlDocument)
            _XmlObject = value
        End Set
    End Property

    Public Sub New()
        Me.TxtFile = String.Empty
        Me.XmlObject = Nothing
    End Sub

    Public Sub New(ByVal txtFile As String, ByVal xmlDoc As XmlDocument)
        Me.New()
        Me.TxtFile = txtFile
        Me.XmlObject = xmlDoc
    End Sub

    ''' <summary>
    ''' Passing erro as True, or leaving XmlObject as Nothing, leaves an empty file; whenever the
    ''' function returns normally, it returns True.
    ''' </summary>
    Public Function Convert(Optional ByVal erro As Boolean = False) As Boolean
        Dim bReturn As Boolean = True
        Dim sw As StreamWriter = New StreamWriter(Me.TxtFile, False, _
                        System.Text.Encoding.GetEncoding("iso-8859-1"))
        ' The writer is closed even when reading a message throws, so what was written is kept.
        Try
            Dim xmlDoc As XmlDocument = Me.XmlObject
            If Not xmlDoc Is Nothing And Not erro Then
                Dim nodeResponse As XmlNode
                Dim idPedido, idAto, dateReg, dateVal, descricao, status, strAdd, warning As String

                ' Non-comment children of the first Messages element are treated as messages. A
                ' document with no Messages element makes the indexing return Nothing, and the
                ' loop then throws.
                For Each nodeResponse In xmlDoc.DocumentElement.GetElementsByTagName("Messages")(0)
                    If Not nodeResponse.NodeType = XmlNodeType.Comment Then
                        Dim attID As String = String.Empty
                        Dim attType As String = String.Empty
                        For Each att As XmlAttribute In nodeResponse.Attributes()
                            Select Case att.Name
                                Case "Id" : attID = att.Value
                                Case "Type" : attType = att.Value
                            End Select
                        Next
                        idPedido = String.Empty
                        idAto = String.Empty
                        status = String.Empty
                        descricao = String.Empty
                        dateReg = String.Empty
                        dateVal = String.Empty
                        warning = String.Empty
                        strAdd = String.Empty

                        Dim sbText As StringBuilder = New StringBuilder(String.Empty)
                        ' The Type value is compared in lowercase. An unlisted type leaves strAdd
                        ' empty, and the three-character Append below then throws.
                        Select Case attType.ToLower()
                            Case "prediagnostic"
                                strAdd = "PRE"
                                ' Warning is the only optional child; a missing IDPedido, IDAto,
                                ' Description or Status makes InnerText throw.
                                idPedido = nodeResponse("IDPedido").InnerText()
                                idAto = nodeResponse("IDAto").InnerText()
                                descricao = nodeResponse("Description").InnerText()
                                If Not nodeResponse("Warning") Is Nothing Then
                                    warning = nodeResponse("Warning").InnerText()
                                End If
                            Case "complete"
                                strAdd = "CPL"
                                idPedido = nodeResponse("IDPedido").InnerText()
                                idAto = nodeResponse("IDAto").InnerText()
                                descricao = nodeResponse("Description").InnerText()
                                status = nodeResponse("Status").InnerText()
                                If Not nodeResponse("Warning") Is Nothing Then
                                    warning = nodeResponse("Warning").InnerText()
                                End If
                                ' Dates are parsed with the current culture and rewritten as
                                ' eight-digit yyyyMMdd.
                                dateReg = System.Convert.ToDateTime(nodeResponse("DateRegistry").InnerText()).ToString("yyyyMMdd")
                                dateVal = System.Convert.ToDateTime(nodeResponse("DateValidity").InnerText()).ToString("yyyyMMdd")
                            Case "postpone"
                                strAdd = "PST"
                                idPedido = nodeResponse("IDPedido").InnerText()
                                idAto = nodeResponse("IDAto").InnerText()
                                descricao = nodeResponse("Description").InnerText()
                                status = nodeResponse("Status").InnerText()
                                If Not nodeResponse("Warning") Is Nothing Then
                                    warning = nodeResponse("Warning").InnerText()
                                End If
                                dateReg = System.Convert.ToDateTime(nodeResponse("DateRegistry").InnerText()).ToString("yyyyMMdd")
                                dateVal = System.Convert.ToDateTime(nodeResponse("DateValidity").InnerText()).ToString("yyyyMMdd")
                            Case "statusreturn"
                                strAdd = "STS"
                                idPedido = nodeResponse("IDPedido").InnerText()
                                idAto = nodeResponse("IDAto").InnerText()
                                descricao = nodeResponse("Description").InnerText()
                                status = nodeResponse("Status").InnerText()
                                If Not nodeResponse("Warning") Is Nothing Then
                                    warning = nodeResponse("Warning").InnerText()
                                End If
                                dateReg = System.Convert.ToDateTime(nodeResponse("DateRegistry").InnerText()).ToString("yyyyMMdd")
                                dateVal = System.Convert.ToDateTime(nodeResponse("DateValidity").InnerText()).ToString("yyyyMMdd")
                        End Select

                        ' Each value is padded with spaces and then cut to its width, so the
                        ' record is 3+13+11+8+8+50 = 93 characters; an "ABC" act id becomes "ABC"
                        ' plus 8 spaces, and longer values are truncated.
                        sbText.Append(strAdd, 0, 3)
                        sbText.Append(idPedido & Space(13), 0, 13)
                        sbText.Append(idAto & Space(11), 0, 11)
                        sbText.Append(dateReg & Space(8), 0, 8)
                        sbText.Append(dateVal & Space(8), 0, 8)
                        sbText.Append(status & Space(50), 0, 50)
                        sw.WriteLine(sbText.ToString)
                        ' CRLF pairs become "|" and bare LFs are removed, so "a\r\nb" is written
                        ' as "a|b" and each text fits on one line.
                        descricao = descricao.Replace(vbLf, String.Empty)
                        descricao = descricao.Replace(vbCr, "|")
                        warning = warning.Replace(vbLf, String.Empty)
                        warning = warning.Replace(vbCr, "|")
                        sw.WriteLine(descricao)
                        sw.WriteLine(warning)
                        sw.WriteLine("####eof#####")
                    End If
                Next
            End If
        Finally
            ' Closing flushes the writer, so messages written before an exception are kept.
            sw.Close()
        End Try
        Return bReturn
    End Function

End Class
