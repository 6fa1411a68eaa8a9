<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Pedido
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'Form invalida a Dispose para limpiar la lista de componentes.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Pedido))
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.CmdNuevo = New System.Windows.Forms.ToolStripButton()
        Me.btnSave = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnSunatDir = New System.Windows.Forms.ToolStripButton()
        Me.btnAddCliente = New System.Windows.Forms.ToolStripButton()
        Me.CmdMenupedido = New Qios.DevSuite.Components.QContextMenu(Me.components)
        Me.CmdBonificar = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.QMenuItem1 = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.CmdModificarItem = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.CmdEliminaritem = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.QMenuItem4 = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.CmdDescuento = New Qios.DevSuite.Components.QMenuItem(Me.components)
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LblSub = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LblDesc = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel4 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LblIgv = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel6 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LblTotal = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LblUtilidad = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel7 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LblFactor = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LblEstadoPedido = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TabControl = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.LstDetalle = New System.Windows.Forms.ListView()
        Me.PnlEncabezado = New System.Windows.Forms.Panel()
        Me.GrpDocumento = New System.Windows.Forms.GroupBox()
        Me.lblDescripcion = New System.Windows.Forms.Label()
        Me.TxtSerie = New System.Windows.Forms.TextBox()
        Me.LblDescripcionSerie = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxtNumero = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtDesde = New System.Windows.Forms.DateTimePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CboTipDoc = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.DtAlm = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.dtvendedor = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.TxtOC = New System.Windows.Forms.TextBox()
        Me.GrpCliente = New System.Windows.Forms.GroupBox()
        Me.LabelLinkCliente = New System.Windows.Forms.LinkLabel()
        Me.TxtRucCliente = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.LblRs = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.LblDir = New System.Windows.Forms.Label()
        Me.LblCondPago = New System.Windows.Forms.Label()
        Me.DtCondPago = New System.Windows.Forms.ComboBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.dtmoneda = New System.Windows.Forms.ComboBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.dtlistaprec = New System.Windows.Forms.ComboBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TxtDir = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.TxtChofer = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.TxtCamion = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.TxtComEntrega = New System.Windows.Forms.TextBox()
        Me.LblComEntregaCount = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.TxtFechaPartida = New System.Windows.Forms.DateTimePicker()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.TxtComent = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ToolStrip.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.TabControl.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.PnlEncabezado.SuspendLayout()
        Me.GrpDocumento.SuspendLayout()
        Me.GrpCliente.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip
        '
        Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CmdNuevo, Me.btnSave, Me.ToolStripSeparator4, Me.btnSunatDir, Me.btnAddCliente})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(1139, 25)
        Me.ToolStrip.TabIndex = 22
        Me.ToolStrip.Text = "ToolStrip1"
        '
        'CmdNuevo
        '
        Me.CmdNuevo.Enabled = False
        Me.CmdNuevo.Name = "CmdNuevo"
        Me.CmdNuevo.Size = New System.Drawing.Size(61, 22)
        Me.CmdNuevo.Text = "➕ Nuevo"
        '
        'btnSave
        '
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(68, 22)
        Me.btnSave.Text = "💾 Guardar"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'btnSunatDir
        '
        Me.btnSunatDir.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnSunatDir.Enabled = False
        Me.btnSunatDir.Name = "btnSunatDir"
        Me.btnSunatDir.Size = New System.Drawing.Size(124, 22)
        Me.btnSunatDir.Text = "🔍 Buscar direcciones"
        Me.btnSunatDir.ToolTipText = "Buscar direcciones en sunat"
        '
        'btnAddCliente
        '
        Me.btnAddCliente.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnAddCliente.Enabled = False
        Me.btnAddCliente.Name = "btnAddCliente"
        Me.btnAddCliente.Size = New System.Drawing.Size(115, 22)
        Me.btnAddCliente.Text = "✏ Modificar cliente"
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
        'StatusStrip1
        '
        Me.StatusStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.LblSub, Me.ToolStripStatusLabel3, Me.LblDesc, Me.ToolStripStatusLabel4, Me.LblIgv, Me.ToolStripStatusLabel6, Me.LblTotal, Me.ToolStripStatusLabel2, Me.LblUtilidad, Me.ToolStripStatusLabel7, Me.LblFactor, Me.LblEstadoPedido})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 538)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(1139, 26)
        Me.StatusStrip1.TabIndex = 29
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(65, 21)
        Me.ToolStripStatusLabel1.Text = "Valor Venta"
        '
        'LblSub
        '
        Me.LblSub.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LblSub.Name = "LblSub"
        Me.LblSub.Size = New System.Drawing.Size(37, 21)
        Me.LblSub.Text = "0.00"
        Me.LblSub.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ToolStripStatusLabel3
        '
        Me.ToolStripStatusLabel3.Name = "ToolStripStatusLabel3"
        Me.ToolStripStatusLabel3.Size = New System.Drawing.Size(63, 21)
        Me.ToolStripStatusLabel3.Text = "Descuento"
        '
        'LblDesc
        '
        Me.LblDesc.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LblDesc.Name = "LblDesc"
        Me.LblDesc.Size = New System.Drawing.Size(37, 21)
        Me.LblDesc.Text = "0.00"
        Me.LblDesc.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ToolStripStatusLabel4
        '
        Me.ToolStripStatusLabel4.Name = "ToolStripStatusLabel4"
        Me.ToolStripStatusLabel4.Size = New System.Drawing.Size(62, 21)
        Me.ToolStripStatusLabel4.Text = "Impuestos"
        '
        'LblIgv
        '
        Me.LblIgv.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LblIgv.Name = "LblIgv"
        Me.LblIgv.Size = New System.Drawing.Size(37, 21)
        Me.LblIgv.Text = "0.00"
        Me.LblIgv.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ToolStripStatusLabel6
        '
        Me.ToolStripStatusLabel6.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.ToolStripStatusLabel6.ForeColor = System.Drawing.Color.DarkGreen
        Me.ToolStripStatusLabel6.Name = "ToolStripStatusLabel6"
        Me.ToolStripStatusLabel6.Size = New System.Drawing.Size(43, 21)
        Me.ToolStripStatusLabel6.Text = "TOTAL"
        '
        'LblTotal
        '
        Me.LblTotal.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold)
        Me.LblTotal.ForeColor = System.Drawing.Color.DarkGreen
        Me.LblTotal.Name = "LblTotal"
        Me.LblTotal.Size = New System.Drawing.Size(41, 21)
        Me.LblTotal.Text = "0.00"
        Me.LblTotal.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(48, 21)
        Me.ToolStripStatusLabel2.Text = "Utilidad"
        '
        'LblUtilidad
        '
        Me.LblUtilidad.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LblUtilidad.Name = "LblUtilidad"
        Me.LblUtilidad.Size = New System.Drawing.Size(37, 21)
        Me.LblUtilidad.Text = "0.00"
        Me.LblUtilidad.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ToolStripStatusLabel7
        '
        Me.ToolStripStatusLabel7.Name = "ToolStripStatusLabel7"
        Me.ToolStripStatusLabel7.Size = New System.Drawing.Size(40, 21)
        Me.ToolStripStatusLabel7.Text = "Factor"
        '
        'LblFactor
        '
        Me.LblFactor.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LblFactor.Name = "LblFactor"
        Me.LblFactor.Size = New System.Drawing.Size(37, 21)
        Me.LblFactor.Text = "0.00"
        Me.LblFactor.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblEstadoPedido
        '
        Me.LblEstadoPedido.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.LblEstadoPedido.Name = "LblEstadoPedido"
        Me.LblEstadoPedido.Size = New System.Drawing.Size(577, 21)
        Me.LblEstadoPedido.Spring = True
        Me.LblEstadoPedido.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabControl
        '
        Me.TabControl.Controls.Add(Me.TabPage1)
        Me.TabControl.Controls.Add(Me.TabPage2)
        Me.TabControl.Controls.Add(Me.TabPage3)
        Me.TabControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl.Location = New System.Drawing.Point(0, 25)
        Me.TabControl.Name = "TabControl"
        Me.TabControl.SelectedIndex = 0
        Me.TabControl.Size = New System.Drawing.Size(1139, 513)
        Me.TabControl.TabIndex = 30
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.TabPage1.Controls.Add(Me.LstDetalle)
        Me.TabPage1.Controls.Add(Me.PnlEncabezado)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(1131, 487)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Pedido"
        '
        'LstDetalle
        '
        Me.LstDetalle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LstDetalle.HideSelection = False
        Me.LstDetalle.Location = New System.Drawing.Point(3, 205)
        Me.LstDetalle.Name = "LstDetalle"
        Me.LstDetalle.Size = New System.Drawing.Size(1125, 279)
        Me.LstDetalle.TabIndex = 0
        Me.LstDetalle.UseCompatibleStateImageBehavior = False
        '
        'PnlEncabezado
        '
        Me.PnlEncabezado.BackColor = System.Drawing.Color.WhiteSmoke
        Me.PnlEncabezado.Controls.Add(Me.GrpDocumento)
        Me.PnlEncabezado.Controls.Add(Me.GrpCliente)
        Me.PnlEncabezado.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlEncabezado.Location = New System.Drawing.Point(3, 3)
        Me.PnlEncabezado.Name = "PnlEncabezado"
        Me.PnlEncabezado.Padding = New System.Windows.Forms.Padding(4)
        Me.PnlEncabezado.Size = New System.Drawing.Size(1125, 202)
        Me.PnlEncabezado.TabIndex = 42
        '
        'GrpDocumento
        '
        Me.GrpDocumento.BackColor = System.Drawing.Color.White
        Me.GrpDocumento.Controls.Add(Me.lblDescripcion)
        Me.GrpDocumento.Controls.Add(Me.TxtSerie)
        Me.GrpDocumento.Controls.Add(Me.LblDescripcionSerie)
        Me.GrpDocumento.Controls.Add(Me.Label1)
        Me.GrpDocumento.Controls.Add(Me.TxtNumero)
        Me.GrpDocumento.Controls.Add(Me.Label3)
        Me.GrpDocumento.Controls.Add(Me.TxtDesde)
        Me.GrpDocumento.Controls.Add(Me.Label2)
        Me.GrpDocumento.Controls.Add(Me.CboTipDoc)
        Me.GrpDocumento.Controls.Add(Me.Label7)
        Me.GrpDocumento.Controls.Add(Me.DtAlm)
        Me.GrpDocumento.Controls.Add(Me.Label14)
        Me.GrpDocumento.Controls.Add(Me.dtvendedor)
        Me.GrpDocumento.Controls.Add(Me.Label21)
        Me.GrpDocumento.Controls.Add(Me.TxtOC)
        Me.GrpDocumento.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.GrpDocumento.ForeColor = System.Drawing.Color.SteelBlue
        Me.GrpDocumento.Location = New System.Drawing.Point(4, 4)
        Me.GrpDocumento.Name = "GrpDocumento"
        Me.GrpDocumento.Size = New System.Drawing.Size(475, 194)
        Me.GrpDocumento.TabIndex = 0
        Me.GrpDocumento.TabStop = False
        Me.GrpDocumento.Text = "Documento"
        '
        'lblDescripcion
        '
        Me.lblDescripcion.Font = New System.Drawing.Font("Segoe UI", 8.5!)
        Me.lblDescripcion.ForeColor = System.Drawing.Color.DimGray
        Me.lblDescripcion.Location = New System.Drawing.Point(6, 24)
        Me.lblDescripcion.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblDescripcion.Name = "lblDescripcion"
        Me.lblDescripcion.Size = New System.Drawing.Size(80, 23)
        Me.lblDescripcion.TabIndex = 0
        Me.lblDescripcion.Text = "Serie"
        Me.lblDescripcion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TxtSerie
        '
        Me.TxtSerie.Location = New System.Drawing.Point(90, 22)
        Me.TxtSerie.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtSerie.Name = "TxtSerie"
        Me.TxtSerie.Size = New System.Drawing.Size(76, 23)
        Me.TxtSerie.TabIndex = 0
        '
        'LblDescripcionSerie
        '
        Me.LblDescripcionSerie.BackColor = System.Drawing.Color.LightGray
        Me.LblDescripcionSerie.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblDescripcionSerie.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LblDescripcionSerie.ForeColor = System.Drawing.Color.DimGray
        Me.LblDescripcionSerie.Location = New System.Drawing.Point(172, 20)
        Me.LblDescripcionSerie.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblDescripcionSerie.Name = "LblDescripcionSerie"
        Me.LblDescripcionSerie.Size = New System.Drawing.Size(298, 25)
        Me.LblDescripcionSerie.TabIndex = 40
        Me.LblDescripcionSerie.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 8.5!)
        Me.Label1.ForeColor = System.Drawing.Color.DimGray
        Me.Label1.Location = New System.Drawing.Point(6, 52)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 23)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Número"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TxtNumero
        '
        Me.TxtNumero.Enabled = False
        Me.TxtNumero.Location = New System.Drawing.Point(90, 50)
        Me.TxtNumero.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtNumero.Name = "TxtNumero"
        Me.TxtNumero.Size = New System.Drawing.Size(76, 23)
        Me.TxtNumero.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Segoe UI", 8.5!)
        Me.Label3.ForeColor = System.Drawing.Color.DimGray
        Me.Label3.Location = New System.Drawing.Point(172, 52)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(72, 23)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Despacho"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TxtDesde
        '
        Me.TxtDesde.Checked = False
        Me.TxtDesde.CustomFormat = "dd/MM/yyyy hh:mm:ss"
        Me.TxtDesde.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.TxtDesde.Location = New System.Drawing.Point(248, 50)
        Me.TxtDesde.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtDesde.Name = "TxtDesde"
        Me.TxtDesde.Size = New System.Drawing.Size(220, 23)
        Me.TxtDesde.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Segoe UI", 8.5!)
        Me.Label2.ForeColor = System.Drawing.Color.DimGray
        Me.Label2.Location = New System.Drawing.Point(6, 80)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(80, 23)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Tip. Doc."
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CboTipDoc
        '
        Me.CboTipDoc.Location = New System.Drawing.Point(90, 78)
        Me.CboTipDoc.Margin = New System.Windows.Forms.Padding(4)
        Me.CboTipDoc.Name = "CboTipDoc"
        Me.CboTipDoc.Size = New System.Drawing.Size(378, 23)
        Me.CboTipDoc.TabIndex = 3
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Segoe UI", 8.5!)
        Me.Label7.ForeColor = System.Drawing.Color.DimGray
        Me.Label7.Location = New System.Drawing.Point(6, 108)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(80, 23)
        Me.Label7.TabIndex = 26
        Me.Label7.Text = "Almacén"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'DtAlm
        '
        Me.DtAlm.Location = New System.Drawing.Point(90, 106)
        Me.DtAlm.Margin = New System.Windows.Forms.Padding(4)
        Me.DtAlm.Name = "DtAlm"
        Me.DtAlm.Size = New System.Drawing.Size(378, 23)
        Me.DtAlm.TabIndex = 4
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Segoe UI", 8.5!)
        Me.Label14.ForeColor = System.Drawing.Color.DimGray
        Me.Label14.Location = New System.Drawing.Point(6, 136)
        Me.Label14.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(80, 23)
        Me.Label14.TabIndex = 33
        Me.Label14.Text = "Vendedor"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'dtvendedor
        '
        Me.dtvendedor.Location = New System.Drawing.Point(90, 134)
        Me.dtvendedor.Margin = New System.Windows.Forms.Padding(4)
        Me.dtvendedor.Name = "dtvendedor"
        Me.dtvendedor.Size = New System.Drawing.Size(378, 23)
        Me.dtvendedor.TabIndex = 5
        '
        'Label21
        '
        Me.Label21.Font = New System.Drawing.Font("Segoe UI", 8.5!)
        Me.Label21.ForeColor = System.Drawing.Color.DimGray
        Me.Label21.Location = New System.Drawing.Point(6, 164)
        Me.Label21.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(80, 23)
        Me.Label21.TabIndex = 37
        Me.Label21.Text = "O. Com."
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TxtOC
        '
        Me.TxtOC.Location = New System.Drawing.Point(90, 162)
        Me.TxtOC.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtOC.MaxLength = 30
        Me.TxtOC.Name = "TxtOC"
        Me.TxtOC.Size = New System.Drawing.Size(378, 23)
        Me.TxtOC.TabIndex = 6
        '
        'GrpCliente
        '
        Me.GrpCliente.BackColor = System.Drawing.Color.White
        Me.GrpCliente.Controls.Add(Me.LabelLinkCliente)
        Me.GrpCliente.Controls.Add(Me.TxtRucCliente)
        Me.GrpCliente.Controls.Add(Me.Label6)
        Me.GrpCliente.Controls.Add(Me.LblRs)
        Me.GrpCliente.Controls.Add(Me.Label4)
        Me.GrpCliente.Controls.Add(Me.LblDir)
        Me.GrpCliente.Controls.Add(Me.LblCondPago)
        Me.GrpCliente.Controls.Add(Me.DtCondPago)
        Me.GrpCliente.Controls.Add(Me.Label15)
        Me.GrpCliente.Controls.Add(Me.dtmoneda)
        Me.GrpCliente.Controls.Add(Me.Label13)
        Me.GrpCliente.Controls.Add(Me.dtlistaprec)
        Me.GrpCliente.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.GrpCliente.ForeColor = System.Drawing.Color.SteelBlue
        Me.GrpCliente.Location = New System.Drawing.Point(479, 4)
        Me.GrpCliente.Name = "GrpCliente"
        Me.GrpCliente.Size = New System.Drawing.Size(639, 194)
        Me.GrpCliente.TabIndex = 1
        Me.GrpCliente.TabStop = False
        Me.GrpCliente.Text = "Cliente"
        '
        'LabelLinkCliente
        '
        Me.LabelLinkCliente.Location = New System.Drawing.Point(6, 24)
        Me.LabelLinkCliente.Name = "LabelLinkCliente"
        Me.LabelLinkCliente.Size = New System.Drawing.Size(80, 23)
        Me.LabelLinkCliente.TabIndex = 38
        Me.LabelLinkCliente.TabStop = True
        Me.LabelLinkCliente.Text = "Cliente"
        Me.LabelLinkCliente.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TxtRucCliente
        '
        Me.TxtRucCliente.Location = New System.Drawing.Point(90, 22)
        Me.TxtRucCliente.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtRucCliente.MaxLength = 11
        Me.TxtRucCliente.Name = "TxtRucCliente"
        Me.TxtRucCliente.Size = New System.Drawing.Size(180, 23)
        Me.TxtRucCliente.TabIndex = 0
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Segoe UI", 8.5!)
        Me.Label6.ForeColor = System.Drawing.Color.DimGray
        Me.Label6.Location = New System.Drawing.Point(6, 52)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(80, 23)
        Me.Label6.TabIndex = 13
        Me.Label6.Text = "R. Social"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblRs
        '
        Me.LblRs.BackColor = System.Drawing.Color.LightGray
        Me.LblRs.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblRs.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LblRs.ForeColor = System.Drawing.Color.DimGray
        Me.LblRs.Location = New System.Drawing.Point(90, 50)
        Me.LblRs.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblRs.Name = "LblRs"
        Me.LblRs.Size = New System.Drawing.Size(542, 25)
        Me.LblRs.TabIndex = 1
        Me.LblRs.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Segoe UI", 8.5!)
        Me.Label4.ForeColor = System.Drawing.Color.DimGray
        Me.Label4.Location = New System.Drawing.Point(6, 80)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(80, 23)
        Me.Label4.TabIndex = 14
        Me.Label4.Text = "Dirección"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblDir
        '
        Me.LblDir.BackColor = System.Drawing.Color.LightGray
        Me.LblDir.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblDir.Font = New System.Drawing.Font("Segoe UI", 8.5!, System.Drawing.FontStyle.Italic)
        Me.LblDir.ForeColor = System.Drawing.Color.DimGray
        Me.LblDir.Location = New System.Drawing.Point(90, 78)
        Me.LblDir.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblDir.Name = "LblDir"
        Me.LblDir.Size = New System.Drawing.Size(542, 25)
        Me.LblDir.TabIndex = 2
        Me.LblDir.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblCondPago
        '
        Me.LblCondPago.Font = New System.Drawing.Font("Segoe UI", 8.5!)
        Me.LblCondPago.ForeColor = System.Drawing.Color.DimGray
        Me.LblCondPago.Location = New System.Drawing.Point(6, 108)
        Me.LblCondPago.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblCondPago.Name = "LblCondPago"
        Me.LblCondPago.Size = New System.Drawing.Size(80, 23)
        Me.LblCondPago.TabIndex = 28
        Me.LblCondPago.Text = "Cond. Pago"
        Me.LblCondPago.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'DtCondPago
        '
        Me.DtCondPago.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DtCondPago.FormattingEnabled = True
        Me.DtCondPago.Location = New System.Drawing.Point(90, 106)
        Me.DtCondPago.Margin = New System.Windows.Forms.Padding(4)
        Me.DtCondPago.Name = "DtCondPago"
        Me.DtCondPago.Size = New System.Drawing.Size(180, 23)
        Me.DtCondPago.TabIndex = 3
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Segoe UI", 8.5!)
        Me.Label15.ForeColor = System.Drawing.Color.DimGray
        Me.Label15.Location = New System.Drawing.Point(278, 108)
        Me.Label15.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(64, 23)
        Me.Label15.TabIndex = 35
        Me.Label15.Text = "Moneda"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'dtmoneda
        '
        Me.dtmoneda.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.dtmoneda.FormattingEnabled = True
        Me.dtmoneda.Location = New System.Drawing.Point(346, 106)
        Me.dtmoneda.Margin = New System.Windows.Forms.Padding(4)
        Me.dtmoneda.Name = "dtmoneda"
        Me.dtmoneda.Size = New System.Drawing.Size(286, 23)
        Me.dtmoneda.TabIndex = 4
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Segoe UI", 8.5!)
        Me.Label13.ForeColor = System.Drawing.Color.DimGray
        Me.Label13.Location = New System.Drawing.Point(6, 136)
        Me.Label13.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(80, 23)
        Me.Label13.TabIndex = 31
        Me.Label13.Text = "L. Precios"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'dtlistaprec
        '
        Me.dtlistaprec.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.dtlistaprec.FormattingEnabled = True
        Me.dtlistaprec.Location = New System.Drawing.Point(90, 134)
        Me.dtlistaprec.Margin = New System.Windows.Forms.Padding(4)
        Me.dtlistaprec.Name = "dtlistaprec"
        Me.dtlistaprec.Size = New System.Drawing.Size(542, 23)
        Me.dtlistaprec.TabIndex = 5
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.Transparent
        Me.TabPage2.Controls.Add(Me.TxtDir)
        Me.TabPage2.Controls.Add(Me.Label17)
        Me.TabPage2.Controls.Add(Me.TxtChofer)
        Me.TabPage2.Controls.Add(Me.Label20)
        Me.TabPage2.Controls.Add(Me.TxtCamion)
        Me.TabPage2.Controls.Add(Me.Label19)
        Me.TabPage2.Controls.Add(Me.Label18)
        Me.TabPage2.Controls.Add(Me.TxtComEntrega)
        Me.TabPage2.Controls.Add(Me.LblComEntregaCount)
        Me.TabPage2.Controls.Add(Me.Label16)
        Me.TabPage2.Controls.Add(Me.TxtFechaPartida)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(1131, 487)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Logística"
        '
        'TxtDir
        '
        Me.TxtDir.Location = New System.Drawing.Point(151, 88)
        Me.TxtDir.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtDir.Name = "TxtDir"
        Me.TxtDir.Size = New System.Drawing.Size(863, 20)
        Me.TxtDir.TabIndex = 3
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(5, 89)
        Me.Label17.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(77, 13)
        Me.Label17.TabIndex = 51
        Me.Label17.Text = "Dir. de entrega"
        '
        'TxtChofer
        '
        Me.TxtChofer.Location = New System.Drawing.Point(151, 60)
        Me.TxtChofer.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtChofer.Name = "TxtChofer"
        Me.TxtChofer.Size = New System.Drawing.Size(443, 20)
        Me.TxtChofer.TabIndex = 2
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(5, 63)
        Me.Label20.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(38, 13)
        Me.Label20.TabIndex = 50
        Me.Label20.Text = "Chofer"
        '
        'TxtCamion
        '
        Me.TxtCamion.Location = New System.Drawing.Point(151, 32)
        Me.TxtCamion.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtCamion.Name = "TxtCamion"
        Me.TxtCamion.Size = New System.Drawing.Size(443, 20)
        Me.TxtCamion.TabIndex = 1
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(5, 35)
        Me.Label19.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(42, 13)
        Me.Label19.TabIndex = 49
        Me.Label19.Text = "Camión"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(5, 115)
        Me.Label18.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(83, 13)
        Me.Label18.TabIndex = 48
        Me.Label18.Text = "Ref. adicionales"
        '
        'TxtComEntrega
        '
        Me.TxtComEntrega.Location = New System.Drawing.Point(151, 115)
        Me.TxtComEntrega.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtComEntrega.MaxLength = 150
        Me.TxtComEntrega.Name = "TxtComEntrega"
        Me.TxtComEntrega.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TxtComEntrega.Size = New System.Drawing.Size(863, 20)
        Me.TxtComEntrega.TabIndex = 4
        '
        'LblComEntregaCount
        '
        Me.LblComEntregaCount.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.LblComEntregaCount.ForeColor = System.Drawing.Color.DimGray
        Me.LblComEntregaCount.Location = New System.Drawing.Point(151, 140)
        Me.LblComEntregaCount.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblComEntregaCount.Name = "LblComEntregaCount"
        Me.LblComEntregaCount.Size = New System.Drawing.Size(120, 18)
        Me.LblComEntregaCount.TabIndex = 52
        Me.LblComEntregaCount.Text = "0/150"
        Me.LblComEntregaCount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(5, 11)
        Me.Label16.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(97, 13)
        Me.Label16.TabIndex = 44
        Me.Label16.Text = "Inicio de Translado"
        '
        'TxtFechaPartida
        '
        Me.TxtFechaPartida.Checked = False
        Me.TxtFechaPartida.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.TxtFechaPartida.Location = New System.Drawing.Point(151, 6)
        Me.TxtFechaPartida.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtFechaPartida.Name = "TxtFechaPartida"
        Me.TxtFechaPartida.ShowCheckBox = True
        Me.TxtFechaPartida.Size = New System.Drawing.Size(167, 20)
        Me.TxtFechaPartida.TabIndex = 0
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.TxtComent)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(1131, 487)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Comentarios"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'TxtComent
        '
        Me.TxtComent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtComent.Location = New System.Drawing.Point(3, 3)
        Me.TxtComent.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtComent.Multiline = True
        Me.TxtComent.Name = "TxtComent"
        Me.TxtComent.Size = New System.Drawing.Size(1125, 481)
        Me.TxtComent.TabIndex = 16
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(0, 0)
        Me.GroupBox1.TabIndex = 99
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Visible = False
        '
        'Pedido
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(1139, 564)
        Me.Controls.Add(Me.TabControl)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.ToolStrip)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.Name = "Pedido"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Pedido"
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.TabControl.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.PnlEncabezado.ResumeLayout(False)
        Me.GrpDocumento.ResumeLayout(False)
        Me.GrpDocumento.PerformLayout()
        Me.GrpCliente.ResumeLayout(False)
        Me.GrpCliente.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents CmdNuevo As ToolStripButton
    Friend WithEvents CmdMenupedido As Qios.DevSuite.Components.QContextMenu
    Friend WithEvents CmdBonificar As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents QMenuItem1 As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents CmdModificarItem As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents CmdEliminaritem As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents QMenuItem4 As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents CmdDescuento As Qios.DevSuite.Components.QMenuItem
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As ToolStripStatusLabel
    Friend WithEvents LblSub As ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel3 As ToolStripStatusLabel
    Friend WithEvents LblDesc As ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel4 As ToolStripStatusLabel
    Friend WithEvents LblIgv As ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel6 As ToolStripStatusLabel
    Friend WithEvents LblTotal As ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel2 As ToolStripStatusLabel
    Friend WithEvents LblUtilidad As ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel7 As ToolStripStatusLabel
    Friend WithEvents LblFactor As ToolStripStatusLabel
    Friend WithEvents LblEstadoPedido As ToolStripStatusLabel
    Friend WithEvents btnSave As ToolStripButton
    Friend WithEvents btnSunatDir As ToolStripButton
    Friend WithEvents TabControl As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents LstDetalle As ListView
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents PnlEncabezado As Panel
    Friend WithEvents GrpDocumento As GroupBox
    Friend WithEvents GrpCliente As GroupBox
    Friend WithEvents TxtRucCliente As TextBox
    Friend WithEvents LblCondPago As Label
    Friend WithEvents LblRs As Label
    Friend WithEvents TxtNumero As TextBox
    Friend WithEvents LabelLinkCliente As LinkLabel
    Friend WithEvents DtCondPago As ComboBox
    Friend WithEvents TxtOC As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents CboTipDoc As TextBox
    Friend WithEvents LblDir As Label
    Friend WithEvents Label21 As Label
    Friend WithEvents Label14 As Label
    Friend WithEvents dtvendedor As TextBox
    Friend WithEvents Label13 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents DtAlm As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents Label15 As Label
    Friend WithEvents TxtDesde As DateTimePicker
    Friend WithEvents lblDescripcion As Label
    Friend WithEvents dtmoneda As ComboBox
    Friend WithEvents Label7 As Label
    Friend WithEvents TxtSerie As TextBox
    Friend WithEvents dtlistaprec As ComboBox
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents TxtDir As TextBox
    Friend WithEvents Label17 As Label
    Friend WithEvents TxtChofer As TextBox
    Friend WithEvents Label20 As Label
    Friend WithEvents TxtCamion As TextBox
    Friend WithEvents Label19 As Label
    Friend WithEvents Label18 As Label
    Friend WithEvents TxtComEntrega As TextBox
    Friend WithEvents LblComEntregaCount As Label
    Friend WithEvents Label16 As Label
    Friend WithEvents TxtFechaPartida As DateTimePicker
    Friend WithEvents TabPage3 As TabPage
    Friend WithEvents TxtComent As TextBox
    Friend WithEvents LblDescripcionSerie As Label
    Friend WithEvents btnAddCliente As ToolStripButton
End Class
