<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Cliente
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Cliente))
        Me.toolbar = New System.Windows.Forms.ToolStrip()
        Me.CmdSave = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnVerifica = New System.Windows.Forms.ToolStripButton()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.TxtNomCom = New System.Windows.Forms.TextBox()
        Me.chkdistribuidor = New System.Windows.Forms.CheckBox()
        Me.chkres = New System.Windows.Forms.CheckBox()
        Me.TxtMail = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.TxtEan = New System.Windows.Forms.TextBox()
        Me.dtlistaprep = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.chkcliente = New System.Windows.Forms.CheckBox()
        Me.chkproveedor = New System.Windows.Forms.CheckBox()
        Me.ChkEstado = New System.Windows.Forms.CheckBox()
        Me.TxtRuc = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.dtlistaprec = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.DtCondPago = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.DtTipDoc = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxtDato3 = New System.Windows.Forms.TextBox()
        Me.TxtDato4 = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtDato1 = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.lblPais = New System.Windows.Forms.Label()
        Me.LblRegion = New System.Windows.Forms.Label()
        Me.Lblprovincia = New System.Windows.Forms.Label()
        Me.LblDistrito = New System.Windows.Forms.Label()
        Me.TxtUbigeo = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TxtDato2 = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tabventas = New System.Windows.Forms.TabPage()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.TxtContact2 = New System.Windows.Forms.TextBox()
        Me.TxtEmail2 = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.TxtContact1 = New System.Windows.Forms.TextBox()
        Me.TxtEmail1 = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.dtVendedor = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.tabanexo = New System.Windows.Forms.TabPage()
        Me.dtanexo = New System.Windows.Forms.DataGridView()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.TxtLimite = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Tipo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Direccion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Ubigeo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Distrito = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Provincia = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Region = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Id_zona = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Zona = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.toolbar.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.tabventas.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.tabanexo.SuspendLayout()
        CType(Me.dtanexo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage3.SuspendLayout()
        Me.SuspendLayout()
        '
        'toolbar
        '
        Me.toolbar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.toolbar.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.toolbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CmdSave, Me.ToolStripSeparator1, Me.btnVerifica})
        Me.toolbar.Location = New System.Drawing.Point(0, 0)
        Me.toolbar.Name = "toolbar"
        Me.toolbar.Size = New System.Drawing.Size(995, 39)
        Me.toolbar.TabIndex = 228
        Me.toolbar.Text = "ToolStrip1"
        '
        'CmdSave
        '
        Me.CmdSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CmdSave.Name = "CmdSave"
        Me.CmdSave.Size = New System.Drawing.Size(36, 36)
        Me.CmdSave.Text = "💾 Guardar"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 39)
        '
        'btnVerifica
        '
        Me.btnVerifica.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnVerifica.Name = "btnVerifica"
        Me.btnVerifica.Size = New System.Drawing.Size(36, 36)
        Me.btnVerifica.Text = "🔎 Verificar cliente"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.tabventas)
        Me.TabControl1.Controls.Add(Me.tabanexo)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 39)
        Me.TabControl1.Margin = New System.Windows.Forms.Padding(2)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(995, 507)
        Me.TabControl1.TabIndex = 229
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.Transparent
        Me.TabPage1.Controls.Add(Me.Label23)
        Me.TabPage1.Controls.Add(Me.Label17)
        Me.TabPage1.Controls.Add(Me.TxtNomCom)
        Me.TabPage1.Controls.Add(Me.chkdistribuidor)
        Me.TabPage1.Controls.Add(Me.chkres)
        Me.TabPage1.Controls.Add(Me.TxtMail)
        Me.TabPage1.Controls.Add(Me.Label20)
        Me.TabPage1.Controls.Add(Me.TxtEan)
        Me.TabPage1.Controls.Add(Me.dtlistaprep)
        Me.TabPage1.Controls.Add(Me.Label11)
        Me.TabPage1.Controls.Add(Me.chkcliente)
        Me.TabPage1.Controls.Add(Me.chkproveedor)
        Me.TabPage1.Controls.Add(Me.ChkEstado)
        Me.TabPage1.Controls.Add(Me.TxtRuc)
        Me.TabPage1.Controls.Add(Me.Label10)
        Me.TabPage1.Controls.Add(Me.dtlistaprec)
        Me.TabPage1.Controls.Add(Me.Label9)
        Me.TabPage1.Controls.Add(Me.DtCondPago)
        Me.TabPage1.Controls.Add(Me.Label8)
        Me.TabPage1.Controls.Add(Me.DtTipDoc)
        Me.TabPage1.Controls.Add(Me.Label7)
        Me.TabPage1.Controls.Add(Me.Label6)
        Me.TabPage1.Controls.Add(Me.TxtDato3)
        Me.TabPage1.Controls.Add(Me.TxtDato4)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.TxtDato1)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Margin = New System.Windows.Forms.Padding(2)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(2)
        Me.TabPage1.Size = New System.Drawing.Size(987, 481)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Socio de negocios"
        '
        'Label23
        '
        Me.Label23.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.Location = New System.Drawing.Point(7, 396)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(542, 20)
        Me.Label23.TabIndex = 144
        Me.Label23.Text = "Email enviar documentos. Ejem: email@dominio.com, correo@dominio.com"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(7, 123)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(213, 15)
        Me.Label17.TabIndex = 143
        Me.Label17.Text = "Nombre comercial"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtNomCom
        '
        Me.TxtNomCom.Location = New System.Drawing.Point(9, 140)
        Me.TxtNomCom.MaxLength = 50
        Me.TxtNomCom.Name = "TxtNomCom"
        Me.TxtNomCom.Size = New System.Drawing.Size(687, 20)
        Me.TxtNomCom.TabIndex = 3
        '
        'chkdistribuidor
        '
        Me.chkdistribuidor.AutoSize = True
        Me.chkdistribuidor.Location = New System.Drawing.Point(477, 6)
        Me.chkdistribuidor.Name = "chkdistribuidor"
        Me.chkdistribuidor.Size = New System.Drawing.Size(91, 17)
        Me.chkdistribuidor.TabIndex = 13
        Me.chkdistribuidor.Text = "Es distribuidor"
        Me.chkdistribuidor.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkdistribuidor.UseVisualStyleBackColor = True
        '
        'chkres
        '
        Me.chkres.AutoSize = True
        Me.chkres.Location = New System.Drawing.Point(477, 24)
        Me.chkres.Name = "chkres"
        Me.chkres.Size = New System.Drawing.Size(104, 17)
        Me.chkres.TabIndex = 14
        Me.chkres.Text = "Resumir pedidos"
        Me.chkres.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkres.UseVisualStyleBackColor = True
        '
        'TxtMail
        '
        Me.TxtMail.Font = New System.Drawing.Font("Verdana", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtMail.Location = New System.Drawing.Point(9, 418)
        Me.TxtMail.MaxLength = 1000
        Me.TxtMail.Multiline = True
        Me.TxtMail.Name = "TxtMail"
        Me.TxtMail.Size = New System.Drawing.Size(687, 65)
        Me.TxtMail.TabIndex = 10
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(7, 162)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(213, 15)
        Me.Label20.TabIndex = 137
        Me.Label20.Text = "EAN / EDI"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtEan
        '
        Me.TxtEan.Location = New System.Drawing.Point(9, 178)
        Me.TxtEan.MaxLength = 50
        Me.TxtEan.Name = "TxtEan"
        Me.TxtEan.Size = New System.Drawing.Size(687, 20)
        Me.TxtEan.TabIndex = 4
        '
        'dtlistaprep
        '
        Me.dtlistaprep.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.dtlistaprep.FormattingEnabled = True
        Me.dtlistaprep.Location = New System.Drawing.Point(9, 373)
        Me.dtlistaprep.Name = "dtlistaprep"
        Me.dtlistaprep.Size = New System.Drawing.Size(687, 21)
        Me.dtlistaprep.TabIndex = 9
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(7, 354)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(272, 17)
        Me.Label11.TabIndex = 136
        Me.Label11.Text = "Lista de Precios proveedor"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkcliente
        '
        Me.chkcliente.AutoSize = True
        Me.chkcliente.Checked = True
        Me.chkcliente.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkcliente.Location = New System.Drawing.Point(369, 6)
        Me.chkcliente.Name = "chkcliente"
        Me.chkcliente.Size = New System.Drawing.Size(72, 17)
        Me.chkcliente.TabIndex = 11
        Me.chkcliente.Text = "Es cliente"
        Me.chkcliente.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkcliente.UseVisualStyleBackColor = True
        '
        'chkproveedor
        '
        Me.chkproveedor.AutoSize = True
        Me.chkproveedor.Location = New System.Drawing.Point(369, 24)
        Me.chkproveedor.Name = "chkproveedor"
        Me.chkproveedor.Size = New System.Drawing.Size(89, 17)
        Me.chkproveedor.TabIndex = 12
        Me.chkproveedor.Text = "Es proveedor"
        Me.chkproveedor.UseVisualStyleBackColor = True
        '
        'ChkEstado
        '
        Me.ChkEstado.AutoSize = True
        Me.ChkEstado.Checked = True
        Me.ChkEstado.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkEstado.Location = New System.Drawing.Point(644, 6)
        Me.ChkEstado.Name = "ChkEstado"
        Me.ChkEstado.Size = New System.Drawing.Size(56, 17)
        Me.ChkEstado.TabIndex = 15
        Me.ChkEstado.Text = "Activo"
        Me.ChkEstado.UseVisualStyleBackColor = True
        '
        'TxtRuc
        '
        Me.TxtRuc.Location = New System.Drawing.Point(9, 23)
        Me.TxtRuc.MaxLength = 11
        Me.TxtRuc.Name = "TxtRuc"
        Me.TxtRuc.Size = New System.Drawing.Size(252, 20)
        Me.TxtRuc.TabIndex = 0
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(6, 4)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(212, 15)
        Me.Label10.TabIndex = 135
        Me.Label10.Text = "RUC/DNI/ID"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'dtlistaprec
        '
        Me.dtlistaprec.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.dtlistaprec.FormattingEnabled = True
        Me.dtlistaprec.Location = New System.Drawing.Point(9, 332)
        Me.dtlistaprec.Name = "dtlistaprec"
        Me.dtlistaprec.Size = New System.Drawing.Size(687, 21)
        Me.dtlistaprec.TabIndex = 8
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(7, 314)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(313, 14)
        Me.Label9.TabIndex = 134
        Me.Label9.Text = "Lista de Precios cliente"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'DtCondPago
        '
        Me.DtCondPago.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DtCondPago.FormattingEnabled = True
        Me.DtCondPago.Location = New System.Drawing.Point(9, 292)
        Me.DtCondPago.Name = "DtCondPago"
        Me.DtCondPago.Size = New System.Drawing.Size(687, 21)
        Me.DtCondPago.TabIndex = 7
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(7, 275)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(212, 14)
        Me.Label8.TabIndex = 133
        Me.Label8.Text = "Condición de Pago"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'DtTipDoc
        '
        Me.DtTipDoc.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DtTipDoc.FormattingEnabled = True
        Me.DtTipDoc.Location = New System.Drawing.Point(8, 61)
        Me.DtTipDoc.Name = "DtTipDoc"
        Me.DtTipDoc.Size = New System.Drawing.Size(686, 21)
        Me.DtTipDoc.TabIndex = 1
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(7, 44)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(212, 16)
        Me.Label7.TabIndex = 132
        Me.Label7.Text = "Tipo de documento"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(7, 199)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(209, 14)
        Me.Label6.TabIndex = 131
        Me.Label6.Text = "Contacto"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtDato3
        '
        Me.TxtDato3.Location = New System.Drawing.Point(9, 214)
        Me.TxtDato3.MaxLength = 50
        Me.TxtDato3.Name = "TxtDato3"
        Me.TxtDato3.Size = New System.Drawing.Size(687, 20)
        Me.TxtDato3.TabIndex = 5
        '
        'TxtDato4
        '
        Me.TxtDato4.Location = New System.Drawing.Point(9, 252)
        Me.TxtDato4.MaxLength = 50
        Me.TxtDato4.Name = "TxtDato4"
        Me.TxtDato4.Size = New System.Drawing.Size(687, 20)
        Me.TxtDato4.TabIndex = 6
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(7, 236)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(209, 15)
        Me.Label3.TabIndex = 130
        Me.Label3.Text = "Teléfonos"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtDato1
        '
        Me.TxtDato1.Location = New System.Drawing.Point(9, 102)
        Me.TxtDato1.MaxLength = 256
        Me.TxtDato1.Name = "TxtDato1"
        Me.TxtDato1.Size = New System.Drawing.Size(686, 20)
        Me.TxtDato1.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(6, 84)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(210, 18)
        Me.Label1.TabIndex = 128
        Me.Label1.Text = "Razón Social"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.Transparent
        Me.TabPage2.Controls.Add(Me.Label16)
        Me.TabPage2.Controls.Add(Me.Label15)
        Me.TabPage2.Controls.Add(Me.Label14)
        Me.TabPage2.Controls.Add(Me.Label13)
        Me.TabPage2.Controls.Add(Me.lblPais)
        Me.TabPage2.Controls.Add(Me.LblRegion)
        Me.TabPage2.Controls.Add(Me.Lblprovincia)
        Me.TabPage2.Controls.Add(Me.LblDistrito)
        Me.TabPage2.Controls.Add(Me.TxtUbigeo)
        Me.TabPage2.Controls.Add(Me.Label12)
        Me.TabPage2.Controls.Add(Me.TxtDato2)
        Me.TabPage2.Controls.Add(Me.Label2)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Margin = New System.Windows.Forms.Padding(2)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(2)
        Me.TabPage2.Size = New System.Drawing.Size(987, 481)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Ubigeo"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(4, 208)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(29, 13)
        Me.Label16.TabIndex = 125
        Me.Label16.Text = "País"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(5, 167)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(41, 13)
        Me.Label15.TabIndex = 124
        Me.Label15.Text = "Región"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(5, 126)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(51, 13)
        Me.Label14.TabIndex = 123
        Me.Label14.Text = "Provincia"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(4, 82)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(39, 13)
        Me.Label13.TabIndex = 122
        Me.Label13.Text = "Distrito"
        '
        'lblPais
        '
        Me.lblPais.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPais.Location = New System.Drawing.Point(7, 224)
        Me.lblPais.Name = "lblPais"
        Me.lblPais.Size = New System.Drawing.Size(688, 22)
        Me.lblPais.TabIndex = 121
        Me.lblPais.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblRegion
        '
        Me.LblRegion.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblRegion.Location = New System.Drawing.Point(7, 184)
        Me.LblRegion.Name = "LblRegion"
        Me.LblRegion.Size = New System.Drawing.Size(688, 22)
        Me.LblRegion.TabIndex = 120
        Me.LblRegion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Lblprovincia
        '
        Me.Lblprovincia.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Lblprovincia.Location = New System.Drawing.Point(7, 142)
        Me.Lblprovincia.Name = "Lblprovincia"
        Me.Lblprovincia.Size = New System.Drawing.Size(688, 22)
        Me.Lblprovincia.TabIndex = 119
        Me.Lblprovincia.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblDistrito
        '
        Me.LblDistrito.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblDistrito.Location = New System.Drawing.Point(7, 99)
        Me.LblDistrito.Name = "LblDistrito"
        Me.LblDistrito.Size = New System.Drawing.Size(688, 22)
        Me.LblDistrito.TabIndex = 118
        Me.LblDistrito.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtUbigeo
        '
        Me.TxtUbigeo.Location = New System.Drawing.Point(7, 61)
        Me.TxtUbigeo.MaxLength = 11
        Me.TxtUbigeo.Name = "TxtUbigeo"
        Me.TxtUbigeo.Size = New System.Drawing.Size(88, 20)
        Me.TxtUbigeo.TabIndex = 1
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(4, 46)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(90, 13)
        Me.Label12.TabIndex = 117
        Me.Label12.Text = "Código de ubigeo"
        '
        'TxtDato2
        '
        Me.TxtDato2.Location = New System.Drawing.Point(7, 24)
        Me.TxtDato2.MaxLength = 256
        Me.TxtDato2.Name = "TxtDato2"
        Me.TxtDato2.Size = New System.Drawing.Size(690, 20)
        Me.TxtDato2.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(4, 7)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(52, 13)
        Me.Label2.TabIndex = 116
        Me.Label2.Text = "Dirección"
        '
        'tabventas
        '
        Me.tabventas.BackColor = System.Drawing.Color.Transparent
        Me.tabventas.Controls.Add(Me.GroupBox2)
        Me.tabventas.Controls.Add(Me.GroupBox1)
        Me.tabventas.Controls.Add(Me.dtVendedor)
        Me.tabventas.Controls.Add(Me.Label4)
        Me.tabventas.Location = New System.Drawing.Point(4, 22)
        Me.tabventas.Margin = New System.Windows.Forms.Padding(2)
        Me.tabventas.Name = "tabventas"
        Me.tabventas.Padding = New System.Windows.Forms.Padding(2)
        Me.tabventas.Size = New System.Drawing.Size(987, 481)
        Me.tabventas.TabIndex = 2
        Me.tabventas.Text = "Ventas"
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox2.Controls.Add(Me.Label21)
        Me.GroupBox2.Controls.Add(Me.TxtContact2)
        Me.GroupBox2.Controls.Add(Me.TxtEmail2)
        Me.GroupBox2.Controls.Add(Me.Label22)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(2, 97)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupBox2.Size = New System.Drawing.Size(983, 99)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Contacto 2"
        '
        'Label21
        '
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(2, 53)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(690, 14)
        Me.Label21.TabIndex = 138
        Me.Label21.Text = "Email"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtContact2
        '
        Me.TxtContact2.Location = New System.Drawing.Point(4, 32)
        Me.TxtContact2.MaxLength = 50
        Me.TxtContact2.Name = "TxtContact2"
        Me.TxtContact2.Size = New System.Drawing.Size(689, 19)
        Me.TxtContact2.TabIndex = 0
        '
        'TxtEmail2
        '
        Me.TxtEmail2.Location = New System.Drawing.Point(4, 70)
        Me.TxtEmail2.MaxLength = 50
        Me.TxtEmail2.Name = "TxtEmail2"
        Me.TxtEmail2.Size = New System.Drawing.Size(690, 19)
        Me.TxtEmail2.TabIndex = 1
        '
        'Label22
        '
        Me.Label22.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(2, 15)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(690, 14)
        Me.Label22.TabIndex = 136
        Me.Label22.Text = "Nombre"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.Add(Me.Label19)
        Me.GroupBox1.Controls.Add(Me.TxtContact1)
        Me.GroupBox1.Controls.Add(Me.TxtEmail1)
        Me.GroupBox1.Controls.Add(Me.Label18)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(2, 2)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupBox1.Size = New System.Drawing.Size(983, 95)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Contacto 1"
        '
        'Label19
        '
        Me.Label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(3, 56)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(264, 14)
        Me.Label19.TabIndex = 138
        Me.Label19.Text = "Email"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxtContact1
        '
        Me.TxtContact1.Location = New System.Drawing.Point(4, 30)
        Me.TxtContact1.MaxLength = 50
        Me.TxtContact1.Name = "TxtContact1"
        Me.TxtContact1.Size = New System.Drawing.Size(689, 19)
        Me.TxtContact1.TabIndex = 0
        '
        'TxtEmail1
        '
        Me.TxtEmail1.Location = New System.Drawing.Point(4, 72)
        Me.TxtEmail1.MaxLength = 50
        Me.TxtEmail1.Name = "TxtEmail1"
        Me.TxtEmail1.Size = New System.Drawing.Size(689, 19)
        Me.TxtEmail1.TabIndex = 1
        '
        'Label18
        '
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(3, 15)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(264, 14)
        Me.Label18.TabIndex = 136
        Me.Label18.Text = "Nombre"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'dtVendedor
        '
        Me.dtVendedor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.dtVendedor.FormattingEnabled = True
        Me.dtVendedor.Location = New System.Drawing.Point(9, 214)
        Me.dtVendedor.Name = "dtVendedor"
        Me.dtVendedor.Size = New System.Drawing.Size(686, 21)
        Me.dtVendedor.TabIndex = 0
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(7, 195)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(101, 16)
        Me.Label4.TabIndex = 134
        Me.Label4.Text = "Vendedor"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tabanexo
        '
        Me.tabanexo.Controls.Add(Me.dtanexo)
        Me.tabanexo.Location = New System.Drawing.Point(4, 22)
        Me.tabanexo.Margin = New System.Windows.Forms.Padding(2)
        Me.tabanexo.Name = "tabanexo"
        Me.tabanexo.Padding = New System.Windows.Forms.Padding(2)
        Me.tabanexo.Size = New System.Drawing.Size(987, 481)
        Me.tabanexo.TabIndex = 3
        Me.tabanexo.Text = "Establecimientos anexos"
        Me.tabanexo.UseVisualStyleBackColor = True
        '
        'dtanexo
        '
        Me.dtanexo.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dtanexo.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Id, Me.Tipo, Me.Direccion, Me.Ubigeo, Me.Distrito, Me.Provincia, Me.Region, Me.Id_zona, Me.Zona})
        Me.dtanexo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dtanexo.Location = New System.Drawing.Point(2, 2)
        Me.dtanexo.Margin = New System.Windows.Forms.Padding(2)
        Me.dtanexo.Name = "dtanexo"
        Me.dtanexo.RowTemplate.Height = 24
        Me.dtanexo.Size = New System.Drawing.Size(983, 477)
        Me.dtanexo.TabIndex = 0
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.TxtLimite)
        Me.TabPage3.Controls.Add(Me.Label5)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(987, 481)
        Me.TabPage3.TabIndex = 4
        Me.TabPage3.Text = "Limite de crédito"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'TxtLimite
        '
        Me.TxtLimite.Location = New System.Drawing.Point(120, 19)
        Me.TxtLimite.MaxLength = 11
        Me.TxtLimite.Name = "TxtLimite"
        Me.TxtLimite.Size = New System.Drawing.Size(252, 20)
        Me.TxtLimite.TabIndex = 1
        Me.TxtLimite.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(18, 22)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(84, 13)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Limite de crédito"
        '
        'Id
        '
        Me.Id.FillWeight = 50.0!
        Me.Id.HeaderText = "Id"
        Me.Id.Name = "Id"
        Me.Id.Width = 50
        '
        'Tipo
        '
        Me.Tipo.FillWeight = 120.0!
        Me.Tipo.HeaderText = "Tipo"
        Me.Tipo.MaxInputLength = 20
        Me.Tipo.Name = "Tipo"
        Me.Tipo.Width = 120
        '
        'Direccion
        '
        Me.Direccion.FillWeight = 350.0!
        Me.Direccion.HeaderText = "Direccion"
        Me.Direccion.Name = "Direccion"
        Me.Direccion.Width = 350
        '
        'Ubigeo
        '
        Me.Ubigeo.FillWeight = 50.0!
        Me.Ubigeo.HeaderText = "Ubigeo"
        Me.Ubigeo.MaxInputLength = 6
        Me.Ubigeo.Name = "Ubigeo"
        Me.Ubigeo.ReadOnly = True
        Me.Ubigeo.ToolTipText = "Doble click para lanzar ayuda"
        Me.Ubigeo.Width = 50
        '
        'Distrito
        '
        Me.Distrito.HeaderText = "Distrito"
        Me.Distrito.Name = "Distrito"
        Me.Distrito.ReadOnly = True
        '
        'Provincia
        '
        Me.Provincia.HeaderText = "Provincia"
        Me.Provincia.Name = "Provincia"
        Me.Provincia.ReadOnly = True
        '
        'Region
        '
        Me.Region.HeaderText = "Región"
        Me.Region.Name = "Region"
        Me.Region.ReadOnly = True
        '
        'Id_zona
        '
        Me.Id_zona.FillWeight = 20.0!
        Me.Id_zona.HeaderText = "Id_Zona"
        Me.Id_zona.Name = "Id_zona"
        Me.Id_zona.ReadOnly = True
        Me.Id_zona.Width = 20
        '
        'Zona
        '
        Me.Zona.HeaderText = "Zona"
        Me.Zona.Name = "Zona"
        Me.Zona.ReadOnly = True
        '
        'Cliente
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(995, 546)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.toolbar)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Cliente"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Cliente"
        Me.toolbar.ResumeLayout(False)
        Me.toolbar.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.tabventas.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.tabanexo.ResumeLayout(False)
        CType(Me.dtanexo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents toolbar As Windows.Forms.ToolStrip
    Friend WithEvents CmdSave As Windows.Forms.ToolStripButton
    Friend WithEvents TabControl1 As Windows.Forms.TabControl
    Friend WithEvents TabPage1 As Windows.Forms.TabPage
    Friend WithEvents Label20 As Windows.Forms.Label
    Friend WithEvents TxtEan As Windows.Forms.TextBox
    Friend WithEvents dtlistaprep As Windows.Forms.ComboBox
    Friend WithEvents Label11 As Windows.Forms.Label
    Friend WithEvents chkcliente As Windows.Forms.CheckBox
    Friend WithEvents chkproveedor As Windows.Forms.CheckBox
    Friend WithEvents ChkEstado As Windows.Forms.CheckBox
    Friend WithEvents TxtRuc As Windows.Forms.TextBox
    Friend WithEvents Label10 As Windows.Forms.Label
    Friend WithEvents dtlistaprec As Windows.Forms.ComboBox
    Friend WithEvents Label9 As Windows.Forms.Label
    Friend WithEvents DtCondPago As Windows.Forms.ComboBox
    Friend WithEvents Label8 As Windows.Forms.Label
    Friend WithEvents DtTipDoc As Windows.Forms.ComboBox
    Friend WithEvents Label7 As Windows.Forms.Label
    Friend WithEvents Label6 As Windows.Forms.Label
    Friend WithEvents TxtDato3 As Windows.Forms.TextBox
    Friend WithEvents TxtDato4 As Windows.Forms.TextBox
    Friend WithEvents Label3 As Windows.Forms.Label
    Friend WithEvents TxtDato1 As Windows.Forms.TextBox
    Friend WithEvents Label1 As Windows.Forms.Label
    Friend WithEvents TabPage2 As Windows.Forms.TabPage
    Friend WithEvents Label16 As Windows.Forms.Label
    Friend WithEvents Label15 As Windows.Forms.Label
    Friend WithEvents Label14 As Windows.Forms.Label
    Friend WithEvents Label13 As Windows.Forms.Label
    Friend WithEvents lblPais As Windows.Forms.Label
    Friend WithEvents LblRegion As Windows.Forms.Label
    Friend WithEvents Lblprovincia As Windows.Forms.Label
    Friend WithEvents LblDistrito As Windows.Forms.Label
    Friend WithEvents TxtUbigeo As Windows.Forms.TextBox
    Friend WithEvents Label12 As Windows.Forms.Label
    Friend WithEvents TxtDato2 As Windows.Forms.TextBox
    Friend WithEvents Label2 As Windows.Forms.Label
    Friend WithEvents TxtMail As Windows.Forms.TextBox
    Friend WithEvents chkres As Windows.Forms.CheckBox
    Friend WithEvents ToolStripSeparator1 As Windows.Forms.ToolStripSeparator
    Friend WithEvents btnVerifica As Windows.Forms.ToolStripButton
    Friend WithEvents tabventas As Windows.Forms.TabPage
    Friend WithEvents dtVendedor As Windows.Forms.ComboBox
    Friend WithEvents Label4 As Windows.Forms.Label
    Friend WithEvents chkdistribuidor As Windows.Forms.CheckBox
    Friend WithEvents Label17 As Windows.Forms.Label
    Friend WithEvents TxtNomCom As Windows.Forms.TextBox
    Friend WithEvents tabanexo As Windows.Forms.TabPage
    Friend WithEvents dtanexo As Windows.Forms.DataGridView
    Friend WithEvents Label23 As Windows.Forms.Label
    Friend WithEvents GroupBox2 As Windows.Forms.GroupBox
    Friend WithEvents Label21 As Windows.Forms.Label
    Friend WithEvents TxtContact2 As Windows.Forms.TextBox
    Friend WithEvents TxtEmail2 As Windows.Forms.TextBox
    Friend WithEvents Label22 As Windows.Forms.Label
    Friend WithEvents GroupBox1 As Windows.Forms.GroupBox
    Friend WithEvents Label19 As Windows.Forms.Label
    Friend WithEvents TxtContact1 As Windows.Forms.TextBox
    Friend WithEvents TxtEmail1 As Windows.Forms.TextBox
    Friend WithEvents Label18 As Windows.Forms.Label
    Friend WithEvents TabPage3 As Windows.Forms.TabPage
    Friend WithEvents TxtLimite As Windows.Forms.TextBox
    Friend WithEvents Label5 As Windows.Forms.Label
    Friend WithEvents Id As DataGridViewTextBoxColumn
    Friend WithEvents Tipo As DataGridViewTextBoxColumn
    Friend WithEvents Direccion As DataGridViewTextBoxColumn
    Friend WithEvents Ubigeo As DataGridViewTextBoxColumn
    Friend WithEvents Distrito As DataGridViewTextBoxColumn
    Friend WithEvents Provincia As DataGridViewTextBoxColumn
    Friend WithEvents Region As DataGridViewTextBoxColumn
    Friend WithEvents Id_zona As DataGridViewTextBoxColumn
    Friend WithEvents Zona As DataGridViewTextBoxColumn
End Class
