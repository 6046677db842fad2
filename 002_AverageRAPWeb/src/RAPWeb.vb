Imports System.Xml
Imports System.ComponentModel
Imports Average.RAPWeb.Elements
Imports Average.RAPWeb.Exceptions

''' <summary>
''' Runs a workflow built from ScriptRapt against the hosted browser, with DataRapt supplying the
''' messages. Dispose releases any wait loop that is running, and the run then stops with False.
''' </summary>
Public Class RAPWeb
    Implements IDisposable

    Private _BreakPoint As Boolean
    Private _ScriptRapt As XmlDocument
    Private _DataRapt As XmlDocument
    ''' <summary>
    ''' WithEvents ties wb_DocumentCompleted to whichever browser is assigned, so reassigning wb in
    ''' the constructor moves the handler to the caller's browser.
    ''' </summary>
    Private WithEvents wb As WebBrowser
    Dim _panel As OperationPanel
    Private _OwnBrowser As Boolean

#Region "TimeOut"
    Private NavigateComplete As Boolean = False
    Private disposedValue As Boolean = False

#End Region

#Region "WorkflowsObjects"
    Private _ExecutionList As List(Of BasicAction)
#End Region

#Region "Properties"
    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return disposedValue
        End Get
    End Property
    ''' <summary>
    ''' Save the executions that will be called within the scroll
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ExecutionList As List(Of BasicAction)
        Get
            Return _ExecutionList
        End Get
        Set(value As List(Of BasicAction))
            _ExecutionList = value
        End Set
    End Property
    Public Property ScriptRapt As XmlDocument
        Get
            Return _ScriptRapt
        End Get
        Set(value As XmlDocument)
            _ScriptRapt = value
        End Set
    End Property
    Public Property DataRapt As XmlDocument
        Get
            Return _DataRapt
        End Get
        Set(value As XmlDocument)
            _DataRapt = value
        End Set
    End Property
#End Region

