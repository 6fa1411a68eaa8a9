Partial Class frmEditarRecepcion
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.btnGuardar = New System.Windows.Forms.ToolStripButton()
        Me.btnEditar = New System.Windows.Forms.ToolStripButton()
        Me.btnCancelar = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnRegistrarRecepcion = New System.Windows.Forms.ToolStripButton()
        Me.btnVerificarRecepcion = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnImprimir = New System.Windows.Forms.ToolStripButton()
        Me.btnCancelarRecepcion = New System.Windows.Forms.ToolStripButton()
        Me.TabControl = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupBoxEncabezado = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.PanelDatos = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtIdRecepcion = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtNumeroRecepcion = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.dtpFechaRecepcion = New System.Windows.Forms.DateTimePicker()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cboTipoRecepcion = New System.Windows.Forms.ComboBox()
        Me.PanelOC = New System.Windows.Forms.Panel()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtNumeroOC = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtProveedor = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtEstadoOC = New System.Windows.Forms.TextBox()
        Me.PanelEstado = New System.Windows.Forms.Panel()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.cboEstadoRecepcion = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtAlmacenDestino = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtUsuarioRecepcion = New System.Windows.Forms.TextBox()
        Me.GroupBoxDetalles = New System.Windows.Forms.GroupBox()
        Me.dgvDetallesRecepcion = New System.Windows.Forms.DataGridView()
        Me.colIdDetalleRecepcion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colIdDetalleOC = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colProducto = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDescripcion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCantidadSolicitada = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCantidadRecibida = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCantidadRechazada = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLote = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFechaCaducidad = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCondiciones = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.colObservaciones = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.GroupBoxDocumentos = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtNumeroFactura = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.dtpFechaFactura = New System.Windows.Forms.DateTimePicker()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtObservaciones = New System.Windows.Forms.TextBox()
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.lblInfoOC = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LblPorcentajeRecibido = New System.Windows.Forms.ToolStripStatusLabel()
        Me.btnActualizarEstadoOC = New System.Windows.Forms.ToolStripButton()
        Me.ToolStrip.SuspendLayout()
        Me.TabControl.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.GroupBoxEncabezado.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.PanelDatos.SuspendLayout()
        Me.PanelOC.SuspendLayout()
        Me.PanelEstado.SuspendLayout()
        Me.GroupBoxDetalles.SuspendLayout()
        CType(Me.dgvDetallesRecepcion, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        Me.GroupBoxDocumentos.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.StatusStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip
        '
        Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnGuardar, Me.btnEditar, Me.btnCancelar, Me.ToolStripSeparator1, Me.btnRegistrarRecepcion, Me.btnVerificarRecepcion, Me.ToolStripSeparator2, Me.btnImprimir, Me.btnCancelarRecepcion, Me.btnActualizarEstadoOC})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(1029, 25)
        Me.ToolStrip.TabIndex = 0
        Me.ToolStrip.Text = "ToolStrip"
        '
        'btnGuardar
        '
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(53, 36)
        Me.btnGuardar.Text = "💾 &Guardar"
        '
        'btnEditar
        '
        Me.btnEditar.Name = "btnEditar"
        Me.btnEditar.Size = New System.Drawing.Size(41, 36)
        Me.btnEditar.Text = "✏ &Editar"
        '
        'btnCancelar
        '
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(57, 36)
        Me.btnCancelar.Text = "✖ &Cancelar"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'btnRegistrarRecepcion
        '
        Me.btnRegistrarRecepcion.Name = "btnRegistrarRecepcion"
        Me.btnRegistrarRecepcion.Size = New System.Drawing.Size(115, 36)
        Me.btnRegistrarRecepcion.Text = "📝 &Registrar Recepción"
        '
        'btnVerificarRecepcion
        '
        Me.btnVerificarRecepcion.Name = "btnVerificarRecepcion"
        Me.btnVerificarRecepcion.Size = New System.Drawing.Size(53, 36)
        Me.btnVerificarRecepcion.Text = "🔎 &Verificar"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'btnImprimir
        '
        Me.btnImprimir.Name = "btnImprimir"
        Me.btnImprimir.Size = New System.Drawing.Size(57, 36)
        Me.btnImprimir.Text = "🖨 &Imprimir"
        '
        'btnCancelarRecepcion
        '
        Me.btnCancelarRecepcion.Name = "btnCancelarRecepcion"
        Me.btnCancelarRecepcion.Size = New System.Drawing.Size(112, 36)
        Me.btnCancelarRecepcion.Text = "✖ &Cancelar recepción"
        '
        'TabControl
        '
        Me.TabControl.Controls.Add(Me.TabPage1)
        Me.TabControl.Controls.Add(Me.TabPage2)
        Me.TabControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl.Location = New System.Drawing.Point(0, 25)
        Me.TabControl.Name = "TabControl"
        Me.TabControl.SelectedIndex = 0
        Me.TabControl.Size = New System.Drawing.Size(1029, 517)
        Me.TabControl.TabIndex = 1
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.TabPage1.Controls.Add(Me.TableLayoutPanel1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(1021, 491)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Datos de Recepción"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.GroupBoxEncabezado, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.GroupBoxDetalles, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 156.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(1015, 485)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'GroupBoxEncabezado
        '
        Me.GroupBoxEncabezado.Controls.Add(Me.TableLayoutPanel2)
        Me.GroupBoxEncabezado.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBoxEncabezado.Location = New System.Drawing.Point(3, 3)
        Me.GroupBoxEncabezado.Name = "GroupBoxEncabezado"
        Me.GroupBoxEncabezado.Size = New System.Drawing.Size(1009, 150)
        Me.GroupBoxEncabezado.TabIndex = 0
        Me.GroupBoxEncabezado.TabStop = False
        Me.GroupBoxEncabezado.Text = "Encabezado de Recepción"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 3
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.PanelDatos, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.PanelOC, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.PanelEstado, 2, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(3, 16)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(1003, 131)
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'PanelDatos
        '
        Me.PanelDatos.Controls.Add(Me.Label1)
        Me.PanelDatos.Controls.Add(Me.txtIdRecepcion)
        Me.PanelDatos.Controls.Add(Me.Label2)
        Me.PanelDatos.Controls.Add(Me.txtNumeroRecepcion)
        Me.PanelDatos.Controls.Add(Me.Label3)
        Me.PanelDatos.Controls.Add(Me.dtpFechaRecepcion)
        Me.PanelDatos.Controls.Add(Me.Label4)
        Me.PanelDatos.Controls.Add(Me.cboTipoRecepcion)
        Me.PanelDatos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelDatos.Location = New System.Drawing.Point(3, 3)
        Me.PanelDatos.Name = "PanelDatos"
        Me.PanelDatos.Size = New System.Drawing.Size(395, 125)
        Me.PanelDatos.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(21, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "ID:"
        '
        'txtIdRecepcion
        '
        Me.txtIdRecepcion.Location = New System.Drawing.Point(10, 29)
        Me.txtIdRecepcion.Name = "txtIdRecepcion"
        Me.txtIdRecepcion.ReadOnly = True
        Me.txtIdRecepcion.Size = New System.Drawing.Size(86, 20)
        Me.txtIdRecepcion.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(109, 14)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(102, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Número Recepción:"
        '
        'txtNumeroRecepcion
        '
        Me.txtNumeroRecepcion.Location = New System.Drawing.Point(111, 29)
        Me.txtNumeroRecepcion.Name = "txtNumeroRecepcion"
        Me.txtNumeroRecepcion.ReadOnly = True
        Me.txtNumeroRecepcion.Size = New System.Drawing.Size(129, 20)
        Me.txtNumeroRecepcion.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(10, 59)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(95, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Fecha Recepción:"
        '
        'dtpFechaRecepcion
        '
        Me.dtpFechaRecepcion.CustomFormat = "dd/MM/yyyy"
        Me.dtpFechaRecepcion.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpFechaRecepcion.Location = New System.Drawing.Point(10, 75)
        Me.dtpFechaRecepcion.Name = "dtpFechaRecepcion"
        Me.dtpFechaRecepcion.Size = New System.Drawing.Size(129, 20)
        Me.dtpFechaRecepcion.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(152, 59)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(86, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Tipo Recepción:"
        '
        'cboTipoRecepcion
        '
        Me.cboTipoRecepcion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTipoRecepcion.FormattingEnabled = True
        Me.cboTipoRecepcion.Items.AddRange(New Object() {"PARCIAL", "TOTAL"})
        Me.cboTipoRecepcion.Location = New System.Drawing.Point(154, 75)
        Me.cboTipoRecepcion.Name = "cboTipoRecepcion"
        Me.cboTipoRecepcion.Size = New System.Drawing.Size(129, 21)
        Me.cboTipoRecepcion.TabIndex = 7
        '
        'PanelOC
        '
        Me.PanelOC.Controls.Add(Me.Label5)
        Me.PanelOC.Controls.Add(Me.txtNumeroOC)
        Me.PanelOC.Controls.Add(Me.Label6)
        Me.PanelOC.Controls.Add(Me.txtProveedor)
        Me.PanelOC.Controls.Add(Me.Label7)
        Me.PanelOC.Controls.Add(Me.txtEstadoOC)
        Me.PanelOC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelOC.Location = New System.Drawing.Point(404, 3)
        Me.PanelOC.Name = "PanelOC"
        Me.PanelOC.Size = New System.Drawing.Size(395, 125)
        Me.PanelOC.TabIndex = 1
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(10, 14)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(93, 13)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Orden de Compra:"
        '
        'txtNumeroOC
        '
        Me.txtNumeroOC.Location = New System.Drawing.Point(10, 29)
        Me.txtNumeroOC.Name = "txtNumeroOC"
        Me.txtNumeroOC.ReadOnly = True
        Me.txtNumeroOC.Size = New System.Drawing.Size(129, 20)
        Me.txtNumeroOC.TabIndex = 1
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(10, 59)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(59, 13)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "Proveedor:"
        '
        'txtProveedor
        '
        Me.txtProveedor.Location = New System.Drawing.Point(10, 75)
        Me.txtProveedor.Name = "txtProveedor"
        Me.txtProveedor.ReadOnly = True
        Me.txtProveedor.Size = New System.Drawing.Size(258, 20)
        Me.txtProveedor.TabIndex = 3
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(152, 14)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(87, 13)
        Me.Label7.TabIndex = 4
        Me.Label7.Text = "Estado de la OC:"
        '
        'txtEstadoOC
        '
        Me.txtEstadoOC.Location = New System.Drawing.Point(154, 29)
        Me.txtEstadoOC.Name = "txtEstadoOC"
        Me.txtEstadoOC.ReadOnly = True
        Me.txtEstadoOC.Size = New System.Drawing.Size(129, 20)
        Me.txtEstadoOC.TabIndex = 5
        '
        'PanelEstado
        '
        Me.PanelEstado.Controls.Add(Me.Label8)
        Me.PanelEstado.Controls.Add(Me.cboEstadoRecepcion)
        Me.PanelEstado.Controls.Add(Me.Label9)
        Me.PanelEstado.Controls.Add(Me.txtAlmacenDestino)
        Me.PanelEstado.Controls.Add(Me.Label10)
        Me.PanelEstado.Controls.Add(Me.txtUsuarioRecepcion)
        Me.PanelEstado.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelEstado.Location = New System.Drawing.Point(805, 3)
        Me.PanelEstado.Name = "PanelEstado"
        Me.PanelEstado.Size = New System.Drawing.Size(195, 125)
        Me.PanelEstado.TabIndex = 2
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(10, 14)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(43, 13)
        Me.Label8.TabIndex = 0
        Me.Label8.Text = "Estado:"
        '
        'cboEstadoRecepcion
        '
        Me.cboEstadoRecepcion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEstadoRecepcion.FormattingEnabled = True
        Me.cboEstadoRecepcion.Items.AddRange(New Object() {"BORRADOR", "REGISTRADA", "VERIFICADA", "RECHAZADA"})
        Me.cboEstadoRecepcion.Location = New System.Drawing.Point(10, 29)
        Me.cboEstadoRecepcion.Name = "cboEstadoRecepcion"
        Me.cboEstadoRecepcion.Size = New System.Drawing.Size(172, 21)
        Me.cboEstadoRecepcion.TabIndex = 1
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(10, 59)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(90, 13)
        Me.Label9.TabIndex = 2
        Me.Label9.Text = "Almacén Destino:"
        '
        'txtAlmacenDestino
        '
        Me.txtAlmacenDestino.Location = New System.Drawing.Point(10, 75)
        Me.txtAlmacenDestino.Name = "txtAlmacenDestino"
        Me.txtAlmacenDestino.Size = New System.Drawing.Size(172, 20)
        Me.txtAlmacenDestino.TabIndex = 3
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(10, 101)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(46, 13)
        Me.Label10.TabIndex = 4
        Me.Label10.Text = "Usuario:"
        '
        'txtUsuarioRecepcion
        '
        Me.txtUsuarioRecepcion.Location = New System.Drawing.Point(58, 98)
        Me.txtUsuarioRecepcion.Name = "txtUsuarioRecepcion"
        Me.txtUsuarioRecepcion.ReadOnly = True
        Me.txtUsuarioRecepcion.Size = New System.Drawing.Size(124, 20)
        Me.txtUsuarioRecepcion.TabIndex = 5
        '
        'GroupBoxDetalles
        '
        Me.GroupBoxDetalles.Controls.Add(Me.dgvDetallesRecepcion)
        Me.GroupBoxDetalles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBoxDetalles.Location = New System.Drawing.Point(3, 159)
        Me.GroupBoxDetalles.Name = "GroupBoxDetalles"
        Me.GroupBoxDetalles.Size = New System.Drawing.Size(1009, 323)
        Me.GroupBoxDetalles.TabIndex = 1
        Me.GroupBoxDetalles.TabStop = False
        Me.GroupBoxDetalles.Text = "Detalles de Recepción"
        '
        'dgvDetallesRecepcion
        '
        Me.dgvDetallesRecepcion.AllowUserToAddRows = False
        Me.dgvDetallesRecepcion.AllowUserToDeleteRows = False
        Me.dgvDetallesRecepcion.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvDetallesRecepcion.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvDetallesRecepcion.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colIdDetalleRecepcion, Me.colIdDetalleOC, Me.colProducto, Me.colDescripcion, Me.colCantidadSolicitada, Me.colCantidadRecibida, Me.colCantidadRechazada, Me.colLote, Me.colFechaCaducidad, Me.colCondiciones, Me.colObservaciones})
        Me.dgvDetallesRecepcion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvDetallesRecepcion.Location = New System.Drawing.Point(3, 16)
        Me.dgvDetallesRecepcion.Name = "dgvDetallesRecepcion"
        Me.dgvDetallesRecepcion.RowHeadersVisible = False
        Me.dgvDetallesRecepcion.RowHeadersWidth = 51
        Me.dgvDetallesRecepcion.Size = New System.Drawing.Size(1003, 304)
        Me.dgvDetallesRecepcion.TabIndex = 0
        '
        'colIdDetalleRecepcion
        '
        Me.colIdDetalleRecepcion.DataPropertyName = "IdDetalleRecepcion"
        Me.colIdDetalleRecepcion.HeaderText = "ID"
        Me.colIdDetalleRecepcion.MinimumWidth = 6
        Me.colIdDetalleRecepcion.Name = "colIdDetalleRecepcion"
        Me.colIdDetalleRecepcion.Visible = False
        '
        'colIdDetalleOC
        '
        Me.colIdDetalleOC.DataPropertyName = "IdDetalleOC"
        Me.colIdDetalleOC.HeaderText = "ID Detalle OC"
        Me.colIdDetalleOC.MinimumWidth = 6
        Me.colIdDetalleOC.Name = "colIdDetalleOC"
        Me.colIdDetalleOC.Visible = False
        '
        'colProducto
        '
        Me.colProducto.DataPropertyName = "CodigoProducto"
        Me.colProducto.HeaderText = "Producto"
        Me.colProducto.MinimumWidth = 6
        Me.colProducto.Name = "colProducto"
        Me.colProducto.ReadOnly = True
        '
        'colDescripcion
        '
        Me.colDescripcion.DataPropertyName = "Descripcion"
        Me.colDescripcion.HeaderText = "Descripción"
        Me.colDescripcion.MinimumWidth = 6
        Me.colDescripcion.Name = "colDescripcion"
        Me.colDescripcion.ReadOnly = True
        '
        'colCantidadSolicitada
        '
        Me.colCantidadSolicitada.DataPropertyName = "CantidadSolicitada"
        Me.colCantidadSolicitada.HeaderText = "Cant. Solicitada"
        Me.colCantidadSolicitada.MinimumWidth = 6
        Me.colCantidadSolicitada.Name = "colCantidadSolicitada"
        Me.colCantidadSolicitada.ReadOnly = True
        '
        'colCantidadRecibida
        '
        Me.colCantidadRecibida.DataPropertyName = "CantidadRecibida"
        Me.colCantidadRecibida.HeaderText = "Cant. Recibida"
        Me.colCantidadRecibida.MinimumWidth = 6
        Me.colCantidadRecibida.Name = "colCantidadRecibida"
        '
        'colCantidadRechazada
        '
        Me.colCantidadRechazada.DataPropertyName = "CantidadRechazada"
        Me.colCantidadRechazada.HeaderText = "Cant. Rechazada"
        Me.colCantidadRechazada.MinimumWidth = 6
        Me.colCantidadRechazada.Name = "colCantidadRechazada"
        '
        'colLote
        '
        Me.colLote.DataPropertyName = "Lote"
        Me.colLote.HeaderText = "Lote"
        Me.colLote.MinimumWidth = 6
        Me.colLote.Name = "colLote"
        '
        'colFechaCaducidad
        '
        Me.colFechaCaducidad.DataPropertyName = "FechaCaducidad"
        Me.colFechaCaducidad.HeaderText = "Fecha Caducidad"
        Me.colFechaCaducidad.MinimumWidth = 6
        Me.colFechaCaducidad.Name = "colFechaCaducidad"
        '
        'colCondiciones
        '
        Me.colCondiciones.DataPropertyName = "CondicionesEntrega"
        Me.colCondiciones.HeaderText = "Condiciones"
        Me.colCondiciones.MinimumWidth = 6
        Me.colCondiciones.Name = "colCondiciones"
        Me.colCondiciones.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colCondiciones.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'colObservaciones
        '
        Me.colObservaciones.DataPropertyName = "Observaciones"
        Me.colObservaciones.HeaderText = "Observaciones"
        Me.colObservaciones.MinimumWidth = 6
        Me.colObservaciones.Name = "colObservaciones"
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.WhiteSmoke
        Me.TabPage2.Controls.Add(Me.GroupBoxDocumentos)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(1021, 491)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Documentación"
        '
        'GroupBoxDocumentos
        '
        Me.GroupBoxDocumentos.Controls.Add(Me.TableLayoutPanel3)
        Me.GroupBoxDocumentos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBoxDocumentos.Location = New System.Drawing.Point(3, 3)
        Me.GroupBoxDocumentos.Name = "GroupBoxDocumentos"
        Me.GroupBoxDocumentos.Size = New System.Drawing.Size(1015, 485)
        Me.GroupBoxDocumentos.TabIndex = 0
        Me.GroupBoxDocumentos.TabStop = False
        Me.GroupBoxDocumentos.Text = "Información de Documentos"
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 2
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 129.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.Label11, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.txtNumeroFactura, 1, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.Label12, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.dtpFechaFactura, 1, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.Label13, 0, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.txtObservaciones, 1, 2)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(3, 16)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 4
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 87.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(1009, 466)
        Me.TableLayoutPanel3.TabIndex = 0
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label11.Location = New System.Drawing.Point(3, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(123, 26)
        Me.Label11.TabIndex = 0
        Me.Label11.Text = "Número Factura:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtNumeroFactura
        '
        Me.txtNumeroFactura.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtNumeroFactura.Location = New System.Drawing.Point(132, 3)
        Me.txtNumeroFactura.Name = "txtNumeroFactura"
        Me.txtNumeroFactura.Size = New System.Drawing.Size(874, 20)
        Me.txtNumeroFactura.TabIndex = 1
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label12.Location = New System.Drawing.Point(3, 26)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(123, 26)
        Me.Label12.TabIndex = 2
        Me.Label12.Text = "Fecha Factura:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'dtpFechaFactura
        '
        Me.dtpFechaFactura.CustomFormat = "dd/MM/yyyy"
        Me.dtpFechaFactura.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dtpFechaFactura.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpFechaFactura.Location = New System.Drawing.Point(132, 29)
        Me.dtpFechaFactura.Name = "dtpFechaFactura"
        Me.dtpFechaFactura.Size = New System.Drawing.Size(874, 20)
        Me.dtpFechaFactura.TabIndex = 3
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label13.Location = New System.Drawing.Point(3, 52)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(123, 87)
        Me.Label13.TabIndex = 4
        Me.Label13.Text = "Observaciones:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtObservaciones
        '
        Me.txtObservaciones.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtObservaciones.Location = New System.Drawing.Point(132, 55)
        Me.txtObservaciones.Multiline = True
        Me.txtObservaciones.Name = "txtObservaciones"
        Me.txtObservaciones.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtObservaciones.Size = New System.Drawing.Size(874, 81)
        Me.txtObservaciones.TabIndex = 5
        '
        'StatusStrip
        '
        Me.StatusStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblInfoOC, Me.LblPorcentajeRecibido})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 520)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Padding = New System.Windows.Forms.Padding(1, 0, 12, 0)
        Me.StatusStrip.Size = New System.Drawing.Size(1029, 22)
        Me.StatusStrip.TabIndex = 3
        Me.StatusStrip.Text = "StatusStrip"
        '
        'lblInfoOC
        '
        Me.lblInfoOC.Name = "lblInfoOC"
        Me.lblInfoOC.Size = New System.Drawing.Size(79, 17)
        Me.lblInfoOC.Text = "0 recepciones"
        '
        'LblPorcentajeRecibido
        '
        Me.LblPorcentajeRecibido.Name = "LblPorcentajeRecibido"
        Me.LblPorcentajeRecibido.Size = New System.Drawing.Size(72, 17)
        Me.LblPorcentajeRecibido.Text = "0 porcentaje"
        '
        'btnActualizarEstadoOC
        '
        Me.btnActualizarEstadoOC.Name = "btnActualizarEstadoOC"
        Me.btnActualizarEstadoOC.Size = New System.Drawing.Size(121, 36)
        Me.btnActualizarEstadoOC.Text = "🔄 &Actualizar Estado OC"
        '
        'frmEditarRecepcion
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1029, 542)
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.TabControl)
        Me.Controls.Add(Me.ToolStrip)
        Me.Name = "frmEditarRecepcion"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Editar Recepción"
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.TabControl.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.GroupBoxEncabezado.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.PanelDatos.ResumeLayout(False)
        Me.PanelDatos.PerformLayout()
        Me.PanelOC.ResumeLayout(False)
        Me.PanelOC.PerformLayout()
        Me.PanelEstado.ResumeLayout(False)
        Me.PanelEstado.PerformLayout()
        Me.GroupBoxDetalles.ResumeLayout(False)
        CType(Me.dgvDetallesRecepcion, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        Me.GroupBoxDocumentos.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
