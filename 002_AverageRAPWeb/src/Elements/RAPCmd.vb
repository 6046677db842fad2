' Describes a command element for the runner itself, holding an action type and inner text. A new
' instance starts with None and empty text.
Namespace Elements
Class RAPCmd
    Inherits ElementBase

    Enum ActionTypes
        None = 0
        ExitRAP = 1
        Breakpoint = 2
        ''' <summary>
        ''' Has the same value, 2, as Breakpoint, so ActionType compares equal to both names, and a
        ''' stored value cannot tell them apart.
        ''' </summary>
        BreakpointFalse = Breakpoint
    End Enum

    Sub New()
        ActionType = ActionTypes.None
        InnerText = String.Empty
    End Sub

    Private _ActionType As ActionTypes
    Public Property ActionType As ActionTypes
        Get
            Return _ActionType
        End Get
        Set(value As ActionTypes)
            _ActionType = value
        End Set
    End Property


    Private _InnerText As String
    Public Property InnerText As String
        Get
            Return _InnerText
        End Get
        Set(value As String)
            _InnerText = value
        End Set
    End Property

End Class
End Namespace