#Region "Constructors"
    Public Sub New()
        wb = New WebBrowser
        wb.ScriptErrorsSuppressed = True
        _OwnBrowser = True
        _ExecutionList = New List(Of BasicAction)
    End Sub
    Public Sub New(ByRef WBrowser As WebBrowser, ByRef Panel As OperationPanel)
        ' The default constructor supplies the empty ExecutionList. Its browser is then released
        ' and replaced by the caller's, which keeps its own ScriptErrorsSuppressed setting.
        Me.New()
        wb.Dispose()
        _OwnBrowser = False
        wb = WBrowser
        _panel = Panel
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' Returns False when a stepflow stops, from ExitRAP, a failed action or disposal during a
    ''' wait. Timeout and destination exceptions are not caught here and reach the caller.
    ''' </summary>
    Public Function Run(Optional ByVal ignoreStartup As Boolean = False) As Boolean

        Dim r As Boolean = True

        ' Cleared on every run; only a Breakpoint command sets it.
        _BreakPoint = False

        Dim dataXML As XmlDocument = DataRapt
        Dim scriptXML As XmlDocument = ScriptRapt

        Dim builder As New WorkflowBuilder
        builder.ScriptRapt = scriptXML
        Dim wf As Workflow = builder.CreateWorkflow

        ' run startup workflow
        If Not ignoreStartup Then

            For Each Sf As Stepflow In wf.StartupList
                If Not ExecuteStepFlow(Sf) Then
                    ' we have received a breakpoint or the end of the workflow
                    Return False
                End If
            Next
        End If

        ' looking for messages to execute
        If Not dataXML Is Nothing Then

            ' Walks the children of the first Messages element anywhere under the root. If there
            ' is none, the indexer yields Nothing and the For Each throws, so DataRapt must
            ' contain one.
            For Each Message As XmlNode In dataXML.DocumentElement.GetElementsByTagName("Messages")(0)

                ' To check if the node is a layer
                Dim idActual As String = String.Empty
                Dim typeActual As String = String.Empty

                For Each atr As XmlAttribute In Message.Attributes

                    Select Case atr.Name
                        Case "Id"
                            idActual = atr.Value
                        Case "Type"
                            typeActual = atr.Value
                    End Select

                Next

                ' we searched the identifier within the list of elements
                ' and inject it in
                For Each act As BasicAction In ExecutionList
                    ' Every listed action is stamped with the current message before its stepflows
                    ' run. Id must parse as Int32, for example "42". An absent or non-numeric Id
                    ' throws FormatException.
                    act.MessageID = Convert.ToInt32(idActual)
                    act.MessageType = typeActual
                Next
                For Each Sf As Stepflow In wf.FindMessage(typeActual).StepflowList
                    If Not ExecuteStepFlow(Sf, Message, Message.Attributes) Then

                        Return False
                    End If
                Next
            Next
        End If

        Return r

    End Function

    ''' <summary>
    ''' Picks the data source by stepflow type. Any action returning False stops the rest and is
    ''' passed up.
    ''' </summary>
    Private Function ExecuteStepFlow(ByVal Sf As Stepflow, Optional ByVal node As XmlNode = Nothing, Optional ByVal MessageAttrib As XmlAttributeCollection = Nothing) As Boolean
        Dim r As Boolean = True
        Select Case Sf.TypeStepFlow

            Case Stepflow.TypesStepflow.Execute

                For Each otherElement As ElementBase In Sf.ElementsList

                    ' Startup stepflows arrive here with no node and no attributes, so their
                    ' elements run without message data.
                    If node Is Nothing And MessageAttrib Is Nothing Then

                        r = ExecuteAct(otherElement)
                    Else
                        If Sf.ElementGroup Is Nothing Then
                            r = ExecuteAct(otherElement, node)
                        Else
                            ' Lowercased, so "MessageRoot" also selects the message attributes.
                            Select Case Sf.ElementGroup.ToLower
                                Case "messageroot"
                                    r = ExecuteAct(otherElement, MessageAttrib:=MessageAttrib)

                                Case Else
                                    ' GetNodeChild yields Nothing when no child has that name, and
                                    ' the element then runs with no node.
                                    r = ExecuteAct(otherElement, GetNodeChild(node, Sf.ElementGroup))

                            End Select
                        End If
                    End If

                    If Not r Then
                        Return False
                    End If

                Next

            Case Stepflow.TypesStepflow.Loop

                ' Runs the whole element list once per child of the named group. With ElementLoop
                ' "Items" and <Items><Item/><Item/></Items>, the list runs twice. With no such group,
                ' or no node at startup, it does not run.
                If Not GetNodeChild(node, Sf.ElementLoop) Is Nothing Then
                    For Each act As XmlNode In GetNodeChild(node, Sf.ElementLoop).ChildNodes

                        For Each otherElement As ElementBase In Sf.ElementsList

                            r = ExecuteAct(otherElement, act)
                            If Not r Then
                                Return False
                            End If

                        Next

                    Next
                End If

            Case Stepflow.TypesStepflow.WaitUserAction

                ' No timeout: this blocks until some page finishes loading, such as one the
                ' operator submits, or until Dispose.
                r = WaitNavigate()
                If Not r Then
                    Return False
                End If

                For Each otherElement As ElementBase In Sf.ElementsList
                    r = ExecuteAct(otherElement)
                    If Not r Then
                        Return False
                    End If

                Next

            Case Stepflow.TypesStepflow.OperationSet

                For Each otherElement As ElementBase In Sf.ElementsList
                    r = ExecuteAct(otherElement)
                    If Not r Then
                        Return False
                    End If
                Next

        End Select

        Return r

    End Function


    ''' <summary>
    ''' Perform the actions within a Loop
    ''' </summary>
    ''' <param name="loopObj">instance of class to execute</param>
    ''' <param name="node">File node</param>
    ''' <returns></returns>
    ''' <remarks>Must also have a RAP error handler to
    ''' determine if the cycle fails</remarks>
    Private Function ExecuteLoop(ByVal loopObj As [Loop], ByVal node As XmlNode) As Boolean
        Dim r As Boolean = True

        ' Enumerating an XmlNode yields its child nodes.
        For Each loopElement As XmlNode In node

            For Each actionElement As ElementBase In loopObj.ElementsList

                r = ExecuteAct(actionElement, loopElement)
                If Not r Then

                    Return False
                End If

            Next

        Next

        Return r

    End Function
    ''' <summary>
    ''' Perform the actions within a If
    ''' </summary>
    ''' <param name="IfObj">instance of class to execute</param>
    ''' <param name="node">File node</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ExecuteIf(ByVal IfObj As IfCondition, ByVal node As XmlNode) As Boolean
        Dim r As Boolean = True


        For Each actionElement As ElementBase In IfObj.ElementsList

            r = ExecuteAct(actionElement, node)

            If Not r Then

                Return r
            End If

        Next

        Return r

    End Function

    ''' <summary>
    ''' Obtains the node that will be executed within a loop or conditional
    ''' </summary>
    ''' <param name="node">node to look child</param>
    ''' <param name="elemt">Searched child node name</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetNodeChild(ByVal node As XmlNode, ByVal elemt As String) As XmlNode
        ' Returns the first direct child whose Name matches exactly, case-sensitive, or Nothing,
        ' also when node is Nothing.
        Dim ActionNode As XmlNode = Nothing
        If node Is Nothing Then Return Nothing
        For Each subnode As XmlNode In node.ChildNodes

            If subnode.Name = elemt Then
                ActionNode = subnode
                Exit For
            End If
        Next
        GetNodeChild = ActionNode

    End Function

    ''' <summary>
    ''' RAP task of performing package actions
    ''' </summary>
    ''' <param name="act">Action to be taken. Must be an inherited object
    ''' 'Action.vb'</param>
    ''' <param name="node">Is the real node to read</param>
    ''' <returns></returns>
    ''' <remarks>This is repetitive, but to each action we must add a type;
    ''' despite there are Ienumerables who perform these roles, I preferred this way to
    ''' remain compatible with FW 3.5</remarks>
    Private Function ExecuteAct(ByVal act As ElementBase, Optional ByVal node As XmlNode = Nothing, Optional ByVal MessageAttrib As XmlAttributeCollection = Nothing) As Boolean


        Dim r As Boolean = True
        Dim objLink As HtmlElement
        Dim objStrValue As String
        Dim objField As HtmlElement
        Dim nodeInnerText As String
        Dim innerTextList As List(Of String)
        Dim parameterValue As String
        Dim layerMessage As String

        ' Dispatch is by runtime class name. An unlisted type matches no case, does nothing and
        ' returns True.
        Dim RecType As String = act.GetType.Name
        Select Case RecType
            Case "Action"
                With DirectCast(act, Average.RAPWeb.Elements.Action)
                    Select Case .InnerAction
                        Case Average.RAPWeb.Elements.Action.InnerActionTypes.CheckDestination

                            NavigateComplete = False
                            ' Clicks only the first element with that name, then waits up to 30
                            ' seconds. The resulting URL must equal InnerText exactly, case
                            ' included.
                            wb.Document.All.GetElementsByName(.Object)(0).InvokeMember(.Invoke)
                            r = WaitNavigate(30)

                            ' A wait ended by Dispose stops the run with False instead.
                            If r AndAlso wb.Url.ToString() <> .InnerText Then
                                Throw New RAPWebWorkingException(RAPWebWorkingException.RapTypeException.CheckDestination)
                            End If
                        Case Average.RAPWeb.Elements.Action.InnerActionTypes.WaitNavigate

                            NavigateComplete = False
                            wb.Document.All.GetElementsByName(.Object)(0).InvokeMember(.Invoke)
                            r = WaitNavigate()

                        Case Average.RAPWeb.Elements.Action.InnerActionTypes.None
                            ' Fires the member and continues without waiting for any navigation.
                            wb.Document.All.GetElementsByName(.Object)(0).InvokeMember(.Invoke)

                    End Select
                End With
            Case "Link"
                With DirectCast(act, Average.RAPWeb.Elements.Link)

                    Select Case .InnerAction

                        Case Average.RAPWeb.Elements.Link.InnerActionTypes.CheckDestination

                            NavigateComplete = False

                            ' Every link whose InnerHtml equals Object is invoked, not just the
                            ' first.
                            For Each objLink In wb.Document.Links

                                If objLink.InnerHtml = .Object Then
                                    objLink.InvokeMember(.Invoke)

                                End If
                            Next
                            r = WaitNavigate(30)

                            ' A wait ended by Dispose stops the run with False instead.
                            If r AndAlso wb.Url.ToString() <> .InnerText Then
                                Throw New RAPWebWorkingException(RAPWebWorkingException.RapTypeException.CheckDestination)
                            End If
                        Case Average.RAPWeb.Elements.Link.InnerActionTypes.None

                            For Each objLink In wb.Document.Links

                                If objLink.InnerHtml = .Object Then
                                    objLink.InvokeMember(.Invoke)
                                End If
                            Next

                    End Select
                End With
            Case "Field"
                With DirectCast(act, Average.RAPWeb.Elements.Field)
                    ' we have three different forms of input point
                    ' to obtain the value executable within the HTML entity


                    objStrValue = String.Empty

                    ' Value sources in priority order: the fixed Value, then the message attribute
                    ' named Element, then the node's child named Element, then the node's own
                    ' text.
                    If .Value <> String.Empty Then

                        ' if it is fixed in the script file
                        objStrValue = .Value

                    ElseIf Not MessageAttrib Is Nothing Then


                        ' If it departs from Layer data in the 'Messages'


                        If MessageAttrib(.Element) Is Nothing Then Throw New ArgumentNullException(.Element)
                        objStrValue = MessageAttrib(.Element).Value

                    Else


                        ' With no node, an optional field is skipped and counts as success, and
                        ' a required one reports its missing value.
                        If node Is Nothing Then
                            If Not .Required Then
                                ' This allows the logic checks to pass a single data
                                ' object in execution, and types of operations that do not
                                ' support in multiple texts
                                Return r
                            End If
                            Throw New ArgumentNullException(.Element)
                        End If


                        ' A loop item such as <Item>ABC</Item> with no matching child supplies
                        ' "ABC".
                        If GetNodeChild(node, .Element) Is Nothing Then
                            objStrValue = node.InnerText
                        Else
                            ' If not, it is taken from the replacement text XMl file.
                            objStrValue = GetNodeChild(node, .Element).InnerText
                        End If

                    End If

                    ' Several elements sharing the name are treated as a choice group. Those whose
                    ' Value equals the string are checked, and the others are left as they are.
                    If wb.Document.All.GetElementsByName(.Object).Count > 1 Then
                        For Each objField In wb.Document.All.GetElementsByName(.Object)
                            If objField.GetAttribute("Value") = objStrValue Then
                                objField.SetAttribute("checked", "true")
                            End If
                        Next
                    Else
                        wb.Document.All.GetElementsByName(.Object)(0).SetAttribute("value", objStrValue)
                    End If
                    ' Invoked on the first element of that name after the value is set.
                    If .Invoke <> String.Empty Then
                        wb.Document.All.GetElementsByName(.Object)(0).InvokeMember(.Invoke)
                    End If

                End With
            Case "Loop"

                With DirectCast(act, Average.RAPWeb.Elements.Loop)

                    ' The first child with that name; with none, or no node, the loop does not run.
                    If Not GetNodeChild(node, .ElementGroup) Is Nothing Then r = ExecuteLoop(act, GetNodeChild(node, .ElementGroup))

                End With

            Case "IfCondition"

                With DirectCast(act, Average.RAPWeb.Elements.IfCondition)

                    nodeInnerText = String.Empty
                    If GetNodeChild(node, .Element) IsNot Nothing Then
                        nodeInnerText = GetNodeChild(node, .Element).InnerText
                    Else
                        nodeInnerText = node.InnerText
                    End If

                    ' Exact, case-sensitive comparison. When it differs nothing runs and r stays
                    ' True.
                    If nodeInnerText = .Value Then

                        r = ExecuteIf(act, node)

                    End If
                End With

            Case "URI"

                With DirectCast(act, Average.RAPWeb.Elements.URI)

                    objStrValue = String.Empty
                    innerTextList = New List(Of String)


                    ' Values are collected in parameter order as format arguments. InnerText
                    ' "item/{0}/part/{1}" with values "7" and "A" gives "item/7/part/A".
                    For Each parameterValue In .ParameterElements
                        If Not MessageAttrib Is Nothing Then
                            innerTextList.Add(MessageAttrib(parameterValue).Value)
                        Else

                            If GetNodeChild(node, parameterValue) Is Nothing Then
                                innerTextList.Add(node.InnerText)
                            Else
                                innerTextList.Add(GetNodeChild(node, parameterValue).InnerText)
                            End If

                        End If
                    Next
                    If .ParameterElements.Count > 0 Then
                        objStrValue = String.Format(.InnerText, innerTextList.ToArray)
                    Else

                        ' String.Format still parses braces here, so literal braces in InnerText
                        ' must be doubled.
                        objStrValue = String.Format(.InnerText)
                    End If

                    Select Case .InnerAction
                        Case Average.RAPWeb.Elements.URI.InnerActionTypes.CheckDestination

                            ' This check ignores case and surrounding spaces, unlike the exact
                            ' comparison used for Action and Link.
                            If wb.Url.ToString.Trim.ToLower() <> objStrValue.Trim.ToLower Then
                                Throw New RAPWebWorkingException(RAPWebWorkingException.RapTypeException.CheckDestination)
                            End If

                        Case Average.RAPWeb.Elements.URI.InnerActionTypes.Navigate
                            r = NavigateTo(objStrValue)

                    End Select
                End With
            Case "RAPCmd"
                With DirectCast(act, Average.RAPWeb.Elements.RAPCmd)
                    Select Case .ActionType
                        ' False unwinds every caller, so Run returns False.
                        Case Elements.RAPCmd.ActionTypes.ExitRAP
                            r = False

                        Case Elements.RAPCmd.ActionTypes.Breakpoint
                            ' Only sets the flag; execution carries on.
                            _BreakPoint = True

                    End Select
                End With
            Case "ExecutionList"
                With DirectCast(act, Average.RAPWeb.Elements.ExecutionList)

                    ' ListIndex is a zero-based position in ExecutionList. The browser and current
                    ' data are injected before Run, and its result decides whether the workflow
                    ' continues.
                    ExecutionList(.ListIndex).WebBrowser = wb
                    ExecutionList(.ListIndex).XmlNode = node
                    ExecutionList(.ListIndex).XmlAttributes = MessageAttrib

                    r = ExecutionList(.ListIndex).Run

                End With
            Case "Operation"
                ' Without a panel, as from the parameterless constructor, there is nothing to set.
                If _panel Is Nothing Then Exit Select
                With DirectCast(act, Average.RAPWeb.Elements.Operation)

                    layerMessage = String.Empty

                    ' Image is looked up in _iltIcos. Refresh repaints at once, because this
                    ' thread is busy in wait loops rather than painting.
                    _panel._pcbIco.BackgroundImage = _panel._iltIcos.Images.Item(.Image)
                    _panel._lblTit.Text = .Title
                    _panel._btnEnvia.Enabled = .btnEnable
                    _panel._lblMsg.Text = .Message
                    _panel._pnlIco.BackColor = .backColor

                    _panel._lblMsg.Refresh()
                End With

        End Select

        Return r

    End Function
    Private Function NavigateTo(ByVal URI As String) As Boolean
        Dim r As Boolean = True
        ' The time as a variable to throw a Time Out

        Dim dtStart As Date

        NavigateComplete = False
        dtStart = Now
        wb.Navigate(URI)
        While Not NavigateComplete
            ' The browser raises DocumentCompleted only while messages are pumped on this thread,
            ' so DoEvents must stay in the loop or it never ends. The timeout is checked about
            ' every 250 ms, so the real limit is roughly 60 to 60.25 seconds.
            Threading.Thread.Sleep(250)
            If (Now > dtStart.AddSeconds(60)) Then
                Throw New RAPWebWorkingException(RAPWebWorkingException.RapTypeException.NavigatetimeOut)

            End If


            Application.DoEvents()
            Application.DoEvents()

        End While

        ' Dispose ends the wait early, and False then tells the callers to stop.
        If disposedValue Then
            r = False
        End If

        Return r
    End Function


    ''' <summary>
    ''' Waits for a user action or time limit and waits for waiting
    ''' </summary>
    ''' <param name="timeWait">Secods to wait if is 0 disregards this</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function WaitNavigate(Optional ByVal timeWait As Integer = 0) As Boolean
        Dim r As Boolean = True

        Dim dtStart As Date = Now


        NavigateComplete = False

        While Not NavigateComplete
            Threading.Thread.Sleep(250)
            ' A timeWait of 0 or less means wait with no limit: only a completed page or Dispose
            ' ends the loop.
            If timeWait > 0 And Now > dtStart.AddSeconds(timeWait) Then
                Throw New RAPWebWorkingException(RAPWebWorkingException.RapTypeException.NavigatetimeOut)

            End If
            Application.DoEvents()
            Application.DoEvents()

        End While

        If disposedValue Then
            r = False
        End If

        Return r
    End Function

    ''' <summary>
    ''' Any completed document ends whichever wait is in progress.
    ''' </summary>
    Private Sub wb_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles wb.DocumentCompleted

        NavigateComplete = True
    End Sub

#End Region

#Region " IDisposable Support "

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Setting NavigateComplete here lets a running wait loop exit, and disposedValue
                ' then makes that wait return False. Only a browser this object created is
                ' disposed; a supplied one stays with whoever supplied it.
                NavigateComplete = True
                If _OwnBrowser Then wb.Dispose()
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
