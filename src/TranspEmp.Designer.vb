<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TranspEmp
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
        Me.txtRegistroMTC = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtDireccion = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtRazonSocial = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtRUC = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.lblId = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.ToolStrip = New System.Windows.Forms.ToolStrip
        Me.btnGuardar = New System.Windows.Forms.ToolStripButton
        Me.ChkActivo = New System.Windows.Forms.CheckBox
        Me.btnValidar = New System.Windows.Forms.Button
        Me.cboTipo = New System.Windows.Forms.ComboBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.lblUbi = New System.Windows.Forms.Label
        Me.txtUbigeo = New System.Windows.Forms.TextBox
        Me.lblUbiDesc = New System.Windows.Forms.Label
        Me.ToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtRegistroMTC
        '
        Me.txtRegistroMTC.Location = New System.Drawing.Point(125, 177)
        Me.txtRegistroMTC.MaxLength = 30
        Me.txtRegistroMTC.Name = "txtRegistroMTC"
        Me.txtRegistroMTC.Size = New System.Drawing.Size(190, 20)
        Me.txtRegistroMTC.TabIndex = 74
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(17, 180)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(71, 13)
        Me.Label7.TabIndex = 73
        Me.Label7.Text = "Registro MTC"
        '
        'txtDireccion
        '
        Me.txtDireccion.Location = New System.Drawing.Point(125, 116)
        Me.txtDireccion.MaxLength = 250
        Me.txtDireccion.Name = "txtDireccion"
        Me.txtDireccion.Size = New System.Drawing.Size(481, 20)
        Me.txtDireccion.TabIndex = 70
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(17, 119)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(55, 13)
        Me.Label5.TabIndex = 69
        Me.Label5.Text = "Dirección"
        '
        'txtRazonSocial
        '
        Me.txtRazonSocial.Location = New System.Drawing.Point(125, 90)
        Me.txtRazonSocial.MaxLength = 200
        Me.txtRazonSocial.Name = "txtRazonSocial"
        Me.txtRazonSocial.Size = New System.Drawing.Size(481, 20)
        Me.txtRazonSocial.TabIndex = 68
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(17, 93)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(73, 13)
        Me.Label4.TabIndex = 67
        Me.Label4.Text = "Razón Social"
        '
        'txtRUC
        '
        Me.txtRUC.Location = New System.Drawing.Point(125, 64)
        Me.txtRUC.MaxLength = 11
        Me.txtRUC.Name = "txtRUC"
        Me.txtRUC.Size = New System.Drawing.Size(190, 20)
        Me.txtRUC.TabIndex = 65
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(17, 67)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(30, 13)
        Me.Label2.TabIndex = 64
        Me.Label2.Text = "RUC"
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
        Me.ChkActivo.Size = New System.Drawing.Size(164, 17)
        Me.ChkActivo.TabIndex = 88
        Me.ChkActivo.Text = "El transportista esta activo?"
        Me.ChkActivo.UseVisualStyleBackColor = True
        '
        'btnValidar
        '
        Me.btnValidar.Location = New System.Drawing.Point(321, 62)
        Me.btnValidar.Name = "btnValidar"
        Me.btnValidar.Size = New System.Drawing.Size(90, 24)
        Me.btnValidar.TabIndex = 66
        Me.btnValidar.Text = "🔎 Validar"
        Me.btnValidar.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(17, 211)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(31, 13)
        Me.Label8.TabIndex = 75
        Me.Label8.Text = "Tipo"
        '
        'cboTipo
        '
        Me.cboTipo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTipo.FormattingEnabled = True
        Me.cboTipo.Items.AddRange(New Object() {"Propia (vehículos privados)", "Público con flota (vehículos públicos)", "Agencia (público, sin flota)"})
        Me.cboTipo.Location = New System.Drawing.Point(125, 208)
        Me.cboTipo.Name = "cboTipo"
        Me.cboTipo.Size = New System.Drawing.Size(300, 21)
        Me.cboTipo.TabIndex = 76
        '
        'lblUbi
        '
        Me.lblUbi.AutoSize = True
        Me.lblUbi.Location = New System.Drawing.Point(17, 148)
        Me.lblUbi.Name = "lblUbi"
        Me.lblUbi.Size = New System.Drawing.Size(40, 13)
        Me.lblUbi.Text = "Ubigeo"
        '
        'txtUbigeo
        '
        Me.txtUbigeo.Location = New System.Drawing.Point(125, 145)
        Me.txtUbigeo.MaxLength = 6
        Me.txtUbigeo.Name = "txtUbigeo"
        Me.txtUbigeo.Size = New System.Drawing.Size(90, 20)
        Me.txtUbigeo.TabIndex = 72
        '
        'lblUbiDesc
        '
        Me.lblUbiDesc.AutoSize = False
        Me.lblUbiDesc.ForeColor = System.Drawing.Color.DimGray
        Me.lblUbiDesc.Location = New System.Drawing.Point(225, 148)
        Me.lblUbiDesc.Name = "lblUbiDesc"
        Me.lblUbiDesc.Size = New System.Drawing.Size(390, 15)
        Me.lblUbiDesc.Text = "F2 para buscar el distrito"
        '
        'TranspEmp
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(631, 297)
        Me.Controls.Add(Me.cboTipo)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.txtUbigeo)
        Me.Controls.Add(Me.lblUbi)
        Me.Controls.Add(Me.lblUbiDesc)
        Me.Controls.Add(Me.btnValidar)
        Me.Controls.Add(Me.ChkActivo)
        Me.Controls.Add(Me.txtRegistroMTC)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtDireccion)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtRazonSocial)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtRUC)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblId)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ToolStrip)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "TranspEmp"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Transportista (empresa)"
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtRegistroMTC As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtDireccion As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtRazonSocial As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtRUC As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblId As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents btnGuardar As System.Windows.Forms.ToolStripButton
    Friend WithEvents ChkActivo As System.Windows.Forms.CheckBox
    Friend WithEvents btnValidar As System.Windows.Forms.Button
    Friend WithEvents cboTipo As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lblUbi As System.Windows.Forms.Label
    Friend WithEvents txtUbigeo As System.Windows.Forms.TextBox
    Friend WithEvents lblUbiDesc As System.Windows.Forms.Label
End Class
