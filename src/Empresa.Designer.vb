<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Empresa
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'Form reemplaza a la clase base para limpiar la lista de componentes.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Empresa))
        Me.toolbar = New System.Windows.Forms.ToolStrip()
        Me.btnSave = New System.Windows.Forms.ToolStripButton()
        Me.btnExtensiones = New System.Windows.Forms.ToolStripButton()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TxtRuc = New System.Windows.Forms.TextBox()
        Me.TxtTelefonos = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Txtrs = New System.Windows.Forms.TextBox()
        Me.TxtContacto = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxtDir = New System.Windows.Forms.TextBox()
        Me.TxtNomcom = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtDir2 = New System.Windows.Forms.TextBox()
        Me.LblEmail = New System.Windows.Forms.Label()
        Me.TxtEmail = New System.Windows.Forms.TextBox()
        Me.LblNumDir = New System.Windows.Forms.Label()
        Me.TxtNumDir = New System.Windows.Forms.TextBox()
        Me.LblUbigeo = New System.Windows.Forms.Label()
        Me.TxtUbigeo = New System.Windows.Forms.TextBox()
        Me.LblUbigeoDesc = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.TxtAgradecimiento = New System.Windows.Forms.TextBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ChkAgradece = New System.Windows.Forms.CheckBox()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.TxtCondiciones = New System.Windows.Forms.TextBox()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.ChkCondicionar = New System.Windows.Forms.CheckBox()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.TxtSugerencias = New System.Windows.Forms.TextBox()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.ChkSugiere = New System.Windows.Forms.CheckBox()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.chkDespachos = New System.Windows.Forms.CheckBox()
        Me.chkscan = New System.Windows.Forms.CheckBox()
        Me.ChkElectronica = New System.Windows.Forms.CheckBox()
        Me.chklp = New System.Windows.Forms.CheckBox()
        Me.ChkValidaSet = New System.Windows.Forms.CheckBox()
        Me.Chksynck = New System.Windows.Forms.CheckBox()
        Me.Chkanticipo = New System.Windows.Forms.CheckBox()
        Me.chkValidapre = New System.Windows.Forms.CheckBox()
        Me.chkEstado = New System.Windows.Forms.CheckBox()
        Me.chkCupones = New System.Windows.Forms.CheckBox()
        Me.chkTactil = New System.Windows.Forms.CheckBox()
        Me.chkTempo = New System.Windows.Forms.CheckBox()
        Me.LblFactorCup = New System.Windows.Forms.Label()
        Me.NudFactorCup = New System.Windows.Forms.NumericUpDown()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.CmdExaminar = New System.Windows.Forms.Button()
        Me.pic_foto = New System.Windows.Forms.PictureBox()
        Me.toolbar.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        CType(Me.NudFactorCup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage6.SuspendLayout()
        CType(Me.pic_foto, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'toolbar
        '
        Me.toolbar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.toolbar.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.toolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnSave, Me.btnExtensiones})
        Me.toolbar.Location = New System.Drawing.Point(0, 0)
        Me.toolbar.Name = "toolbar"
        Me.toolbar.Size = New System.Drawing.Size(795, 39)
        Me.toolbar.TabIndex = 230
        Me.toolbar.Text = "ToolStrip1"
        '
        'btnSave
        '
        Me.btnSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnSave.ForeColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(62, Byte), Integer), CType(CType(80, Byte), Integer))
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(80, 36)
        Me.btnSave.Text = "💾 Guardar"
        Me.btnSave.ToolTipText = "Guardar configuración de la empresa"
        '
        'btnExtensiones
        '
        Me.btnExtensiones.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnExtensiones.ForeColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(62, Byte), Integer), CType(CType(80, Byte), Integer))
        Me.btnExtensiones.Name = "btnExtensiones"
        Me.btnExtensiones.Size = New System.Drawing.Size(93, 36)
        Me.btnExtensiones.Text = "⚙ Extensiones"
        Me.btnExtensiones.ToolTipText = "Gestionar extensiones de esta empresa"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Controls.Add(Me.TabPage6)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 39)
        Me.TabControl1.Margin = New System.Windows.Forms.Padding(2)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(795, 337)
        Me.TabControl1.TabIndex = 231
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.TxtRuc)
        Me.TabPage1.Controls.Add(Me.TxtTelefonos)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.Label7)
        Me.TabPage1.Controls.Add(Me.Txtrs)
        Me.TabPage1.Controls.Add(Me.TxtContacto)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.Label6)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.TxtDir)
        Me.TabPage1.Controls.Add(Me.TxtNomcom)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.txtDir2)
        Me.TabPage1.Controls.Add(Me.LblEmail)
        Me.TabPage1.Controls.Add(Me.TxtEmail)
        Me.TabPage1.Controls.Add(Me.LblNumDir)
        Me.TabPage1.Controls.Add(Me.TxtNumDir)
        Me.TabPage1.Controls.Add(Me.LblUbigeo)
        Me.TabPage1.Controls.Add(Me.TxtUbigeo)
        Me.TabPage1.Controls.Add(Me.LblUbigeoDesc)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Margin = New System.Windows.Forms.Padding(2)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(2)
        Me.TabPage1.Size = New System.Drawing.Size(787, 311)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Registro de empresa"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TxtRuc
        '
        Me.TxtRuc.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtRuc.Location = New System.Drawing.Point(112, 11)
        Me.TxtRuc.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtRuc.MaxLength = 15
        Me.TxtRuc.Name = "TxtRuc"
        Me.TxtRuc.Size = New System.Drawing.Size(154, 23)
        Me.TxtRuc.TabIndex = 1
        '
        'TxtTelefonos
        '
        Me.TxtTelefonos.Location = New System.Drawing.Point(112, 150)
        Me.TxtTelefonos.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtTelefonos.MaxLength = 50
        Me.TxtTelefonos.Name = "TxtTelefonos"
        Me.TxtTelefonos.Size = New System.Drawing.Size(363, 20)
        Me.TxtTelefonos.TabIndex = 13
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 11)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(40, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "id/Ruc"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(11, 153)
        Me.Label7.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(54, 13)
        Me.Label7.TabIndex = 12
        Me.Label7.Text = "Telefonos"
        '
        'Txtrs
        '
        Me.Txtrs.Location = New System.Drawing.Point(112, 36)
        Me.Txtrs.Margin = New System.Windows.Forms.Padding(2)
        Me.Txtrs.MaxLength = 100
        Me.Txtrs.Name = "Txtrs"
        Me.Txtrs.Size = New System.Drawing.Size(363, 20)
        Me.Txtrs.TabIndex = 3
        '
        'TxtContacto
        '
        Me.TxtContacto.Location = New System.Drawing.Point(112, 128)
        Me.TxtContacto.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtContacto.MaxLength = 100
        Me.TxtContacto.Name = "TxtContacto"
        Me.TxtContacto.Size = New System.Drawing.Size(363, 20)
        Me.TxtContacto.TabIndex = 11
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 38)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(70, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Razón Social"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(11, 130)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(50, 13)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "Contacto"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(9, 61)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(52, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Dirección"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(11, 107)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(93, 13)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Nombre Comercial"
        '
        'TxtDir
        '
        Me.TxtDir.Location = New System.Drawing.Point(112, 58)
        Me.TxtDir.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtDir.MaxLength = 100
        Me.TxtDir.Name = "TxtDir"
        Me.TxtDir.Size = New System.Drawing.Size(363, 20)
        Me.TxtDir.TabIndex = 5
        '
        'TxtNomcom
        '
        Me.TxtNomcom.Location = New System.Drawing.Point(112, 105)
        Me.TxtNomcom.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtNomcom.MaxLength = 100
        Me.TxtNomcom.Name = "TxtNomcom"
        Me.TxtNomcom.Size = New System.Drawing.Size(363, 20)
        Me.TxtNomcom.TabIndex = 9
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(9, 84)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(73, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Dir. Extención"
        '
        'txtDir2
        '
        Me.txtDir2.Location = New System.Drawing.Point(112, 81)
        Me.txtDir2.Margin = New System.Windows.Forms.Padding(2)
        Me.txtDir2.MaxLength = 100
        Me.txtDir2.Name = "txtDir2"
        Me.txtDir2.Size = New System.Drawing.Size(363, 20)
        Me.txtDir2.TabIndex = 7
        '
        'LblEmail
        '
        Me.LblEmail.AutoSize = True
        Me.LblEmail.Location = New System.Drawing.Point(9, 176)
        Me.LblEmail.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblEmail.Name = "LblEmail"
        Me.LblEmail.Size = New System.Drawing.Size(35, 13)
        Me.LblEmail.TabIndex = 70
        Me.LblEmail.Text = "E-mail"
        '
        'TxtEmail
        '
        Me.TxtEmail.Location = New System.Drawing.Point(112, 173)
        Me.TxtEmail.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtEmail.MaxLength = 100
        Me.TxtEmail.Name = "TxtEmail"
        Me.TxtEmail.Size = New System.Drawing.Size(363, 20)
        Me.TxtEmail.TabIndex = 71
        '
        'LblNumDir
        '
        Me.LblNumDir.AutoSize = True
        Me.LblNumDir.Location = New System.Drawing.Point(11, 196)
        Me.LblNumDir.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblNumDir.Name = "LblNumDir"
        Me.LblNumDir.Size = New System.Drawing.Size(75, 13)
        Me.LblNumDir.TabIndex = 72
        Me.LblNumDir.Text = "Nro. Dirección"
        '
        'TxtNumDir
        '
        Me.TxtNumDir.Location = New System.Drawing.Point(112, 196)
        Me.TxtNumDir.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtNumDir.MaxLength = 10
        Me.TxtNumDir.Name = "TxtNumDir"
        Me.TxtNumDir.Size = New System.Drawing.Size(76, 20)
        Me.TxtNumDir.TabIndex = 73
        '
        'LblUbigeo
        '
        Me.LblUbigeo.AutoSize = True
        Me.LblUbigeo.Location = New System.Drawing.Point(9, 221)
        Me.LblUbigeo.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblUbigeo.Name = "LblUbigeo"
        Me.LblUbigeo.Size = New System.Drawing.Size(73, 13)
        Me.LblUbigeo.TabIndex = 74
        Me.LblUbigeo.Text = "Ubigeo / Dist."
        '
        'TxtUbigeo
        '
        Me.TxtUbigeo.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TxtUbigeo.Location = New System.Drawing.Point(112, 219)
        Me.TxtUbigeo.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtUbigeo.MaxLength = 6
        Me.TxtUbigeo.Name = "TxtUbigeo"
        Me.TxtUbigeo.Size = New System.Drawing.Size(76, 20)
        Me.TxtUbigeo.TabIndex = 75
        '
        'LblUbigeoDesc
        '
        Me.LblUbigeoDesc.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblUbigeoDesc.Location = New System.Drawing.Point(192, 222)
        Me.LblUbigeoDesc.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblUbigeoDesc.Name = "LblUbigeoDesc"
        Me.LblUbigeoDesc.Size = New System.Drawing.Size(290, 14)
        Me.LblUbigeoDesc.TabIndex = 76
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Panel2)
        Me.TabPage2.Controls.Add(Me.Panel1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Margin = New System.Windows.Forms.Padding(2)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(2)
        Me.TabPage2.Size = New System.Drawing.Size(787, 311)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Texto de agradecimiento"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.TxtAgradecimiento)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(2, 26)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(2)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(783, 283)
        Me.Panel2.TabIndex = 1
        '
        'TxtAgradecimiento
        '
        Me.TxtAgradecimiento.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtAgradecimiento.Location = New System.Drawing.Point(0, 0)
        Me.TxtAgradecimiento.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtAgradecimiento.MaxLength = 50
        Me.TxtAgradecimiento.Multiline = True
        Me.TxtAgradecimiento.Name = "TxtAgradecimiento"
        Me.TxtAgradecimiento.Size = New System.Drawing.Size(783, 283)
        Me.TxtAgradecimiento.TabIndex = 9
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ChkAgradece)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(2, 2)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(2)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(783, 24)
        Me.Panel1.TabIndex = 0
        '
        'ChkAgradece
        '
        Me.ChkAgradece.AutoSize = True
        Me.ChkAgradece.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ChkAgradece.Location = New System.Drawing.Point(20, 3)
        Me.ChkAgradece.Name = "ChkAgradece"
        Me.ChkAgradece.Size = New System.Drawing.Size(105, 17)
        Me.ChkAgradece.TabIndex = 8
        Me.ChkAgradece.Text = "Agradecimiento?"
        Me.ChkAgradece.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ChkAgradece.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.Panel3)
        Me.TabPage3.Controls.Add(Me.Panel4)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Margin = New System.Windows.Forms.Padding(2)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(2)
        Me.TabPage3.Size = New System.Drawing.Size(787, 311)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Texto de condiciones"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.TxtCondiciones)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(2, 26)
        Me.Panel3.Margin = New System.Windows.Forms.Padding(2)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(783, 283)
        Me.Panel3.TabIndex = 3
        '
        'TxtCondiciones
        '
        Me.TxtCondiciones.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtCondiciones.Location = New System.Drawing.Point(0, 0)
        Me.TxtCondiciones.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtCondiciones.MaxLength = 2500
        Me.TxtCondiciones.Multiline = True
        Me.TxtCondiciones.Name = "TxtCondiciones"
        Me.TxtCondiciones.Size = New System.Drawing.Size(783, 283)
        Me.TxtCondiciones.TabIndex = 11
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.ChkCondicionar)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel4.Location = New System.Drawing.Point(2, 2)
        Me.Panel4.Margin = New System.Windows.Forms.Padding(2)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(783, 24)
        Me.Panel4.TabIndex = 2
        '
        'ChkCondicionar
        '
        Me.ChkCondicionar.AutoSize = True
        Me.ChkCondicionar.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ChkCondicionar.Location = New System.Drawing.Point(4, 3)
        Me.ChkCondicionar.Name = "ChkCondicionar"
        Me.ChkCondicionar.Size = New System.Drawing.Size(90, 17)
        Me.ChkCondicionar.TabIndex = 59
        Me.ChkCondicionar.Text = "Condiciones?"
        Me.ChkCondicionar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ChkCondicionar.UseVisualStyleBackColor = True
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.Panel5)
        Me.TabPage4.Controls.Add(Me.Panel6)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Margin = New System.Windows.Forms.Padding(2)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(2)
        Me.TabPage4.Size = New System.Drawing.Size(787, 311)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Texto de sugerencias"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.TxtSugerencias)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel5.Location = New System.Drawing.Point(2, 26)
        Me.Panel5.Margin = New System.Windows.Forms.Padding(2)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(783, 283)
        Me.Panel5.TabIndex = 5
        '
        'TxtSugerencias
        '
        Me.TxtSugerencias.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtSugerencias.Location = New System.Drawing.Point(0, 0)
        Me.TxtSugerencias.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtSugerencias.MaxLength = 2500
        Me.TxtSugerencias.Multiline = True
        Me.TxtSugerencias.Name = "TxtSugerencias"
        Me.TxtSugerencias.Size = New System.Drawing.Size(783, 283)
        Me.TxtSugerencias.TabIndex = 13
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.ChkSugiere)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel6.Location = New System.Drawing.Point(2, 2)
        Me.Panel6.Margin = New System.Windows.Forms.Padding(2)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(783, 24)
        Me.Panel6.TabIndex = 4
        '
        'ChkSugiere
        '
        Me.ChkSugiere.AutoSize = True
        Me.ChkSugiere.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ChkSugiere.Location = New System.Drawing.Point(4, 4)
        Me.ChkSugiere.Name = "ChkSugiere"
        Me.ChkSugiere.Size = New System.Drawing.Size(91, 17)
        Me.ChkSugiere.TabIndex = 12
        Me.ChkSugiere.Text = "Sugerencias?"
        Me.ChkSugiere.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ChkSugiere.UseVisualStyleBackColor = True
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.chkDespachos)
        Me.TabPage5.Controls.Add(Me.chkscan)
        Me.TabPage5.Controls.Add(Me.ChkElectronica)
        Me.TabPage5.Controls.Add(Me.chklp)
        Me.TabPage5.Controls.Add(Me.ChkValidaSet)
        Me.TabPage5.Controls.Add(Me.Chksynck)
        Me.TabPage5.Controls.Add(Me.Chkanticipo)
        Me.TabPage5.Controls.Add(Me.chkValidapre)
        Me.TabPage5.Controls.Add(Me.chkEstado)
        Me.TabPage5.Controls.Add(Me.chkCupones)
        Me.TabPage5.Controls.Add(Me.chkTactil)
        Me.TabPage5.Controls.Add(Me.chkTempo)
        Me.TabPage5.Controls.Add(Me.LblFactorCup)
        Me.TabPage5.Controls.Add(Me.NudFactorCup)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Margin = New System.Windows.Forms.Padding(2)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Padding = New System.Windows.Forms.Padding(2)
        Me.TabPage5.Size = New System.Drawing.Size(787, 311)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "Estados"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'chkDespachos
        '
        Me.chkDespachos.AutoSize = True
        Me.chkDespachos.Location = New System.Drawing.Point(5, 183)
        Me.chkDespachos.Name = "chkDespachos"
        Me.chkDespachos.Size = New System.Drawing.Size(144, 17)
        Me.chkDespachos.TabIndex = 67
        Me.chkDespachos.Text = "Despachos programados"
        Me.chkDespachos.UseVisualStyleBackColor = True
        '
        'chkscan
        '
        Me.chkscan.AutoSize = True
        Me.chkscan.Location = New System.Drawing.Point(5, 159)
        Me.chkscan.Name = "chkscan"
        Me.chkscan.Size = New System.Drawing.Size(98, 17)
        Me.chkscan.TabIndex = 66
        Me.chkscan.Text = "Utilizar escaner"
        Me.chkscan.UseVisualStyleBackColor = True
        '
        'ChkElectronica
        '
        Me.ChkElectronica.AutoSize = True
        Me.ChkElectronica.Location = New System.Drawing.Point(6, 136)
        Me.ChkElectronica.Name = "ChkElectronica"
        Me.ChkElectronica.Size = New System.Drawing.Size(146, 17)
        Me.ChkElectronica.TabIndex = 65
        Me.ChkElectronica.Text = "Emitir Factura Electronica"
        Me.ChkElectronica.UseVisualStyleBackColor = True
        '
        'chklp
        '
        Me.chklp.AutoSize = True
        Me.chklp.Location = New System.Drawing.Point(6, 6)
        Me.chklp.Name = "chklp"
        Me.chklp.Size = New System.Drawing.Size(202, 17)
        Me.chklp.TabIndex = 7
        Me.chklp.Text = "Trabajar en modo restaurante y bares"
        Me.chklp.UseVisualStyleBackColor = True
        '
        'ChkValidaSet
        '
        Me.ChkValidaSet.AutoSize = True
        Me.ChkValidaSet.Location = New System.Drawing.Point(6, 84)
        Me.ChkValidaSet.Name = "ChkValidaSet"
        Me.ChkValidaSet.Size = New System.Drawing.Size(147, 17)
        Me.ChkValidaSet.TabIndex = 64
        Me.ChkValidaSet.Text = "Validar Set/Componentes"
        Me.ChkValidaSet.UseVisualStyleBackColor = True
        '
        'Chksynck
        '
        Me.Chksynck.AutoSize = True
        Me.Chksynck.Location = New System.Drawing.Point(6, 110)
        Me.Chksynck.Name = "Chksynck"
        Me.Chksynck.Size = New System.Drawing.Size(139, 17)
        Me.Chksynck.TabIndex = 63
        Me.Chksynck.Text = "Sincronizar con servidor"
        Me.Chksynck.UseVisualStyleBackColor = True
        '
        'Chkanticipo
        '
        Me.Chkanticipo.AutoSize = True
        Me.Chkanticipo.Location = New System.Drawing.Point(6, 32)
        Me.Chkanticipo.Name = "Chkanticipo"
        Me.Chkanticipo.Size = New System.Drawing.Size(146, 17)
        Me.Chkanticipo.TabIndex = 61
        Me.Chkanticipo.Text = "Aceptar pagos a cuenta?"
        Me.Chkanticipo.UseVisualStyleBackColor = True
        '
        'chkValidapre
        '
        Me.chkValidapre.AutoSize = True
        Me.chkValidapre.Location = New System.Drawing.Point(6, 58)
        Me.chkValidapre.Name = "chkValidapre"
        Me.chkValidapre.Size = New System.Drawing.Size(95, 17)
        Me.chkValidapre.TabIndex = 62
        Me.chkValidapre.Text = "Validar precios"
        Me.chkValidapre.UseVisualStyleBackColor = True
        '
        'chkEstado
        '
        Me.chkEstado.AutoSize = True
        Me.chkEstado.Location = New System.Drawing.Point(6, 206)
        Me.chkEstado.Name = "chkEstado"
        Me.chkEstado.Size = New System.Drawing.Size(99, 17)
        Me.chkEstado.TabIndex = 80
        Me.chkEstado.Text = "Empresa activa"
        Me.chkEstado.UseVisualStyleBackColor = True
        '
        'chkCupones
        '
        Me.chkCupones.AutoSize = True
        Me.chkCupones.Location = New System.Drawing.Point(6, 230)
        Me.chkCupones.Name = "chkCupones"
        Me.chkCupones.Size = New System.Drawing.Size(92, 17)
        Me.chkCupones.TabIndex = 81
        Me.chkCupones.Text = "Usar cupones"
        Me.chkCupones.UseVisualStyleBackColor = True
        '
        'chkTactil
        '
        Me.chkTactil.AutoSize = True
        Me.chkTactil.Location = New System.Drawing.Point(6, 254)
        Me.chkTactil.Name = "chkTactil"
        Me.chkTactil.Size = New System.Drawing.Size(120, 17)
        Me.chkTactil.TabIndex = 84
        Me.chkTactil.Text = "Pantalla táctil (POS)"
        Me.chkTactil.UseVisualStyleBackColor = True
        '
        'chkTempo
        '
        Me.chkTempo.AutoSize = True
        Me.chkTempo.Location = New System.Drawing.Point(6, 277)
        Me.chkTempo.Name = "chkTempo"
        Me.chkTempo.Size = New System.Drawing.Size(128, 17)
        Me.chkTempo.TabIndex = 85
        Me.chkTempo.Text = "Modo temporal activo"
        Me.chkTempo.UseVisualStyleBackColor = True
        '
        'LblFactorCup
        '
        Me.LblFactorCup.AutoSize = True
        Me.LblFactorCup.Location = New System.Drawing.Point(105, 231)
        Me.LblFactorCup.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LblFactorCup.Name = "LblFactorCup"
        Me.LblFactorCup.Size = New System.Drawing.Size(73, 13)
        Me.LblFactorCup.TabIndex = 82
        Me.LblFactorCup.Text = "Factor cupón:"
        '
        'NudFactorCup
        '
        Me.NudFactorCup.Location = New System.Drawing.Point(180, 229)
        Me.NudFactorCup.Margin = New System.Windows.Forms.Padding(2)
        Me.NudFactorCup.Maximum = New Decimal(New Integer() {99, 0, 0, 0})
        Me.NudFactorCup.Name = "NudFactorCup"
        Me.NudFactorCup.Size = New System.Drawing.Size(45, 20)
        Me.NudFactorCup.TabIndex = 83
        '
        'TabPage6
        '
        Me.TabPage6.Controls.Add(Me.CmdExaminar)
        Me.TabPage6.Controls.Add(Me.pic_foto)
        Me.TabPage6.Location = New System.Drawing.Point(4, 22)
        Me.TabPage6.Margin = New System.Windows.Forms.Padding(2)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Padding = New System.Windows.Forms.Padding(2)
        Me.TabPage6.Size = New System.Drawing.Size(787, 311)
        Me.TabPage6.TabIndex = 5
        Me.TabPage6.Text = "Logo de empresa"
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'CmdExaminar
        '
        Me.CmdExaminar.Image = CType(resources.GetObject("CmdExaminar.Image"), System.Drawing.Image)
        Me.CmdExaminar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CmdExaminar.Location = New System.Drawing.Point(7, 229)
        Me.CmdExaminar.Name = "CmdExaminar"
        Me.CmdExaminar.Size = New System.Drawing.Size(176, 29)
        Me.CmdExaminar.TabIndex = 16
        Me.CmdExaminar.Text = "Examinar"
        Me.CmdExaminar.TextAlign = System.Drawing.ContentAlignment.BottomRight
        Me.CmdExaminar.UseVisualStyleBackColor = True
        '
        'pic_foto
        '
        Me.pic_foto.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pic_foto.Image = CType(resources.GetObject("pic_foto.Image"), System.Drawing.Image)
        Me.pic_foto.Location = New System.Drawing.Point(8, 5)
        Me.pic_foto.Name = "pic_foto"
        Me.pic_foto.Size = New System.Drawing.Size(360, 202)
        Me.pic_foto.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pic_foto.TabIndex = 57
        Me.pic_foto.TabStop = False
        '
        'Empresa
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(795, 376)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.toolbar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "Empresa"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configuración de empresa"
        Me.toolbar.ResumeLayout(False)
        Me.toolbar.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        CType(Me.NudFactorCup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage6.ResumeLayout(False)
        CType(Me.pic_foto, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents toolbar As ToolStrip
    Friend WithEvents btnSave As ToolStripButton
    Friend WithEvents btnExtensiones As ToolStripButton
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TxtRuc As System.Windows.Forms.TextBox
    Friend WithEvents TxtTelefonos As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Txtrs As System.Windows.Forms.TextBox
    Friend WithEvents TxtContacto As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TxtDir As System.Windows.Forms.TextBox
    Friend WithEvents TxtNomcom As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtDir2 As System.Windows.Forms.TextBox
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents TxtAgradecimiento As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ChkAgradece As System.Windows.Forms.CheckBox
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents TxtCondiciones As System.Windows.Forms.TextBox
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents ChkCondicionar As System.Windows.Forms.CheckBox
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents TxtSugerencias As System.Windows.Forms.TextBox
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents ChkSugiere As System.Windows.Forms.CheckBox
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents chkDespachos As System.Windows.Forms.CheckBox
    Friend WithEvents chkscan As System.Windows.Forms.CheckBox
    Friend WithEvents ChkElectronica As System.Windows.Forms.CheckBox
    Friend WithEvents chklp As System.Windows.Forms.CheckBox
    Friend WithEvents ChkValidaSet As System.Windows.Forms.CheckBox
    Friend WithEvents Chksynck As System.Windows.Forms.CheckBox
    Friend WithEvents Chkanticipo As System.Windows.Forms.CheckBox
    Friend WithEvents chkValidapre As System.Windows.Forms.CheckBox
    Friend WithEvents TabPage6 As System.Windows.Forms.TabPage
    Friend WithEvents CmdExaminar As System.Windows.Forms.Button
    Friend WithEvents pic_foto As System.Windows.Forms.PictureBox
    Friend WithEvents LblEmail As Label
    Friend WithEvents TxtEmail As TextBox
    Friend WithEvents LblNumDir As Label
    Friend WithEvents TxtNumDir As TextBox
    Friend WithEvents LblUbigeo As Label
    Friend WithEvents TxtUbigeo As TextBox
    Friend WithEvents LblUbigeoDesc As Label
    Friend WithEvents chkEstado As CheckBox
    Friend WithEvents chkCupones As CheckBox
    Friend WithEvents chkTactil As CheckBox
    Friend WithEvents chkTempo As CheckBox
    Friend WithEvents LblFactorCup As Label
    Friend WithEvents NudFactorCup As NumericUpDown
End Class
