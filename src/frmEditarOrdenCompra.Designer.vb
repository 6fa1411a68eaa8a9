Partial Class frmEditarOrdenCompra
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditarOrdenCompra))
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.btnNuevo = New System.Windows.Forms.ToolStripButton()
        Me.btnGuardar = New System.Windows.Forms.ToolStripButton()
        Me.btnEditar = New System.Windows.Forms.ToolStripButton()
        Me.btnCancelar = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnBuscarProveedor = New System.Windows.Forms.ToolStripButton()
        Me.btnAgregarProveedor = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnAgregarProducto = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnCalcularTotales = New System.Windows.Forms.ToolStripButton()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.LblSubtotal = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LblIVA = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LblTotal = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TabControl = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TableLayoutMain = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupBoxEncabezado = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanelHeader = New System.Windows.Forms.TableLayoutPanel()
        Me.PanelProveedor = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblProveedor = New System.Windows.Forms.Label()
        Me.txtIdProveedor = New System.Windows.Forms.TextBox()
        Me.cboIncoterm = New System.Windows.Forms.TextBox()
        Me.cboTipoCompra = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.cboMoneda = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.PanelFechas = New System.Windows.Forms.Panel()
        Me.lblplazo = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.dtpFechaEmision = New System.Windows.Forms.DateTimePicker()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.dtpFechaEntrega = New System.Windows.Forms.DateTimePicker()
        Me.PanelDatos = New System.Windows.Forms.Panel()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtIdOC = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.txtNumeroOC = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtUsuario = New System.Windows.Forms.TextBox()
        Me.PanelEstado = New System.Windows.Forms.Panel()
        Me.cboPrioridad = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cboEstado = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.PanelDetalles = New System.Windows.Forms.Panel()
        Me.GroupBoxDetalles = New System.Windows.Forms.GroupBox()
        Me.sgDetalles = New SourceGrid.Grid()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.GroupBoxTotales = New System.Windows.Forms.GroupBox()
        Me.txtTipoCambio = New System.Windows.Forms.TextBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.txtTotal = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtIVA = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtSubtotal = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.txtObservaciones = New System.Windows.Forms.TextBox()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.GroupBoxAprobaciones = New System.Windows.Forms.GroupBox()
        Me.lvHistorial = New System.Windows.Forms.ListView()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolStrip.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.TabControl.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TableLayoutMain.SuspendLayout()
        Me.GroupBoxEncabezado.SuspendLayout()
        Me.TableLayoutPanelHeader.SuspendLayout()
        Me.PanelProveedor.SuspendLayout()
        Me.PanelFechas.SuspendLayout()
        Me.PanelDatos.SuspendLayout()
        Me.PanelEstado.SuspendLayout()
        Me.PanelDetalles.SuspendLayout()
        Me.GroupBoxDetalles.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBoxTotales.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.GroupBoxAprobaciones.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip
        '
        Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnNuevo, Me.btnGuardar, Me.btnEditar, Me.btnCancelar, Me.ToolStripSeparator1, Me.btnBuscarProveedor, Me.btnAgregarProveedor, Me.ToolStripSeparator2, Me.btnAgregarProducto, Me.ToolStripSeparator3, Me.btnCalcularTotales})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(1114, 31)
        Me.ToolStrip.TabIndex = 22
        Me.ToolStrip.Text = "ToolStrip"
        '
        'btnNuevo
        '
        Me.btnNuevo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnNuevo.Name = "btnNuevo"
        Me.btnNuevo.Size = New System.Drawing.Size(28, 36)
        Me.btnNuevo.Text = "➕ &Nuevo"
        '
        'btnGuardar
        '
        Me.btnGuardar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(28, 36)
        Me.btnGuardar.Text = "💾 &Guardar"
        '
        'btnEditar
        '
        Me.btnEditar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnEditar.Name = "btnEditar"
        Me.btnEditar.Size = New System.Drawing.Size(28, 36)
        Me.btnEditar.Text = "✏ &Editar"
        '
        'btnCancelar
        '
        Me.btnCancelar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(28, 36)
        Me.btnCancelar.Text = "✖ &Cancelar"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 31)
        '
        'btnBuscarProveedor
        '
        Me.btnBuscarProveedor.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnBuscarProveedor.Name = "btnBuscarProveedor"
        Me.btnBuscarProveedor.Size = New System.Drawing.Size(28, 36)
        Me.btnBuscarProveedor.Text = "🔍 &Buscar Proveedor"
        '
        'btnAgregarProveedor
        '
        Me.btnAgregarProveedor.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnAgregarProveedor.Name = "btnAgregarProveedor"
        Me.btnAgregarProveedor.Size = New System.Drawing.Size(28, 36)
        Me.btnAgregarProveedor.Text = "➕ Agregar &Proveedor"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 31)
        '
        'btnAgregarProducto
        '
        Me.btnAgregarProducto.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnAgregarProducto.Name = "btnAgregarProducto"
        Me.btnAgregarProducto.Size = New System.Drawing.Size(28, 36)
        Me.btnAgregarProducto.Text = "➕ Agregar &Producto"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 31)
        '
        'btnCalcularTotales
        '
        Me.btnCalcularTotales.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnCalcularTotales.Name = "btnCalcularTotales"
        Me.btnCalcularTotales.Size = New System.Drawing.Size(28, 36)
        Me.btnCalcularTotales.Text = "🧮 Calcular &Totales"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LblSubtotal, Me.LblIVA, Me.LblTotal})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 641)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Padding = New System.Windows.Forms.Padding(1, 0, 12, 0)
        Me.StatusStrip1.Size = New System.Drawing.Size(1114, 22)
        Me.StatusStrip1.TabIndex = 29
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'LblSubtotal
        '
        Me.LblSubtotal.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.LblSubtotal.Name = "LblSubtotal"
        Me.LblSubtotal.Size = New System.Drawing.Size(31, 17)
        Me.LblSubtotal.Text = "0.00"
        '
        'LblIVA
        '
        Me.LblIVA.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.LblIVA.Name = "LblIVA"
        Me.LblIVA.Size = New System.Drawing.Size(31, 17)
        Me.LblIVA.Text = "0.00"
        '
        'LblTotal
        '
        Me.LblTotal.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.LblTotal.Name = "LblTotal"
        Me.LblTotal.Size = New System.Drawing.Size(31, 17)
        Me.LblTotal.Text = "0.00"
        '
        'TabControl
        '
        Me.TabControl.Controls.Add(Me.TabPage1)
        Me.TabControl.Controls.Add(Me.TabPage2)
        Me.TabControl.Controls.Add(Me.TabPage3)
        Me.TabControl.Controls.Add(Me.TabPage4)
        Me.TabControl.Controls.Add(Me.TabPage5)
        Me.TabControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl.Location = New System.Drawing.Point(0, 31)
        Me.TabControl.Name = "TabControl"
        Me.TabControl.SelectedIndex = 0
        Me.TabControl.Size = New System.Drawing.Size(1114, 610)
        Me.TabControl.TabIndex = 30
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.TabPage1.Controls.Add(Me.TableLayoutMain)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(5)
        Me.TabPage1.Size = New System.Drawing.Size(1106, 584)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Datos de la Orden de Compra"
        '
        'TableLayoutMain
        '
        Me.TableLayoutMain.ColumnCount = 1
        Me.TableLayoutMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutMain.Controls.Add(Me.GroupBoxEncabezado, 0, 0)
        Me.TableLayoutMain.Controls.Add(Me.PanelDetalles, 0, 1)
        Me.TableLayoutMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutMain.Location = New System.Drawing.Point(5, 5)
        Me.TableLayoutMain.Name = "TableLayoutMain"
        Me.TableLayoutMain.RowCount = 2
        Me.TableLayoutMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 210.0!))
        Me.TableLayoutMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutMain.Size = New System.Drawing.Size(1096, 574)
        Me.TableLayoutMain.TabIndex = 0
        '
        'GroupBoxEncabezado
        '
        Me.GroupBoxEncabezado.Controls.Add(Me.TableLayoutPanelHeader)
        Me.GroupBoxEncabezado.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBoxEncabezado.Location = New System.Drawing.Point(3, 3)
        Me.GroupBoxEncabezado.Name = "GroupBoxEncabezado"
        Me.GroupBoxEncabezado.Padding = New System.Windows.Forms.Padding(7)
        Me.GroupBoxEncabezado.Size = New System.Drawing.Size(1090, 225)
        Me.GroupBoxEncabezado.TabIndex = 40
        Me.GroupBoxEncabezado.TabStop = False
        Me.GroupBoxEncabezado.Text = "Encabezado"
        '
        'TableLayoutPanelHeader
        '
        Me.TableLayoutPanelHeader.ColumnCount = 2
        Me.TableLayoutPanelHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 580.0!))
        Me.TableLayoutPanelHeader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 360.0!))
        Me.TableLayoutPanelHeader.Controls.Add(Me.PanelProveedor, 0, 0)
        Me.TableLayoutPanelHeader.Controls.Add(Me.PanelFechas, 1, 0)
        Me.TableLayoutPanelHeader.Controls.Add(Me.PanelDatos, 0, 1)
        Me.TableLayoutPanelHeader.Controls.Add(Me.PanelEstado, 1, 1)
        Me.TableLayoutPanelHeader.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelHeader.Location = New System.Drawing.Point(7, 20)
        Me.TableLayoutPanelHeader.Name = "TableLayoutPanelHeader"
        Me.TableLayoutPanelHeader.RowCount = 2
        Me.TableLayoutPanelHeader.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 115.0!))
        Me.TableLayoutPanelHeader.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.TableLayoutPanelHeader.Size = New System.Drawing.Size(1076, 205)
        Me.TableLayoutPanelHeader.TabIndex = 0
        '
        'PanelProveedor
        '
        Me.PanelProveedor.Controls.Add(Me.Label4)
        Me.PanelProveedor.Controls.Add(Me.lblProveedor)
        Me.PanelProveedor.Controls.Add(Me.txtIdProveedor)
        Me.PanelProveedor.Controls.Add(Me.cboIncoterm)
        Me.PanelProveedor.Controls.Add(Me.cboTipoCompra)
        Me.PanelProveedor.Controls.Add(Me.Label12)
        Me.PanelProveedor.Controls.Add(Me.Label15)
        Me.PanelProveedor.Controls.Add(Me.cboMoneda)
        Me.PanelProveedor.Controls.Add(Me.Label13)
        Me.PanelProveedor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelProveedor.Location = New System.Drawing.Point(3, 3)
        Me.PanelProveedor.Name = "PanelProveedor"
        Me.PanelProveedor.Size = New System.Drawing.Size(747, 100)
        Me.PanelProveedor.TabIndex = 0
        '
        'Label4
        '
        Me.Label4.AutoSize = False
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label4.Location = New System.Drawing.Point(10, 33)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(125, 23)
        Me.Label4.TabIndex = 40
        Me.Label4.Text = "Proveedor:"
        '
        'lblProveedor
        '
        Me.lblProveedor.Visible = False
        '
        'txtIdProveedor
        '
        Me.txtIdProveedor.Location = New System.Drawing.Point(140, 33)
        Me.txtIdProveedor.MaxLength = 120
        Me.txtIdProveedor.Name = "txtIdProveedor"
        Me.txtIdProveedor.Size = New System.Drawing.Size(420, 23)
        Me.txtIdProveedor.TabIndex = 6
        '
        'Label15
        '
        Me.Label15.AutoSize = False
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label15.Location = New System.Drawing.Point(10, 8)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(125, 23)
        Me.Label15.TabIndex = 7
        Me.Label15.Text = "Tipo Compra:"
        '
        'cboTipoCompra
        '
        Me.cboTipoCompra.Location = New System.Drawing.Point(140, 8)
        Me.cboTipoCompra.Name = "cboTipoCompra"
        Me.cboTipoCompra.Size = New System.Drawing.Size(420, 23)
        Me.cboTipoCompra.TabIndex = 6
        '
        'Label12
        '
        Me.Label12.AutoSize = False
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label12.Location = New System.Drawing.Point(10, 58)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(125, 23)
        Me.Label12.TabIndex = 28
        Me.Label12.Text = "Incoterms:"
        '
        'cboIncoterm
        '
        Me.cboIncoterm.Location = New System.Drawing.Point(140, 58)
        Me.cboIncoterm.Name = "cboIncoterm"
        Me.cboIncoterm.Size = New System.Drawing.Size(420, 23)
        Me.cboIncoterm.TabIndex = 8
        '
        'Label13
        '
        Me.Label13.AutoSize = False
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label13.Location = New System.Drawing.Point(10, 83)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(125, 23)
        Me.Label13.TabIndex = 31
        Me.Label13.Text = "Moneda:"
        '
        'cboMoneda
        '
        Me.cboMoneda.Location = New System.Drawing.Point(140, 83)
        Me.cboMoneda.Name = "cboMoneda"
        Me.cboMoneda.Size = New System.Drawing.Size(420, 23)
        Me.cboMoneda.TabIndex = 9
        '
        'PanelFechas
        '
        Me.PanelFechas.Controls.Add(Me.lblplazo)
        Me.PanelFechas.Controls.Add(Me.Label1)
        Me.PanelFechas.Controls.Add(Me.Label8)
        Me.PanelFechas.Controls.Add(Me.dtpFechaEmision)
        Me.PanelFechas.Controls.Add(Me.Label3)
        Me.PanelFechas.Controls.Add(Me.dtpFechaEntrega)
        Me.PanelFechas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelFechas.Location = New System.Drawing.Point(756, 3)
        Me.PanelFechas.Name = "PanelFechas"
        Me.PanelFechas.Size = New System.Drawing.Size(317, 100)
        Me.PanelFechas.TabIndex = 1
        '
        'lblplazo
        '
        Me.lblplazo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblplazo.Location = New System.Drawing.Point(172, 66)
        Me.lblplazo.Name = "lblplazo"
        Me.lblplazo.Size = New System.Drawing.Size(129, 20)
        Me.lblplazo.TabIndex = 48
        Me.lblplazo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.AutoSize = False
        Me.Label1.Location = New System.Drawing.Point(10, 66)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(160, 20)
        Me.Label1.TabIndex = 47
        Me.Label1.Text = "Plazo entrega (días):"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(10, 14)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(40, 13)
        Me.Label8.TabIndex = 45
        Me.Label8.Text = "Fecha:"
        '
        'dtpFechaEmision
        '
        Me.dtpFechaEmision.CustomFormat = "dd/MM/yyyy"
        Me.dtpFechaEmision.Enabled = False
        Me.dtpFechaEmision.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpFechaEmision.Location = New System.Drawing.Point(10, 29)
        Me.dtpFechaEmision.Name = "dtpFechaEmision"
        Me.dtpFechaEmision.Size = New System.Drawing.Size(129, 20)
        Me.dtpFechaEmision.TabIndex = 46
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(169, 14)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(98, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Fecha Entrega Est."
        '
        'dtpFechaEntrega
        '
        Me.dtpFechaEntrega.CustomFormat = "dd/MM/yyyy"
        Me.dtpFechaEntrega.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpFechaEntrega.Location = New System.Drawing.Point(172, 30)
        Me.dtpFechaEntrega.Name = "dtpFechaEntrega"
        Me.dtpFechaEntrega.Size = New System.Drawing.Size(129, 20)
        Me.dtpFechaEntrega.TabIndex = 2
        '
        'PanelDatos
        '
        Me.PanelDatos.Controls.Add(Me.Label9)
        Me.PanelDatos.Controls.Add(Me.txtIdOC)
        Me.PanelDatos.Controls.Add(Me.Label21)
        Me.PanelDatos.Controls.Add(Me.txtNumeroOC)
        Me.PanelDatos.Controls.Add(Me.Label14)
        Me.PanelDatos.Controls.Add(Me.txtUsuario)
        Me.PanelDatos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelDatos.Location = New System.Drawing.Point(3, 109)
        Me.PanelDatos.Name = "PanelDatos"
        Me.PanelDatos.Size = New System.Drawing.Size(747, 65)
        Me.PanelDatos.TabIndex = 2
        '
        'Label9
        '
        Me.Label9.AutoSize = False
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label9.Location = New System.Drawing.Point(10, 8)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(125, 23)
        Me.Label9.TabIndex = 47
        Me.Label9.Text = "ID OC:"
        '
        'txtIdOC
        '
        Me.txtIdOC.Location = New System.Drawing.Point(140, 8)
        Me.txtIdOC.Name = "txtIdOC"
        Me.txtIdOC.ReadOnly = True
        Me.txtIdOC.Size = New System.Drawing.Size(280, 23)
        Me.txtIdOC.TabIndex = 48
        '
        'Label21
        '
        Me.Label21.AutoSize = False
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label21.Location = New System.Drawing.Point(10, 33)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(125, 23)
        Me.Label21.TabIndex = 37
        Me.Label21.Text = "Número de Orden:"
        '
        'txtNumeroOC
        '
        Me.txtNumeroOC.Location = New System.Drawing.Point(140, 33)
        Me.txtNumeroOC.MaxLength = 30
        Me.txtNumeroOC.Name = "txtNumeroOC"
        Me.txtNumeroOC.ReadOnly = True
        Me.txtNumeroOC.Size = New System.Drawing.Size(280, 23)
        Me.txtNumeroOC.TabIndex = 4
        '
        'Label14
        '
        Me.Label14.AutoSize = False
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label14.Location = New System.Drawing.Point(10, 58)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(125, 23)
        Me.Label14.TabIndex = 33
        Me.Label14.Text = "Usuario:"
        '
        'txtUsuario
        '
        Me.txtUsuario.Location = New System.Drawing.Point(140, 58)
        Me.txtUsuario.Name = "txtUsuario"
        Me.txtUsuario.ReadOnly = True
        Me.txtUsuario.Size = New System.Drawing.Size(280, 23)
        Me.txtUsuario.TabIndex = 5
        '
        'PanelEstado
        '
        Me.PanelEstado.Controls.Add(Me.cboPrioridad)
        Me.PanelEstado.Controls.Add(Me.Label7)
        Me.PanelEstado.Controls.Add(Me.cboEstado)
        Me.PanelEstado.Controls.Add(Me.Label2)
        Me.PanelEstado.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelEstado.Location = New System.Drawing.Point(756, 109)
        Me.PanelEstado.Name = "PanelEstado"
        Me.PanelEstado.Size = New System.Drawing.Size(317, 65)
        Me.PanelEstado.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = False
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label2.Location = New System.Drawing.Point(10, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(90, 23)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Estado:"
        '
        'cboEstado
        '
        Me.cboEstado.Location = New System.Drawing.Point(105, 8)
        Me.cboEstado.Name = "cboEstado"
        Me.cboEstado.Size = New System.Drawing.Size(200, 23)
        Me.cboEstado.TabIndex = 0
        Me.cboEstado.ReadOnly = True
        '
        'Label7
        '
        Me.Label7.AutoSize = False
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label7.Location = New System.Drawing.Point(10, 36)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(90, 23)
        Me.Label7.TabIndex = 9
        Me.Label7.Text = "Prioridad:"
        '
        'cboPrioridad
        '
        Me.cboPrioridad.Location = New System.Drawing.Point(105, 36)
        Me.cboPrioridad.Name = "cboPrioridad"
        Me.cboPrioridad.Size = New System.Drawing.Size(200, 23)
        Me.cboPrioridad.TabIndex = 10
        '
        'PanelDetalles
        '
        Me.PanelDetalles.Controls.Add(Me.GroupBoxDetalles)
        Me.PanelDetalles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelDetalles.Location = New System.Drawing.Point(3, 213)
        Me.PanelDetalles.Name = "PanelDetalles"
        Me.PanelDetalles.Size = New System.Drawing.Size(1090, 358)
        Me.PanelDetalles.TabIndex = 1
        '
        'GroupBoxDetalles
        '
        Me.GroupBoxDetalles.Controls.Add(Me.sgDetalles)
        Me.GroupBoxDetalles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBoxDetalles.Location = New System.Drawing.Point(0, 0)
        Me.GroupBoxDetalles.Name = "GroupBoxDetalles"
        Me.GroupBoxDetalles.Size = New System.Drawing.Size(1090, 358)
        Me.GroupBoxDetalles.TabIndex = 0
        Me.GroupBoxDetalles.TabStop = False
        Me.GroupBoxDetalles.Text = "Detalles de la Orden de Compra"
        '
        'sgDetalles
        '
        Me.sgDetalles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.sgDetalles.EnableSort = False
        Me.sgDetalles.Location = New System.Drawing.Point(3, 16)
        Me.sgDetalles.Name = "sgDetalles"
        Me.sgDetalles.OptimizeMode = SourceGrid.CellOptimizeMode.ForRows
        Me.sgDetalles.SelectionMode = SourceGrid.GridSelectionMode.Row
        Me.sgDetalles.Size = New System.Drawing.Size(1084, 339)
        Me.sgDetalles.TabIndex = 0
        Me.sgDetalles.TabStop = True
        Me.sgDetalles.ToolTipText = ""
        Me.sgDetalles.BackColor = System.Drawing.Color.White
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.WhiteSmoke
        Me.TabPage2.Controls.Add(Me.GroupBoxTotales)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(5)
        Me.TabPage2.Size = New System.Drawing.Size(1106, 584)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Totales"
        '
        'GroupBoxTotales
        '
        Me.GroupBoxTotales.Controls.Add(Me.txtTipoCambio)
        Me.GroupBoxTotales.Controls.Add(Me.Label25)
        Me.GroupBoxTotales.Controls.Add(Me.txtTotal)
        Me.GroupBoxTotales.Controls.Add(Me.Label6)
        Me.GroupBoxTotales.Controls.Add(Me.txtIVA)
        Me.GroupBoxTotales.Controls.Add(Me.Label16)
        Me.GroupBoxTotales.Controls.Add(Me.txtSubtotal)
        Me.GroupBoxTotales.Controls.Add(Me.Label18)
        Me.GroupBoxTotales.Location = New System.Drawing.Point(10, 10)
        Me.GroupBoxTotales.Name = "GroupBoxTotales"
        Me.GroupBoxTotales.Size = New System.Drawing.Size(360, 182)
        Me.GroupBoxTotales.TabIndex = 0
        Me.GroupBoxTotales.TabStop = False
        Me.GroupBoxTotales.Text = "Resumen de Valores"
        '
        'txtTipoCambio
        '
        Me.txtTipoCambio.Location = New System.Drawing.Point(120, 128)
        Me.txtTipoCambio.Name = "txtTipoCambio"
        Me.txtTipoCambio.Size = New System.Drawing.Size(121, 20)
        Me.txtTipoCambio.TabIndex = 9
        Me.txtTipoCambio.Text = "1.0000"
        Me.txtTipoCambio.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(26, 131)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(69, 13)
        Me.Label25.TabIndex = 8
        Me.Label25.Text = "Tipo Cambio:"
        '
        'txtTotal
        '
        Me.txtTotal.Location = New System.Drawing.Point(120, 102)
        Me.txtTotal.Name = "txtTotal"
        Me.txtTotal.ReadOnly = True
        Me.txtTotal.Size = New System.Drawing.Size(121, 20)
        Me.txtTotal.TabIndex = 7
        Me.txtTotal.Text = "0.00"
        Me.txtTotal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(26, 105)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(34, 13)
        Me.Label6.TabIndex = 6
        Me.Label6.Text = "Total:"
        '
        'txtIVA
        '
        Me.txtIVA.Location = New System.Drawing.Point(120, 76)
        Me.txtIVA.Name = "txtIVA"
        Me.txtIVA.ReadOnly = True
        Me.txtIVA.Size = New System.Drawing.Size(121, 20)
        Me.txtIVA.TabIndex = 5
        Me.txtIVA.Text = "0.00"
        Me.txtIVA.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(26, 79)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(27, 13)
        Me.Label16.TabIndex = 4
        Me.Label16.Text = "IVA:"
        '
        'txtSubtotal
        '
        Me.txtSubtotal.Location = New System.Drawing.Point(120, 50)
        Me.txtSubtotal.Name = "txtSubtotal"
        Me.txtSubtotal.ReadOnly = True
        Me.txtSubtotal.Size = New System.Drawing.Size(121, 20)
        Me.txtSubtotal.TabIndex = 1
        Me.txtSubtotal.Text = "0.00"
        Me.txtSubtotal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(26, 53)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(49, 13)
        Me.Label18.TabIndex = 0
        Me.Label18.Text = "Subtotal:"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.txtObservaciones)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(1106, 584)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Observaciones"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'txtObservaciones
        '
        Me.txtObservaciones.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtObservaciones.Location = New System.Drawing.Point(3, 3)
        Me.txtObservaciones.Multiline = True
        Me.txtObservaciones.Name = "txtObservaciones"
        Me.txtObservaciones.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtObservaciones.Size = New System.Drawing.Size(1100, 578)
        Me.txtObservaciones.TabIndex = 51
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.GroupBoxAprobaciones)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(1106, 584)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Aprobaciones"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'GroupBoxAprobaciones
        '
        Me.GroupBoxAprobaciones.Controls.Add(Me.lvHistorial)
        Me.GroupBoxAprobaciones.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBoxAprobaciones.Location = New System.Drawing.Point(3, 3)
        Me.GroupBoxAprobaciones.Name = "GroupBoxAprobaciones"
        Me.GroupBoxAprobaciones.Size = New System.Drawing.Size(1100, 578)
        Me.GroupBoxAprobaciones.TabIndex = 0
        Me.GroupBoxAprobaciones.TabStop = False
        Me.GroupBoxAprobaciones.Text = "Historial de Aprobaciones"
        '
        'lvHistorial
        '
        Me.lvHistorial.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvHistorial.HideSelection = False
        Me.lvHistorial.Location = New System.Drawing.Point(3, 16)
        Me.lvHistorial.Name = "lvHistorial"
        Me.lvHistorial.Size = New System.Drawing.Size(1094, 559)
        Me.lvHistorial.TabIndex = 0
        Me.lvHistorial.UseCompatibleStateImageBehavior = False
        '
        'TabPage5
        '
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage5.Size = New System.Drawing.Size(1106, 584)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "Documentos"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'frmEditarOrdenCompra
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1114, 663)
        Me.Controls.Add(Me.TabControl)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.ToolStrip)
        Me.Name = "frmEditarOrdenCompra"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Editar Orden de Compra"
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.TabControl.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TableLayoutMain.ResumeLayout(False)
        Me.GroupBoxEncabezado.ResumeLayout(False)
        Me.TableLayoutPanelHeader.ResumeLayout(False)
        Me.PanelProveedor.ResumeLayout(False)
        Me.PanelProveedor.PerformLayout()
        Me.PanelFechas.ResumeLayout(False)
        Me.PanelFechas.PerformLayout()
        Me.PanelDatos.ResumeLayout(False)
        Me.PanelDatos.PerformLayout()
        Me.PanelEstado.ResumeLayout(False)
        Me.PanelEstado.PerformLayout()
        Me.PanelDetalles.ResumeLayout(False)
        Me.GroupBoxDetalles.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.GroupBoxTotales.ResumeLayout(False)
        Me.GroupBoxTotales.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.GroupBoxAprobaciones.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
