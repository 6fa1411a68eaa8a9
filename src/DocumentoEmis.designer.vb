Imports System.ComponentModel
Partial Class DocumentoEmis
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DocumentoEmis))
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Nicon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.tm = New System.Windows.Forms.Timer(Me.components)
        Me.Sc_man = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.panMain = New System.Windows.Forms.Panel()
        Me.panItems = New System.Windows.Forms.Panel()
        Me.Lstorden = New MetroFramework.Controls.MetroGrid()
        Me.Cantidad = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Descripcion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Precio = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Factor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Dcto = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Importe = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.x = New DataGridViewImageColumn()
        Me.TextBox1 = New MaterialSkin.Controls.MaterialSingleLineTextField()
        Me.PanCli = New Panel()
        Me.TxtIdVen = New MaterialSkin.Controls.MaterialSingleLineTextField()
        Me.TxtRuc = New MaterialSkin.Controls.MaterialSingleLineTextField()
        Me.LblVendedor = New System.Windows.Forms.Label()
        Me.LblClie = New System.Windows.Forms.Label()
        Me.picDest = New System.Windows.Forms.PictureBox()
        Me.LblDestinatario = New System.Windows.Forms.Label()
        Me.LblDestDoc = New System.Windows.Forms.Label()
        Me.LblDestDetalle = New System.Windows.Forms.Label()
        Me.picVend = New System.Windows.Forms.PictureBox()
        Me.btncliente = New System.Windows.Forms.Button()
        Me.panDespacho = New Panel()
        Me.TxtDesde = New System.Windows.Forms.DateTimePicker()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxtDis = New System.Windows.Forms.TextBox()
        Me.LblAlm = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ChkDiferido = New System.Windows.Forms.CheckBox()
        Me.TxtAlm = New Qios.DevSuite.Components.QTextBox()
        Me.TxtDir = New System.Windows.Forms.TextBox()
        Me.PanTdoc = New Panel()
        Me.optBol = New RadioButton()
        Me.optFac = New RadioButton()
        Me.panOrdenes = New Panel()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.btntopencashier = New System.Windows.Forms.Button()
        Me.btnkey = New System.Windows.Forms.Button()
        Me.btnCloseOrder = New System.Windows.Forms.Button()
        Me.btnMenuOrder = New System.Windows.Forms.Button()
        Me.btnListOrders = New System.Windows.Forms.Button()
        Me.btnprintOrder = New System.Windows.Forms.Button()
        Me.btnValidaPromo = New System.Windows.Forms.Button()
        Me.btnAnticipoOrder = New System.Windows.Forms.Button()
        Me.btnToolsOrder = New System.Windows.Forms.Button()
        Me.btnDelorder = New System.Windows.Forms.Button()
        Me.btnaddorder = New System.Windows.Forms.Button()
        Me.Panel1 = New Panel()
        Me.LblMesa = New System.Windows.Forms.Label()
        Me.LblMonto = New System.Windows.Forms.Label()
        Me.LblDscto = New System.Windows.Forms.Label()
        Me.LblAnticipos = New System.Windows.Forms.Label()
        Me.LblCor = New System.Windows.Forms.Label()
        Me.LblNro = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.MetroLabel2 = New System.Windows.Forms.Label()
        Me.FLPOrdenes = New System.Windows.Forms.FlowLayoutPanel()
        Me.panAmbientes = New Panel()
        CType(Me.Sc_man, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Sc_man.Panel1.SuspendLayout()
        Me.Sc_man.Panel2.SuspendLayout()
        Me.Sc_man.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.panMain.SuspendLayout()
        Me.panItems.SuspendLayout()
        CType(Me.Lstorden, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanCli.SuspendLayout()
        Me.panDespacho.SuspendLayout()
        Me.PanTdoc.SuspendLayout()
        Me.panOrdenes.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Nicon
        '
        Me.Nicon.Icon = CType(resources.GetObject("Nicon.Icon"), System.Drawing.Icon)
        '
        'tm
        '
        Me.tm.Interval = 30000
        '
        'Sc_man
        '
        Me.Sc_man.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Sc_man.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.Sc_man.IsSplitterFixed = True
        Me.Sc_man.Location = New System.Drawing.Point(0, 0)
        Me.Sc_man.Margin = New System.Windows.Forms.Padding(4)
        Me.Sc_man.Name = "Sc_man"
        '
        'Sc_man.Panel1
        '
        Me.Sc_man.Panel1.Controls.Add(Me.SplitContainer1)
        '
        'Sc_man.Panel2
        '
        Me.Sc_man.Panel2.Controls.Add(Me.FLPOrdenes)
        Me.Sc_man.Panel2.Controls.Add(Me.panAmbientes)
        Me.Sc_man.Size = New System.Drawing.Size(1077, 559)
        Me.Sc_man.SplitterDistance = 554
        Me.Sc_man.SplitterWidth = 5
        Me.Sc_man.TabIndex = 48
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Margin = New System.Windows.Forms.Padding(4)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.panMain)
        Me.SplitContainer1.Panel2Collapsed = True
        Me.SplitContainer1.Panel2MinSize = 0
        Me.SplitContainer1.Size = New System.Drawing.Size(554, 559)
        Me.SplitContainer1.SplitterDistance = 534
        Me.SplitContainer1.SplitterWidth = 5
        Me.SplitContainer1.TabIndex = 0
        '
        'panMain
        '
        Me.panMain.Controls.Add(Me.panItems)
        Me.panMain.Controls.Add(Me.PanCli)
        Me.panMain.Controls.Add(Me.panDespacho)
        Me.panMain.Controls.Add(Me.PanTdoc)
        Me.panMain.Controls.Add(Me.panOrdenes)
        Me.panMain.Controls.Add(Me.Panel1)
        Me.panMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panMain.Location = New System.Drawing.Point(0, 0)
        Me.panMain.Name = "panMain"
        Me.panMain.Size = New System.Drawing.Size(554, 559)
        Me.panMain.TabIndex = 0
        '
        'panItems
        '
        Me.panItems.Controls.Add(Me.Lstorden)
        Me.panItems.Controls.Add(Me.TextBox1)
        Me.panItems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panItems.Location = New System.Drawing.Point(0, 333)
        Me.panItems.Name = "panItems"
        Me.panItems.Size = New System.Drawing.Size(554, 124)
        Me.panItems.TabIndex = 52
        '
        'Lstorden
        '
        Me.Lstorden.AllowUserToAddRows = False
        Me.Lstorden.AllowUserToDeleteRows = False
        Me.Lstorden.AllowUserToResizeColumns = False
        Me.Lstorden.AllowUserToResizeRows = False
        Me.Lstorden.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Lstorden.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Lstorden.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
        Me.Lstorden.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable
        Me.Lstorden.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Segoe UI", 7.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Lstorden.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.Lstorden.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.Lstorden.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Cantidad, Me.Descripcion, Me.Precio, Me.Factor, Me.Dcto, Me.Importe, Me.x})
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        DataGridViewCellStyle5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(136, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(136, Byte), Integer))
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(174, Byte), Integer), CType(CType(219, Byte), Integer))
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Lstorden.DefaultCellStyle = DataGridViewCellStyle5
        Me.Lstorden.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Lstorden.EnableHeadersVisualStyles = False
        Me.Lstorden.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Lstorden.GridColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Lstorden.Location = New System.Drawing.Point(0, 23)
        Me.Lstorden.Margin = New System.Windows.Forms.Padding(4)
        Me.Lstorden.MultiSelect = False
        Me.Lstorden.Name = "Lstorden"
        Me.Lstorden.ReadOnly = True
        Me.Lstorden.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(174, Byte), Integer), CType(CType(219, Byte), Integer))
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        DataGridViewCellStyle6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(174, Byte), Integer), CType(CType(219, Byte), Integer))
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Lstorden.RowHeadersDefaultCellStyle = DataGridViewCellStyle6
        Me.Lstorden.RowHeadersVisible = False
        Me.Lstorden.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lstorden.RowsDefaultCellStyle = DataGridViewCellStyle1
        Me.Lstorden.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.Lstorden.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.Lstorden.Size = New System.Drawing.Size(554, 101)
        Me.Lstorden.TabIndex = WM_SETREDRAW
        '
        'Cantidad
        '
        Me.Cantidad.DataPropertyName = "Qty"
        Me.Cantidad.DividerWidth = 1
        Me.Cantidad.FillWeight = 30.0!
        Me.Cantidad.HeaderText = "Qty"
        Me.Cantidad.MaxInputLength = WM_SETREDRAW
        Me.Cantidad.Name = "Cantidad"
        Me.Cantidad.ReadOnly = True
        Me.Cantidad.Width = 50
        '
        'Descripcion
        '
        Me.Descripcion.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.Descripcion.DataPropertyName = "Descripcion"
        Me.Descripcion.DividerWidth = 1
        Me.Descripcion.HeaderText = "Descripción"
        Me.Descripcion.MaxInputLength = 100
        Me.Descripcion.Name = "Descripcion"
        Me.Descripcion.ReadOnly = True
        Me.Descripcion.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Descripcion.Width = 190
        '
        'Precio
        '
        Me.Precio.DataPropertyName = "Precio"
        Me.Precio.DividerWidth = 1
        Me.Precio.HeaderText = "Precio"
        Me.Precio.MaxInputLength = 10
        Me.Precio.MinimumWidth = 50
        Me.Precio.Name = "Precio"
        Me.Precio.ReadOnly = True
        Me.Precio.Width = 50
        '
        'Factor
        '
        Me.Factor.DividerWidth = 1
        Me.Factor.HeaderText = "%"
        Me.Factor.Name = "Factor"
        Me.Factor.ReadOnly = True
        Me.Factor.Width = 50
        '
        'Dcto
        '
        Me.Dcto.DataPropertyName = "Dcto"
        Me.Dcto.DividerWidth = 1
        Me.Dcto.HeaderText = "Dcto"
        Me.Dcto.MaxInputLength = 10
        Me.Dcto.MinimumWidth = 50
        Me.Dcto.Name = "Dcto"
        Me.Dcto.ReadOnly = True
        Me.Dcto.Width = 50
        '
        'Importe
        '
        Me.Importe.DataPropertyName = "Importe"
        Me.Importe.DividerWidth = 1
        Me.Importe.HeaderText = "Importe"
        Me.Importe.MaxInputLength = 10
        Me.Importe.MinimumWidth = 50
        Me.Importe.Name = "Importe"
        Me.Importe.ReadOnly = True
        Me.Importe.Width = 70
        '
        'x
        '
        Me.x.HeaderText = "x"
        Me.x.Name = "x"
        Me.x.ReadOnly = True
        Me.x.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.x.Width = 30
        '
        'TextBox1
        '
        Me.TextBox1.Depth = 0
        Me.TextBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.TextBox1.Hint = "Código/EAN"
        Me.TextBox1.Location = New System.Drawing.Point(0, 0)
        Me.TextBox1.Margin = New System.Windows.Forms.Padding(4)
        Me.TextBox1.MaxLength = 20
        Me.TextBox1.MouseState = MaterialSkin.MouseState.HOVER
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.TextBox1.SelectedText = ""
        Me.TextBox1.SelectionLength = 0
        Me.TextBox1.SelectionStart = 0
        Me.TextBox1.Size = New System.Drawing.Size(554, 23)
        Me.TextBox1.TabIndex = 10
        Me.TextBox1.TabStop = False
        Me.TextBox1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.TextBox1.UseSystemPasswordChar = False
        '
        'PanCli
        '
        Me.PanCli.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PanCli.Controls.Add(Me.picDest)
        Me.PanCli.Controls.Add(Me.LblDestDoc)
        Me.PanCli.Controls.Add(Me.LblDestinatario)
        Me.PanCli.Controls.Add(Me.LblDestDetalle)
        Me.PanCli.Controls.Add(Me.picVend)
        Me.PanCli.Controls.Add(Me.TxtIdVen)
        Me.PanCli.Controls.Add(Me.TxtRuc)
        Me.PanCli.Controls.Add(Me.LblVendedor)
        Me.PanCli.Controls.Add(Me.LblClie)
        Me.PanCli.Controls.Add(Me.btncliente)
        Me.PanCli.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanCli.Location = New System.Drawing.Point(0, 234)
        Me.PanCli.Margin = New System.Windows.Forms.Padding(4)
        Me.PanCli.Name = "PanCli"
        Me.PanCli.Size = New System.Drawing.Size(554, 196)
        Me.PanCli.TabIndex = 51
        '
        'TxtIdVen
        '
        Me.TxtIdVen.Depth = 0
        Me.TxtIdVen.Hint = "Vendedor"
        Me.TxtIdVen.Location = New System.Drawing.Point(58, 152)
        Me.TxtIdVen.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtIdVen.MaxLength = 20
        Me.TxtIdVen.MouseState = MaterialSkin.MouseState.HOVER
        Me.TxtIdVen.Name = "TxtIdVen"
        Me.TxtIdVen.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.TxtIdVen.SelectedText = ""
        Me.TxtIdVen.SelectionLength = 0
        Me.TxtIdVen.SelectionStart = 0
        Me.TxtIdVen.Size = New System.Drawing.Size(100, 23)
        Me.TxtIdVen.TabIndex = 46
        Me.TxtIdVen.TabStop = False
        Me.TxtIdVen.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.TxtIdVen.UseSystemPasswordChar = False
        '
        'TxtRuc
        '
        Me.TxtRuc.Depth = 0
        Me.TxtRuc.Hint = "Cliente"
        Me.TxtRuc.Location = New System.Drawing.Point(58, 34)
        Me.TxtRuc.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtRuc.MaxLength = 20
        Me.TxtRuc.MouseState = MaterialSkin.MouseState.HOVER
        Me.TxtRuc.Name = "TxtRuc"
        Me.TxtRuc.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.TxtRuc.SelectedText = ""
        Me.TxtRuc.SelectionLength = 0
        Me.TxtRuc.SelectionStart = 0
        Me.TxtRuc.Size = New System.Drawing.Size(100, 23)
        Me.TxtRuc.TabIndex = 45
        Me.TxtRuc.TabStop = False
        Me.TxtRuc.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.TxtRuc.UseSystemPasswordChar = False
        '
        'LblVendedor
        '
        Me.LblVendedor.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblVendedor.Location = New System.Drawing.Point(163, 148)
        Me.LblVendedor.Name = "LblVendedor"
        Me.LblVendedor.Size = New System.Drawing.Size(372, 30)
        Me.LblVendedor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblVendedor.TabIndex = 44
        Me.LblVendedor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblClie
        '
        Me.LblClie.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblClie.Location = New System.Drawing.Point(163, 30)
        Me.LblClie.Name = "LblClie"
        Me.LblClie.Size = New System.Drawing.Size(372, 30)
        Me.LblClie.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblClie.TabIndex = 43
        Me.LblClie.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'picDest
        '
        Me.picDest.Location = New System.Drawing.Point(10, 70)
        Me.picDest.Name = "picDest"
        Me.picDest.Size = New System.Drawing.Size(36, 36)
        Me.picDest.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.picDest.TabStop = False
        Me.picDest.Cursor = Cursors.Hand
        '
        'LblDestDoc
        '
        Me.LblDestDoc.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblDestDoc.Location = New System.Drawing.Point(50, 74)
        Me.LblDestDoc.Name = "LblDestDoc"
        Me.LblDestDoc.Size = New System.Drawing.Size(100, 18)
        Me.LblDestDoc.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LblDestDoc.Cursor = Cursors.Hand
        '
        'LblDestinatario
        '
        Me.LblDestinatario.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LblDestinatario.Location = New System.Drawing.Point(163, 68)
        Me.LblDestinatario.Name = "LblDestinatario"
        Me.LblDestinatario.Size = New System.Drawing.Size(372, 22)
        Me.LblDestinatario.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblDestinatario.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LblDestinatario.Cursor = Cursors.Hand
        '
        'LblDestDetalle
        '
        Me.LblDestDetalle.AutoEllipsis = True
        Me.LblDestDetalle.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.LblDestDetalle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(110, Byte), Integer), CType(CType(118, Byte), Integer), CType(CType(129, Byte), Integer))
        Me.LblDestDetalle.Location = New System.Drawing.Point(163, 90)
        Me.LblDestDetalle.Name = "LblDestDetalle"
        Me.LblDestDetalle.Size = New System.Drawing.Size(372, 18)
        Me.LblDestDetalle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblDestDetalle.Cursor = Cursors.Hand
        '
        'picVend
        '
        Me.picVend.Location = New System.Drawing.Point(10, 134)
        Me.picVend.Name = "picVend"
        Me.picVend.Size = New System.Drawing.Size(36, 36)
        Me.picVend.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.picVend.TabStop = False
        '
        'btncliente
        '
        Me.btncliente.FlatAppearance.BorderSize = 0
        Me.btncliente.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btncliente.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btncliente.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btncliente.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btncliente.ForeColor = System.Drawing.Color.Gainsboro
        Me.btncliente.Image = CType(resources.GetObject("btncliente.Image"), System.Drawing.Image)
        Me.btncliente.Location = New System.Drawing.Point(8, 12)
        Me.btncliente.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btncliente.Name = "btncliente"
        Me.btncliente.Size = New System.Drawing.Size(40, 40)
        Me.btncliente.TabIndex = 30
        Me.btncliente.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btncliente.UseVisualStyleBackColor = True
        '
        'panDespacho
        '
        Me.panDespacho.Controls.Add(Me.TxtDesde)
        Me.panDespacho.Controls.Add(Me.Label4)
        Me.panDespacho.Controls.Add(Me.Label1)
        Me.panDespacho.Controls.Add(Me.TxtDis)
        Me.panDespacho.Controls.Add(Me.LblAlm)
        Me.panDespacho.Controls.Add(Me.Label3)
        Me.panDespacho.Controls.Add(Me.Label2)
        Me.panDespacho.Controls.Add(Me.ChkDiferido)
        Me.panDespacho.Controls.Add(Me.TxtAlm)
        Me.panDespacho.Controls.Add(Me.TxtDir)
        Me.panDespacho.Dock = System.Windows.Forms.DockStyle.Top
        Me.panDespacho.Location = New System.Drawing.Point(0, 93)
        Me.panDespacho.Name = "panDespacho"
        Me.panDespacho.Size = New System.Drawing.Size(554, 141)
        Me.panDespacho.TabIndex = 50
        '
        'TxtDesde
        '
        Me.TxtDesde.Checked = False
        Me.TxtDesde.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.TxtDesde.Location = New System.Drawing.Point(384, 13)
        Me.TxtDesde.Name = "TxtDesde"
        Me.TxtDesde.ShowCheckBox = True
        Me.TxtDesde.Size = New System.Drawing.Size(106, 20)
        Me.TxtDesde.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(9, 49)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(76, 23)
        Me.Label4.TabIndex = 24
        Me.Label4.Text = "Almacén"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(250, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(128, 27)
        Me.Label1.TabIndex = 19
        Me.Label1.Text = "Fecha"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TxtDis
        '
        Me.TxtDis.Location = New System.Drawing.Point(91, 105)
        Me.TxtDis.MaxLength = 30
        Me.TxtDis.Name = "TxtDis"
        Me.TxtDis.Size = New System.Drawing.Size(400, 20)
        Me.TxtDis.TabIndex = 4
        '
        'LblAlm
        '
        Me.LblAlm.Location = New System.Drawing.Point(169, 46)
        Me.LblAlm.Name = "LblAlm"
        Me.LblAlm.Size = New System.Drawing.Size(321, 24)
        Me.LblAlm.TabIndex = 17
        Me.LblAlm.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(9, 108)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(76, 22)
        Me.Label3.TabIndex = 23
        Me.Label3.Text = "Distrito"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(9, 77)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(79, 23)
        Me.Label2.TabIndex = 21
        Me.Label2.Text = "Dirección"
        '
        'ChkDiferido
        '
        Me.ChkDiferido.Appearance = System.Windows.Forms.Appearance.Button
        Me.ChkDiferido.Enabled = False
        Me.ChkDiferido.FlatAppearance.BorderSize = 0
        Me.ChkDiferido.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ChkDiferido.Font = New System.Drawing.Font("Segoe UI", 15.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.ChkDiferido.Location = New System.Drawing.Point(8, 3)
        Me.ChkDiferido.Margin = New System.Windows.Forms.Padding(4)
        Me.ChkDiferido.Name = "ChkDiferido"
        Me.ChkDiferido.Size = New System.Drawing.Size(227, 38)
        Me.ChkDiferido.TabIndex = 0
        Me.ChkDiferido.Text = "Pendiente de despacho"
        Me.ChkDiferido.UseVisualStyleBackColor = True
        '
        'TxtAlm
        '
        Me.TxtAlm.CueText = "Almacén"
        Me.TxtAlm.Enabled = False
        Me.TxtAlm.Location = New System.Drawing.Point(91, 49)
        Me.TxtAlm.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtAlm.Name = "TxtAlm"
        Me.TxtAlm.Size = New System.Drawing.Size(71, 19)
        Me.TxtAlm.TabIndex = 2
        '
        'TxtDir
        '
        Me.TxtDir.Location = New System.Drawing.Point(91, 77)
        Me.TxtDir.MaxLength = 40
        Me.TxtDir.Name = "TxtDir"
        Me.TxtDir.Size = New System.Drawing.Size(400, 20)
        Me.TxtDir.TabIndex = 3
        '
        'PanTdoc
        '
        Me.PanTdoc.Controls.Add(Me.optBol)
        Me.PanTdoc.Controls.Add(Me.optFac)
        Me.PanTdoc.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanTdoc.Location = New System.Drawing.Point(0, 34)
        Me.PanTdoc.Name = "PanTdoc"
        Me.PanTdoc.Size = New System.Drawing.Size(554, 59)
        Me.PanTdoc.TabIndex = 49
        '
        'optBol
        '
        Me.optBol.Appearance = System.Windows.Forms.Appearance.Button
        Me.optBol.Enabled = False
        Me.optBol.FlatAppearance.BorderSize = 0
        Me.optBol.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.optBol.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.optBol.Location = New System.Drawing.Point(8, 7)
        Me.optBol.Margin = New System.Windows.Forms.Padding(4)
        Me.optBol.Name = "optBol"
        Me.optBol.Size = New System.Drawing.Size(227, 45)
        Me.optBol.TabIndex = 2
        Me.optBol.Text = "Boleta de venta electrónica"
        Me.optBol.UseVisualStyleBackColor = True
        '
        'optFac
        '
        Me.optFac.Appearance = System.Windows.Forms.Appearance.Button
        Me.optFac.Enabled = False
        Me.optFac.FlatAppearance.BorderSize = 0
        Me.optFac.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.optFac.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.optFac.Location = New System.Drawing.Point(250, 7)
        Me.optFac.Margin = New System.Windows.Forms.Padding(4)
        Me.optFac.Name = "optFac"
        Me.optFac.Size = New System.Drawing.Size(240, 48)
        Me.optFac.TabIndex = 3
        Me.optFac.Text = "Factura electrónica"
        Me.optFac.UseVisualStyleBackColor = True
        '
        'panOrdenes
        '
        Me.panOrdenes.Controls.Add(Me.btnSearch)
        Me.panOrdenes.Controls.Add(Me.btntopencashier)
        Me.panOrdenes.Controls.Add(Me.btnkey)
        Me.panOrdenes.Controls.Add(Me.btnCloseOrder)
        Me.panOrdenes.Controls.Add(Me.btnMenuOrder)
        Me.panOrdenes.Controls.Add(Me.btnListOrders)
        Me.panOrdenes.Controls.Add(Me.btnprintOrder)
        Me.panOrdenes.Controls.Add(Me.btnValidaPromo)
        Me.panOrdenes.Controls.Add(Me.btnAnticipoOrder)
        Me.panOrdenes.Controls.Add(Me.btnToolsOrder)
        Me.panOrdenes.Controls.Add(Me.btnDelorder)
        Me.panOrdenes.Controls.Add(Me.btnaddorder)
        Me.panOrdenes.Dock = System.Windows.Forms.DockStyle.Top
        Me.panOrdenes.Location = New System.Drawing.Point(0, 0)
        Me.panOrdenes.Name = "panOrdenes"
        Me.panOrdenes.Size = New System.Drawing.Size(554, 34)
        Me.panOrdenes.TabIndex = 48
        '
        'btnSearch
        '
        Me.btnSearch.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnSearch.FlatAppearance.BorderSize = 0
        Me.btnSearch.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnSearch.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnSearch.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSearch.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSearch.ForeColor = System.Drawing.Color.Gainsboro
        Me.btnSearch.Image = CType(resources.GetObject("btnSearch.Image"), System.Drawing.Image)
        Me.btnSearch.Location = New System.Drawing.Point(304, 0)
        Me.btnSearch.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(38, 34)
        Me.btnSearch.TabIndex = 47
        Me.btnSearch.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnSearch.UseVisualStyleBackColor = True
        '
        'btntopencashier
        '
        Me.btntopencashier.Dock = System.Windows.Forms.DockStyle.Right
        Me.btntopencashier.FlatAppearance.BorderSize = 0
        Me.btntopencashier.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btntopencashier.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btntopencashier.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btntopencashier.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btntopencashier.ForeColor = System.Drawing.Color.Gainsboro
        Me.btntopencashier.Image = CType(resources.GetObject("btntopencashier.Image"), System.Drawing.Image)
        Me.btntopencashier.Location = New System.Drawing.Point(440, 0)
        Me.btntopencashier.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btntopencashier.Name = "btntopencashier"
        Me.btntopencashier.Size = New System.Drawing.Size(38, 34)
        Me.btntopencashier.TabIndex = 46
        Me.btntopencashier.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btntopencashier.UseVisualStyleBackColor = True
        '
        'btnkey
        '
        Me.btnkey.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnkey.FlatAppearance.BorderSize = 0
        Me.btnkey.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnkey.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnkey.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnkey.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnkey.ForeColor = System.Drawing.Color.Gainsboro
        Me.btnkey.Image = CType(resources.GetObject("btnkey.Image"), System.Drawing.Image)
        Me.btnkey.Location = New System.Drawing.Point(478, 0)
        Me.btnkey.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnkey.Name = "btnkey"
        Me.btnkey.Size = New System.Drawing.Size(38, 34)
        Me.btnkey.TabIndex = 38
        Me.btnkey.UseVisualStyleBackColor = True
        '
        'btnCloseOrder
        '
        Me.btnCloseOrder.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnCloseOrder.FlatAppearance.BorderSize = 0
        Me.btnCloseOrder.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnCloseOrder.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnCloseOrder.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCloseOrder.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCloseOrder.ForeColor = System.Drawing.Color.Gainsboro
        Me.btnCloseOrder.Image = CType(resources.GetObject("btnCloseOrder.Image"), System.Drawing.Image)
        Me.btnCloseOrder.Location = New System.Drawing.Point(516, 0)
        Me.btnCloseOrder.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnCloseOrder.Name = "btnCloseOrder"
        Me.btnCloseOrder.Size = New System.Drawing.Size(38, 34)
        Me.btnCloseOrder.TabIndex = 37
        Me.btnCloseOrder.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnCloseOrder.UseVisualStyleBackColor = True
        '
        'btnMenuOrder
        '
        Me.btnMenuOrder.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnMenuOrder.FlatAppearance.BorderSize = 0
        Me.btnMenuOrder.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnMenuOrder.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnMenuOrder.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMenuOrder.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMenuOrder.ForeColor = System.Drawing.Color.Gainsboro
        Me.btnMenuOrder.Image = CType(resources.GetObject("btnMenuOrder.Image"), System.Drawing.Image)
        Me.btnMenuOrder.Location = New System.Drawing.Point(266, 0)
        Me.btnMenuOrder.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnMenuOrder.Name = "btnMenuOrder"
        Me.btnMenuOrder.Size = New System.Drawing.Size(38, 34)
        Me.btnMenuOrder.TabIndex = 36
        Me.btnMenuOrder.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnMenuOrder.UseVisualStyleBackColor = True
        '
        'btnListOrders
        '
        Me.btnListOrders.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnListOrders.FlatAppearance.BorderSize = 0
        Me.btnListOrders.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnListOrders.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnListOrders.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnListOrders.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnListOrders.ForeColor = System.Drawing.Color.Gainsboro
        Me.btnListOrders.Image = CType(resources.GetObject("btnListOrders.Image"), System.Drawing.Image)
        Me.btnListOrders.Location = New System.Drawing.Point(228, 0)
        Me.btnListOrders.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnListOrders.Name = "btnListOrders"
        Me.btnListOrders.Size = New System.Drawing.Size(38, 34)
        Me.btnListOrders.TabIndex = 35
        Me.btnListOrders.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnListOrders.UseVisualStyleBackColor = True
        '
        'btnprintOrder
        '
        Me.btnprintOrder.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnprintOrder.Enabled = False
        Me.btnprintOrder.FlatAppearance.BorderSize = 0
        Me.btnprintOrder.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnprintOrder.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnprintOrder.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnprintOrder.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnprintOrder.ForeColor = System.Drawing.Color.Gainsboro
        Me.btnprintOrder.Image = CType(resources.GetObject("btnprintOrder.Image"), System.Drawing.Image)
        Me.btnprintOrder.Location = New System.Drawing.Point(190, 0)
        Me.btnprintOrder.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnprintOrder.Name = "btnprintOrder"
        Me.btnprintOrder.Size = New System.Drawing.Size(38, 34)
        Me.btnprintOrder.TabIndex = 34
        Me.btnprintOrder.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnprintOrder.UseVisualStyleBackColor = True
        '
        'btnValidaPromo
        '
        Me.btnValidaPromo.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnValidaPromo.Enabled = False
        Me.btnValidaPromo.FlatAppearance.BorderSize = 0
        Me.btnValidaPromo.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnValidaPromo.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnValidaPromo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnValidaPromo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnValidaPromo.ForeColor = System.Drawing.Color.Gainsboro
        Me.btnValidaPromo.Image = CType(resources.GetObject("btnValidaPromo.Image"), System.Drawing.Image)
        Me.btnValidaPromo.Location = New System.Drawing.Point(152, 0)
        Me.btnValidaPromo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnValidaPromo.Name = "btnValidaPromo"
        Me.btnValidaPromo.Size = New System.Drawing.Size(38, 34)
        Me.btnValidaPromo.TabIndex = 33
        Me.btnValidaPromo.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnValidaPromo.UseVisualStyleBackColor = True
        '
        'btnAnticipoOrder
        '
        Me.btnAnticipoOrder.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnAnticipoOrder.Enabled = False
        Me.btnAnticipoOrder.FlatAppearance.BorderSize = 0
        Me.btnAnticipoOrder.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnAnticipoOrder.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnAnticipoOrder.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAnticipoOrder.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAnticipoOrder.ForeColor = System.Drawing.Color.Gainsboro
        Me.btnAnticipoOrder.Image = CType(resources.GetObject("btnAnticipoOrder.Image"), System.Drawing.Image)
        Me.btnAnticipoOrder.Location = New System.Drawing.Point(114, 0)
        Me.btnAnticipoOrder.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnAnticipoOrder.Name = "btnAnticipoOrder"
        Me.btnAnticipoOrder.Size = New System.Drawing.Size(38, 34)
        Me.btnAnticipoOrder.TabIndex = 32
        Me.btnAnticipoOrder.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAnticipoOrder.UseVisualStyleBackColor = True
        '
        'btnToolsOrder
        '
        Me.btnToolsOrder.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnToolsOrder.Enabled = False
        Me.btnToolsOrder.FlatAppearance.BorderSize = 0
        Me.btnToolsOrder.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnToolsOrder.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnToolsOrder.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnToolsOrder.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnToolsOrder.ForeColor = System.Drawing.Color.Gainsboro
        Me.btnToolsOrder.Image = CType(resources.GetObject("btnToolsOrder.Image"), System.Drawing.Image)
        Me.btnToolsOrder.Location = New System.Drawing.Point(76, 0)
        Me.btnToolsOrder.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnToolsOrder.Name = "btnToolsOrder"
        Me.btnToolsOrder.Size = New System.Drawing.Size(38, 34)
        Me.btnToolsOrder.TabIndex = 31
        Me.btnToolsOrder.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnToolsOrder.UseVisualStyleBackColor = True
        '
        'btnDelorder
        '
        Me.btnDelorder.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnDelorder.Enabled = False
        Me.btnDelorder.FlatAppearance.BorderSize = 0
        Me.btnDelorder.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnDelorder.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnDelorder.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDelorder.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelorder.ForeColor = System.Drawing.Color.Gainsboro
        Me.btnDelorder.Image = CType(resources.GetObject("btnDelorder.Image"), System.Drawing.Image)
        Me.btnDelorder.Location = New System.Drawing.Point(38, 0)
        Me.btnDelorder.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnDelorder.Name = "btnDelorder"
        Me.btnDelorder.Size = New System.Drawing.Size(38, 34)
        Me.btnDelorder.TabIndex = 29
        Me.btnDelorder.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnDelorder.UseVisualStyleBackColor = True
        '
        'btnaddorder
        '
        Me.btnaddorder.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnaddorder.FlatAppearance.BorderSize = 0
        Me.btnaddorder.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gray
        Me.btnaddorder.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnaddorder.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnaddorder.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnaddorder.ForeColor = System.Drawing.Color.Gainsboro
        Me.btnaddorder.Image = CType(resources.GetObject("btnaddorder.Image"), System.Drawing.Image)
        Me.btnaddorder.Location = New System.Drawing.Point(0, 0)
        Me.btnaddorder.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnaddorder.Name = "btnaddorder"
        Me.btnaddorder.Size = New System.Drawing.Size(38, 34)
        Me.btnaddorder.TabIndex = 28
        Me.btnaddorder.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnaddorder.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.LblMesa)
        Me.Panel1.Controls.Add(Me.LblMonto)
        Me.Panel1.Controls.Add(Me.LblDscto)
        Me.Panel1.Controls.Add(Me.LblAnticipos)
        Me.Panel1.Controls.Add(Me.LblCor)
        Me.Panel1.Controls.Add(Me.LblNro)
        Me.Panel1.Controls.Add(Me.Label10)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.Label9)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.MetroLabel2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 457)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(554, 102)
        Me.Panel1.TabIndex = 31
        '
        'LblMesa
        '
        Me.LblMesa.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblMesa.Location = New System.Drawing.Point(172, 37)
        Me.LblMesa.Name = "LblMesa"
        Me.LblMesa.Size = New System.Drawing.Size(71, 25)
        Me.LblMesa.TabIndex = 47
        Me.LblMesa.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblMonto
        '
        Me.LblMonto.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblMonto.Location = New System.Drawing.Point(310, 64)
        Me.LblMonto.Name = "LblMonto"
        Me.LblMonto.Size = New System.Drawing.Size(90, 25)
        Me.LblMonto.TabIndex = 44
        Me.LblMonto.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblDscto
        '
        Me.LblDscto.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblDscto.Location = New System.Drawing.Point(310, 37)
        Me.LblDscto.Name = "LblDscto"
        Me.LblDscto.Size = New System.Drawing.Size(90, 25)
        Me.LblDscto.TabIndex = 43
        Me.LblDscto.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblAnticipos
        '
        Me.LblAnticipos.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblAnticipos.Location = New System.Drawing.Point(310, 10)
        Me.LblAnticipos.Name = "LblAnticipos"
        Me.LblAnticipos.Size = New System.Drawing.Size(90, 25)
        Me.LblAnticipos.TabIndex = 42
        Me.LblAnticipos.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblCor
        '
        Me.LblCor.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblCor.Location = New System.Drawing.Point(173, 10)
        Me.LblCor.Name = "LblCor"
        Me.LblCor.Size = New System.Drawing.Size(70, 25)
        Me.LblCor.TabIndex = 41
        Me.LblCor.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LblNro
        '
        Me.LblNro.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblNro.Location = New System.Drawing.Point(70, 10)
        Me.LblNro.Name = "LblNro"
        Me.LblNro.Size = New System.Drawing.Size(42, 25)
        Me.LblNro.TabIndex = 40
        Me.LblNro.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(248, 37)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(62, 25)
        Me.Label10.TabIndex = 38
        Me.Label10.Text = "Dctos."
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(111, 9)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(63, 25)
        Me.Label8.TabIndex = 36
        Me.Label8.Text = "Pedido"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(4, 9)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(58, 25)
        Me.Label9.TabIndex = 35
        Me.Label9.Text = "Serie"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(248, 64)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(62, 25)
        Me.Label7.TabIndex = 34
        Me.Label7.Text = "Total"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(248, 10)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(65, 25)
        Me.Label6.TabIndex = 33
        Me.Label6.Text = "Anticip."
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'MetroLabel2
        '
        Me.MetroLabel2.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MetroLabel2.Location = New System.Drawing.Point(111, 34)
        Me.MetroLabel2.Name = "MetroLabel2"
        Me.MetroLabel2.Size = New System.Drawing.Size(58, 25)
        Me.MetroLabel2.TabIndex = 32
        Me.MetroLabel2.Text = "Mesa"
        Me.MetroLabel2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FLPOrdenes
        '
        Me.FLPOrdenes.AutoScroll = True
        Me.FLPOrdenes.BackgroundImage = CType(resources.GetObject("FLPOrdenes.BackgroundImage"), System.Drawing.Image)
        Me.FLPOrdenes.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.FLPOrdenes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FLPOrdenes.Location = New System.Drawing.Point(0, 54)
        Me.FLPOrdenes.Margin = New System.Windows.Forms.Padding(4)
        Me.FLPOrdenes.Name = "FLPOrdenes"
        Me.FLPOrdenes.Size = New System.Drawing.Size(518, 505)
        Me.FLPOrdenes.TabIndex = 5
        '
        'panAmbientes
        '
        Me.panAmbientes.Dock = System.Windows.Forms.DockStyle.Top
        Me.panAmbientes.Location = New System.Drawing.Point(0, 0)
        Me.panAmbientes.Name = "panAmbientes"
        Me.panAmbientes.Padding = New System.Windows.Forms.Padding(4, 6, 4, 0)
        Me.panAmbientes.Size = New System.Drawing.Size(518, 54)
        Me.panAmbientes.TabIndex = 6
        '
        'DocumentoEmis
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(1077, 559)
        Me.Controls.Add(Me.Sc_man)
        Me.ForeColor = System.Drawing.Color.Black
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "DocumentoEmis"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Point of Sale"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.Sc_man.Panel1.ResumeLayout(False)
        Me.Sc_man.Panel2.ResumeLayout(False)
        CType(Me.Sc_man, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Sc_man.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.panMain.ResumeLayout(False)
        Me.panItems.ResumeLayout(False)
        CType(Me.Lstorden, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanCli.ResumeLayout(False)
        Me.panDespacho.ResumeLayout(False)
        Me.panDespacho.PerformLayout()
        Me.PanTdoc.ResumeLayout(False)
        Me.panOrdenes.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
