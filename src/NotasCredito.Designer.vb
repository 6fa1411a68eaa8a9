<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NotasCredito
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NotasCredito))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LblTdoc = New System.Windows.Forms.Label()
        Me.LblSerie = New System.Windows.Forms.Label()
        Me.LblDoc = New System.Windows.Forms.Label()
        Me.CboMotanula = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.toolbar = New System.Windows.Forms.ToolStrip()
        Me.CmdSave = New System.Windows.Forms.ToolStripButton()
        Me.toolbar.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(17, 56)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(275, 22)
        Me.Label1.TabIndex = 29
        Me.Label1.Text = "Tipo de documento a anular"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(17, 88)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(275, 22)
        Me.Label2.TabIndex = 30
        Me.Label2.Text = "Serie de documento a anular"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(17, 116)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(275, 22)
        Me.Label3.TabIndex = 31
        Me.Label3.Text = "Número de documento a anular"
        '
        'LblTdoc
        '
        Me.LblTdoc.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblTdoc.Location = New System.Drawing.Point(298, 57)
        Me.LblTdoc.Name = "LblTdoc"
        Me.LblTdoc.Size = New System.Drawing.Size(137, 22)
        Me.LblTdoc.TabIndex = 32
        Me.LblTdoc.Text = "03"
        Me.LblTdoc.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblSerie
        '
        Me.LblSerie.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblSerie.Location = New System.Drawing.Point(298, 89)
        Me.LblSerie.Name = "LblSerie"
        Me.LblSerie.Size = New System.Drawing.Size(137, 22)
        Me.LblSerie.TabIndex = 33
        Me.LblSerie.Text = "2"
        Me.LblSerie.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblDoc
        '
        Me.LblDoc.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblDoc.Location = New System.Drawing.Point(298, 118)
        Me.LblDoc.Name = "LblDoc"
        Me.LblDoc.Size = New System.Drawing.Size(137, 22)
        Me.LblDoc.TabIndex = 34
        Me.LblDoc.Text = "28"
        Me.LblDoc.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CboMotanula
        '
        Me.CboMotanula.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboMotanula.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboMotanula.FormattingEnabled = True
        Me.CboMotanula.Location = New System.Drawing.Point(298, 148)
        Me.CboMotanula.Name = "CboMotanula"
        Me.CboMotanula.Size = New System.Drawing.Size(477, 28)
        Me.CboMotanula.TabIndex = 148
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(17, 154)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(275, 24)
        Me.Label4.TabIndex = 149
        Me.Label4.Text = "Motivo de la Anulación"
        '
        'toolbar
        '
        Me.toolbar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.toolbar.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.toolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CmdSave})
        Me.toolbar.Location = New System.Drawing.Point(0, 0)
        Me.toolbar.Name = "toolbar"
        Me.toolbar.Size = New System.Drawing.Size(783, 39)
        Me.toolbar.TabIndex = 233
        Me.toolbar.Text = "ToolStrip1"
        '
        'CmdSave
        '
        Me.CmdSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CmdSave.Name = "CmdSave"
        Me.CmdSave.Size = New System.Drawing.Size(36, 36)
        Me.CmdSave.Text = "💾 Guardar"
        '
        'NotasCredito
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(783, 210)
        Me.Controls.Add(Me.toolbar)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.CboMotanula)
        Me.Controls.Add(Me.LblDoc)
        Me.Controls.Add(Me.LblSerie)
        Me.Controls.Add(Me.LblTdoc)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NotasCredito"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Anular documento con nota de crédito"
        Me.toolbar.ResumeLayout(False)
        Me.toolbar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents LblTdoc As Label
    Friend WithEvents LblSerie As Label
    Friend WithEvents LblDoc As Label
    Friend WithEvents CboMotanula As ComboBox
    Friend WithEvents Label4 As Label
    Friend WithEvents toolbar As ToolStrip
    Friend WithEvents CmdSave As ToolStripButton
End Class
