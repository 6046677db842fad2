' Builds a Workflow object graph from the XML script held in ScriptRapt, which must be set before
' CreateWorkflow is called. CreateWorkflow walks the children of the root's "Workflow" element,
' handing "Startup" to LoadStepFlow and each child of "Messages" to LoadStepMessage. Both of these
' turn "Stepflow" elements into Stepflow objects. Each non-comment child of a Stepflow goes
' through GetActionElement, which picks an element class by tag name and fills it with the
' matching Set routine. SetLoop and SetIf call back into GetActionElement for their own children,
' so nesting can go to any depth.
Imports Average.RAPWeb.Elements

Friend Class WorkflowBuilder
    Private _ScriptRapt As System.Xml.XmlDocument
    Public Property ScriptRapt() As System.Xml.XmlDocument
        Get
            Return Me._ScriptRapt
        End Get
        Set(ByVal value As System.Xml.XmlDocument)
            Me._ScriptRapt = value
        End Set
    End Property

    Public Function CreateWorkflow() As Workflow
        Dim WkFlow = New Workflow
        ' The XmlNode string indexer returns the first child element named "Workflow". If
        ' ScriptRapt or that element is missing, the loop fails with a NullReferenceException
        ' instead of returning an empty Workflow.
        For Each node As System.Xml.XmlNode In Me.ScriptRapt.DocumentElement("Workflow").ChildNodes
            ' Tag names are compared case-sensitively, and children other than "Startup" and
            ' "Messages" are ignored.
            Select Case node.Name
                Case "Startup"
                    LoadStepFlow(node, WkFlow)
                Case "Messages"
                    Dim msg As Message
                    ' Each child of "Messages" gets its own new Message, so one script can define
                    ' several message handlers, each with its own Stepflow list.
                    For Each MsNode As System.Xml.XmlNode In node.ChildNodes
                        msg = New Message
                        If (MsNode.NodeType <> Xml.XmlNodeType.Comment) Then LoadStepMessage(MsNode, msg)
                        WkFlow.MessagesList.Add(msg)
                    Next
            End Select
        Next
        Return WkFlow

    End Function
    ''' <summary>
    ''' Only direct "Stepflow" children of the Startup node are read, and each is appended to
    ''' StartupList in document order.
    ''' </summary>
    Private Sub LoadStepFlow(ByVal NodeMs As System.Xml.XmlNode, ByRef Wk As Workflow)
        If (NodeMs.NodeType = Xml.XmlNodeType.Comment) Then Exit Sub
        For Each StNode As System.Xml.XmlNode In NodeMs.ChildNodes
            If (StNode.Name = "Stepflow") Then
                Dim msStep As New Stepflow
                SetAttributesStepflow(msStep, StNode)
                For Each SBNode As System.Xml.XmlNode In StNode.ChildNodes
                    If (SBNode.NodeType <> Xml.XmlNodeType.Comment) Then msStep.ElementsList.Add(GetActionElement(SBNode))
                Next
                Wk.StartupList.Add(msStep)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Mirrors LoadStepFlow but also reads the message's "Type" attribute, and collects its
    ''' Stepflows into the Message instead of the Workflow.
    ''' </summary>
    Private Sub LoadStepMessage(ByVal NodeMs As System.Xml.XmlNode, ByRef Ms As Message)
        For Each att As System.Xml.XmlAttribute In NodeMs.Attributes
            If (att.Name = "Type") Then
                Ms.TypeMessage = att.Value
            End If
        Next
        For Each StNode As System.Xml.XmlNode In NodeMs.ChildNodes
            If (StNode.Name = "Stepflow") Then
                Dim msStep As New Stepflow
                SetAttributesStepflow(msStep, StNode)
                For Each SBNode As System.Xml.XmlNode In StNode.ChildNodes
                    If (SBNode.NodeType <> Xml.XmlNodeType.Comment) Then msStep.ElementsList.Add(GetActionElement(SBNode))
                Next
                Ms.StepflowList.Add(msStep)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Maps a tag name to a new element object, and each Set routine copies that tag's attributes
    ''' into it. Any other name, including whitespace or text nodes, leaves Elm as Nothing. Callers
    ''' add this result to their lists as is, so a "#text" child produces a Nothing entry.
    ''' </summary>
    Private Function GetActionElement(ByVal NodeSt As System.Xml.XmlNode) As ElementBase
        Dim Elm As ElementBase = Nothing
        Select Case NodeSt.Name
            Case "URI"
                Dim objUri = New URI
                SetURI(objUri, NodeSt)
                Elm = objUri
            Case "Field"
                Dim objField = New Field
                SetField(objField, NodeSt)
                Elm = objField
            Case "Loop"
                Dim objLoop = New [Loop]
                SetLoop(objLoop, NodeSt)
                Elm = objLoop
            Case "Action"
                Dim objAction = New Action
                SetAction(objAction, NodeSt)
                Elm = objAction
            Case "Link"
                Dim objLink = New Link
                SetLink(objLink, NodeSt)
                Elm = objLink
            Case "RAPCmd"
                Dim objRapc = New RAPCmd
                SetRAPCmd(objRapc, NodeSt)
                Elm = objRapc
            Case "ExecutionList"
                Dim objExLst = New ExecutionList
                SetExLst(objExLst, NodeSt)
                Elm = objExLst
            Case "IfCondition"
                Dim objIf = New IfCondition
                SetIf(objIf, NodeSt)
                Elm = objIf

            Case "Operation"
                Dim objOperation = New Operation
                SetOperation(objOperation, NodeSt)
                Elm = objOperation
        End Select
        Return Elm

    End Function
    ''' <summary>
    ''' Convert.ToInt32 throws a FormatException on a non-numeric value such as "x". It also throws
    ''' an OverflowException past Int32 range, and this stops the whole CreateWorkflow call.
    ''' </summary>
    Private Sub SetExLst(ByVal ExLst As ExecutionList, ByVal node As System.Xml.XmlNode)
        For Each att As System.Xml.XmlAttribute In node.Attributes
            Select Case att.Name
                Case "ListIndex"
                    ExLst.ListIndex = Convert.ToInt32(att.Value)
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Attribute names are matched case-sensitively, but the Type value is lower-cased first. For
    ''' example, "WaitUserAction" and "waituseraction" both select WaitUserAction. An unrecognised
    ''' Type leaves TypeStepFlow at whatever the Stepflow constructor set.
    ''' </summary>
    Private Sub SetAttributesStepflow(ByRef sFlow As Stepflow, ByVal node As System.Xml.XmlNode)
        For Each att As System.Xml.XmlAttribute In node.Attributes
            Select Case att.Name

                Case "Type"
                    Select Case att.Value.ToLower
                        Case "execute"
                            sFlow.TypeStepFlow = Stepflow.TypesStepflow.Execute
                        Case "loop"
                            sFlow.TypeStepFlow = Stepflow.TypesStepflow.Loop
                        Case "waituseraction"
                            sFlow.TypeStepFlow = Stepflow.TypesStepflow.WaitUserAction
                        Case "operationset"
                            sFlow.TypeStepFlow = Stepflow.TypesStepflow.OperationSet
                    End Select

                Case "ElementGroup"
                    sFlow.ElementGroup = att.Value
                Case "ElementLoop"
                    sFlow.ElementLoop = att.Value
            End Select
        Next
    End Sub
    ''' <summary>
    ''' InnerText is captured only while handling the "InnerAction" attribute, so a URI element
    ''' without that attribute keeps no text even if it has some.
    ''' </summary>
    Private Sub SetURI(ByRef UriObj As URI, ByVal node As System.Xml.XmlNode)
        Dim var As String
        For Each att As System.Xml.XmlAttribute In node.Attributes
            Select Case att.Name
                Case "InnerAction"
                    Select Case att.Value.ToLower
                        Case "navigate"
                            UriObj.InnerAction = URI.InnerActionTypes.Navigate
                        Case "checkdestination"
                            UriObj.InnerAction = URI.InnerActionTypes.CheckDestination
                    End Select
                    UriObj.InnerText = node.InnerText
                Case "ParameterElements"
                    ' A value of "name|city" adds two entries, "name" and "city", in that order.
                    ' Entries are appended, so a repeated attribute cannot reset the list.
                    For Each var In att.Value.Split("|"c)
                        UriObj.ParameterElements.Add(var)
                    Next
            End Select
        Next
    End Sub
    ''' <summary>
    ''' The ActionType value is compared after lower-casing. The node's text is stored only when an
    ''' ActionType attribute is present.
    ''' </summary>
    Private Sub SetRAPCmd(ByRef Obj As RAPCmd, ByVal node As System.Xml.XmlNode)
        For Each att As System.Xml.XmlAttribute In node.Attributes
            Select Case att.Name
                Case "ActionType"
                    Select Case att.Value.ToLower
                        Case "exitrap"
                            Obj.ActionType = RAPCmd.ActionTypes.ExitRAP
                        Case "breakpoint"
                            Obj.ActionType = RAPCmd.ActionTypes.Breakpoint
                        Case "breakpointfalse"
                            Obj.ActionType = RAPCmd.ActionTypes.Breakpoint
                    End Select
                    Obj.InnerText = node.InnerText
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Required becomes True only for "true" in any letter case. Any other value, such as "yes" or
    ''' "1", sets it to False, and a missing attribute leaves the default.
    ''' </summary>
    Private Sub SetField(ByRef FieldObj As Field, ByVal node As System.Xml.XmlNode)
        For Each att As System.Xml.XmlAttribute In node.Attributes
            Select Case att.Name
                Case "Object"
                    FieldObj.[Object] = att.Value
                Case "Element"
                    FieldObj.Element = att.Value
                Case "Invoke"
                    FieldObj.Invoke = att.Value
                Case "Value"
                    FieldObj.Value = att.Value
                Case "Required"
                    If att.Value.ToLower = "true" Then
                        FieldObj.Required = True
                    Else
                        FieldObj.Required = False
                    End If
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Unlike SetURI, the InnerAction value is compared case-sensitively, and only
    ''' "CheckDestination" is recognised. Other values leave InnerAction unchanged but still copy
    ''' the node's text.
    ''' </summary>
    Private Sub SetLink(ByRef LinkObj As Link, ByVal node As System.Xml.XmlNode)
        For Each att As System.Xml.XmlAttribute In node.Attributes
            Select Case att.Name
                Case "Object"
                    LinkObj.[Object] = att.Value
                Case "Invoke"
                    LinkObj.Invoke = att.Value
                Case "InnerAction"
                    Select Case att.Value
                        Case "CheckDestination"
                            LinkObj.InnerAction = Link.InnerActionTypes.CheckDestination
                    End Select
                    LinkObj.InnerText = node.InnerText
            End Select
        Next
    End Sub
    ''' <summary>
    ''' InnerAction values are matched exactly as written. The script must therefore say
    ''' "WhaitNavigate", with that spelling, to select WaitNavigate.
    ''' </summary>
    Private Sub SetAction(ByRef ActionObj As Action, ByVal node As System.Xml.XmlNode)
        For Each att As System.Xml.XmlAttribute In node.Attributes
            Select Case att.Name
                Case "Object"
                    ActionObj.[Object] = att.Value
                Case "Invoke"
                    ActionObj.Invoke = att.Value
                Case "InnerAction"
                    ' Inner text is copied for any InnerAction value, even one that matches
                    ' neither case.
                    Select Case att.Value
                        Case "CheckDestination"
                            ActionObj.InnerAction = Action.InnerActionTypes.CheckDestination
                        Case "WhaitNavigate"
                            ActionObj.InnerAction = Action.InnerActionTypes.WaitNavigate
                    End Select
                    ActionObj.InnerText = node.InnerText
            End Select
        Next
    End Sub
    ''' <summary>
    ''' The attribute is read first, then each non-comment child becomes a nested element through
    ''' GetActionElement. This recursion lets a Loop contain other Loops, IfConditions or
    ''' Operations.
    ''' </summary>
    Private Sub SetLoop(ByRef LoopObj As [Loop], ByVal node As System.Xml.XmlNode)
        For Each att As System.Xml.XmlAttribute In node.Attributes
            Select Case att.Name
                Case "ElementGroup"
                    LoopObj.ElementGroup = att.Value
            End Select
        Next
        For Each cNode As System.Xml.XmlNode In node.ChildNodes
            If (cNode.NodeType <> Xml.XmlNodeType.Comment) Then LoopObj.ElementsList.Add(GetActionElement(cNode))
        Next
    End Sub
    ''' <summary>
    ''' Element and Value are stored as raw strings here. Nested children are built the same way as
    ''' in SetLoop and kept in document order.
    ''' </summary>
    Private Sub SetIf(ByRef Obj As IfCondition, ByVal node As System.Xml.XmlNode)
        For Each att As System.Xml.XmlAttribute In node.Attributes
            Select Case att.Name
                Case "Element"
                    Obj.Element = att.Value
                Case "Value"
                    Obj.Value = att.Value
            End Select
        Next
        For Each cNode As System.Xml.XmlNode In node.ChildNodes
            If (cNode.NodeType <> Xml.XmlNodeType.Comment) Then Obj.ElementsList.Add(GetActionElement(cNode))
        Next
    End Sub
    Private Sub SetOperation(ByRef Obj As Operation, ByVal node As System.Xml.XmlNode)
        For Each att As System.Xml.XmlAttribute In node.Attributes
            Select Case att.Name
                Case "Title"
                    Obj.Title = att.Value
                Case "Message"
                    Obj.Message = att.Value
                Case "Image"
                    ' Val reads the leading numeric part and gives 0 when there is none. CInt then
                    ' rounds half to even. For example, "12px" gives 12, "abc" gives 0 and "2.5"
                    ' gives 2.
                    Obj.Image = CInt(Val(att.Value))
                Case "BackColor"
                    ' Only these three color names are recognised, with exact case. Any other
                    ' value leaves backColor at its default.
                    If att.Value = "SteelBlue" Then
                        Obj.backColor = Drawing.Color.SteelBlue
                    ElseIf att.Value = "OrangeRed" Then
                        Obj.backColor = Drawing.Color.OrangeRed
                    ElseIf att.Value = "SlateGray" Then
                        Obj.backColor = Drawing.Color.SlateGray
                    End If
                Case "SendButton"
                    ' Only the exact text "True" enables the button. "true" or "TRUE" set
                    ' btnEnable to False, unlike Required in SetField, which ignores case.
                    If att.Value = "True" Then
                        Obj.btnEnable = True
                    Else
                        Obj.btnEnable = False
                    End If
            End Select
        Next
    End Sub
End Class
