<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Venta
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Venta))
        Me.CmdMenupedido = New Qios.DevSuite.Components.QContextMenu(Me.components)
        Me.CmdBonificar = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.QMenuItem1 = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.CmdModificarItem = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.CmdEliminaritem = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.QMenuItem4 = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.CmdDescuento = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.CmdNuevo = New System.Windows.Forms.ToolStripButton()
        Me.CmdEditar = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.CmdGuardar = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.CmdAddCliente = New System.Windows.Forms.ToolStripButton()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.LabelLinkCliente = New System.Windows.Forms.LinkLabel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtDato3 = New System.Windows.Forms.TextBox()
        Me.CboTipDoc = New System.Windows.Forms.ComboBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.dtvendedor = New System.Windows.Forms.ComboBox()
        Me.DtAlm = New System.Windows.Forms.ComboBox()
        Me.dtlistaprec = New System.Windows.Forms.ComboBox()
        Me.dtmoneda = New System.Windows.Forms.ComboBox()
        Me.lblDescripcion = New System.Windows.Forms.Label()
        Me.LblRs = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.TxtDato1 = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxtDesde = New System.Windows.Forms.DateTimePicker()
        Me.LblDir = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.DtCondPago = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtDato2 = New System.Windows.Forms.TextBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TxtComent = New System.Windows.Forms.TextBox()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LblSub = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LblDesc = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel4 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LblIgv = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel6 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LblTotal = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LstDetalle = New System.Windows.Forms.ListView()
        Me.ToolStrip.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'CmdMenupedido
        '
        Me.CmdMenupedido.MenuItems.AddRange(New Qios.DevSuite.Components.QMenuItem() {Me.CmdBonificar, Me.QMenuItem1, Me.CmdModificarItem, Me.CmdEliminaritem, Me.QMenuItem4, Me.CmdDescuento})
        '
        'CmdBonificar
        '
        Me.CmdBonificar.Icon = CType(resources.GetObject("CmdBonificar.Icon"), System.Drawing.Icon)
        Me.CmdBonificar.Title = "Bonificar venta"
        Me.CmdBonificar.ToolTip = "Agregar Bonificación"
        '
        'QMenuItem1
        '
        Me.QMenuItem1.IsSeparator = True
        '
        'CmdModificarItem
        '
        Me.CmdModificarItem.Icon = CType(resources.GetObject("CmdModificarItem.Icon"), System.Drawing.Icon)
        Me.CmdModificarItem.Title = "Editar item"
        '
        'CmdEliminaritem
        '
        Me.CmdEliminaritem.Icon = CType(resources.GetObject("CmdEliminaritem.Icon"), System.Drawing.Icon)
        Me.CmdEliminaritem.Title = "Eliminar Item"
        '
        'QMenuItem4
        '
        Me.QMenuItem4.IsSeparator = True
        '
        'CmdDescuento
        '
        Me.CmdDescuento.Icon = CType(resources.GetObject("CmdDescuento.Icon"), System.Drawing.Icon)
        Me.CmdDescuento.Title = "Hacer descuento"
        '
        'ToolStrip
        '
        Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CmdNuevo, Me.CmdEditar, Me.ToolStripSeparator4, Me.CmdGuardar, Me.ToolStripSeparator1, Me.CmdAddCliente})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(1128, 27)
        Me.ToolStrip.TabIndex = 24
        Me.ToolStrip.Text = "ToolStrip1"
        '
        'CmdNuevo
        '
        Me.CmdNuevo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CmdNuevo.Enabled = False
        Me.CmdNuevo.Name = "CmdNuevo"
        Me.CmdNuevo.Size = New System.Drawing.Size(24, 36)
        Me.CmdNuevo.Text = "➕ Nuevo Item"
        '
        'CmdEditar
        '
        Me.CmdEditar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CmdEditar.Enabled = False
        Me.CmdEditar.Name = "CmdEditar"
        Me.CmdEditar.Size = New System.Drawing.Size(24, 36)
        Me.CmdEditar.Text = "✏ Editar Item"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 27)
        '
        'CmdGuardar
        '
        Me.CmdGuardar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CmdGuardar.Enabled = False
        Me.CmdGuardar.Name = "CmdGuardar"
        Me.CmdGuardar.Size = New System.Drawing.Size(24, 36)
        Me.CmdGuardar.Text = "💾 Guardar"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 27)
        '
        'CmdAddCliente
        '
        Me.CmdAddCliente.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CmdAddCliente.Name = "CmdAddCliente"
        Me.CmdAddCliente.Size = New System.Drawing.Size(24, 36)
        Me.CmdAddCliente.Text = "➕ Agregar/Modificar Cliente"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.TabControl1.Location = New System.Drawing.Point(0, 27)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(1128, 188)
        Me.TabControl1.TabIndex = 25
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.Transparent
        Me.TabPage1.Controls.Add(Me.LabelLinkCliente)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.TxtDato3)
        Me.TabPage1.Controls.Add(Me.CboTipDoc)
        Me.TabPage1.Controls.Add(Me.Label15)
        Me.TabPage1.Controls.Add(Me.dtvendedor)
        Me.TabPage1.Controls.Add(Me.DtAlm)
        Me.TabPage1.Controls.Add(Me.dtlistaprec)
        Me.TabPage1.Controls.Add(Me.dtmoneda)
        Me.TabPage1.Controls.Add(Me.lblDescripcion)
        Me.TabPage1.Controls.Add(Me.LblRs)
        Me.TabPage1.Controls.Add(Me.Label7)
        Me.TabPage1.Controls.Add(Me.Label13)
        Me.TabPage1.Controls.Add(Me.TxtDato1)
        Me.TabPage1.Controls.Add(Me.Label6)
        Me.TabPage1.Controls.Add(Me.TxtDesde)
        Me.TabPage1.Controls.Add(Me.LblDir)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.DtCondPago)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.Label12)
        Me.TabPage1.Controls.Add(Me.Label14)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.TxtDato2)
        Me.TabPage1.Location = New System.Drawing.Point(4, 25)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(1120, 159)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Datos del documento"
        '
        'LabelLinkCliente
        '
        Me.LabelLinkCliente.AutoSize = True
        Me.LabelLinkCliente.Location = New System.Drawing.Point(395, 10)
        Me.LabelLinkCliente.Name = "LabelLinkCliente"
        Me.LabelLinkCliente.Size = New System.Drawing.Size(51, 17)
        Me.LabelLinkCliente.TabIndex = 36
        Me.LabelLinkCliente.TabStop = True
        Me.LabelLinkCliente.Text = "Cliente"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(396, 67)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(67, 17)
        Me.Label4.TabIndex = 14
        Me.Label4.Text = "Dirección"
        '
        'TxtDato3
        '
        Me.TxtDato3.Location = New System.Drawing.Point(490, 7)
        Me.TxtDato3.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtDato3.MaxLength = 11
        Me.TxtDato3.Name = "TxtDato3"
        Me.TxtDato3.Size = New System.Drawing.Size(187, 22)
        Me.TxtDato3.TabIndex = 7
        '
        'CboTipDoc
        '
        Me.CboTipDoc.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboTipDoc.FormattingEnabled = True
        Me.CboTipDoc.Location = New System.Drawing.Point(88, 7)
        Me.CboTipDoc.Margin = New System.Windows.Forms.Padding(4)
        Me.CboTipDoc.Name = "CboTipDoc"
        Me.CboTipDoc.Size = New System.Drawing.Size(284, 24)
        Me.CboTipDoc.TabIndex = 0
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(838, 98)
        Me.Label15.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(59, 17)
        Me.Label15.TabIndex = 35
        Me.Label15.Text = "Moneda"
        '
        'dtvendedor
        '
        Me.dtvendedor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.dtvendedor.FormattingEnabled = True
        Me.dtvendedor.Location = New System.Drawing.Point(88, 123)
        Me.dtvendedor.Margin = New System.Windows.Forms.Padding(4)
        Me.dtvendedor.Name = "dtvendedor"
        Me.dtvendedor.Size = New System.Drawing.Size(284, 24)
        Me.dtvendedor.TabIndex = 6
        '
        'DtAlm
        '
        Me.DtAlm.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DtAlm.FormattingEnabled = True
        Me.DtAlm.Location = New System.Drawing.Point(88, 95)
        Me.DtAlm.Margin = New System.Windows.Forms.Padding(4)
        Me.DtAlm.Name = "DtAlm"
        Me.DtAlm.Size = New System.Drawing.Size(284, 24)
        Me.DtAlm.TabIndex = 5
        '
        'dtlistaprec
        '
        Me.dtlistaprec.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.dtlistaprec.FormattingEnabled = True
        Me.dtlistaprec.Location = New System.Drawing.Point(490, 123)
        Me.dtlistaprec.Margin = New System.Windows.Forms.Padding(4)
        Me.dtlistaprec.Name = "dtlistaprec"
        Me.dtlistaprec.Size = New System.Drawing.Size(621, 24)
        Me.dtlistaprec.TabIndex = 10
        '
        'dtmoneda
        '
        Me.dtmoneda.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.dtmoneda.FormattingEnabled = True
        Me.dtmoneda.Location = New System.Drawing.Point(908, 95)
        Me.dtmoneda.Margin = New System.Windows.Forms.Padding(4)
        Me.dtmoneda.Name = "dtmoneda"
        Me.dtmoneda.Size = New System.Drawing.Size(203, 24)
        Me.dtmoneda.TabIndex = 3
        '
        'lblDescripcion
        '
        Me.lblDescripcion.AutoSize = True
        Me.lblDescripcion.Location = New System.Drawing.Point(17, 40)
        Me.lblDescripcion.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblDescripcion.Name = "lblDescripcion"
        Me.lblDescripcion.Size = New System.Drawing.Size(41, 17)
        Me.lblDescripcion.TabIndex = 0
        Me.lblDescripcion.Text = "Serie"
        '
        'LblRs
        '
        Me.LblRs.Location = New System.Drawing.Point(490, 36)
        Me.LblRs.Margin = New System.Windows.Forms.Padding(4)
        Me.LblRs.MaxLength = 100
        Me.LblRs.Multiline = True
        Me.LblRs.Name = "LblRs"
        Me.LblRs.Size = New System.Drawing.Size(621, 24)
        Me.LblRs.TabIndex = 8
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(15, 99)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(62, 17)
        Me.Label7.TabIndex = 26
        Me.Label7.Text = "Almacén"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(396, 126)
        Me.Label13.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(75, 17)
        Me.Label13.TabIndex = 31
        Me.Label13.Text = "Lista Prec."
        '
        'TxtDato1
        '
        Me.TxtDato1.Enabled = False
        Me.TxtDato1.Location = New System.Drawing.Point(88, 37)
        Me.TxtDato1.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtDato1.Name = "TxtDato1"
        Me.TxtDato1.Size = New System.Drawing.Size(43, 22)
        Me.TxtDato1.TabIndex = 1
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(396, 39)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(64, 17)
        Me.Label6.TabIndex = 13
        Me.Label6.Text = "R. Social"
        '
        'TxtDesde
        '
        Me.TxtDesde.CustomFormat = "dd/MM/yyyy hh:mm:ss "
        Me.TxtDesde.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.TxtDesde.Location = New System.Drawing.Point(88, 65)
        Me.TxtDesde.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtDesde.Name = "TxtDesde"
        Me.TxtDesde.Size = New System.Drawing.Size(109, 22)
        Me.TxtDesde.TabIndex = 4
        '
        'LblDir
        '
        Me.LblDir.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblDir.Location = New System.Drawing.Point(490, 63)
        Me.LblDir.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblDir.Name = "LblDir"
        Me.LblDir.Size = New System.Drawing.Size(621, 26)
        Me.LblDir.TabIndex = 16
        Me.LblDir.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(136, 40)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(58, 17)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Numero"
        '
        'DtCondPago
        '
        Me.DtCondPago.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DtCondPago.FormattingEnabled = True
        Me.DtCondPago.Location = New System.Drawing.Point(490, 95)
        Me.DtCondPago.Margin = New System.Windows.Forms.Padding(4)
        Me.DtCondPago.Name = "DtCondPago"
        Me.DtCondPago.Size = New System.Drawing.Size(340, 24)
        Me.DtCondPago.TabIndex = 9
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(15, 70)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(47, 17)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Fecha"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(396, 98)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(82, 17)
        Me.Label12.TabIndex = 28
        Me.Label12.Text = "Cond. Pago"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(10, 126)
        Me.Label14.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(70, 17)
        Me.Label14.TabIndex = 33
        Me.Label14.Text = "Vendedor"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 11)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(65, 17)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Tip. Doc."
        '
        'TxtDato2
        '
        Me.TxtDato2.Enabled = False
        Me.TxtDato2.Location = New System.Drawing.Point(207, 37)
        Me.TxtDato2.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtDato2.Name = "TxtDato2"
        Me.TxtDato2.Size = New System.Drawing.Size(165, 22)
        Me.TxtDato2.TabIndex = 2
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.TxtComent)
        Me.TabPage2.Location = New System.Drawing.Point(4, 25)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(1120, 159)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Comentarios"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'TxtComent
        '
        Me.TxtComent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtComent.Location = New System.Drawing.Point(3, 3)
        Me.TxtComent.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtComent.Multiline = True
        Me.TxtComent.Name = "TxtComent"
        Me.TxtComent.Size = New System.Drawing.Size(1114, 153)
        Me.TxtComent.TabIndex = 0
        '
        'StatusStrip1
        '
        Me.StatusStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.LblSub, Me.ToolStripStatusLabel3, Me.LblDesc, Me.ToolStripStatusLabel4, Me.LblIgv, Me.ToolStripStatusLabel6, Me.LblTotal})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 562)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(1128, 28)
        Me.StatusStrip1.TabIndex = 28
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(84, 23)
        Me.ToolStripStatusLabel1.Text = "Valor Venta"
        '
        'LblSub
        '
        Me.LblSub.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LblSub.Name = "LblSub"
        Me.LblSub.Size = New System.Drawing.Size(45, 23)
        Me.LblSub.Text = "0.00"
        Me.LblSub.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ToolStripStatusLabel3
        '
        Me.ToolStripStatusLabel3.Name = "ToolStripStatusLabel3"
        Me.ToolStripStatusLabel3.Size = New System.Drawing.Size(79, 23)
        Me.ToolStripStatusLabel3.Text = "Descuento"
        '
        'LblDesc
        '
        Me.LblDesc.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LblDesc.Name = "LblDesc"
        Me.LblDesc.Size = New System.Drawing.Size(45, 23)
        Me.LblDesc.Text = "0.00"
        Me.LblDesc.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ToolStripStatusLabel4
        '
        Me.ToolStripStatusLabel4.Name = "ToolStripStatusLabel4"
        Me.ToolStripStatusLabel4.Size = New System.Drawing.Size(77, 23)
        Me.ToolStripStatusLabel4.Text = "Impuestos"
        '
        'LblIgv
        '
        Me.LblIgv.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LblIgv.Name = "LblIgv"
        Me.LblIgv.Size = New System.Drawing.Size(45, 23)
        Me.LblIgv.Text = "0.00"
        Me.LblIgv.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ToolStripStatusLabel6
        '
        Me.ToolStripStatusLabel6.Name = "ToolStripStatusLabel6"
        Me.ToolStripStatusLabel6.Size = New System.Drawing.Size(42, 23)
        Me.ToolStripStatusLabel6.Text = "Total"
        '
        'LblTotal
        '
        Me.LblTotal.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LblTotal.Name = "LblTotal"
        Me.LblTotal.Size = New System.Drawing.Size(45, 23)
        Me.LblTotal.Text = "0.00"
        Me.LblTotal.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LstDetalle
        '
        Me.LstDetalle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LstDetalle.HideSelection = False
        Me.LstDetalle.Location = New System.Drawing.Point(0, 215)
        Me.LstDetalle.Margin = New System.Windows.Forms.Padding(4)
        Me.LstDetalle.Name = "LstDetalle"
        Me.LstDetalle.Size = New System.Drawing.Size(1128, 347)
        Me.LstDetalle.TabIndex = 29
        Me.LstDetalle.UseCompatibleStateImageBehavior = False
        '
        'Venta
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1128, 590)
        Me.Controls.Add(Me.LstDetalle)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.ToolStrip)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "Venta"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Comprobante de pago"
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CmdMenupedido As Qios.DevSuite.Components.QContextMenu
    Friend WithEvents CmdBonificar As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents QMenuItem1 As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents CmdModificarItem As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents CmdEliminaritem As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents QMenuItem4 As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents CmdDescuento As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents CmdNuevo As ToolStripButton
    Friend WithEvents CmdEditar As ToolStripButton
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Friend WithEvents CmdGuardar As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents CmdAddCliente As ToolStripButton
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents Label4 As Label
    Friend WithEvents TxtDato3 As TextBox
    Friend WithEvents CboTipDoc As ComboBox
    Friend WithEvents Label15 As Label
    Friend WithEvents dtvendedor As ComboBox
    Friend WithEvents DtAlm As ComboBox
    Friend WithEvents dtlistaprec As ComboBox
    Friend WithEvents dtmoneda As ComboBox
    Friend WithEvents lblDescripcion As Label
    Friend WithEvents LblRs As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents Label13 As Label
    Friend WithEvents TxtDato1 As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents TxtDesde As DateTimePicker
    Friend WithEvents LblDir As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents DtCondPago As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents Label14 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents TxtDato2 As TextBox
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents TxtComent As TextBox
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As ToolStripStatusLabel
    Friend WithEvents LblSub As ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel3 As ToolStripStatusLabel
    Friend WithEvents LblDesc As ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel4 As ToolStripStatusLabel
    Friend WithEvents LblIgv As ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel6 As ToolStripStatusLabel
    Friend WithEvents LblTotal As ToolStripStatusLabel
    Friend WithEvents LstDetalle As ListView
    Friend WithEvents LabelLinkCliente As LinkLabel
End Class
