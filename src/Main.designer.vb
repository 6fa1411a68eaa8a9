Imports RalraLio.Ubl21Generator
Imports RalraLio.Ubl21Generator.CreditNoteLine
Imports RalraLio.Ubl21Generator.InvoiceLine
Imports QRCoder
Imports System.Drawing.Printing
Imports System.IO.Compression
Imports System.Security.Cryptography.X509Certificates
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Xml
Imports Google.Apis.Sheets.v4
Imports Google.Apis.Sheets.v4.Data
Imports MaterialSkin
Imports WeifenLuo.WinFormsUI.Docking

Partial Class Main
    Inherits DockContent

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main))
        Me.QCompositeMenuItem1 = New Qios.DevSuite.Components.QCompositeMenuItem()
        Me.QCompositeMenuItem2 = New Qios.DevSuite.Components.QCompositeMenuItem()
        Me.QCompositeMenuItem3 = New Qios.DevSuite.Components.QCompositeMenuItem()
        Me.QCompositeMenuItem4 = New Qios.DevSuite.Components.QCompositeMenuItem()
        Me.TmVerifica = New System.Windows.Forms.Timer(Me.components)
        Me.MainMenu = New System.Windows.Forms.MenuStrip()
        Me.mnuMonitor = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVentasPOS = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVentasERP = New System.Windows.Forms.ToolStripMenuItem()
        Me.AdministrarPedidosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRegistroVentas = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnRvieDescargas = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPromociones = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuConfiguracion = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAreasPreparacion = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuModificadores = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSalones = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMonitorCocina = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMesas = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCfgGeneral = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCfgComercial = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCfgLogistica = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCfgFinanzas = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuLogistica = New System.Windows.Forms.ToolStripMenuItem()
        Me.OperacionesDeAlmacénToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnStock = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnMovimientos = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnConteofisico = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.OperacionesDeRutaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnGuiasremision = New System.Windows.Forms.ToolStripMenuItem()
        Me.BtnPlanificadorRutas = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnControlCarga = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuAbastecimiento = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuReportesOC = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRepContenedores = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSepReportesOC = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuOcompra = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAprobacionesOC = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExploradorDeRecepcionesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuIngresoOC = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAccesosUsuarios = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGestionAccesos = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuConfigAprobacionesOC = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRolesOC = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnCamiones = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnChoferes = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnTranspEmpresas = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProveedoresOC = New System.Windows.Forms.ToolStripMenuItem()
        Me.UtilitariosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnImpresionQR = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFinanzas = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFinanzasconproveedores = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnSireDescargas = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRegistroCompras = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMonitorComprobantes = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCuentasxPagar = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEntregasARendir = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGestores = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTiposMovimiento = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnCajaChica = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEmitirCupon = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuReporteCupones = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFinanzasconclientes = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTesoreria = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDocumentosporcobrar = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMovimientodebancos = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMantenimientoFinanzas = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCentrosCosto = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTablaSunat10 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTipoCambio = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuMain = New System.Windows.Forms.ToolStripMenuItem()
        Me.TareasToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuCasher = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPrinters = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuServidorImpresion = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDispositivosApk = New System.Windows.Forms.ToolStripMenuItem()
        Me.MonitorSunatToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RegistrosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEmpresa = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStockTiendas = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPrecios = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnUsers = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnCambiarPass = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.MaestrasToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCustomers = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnVendedor = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.MnuMaterial = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWarehouse = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnReportes = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnreportevarios = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnCobrarvendedor = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnRegenerarstock = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRepararImpresion = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSalidasValorizadas = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAjusteInventario = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAprobarAjustes = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHerramientas = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProduccion = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRecetas = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProduccionLote = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCierreProduccion = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuIngresoAlmacen = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuReporteVariaciones = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPermisosUsuario = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPermisosVenta = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSegAutorizaciones = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSeguridad = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPerfilesAcceso = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuComisionesVendedores = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMovimientodebancosss = New System.Windows.Forms.ToolStripMenuItem()
        Me.QsbStatusBar = New System.Windows.Forms.StatusStrip()
        Me.TxtUser = New System.Windows.Forms.ToolStripStatusLabel()
        Me.qspDate = New System.Windows.Forms.ToolStripStatusLabel()
        Me.qspPinpad = New System.Windows.Forms.ToolStripStatusLabel()
        Me.qspsync = New System.Windows.Forms.ToolStripStatusLabel()
        Me.m_oProgressBar = New System.Windows.Forms.ToolStripProgressBar()
        Me.LblMensaje = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LblEmpresa = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LblConexion = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TimerPing = New System.Windows.Forms.Timer(Me.components)
        Me.DockPanel = New WeifenLuo.WinFormsUI.Docking.DockPanel()
        Me.PnlTopBar = New System.Windows.Forms.Panel()
        Me.TsTopBar = New System.Windows.Forms.ToolStrip()
        Me.tsUser = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tsmiCambiarPass = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiCrearPin = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiSeparatorUser = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiCerrarSesion = New System.Windows.Forms.ToolStripMenuItem()
        Me.LblTopUser = New System.Windows.Forms.Label()
        Me.LblTopEmpresa = New System.Windows.Forms.Label()
        Me.PicAvatar = New System.Windows.Forms.PictureBox()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.MainMenu.SuspendLayout()
        Me.QsbStatusBar.SuspendLayout()
        Me.PnlTopBar.SuspendLayout()
        Me.TsTopBar.SuspendLayout()
        CType(Me.PicAvatar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TmVerifica
        '
        Me.TmVerifica.Enabled = True
        Me.TmVerifica.Interval = 30000
        '
        'MainMenu
        '
        Me.MainMenu.AutoSize = False
        Me.MainMenu.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.MainMenu.Dock = System.Windows.Forms.DockStyle.Left
        Me.MainMenu.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.MainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuMonitor, Me.mnuVentasPOS, Me.mnuVentasERP, Me.MnuLogistica, Me.mnuFinanzas, Me.mnuConfiguracion, Me.MnuMain})
        Me.MainMenu.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu.Name = "MainMenu"
        Me.MainMenu.Padding = New System.Windows.Forms.Padding(0)
        Me.MainMenu.ShowItemToolTips = True
        Me.MainMenu.Size = New System.Drawing.Size(54, 709)
        Me.MainMenu.TabIndex = 0
        Me.MainMenu.Text = "Menu"
        Me.MainMenu.Visible = False
        Me.MainMenu.Enabled = False
        '
        'mnuMonitor
        '
        Me.mnuMonitor.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.mnuMonitor.Image = CType(resources.GetObject("mnuMonitor.Image"), System.Drawing.Image)
        Me.mnuMonitor.Name = "mnuMonitor"
        Me.mnuMonitor.Size = New System.Drawing.Size(53, 36)
        Me.mnuMonitor.Text = "Monitor"
        Me.mnuMonitor.ToolTipText = "Monitor de documentos"
        '
        'mnuVentasPOS
        '
        Me.mnuVentasPOS.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.mnuVentasPOS.Font = New System.Drawing.Font("Segoe UI", 12.0!)
        Me.mnuVentasPOS.Image = CType(resources.GetObject("mnuVentasPOS.Image"), System.Drawing.Image)
        Me.mnuVentasPOS.Name = "mnuVentasPOS"
        Me.mnuVentasPOS.Size = New System.Drawing.Size(53, 36)
        Me.mnuVentasPOS.Text = "Punto de venta"
        Me.mnuVentasPOS.ToolTipText = "Punto de venta"
        '
        'mnuVentasERP
        '
        Me.mnuVentasERP.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.mnuVentasERP.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AdministrarPedidosToolStripMenuItem, Me.mnuRegistroVentas, Me.btnRvieDescargas, Me.mnuMonitorCocina})
        Me.mnuVentasERP.Font = New System.Drawing.Font("Segoe UI", 12.0!)
        Me.mnuVentasERP.Image = CType(resources.GetObject("mnuVentasERP.Image"), System.Drawing.Image)
        Me.mnuVentasERP.Name = "mnuVentasERP"
        Me.mnuVentasERP.Size = New System.Drawing.Size(53, 36)
        Me.mnuVentasERP.Text = "Administrar pedidos"
        Me.mnuVentasERP.ToolTipText = "Modulo de ventas"
        '
        'AdministrarPedidosToolStripMenuItem
        '
        Me.AdministrarPedidosToolStripMenuItem.Image = CType(resources.GetObject("AdministrarPedidosToolStripMenuItem.Image"), System.Drawing.Image)
        Me.AdministrarPedidosToolStripMenuItem.Name = "AdministrarPedidosToolStripMenuItem"
        Me.AdministrarPedidosToolStripMenuItem.Size = New System.Drawing.Size(218, 26)
        Me.AdministrarPedidosToolStripMenuItem.Text = "Registro de pedidos"
        '
        'mnuConfiguracion
        '
        Me.mnuConfiguracion.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.mnuConfiguracion.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCfgGeneral, Me.mnuCfgComercial, Me.mnuCfgLogistica, Me.mnuCfgFinanzas})
        Me.mnuConfiguracion.Font = New System.Drawing.Font("Segoe UI", 12.0!)
        Me.mnuConfiguracion.Name = "mnuConfiguracion"
        Me.mnuConfiguracion.Size = New System.Drawing.Size(53, 36)
        Me.mnuConfiguracion.Text = "Configuración"
        Me.mnuConfiguracion.ToolTipText = "Configuración del sistema"
        '
        'mnuAreasPreparacion
        '
        Me.mnuAreasPreparacion.Name = "mnuAreasPreparacion"
        Me.mnuAreasPreparacion.Size = New System.Drawing.Size(245, 26)
        Me.mnuAreasPreparacion.Text = "Áreas de preparación"
        '
        'mnuModificadores
        '
        Me.mnuModificadores.Name = "mnuModificadores"
        Me.mnuModificadores.Size = New System.Drawing.Size(245, 26)
        Me.mnuModificadores.Text = "Modificadores"
        Me.mnuModificadores.ToolTipText = "Término de la carne, agregados y demás preguntas al tomar el pedido"
        '
        'mnuSalones
        '
        Me.mnuSalones.Name = "mnuSalones"
        Me.mnuSalones.Size = New System.Drawing.Size(245, 26)
        Me.mnuSalones.Text = "Salones y canales"
        '
        'mnuMonitorCocina
        '
        Me.mnuMonitorCocina.Name = "mnuMonitorCocina"
        Me.mnuMonitorCocina.Size = New System.Drawing.Size(245, 26)
        Me.mnuMonitorCocina.Text = "Monitor de cocina"
        '
        'mnuMesas
        '
        Me.mnuMesas.Name = "mnuMesas"
        Me.mnuMesas.Size = New System.Drawing.Size(245, 26)
        Me.mnuMesas.Text = "Mesas"
        '
        'mnuCfgGeneral
        '
        Me.mnuCfgGeneral.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuEmpresa, Me.mnuPrinters, Me.mnuServidorImpresion, Me.mnuDispositivosApk})
        Me.mnuCfgGeneral.Name = "mnuCfgGeneral"
        Me.mnuCfgGeneral.Size = New System.Drawing.Size(245, 26)
        Me.mnuCfgGeneral.Text = "General"
        '
        'mnuCfgComercial
        '
        Me.mnuCfgComercial.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuStockTiendas, Me.mnuPrecios, Me.mnuSalones, Me.mnuMesas, Me.mnuAreasPreparacion, Me.mnuModificadores, Me.mnuPromociones})
        Me.mnuCfgComercial.Name = "mnuCfgComercial"
        Me.mnuCfgComercial.Size = New System.Drawing.Size(245, 26)
        Me.mnuCfgComercial.Text = "Comercial"
        '
        'mnuCfgLogistica
        '
        Me.mnuCfgLogistica.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuConfigAprobacionesOC, Me.mnuRolesOC, Me.mnuTiposMovimiento})
        Me.mnuCfgLogistica.Name = "mnuCfgLogistica"
        Me.mnuCfgLogistica.Size = New System.Drawing.Size(245, 26)
        Me.mnuCfgLogistica.Text = "Logística"
        '
        'mnuTiposMovimiento
        '
        Me.mnuTiposMovimiento.Name = "mnuTiposMovimiento"
        Me.mnuTiposMovimiento.Size = New System.Drawing.Size(245, 26)
        Me.mnuTiposMovimiento.Text = "Tipos de movimiento de almacén"
        '
        'mnuCfgFinanzas
        '
        Me.mnuCfgFinanzas.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCentrosCosto, Me.mnuTablaSunat10, Me.mnuTipoCambio})
        Me.mnuCfgFinanzas.Name = "mnuCfgFinanzas"
        Me.mnuCfgFinanzas.Size = New System.Drawing.Size(245, 26)
        Me.mnuCfgFinanzas.Text = "Finanzas"
        '
        'mnuPromociones
        '
        Me.mnuPromociones.Name = "mnuPromociones"
        Me.mnuPromociones.Size = New System.Drawing.Size(303, 38)
        Me.mnuPromociones.Text = "Ofertas y promociones"
        Me.mnuPromociones.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
            Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
        '
        'mnuRegistroVentas
        '
        Me.mnuRegistroVentas.Image = CType(resources.GetObject("mnuRegistroVentas.Image"), System.Drawing.Image)
        Me.mnuRegistroVentas.Name = "mnuRegistroVentas"
        Me.mnuRegistroVentas.Size = New System.Drawing.Size(218, 26)
        Me.mnuRegistroVentas.Text = "Registro de ventas"
        '
        'btnRvieDescargas
        '
        Me.btnRvieDescargas.Name = "btnRvieDescargas"
        Me.btnRvieDescargas.Size = New System.Drawing.Size(218, 26)
        Me.btnRvieDescargas.Text = "Propuesta RVIE y conciliación"
        '
        'MnuLogistica
        '
        Me.MnuLogistica.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.MnuLogistica.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OperacionesDeAlmacénToolStripMenuItem, Me.ToolStripSeparator8, Me.OperacionesDeRutaToolStripMenuItem, Me.ToolStripSeparator1, Me.mnuAbastecimiento, Me.ToolStripMenuItem1, Me.UtilitariosToolStripMenuItem})
        Me.MnuLogistica.Font = New System.Drawing.Font("Segoe UI", 12.0!)
        Me.MnuLogistica.Image = CType(resources.GetObject("MnuLogistica.Image"), System.Drawing.Image)
        Me.MnuLogistica.Name = "MnuLogistica"
        Me.MnuLogistica.Size = New System.Drawing.Size(53, 36)
        Me.MnuLogistica.Text = "Logistica"
        Me.MnuLogistica.ToolTipText = "Modulo de logística"
        '
        'OperacionesDeAlmacénToolStripMenuItem
        '
        Me.OperacionesDeAlmacénToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnStock, Me.btnMovimientos, Me.btnConteofisico, Me.mnuAjusteInventario, Me.mnuAprobarAjustes})
        Me.OperacionesDeAlmacénToolStripMenuItem.Image = CType(resources.GetObject("OperacionesDeAlmacénToolStripMenuItem.Image"), System.Drawing.Image)
        Me.OperacionesDeAlmacénToolStripMenuItem.Name = "OperacionesDeAlmacénToolStripMenuItem"
        Me.OperacionesDeAlmacénToolStripMenuItem.Size = New System.Drawing.Size(266, 38)
        Me.OperacionesDeAlmacénToolStripMenuItem.Text = "Operaciones de almacén"
        '
        'btnStock
        '
        Me.btnStock.Image = CType(resources.GetObject("btnStock.Image"), System.Drawing.Image)
        Me.btnStock.Name = "btnStock"
        Me.btnStock.Size = New System.Drawing.Size(171, 26)
        Me.btnStock.Text = "Stock"
        '
        'btnMovimientos
        '
        Me.btnMovimientos.Image = CType(resources.GetObject("btnMovimientos.Image"), System.Drawing.Image)
        Me.btnMovimientos.Name = "btnMovimientos"
        Me.btnMovimientos.Size = New System.Drawing.Size(171, 26)
        Me.btnMovimientos.Text = "Movimientos"
        '
        'btnConteofisico
        '
        Me.btnConteofisico.Image = CType(resources.GetObject("btnConteofisico.Image"), System.Drawing.Image)
        Me.btnConteofisico.Name = "btnConteofisico"
        Me.btnConteofisico.Size = New System.Drawing.Size(171, 26)
        Me.btnConteofisico.Text = "Conteo físico"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(263, 6)
        '
        'OperacionesDeRutaToolStripMenuItem
        '
        Me.OperacionesDeRutaToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnGuiasremision, Me.BtnPlanificadorRutas, Me.btnControlCarga})
        Me.OperacionesDeRutaToolStripMenuItem.Image = CType(resources.GetObject("OperacionesDeRutaToolStripMenuItem.Image"), System.Drawing.Image)
        Me.OperacionesDeRutaToolStripMenuItem.Name = "OperacionesDeRutaToolStripMenuItem"
        Me.OperacionesDeRutaToolStripMenuItem.Size = New System.Drawing.Size(266, 38)
        Me.OperacionesDeRutaToolStripMenuItem.Text = "Operaciones de ruta"
        '
        'btnGuiasremision
        '
        Me.btnGuiasremision.Image = CType(resources.GetObject("btnGuiasremision.Image"), System.Drawing.Image)
        Me.btnGuiasremision.Name = "btnGuiasremision"
        Me.btnGuiasremision.Size = New System.Drawing.Size(215, 26)
        Me.btnGuiasremision.Text = "Guias de remisión"
        '
        'BtnPlanificadorRutas
        '
        Me.BtnPlanificadorRutas.Image = CType(resources.GetObject("BtnPlanificadorRutas.Image"), System.Drawing.Image)
        Me.BtnPlanificadorRutas.Name = "BtnPlanificadorRutas"
        Me.BtnPlanificadorRutas.Size = New System.Drawing.Size(215, 26)
        Me.BtnPlanificadorRutas.Text = "Planificador de ruta"
        '
        'btnControlCarga
        '
        Me.btnControlCarga.Image = CType(resources.GetObject("btnControlCarga.Image"), System.Drawing.Image)
        Me.btnControlCarga.Name = "btnControlCarga"
        Me.btnControlCarga.Size = New System.Drawing.Size(215, 26)
        Me.btnControlCarga.Text = "Control de carga"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(263, 6)
        '
        'mnuAbastecimiento
        '
        Me.mnuAbastecimiento.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOcompra, Me.mnuAprobacionesOC, Me.ExploradorDeRecepcionesToolStripMenuItem, Me.mnuIngresoOC, Me.mnuSepReportesOC, Me.mnuReportesOC})
        '
        'mnuReportesOC
        '
        Me.mnuReportesOC.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuRepContenedores})
        Me.mnuReportesOC.Name = "mnuReportesOC"
        Me.mnuReportesOC.Size = New System.Drawing.Size(220, 26)
        Me.mnuReportesOC.Text = "Reportes"
        '
        'mnuRepContenedores
        '
        Me.mnuRepContenedores.Name = "mnuRepContenedores"
        Me.mnuRepContenedores.Size = New System.Drawing.Size(240, 26)
        Me.mnuRepContenedores.Text = "Detalle de contenedores"
        '
        'mnuSepReportesOC
        '
        Me.mnuSepReportesOC.Name = "mnuSepReportesOC"
        Me.mnuSepReportesOC.Size = New System.Drawing.Size(217, 6)
        '
        'mnuAbastecimiento
        '
        Me.mnuAbastecimiento.Image = CType(resources.GetObject("mnuAbastecimiento.Image"), System.Drawing.Image)
        Me.mnuAbastecimiento.Name = "mnuAbastecimiento"
        Me.mnuAbastecimiento.Size = New System.Drawing.Size(266, 38)
        Me.mnuAbastecimiento.Text = "Abastecimiento"
        '
        'mnuOcompra
        '
        Me.mnuOcompra.Image = CType(resources.GetObject("mnuOcompra.Image"), System.Drawing.Image)
        Me.mnuOcompra.Name = "mnuOcompra"
        Me.mnuOcompra.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
            Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.mnuOcompra.Size = New System.Drawing.Size(354, 38)
        Me.mnuOcompra.Text = "Órdenes de Compra"
        '
        'mnuAprobacionesOC
        '
        Me.mnuAprobacionesOC.Image = CType(resources.GetObject("mnuAprobacionesOC.Image"), System.Drawing.Image)
        Me.mnuAprobacionesOC.Name = "mnuAprobacionesOC"
        Me.mnuAprobacionesOC.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
            Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
        Me.mnuAprobacionesOC.Size = New System.Drawing.Size(354, 38)
        Me.mnuAprobacionesOC.Text = "Aprobaciones"
        '
        'ExploradorDeRecepcionesToolStripMenuItem
        '
        Me.ExploradorDeRecepcionesToolStripMenuItem.Image = CType(resources.GetObject("ExploradorDeRecepcionesToolStripMenuItem.Image"), System.Drawing.Image)
        Me.ExploradorDeRecepcionesToolStripMenuItem.Name = "ExploradorDeRecepcionesToolStripMenuItem"
        Me.ExploradorDeRecepcionesToolStripMenuItem.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
            Or System.Windows.Forms.Keys.E), System.Windows.Forms.Keys)
        Me.ExploradorDeRecepcionesToolStripMenuItem.Size = New System.Drawing.Size(354, 38)
        Me.ExploradorDeRecepcionesToolStripMenuItem.Text = "Gestión de recepciones"
        '
        'mnuIngresoOC
        '
        Me.mnuIngresoOC.Image = CType(resources.GetObject("mnuIngresoOC.Image"), System.Drawing.Image)
        Me.mnuIngresoOC.Name = "mnuIngresoOC"
        Me.mnuIngresoOC.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
            Or System.Windows.Forms.Keys.R), System.Windows.Forms.Keys)
        Me.mnuIngresoOC.Size = New System.Drawing.Size(354, 38)
        Me.mnuIngresoOC.Text = "Nueva recepción"
        '
        'mnuConfigAprobacionesOC
        '
        Me.mnuConfigAprobacionesOC.Image = CType(resources.GetObject("mnuConfigAprobacionesOC.Image"), System.Drawing.Image)
        Me.mnuConfigAprobacionesOC.Name = "mnuConfigAprobacionesOC"
        Me.mnuConfigAprobacionesOC.Size = New System.Drawing.Size(252, 38)
        Me.mnuConfigAprobacionesOC.Text = "Niveles de Aprobación"
        '
        'mnuRolesOC
        '
        Me.mnuRolesOC.Image = CType(resources.GetObject("mnuRolesOC.Image"), System.Drawing.Image)
        Me.mnuRolesOC.Name = "mnuRolesOC"
        Me.mnuRolesOC.Size = New System.Drawing.Size(252, 38)
        Me.mnuRolesOC.Text = "Roles de Aprobadores"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnCamiones, Me.btnChoferes, Me.btnTranspEmpresas, Me.ToolStripSeparator10, Me.mnuProveedoresOC})
        Me.ToolStripMenuItem1.Image = CType(resources.GetObject("ToolStripMenuItem1.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(266, 38)
        Me.ToolStripMenuItem1.Text = "Mantenimiento"
        '
        'btnCamiones
        '
        Me.btnCamiones.Image = CType(resources.GetObject("btnCamiones.Image"), System.Drawing.Image)
        Me.btnCamiones.Name = "btnCamiones"
        Me.btnCamiones.Size = New System.Drawing.Size(167, 26)
        Me.btnCamiones.Text = "Camiones"
        '
        'btnChoferes
        '
        Me.btnChoferes.Image = CType(resources.GetObject("btnChoferes.Image"), System.Drawing.Image)
        Me.btnChoferes.Name = "btnChoferes"
        Me.btnChoferes.Size = New System.Drawing.Size(167, 26)
        Me.btnChoferes.Text = "Choferes"
        '
        'btnTranspEmpresas
        '
        Me.btnTranspEmpresas.Image = CType(resources.GetObject("btnTranspEmpresas.Image"), System.Drawing.Image)
        Me.btnTranspEmpresas.Name = "btnTranspEmpresas"
        Me.btnTranspEmpresas.Size = New System.Drawing.Size(167, 26)
        Me.btnTranspEmpresas.Text = "Transportistas (empresas)"
        '
        'mnuProveedoresOC
        '
        Me.mnuProveedoresOC.Image = CType(resources.GetObject("mnuProveedoresOC.Image"), System.Drawing.Image)
        Me.mnuProveedoresOC.Name = "mnuProveedoresOC"
        Me.mnuProveedoresOC.Size = New System.Drawing.Size(196, 38)
        Me.mnuProveedoresOC.Text = "Proveedores"
        '
        'UtilitariosToolStripMenuItem
        '
        Me.UtilitariosToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnImpresionQR})
        Me.UtilitariosToolStripMenuItem.Image = CType(resources.GetObject("UtilitariosToolStripMenuItem.Image"), System.Drawing.Image)
        Me.UtilitariosToolStripMenuItem.Name = "UtilitariosToolStripMenuItem"
        Me.UtilitariosToolStripMenuItem.Size = New System.Drawing.Size(266, 38)
        Me.UtilitariosToolStripMenuItem.Text = "Utilitarios"
        '
        'btnImpresionQR
        '
        Me.btnImpresionQR.Image = CType(resources.GetObject("btnImpresionQR.Image"), System.Drawing.Image)
        Me.btnImpresionQR.Name = "btnImpresionQR"
        Me.btnImpresionQR.Size = New System.Drawing.Size(195, 26)
        Me.btnImpresionQR.Text = "🔲 QR Compras"
        '
        'mnuFinanzas
        '
        Me.mnuFinanzas.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.mnuFinanzas.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFinanzasconproveedores, Me.mnuFinanzasconclientes, Me.mnuTesoreria})
        Me.mnuFinanzas.Font = New System.Drawing.Font("Segoe UI", 12.0!)
        Me.mnuFinanzas.Image = CType(resources.GetObject("mnuFinanzas.Image"), System.Drawing.Image)
        Me.mnuFinanzas.Name = "mnuFinanzas"
        Me.mnuFinanzas.Size = New System.Drawing.Size(53, 36)
        Me.mnuFinanzas.Text = "Finanzas"
        Me.mnuFinanzas.ToolTipText = "Finanzas"
        '
        'mnuFinanzasconproveedores
        '
        Me.mnuFinanzasconproveedores.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnSireDescargas, Me.mnuRegistroCompras, Me.mnuMonitorComprobantes, Me.mnuCuentasxPagar, Me.mnuEntregasARendir})
        Me.mnuFinanzasconproveedores.Image = CType(resources.GetObject("mnuFinanzasconproveedores.Image"), System.Drawing.Image)
        Me.mnuFinanzasconproveedores.Name = "mnuFinanzasconproveedores"
        Me.mnuFinanzasconproveedores.Size = New System.Drawing.Size(303, 38)
        Me.mnuFinanzasconproveedores.Text = "Operaciones con proveedores"
        '
        'btnSireDescargas
        '
        Me.btnSireDescargas.Image = CType(resources.GetObject("btnSireDescargas.Image"), System.Drawing.Image)
        Me.btnSireDescargas.Name = "btnSireDescargas"
        Me.btnSireDescargas.Size = New System.Drawing.Size(306, 38)
        Me.btnSireDescargas.Text = "Extraer documentos por pagar"
        '
        'mnuRegistroCompras
        '
        Me.mnuRegistroCompras.Image = CType(resources.GetObject("mnuRegistroCompras.Image"), System.Drawing.Image)
        Me.mnuRegistroCompras.Name = "mnuRegistroCompras"
        Me.mnuRegistroCompras.Size = New System.Drawing.Size(306, 38)
        Me.mnuRegistroCompras.Text = "Registro de Compras"
        Me.mnuRegistroCompras.ToolTipText = "Registro de documentos de compra y cuentas por pagar"
        '
        'mnuMonitorComprobantes
        '
        Me.mnuMonitorComprobantes.Name = "mnuMonitorComprobantes"
        Me.mnuMonitorComprobantes.Size = New System.Drawing.Size(306, 38)
        Me.mnuMonitorComprobantes.Text = "Monitor de Comprobantes"
        Me.mnuMonitorComprobantes.ToolTipText = "Comprobantes descargados desde SUNAT/SIRE con XML/CDR"
        Me.mnuMonitorComprobantes.Visible = False
        '
        'mnuCuentasxPagar
        '
        Me.mnuCuentasxPagar.Image = CType(resources.GetObject("mnuCuentasxPagar.Image"), System.Drawing.Image)
        Me.mnuCuentasxPagar.Name = "mnuCuentasxPagar"
        Me.mnuCuentasxPagar.Size = New System.Drawing.Size(306, 38)
        Me.mnuCuentasxPagar.Text = "Cuentas por Pagar"
        Me.mnuCuentasxPagar.ToolTipText = "Dashboard de cuentas pendientes de pago"
        '
        'mnuEntregasARendir
        '
        Me.mnuEntregasARendir.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuGestores, Me.btnCajaChica})
        Me.mnuEntregasARendir.Image = CType(resources.GetObject("mnuEntregasARendir.Image"), System.Drawing.Image)
        Me.mnuEntregasARendir.Name = "mnuEntregasARendir"
        Me.mnuEntregasARendir.Size = New System.Drawing.Size(306, 38)
        Me.mnuEntregasARendir.Text = "Entregas a rendir"
        '
        'mnuGestores
        '
        Me.mnuGestores.Image = CType(resources.GetObject("mnuGestores.Image"), System.Drawing.Image)
        Me.mnuGestores.Name = "mnuGestores"
        Me.mnuGestores.Size = New System.Drawing.Size(196, 38)
        Me.mnuGestores.Text = "Gestores"
        '
        'btnCajaChica
        '
        Me.btnCajaChica.Image = CType(resources.GetObject("btnCajaChica.Image"), System.Drawing.Image)
        Me.btnCajaChica.Name = "btnCajaChica"
        Me.btnCajaChica.Size = New System.Drawing.Size(196, 38)
        Me.btnCajaChica.Text = "Caja chica"
        '
        'mnuEmitirCupon
        '
        Me.mnuEmitirCupon.Name = "mnuEmitirCupon"
        Me.mnuEmitirCupon.Size = New System.Drawing.Size(303, 38)
        Me.mnuEmitirCupon.Text = "Emitir cupón de consumo"
        '
        'mnuReporteCupones
        '
        Me.mnuReporteCupones.Name = "mnuReporteCupones"
        Me.mnuReporteCupones.Size = New System.Drawing.Size(303, 38)
        Me.mnuReporteCupones.Text = "Cupones de consumo (reporte)"
        '
        'mnuFinanzasconclientes
        '
        Me.mnuFinanzasconclientes.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDocumentosporcobrar, Me.mnuMovimientodebancos, Me.mnuEmitirCupon, Me.mnuReporteCupones})
        Me.mnuFinanzasconclientes.Image = CType(resources.GetObject("mnuFinanzasconclientes.Image"), System.Drawing.Image)
        Me.mnuFinanzasconclientes.Name = "mnuFinanzasconclientes"
        Me.mnuFinanzasconclientes.Size = New System.Drawing.Size(303, 38)
        Me.mnuFinanzasconclientes.Text = "Operaciones con clientes"
        '
        'mnuTesoreria
        '
        Me.mnuTesoreria.Name = "mnuTesoreria"
        Me.mnuTesoreria.Size = New System.Drawing.Size(303, 38)
        Me.mnuTesoreria.Text = "Tesorería"
        '
        'mnuDocumentosporcobrar
        '
        Me.mnuDocumentosporcobrar.Image = CType(resources.GetObject("mnuDocumentosporcobrar.Image"), System.Drawing.Image)
        Me.mnuDocumentosporcobrar.Name = "mnuDocumentosporcobrar"
        Me.mnuDocumentosporcobrar.Size = New System.Drawing.Size(245, 26)
        Me.mnuDocumentosporcobrar.Text = "Documentos por cobrar"
        '
        'mnuMovimientodebancos
        '
        Me.mnuMovimientodebancos.Image = CType(resources.GetObject("mnuMovimientodebancos.Image"), System.Drawing.Image)
        Me.mnuMovimientodebancos.Name = "mnuMovimientodebancos"
        Me.mnuMovimientodebancos.Size = New System.Drawing.Size(245, 26)
        Me.mnuMovimientodebancos.Text = "Movimientos de bancos"
        '
        'mnuTipoCambio
        '
        Me.mnuTipoCambio.Name = "mnuTipoCambio"
        Me.mnuTipoCambio.Size = New System.Drawing.Size(303, 38)
        Me.mnuTipoCambio.Text = "Tipo de cambio"
        Me.mnuTipoCambio.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
            Or System.Windows.Forms.Keys.T), System.Windows.Forms.Keys)
        '
        'mnuMantenimientoFinanzas
        '
        Me.mnuMantenimientoFinanzas.Image = CType(resources.GetObject("mnuMantenimientoFinanzas.Image"), System.Drawing.Image)
        Me.mnuMantenimientoFinanzas.Name = "mnuMantenimientoFinanzas"
        Me.mnuMantenimientoFinanzas.Size = New System.Drawing.Size(303, 38)
        Me.mnuMantenimientoFinanzas.Text = "Mantenimiento"
        '
        'mnuCentrosCosto
        '
        Me.mnuCentrosCosto.Image = CType(resources.GetObject("mnuCentrosCosto.Image"), System.Drawing.Image)
        Me.mnuCentrosCosto.Name = "mnuCentrosCosto"
        Me.mnuCentrosCosto.Size = New System.Drawing.Size(375, 38)
        Me.mnuCentrosCosto.Text = "Centros de costo"
        '
        'mnuTablaSunat10
        '
        Me.mnuTablaSunat10.Image = CType(resources.GetObject("mnuTablaSunat10.Image"), System.Drawing.Image)
        Me.mnuTablaSunat10.Name = "mnuTablaSunat10"
        Me.mnuTablaSunat10.Size = New System.Drawing.Size(375, 38)
        Me.mnuTablaSunat10.Text = "Tabla 10 SUNAT (Tipos de comprobante)"
        '
        'MnuMain
        '
        Me.MnuMain.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.MnuMain.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TareasToolStripMenuItem, Me.ToolStripSeparator5, Me.MaestrasToolStripMenuItem, Me.mnuProduccion, Me.mnuSeguridad, Me.ToolStripSeparator6, Me.btnReportes, Me.mnuHerramientas})
        '
        'mnuProduccion
        '
        Me.mnuProduccion.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuRecetas, Me.mnuProduccionLote, Me.mnuCierreProduccion, Me.mnuIngresoAlmacen, Me.mnuReporteVariaciones})
        Me.mnuProduccion.Name = "mnuProduccion"
        Me.mnuProduccion.Size = New System.Drawing.Size(174, 26)
        Me.mnuProduccion.Text = "Producción"
        '
        'mnuRecetas
        '
        Me.mnuRecetas.Name = "mnuRecetas"
        Me.mnuRecetas.Size = New System.Drawing.Size(174, 26)
        Me.mnuRecetas.Text = "Recetas"
        '
        'mnuProduccionLote
        '
        Me.mnuProduccionLote.Name = "mnuProduccionLote"
        Me.mnuProduccionLote.Size = New System.Drawing.Size(174, 26)
        Me.mnuProduccionLote.Text = "Producción por lote"
        '
        'mnuCierreProduccion
        '
        Me.mnuCierreProduccion.Image = CType(resources.GetObject("mnuCierreProduccion.Image"), System.Drawing.Image)
        Me.mnuCierreProduccion.Name = "mnuCierreProduccion"
        Me.mnuCierreProduccion.Size = New System.Drawing.Size(174, 26)
        Me.mnuCierreProduccion.Text = "Cerrar producción"
        '
        'mnuIngresoAlmacen
        '
        Me.mnuIngresoAlmacen.Name = "mnuIngresoAlmacen"
        Me.mnuIngresoAlmacen.Size = New System.Drawing.Size(174, 26)
        Me.mnuIngresoAlmacen.Text = "Ingreso al almacén"
        '
        'mnuReporteVariaciones
        '
        Me.mnuReporteVariaciones.Name = "mnuReporteVariaciones"
        Me.mnuReporteVariaciones.Size = New System.Drawing.Size(174, 26)
        Me.mnuReporteVariaciones.Text = "Reporte de variaciones"
        '
        'MnuMain
        '
        Me.MnuMain.Font = New System.Drawing.Font("Segoe UI", 12.0!)
        Me.MnuMain.Image = CType(resources.GetObject("MnuMain.Image"), System.Drawing.Image)
        Me.MnuMain.Name = "MnuMain"
        Me.MnuMain.Size = New System.Drawing.Size(53, 36)
        Me.MnuMain.Text = "Menú"
        Me.MnuMain.ToolTipText = "Menu"
        '
        'TareasToolStripMenuItem
        '
        Me.TareasToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuCasher, Me.ToolStripSeparator2, Me.MonitorSunatToolStripMenuItem})
        Me.TareasToolStripMenuItem.Image = CType(resources.GetObject("TareasToolStripMenuItem.Image"), System.Drawing.Image)
        Me.TareasToolStripMenuItem.Name = "TareasToolStripMenuItem"
        Me.TareasToolStripMenuItem.Size = New System.Drawing.Size(174, 26)
        Me.TareasToolStripMenuItem.Text = "Tareas"
        '
        'MnuCasher
        '
        Me.MnuCasher.Image = CType(resources.GetObject("MnuCasher.Image"), System.Drawing.Image)
        Me.MnuCasher.Name = "MnuCasher"
        Me.MnuCasher.Size = New System.Drawing.Size(219, 26)
        Me.MnuCasher.Text = "Operaciones de caja"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(216, 6)
        '
        'mnuPrinters
        '
        Me.mnuPrinters.Image = CType(resources.GetObject("mnuPrinters.Image"), System.Drawing.Image)
        Me.mnuPrinters.Name = "mnuPrinters"
        Me.mnuPrinters.Size = New System.Drawing.Size(219, 26)
        Me.mnuPrinters.Text = "Impresoras"
        '
        'mnuServidorImpresion
        '
        Me.mnuServidorImpresion.Name = "mnuServidorImpresion"
        Me.mnuServidorImpresion.Size = New System.Drawing.Size(219, 26)
        Me.mnuServidorImpresion.Text = "Servidor de impresión / API"
        '
        'mnuDispositivosApk
        '
        Me.mnuDispositivosApk.Name = "mnuDispositivosApk"
        Me.mnuDispositivosApk.Size = New System.Drawing.Size(219, 26)
        Me.mnuDispositivosApk.Text = "Dispositivos APK (QR)"
        '
        'MonitorSunatToolStripMenuItem
        '
        Me.MonitorSunatToolStripMenuItem.Name = "MonitorSunatToolStripMenuItem"
        Me.MonitorSunatToolStripMenuItem.Size = New System.Drawing.Size(219, 26)
        Me.MonitorSunatToolStripMenuItem.Text = "Monitor Sunat"
        '
        'RegistrosToolStripMenuItem
        '
        Me.RegistrosToolStripMenuItem.Image = CType(resources.GetObject("RegistrosToolStripMenuItem.Image"), System.Drawing.Image)
        Me.RegistrosToolStripMenuItem.Name = "RegistrosToolStripMenuItem"
        Me.RegistrosToolStripMenuItem.Size = New System.Drawing.Size(174, 26)
        Me.RegistrosToolStripMenuItem.Text = "Parámetros"
        '
        'mnuEmpresa
        '
        Me.mnuEmpresa.Image = CType(resources.GetObject("mnuEmpresa.Image"), System.Drawing.Image)
        Me.mnuEmpresa.Name = "mnuEmpresa"
        Me.mnuEmpresa.Size = New System.Drawing.Size(219, 26)
        Me.mnuEmpresa.Text = "Configurar empresa"
        '
        'mnuStockTiendas
        '
        Me.mnuStockTiendas.Image = CType(resources.GetObject("mnuStockTiendas.Image"), System.Drawing.Image)
        Me.mnuStockTiendas.Name = "mnuStockTiendas"
        Me.mnuStockTiendas.Size = New System.Drawing.Size(219, 26)
        Me.mnuStockTiendas.Text = "Puntos de venta"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(216, 6)
        '
        'mnuPrecios
        '
        Me.mnuPrecios.Image = CType(resources.GetObject("mnuPrecios.Image"), System.Drawing.Image)
        Me.mnuPrecios.Name = "mnuPrecios"
        Me.mnuPrecios.Size = New System.Drawing.Size(219, 26)
        Me.mnuPrecios.Text = "Lista de precios"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(216, 6)
        '
        'btnUsers
        '
        Me.btnUsers.Image = CType(resources.GetObject("btnUsers.Image"), System.Drawing.Image)
        Me.btnUsers.Name = "btnUsers"
        Me.btnUsers.Size = New System.Drawing.Size(219, 26)
        Me.btnUsers.Text = "Usuarios"
        '
        'btnCambiarPass
        '
        Me.btnCambiarPass.Name = "btnCambiarPass"
        Me.btnCambiarPass.Size = New System.Drawing.Size(219, 26)
        Me.btnCambiarPass.Text = "Cambiar contraseña"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(171, 6)
        '
        'MaestrasToolStripMenuItem
        '
        Me.MaestrasToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCustomers, Me.btnVendedor, Me.ToolStripSeparator7, Me.MnuMaterial, Me.mnuWarehouse})
        '
        'mnuSeguridad
        '
        Me.mnuSeguridad.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnUsers, Me.mnuGestionAccesos, Me.mnuAccesosUsuarios, Me.mnuPerfilesAcceso, Me.mnuPermisosUsuario, Me.mnuPermisosVenta, Me.mnuSegAutorizaciones, Me.btnCambiarPass})
        '
        'mnuAccesosUsuarios
        '
        Me.mnuAccesosUsuarios.Name = "mnuAccesosUsuarios"
        Me.mnuAccesosUsuarios.Size = New System.Drawing.Size(220, 26)
        Me.mnuAccesosUsuarios.Text = "Accesos de usuarios"
        '
        'mnuGestionAccesos
        '
        Me.mnuGestionAccesos.Name = "mnuGestionAccesos"
        Me.mnuGestionAccesos.Size = New System.Drawing.Size(220, 26)
        Me.mnuGestionAccesos.Text = "Gestión de accesos (empresas)"
        '
        'mnuPerfilesAcceso
        '
        Me.mnuPerfilesAcceso.Name = "mnuPerfilesAcceso"
        Me.mnuPerfilesAcceso.Size = New System.Drawing.Size(220, 26)
        Me.mnuPerfilesAcceso.Text = "Perfiles de Acceso"
        '
        'mnuSeguridad
        '
        Me.mnuSeguridad.Name = "mnuSeguridad"
        Me.mnuSeguridad.Size = New System.Drawing.Size(174, 26)
        Me.mnuSeguridad.Text = "Seguridad"
        '
        'mnuPermisosUsuario
        '
        Me.mnuPermisosUsuario.Name = "mnuPermisosUsuario"
        Me.mnuPermisosUsuario.Size = New System.Drawing.Size(220, 26)
        Me.mnuPermisosUsuario.Text = "Permisos por usuario"
        '
        'mnuPermisosVenta
        '
        Me.mnuPermisosVenta.Name = "mnuPermisosVenta"
        Me.mnuPermisosVenta.Size = New System.Drawing.Size(220, 26)
        Me.mnuPermisosVenta.Text = "Permisos de series y tipos"
        '
        'mnuSegAutorizaciones
        '
        Me.mnuSegAutorizaciones.Name = "mnuSegAutorizaciones"
        Me.mnuSegAutorizaciones.Size = New System.Drawing.Size(245, 26)
        Me.mnuSegAutorizaciones.Text = "Autorizaciones y PIN"
        '
        'MaestrasToolStripMenuItem
        '
        Me.MaestrasToolStripMenuItem.Image = CType(resources.GetObject("MaestrasToolStripMenuItem.Image"), System.Drawing.Image)
        Me.MaestrasToolStripMenuItem.Name = "MaestrasToolStripMenuItem"
        Me.MaestrasToolStripMenuItem.Size = New System.Drawing.Size(174, 26)
        Me.MaestrasToolStripMenuItem.Text = "Maestras"
        '
        'mnuCustomers
        '
        Me.mnuCustomers.Image = CType(resources.GetObject("mnuCustomers.Image"), System.Drawing.Image)
        Me.mnuCustomers.Name = "mnuCustomers"
        Me.mnuCustomers.Size = New System.Drawing.Size(162, 26)
        Me.mnuCustomers.Text = "Clientes"
        '
        'btnVendedor
        '
        Me.btnVendedor.Image = CType(resources.GetObject("btnVendedor.Image"), System.Drawing.Image)
        Me.btnVendedor.Name = "btnVendedor"
        Me.btnVendedor.Size = New System.Drawing.Size(162, 26)
        Me.btnVendedor.Text = "Vendedores"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(159, 6)
        '
        'MnuMaterial
        '
        Me.MnuMaterial.Image = CType(resources.GetObject("MnuMaterial.Image"), System.Drawing.Image)
        Me.MnuMaterial.Name = "MnuMaterial"
        Me.MnuMaterial.Size = New System.Drawing.Size(162, 26)
        Me.MnuMaterial.Text = "Artículos"
        '
        'mnuWarehouse
        '
        Me.mnuWarehouse.Image = CType(resources.GetObject("mnuWarehouse.Image"), System.Drawing.Image)
        Me.mnuWarehouse.Name = "mnuWarehouse"
        Me.mnuWarehouse.Size = New System.Drawing.Size(162, 26)
        Me.mnuWarehouse.Text = "Almacenes"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(171, 6)
        '
        'btnReportes
        '
        Me.btnReportes.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnreportevarios, Me.btnCobrarvendedor, Me.mnuSalidasValorizadas, Me.mnuComisionesVendedores})
        Me.btnReportes.Image = CType(resources.GetObject("btnReportes.Image"), System.Drawing.Image)
        Me.btnReportes.Name = "btnReportes"
        Me.btnReportes.Size = New System.Drawing.Size(174, 26)
        Me.btnReportes.Text = "Reportes"
        '
        'btnreportevarios
        '
        Me.btnreportevarios.Image = CType(resources.GetObject("btnreportevarios.Image"), System.Drawing.Image)
        Me.btnreportevarios.Name = "btnreportevarios"
        Me.btnreportevarios.Size = New System.Drawing.Size(210, 26)
        Me.btnreportevarios.Text = "Reportes varios"
        '
        'btnCobrarvendedor
        '
        Me.btnCobrarvendedor.Image = CType(resources.GetObject("btnCobrarvendedor.Image"), System.Drawing.Image)
        Me.btnCobrarvendedor.Name = "btnCobrarvendedor"
        Me.btnCobrarvendedor.Size = New System.Drawing.Size(210, 26)
        Me.btnCobrarvendedor.Text = "Cobrar x Vendedor"
        '
        'btnRegenerarstock
        '
        Me.btnRegenerarstock.Image = CType(resources.GetObject("btnRegenerarstock.Image"), System.Drawing.Image)
        Me.btnRegenerarstock.Name = "btnRegenerarstock"
        Me.btnRegenerarstock.Size = New System.Drawing.Size(210, 26)
        Me.btnRegenerarstock.Text = "Regenerar Stock"
        '
        'mnuRepararImpresion
        '
        Me.mnuRepararImpresion.Name = "mnuRepararImpresion"
        Me.mnuRepararImpresion.Size = New System.Drawing.Size(210, 26)
        Me.mnuRepararImpresion.Text = "Reparar impresión (reiniciar spooler)"
        '
        'mnuSalidasValorizadas
        '
        Me.mnuSalidasValorizadas.Name = "mnuSalidasValorizadas"
        Me.mnuSalidasValorizadas.Size = New System.Drawing.Size(210, 26)
        Me.mnuSalidasValorizadas.Text = "Salidas valorizadas"
        '
        'mnuAjusteInventario
        '
        Me.mnuAjusteInventario.Name = "mnuAjusteInventario"
        Me.mnuAjusteInventario.Size = New System.Drawing.Size(210, 26)
        Me.mnuAjusteInventario.Text = "Ajuste de inventario"
        '
        'mnuAprobarAjustes
        '
        Me.mnuAprobarAjustes.Name = "mnuAprobarAjustes"
        Me.mnuAprobarAjustes.Size = New System.Drawing.Size(210, 26)
        Me.mnuAprobarAjustes.Text = "Aprobar ajustes"
        '
        'mnuHerramientas
        '
        Me.mnuHerramientas.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnRegenerarstock, Me.mnuRepararImpresion})
        Me.mnuHerramientas.Image = CType(resources.GetObject("mnuHerramientas.Image"), System.Drawing.Image)
        Me.mnuHerramientas.Name = "mnuHerramientas"
        Me.mnuHerramientas.Size = New System.Drawing.Size(174, 26)
        Me.mnuHerramientas.Text = "Herramientas"
        '
        'mnuComisionesVendedores
        '
        Me.mnuComisionesVendedores.Image = CType(resources.GetObject("mnuComisionesVendedores.Image"), System.Drawing.Image)
        Me.mnuComisionesVendedores.Name = "mnuComisionesVendedores"
        Me.mnuComisionesVendedores.Size = New System.Drawing.Size(267, 26)
        Me.mnuComisionesVendedores.Text = "Comisiones de vendedores"
        '
        'mnuMovimientodebancosss
        '
        Me.mnuMovimientodebancosss.Image = CType(resources.GetObject("mnuMovimientodebancosss.Image"), System.Drawing.Image)
        Me.mnuMovimientodebancosss.Name = "mnuMovimientodebancosss"
        Me.mnuMovimientodebancosss.Size = New System.Drawing.Size(306, 38)
        Me.mnuMovimientodebancosss.Text = "Movimientos de banco"
        Me.mnuMovimientodebancosss.ToolTipText = "Movimiento de bancos"
        '
        'QsbStatusBar
        '
        Me.QsbStatusBar.AutoSize = False
        Me.QsbStatusBar.Font = New System.Drawing.Font("Segoe UI", 12.0!)
        Me.QsbStatusBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TxtUser, Me.qspDate, Me.qspPinpad, Me.qspsync, Me.m_oProgressBar, Me.LblMensaje, Me.LblEmpresa, Me.LblConexion})
        Me.QsbStatusBar.Location = New System.Drawing.Point(0, 672)
        Me.QsbStatusBar.Name = "QsbStatusBar"
        Me.QsbStatusBar.Size = New System.Drawing.Size(976, 37)
        Me.QsbStatusBar.TabIndex = 95
        '
        'TxtUser
        '
        Me.TxtUser.Image = CType(resources.GetObject("TxtUser.Image"), System.Drawing.Image)
        Me.TxtUser.Name = "TxtUser"
        Me.TxtUser.Size = New System.Drawing.Size(80, 32)
        Me.TxtUser.Text = "Usuario"
        Me.TxtUser.Visible = False
        '
        'qspDate
        '
        Me.qspDate.Image = CType(resources.GetObject("qspDate.Image"), System.Drawing.Image)
        Me.qspDate.Name = "qspDate"
        Me.qspDate.Size = New System.Drawing.Size(110, 32)
        Me.qspDate.Text = "0000-00-00"
        '
        'qspPinpad
        '
        Me.qspPinpad.Image = CType(resources.GetObject("qspPinpad.Image"), System.Drawing.Image)
        Me.qspPinpad.Name = "qspPinpad"
        Me.qspPinpad.Size = New System.Drawing.Size(73, 32)
        Me.qspPinpad.Text = "PinPad"
        '
        'qspsync
        '
        Me.qspsync.Name = "qspsync"
        Me.qspsync.Size = New System.Drawing.Size(0, 32)
        '
        'm_oProgressBar
        '
        Me.m_oProgressBar.Name = "m_oProgressBar"
        Me.m_oProgressBar.Size = New System.Drawing.Size(100, 31)
        Me.m_oProgressBar.Visible = False
        '
        'LblMensaje
        '
        Me.LblMensaje.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedOuter
        Me.LblMensaje.Image = CType(resources.GetObject("LblMensaje.Image"), System.Drawing.Image)
        Me.LblMensaje.Name = "LblMensaje"
        Me.LblMensaje.Size = New System.Drawing.Size(125, 32)
        Me.LblMensaje.Text = "NANO Invoice"
        Me.LblMensaje.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblEmpresa
        '
        Me.LblEmpresa.Name = "LblEmpresa"
        Me.LblEmpresa.Size = New System.Drawing.Size(73, 32)
        Me.LblEmpresa.Text = "Empresa:"
        Me.LblEmpresa.Visible = False
        '
        'LblConexion
        '
        Me.LblConexion.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.LblConexion.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
        Me.LblConexion.Name = "LblConexion"
        Me.LblConexion.Size = New System.Drawing.Size(106, 32)
        Me.LblConexion.Text = "● Verificando"
        '
        'TimerPing
        '
        Me.TimerPing.Enabled = True
        Me.TimerPing.Interval = 30000
        '
        'DockPanel
        '
        Me.DockPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DockPanel.DockLeftPortion = 0.15R
        Me.DockPanel.Font = New System.Drawing.Font("Verdana", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DockPanel.Location = New System.Drawing.Point(0, 48)
        Me.DockPanel.Name = "DockPanel"
        Me.DockPanel.Size = New System.Drawing.Size(976, 624)
        Me.DockPanel.TabIndex = 97
        '
        'PnlTopBar
        '
        Me.PnlTopBar.BackColor = System.Drawing.Color.White
        Me.PnlTopBar.Controls.Add(Me.TsTopBar)
        Me.PnlTopBar.Controls.Add(Me.LblTopUser)
        Me.PnlTopBar.Controls.Add(Me.LblTopEmpresa)
        Me.PnlTopBar.Controls.Add(Me.PicAvatar)
        Me.PnlTopBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlTopBar.Location = New System.Drawing.Point(0, 0)
        Me.PnlTopBar.Name = "PnlTopBar"
        Me.PnlTopBar.Size = New System.Drawing.Size(976, 48)
        Me.PnlTopBar.TabIndex = 98
        '
        'TsTopBar
        '
        Me.TsTopBar.AutoSize = False
        Me.TsTopBar.BackColor = System.Drawing.Color.White
        Me.TsTopBar.Dock = System.Windows.Forms.DockStyle.Right
        Me.TsTopBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.TsTopBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsUser})
        Me.TsTopBar.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.TsTopBar.Location = New System.Drawing.Point(776, 0)
        Me.TsTopBar.Name = "TsTopBar"
        Me.TsTopBar.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.TsTopBar.Size = New System.Drawing.Size(200, 48)
        Me.TsTopBar.TabIndex = 0
        '
        'tsUser
        '
        Me.tsUser.AutoSize = False
        Me.tsUser.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiCambiarPass, Me.tsmiCrearPin, Me.tsmiSeparatorUser, Me.tsmiCerrarSesion})
        Me.tsUser.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.tsUser.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.tsUser.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsUser.Name = "tsUser"
        Me.tsUser.Size = New System.Drawing.Size(190, 44)
        Me.tsUser.Text = "Usuario"
        Me.tsUser.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tsmiCambiarPass
        '
        Me.tsmiCambiarPass.Name = "tsmiCambiarPass"
        Me.tsmiCambiarPass.Size = New System.Drawing.Size(183, 22)
        Me.tsmiCambiarPass.Text = "Cambiar contraseña"
        '
        'tsmiCrearPin
        '
        Me.tsmiCrearPin.Name = "tsmiCrearPin"
        Me.tsmiCrearPin.Size = New System.Drawing.Size(183, 22)
        Me.tsmiCrearPin.Text = "Crear / cambiar PIN"
        '
        'tsmiSeparatorUser
        '
        Me.tsmiSeparatorUser.Name = "tsmiSeparatorUser"
        Me.tsmiSeparatorUser.Size = New System.Drawing.Size(180, 6)
        '
        'tsmiCerrarSesion
        '
        Me.tsmiCerrarSesion.Name = "tsmiCerrarSesion"
        Me.tsmiCerrarSesion.Size = New System.Drawing.Size(183, 22)
        Me.tsmiCerrarSesion.Text = "Cerrar sesión"
        '
        'LblTopUser
        '
        Me.LblTopUser.AutoSize = True
        Me.LblTopUser.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.LblTopUser.Location = New System.Drawing.Point(50, 8)
        Me.LblTopUser.Name = "LblTopUser"
        Me.LblTopUser.Size = New System.Drawing.Size(47, 15)
        Me.LblTopUser.TabIndex = 2
        Me.LblTopUser.Text = "usuario"
        '
        'LblTopEmpresa
        '
        Me.LblTopEmpresa.AutoSize = True
        Me.LblTopEmpresa.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.LblTopEmpresa.ForeColor = System.Drawing.Color.Gray
        Me.LblTopEmpresa.Location = New System.Drawing.Point(50, 26)
        Me.LblTopEmpresa.Name = "LblTopEmpresa"
        Me.LblTopEmpresa.Size = New System.Drawing.Size(50, 13)
        Me.LblTopEmpresa.TabIndex = 3
        Me.LblTopEmpresa.Text = "empresa"
        '
        'PicAvatar
        '
        Me.PicAvatar.Location = New System.Drawing.Point(8, 6)
        Me.PicAvatar.Name = "PicAvatar"
        Me.PicAvatar.Size = New System.Drawing.Size(36, 36)
        Me.PicAvatar.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PicAvatar.TabIndex = 1
        Me.PicAvatar.TabStop = False
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(193, 6)
        '
        'Main
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.Color.Gainsboro
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ClientSize = New System.Drawing.Size(976, 709)
        Me.Controls.Add(Me.DockPanel)
        Me.Controls.Add(Me.PnlTopBar)
        Me.Controls.Add(Me.QsbStatusBar)
        Me.Controls.Add(Me.MainMenu)
        Me.Font = New System.Drawing.Font("Verdana", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Black
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = False
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "Main"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NANO Invoice"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.MainMenu.ResumeLayout(False)
        Me.MainMenu.PerformLayout()
        Me.QsbStatusBar.ResumeLayout(False)
        Me.QsbStatusBar.PerformLayout()
        Me.PnlTopBar.ResumeLayout(False)
        Me.PnlTopBar.PerformLayout()
        Me.TsTopBar.ResumeLayout(False)
        Me.TsTopBar.PerformLayout()
        CType(Me.PicAvatar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
