' Describes an operation element that pairs a nested element list with display data: a title, a
' message, an image number, a button-enabled flag and a background colour. Only the list is
' created when the object is built.
Namespace Elements
Class Operation
    Inherits ElementBase

    ''' <summary>
    ''' The constructor sets nothing, so Title and Message stay Nothing until they are assigned.
    ''' </summary>
    Sub New()

    End Sub

    ''' <summary>
    ''' Created by the field initializer, so it starts empty and callers can add to it without a
    ''' null check.
    ''' </summary>
    Private _ElementsList As New List(Of ElementBase)
    Public Property ElementsList As List(Of ElementBase)
        Get
            Return _ElementsList
        End Get
        Set(value As List(Of ElementBase))
            _ElementsList = value
        End Set
    End Property

    Private _Title As String
    Public Property Title As String
        Get
            Return _Title
        End Get
        Set(value As String)
            _Title = value
        End Set
    End Property

    Private _Message As String
    Public Property Message As String
        Get
            Return _Message
        End Get
        Set(value As String)
            _Message = value
        End Set
    End Property

    ''' <summary>
    ''' Image, btnEnable and backColor start at their type defaults: 0, False and Color.Empty.
    ''' </summary>
    Private _Image As Integer
    Public Property Image As Integer
        Get
            Return _Image
        End Get
        Set(value As Integer)
            _Image = value
        End Set
    End Property

    ''' <summary>
    ''' False until set, so a button bound to this value starts disabled.
    ''' </summary>
    Private _btnEnable As Boolean
    Public Property btnEnable As Boolean
        Get
            Return _btnEnable
        End Get
        Set(value As Boolean)
            _btnEnable = value
        End Set
    End Property

    ''' <summary>
    ''' Color.Empty is not a drawable colour, so a consumer has to check for it before applying it.
    ''' </summary>
    Private _BackColor As Drawing.Color
    Public Property backColor As Drawing.Color
        Get
            Return _BackColor
        End Get
        Set(value As Drawing.Color)
            _BackColor = value
        End Set
    End Property
End Class
End Namespace
