' Converts a fixed-width text file into an XML document, keeps it in XmlObject and saves it to
' XmlFile when that path is not empty. Convert reads the file line by line and chooses what to do
' from the first three characters of each line, uppercased. PED and CAP lines fill the single
' Message and its Header, and CAP also keeps a TipoAC element that is later cloned into import
' items. C and D lines are held as a pair, and each following INE, INS or INC line turns that pair
' plus its own columns into an Item in the exportation or importation body. CreateDocument
' supplies the root and its DocumentInfo stamp, and Convert appends Messages after it.
Imports System.Xml
Imports System.IO

''' <summary>
''' Holds the input and output paths for a conversion and the document built by the last successful
''' Convert call.
''' </summary>
Public Class TranslateFile
    Private _TxtFile As String

    ''' <summary>
    ''' Path of the fixed-width input; it must be set before Convert, because an empty path makes
    ''' the reader fail and the error comes back wrapped with line number 0.
    ''' </summary>
    Public Property TxtFile() As String
        Get
            Return _TxtFile
        End Get
        Set(ByVal value As String)
            _TxtFile = value
        End Set
    End Property
    Private _XmlFile As String
    ''' <summary>
    ''' When this is left empty, Convert only builds the document in memory and does not write it
    ''' out.
    ''' </summary>
    Public Property XmlFile() As String
        Get
            Return _XmlFile
        End Get
        Set(ByVal value As String)
            _XmlFile = value
        End Set
    End Property
    Private _XmlObject As XmlDocument

    ''' <summary>
    ''' Stays Nothing until a Convert call completes, and a failed call leaves the previous document
    ''' in place.
    ''' </summary>
    Public ReadOnly Property XmlObject() As XmlDocument
        Get
            Return _XmlObject
        End Get
    End Property

    ''' <summary>
    ''' Both paths start empty, and the other constructors chain here before they set their own
    ''' values.
    ''' </summary>
    Public Sub New()
        Me.TxtFile = String.Empty
        Me.XmlFile = String.Empty
    End Sub

    Public Sub New(ByVal txtFile As String)
        Me.New()
        Me.TxtFile = txtFile
    End Sub
    Public Sub New(ByVal txtFile As String, ByVal xmlFile As String)
        Me.New()
        Me.TxtFile = txtFile
        Me.XmlFile = xmlFile
    End Sub

    ''' <summary>
    ''' Builds and optionally saves the document from TxtFile and returns True. A failure surfaces
    ''' as an exception whose message carries the line number and text, with the original error
    ''' attached as the inner exception.
    ''' </summary>
    Public Function Convert() As Boolean
        'Tipo de ato, repetido nos itens de importação
        Dim fldTipoAC As XmlElement
        Dim bReturn As Boolean = True
        'Objeto de leitura
        Dim sr As StreamReader = Nothing
        'Numero da linha
        Dim numLine As Integer = 0
        'Conteúdo da leitura
        Dim line As String = String.Empty
        ' The outer Finally closes the reader both on success and when the wrapped exception
        ' propagates.
        Try
            'Peds/Cap/Ato Aduan./Mercad. do Exterior
            Dim fieldXmlAttribute As XmlAttribute
            Dim fieldsXmlElement As XmlElement
            'Registros de peds
            Dim xmlDoc As XmlDocument
            Dim nodeRoot As XmlElement
            Dim nodeMessages As XmlElement
            Dim nodeMessage As XmlElement
            Dim nodeHeader As XmlElement
            Dim nodeBodyExportation As XmlElement
            Dim nodeBodyImportation As XmlElement
            Try
                'Inicio da criação do XML
                ' All nodes must be created from this document, because a node can only be
                ' appended to the document that created it.
                xmlDoc = Me.CreateDocument("Drawback", "Input")

                ' The root already holds DocumentInfo, so Messages ends up after it.
                nodeRoot = xmlDoc.DocumentElement
                nodeMessages = xmlDoc.CreateElement("Messages")
                ' One Message element serves the whole file. A later PED line appends Id and Type
                ' again, and the attribute collection replaces an existing attribute that has the
                ' same name.
                nodeMessage = xmlDoc.CreateElement("Message")
                ' The header and both bodies are filled during the loop and attached to the
                ' Message only after the last line, in the order Header, BodyExportation,
                ' BodyImportation.
                nodeHeader = xmlDoc.CreateElement("Header")
                nodeBodyExportation = xmlDoc.CreateElement("BodyExportation")
                nodeBodyImportation = xmlDoc.CreateElement("BodyImportation")

                'Objeto para leitura do arquivo texto
                sr = New StreamReader(Me.TxtFile, System.Text.Encoding.GetEncoding(28591))

                'Billing_Mercados do Exterior
                Dim _ListCME_DME As ArrayList = New ArrayList(2)
                'Campos referentes ao pedido.
                Dim _IDPedido As String = String.Empty
                Dim _IdAto As String = String.Empty
                Dim _StatusPedido As String = String.Empty
                'Inicio da leitura do TXT
                While sr.Peek() <> -1
                    'le linha por linha do TXT
                    numLine += 1
                    line = sr.ReadLine()
                    With line
                        ' A line shorter than three characters makes Substring throw, and lines
                        ' with an unlisted prefix are skipped without any output.
                        Select Case line.ToUpper().Substring(0, 3)
                            Case "PED"
                                fieldXmlAttribute = xmlDoc.CreateAttribute("Id")
                                fieldXmlAttribute.InnerText = "1"
                                nodeMessage.Attributes.Append(fieldXmlAttribute)
                                fieldXmlAttribute = xmlDoc.CreateAttribute("Type")
                                ' The one-letter type sits at index 27; a letter not listed here
                                ' leaves the Type attribute with empty text, and it is still
                                ' appended.
                                Select Case line.ToUpper().Substring(27, 1)
                                    Case "I"
                                        fieldXmlAttribute.InnerText = "Insert"
                                    Case "A"
                                        fieldXmlAttribute.InnerText = "Update"
                                    Case "P"
                                        fieldXmlAttribute.InnerText = "Postpone"
                                    Case "C"
                                        fieldXmlAttribute.InnerText = "Consult"
                                    Case "S"
                                        fieldXmlAttribute.InnerText = "StatusReturn"
                                End Select
                                nodeMessage.Attributes.Append(fieldXmlAttribute)
                                'captura o idpedido e id do ato.
                                _IDPedido = line.ToUpper().Substring(3, 13).Trim()
                                _IdAto = line.ToUpper().Substring(16, 11).Trim()
                                'Geração do XML
                                fieldsXmlElement = xmlDoc.CreateElement("IDPedido")
                                fieldsXmlElement.InnerText = _IDPedido
                                nodeHeader.AppendChild(fieldsXmlElement)
                                fieldsXmlElement = xmlDoc.CreateElement("IDAto")
                                fieldsXmlElement.InnerText = _IdAto
                                nodeHeader.AppendChild(fieldsXmlElement)
                                'quando o mesmo for cancelado, capturo o status para adicionar em notas futuras
                                _StatusPedido = line.ToUpper().Substring(28, 1)
                            ' A CAP line relies on the PED line before it, because it writes the
                            ' status captured there into the header.
                            Case "CAP"
                                'GERACAO DOS NODES DO BODY
                                fieldsXmlElement = xmlDoc.CreateElement("StatusPedido")
                                fieldsXmlElement.InnerText = _StatusPedido
                                nodeHeader.AppendChild(fieldsXmlElement)
                                'Cnpj_numeroEstabelecimento_digitoDeControle
                                fieldsXmlElement = xmlDoc.CreateElement("Cnpj")
                                ' The 14 digits at indices 3-16 are split 8/4/2, so
                                ' "12345678000195" becomes "12345678/0001-95".
                                fieldsXmlElement.InnerText = String.Format("{0}/{1}-{2}", _
                                                                            line.ToUpper().Substring(3, 8), _
                                                                            line.ToUpper().Substring(11, 4), _
                                                                            line.ToUpper().Substring(15, 2))
                                nodeHeader.AppendChild(fieldsXmlElement)
                                'Modalidade
                                fieldsXmlElement = xmlDoc.CreateElement("Modalidade")
                                fieldsXmlElement.InnerText = line.ToUpper().Substring(17, 1)
                                nodeHeader.AppendChild(fieldsXmlElement)
                                'BemCapital
                                fieldsXmlElement = xmlDoc.CreateElement("BemCapital")
                                fieldsXmlElement.InnerText = line.ToUpper().Substring(18, 1)
                                nodeHeader.AppendChild(fieldsXmlElement)
                                'TipoAC
                                fieldsXmlElement = xmlDoc.CreateElement("TipoAC")
                                ' ToInt16 removes leading zeros, so "05" is written as "5";
                                ' non-numeric text throws.
                                fieldsXmlElement.InnerText = System.Convert.ToInt16(line.ToUpper().Substring(19, 2))
                                nodeHeader.AppendChild(fieldsXmlElement)
                                'para mercados do exterior, adiciono o tipo de ato
                                fldTipoAC = xmlDoc.CreateElement("TipoAC")
                                fldTipoAC.InnerText = System.Convert.ToInt16(line.ToUpper().Substring(19, 2))
                                'Frete
                                fieldsXmlElement = xmlDoc.CreateElement("Frete")
                                ' Money fields hold 11 integer digits and 2 decimals joined with a
                                ' comma: "00000001234" and "56" give "1234,56"; only the integer
                                ' part loses its leading zeros.
                                fieldsXmlElement.InnerText = String.Format("{0},{1}", _
                                                                        System.Convert.ToInt64(line.ToUpper().Substring(21, 11)), _
                                                                        line.ToUpper().Substring(32, 2))
                                nodeHeader.AppendChild(fieldsXmlElement)
                                'Seguro
                                fieldsXmlElement = xmlDoc.CreateElement("Seguro")
                                fieldsXmlElement.InnerText = String.Format("{0},{1}", _
                                                                            System.Convert.ToInt64(line.ToUpper().Substring(34, 11)), _
                                                                            line.ToUpper().Substring(45, 2))
                                nodeHeader.AppendChild(fieldsXmlElement)
                                'SubProdutoResíduo
                                fieldsXmlElement = xmlDoc.CreateElement("SubProdutoResiduo")
                                ' These columns reach index 339, so a CAP line must be at least
                                ' 340 characters long or Substring throws.
                                fieldsXmlElement.InnerText = String.Format("{0},{1}", _
                                                                            System.Convert.ToInt64(line.ToUpper().Substring(327, 11)), _
                                                                            line.ToUpper().Substring(338, 2))
                                nodeHeader.AppendChild(fieldsXmlElement)
                                'Cnpj Exportador
                                Dim CnpjExportador As XmlElement
                                Dim cnpj As String
                                CnpjExportador = xmlDoc.CreateElement("CnpjExportador")
                                ' Twenty 14-character slots start at index 47: slot col begins at
                                ' 47+14*col, so the last slot covers 313-326, just before
                                ' SubProdutoResiduo. Blank slots are skipped, a CnpjExportador
                                ' element with no children is still appended, and a non-blank slot
                                ' that trims to fewer than 14 characters throws.
                                For col As Integer = 0 To 19
                                    cnpj = line.ToUpper().Substring(47 + (14 * col), 14)
                                    If cnpj.Trim().Length > 0 Then
                                        fieldsXmlElement = xmlDoc.CreateElement("Cnpj")
                                        fieldsXmlElement.InnerText = String.Format("{0}/{1}-{2}", _
                                                                                cnpj.Trim().Substring(0, 8), _
                                                                                cnpj.Trim().Substring(8, 4), _
                                                                                cnpj.Trim().Substring(12, 2))
                                        CnpjExportador.AppendChild(fieldsXmlElement)
                                    End If
                                Next
                                nodeHeader.AppendChild(CnpjExportador)
                            ' A C line starts a new pair by clearing the buffer, so only the
                            ' latest C/D pair is used.
                            Case "CNE"
                                _ListCME_DME.Clear()
                                _ListCME_DME.Add(line)
                            Case "DNE"
                                _ListCME_DME.Add(line)
                            ' The buffer is not cleared here, so several INE lines after one C/D
                            ' pair each produce an Item from that same pair.
                            Case "INE"
                                Dim itemBodyExportation As XmlElement
                                'Geração do XML
                                'Id ATO
                                itemBodyExportation = xmlDoc.CreateElement("Item")
                                fieldsXmlElement = xmlDoc.CreateElement("IDAto")
                                fieldsXmlElement.InnerText = _IdAto
                                itemBodyExportation.AppendChild(fieldsXmlElement)
                                'Status Pedido
                                fieldsXmlElement = xmlDoc.CreateElement("StatusPedido")
                                fieldsXmlElement.InnerText = _StatusPedido
                                itemBodyExportation.AppendChild(fieldsXmlElement)
                                'mercado do exterior - Id
                                fieldsXmlElement = xmlDoc.CreateElement("ID")
                                ' The id sits at indices 12-14 and loses leading zeros through
                                ' ToInt32, so "007" becomes "7".
                                fieldsXmlElement.InnerText = System.Convert.ToInt32(_ListCME_DME(0).ToString().ToUpper().Substring(12, 3).Trim())
                                itemBodyExportation.AppendChild(fieldsXmlElement)
                                'mercado do exterior - Operation
                                fieldsXmlElement = xmlDoc.CreateElement("Operation")
                                ' The operation letter at index 11 lies between the NCM (3-10) and
                                ' the id; any other letter leaves Operation empty.
                                Select Case _ListCME_DME(0).ToString().ToUpper().Substring(11, 1).Trim().ToUpper()
                                    Case "I"
                                        fieldsXmlElement.InnerText = "Insert"
                                    Case "A"
                                        fieldsXmlElement.InnerText = "Update"
                                    Case "E"
                                        fieldsXmlElement.InnerText = "Delete"
                                End Select
                                itemBodyExportation.AppendChild(fieldsXmlElement)
                                'mercado do exterior - NCM
                                fieldsXmlElement = xmlDoc.CreateElement("NCM")
                                fieldsXmlElement.InnerText = _ListCME_DME(0).ToString().ToUpper().Substring(3, 8).Trim()
                                itemBodyExportation.AppendChild(fieldsXmlElement)
                                'mercado do exterior - DescricaoNCM
                                fieldsXmlElement = xmlDoc.CreateElement("DescricaoNCM")
                                ' This needs a D line already buffered at index 1 and at least 753
                                ' characters long; otherwise the indexing or Substring throws.
                                fieldsXmlElement.InnerText = _ListCME_DME(1).ToString().ToUpper().Substring(3, 750).Trim()
                                itemBodyExportation.AppendChild(fieldsXmlElement)
                                'mercado do exterior - qtdeNCM
                                fieldsXmlElement = xmlDoc.CreateElement("QtdeNCM")
                                ' The quantity has 9 integer digits and 5 decimals: "000000012"
                                ' and "50000" give "12,50000".
                                fieldsXmlElement.InnerText = String.Format("{0},{1}", _
                                                                            System.Convert.ToInt64(line.ToUpper().Substring(3, 9)), _
                                                                            line.ToUpper().Substring(12, 5))
                                itemBodyExportation.AppendChild(fieldsXmlElement)
                                'mercado do exterior - ValorLocal
                                fieldsXmlElement = xmlDoc.CreateElement("ValorLocal")
                                fieldsXmlElement.InnerText = String.Format("{0},{1}", _
                                                                            System.Convert.ToInt64(line.ToUpper().Substring(17, 11)), _
                                                                            line.ToUpper().Substring(28, 2))
                                itemBodyExportation.AppendChild(fieldsXmlElement)
                                'mercado do exterior - PercentAgente
                                fieldsXmlElement = xmlDoc.CreateElement("PercentAgente")
                                ' The percentage has 3 integer digits and 2 decimals: "012" and
                                ' "50" give "12,50".
                                fieldsXmlElement.InnerText = String.Format("{0},{1}", _
                                                                            System.Convert.ToInt64(line.ToUpper().Substring(30, 3)), _
                                                                            line.ToUpper().Substring(33, 2))
                                itemBodyExportation.AppendChild(fieldsXmlElement)
                                'mercado do exterior - ValorSCobertura
                                fieldsXmlElement = xmlDoc.CreateElement("ValorSCobertura")
                                fieldsXmlElement.InnerText = String.Format("{0},{1}", _
                                                                            System.Convert.ToInt64(line.ToUpper().Substring(35, 11)), _
                                                                            line.ToUpper().Substring(46, 2))
                                itemBodyExportation.AppendChild(fieldsXmlElement)
                                ' Items are appended in the order their INE lines appear.
                                nodeBodyExportation.AppendChild(itemBodyExportation)
                            ' These share the buffer with CNE, so a CNS or CNI line replaces any
                            ' pending exportation pair.
                            Case "CNS", "CNI"
                                _ListCME_DME.Clear()
                                _ListCME_DME.Add(line)
                            Case "DNS", "DNI"
                                _ListCME_DME.Add(line)
                            ' Import items repeat the exportation fields except ValorSCobertura,
                            ' and they add Cobertura, Residuo and a TipoAC copy; INS and INC
                            ' differ only in Cobertura.
                            Case "INS", "INC"
                                Dim itemBodyImportation As XmlElement
                                'Geração do XML
                                'Id ATO
                                itemBodyImportation = xmlDoc.CreateElement("Item")
                                fieldsXmlElement = xmlDoc.CreateElement("IDAto")
                                fieldsXmlElement.InnerText = _IdAto
                                itemBodyImportation.AppendChild(fieldsXmlElement)
                                'Status Pedido
                                fieldsXmlElement = xmlDoc.CreateElement("StatusPedido")
                                fieldsXmlElement.InnerText = _StatusPedido
                                itemBodyImportation.AppendChild(fieldsXmlElement)
                                'mercado do exterior - Id
                                fieldsXmlElement = xmlDoc.CreateElement("ID")
                                fieldsXmlElement.InnerText = System.Convert.ToInt32(_ListCME_DME(0).ToString().ToUpper().Substring(12, 3).Trim())
                                itemBodyImportation.AppendChild(fieldsXmlElement)
                                'mercado do exterior - Operation
                                fieldsXmlElement = xmlDoc.CreateElement("Operation")
                                Select Case _ListCME_DME(0).ToString().ToUpper().Substring(11, 1).Trim().ToUpper()
                                    Case "I"
                                        fieldsXmlElement.InnerText = "Insert"
                                    Case "A"
                                        fieldsXmlElement.InnerText = "Update"
                                    Case "E"
                                        fieldsXmlElement.InnerText = "Delete"
                                End Select
                                itemBodyImportation.AppendChild(fieldsXmlElement)
                                'mercado do exterior - NCM
                                fieldsXmlElement = xmlDoc.CreateElement("NCM")
                                fieldsXmlElement.InnerText = _ListCME_DME(0).ToString().ToUpper().Substring(3, 8).Trim()
                                itemBodyImportation.AppendChild(fieldsXmlElement)
                                'mercado Interno/ Submercado Interno - Cobertura
                                fieldsXmlElement = xmlDoc.CreateElement("Cobertura")
                                ' The prefix is read again because both INS and INC arrive in this
                                ' shared branch.
                                If line.ToUpper().Substring(0, 3) = "INS" Then
                                    fieldsXmlElement.InnerText = "semcobertura"
                                Else
                                    fieldsXmlElement.InnerText = "comcobertura"
                                End If
                                itemBodyImportation.AppendChild(fieldsXmlElement)
                                'Mercado do Exterior - DescricaoNCM
                                fieldsXmlElement = xmlDoc.CreateElement("DescricaoNCM")
                                fieldsXmlElement.InnerText = _ListCME_DME(1).ToString().ToUpper().Substring(3, 750).Trim()
                                itemBodyImportation.AppendChild(fieldsXmlElement)
                                'Mercado do Exterior - qtdeNCM
                                fieldsXmlElement = xmlDoc.CreateElement("QtdeNCM")
                                fieldsXmlElement.InnerText = String.Format("{0},{1}", _
                                                                            System.Convert.ToInt64(line.ToUpper().Substring(3, 9)), _
                                                                            line.ToUpper().Substring(12, 5))
                                itemBodyImportation.AppendChild(fieldsXmlElement)
                                'Mercado do Exterior - ValorLocal
                                fieldsXmlElement = xmlDoc.CreateElement("ValorLocal")
                                fieldsXmlElement.InnerText = String.Format("{0},{1}", _
                                                                            System.Convert.ToInt64(line.ToUpper().Substring(17, 11)), _
                                                                            line.ToUpper().Substring(28, 2))
                                itemBodyImportation.AppendChild(fieldsXmlElement)
                                'Mercado do Exterior - PercentAgente
                                fieldsXmlElement = xmlDoc.CreateElement("PercentAgente")
                                fieldsXmlElement.InnerText = String.Format("{0},{1}", _
                                                                            System.Convert.ToInt64(line.ToUpper().Substring(30, 3)), _
                                                                            line.ToUpper().Substring(33, 2))
                                itemBodyImportation.AppendChild(fieldsXmlElement)
                                'mercado do exterior - residuo
                                fieldsXmlElement = xmlDoc.CreateElement("Residuo")
                                ' Residuo is "sim" when the integer and decimal parts of the
                                ' PercentAgente columns add up to more than zero: "000" and "25"
                                ' give 25, so "sim"; "000" and "00" give "nao".
                                fieldsXmlElement.InnerText = IIf(System.Convert.ToInt64(line.ToUpper().Substring(30, 3)) + _
                                                                        System.Convert.ToInt64(line.ToUpper().Substring(33, 2)) > 0, "sim", "nao")
                                itemBodyImportation.AppendChild(fieldsXmlElement)
                                'Mercado do Exterior - TipoAC
                                fieldsXmlElement = CType(fldTipoAC.Clone(), XmlElement)
                                itemBodyImportation.AppendChild(fieldsXmlElement)
                                nodeBodyImportation.AppendChild(itemBodyImportation)
                        End Select
                    End With
                End While

                'crio o codigo do node messages
                nodeMessage.AppendChild(nodeHeader)
                nodeMessage.AppendChild(nodeBodyExportation)
                nodeMessage.AppendChild(nodeBodyImportation)
                nodeMessages.AppendChild(nodeMessage)
                nodeRoot.AppendChild(nodeMessages)
                ' XmlObject is assigned only at this point, so it never exposes a partly built
                ' document.
                Me._XmlObject = xmlDoc
                If XmlFile <> String.Empty Then _XmlObject.Save(XmlFile)
            Catch ex As Exception
                ' The message puts "Linha Numero", "Informação Lida" and "Erro" on separate lines.
                bReturn = False
                Throw New Exception( _
                    String.Format("Linha Numero:{0}{1}Informação Lida:{2}{3}Erro:{4}", numLine, vbCrLf, line, vbCrLf, ex.Message), ex)
            End Try
        Finally
            ' The reader is Nothing when the failure happened before it was opened.
            If Not sr Is Nothing Then sr.Close()
        End Try
        Return bReturn
    End Function

#Region "Criação do Documento"
    ''' <summary>
    ''' Creates a RAPWeb root with Service and TypeAction attributes and a DocumentInfo child
    ''' holding the local date and the 24-hour time. Convert passes "Drawback" and "Input" and then
    ''' builds on the returned document.
    ''' </summary>
    Public Function CreateDocument(ByVal serviceName As String, ByVal typeAction As String) As XmlDocument
        Dim xDoc As New XmlDocument
        Dim xRoot As XmlElement
        Dim xDocInfo As XmlElement
        Dim xElement As XmlElement
        Dim attServiceName As XmlAttribute
        Dim attTypeAction As XmlAttribute

        xDoc.LoadXml("<RAPWeb/>")
        xRoot = xDoc.DocumentElement
        attServiceName = xDoc.CreateAttribute("Service")
        attTypeAction = xDoc.CreateAttribute("TypeAction")
        attServiceName.InnerText = serviceName
        attTypeAction.InnerText = typeAction
        xRoot.Attributes.Append(attServiceName)
        xRoot.Attributes.Append(attTypeAction)

        xDocInfo = xDoc.CreateElement("DocumentInfo")
        xElement = xDoc.CreateElement("Date")
        xElement.InnerText = Now.ToString("yyyy-MM-dd")
        xDocInfo.AppendChild(xElement)
        xElement = xDoc.CreateElement("Time")
        xElement.InnerText = Now.ToString("HH:mm:ss")
        xDocInfo.AppendChild(xElement)

        xRoot.AppendChild(xDocInfo)
        Return xDoc
    End Function
#End Region

End Class
