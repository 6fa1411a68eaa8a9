<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Promocion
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Promocion))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CboTipo = New System.Windows.Forms.ComboBox()
        Me.LblCod = New System.Windows.Forms.Label()
        Me.TxtCodigo = New System.Windows.Forms.TextBox()
        Me.LblDescripcion = New System.Windows.Forms.Label()
        Me.LblFactor = New System.Windows.Forms.Label()
        Me.TxtPrecio = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TxtHora = New System.Windows.Forms.DateTimePicker()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxtHasta = New System.Windows.Forms.DateTimePicker()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxtDesde = New System.Windows.Forms.DateTimePicker()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtCant = New System.Windows.Forms.TextBox()
        Me.LblCantidad = New System.Windows.Forms.Label()
        Me.DgList = New System.Windows.Forms.DataGridView()
        Me.Id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Comodin = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.CODIGO = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Buscar = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.Dcto = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.VALVD = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.LblId = New System.Windows.Forms.Label()
        Me.gpodias = New System.Windows.Forms.GroupBox()
        Me.ChkDomingo = New System.Windows.Forms.CheckBox()
        Me.ChkSabado = New System.Windows.Forms.CheckBox()
        Me.ChkViernes = New System.Windows.Forms.CheckBox()
        Me.Chkjueves = New System.Windows.Forms.CheckBox()
        Me.ChkMiercoles = New System.Windows.Forms.CheckBox()
        Me.ChkMartes = New System.Windows.Forms.CheckBox()
        Me.ChkLunes = New System.Windows.Forms.CheckBox()
        Me.Tm = New System.Windows.Forms.Timer(Me.components)
        Me.tab = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.LstAnexos = New System.Windows.Forms.ListView()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.CmdSave = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.CmdAnexar = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.Cmdbonif = New System.Windows.Forms.ToolStripButton()
        Me.CmdExportar = New System.Windows.Forms.ToolStripButton()
        Me.TxtComentarios = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.mnulimpia = New Qios.DevSuite.Components.QContextMenu(Me.components)
        Me.mnulimpiatodo = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.CboTipoTienda = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        CType(Me.DgList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gpodias.SuspendLayout()
        Me.tab.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(27, 67)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(126, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Tipo de promoción"
        '
        'CboTipo
        '
        Me.CboTipo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboTipo.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboTipo.FormattingEnabled = True
        Me.CboTipo.Items.AddRange(New Object() {"00-Cantidad Minima", "01-Precio Especial", "02-Descuento a un producto", "03-Regalo adicional", "04-Descuento en toda la tienda"})
        Me.CboTipo.Location = New System.Drawing.Point(179, 61)
        Me.CboTipo.Name = "CboTipo"
        Me.CboTipo.Size = New System.Drawing.Size(603, 28)
        Me.CboTipo.TabIndex = 0
        '
        'LblCod
        '
        Me.LblCod.AutoSize = True
        Me.LblCod.Location = New System.Drawing.Point(27, 97)
        Me.LblCod.Name = "LblCod"
        Me.LblCod.Size = New System.Drawing.Size(146, 17)
        Me.LblCod.TabIndex = 2
        Me.LblCod.Text = "Código promocionado"
        '
        'TxtCodigo
        '
        Me.TxtCodigo.Location = New System.Drawing.Point(179, 96)
        Me.TxtCodigo.MaxLength = 10
        Me.TxtCodigo.Name = "TxtCodigo"
        Me.TxtCodigo.Size = New System.Drawing.Size(165, 22)
        Me.TxtCodigo.TabIndex = 1
        '
        'LblDescripcion
        '
        Me.LblDescripcion.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblDescripcion.Location = New System.Drawing.Point(361, 97)
        Me.LblDescripcion.Name = "LblDescripcion"
        Me.LblDescripcion.Size = New System.Drawing.Size(421, 21)
        Me.LblDescripcion.TabIndex = 4
        Me.LblDescripcion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblFactor
        '
        Me.LblFactor.AutoSize = True
        Me.LblFactor.Location = New System.Drawing.Point(29, 156)
        Me.LblFactor.Name = "LblFactor"
        Me.LblFactor.Size = New System.Drawing.Size(109, 17)
        Me.LblFactor.TabIndex = 8
        Me.LblFactor.Text = "Precio promotor"
        '
        'TxtPrecio
        '
        Me.TxtPrecio.Location = New System.Drawing.Point(179, 153)
        Me.TxtPrecio.MaxLength = 10
        Me.TxtPrecio.Name = "TxtPrecio"
        Me.TxtPrecio.Size = New System.Drawing.Size(165, 22)
        Me.TxtPrecio.TabIndex = 4
        Me.TxtPrecio.Text = "0.00"
        Me.TxtPrecio.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.TxtHora)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.TxtHasta)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.TxtDesde)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Location = New System.Drawing.Point(361, 121)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(419, 120)
        Me.GroupBox1.TabIndex = 10
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Vigencia de la promoción"
        '
        'TxtHora
        '
        Me.TxtHora.CustomFormat = "hh:mm:ss"
        Me.TxtHora.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.TxtHora.Location = New System.Drawing.Point(106, 77)
        Me.TxtHora.Name = "TxtHora"
        Me.TxtHora.ShowUpDown = True
        Me.TxtHora.Size = New System.Drawing.Size(132, 22)
        Me.TxtHora.TabIndex = 5
        Me.TxtHora.Value = New Date(2017, 11, 17, 0, 0, 0, 0)
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(7, 80)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(95, 17)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "Hora de inicio"
        '
        'TxtHasta
        '
        Me.TxtHasta.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.TxtHasta.Location = New System.Drawing.Point(106, 49)
        Me.TxtHasta.Name = "TxtHasta"
        Me.TxtHasta.Size = New System.Drawing.Size(132, 22)
        Me.TxtHasta.TabIndex = 6
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(8, 51)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(45, 17)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "Hasta"
        '
        'TxtDesde
        '
        Me.TxtDesde.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.TxtDesde.Location = New System.Drawing.Point(106, 21)
        Me.TxtDesde.Name = "TxtDesde"
        Me.TxtDesde.Size = New System.Drawing.Size(132, 22)
        Me.TxtDesde.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 23)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(49, 17)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Desde"
        '
        'TxtCant
        '
        Me.TxtCant.Location = New System.Drawing.Point(179, 125)
        Me.TxtCant.MaxLength = 10
        Me.TxtCant.Name = "TxtCant"
        Me.TxtCant.Size = New System.Drawing.Size(165, 22)
        Me.TxtCant.TabIndex = 3
        Me.TxtCant.Text = "0.00"
        Me.TxtCant.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LblCantidad
        '
        Me.LblCantidad.AutoSize = True
        Me.LblCantidad.Location = New System.Drawing.Point(29, 128)
        Me.LblCantidad.Name = "LblCantidad"
        Me.LblCantidad.Size = New System.Drawing.Size(64, 17)
        Me.LblCantidad.TabIndex = 13
        Me.LblCantidad.Text = "Cantidad"
        '
        'DgList
        '
        Me.DgList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgList.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Id, Me.Comodin, Me.CODIGO, Me.Buscar, Me.Dcto, Me.VALVD})
        Me.DgList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DgList.Location = New System.Drawing.Point(3, 3)
        Me.DgList.Name = "DgList"
        Me.DgList.RowTemplate.Height = 24
        Me.DgList.Size = New System.Drawing.Size(774, 208)
        Me.DgList.TabIndex = 15
        '
        'Id
        '
        Me.Id.FillWeight = 50.0!
        Me.Id.HeaderText = "Id"
        Me.Id.Name = "Id"
        Me.Id.Width = 50
        '
        'Comodin
        '
        Me.Comodin.HeaderText = "Comodin"
        Me.Comodin.Name = "Comodin"
        Me.Comodin.Width = 200
        '
        'CODIGO
        '
        Me.CODIGO.FillWeight = 120.0!
        Me.CODIGO.HeaderText = "Estructura"
        Me.CODIGO.Name = "CODIGO"
        Me.CODIGO.Width = 200
        '
        'Buscar
        '
        Me.Buscar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Buscar.HeaderText = ":::"
        Me.Buscar.Name = "Buscar"
        Me.Buscar.Width = 30
        '
        'Dcto
        '
        Me.Dcto.FillWeight = 50.0!
        Me.Dcto.HeaderText = "%"
        Me.Dcto.Name = "Dcto"
        '
        'VALVD
        '
        Me.VALVD.HeaderText = "S/."
        Me.VALVD.Name = "VALVD"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(29, 33)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(109, 17)
        Me.Label4.TabIndex = 16
        Me.Label4.Text = "Id de promoción"
        '
        'LblId
        '
        Me.LblId.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblId.Font = New System.Drawing.Font("Microsoft Sans Serif", 13.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblId.Location = New System.Drawing.Point(179, 26)
        Me.LblId.Name = "LblId"
        Me.LblId.Size = New System.Drawing.Size(165, 32)
        Me.LblId.TabIndex = 17
        Me.LblId.Text = "Id"
        Me.LblId.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'gpodias
        '
        Me.gpodias.Controls.Add(Me.ChkDomingo)
        Me.gpodias.Controls.Add(Me.ChkSabado)
        Me.gpodias.Controls.Add(Me.ChkViernes)
        Me.gpodias.Controls.Add(Me.Chkjueves)
        Me.gpodias.Controls.Add(Me.ChkMiercoles)
        Me.gpodias.Controls.Add(Me.ChkMartes)
        Me.gpodias.Controls.Add(Me.ChkLunes)
        Me.gpodias.Location = New System.Drawing.Point(30, 181)
        Me.gpodias.Name = "gpodias"
        Me.gpodias.Size = New System.Drawing.Size(314, 118)
        Me.gpodias.TabIndex = 75
        Me.gpodias.TabStop = False
        Me.gpodias.Text = "Días de promoción"
        Me.gpodias.Visible = False
        '
        'ChkDomingo
        '
        Me.ChkDomingo.AutoSize = True
        Me.ChkDomingo.Location = New System.Drawing.Point(188, 60)
        Me.ChkDomingo.Name = "ChkDomingo"
        Me.ChkDomingo.Size = New System.Drawing.Size(86, 21)
        Me.ChkDomingo.TabIndex = 6
        Me.ChkDomingo.Text = "Domingo"
        Me.ChkDomingo.UseVisualStyleBackColor = True
        '
        'ChkSabado
        '
        Me.ChkSabado.AutoSize = True
        Me.ChkSabado.Location = New System.Drawing.Point(188, 40)
        Me.ChkSabado.Name = "ChkSabado"
        Me.ChkSabado.Size = New System.Drawing.Size(79, 21)
        Me.ChkSabado.TabIndex = 5
        Me.ChkSabado.Text = "Sabado"
        Me.ChkSabado.UseVisualStyleBackColor = True
        '
        'ChkViernes
        '
        Me.ChkViernes.AutoSize = True
        Me.ChkViernes.Location = New System.Drawing.Point(188, 19)
        Me.ChkViernes.Name = "ChkViernes"
        Me.ChkViernes.Size = New System.Drawing.Size(78, 21)
        Me.ChkViernes.TabIndex = 4
        Me.ChkViernes.Text = "Viernes"
        Me.ChkViernes.UseVisualStyleBackColor = True
        '
        'Chkjueves
        '
        Me.Chkjueves.AutoSize = True
        Me.Chkjueves.Location = New System.Drawing.Point(14, 79)
        Me.Chkjueves.Name = "Chkjueves"
        Me.Chkjueves.Size = New System.Drawing.Size(75, 21)
        Me.Chkjueves.TabIndex = 3
        Me.Chkjueves.Text = "Jueves"
        Me.Chkjueves.UseVisualStyleBackColor = True
        '
        'ChkMiercoles
        '
        Me.ChkMiercoles.AutoSize = True
        Me.ChkMiercoles.Location = New System.Drawing.Point(14, 59)
        Me.ChkMiercoles.Name = "ChkMiercoles"
        Me.ChkMiercoles.Size = New System.Drawing.Size(90, 21)
        Me.ChkMiercoles.TabIndex = 2
        Me.ChkMiercoles.Text = "Miercoles"
        Me.ChkMiercoles.UseVisualStyleBackColor = True
        '
        'ChkMartes
        '
        Me.ChkMartes.AutoSize = True
        Me.ChkMartes.Location = New System.Drawing.Point(14, 39)
        Me.ChkMartes.Name = "ChkMartes"
        Me.ChkMartes.Size = New System.Drawing.Size(73, 21)
        Me.ChkMartes.TabIndex = 1
        Me.ChkMartes.Text = "Martes"
        Me.ChkMartes.UseVisualStyleBackColor = True
        '
        'ChkLunes
        '
        Me.ChkLunes.AutoSize = True
        Me.ChkLunes.Location = New System.Drawing.Point(14, 19)
        Me.ChkLunes.Name = "ChkLunes"
        Me.ChkLunes.Size = New System.Drawing.Size(69, 21)
        Me.ChkLunes.TabIndex = 0
        Me.ChkLunes.Text = "Lunes"
        Me.ChkLunes.UseVisualStyleBackColor = True
        '
        'tab
        '
        Me.tab.Controls.Add(Me.TabPage1)
        Me.tab.Controls.Add(Me.TabPage2)
        Me.tab.Location = New System.Drawing.Point(4, 314)
        Me.tab.Name = "tab"
        Me.tab.SelectedIndex = 0
        Me.tab.Size = New System.Drawing.Size(788, 243)
        Me.tab.TabIndex = 76
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.DgList)
        Me.TabPage1.Location = New System.Drawing.Point(4, 25)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(780, 214)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Condiciones"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.LstAnexos)
        Me.TabPage2.Location = New System.Drawing.Point(4, 25)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(780, 214)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Anexos"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'LstAnexos
        '
        Me.LstAnexos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LstAnexos.Location = New System.Drawing.Point(3, 3)
        Me.LstAnexos.Name = "LstAnexos"
        Me.LstAnexos.Size = New System.Drawing.Size(774, 208)
        Me.LstAnexos.TabIndex = 0
        Me.LstAnexos.UseCompatibleStateImageBehavior = False
        '
        'ToolStrip1
        '
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CmdSave, Me.ToolStripSeparator1, Me.CmdAnexar, Me.ToolStripSeparator2, Me.Cmdbonif, Me.CmdExportar})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(792, 27)
        Me.ToolStrip1.TabIndex = 77
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'CmdSave
        '
        Me.CmdSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CmdSave.Name = "CmdSave"
        Me.CmdSave.Size = New System.Drawing.Size(24, 36)
        Me.CmdSave.Text = "💾 Guardar promoción"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 27)
        '
        'CmdAnexar
        '
        Me.CmdAnexar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CmdAnexar.Enabled = False
        Me.CmdAnexar.Name = "CmdAnexar"
        Me.CmdAnexar.Size = New System.Drawing.Size(24, 36)
        Me.CmdAnexar.Text = "🎁 Anexar lista"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 27)
        '
        'Cmdbonif
        '
        Me.Cmdbonif.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.Cmdbonif.Enabled = False
        Me.Cmdbonif.Name = "Cmdbonif"
        Me.Cmdbonif.Size = New System.Drawing.Size(24, 36)
        Me.Cmdbonif.Text = "🎁 Bonificar esta promoción"
        '
        'CmdExportar
        '
        Me.CmdExportar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CmdExportar.Name = "CmdExportar"
        Me.CmdExportar.Size = New System.Drawing.Size(24, 36)
        Me.CmdExportar.Text = "📤 Exportar"
        '
        'TxtComentarios
        '
        Me.TxtComentarios.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtComentarios.Location = New System.Drawing.Point(106, 277)
        Me.TxtComentarios.MaxLength = 100
        Me.TxtComentarios.Multiline = True
        Me.TxtComentarios.Name = "TxtComentarios"
        Me.TxtComentarios.Size = New System.Drawing.Size(674, 30)
        Me.TxtComentarios.TabIndex = 78
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(13, 281)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(87, 17)
        Me.Label2.TabIndex = 79
        Me.Label2.Text = "Comentarios"
        '
        'mnulimpia
        '
        Me.mnulimpia.MenuItems.AddRange(New Qios.DevSuite.Components.QMenuItem() {Me.mnulimpiatodo})
        Me.mnulimpia.AddListener(Me.LstAnexos)
        '
        'mnulimpiatodo
        '
        Me.mnulimpiatodo.Title = "Limpiar todo"
        '
        'CboTipoTienda
        '
        Me.CboTipoTienda.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboTipoTienda.FormattingEnabled = True
        Me.CboTipoTienda.Items.AddRange(New Object() {"MELDAVEX CONCEPT", "MELDAVEX OUTLET", "CONTINENTAL OUTLET"})
        Me.CboTipoTienda.Location = New System.Drawing.Point(495, 32)
        Me.CboTipoTienda.Name = "CboTipoTienda"
        Me.CboTipoTienda.Size = New System.Drawing.Size(287, 24)
        Me.CboTipoTienda.TabIndex = 73
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(347, 26)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(141, 32)
        Me.Label7.TabIndex = 74
        Me.Label7.Text = "Promoción valida en"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Promocion
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(792, 558)
        Me.Controls.Add(Me.TxtComentarios)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.tab)
        Me.Controls.Add(Me.gpodias)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.CboTipoTienda)
        Me.Controls.Add(Me.LblId)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TxtCant)
        Me.Controls.Add(Me.LblCantidad)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.TxtPrecio)
        Me.Controls.Add(Me.LblFactor)
        Me.Controls.Add(Me.LblDescripcion)
        Me.Controls.Add(Me.TxtCodigo)
        Me.Controls.Add(Me.LblCod)
        Me.Controls.Add(Me.CboTipo)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Promocion"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Promoción"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.DgList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gpodias.ResumeLayout(False)
        Me.gpodias.PerformLayout()
        Me.tab.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents CboTipo As ComboBox
    Friend WithEvents LblCod As Label
    Friend WithEvents TxtCodigo As TextBox
    Friend WithEvents LblDescripcion As Label
    Friend WithEvents LblFactor As Label
    Friend WithEvents TxtPrecio As TextBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents TxtHasta As DateTimePicker
    Friend WithEvents Label5 As Label
    Friend WithEvents TxtDesde As DateTimePicker
    Friend WithEvents Label3 As Label
    Friend WithEvents TxtCant As TextBox
    Friend WithEvents LblCantidad As Label
    Friend WithEvents TxtHora As DateTimePicker
    Friend WithEvents Label6 As Label
    Friend WithEvents DgList As DataGridView
    Friend WithEvents Label4 As Label
    Friend WithEvents LblId As Label
    Friend WithEvents Id As DataGridViewTextBoxColumn
    Friend WithEvents Comodin As DataGridViewComboBoxColumn
    Friend WithEvents CODIGO As DataGridViewTextBoxColumn
    Friend WithEvents Buscar As DataGridViewButtonColumn
    Friend WithEvents Dcto As DataGridViewTextBoxColumn
    Friend WithEvents VALVD As DataGridViewTextBoxColumn
    Friend WithEvents gpodias As GroupBox
    Friend WithEvents ChkDomingo As CheckBox
    Friend WithEvents ChkSabado As CheckBox
    Friend WithEvents ChkViernes As CheckBox
    Friend WithEvents Chkjueves As CheckBox
    Friend WithEvents ChkMiercoles As CheckBox
    Friend WithEvents ChkMartes As CheckBox
    Friend WithEvents ChkLunes As CheckBox
    Friend WithEvents Tm As Timer
    Friend WithEvents tab As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents LstAnexos As ListView
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents CmdSave As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents CmdAnexar As ToolStripButton
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents Cmdbonif As ToolStripButton
    Friend WithEvents TxtComentarios As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents CmdExportar As ToolStripButton
    Friend WithEvents mnulimpia As Qios.DevSuite.Components.QContextMenu
    Friend WithEvents mnulimpiatodo As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents CboTipoTienda As ComboBox
    Friend WithEvents Label7 As Label
End Class
