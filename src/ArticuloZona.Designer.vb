<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ArticuloZona
    Inherits System.Windows.Forms.Form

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ArticuloZona))
        Me.toolbar = New System.Windows.Forms.ToolStrip()
        Me.CmdSave = New System.Windows.Forms.ToolStripButton()
        Me.LblZona = New System.Windows.Forms.Label()
        Me.TxtZona = New System.Windows.Forms.TextBox()
        Me.LblAlmacen = New System.Windows.Forms.Label()
        Me.TxtAlmacen = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.toolbar.SuspendLayout()
        Me.SuspendLayout()
        '
        'toolbar
        '
        Me.toolbar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.toolbar.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.toolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CmdSave})
        Me.toolbar.Location = New System.Drawing.Point(0, 0)
        Me.toolbar.Name = "toolbar"
        Me.toolbar.Size = New System.Drawing.Size(704, 39)
        Me.toolbar.TabIndex = 231
        Me.toolbar.Text = "ToolStrip1"
        '
        'CmdSave
        '
        Me.CmdSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CmdSave.Name = "CmdSave"
        Me.CmdSave.Size = New System.Drawing.Size(36, 36)
        Me.CmdSave.Text = "💾 Guardar"
        '
        'LblZona
        '
        Me.LblZona.Location = New System.Drawing.Point(251, 86)
        Me.LblZona.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblZona.Name = "LblZona"
        Me.LblZona.Size = New System.Drawing.Size(343, 20)
        Me.LblZona.TabIndex = 237
        Me.LblZona.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtZona
        '
        Me.TxtZona.Location = New System.Drawing.Point(139, 87)
        Me.TxtZona.Name = "TxtZona"
        Me.TxtZona.Size = New System.Drawing.Size(108, 20)
        Me.TxtZona.TabIndex = 233
        '
        'LblAlmacen
        '
        Me.LblAlmacen.Location = New System.Drawing.Point(251, 58)
        Me.LblAlmacen.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblAlmacen.Name = "LblAlmacen"
        Me.LblAlmacen.Size = New System.Drawing.Size(343, 20)
        Me.LblAlmacen.TabIndex = 236
        Me.LblAlmacen.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtAlmacen
        '
        Me.TxtAlmacen.Location = New System.Drawing.Point(139, 58)
        Me.TxtAlmacen.Name = "TxtAlmacen"
        Me.TxtAlmacen.Size = New System.Drawing.Size(108, 20)
        Me.TxtAlmacen.TabIndex = 232
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(16, 62)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(48, 13)
        Me.Label10.TabIndex = 235
        Me.Label10.Text = "Almacén"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 91)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(85, 13)
        Me.Label2.TabIndex = 234
        Me.Label2.Text = "Zona/Ubicación"
        '
        'ArticuloZona
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(704, 459)
        Me.Controls.Add(Me.LblZona)
        Me.Controls.Add(Me.TxtZona)
        Me.Controls.Add(Me.LblAlmacen)
        Me.Controls.Add(Me.TxtAlmacen)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.toolbar)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ArticuloZona"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Articulo Zona"
        Me.toolbar.ResumeLayout(False)
        Me.toolbar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents toolbar As ToolStrip
    Friend WithEvents CmdSave As ToolStripButton
    Friend WithEvents LblZona As Label
    Friend WithEvents TxtZona As TextBox
    Friend WithEvents LblAlmacen As Label
    Friend WithEvents TxtAlmacen As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents Label2 As Label
End Class
