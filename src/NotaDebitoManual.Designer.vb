<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NotaDebitoManual
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NotaDebitoManual))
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
        Me.TxtDescripcion.Location = New System.Drawing.Point(0, 143)
        Me.TxtDescripcion.MaxLength = 250
        Me.TxtDescripcion.Multiline = True
        Me.TxtDescripcion.Name = "TxtDescripcion"
        Me.TxtDescripcion.Size = New System.Drawing.Size(834, 184)
        Me.TxtDescripcion.TabIndex = 236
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
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(834, 104)
        Me.Panel1.TabIndex = 235
        '
        'TxtMonto
        '
        Me.TxtMonto.Location = New System.Drawing.Point(221, 42)
        Me.TxtMonto.Name = "TxtMonto"
        Me.TxtMonto.Size = New System.Drawing.Size(137, 22)
        Me.TxtMonto.TabIndex = 0
        Me.TxtMonto.Text = "0.00"
        Me.TxtMonto.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(9, 42)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(207, 22)
        Me.Label5.TabIndex = 158
        Me.Label5.Text = "Monto de la nota de débito"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(7, 75)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(209, 24)
        Me.Label4.TabIndex = 157
        Me.Label4.Text = "Motivo de la nota de débito"
        '
        'CboMotanula
        '
        Me.CboMotanula.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboMotanula.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboMotanula.FormattingEnabled = True
        Me.CboMotanula.Location = New System.Drawing.Point(221, 70)
        Me.CboMotanula.Name = "CboMotanula"
        Me.CboMotanula.Size = New System.Drawing.Size(605, 28)
        Me.CboMotanula.TabIndex = 1
        '
        'LblDoc
        '
        Me.LblDoc.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblDoc.Location = New System.Drawing.Point(689, 39)
        Me.LblDoc.Name = "LblDoc"
        Me.LblDoc.Size = New System.Drawing.Size(137, 22)
        Me.LblDoc.TabIndex = 155
        Me.LblDoc.Text = "28"
        Me.LblDoc.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblSerie
        '
        Me.LblSerie.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblSerie.Location = New System.Drawing.Point(689, 8)
        Me.LblSerie.Name = "LblSerie"
        Me.LblSerie.Size = New System.Drawing.Size(137, 22)
        Me.LblSerie.TabIndex = 154
        Me.LblSerie.Text = "2"
        Me.LblSerie.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblTdoc
        '
        Me.LblTdoc.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblTdoc.Location = New System.Drawing.Point(221, 8)
        Me.LblTdoc.Name = "LblTdoc"
        Me.LblTdoc.Size = New System.Drawing.Size(137, 22)
        Me.LblTdoc.TabIndex = 153
        Me.LblTdoc.Text = "03"
        Me.LblTdoc.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(582, 38)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(103, 22)
        Me.Label3.TabIndex = 152
        Me.Label3.Text = "Número"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(580, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(103, 22)
        Me.Label2.TabIndex = 151
        Me.Label2.Text = "Serie "
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(9, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(207, 22)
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
        Me.toolbar.Size = New System.Drawing.Size(834, 39)
        Me.toolbar.TabIndex = 237
        Me.toolbar.Text = "ToolStrip1"
        '
        'CmdSave
        '
        Me.CmdSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CmdSave.Name = "CmdSave"
        Me.CmdSave.Size = New System.Drawing.Size(36, 36)
        Me.CmdSave.Text = "💾 Guardar"
        '
        'NotaDebitoManual
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(834, 327)
        Me.Controls.Add(Me.TxtDescripcion)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.toolbar)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "NotaDebitoManual"
        Me.Text = "Generación de nota de débito"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.toolbar.ResumeLayout(False)
        Me.toolbar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TxtDescripcion As TextBox
    Friend WithEvents Panel1 As Panel
    Friend WithEvents TxtMonto As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents CboMotanula As ComboBox
    Friend WithEvents LblDoc As Label
    Friend WithEvents LblSerie As Label
    Friend WithEvents LblTdoc As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents toolbar As ToolStrip
    Friend WithEvents CmdSave As ToolStripButton
End Class
