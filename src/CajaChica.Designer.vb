Partial Class CajaChica
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CajaChica))
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.btnSave = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnimprimir = New System.Windows.Forms.ToolStripButton()
        Me.btnPrint = New System.Windows.Forms.ToolStripButton()
        Me.btnExcel = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnAsignacion = New System.Windows.Forms.ToolStripButton()
        Me.btnAgregarProveedor = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnPagarDocumento = New System.Windows.Forms.ToolStripButton()
        Me.btnValidarSunat = New System.Windows.Forms.ToolStripButton()
        Me.TabControl = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.dtmoneda = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cbEstado = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LblDevolver = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.LblGasto = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxtEntregado = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LblNumero = New System.Windows.Forms.Label()
        Me.lblDescripcion = New System.Windows.Forms.Label()
        Me.TxtDesde = New System.Windows.Forms.DateTimePicker()
        Me.TxtUsuario = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblFechaLimite = New System.Windows.Forms.Label()
        Me.dtpFechaLimite = New System.Windows.Forms.DateTimePicker()
        Me.lblMontoLimite = New System.Windows.Forms.Label()
        Me.txtMontoLimite = New System.Windows.Forms.TextBox()
        Me.lblIndicadorLimite = New System.Windows.Forms.Label()
        Me.TabPageAsignaciones = New System.Windows.Forms.TabPage()
        Me.DgvAsignaciones = New System.Windows.Forms.DataGridView()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.TxtComent = New System.Windows.Forms.TextBox()
        Me.MGrid = New System.Windows.Forms.DataGridView()
        Me.Sec = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TipoDoc = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.Documento = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Monto = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Proveedor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Descripcion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ToolStrip.SuspendLayout()
        Me.TabControl.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPageAsignaciones.SuspendLayout()
        CType(Me.DgvAsignaciones, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage3.SuspendLayout()
        CType(Me.MGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolStrip
        '
        Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnSave, Me.ToolStripSeparator1, Me.btnimprimir, Me.btnPrint, Me.btnExcel, Me.ToolStripSeparator2, Me.btnAsignacion, Me.btnAgregarProveedor, Me.ToolStripSeparator3, Me.btnPagarDocumento, Me.btnValidarSunat})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(1021, 25)
        Me.ToolStrip.TabIndex = 23
        Me.ToolStrip.Text = "ToolStrip1"
        '
        'btnSave
        '
        Me.btnSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(68, 22)
        Me.btnSave.Text = "💾 Guardar"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'btnimprimir
        '
        Me.btnimprimir.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnimprimir.Enabled = False
        Me.btnimprimir.Name = "btnimprimir"
        Me.btnimprimir.Size = New System.Drawing.Size(88, 22)
        Me.btnimprimir.Text = "📄 PDF"
        '
        'btnPrint
        '
        Me.btnPrint.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnPrint.Enabled = False
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(72, 22)
        Me.btnPrint.Text = "🖨 Imprimir"
        '
        'btnExcel
        '
        Me.btnExcel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnExcel.Enabled = False
        Me.btnExcel.Name = "btnExcel"
        Me.btnExcel.Size = New System.Drawing.Size(72, 22)
        Me.btnExcel.Text = "📗 Excel"
        Me.btnExcel.ToolTipText = "Exportar la liquidación a un archivo Excel (.xlsx)"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'btnAsignacion
        '
        Me.btnAsignacion.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnAsignacion.Name = "btnAsignacion"
        Me.btnAsignacion.Size = New System.Drawing.Size(85, 22)
        Me.btnAsignacion.Text = "➕ Asignación"
        '
        'btnAgregarProveedor
        '
        Me.btnAgregarProveedor.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnAgregarProveedor.Name = "btnAgregarProveedor"
        Me.btnAgregarProveedor.Size = New System.Drawing.Size(125, 22)
        Me.btnAgregarProveedor.Text = "➕ Agregar &Proveedor"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'btnPagarDocumento
        '
        Me.btnPagarDocumento.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnPagarDocumento.Name = "btnPagarDocumento"
        Me.btnPagarDocumento.Size = New System.Drawing.Size(121, 22)
        Me.btnPagarDocumento.Text = "💳 Pagar documento"
        '
        'btnValidarSunat
        '
        Me.btnValidarSunat.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnValidarSunat.Name = "btnValidarSunat"
        Me.btnValidarSunat.Size = New System.Drawing.Size(121, 22)
        Me.btnValidarSunat.Text = "🛡 Validar SUNAT"
        Me.btnValidarSunat.ToolTipText = "Valida los comprobantes electrónicos contra SUNAT (Consulta Integrada) y afina e" &
    "l color de los que no están en SIRE."
        '
        'TabControl
        '
        Me.TabControl.Controls.Add(Me.TabPage1)
        Me.TabControl.Controls.Add(Me.TabPageAsignaciones)
        Me.TabControl.Controls.Add(Me.TabPage3)
        Me.TabControl.Dock = System.Windows.Forms.DockStyle.Top
        Me.TabControl.Location = New System.Drawing.Point(0, 25)
        Me.TabControl.Margin = New System.Windows.Forms.Padding(2)
        Me.TabControl.Name = "TabControl"
        Me.TabControl.SelectedIndex = 0
        Me.TabControl.Size = New System.Drawing.Size(1021, 224)
        Me.TabControl.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.Transparent
        Me.TabPage1.Controls.Add(Me.dtmoneda)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.cbEstado)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.LblDevolver)
        Me.TabPage1.Controls.Add(Me.Label8)
        Me.TabPage1.Controls.Add(Me.LblGasto)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.TxtEntregado)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.LblNumero)
        Me.TabPage1.Controls.Add(Me.lblDescripcion)
        Me.TabPage1.Controls.Add(Me.TxtDesde)
        Me.TabPage1.Controls.Add(Me.TxtUsuario)
        Me.TabPage1.Controls.Add(Me.Label6)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.lblFechaLimite)
        Me.TabPage1.Controls.Add(Me.dtpFechaLimite)
        Me.TabPage1.Controls.Add(Me.lblMontoLimite)
        Me.TabPage1.Controls.Add(Me.txtMontoLimite)
        Me.TabPage1.Controls.Add(Me.lblIndicadorLimite)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Margin = New System.Windows.Forms.Padding(2)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(2)
        Me.TabPage1.Size = New System.Drawing.Size(1013, 198)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Datos del pedido"
        '
        'dtmoneda
        '
        Me.dtmoneda.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.dtmoneda.FormattingEnabled = True
        Me.dtmoneda.Items.AddRange(New Object() {"Generado", "Pendiente", "Finalizado"})
        Me.dtmoneda.Location = New System.Drawing.Point(244, 51)
        Me.dtmoneda.Margin = New System.Windows.Forms.Padding(2)
        Me.dtmoneda.Name = "dtmoneda"
        Me.dtmoneda.Size = New System.Drawing.Size(297, 21)
        Me.dtmoneda.TabIndex = 3
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(152, 54)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(46, 13)
        Me.Label4.TabIndex = 49
        Me.Label4.Text = "Moneda"
        '
        'cbEstado
        '
        Me.cbEstado.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbEstado.FormattingEnabled = True
        Me.cbEstado.Items.AddRange(New Object() {"Borrador", "En Revisión", "Aprobado", "Cerrado"})
        Me.cbEstado.Location = New System.Drawing.Point(641, 51)
        Me.cbEstado.Margin = New System.Windows.Forms.Padding(2)
        Me.cbEstado.Name = "cbEstado"
        Me.cbEstado.Size = New System.Drawing.Size(94, 21)
        Me.cbEstado.TabIndex = 4
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(549, 54)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(40, 13)
        Me.Label2.TabIndex = 47
        Me.Label2.Text = "Estado"
        '
        'LblDevolver
        '
        Me.LblDevolver.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblDevolver.Location = New System.Drawing.Point(641, 7)
        Me.LblDevolver.Name = "LblDevolver"
        Me.LblDevolver.Size = New System.Drawing.Size(92, 19)
        Me.LblDevolver.TabIndex = 5
        Me.LblDevolver.Text = "0.00"
        Me.LblDevolver.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(549, 9)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(90, 13)
        Me.Label8.TabIndex = 46
        Me.Label8.Text = "Monto a devolver"
        '
        'LblGasto
        '
        Me.LblGasto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblGasto.Location = New System.Drawing.Point(449, 6)
        Me.LblGasto.Name = "LblGasto"
        Me.LblGasto.Size = New System.Drawing.Size(92, 19)
        Me.LblGasto.TabIndex = 4
        Me.LblGasto.Text = "0.00"
        Me.LblGasto.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(357, 7)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(78, 13)
        Me.Label5.TabIndex = 44
        Me.Label5.Text = "Monto gastado"
        '
        'TxtEntregado
        '
        Me.TxtEntregado.Location = New System.Drawing.Point(244, 5)
        Me.TxtEntregado.MaxLength = 100
        Me.TxtEntregado.Multiline = True
        Me.TxtEntregado.Name = "TxtEntregado"
        Me.TxtEntregado.Size = New System.Drawing.Size(98, 21)
        Me.TxtEntregado.TabIndex = 1
        Me.TxtEntregado.Text = "0.00"
        Me.TxtEntregado.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(154, COL_DESCRIPCION)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(88, 13)
        Me.Label1.TabIndex = 43
        Me.Label1.Text = "Monto entregado"
        '
        'LblNumero
        '
        Me.LblNumero.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblNumero.Location = New System.Drawing.Point(64, 6)
        Me.LblNumero.Name = "LblNumero"
        Me.LblNumero.Size = New System.Drawing.Size(84, 19)
        Me.LblNumero.TabIndex = 0
        '
        'lblDescripcion
        '
        Me.lblDescripcion.AutoSize = True
        Me.lblDescripcion.Location = New System.Drawing.Point(7, 8)
        Me.lblDescripcion.Name = "lblDescripcion"
        Me.lblDescripcion.Size = New System.Drawing.Size(44, 13)
        Me.lblDescripcion.TabIndex = 0
        Me.lblDescripcion.Text = "Número"
        '
        'TxtDesde
        '
        Me.TxtDesde.Checked = False
        Me.TxtDesde.CustomFormat = "dd/MM/yyyy hh:mm:ss"
        Me.TxtDesde.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.TxtDesde.Location = New System.Drawing.Point(64, 27)
        Me.TxtDesde.Name = "TxtDesde"
        Me.TxtDesde.Size = New System.Drawing.Size(85, 20)
        Me.TxtDesde.TabIndex = 0
        '
        'TxtUsuario
        '
        Me.TxtUsuario.Location = New System.Drawing.Point(244, 28)
        Me.TxtUsuario.MaxLength = 100
        Me.TxtUsuario.Name = "TxtUsuario"
        Me.TxtUsuario.Size = New System.Drawing.Size(489, 20)
        Me.TxtUsuario.TabIndex = 2
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(154, 31)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(65, 13)
        Me.Label6.TabIndex = 13
        Me.Label6.Text = "Entregado a"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 28)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(54, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Generado"
        '
        'lblFechaLimite
        '
        Me.lblFechaLimite.AutoSize = True
        Me.lblFechaLimite.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.lblFechaLimite.Location = New System.Drawing.Point(6, 75)
        Me.lblFechaLimite.Name = "lblFechaLimite"
        Me.lblFechaLimite.Size = New System.Drawing.Size(58, 13)
        Me.lblFechaLimite.TabIndex = 20
        Me.lblFechaLimite.Text = "Fec. límite"
        '
        'dtpFechaLimite
        '
        Me.dtpFechaLimite.Checked = False
        Me.dtpFechaLimite.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFechaLimite.Location = New System.Drawing.Point(64, 73)
        Me.dtpFechaLimite.Name = "dtpFechaLimite"
        Me.dtpFechaLimite.ShowCheckBox = True
        Me.dtpFechaLimite.Size = New System.Drawing.Size(85, 20)
        Me.dtpFechaLimite.TabIndex = COL_DESCRIPCION
        '
        'lblMontoLimite
        '
        Me.lblMontoLimite.AutoSize = True
        Me.lblMontoLimite.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.lblMontoLimite.Location = New System.Drawing.Point(160, 75)
        Me.lblMontoLimite.Name = "lblMontoLimite"
        Me.lblMontoLimite.Size = New System.Drawing.Size(50, 13)
        Me.lblMontoLimite.TabIndex = 21
        Me.lblMontoLimite.Text = "Límite S/"
        '
        'txtMontoLimite
        '
        Me.txtMontoLimite.Location = New System.Drawing.Point(244, 73)
        Me.txtMontoLimite.Name = "txtMontoLimite"
        Me.txtMontoLimite.Size = New System.Drawing.Size(98, 20)
        Me.txtMontoLimite.TabIndex = COL_ACCIONES
        Me.txtMontoLimite.Text = "0.00"
        Me.txtMontoLimite.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblIndicadorLimite
        '
        Me.lblIndicadorLimite.AutoSize = True
        Me.lblIndicadorLimite.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblIndicadorLimite.ForeColor = System.Drawing.Color.Gray
        Me.lblIndicadorLimite.Location = New System.Drawing.Point(350, 75)
        Me.lblIndicadorLimite.Name = "lblIndicadorLimite"
        Me.lblIndicadorLimite.Size = New System.Drawing.Size(117, 13)
        Me.lblIndicadorLimite.TabIndex = 22
        Me.lblIndicadorLimite.Text = "Sin límite establecido"
        '
        'TabPageAsignaciones
        '
        Me.TabPageAsignaciones.Controls.Add(Me.DgvAsignaciones)
        Me.TabPageAsignaciones.Location = New System.Drawing.Point(4, 22)
        Me.TabPageAsignaciones.Margin = New System.Windows.Forms.Padding(2)
        Me.TabPageAsignaciones.Name = "TabPageAsignaciones"
        Me.TabPageAsignaciones.Padding = New System.Windows.Forms.Padding(2)
        Me.TabPageAsignaciones.Size = New System.Drawing.Size(1013, 198)
        Me.TabPageAsignaciones.TabIndex = 2
        Me.TabPageAsignaciones.Text = "Asignaciones"
        Me.TabPageAsignaciones.UseVisualStyleBackColor = True
        '
        'DgvAsignaciones
        '
        Me.DgvAsignaciones.BackgroundColor = System.Drawing.Color.White
        Me.DgvAsignaciones.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DgvAsignaciones.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvAsignaciones.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DgvAsignaciones.Location = New System.Drawing.Point(2, 2)
        Me.DgvAsignaciones.Name = "DgvAsignaciones"
        Me.DgvAsignaciones.Size = New System.Drawing.Size(1009, 194)
        Me.DgvAsignaciones.TabIndex = 0
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.TxtComent)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Margin = New System.Windows.Forms.Padding(2)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(2)
        Me.TabPage3.Size = New System.Drawing.Size(758, 100)
        Me.TabPage3.TabIndex = 3
        Me.TabPage3.Text = "Comentarios"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'TxtComent
        '
        Me.TxtComent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtComent.Location = New System.Drawing.Point(2, 2)
        Me.TxtComent.Multiline = True
        Me.TxtComent.Name = "TxtComent"
        Me.TxtComent.Size = New System.Drawing.Size(754, 96)
        Me.TxtComent.TabIndex = 1
        '
        'MGrid
        '
        Me.MGrid.BackgroundColor = System.Drawing.Color.Gainsboro
        Me.MGrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.MGrid.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText
        Me.MGrid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        Me.MGrid.ColumnHeadersHeight = 40
        Me.MGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.MGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Sec, Me.TipoDoc, Me.Documento, Me.Monto, Me.Proveedor, Me.Descripcion})
        Me.MGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystroke
        Me.MGrid.Location = New System.Drawing.Point(0, 249)
        Me.MGrid.Margin = New System.Windows.Forms.Padding(2)
        Me.MGrid.Name = "MGrid"
        Me.MGrid.RowTemplate.Height = 24
        Me.MGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.MGrid.Size = New System.Drawing.Size(1021, 344)
        Me.MGrid.TabIndex = 26
        '
        'Sec
        '
        Me.Sec.HeaderText = "Sec"
        Me.Sec.Name = "Sec"
        Me.Sec.ReadOnly = True
        '
        'TipoDoc
        '
        Me.TipoDoc.FillWeight = 200.0!
        Me.TipoDoc.HeaderText = "Tipo"
        Me.TipoDoc.Name = "TipoDoc"
        Me.TipoDoc.Width = 200
        '
        'Documento
        '
        Me.Documento.HeaderText = "Documento"
        Me.Documento.Name = "Documento"
        '
        'Monto
        '
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle1.Format = "###,##0.00"
        Me.Monto.DefaultCellStyle = DataGridViewCellStyle1
        Me.Monto.HeaderText = "Monto"
        Me.Monto.Name = "Monto"
        '
        'Proveedor
        '
        Me.Proveedor.FillWeight = 230.0!
        Me.Proveedor.HeaderText = "Proveedor"
        Me.Proveedor.Name = "Proveedor"
        Me.Proveedor.Width = 230
        '
        'Descripcion
        '
        Me.Descripcion.FillWeight = 230.0!
        Me.Descripcion.HeaderText = "Descripcion"
        Me.Descripcion.Name = "Descripcion"
        Me.Descripcion.Width = 230
        '
        'CajaChica
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1021, 593)
        Me.Controls.Add(Me.MGrid)
        Me.Controls.Add(Me.TabControl)
        Me.Controls.Add(Me.ToolStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "CajaChica"
        Me.Text = "Liquidación de caja chica"
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.TabControl.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPageAsignaciones.ResumeLayout(False)
        CType(Me.DgvAsignaciones, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        CType(Me.MGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ToolStrip As ToolStrip
    Friend WithEvents btnimprimir As ToolStripButton
    Friend WithEvents btnAsignacion As ToolStripButton
    Friend WithEvents TabControl As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents LblNumero As Label
    Friend WithEvents lblDescripcion As Label
    Friend WithEvents TxtDesde As DateTimePicker
    Friend WithEvents TxtUsuario As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents TabPage3 As TabPage
    Friend WithEvents TxtComent As TextBox
    Friend WithEvents TabPageAsignaciones As TabPage
    Friend WithEvents DgvAsignaciones As DataGridView
    Friend WithEvents LblDevolver As Label
End Class
