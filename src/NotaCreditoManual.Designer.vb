<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NotaCreditoManual
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NotaCreditoManual))
        Me.TxtDescripcion = New System.Windows.Forms.TextBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.TxtMonto = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CboMotanula = New System.Windows.Forms.ComboBox()
        Me.LblDoc = New System.Windows.Forms.Label()
        Me.LblSerie = New System.Windows.Forms.Label()
        Me.LblTdoc = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.toolbar = New System.Windows.Forms.ToolStrip()
        Me.CmdSave = New System.Windows.Forms.ToolStripButton()
        Me.Panel1.SuspendLayout()
        Me.toolbar.SuspendLayout()
        Me.SuspendLayout()
        '
        'TxtDescripcion
        '
        Me.TxtDescripcion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtDescripcion.Location = New System.Drawing.Point(0, 123)
        Me.TxtDescripcion.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.TxtDescripcion.MaxLength = 250
        Me.TxtDescripcion.Multiline = True
        Me.TxtDescripcion.Name = "TxtDescripcion"
        Me.TxtDescripcion.Size = New System.Drawing.Size(628, 153)
        Me.TxtDescripcion.TabIndex = 233
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.TxtMonto)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.CboMotanula)
        Me.Panel1.Controls.Add(Me.LblDoc)
        Me.Panel1.Controls.Add(Me.LblSerie)
        Me.Panel1.Controls.Add(Me.LblTdoc)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 39)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(628, 84)
        Me.Panel1.TabIndex = 232
        '
        'TxtMonto
        '
        Me.TxtMonto.Location = New System.Drawing.Point(166, 34)
        Me.TxtMonto.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.TxtMonto.Name = "TxtMonto"
        Me.TxtMonto.Size = New System.Drawing.Size(104, 20)
        Me.TxtMonto.TabIndex = 0
        Me.TxtMonto.Text = "0.00"
        Me.TxtMonto.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(7, 34)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(155, 18)
        Me.Label5.TabIndex = 158
        Me.Label5.Text = "Monto de la nota de crédito"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(5, 61)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(157, 20)
        Me.Label4.TabIndex = 157
        Me.Label4.Text = "Motivo de la nota de crédito"
        '
        'CboMotanula
        '
        Me.CboMotanula.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboMotanula.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboMotanula.FormattingEnabled = True
        Me.CboMotanula.Location = New System.Drawing.Point(166, 57)
        Me.CboMotanula.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.CboMotanula.Name = "CboMotanula"
        Me.CboMotanula.Size = New System.Drawing.Size(455, 24)
        Me.CboMotanula.TabIndex = 1
        '
        'LblDoc
        '
        Me.LblDoc.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblDoc.Location = New System.Drawing.Point(517, 32)
        Me.LblDoc.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblDoc.Name = "LblDoc"
        Me.LblDoc.Size = New System.Drawing.Size(103, 18)
        Me.LblDoc.TabIndex = 155
        Me.LblDoc.Text = "28"
        Me.LblDoc.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblSerie
        '
        Me.LblSerie.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblSerie.Location = New System.Drawing.Point(517, 6)
        Me.LblSerie.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblSerie.Name = "LblSerie"
        Me.LblSerie.Size = New System.Drawing.Size(103, 18)
        Me.LblSerie.TabIndex = 154
        Me.LblSerie.Text = "2"
        Me.LblSerie.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblTdoc
        '
        Me.LblTdoc.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblTdoc.Location = New System.Drawing.Point(166, 6)
        Me.LblTdoc.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblTdoc.Name = "LblTdoc"
        Me.LblTdoc.Size = New System.Drawing.Size(103, 18)
        Me.LblTdoc.TabIndex = 153
        Me.LblTdoc.Text = "03"
        Me.LblTdoc.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(436, 31)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(77, 18)
        Me.Label3.TabIndex = 152
        Me.Label3.Text = "Número"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(435, 6)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(77, 18)
        Me.Label2.TabIndex = 151
        Me.Label2.Text = "Serie "
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(7, 7)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(155, 18)
        Me.Label1.TabIndex = 150
        Me.Label1.Text = "Tipo de documento"
        '
        'toolbar
        '
        Me.toolbar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.toolbar.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.toolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CmdSave})
        Me.toolbar.Location = New System.Drawing.Point(0, 0)
        Me.toolbar.Name = "toolbar"
        Me.toolbar.Size = New System.Drawing.Size(628, 39)
        Me.toolbar.TabIndex = 234
        Me.toolbar.Text = "ToolStrip1"
        '
        'CmdSave
        '
        Me.CmdSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CmdSave.Name = "CmdSave"
        Me.CmdSave.Size = New System.Drawing.Size(36, 36)
        Me.CmdSave.Text = "💾 Guardar"
        '
        'NotaCreditoManual
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(628, 276)
        Me.Controls.Add(Me.TxtDescripcion)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.toolbar)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NotaCreditoManual"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Nota crédito por monto"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.toolbar.ResumeLayout(False)
        Me.toolbar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TxtDescripcion As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TxtMonto As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents CboMotanula As System.Windows.Forms.ComboBox
    Friend WithEvents LblDoc As System.Windows.Forms.Label
    Friend WithEvents LblSerie As System.Windows.Forms.Label
    Friend WithEvents LblTdoc As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents toolbar As System.Windows.Forms.ToolStrip
    Friend WithEvents CmdSave As System.Windows.Forms.ToolStripButton
End Class
