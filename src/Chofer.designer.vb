<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Chofer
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
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Chofer))
		Me.TxtLicencia = New System.Windows.Forms.TextBox()
		Me.Label7 = New System.Windows.Forms.Label()
		Me.txtDNI = New System.Windows.Forms.TextBox()
		Me.Label6 = New System.Windows.Forms.Label()
		Me.TxtEmail = New System.Windows.Forms.TextBox()
		Me.Label5 = New System.Windows.Forms.Label()
		Me.TxtApellidos = New System.Windows.Forms.TextBox()
		Me.Label4 = New System.Windows.Forms.Label()
		Me.TxtNombres = New System.Windows.Forms.TextBox()
		Me.Label2 = New System.Windows.Forms.Label()
		Me.lblId = New System.Windows.Forms.Label()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.ToolStrip = New System.Windows.Forms.ToolStrip()
		Me.btnGuardar = New System.Windows.Forms.ToolStripButton()
		Me.ChkActivo = New System.Windows.Forms.CheckBox()
		Me.ToolStrip.SuspendLayout()
		Me.SuspendLayout()
		'
		'TxtLicencia
		'
		Me.TxtLicencia.Location = New System.Drawing.Point(125, 203)
		Me.TxtLicencia.MaxLength = 12
		Me.TxtLicencia.Name = "TxtLicencia"
		Me.TxtLicencia.Size = New System.Drawing.Size(190, 20)
		Me.TxtLicencia.TabIndex = 74
		'
		'Label7
		'
		Me.Label7.AutoSize = True
		Me.Label7.Location = New System.Drawing.Point(17, 206)
		Me.Label7.Name = "Label7"
		Me.Label7.Size = New System.Drawing.Size(47, 13)
		Me.Label7.TabIndex = 73
		Me.Label7.Text = "Licencia"
		'
		'txtDNI
		'
		Me.txtDNI.Location = New System.Drawing.Point(125, 177)
		Me.txtDNI.MaxLength = 11
		Me.txtDNI.Name = "txtDNI"
		Me.txtDNI.Size = New System.Drawing.Size(190, 20)
		Me.txtDNI.TabIndex = 72
		'
		'Label6
		'
		Me.Label6.AutoSize = True
		Me.Label6.Location = New System.Drawing.Point(17, 180)
		Me.Label6.Name = "Label6"
		Me.Label6.Size = New System.Drawing.Size(70, 13)
		Me.Label6.TabIndex = 71
		Me.Label6.Text = "Identificación"
		'
		'TxtEmail
		'
		Me.TxtEmail.Location = New System.Drawing.Point(125, 116)
		Me.TxtEmail.MaxLength = 50
		Me.TxtEmail.Name = "TxtEmail"
		Me.TxtEmail.Size = New System.Drawing.Size(481, 20)
		Me.TxtEmail.TabIndex = 70
		'
		'Label5
		'
		Me.Label5.AutoSize = True
		Me.Label5.Location = New System.Drawing.Point(17, 119)
		Me.Label5.Name = "Label5"
		Me.Label5.Size = New System.Drawing.Size(32, 13)
		Me.Label5.TabIndex = 69
		Me.Label5.Text = "Email"
		'
		'TxtApellidos
		'
		Me.TxtApellidos.Location = New System.Drawing.Point(125, 90)
		Me.TxtApellidos.MaxLength = 50
		Me.TxtApellidos.Name = "TxtApellidos"
		Me.TxtApellidos.Size = New System.Drawing.Size(481, 20)
		Me.TxtApellidos.TabIndex = 68
		'
		'Label4
		'
		Me.Label4.AutoSize = True
		Me.Label4.Location = New System.Drawing.Point(17, 93)
		Me.Label4.Name = "Label4"
		Me.Label4.Size = New System.Drawing.Size(49, 13)
		Me.Label4.TabIndex = 67
		Me.Label4.Text = "Apellidos"
		'
		'TxtNombres
		'
		Me.TxtNombres.Location = New System.Drawing.Point(125, 64)
		Me.TxtNombres.MaxLength = 50
		Me.TxtNombres.Name = "TxtNombres"
		Me.TxtNombres.Size = New System.Drawing.Size(481, 20)
		Me.TxtNombres.TabIndex = 65
		'
		'Label2
		'
		Me.Label2.AutoSize = True
		Me.Label2.Location = New System.Drawing.Point(17, 67)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(49, 13)
		Me.Label2.TabIndex = 64
		Me.Label2.Text = "Nombres"
		'
		'lblId
		'
		Me.lblId.Location = New System.Drawing.Point(122, 27)
		Me.lblId.Name = "lblId"
		Me.lblId.Size = New System.Drawing.Size(100, 23)
		Me.lblId.TabIndex = 63
		Me.lblId.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'Label1
		'
		Me.Label1.AutoSize = True
		Me.Label1.Location = New System.Drawing.Point(17, 33)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(16, 13)
		Me.Label1.TabIndex = 62
		Me.Label1.Text = "Id"
		'
		'ToolStrip
		'
		Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
		Me.ToolStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
		Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnGuardar})
		Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
		Me.ToolStrip.Name = "ToolStrip"
		Me.ToolStrip.Size = New System.Drawing.Size(631, 27)
		Me.ToolStrip.TabIndex = 61
		Me.ToolStrip.Text = "ToolStrip"
		'
		'btnGuardar
		'
		Me.btnGuardar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
		Me.btnGuardar.Name = "btnGuardar"
		Me.btnGuardar.Size = New System.Drawing.Size(24, 36)
		Me.btnGuardar.Text = "💾 Guardar"
		'
		'ChkActivo
		'
		Me.ChkActivo.AutoSize = True
		Me.ChkActivo.Location = New System.Drawing.Point(125, 242)
		Me.ChkActivo.Name = "ChkActivo"
		Me.ChkActivo.Size = New System.Drawing.Size(133, 17)
		Me.ChkActivo.TabIndex = 88
		Me.ChkActivo.Text = "El camión esta activo?"
		Me.ChkActivo.UseVisualStyleBackColor = True
		'
		'Chofer
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(631, 297)
		Me.Controls.Add(Me.ChkActivo)
		Me.Controls.Add(Me.TxtLicencia)
		Me.Controls.Add(Me.Label7)
		Me.Controls.Add(Me.txtDNI)
		Me.Controls.Add(Me.Label6)
		Me.Controls.Add(Me.TxtEmail)
		Me.Controls.Add(Me.Label5)
		Me.Controls.Add(Me.TxtApellidos)
		Me.Controls.Add(Me.Label4)
		Me.Controls.Add(Me.TxtNombres)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.lblId)
		Me.Controls.Add(Me.Label1)
		Me.Controls.Add(Me.ToolStrip)
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Margin = New System.Windows.Forms.Padding(2)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "Chofer"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Chofer"
		Me.ToolStrip.ResumeLayout(False)
		Me.ToolStrip.PerformLayout()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub

	Friend WithEvents TxtLicencia As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents txtDNI As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents TxtEmail As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents TxtApellidos As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents TxtNombres As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents lblId As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents ToolStrip As ToolStrip
    Friend WithEvents btnGuardar As ToolStripButton
    Friend WithEvents ChkActivo As CheckBox
End Class
