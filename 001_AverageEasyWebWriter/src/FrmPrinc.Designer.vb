<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPrinc
    Inherits System.Windows.Forms.Form

    'Descartar substituições de formulário para limpar a lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Exigido pelo Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'OBSERVAÇÃO: o procedimento a seguir é exigido pelo Windows Form Designer
    'Pode ser modificado usando o Windows Form Designer.  
    'Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmPrinc))
        Me.Wbr = New System.Windows.Forms.WebBrowser()
        Me.Wbr.ScriptErrorsSuppressed = True
        Me.prbWb = New System.Windows.Forms.ProgressBar()
        Me.lblTit = New System.Windows.Forms.Label()
        Me.pnlIco = New System.Windows.Forms.Panel()
        Me.pcbIco = New System.Windows.Forms.PictureBox()
        Me.pnlMsg = New System.Windows.Forms.Panel()
        Me.btnEnvia = New System.Windows.Forms.Button()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.iltIcos = New System.Windows.Forms.ImageList(Me.components)
        Me.pnlIco.SuspendLayout()
        CType(Me.pcbIco, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMsg.SuspendLayout()
        Me.SuspendLayout()
        '
        'Wbr
        '
        Me.Wbr.AllowWebBrowserDrop = False
        Me.Wbr.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Wbr.IsWebBrowserContextMenuEnabled = False
        Me.Wbr.Location = New System.Drawing.Point(0, -1)
        Me.Wbr.MinimumSize = New System.Drawing.Size(20, 20)
        Me.Wbr.Name = "Wbr"
        Me.Wbr.Size = New System.Drawing.Size(821, 535)
        Me.Wbr.TabIndex = 2
        Me.Wbr.Url = New System.Uri("", System.UriKind.Relative)
        '
        'prbWb
        '
        Me.prbWb.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.prbWb.BackColor = System.Drawing.Color.Gainsboro
        Me.prbWb.Location = New System.Drawing.Point(-1, 53)
        Me.prbWb.Name = "prbWb"
        Me.prbWb.Size = New System.Drawing.Size(770, 10)
        Me.prbWb.Step = 5
        Me.prbWb.TabIndex = 3
        Me.prbWb.UseWaitCursor = True
        '
        'lblTit
        '
        Me.lblTit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTit.BackColor = System.Drawing.Color.DarkGray
        Me.lblTit.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTit.ForeColor = System.Drawing.Color.White
        Me.lblTit.Location = New System.Drawing.Point(55, 537)
        Me.lblTit.Name = "lblTit"
        Me.lblTit.Size = New System.Drawing.Size(766, 23)
        Me.lblTit.TabIndex = 5
        Me.lblTit.Text = "XXX"
        Me.lblTit.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlIco
        '
        Me.pnlIco.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pnlIco.BackColor = System.Drawing.Color.Silver
        Me.pnlIco.Controls.Add(Me.pcbIco)
        Me.pnlIco.Location = New System.Drawing.Point(0, 535)
        Me.pnlIco.Name = "pnlIco"
        Me.pnlIco.Size = New System.Drawing.Size(53, 91)
        Me.pnlIco.TabIndex = 6
        '
        'pcbIco
        '
        Me.pcbIco.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pcbIco.Location = New System.Drawing.Point(5, 2)
        Me.pcbIco.Name = "pcbIco"
        Me.pcbIco.Size = New System.Drawing.Size(43, 43)
        Me.pcbIco.TabIndex = 2
        Me.pcbIco.TabStop = False
        '
        'pnlMsg
        '
        Me.pnlMsg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlMsg.Controls.Add(Me.btnEnvia)
        Me.pnlMsg.Controls.Add(Me.lblMsg)
        Me.pnlMsg.Controls.Add(Me.prbWb)
        Me.pnlMsg.Location = New System.Drawing.Point(55, 563)
        Me.pnlMsg.Name = "pnlMsg"
        Me.pnlMsg.Size = New System.Drawing.Size(766, 63)
        Me.pnlMsg.TabIndex = 7
        '
        'btnEnvia
        '
        Me.btnEnvia.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEnvia.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnEnvia.FlatAppearance.BorderColor = System.Drawing.Color.DarkGray
        Me.btnEnvia.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnEnvia.Image = My.Resources.Resources.apply
        Me.btnEnvia.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEnvia.Location = New System.Drawing.Point(631, 24)
        Me.btnEnvia.Name = "btnEnvia"
        Me.btnEnvia.Size = New System.Drawing.Size(132, 23)
        Me.btnEnvia.TabIndex = 5
        Me.btnEnvia.Text = "Enviar para Analise"
        Me.btnEnvia.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnEnvia.UseVisualStyleBackColor = True
        '
        'lblMsg
        '
        Me.lblMsg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMsg.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lblMsg.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMsg.ForeColor = System.Drawing.Color.DimGray
        Me.lblMsg.Location = New System.Drawing.Point(4, 4)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(621, 43)
        Me.lblMsg.TabIndex = 4
        '
        'iltIcos
        '
        Me.iltIcos.ImageStream = CType(resources.GetObject("iltIcos.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.iltIcos.TransparentColor = System.Drawing.Color.Transparent
        Me.iltIcos.Images.SetKeyName(0, "alert.png")
        Me.iltIcos.Images.SetKeyName(1, "connect.png")
        Me.iltIcos.Images.SetKeyName(2, "front.png")
        Me.iltIcos.Images.SetKeyName(3, "delete.png")
        '
        'FrmPrinc
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(822, 625)
        Me.Controls.Add(Me.pnlMsg)
        Me.Controls.Add(Me.pnlIco)
        Me.Controls.Add(Me.lblTit)
        Me.Controls.Add(Me.Wbr)
        Me.Name = "FrmPrinc"
        Me.Text = "XXX"
        Me.pnlIco.ResumeLayout(False)
        CType(Me.pcbIco, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMsg.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Wbr As System.Windows.Forms.WebBrowser
    Friend WithEvents prbWb As System.Windows.Forms.ProgressBar
    Friend WithEvents lblTit As System.Windows.Forms.Label
    Friend WithEvents pnlIco As System.Windows.Forms.Panel
    Friend WithEvents pcbIco As System.Windows.Forms.PictureBox
    Friend WithEvents pnlMsg As System.Windows.Forms.Panel
    Friend WithEvents iltIcos As System.Windows.Forms.ImageList
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents btnEnvia As System.Windows.Forms.Button

End Class
