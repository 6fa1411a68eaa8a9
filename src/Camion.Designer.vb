<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Camion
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Camion))
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.btnGuardar = New System.Windows.Forms.ToolStripButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblId = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtPlaca = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Txtregistro = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtDescripcion = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtAlto = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Txtlargo = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TxtAncho = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Txtmerma = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TxtVolumen = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Txtpeso = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtChofer = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.LblChofer = New System.Windows.Forms.Label()
        Me.ChkActivo = New System.Windows.Forms.CheckBox()
        Me.ToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip
        '
        Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnGuardar})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(626, 27)
        Me.ToolStrip.TabIndex = 33
        Me.ToolStrip.Text = "ToolStrip"
        '
        'btnGuardar
        '
        Me.btnGuardar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(24, 36)
        Me.btnGuardar.Text = "💾 Guardar"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(28, 44)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(16, 13)
        Me.Label1.TabIndex = 34
        Me.Label1.Text = "Id"
        '
        'lblId
        '
        Me.lblId.Location = New System.Drawing.Point(133, 38)
        Me.lblId.Name = "lblId"
        Me.lblId.Size = New System.Drawing.Size(100, 23)
        Me.lblId.TabIndex = 35
        Me.lblId.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(28, 78)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(37, 13)
        Me.Label2.TabIndex = 36
        Me.Label2.Text = "Placa "
        '
        'TxtPlaca
        '
        Me.TxtPlaca.Location = New System.Drawing.Point(136, 75)
        Me.TxtPlaca.MaxLength = 7
        Me.TxtPlaca.Name = "TxtPlaca"
        Me.TxtPlaca.Size = New System.Drawing.Size(190, 20)
        Me.TxtPlaca.TabIndex = 37
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(331, 77)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(100, 17)
        Me.Label3.TabIndex = 38
        Me.Label3.Text = "Ejem. ARG-690"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Txtregistro
        '
        Me.Txtregistro.Location = New System.Drawing.Point(136, 101)
        Me.Txtregistro.MaxLength = 30
        Me.Txtregistro.Name = "Txtregistro"
        Me.Txtregistro.Size = New System.Drawing.Size(190, 20)
        Me.Txtregistro.TabIndex = 40
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(28, 104)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(46, 13)
        Me.Label4.TabIndex = 39
        Me.Label4.Text = "Registro"
        '
        'TxtDescripcion
        '
        Me.TxtDescripcion.Location = New System.Drawing.Point(136, 127)
        Me.TxtDescripcion.MaxLength = 50
        Me.TxtDescripcion.Name = "TxtDescripcion"
        Me.TxtDescripcion.Size = New System.Drawing.Size(481, 20)
        Me.TxtDescripcion.TabIndex = 42
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(28, 130)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(63, 13)
        Me.Label5.TabIndex = 41
        Me.Label5.Text = "Descripción"
        '
        'txtAlto
        '
        Me.txtAlto.Location = New System.Drawing.Point(136, 188)
        Me.txtAlto.MaxLength = 30
        Me.txtAlto.Name = "txtAlto"
        Me.txtAlto.Size = New System.Drawing.Size(190, 20)
        Me.txtAlto.TabIndex = 44
        Me.txtAlto.Text = "0.00"
        Me.txtAlto.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(28, 191)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(25, 13)
        Me.Label6.TabIndex = 43
        Me.Label6.Text = "Alto"
        '
        'Txtlargo
        '
        Me.Txtlargo.Location = New System.Drawing.Point(136, 214)
        Me.Txtlargo.MaxLength = 30
        Me.Txtlargo.Name = "Txtlargo"
        Me.Txtlargo.Size = New System.Drawing.Size(190, 20)
        Me.Txtlargo.TabIndex = 46
        Me.Txtlargo.Text = "0.00"
        Me.Txtlargo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(28, 217)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(34, 13)
        Me.Label7.TabIndex = 45
        Me.Label7.Text = "Largo"
        '
        'TxtAncho
        '
        Me.TxtAncho.Location = New System.Drawing.Point(136, 240)
        Me.TxtAncho.MaxLength = 30
        Me.TxtAncho.Name = "TxtAncho"
        Me.TxtAncho.Size = New System.Drawing.Size(190, 20)
        Me.TxtAncho.TabIndex = 48
        Me.TxtAncho.Text = "0.00"
        Me.TxtAncho.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(28, 243)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(38, 13)
        Me.Label8.TabIndex = 47
        Me.Label8.Text = "Ancho"
        '
        'Txtmerma
        '
        Me.Txtmerma.Location = New System.Drawing.Point(376, 266)
        Me.Txtmerma.MaxLength = 30
        Me.Txtmerma.Name = "Txtmerma"
        Me.Txtmerma.Size = New System.Drawing.Size(80, 20)
        Me.Txtmerma.TabIndex = 50
        Me.Txtmerma.Text = "0.00"
        Me.Txtmerma.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(331, 269)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(39, 13)
        Me.Label9.TabIndex = 49
        Me.Label9.Text = "Merma"
        '
        'TxtVolumen
        '
        Me.TxtVolumen.Location = New System.Drawing.Point(136, 266)
        Me.TxtVolumen.MaxLength = 30
        Me.TxtVolumen.Name = "TxtVolumen"
        Me.TxtVolumen.Size = New System.Drawing.Size(190, 20)
        Me.TxtVolumen.TabIndex = 52
        Me.TxtVolumen.Text = "0.00"
        Me.TxtVolumen.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(28, 269)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(48, 13)
        Me.Label10.TabIndex = 51
        Me.Label10.Text = "Volumen"
        '
        'Txtpeso
        '
        Me.Txtpeso.Location = New System.Drawing.Point(136, 292)
        Me.Txtpeso.MaxLength = 30
        Me.Txtpeso.Name = "Txtpeso"
        Me.Txtpeso.Size = New System.Drawing.Size(190, 20)
        Me.Txtpeso.TabIndex = 54
        Me.Txtpeso.Text = "0.00"
        Me.Txtpeso.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(28, 295)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(31, 13)
        Me.Label11.TabIndex = 53
        Me.Label11.Text = "Peso"
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(133, 168)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(484, 17)
        Me.Label12.TabIndex = 55
        Me.Label12.Text = "Las dimensiones deben estar en centimetros"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(462, 267)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(155, 17)
        Me.Label13.TabIndex = 56
        Me.Label13.Text = "Indicar en porcentaje"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtChofer
        '
        Me.txtChofer.Location = New System.Drawing.Point(136, 332)
        Me.txtChofer.MaxLength = 30
        Me.txtChofer.Name = "txtChofer"
        Me.txtChofer.Size = New System.Drawing.Size(190, 20)
        Me.txtChofer.TabIndex = 58
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(28, 335)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(38, 13)
        Me.Label14.TabIndex = 57
        Me.Label14.Text = "Chofer"
        '
        'LblChofer
        '
        Me.LblChofer.Location = New System.Drawing.Point(334, 334)
        Me.LblChofer.Name = "LblChofer"
        Me.LblChofer.Size = New System.Drawing.Size(283, 17)
        Me.LblChofer.TabIndex = 59
        Me.LblChofer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ChkActivo
        '
        Me.ChkActivo.AutoSize = True
        Me.ChkActivo.Location = New System.Drawing.Point(136, 368)
        Me.ChkActivo.Name = "ChkActivo"
        Me.ChkActivo.Size = New System.Drawing.Size(133, 17)
        Me.ChkActivo.TabIndex = 60
        Me.ChkActivo.Text = "El camión esta activo?"
        Me.ChkActivo.UseVisualStyleBackColor = True
        '
        'GrpTransportista
        '
        Me.GrpTransportista.Controls.Add(Me.LblSelTrans)
        Me.GrpTransportista.Controls.Add(Me.CboTransportista)
        Me.GrpTransportista.Controls.Add(Me.LblModalidad)
        Me.GrpTransportista.Controls.Add(Me.LblRucTrans)
        Me.GrpTransportista.Controls.Add(Me.TxtRucTransportista)
        Me.GrpTransportista.Controls.Add(Me.LblRazonTrans)
        Me.GrpTransportista.Controls.Add(Me.TxtRazonSocialTransportista)
        Me.GrpTransportista.Controls.Add(Me.LblDirTrans)
        Me.GrpTransportista.Controls.Add(Me.TxtDireccionTransportista)
        Me.GrpTransportista.Controls.Add(Me.LblAyudaTrans)
        Me.GrpTransportista.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.GrpTransportista.ForeColor = System.Drawing.Color.FromArgb(33, 73, 117)
        Me.GrpTransportista.Location = New System.Drawing.Point(20, 400)
        Me.GrpTransportista.Name = "GrpTransportista"
        Me.GrpTransportista.Size = New System.Drawing.Size(586, 205)
        Me.GrpTransportista.TabIndex = 100
        Me.GrpTransportista.TabStop = False
        Me.GrpTransportista.Text = "Transportista (la modalidad SUNAT se hereda de su tipo)"
        '
        'LblSelTrans
        '
        Me.LblSelTrans.AutoSize = True
        Me.LblSelTrans.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblSelTrans.ForeColor = System.Drawing.Color.FromArgb(60, 80, 110)
        Me.LblSelTrans.Location = New System.Drawing.Point(15, 32)
        Me.LblSelTrans.Name = "LblSelTrans"
        Me.LblSelTrans.Text = "Transportista"
        '
        'CboTransportista
        '
        Me.CboTransportista.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboTransportista.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.CboTransportista.FormattingEnabled = True
        Me.CboTransportista.Location = New System.Drawing.Point(110, 28)
        Me.CboTransportista.Name = "CboTransportista"
        Me.CboTransportista.Size = New System.Drawing.Size(300, 25)
        Me.CboTransportista.TabIndex = 101
        '
        'LblModalidad
        '
        Me.LblModalidad.AutoSize = False
        Me.LblModalidad.Size = New System.Drawing.Size(140, 24)
        Me.LblModalidad.Location = New System.Drawing.Point(430, 26)
        Me.LblModalidad.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold)
        Me.LblModalidad.BackColor = System.Drawing.Color.FromArgb(225, 245, 238)
        Me.LblModalidad.ForeColor = System.Drawing.Color.FromArgb(15, 110, 86)
        Me.LblModalidad.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LblModalidad.Text = "🏠 Privado"
        Me.LblModalidad.Padding = New System.Windows.Forms.Padding(4)
        '
        'LblRucTrans
        '
        Me.LblRucTrans.AutoSize = True
        Me.LblRucTrans.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblRucTrans.ForeColor = System.Drawing.Color.FromArgb(60, 80, 110)
        Me.LblRucTrans.Location = New System.Drawing.Point(15, 66)
        Me.LblRucTrans.Name = "LblRucTrans"
        Me.LblRucTrans.Text = "RUC transportista"
        '
        'TxtRucTransportista
        '
        Me.TxtRucTransportista.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.TxtRucTransportista.Location = New System.Drawing.Point(15, 86)
        Me.TxtRucTransportista.Name = "TxtRucTransportista"
        Me.TxtRucTransportista.Size = New System.Drawing.Size(150, 25)
        Me.TxtRucTransportista.MaxLength = 11
        Me.TxtRucTransportista.ReadOnly = True
        Me.TxtRucTransportista.TabStop = False
        Me.TxtRucTransportista.BackColor = System.Drawing.Color.FromArgb(245, 247, 250)
        '
        'LblRazonTrans
        '
        Me.LblRazonTrans.AutoSize = True
        Me.LblRazonTrans.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblRazonTrans.ForeColor = System.Drawing.Color.FromArgb(60, 80, 110)
        Me.LblRazonTrans.Location = New System.Drawing.Point(178, 66)
        Me.LblRazonTrans.Name = "LblRazonTrans"
        Me.LblRazonTrans.Text = "Razón social"
        '
        'TxtRazonSocialTransportista
        '
        Me.TxtRazonSocialTransportista.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.TxtRazonSocialTransportista.Location = New System.Drawing.Point(180, 86)
        Me.TxtRazonSocialTransportista.Name = "TxtRazonSocialTransportista"
        Me.TxtRazonSocialTransportista.Size = New System.Drawing.Size(390, 25)
        Me.TxtRazonSocialTransportista.ReadOnly = True
        Me.TxtRazonSocialTransportista.TabStop = False
        Me.TxtRazonSocialTransportista.BackColor = System.Drawing.Color.FromArgb(245, 247, 250)
        '
        'LblDirTrans
        '
        Me.LblDirTrans.AutoSize = True
        Me.LblDirTrans.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblDirTrans.ForeColor = System.Drawing.Color.FromArgb(60, 80, 110)
        Me.LblDirTrans.Location = New System.Drawing.Point(15, 124)
        Me.LblDirTrans.Name = "LblDirTrans"
        Me.LblDirTrans.Text = "Dirección fiscal"
        '
        'TxtDireccionTransportista
        '
        Me.TxtDireccionTransportista.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.TxtDireccionTransportista.Location = New System.Drawing.Point(15, 144)
        Me.TxtDireccionTransportista.Name = "TxtDireccionTransportista"
        Me.TxtDireccionTransportista.Size = New System.Drawing.Size(555, 25)
        Me.TxtDireccionTransportista.ReadOnly = True
        Me.TxtDireccionTransportista.TabStop = False
        Me.TxtDireccionTransportista.BackColor = System.Drawing.Color.FromArgb(245, 247, 250)
        '
        'LblAyudaTrans
        '
        Me.LblAyudaTrans.AutoSize = True
        Me.LblAyudaTrans.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Italic)
        Me.LblAyudaTrans.ForeColor = System.Drawing.Color.FromArgb(130, 145, 165)
        Me.LblAyudaTrans.Location = New System.Drawing.Point(15, 180)
        Me.LblAyudaTrans.Name = "LblAyudaTrans"
        Me.LblAyudaTrans.Text = "Propia → modalidad 02 Privado. Público con flota / Agencia → modalidad 01 Público. Se registra en el maestro de transportistas."
        '
        'Camion
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(626, 620)
        Me.Controls.Add(Me.GrpTransportista)
        Me.Controls.Add(Me.ChkActivo)
        Me.Controls.Add(Me.LblChofer)
        Me.Controls.Add(Me.txtChofer)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Txtpeso)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.TxtVolumen)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Txtmerma)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.TxtAncho)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Txtlargo)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtAlto)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.TxtDescripcion)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Txtregistro)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TxtPlaca)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblId)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ToolStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Camion"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Camión"
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents btnGuardar As System.Windows.Forms.ToolStripButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblId As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TxtPlaca As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Txtregistro As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TxtDescripcion As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtAlto As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Txtlargo As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TxtAncho As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Txtmerma As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents TxtVolumen As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Txtpeso As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As Label
    Friend WithEvents Label13 As Label
    Friend WithEvents txtChofer As TextBox
    Friend WithEvents Label14 As Label
    Friend WithEvents LblChofer As Label
    Friend WithEvents ChkActivo As CheckBox

    ' Transportista por maestro (el tipo del transportista define la modalidad
    ' SUNAT del traslado en la GRE — ya no se pide por camión)
    Friend WithEvents GrpTransportista As New GroupBox()
    Friend WithEvents LblSelTrans As New Label()
    Friend WithEvents CboTransportista As New ComboBox()
    Friend WithEvents LblModalidad As New Label()
    Friend WithEvents LblRucTrans As New Label()
    Friend WithEvents TxtRucTransportista As New TextBox()
    Friend WithEvents LblRazonTrans As New Label()
    Friend WithEvents TxtRazonSocialTransportista As New TextBox()
    Friend WithEvents LblDirTrans As New Label()
    Friend WithEvents TxtDireccionTransportista As New TextBox()
    Friend WithEvents LblAyudaTrans As New Label()
End Class
