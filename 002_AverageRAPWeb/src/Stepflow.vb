' Describes one step flow: an ordered list of script elements, a flow type, and the loop and group
' names the flow refers to. The constructor sets both names to empty and the type to None, and the
' element list starts empty.
Imports Average.RAPWeb.Elements

Class Stepflow

    Sub New()
        ElementLoop = String.Empty
        ElementGroup = String.Empty
        TypeStepFlow = TypesStepflow.None
    End Sub

    ''' <summary>
    ''' Typed as ElementBase, so one flow can mix fields, links, conditions, loops and other element
    ''' kinds in order.
    ''' </summary>
    Private _ElementsList As New Generic.List(Of ElementBase)

    Private _ElementLoop As String
    Public Property ElementLoop As String
        Get
            Return _ElementLoop
        End Get
        Set(value As String)
            _ElementLoop = value
        End Set
    End Property
    Public Property ElementsList As List(Of ElementBase)
        Get
            Return _ElementsList
        End Get
        Set(value As List(Of ElementBase))
            _ElementsList = value
        End Set
    End Property

    ''' <summary>
    ''' Values 0 to 4 are explicit. None is the constructor's default, so a flow whose type is never
    ''' set stays None.
    ''' </summary>
    Public Enum TypesStepflow
        None = 0
        WaitUserAction = 1
        Execute = 2
        [Loop] = 3
        OperationSet = 4
    End Enum

    Private _TypeStepFlow As TypesStepflow
    Public Property TypeStepFlow As TypesStepflow
        Get
            Return _TypeStepFlow
        End Get
        Set(value As TypesStepflow)
            _TypeStepFlow = value
        End Set
    End Property

    Private _ElementGroup As String
    Public Property ElementGroup As String
        Get
            Return _ElementGroup
        End Get
        Set(value As String)
            _ElementGroup = value
        End Set
    End Property

End Class
