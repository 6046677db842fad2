''' <summary>
''' Bundles six Windows Forms controls (image list, picture box, title label, send button, message
''' label and icon panel) into one object, so they can be passed and updated together.
''' </summary>
Public Class OperationPanel

    Public _iltIcos As Windows.Forms.ImageList
    Public _pcbIco As Windows.Forms.PictureBox
    Public _lblTit As Windows.Forms.Label
    Public _btnEnvia As Windows.Forms.Button
    Public _lblMsg As Windows.Forms.Label
    Public _pnlIco As Windows.Forms.Panel

    ''' <summary>
    ''' ByRef parameters are only read here. The fields keep the same control objects as the caller,
    ''' but reassigning the caller's variables later does not change the fields.
    ''' </summary>
    Sub New(ByRef iltIcos As Windows.Forms.ImageList,
            ByRef pcbIco As Windows.Forms.PictureBox,
            ByRef lblTit As Windows.Forms.Label,
            ByRef btnEnvia As Windows.Forms.Button,
            ByRef lblMsg As Windows.Forms.Label,
            ByRef pnlIco As Windows.Forms.Panel)

        Me._iltIcos = iltIcos
        Me._pcbIco = pcbIco
        Me._lblTit = lblTit
        Me._btnEnvia = btnEnvia
        Me._lblMsg = lblMsg
        Me._pnlIco = pnlIco

    End Sub

End Class
