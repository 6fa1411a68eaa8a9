<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class PlanificadorCamionesManual
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PlanificadorCamionesManual))
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.BtnAsignar = New System.Windows.Forms.ToolStripButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cboZona = New System.Windows.Forms.ComboBox()
        Me.LblPlaca = New System.Windows.Forms.Label()
        Me.TxtCamion = New System.Windows.Forms.TextBox()
        Me.LblChofer = New System.Windows.Forms.Label()
        Me.ToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip
        '
        Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BtnAsignar})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(698, 27)
        Me.ToolStrip.TabIndex = 32
        Me.ToolStrip.Text = "ToolStrip"
        '
        'BtnAsignar
        '
        Me.BtnAsignar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.BtnAsignar.Name = "BtnAsignar"
        Me.BtnAsignar.Size = New System.Drawing.Size(24, 36)
        Me.BtnAsignar.Text = "🔄 Cambiar Camión"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 77)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(90, 13)
        Me.Label2.TabIndex = 34
        Me.Label2.Text = "Zonas habilitadas"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 104)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 13)
        Me.Label3.TabIndex = 35
        Me.Label3.Text = "Camiones"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 133)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(38, 13)
        Me.Label4.TabIndex = 36
        Me.Label4.Text = "Chofer"
        '
        'cboZona
        '
        Me.cboZona.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboZona.FormattingEnabled = True
        Me.cboZona.Location = New System.Drawing.Point(136, 74)
        Me.cboZona.Name = "cboZona"
        Me.cboZona.Size = New System.Drawing.Size(280, 21)
        Me.cboZona.TabIndex = 37
        '
        'LblPlaca
        '
        Me.LblPlaca.AutoSize = True
        Me.LblPlaca.Location = New System.Drawing.Point(294, 104)
        Me.LblPlaca.Name = "LblPlaca"
        Me.LblPlaca.Size = New System.Drawing.Size(34, 13)
        Me.LblPlaca.TabIndex = 39
        Me.LblPlaca.Text = "Placa"
        '
        'TxtCamion
        '
        Me.TxtCamion.Location = New System.Drawing.Point(136, 101)
        Me.TxtCamion.Name = "TxtCamion"
        Me.TxtCamion.Size = New System.Drawing.Size(152, 20)
        Me.TxtCamion.TabIndex = 40
        '
        'LblChofer
        '
        Me.LblChofer.AutoSize = True
        Me.LblChofer.Location = New System.Drawing.Point(133, 133)
        Me.LblChofer.Name = "LblChofer"
        Me.LblChofer.Size = New System.Drawing.Size(92, 13)
        Me.LblChofer.TabIndex = 41
        Me.LblChofer.Text = "Nombre de chofer"
        '
        'PlanificadoresAsignarCamionesManual
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(698, 258)
        Me.Controls.Add(Me.LblChofer)
        Me.Controls.Add(Me.TxtCamion)
        Me.Controls.Add(Me.LblPlaca)
        Me.Controls.Add(Me.cboZona)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ToolStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PlanificadoresAsignarCamionesManual"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Asignación manual de camiones por ruta."
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip As ToolStrip
    Friend WithEvents BtnAsignar As ToolStripButton
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents cboZona As ComboBox
    Friend WithEvents LblPlaca As Label
    Friend WithEvents TxtCamion As TextBox
    Friend WithEvents LblChofer As Label
End Class
