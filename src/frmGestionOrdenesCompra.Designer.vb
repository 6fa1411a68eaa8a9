<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGestionOrdenesCompra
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
        Me.components = New System.ComponentModel.Container()
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.btnSearch = New System.Windows.Forms.ToolStripButton()
        Me.btnClearfilter = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnNuevaOC = New System.Windows.Forms.ToolStripButton()
        Me.btnEditarOC = New System.Windows.Forms.ToolStripButton()
        Me.btnEliminarOC = New System.Windows.Forms.ToolStripButton()
        Me.btnCancelarOC = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnEnviarAprobacion = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnRecepcionar = New System.Windows.Forms.ToolStripButton()
        Me.btnAdjuntar = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnImprimirOC = New System.Windows.Forms.ToolStripButton()
        Me.btnExportar = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnCerrar = New System.Windows.Forms.ToolStripButton()
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.lblEstado = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblTotalRegistros = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SplitContainer = New System.Windows.Forms.SplitContainer()
        Me.GroupBoxFiltros = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanelFiltros = New System.Windows.Forms.TableLayoutPanel()
        Me.cboFiltroEstado = New System.Windows.Forms.ComboBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.cboFiltroProveedor = New System.Windows.Forms.ComboBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.cboFiltroTipoCompra = New System.Windows.Forms.ComboBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.dtpFiltroFechaDesde = New System.Windows.Forms.DateTimePicker()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.dtpFiltroFechaHasta = New System.Windows.Forms.DateTimePicker()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.GroupBoxListado = New System.Windows.Forms.GroupBox()
        Me.dgvOrdenesCompra = New SourceGrid.Grid()
        Me.ContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.EditarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EliminarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AprobarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.VerDetalleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolStrip.SuspendLayout()
        Me.StatusStrip.SuspendLayout()
        CType(Me.SplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer.Panel1.SuspendLayout()
        Me.SplitContainer.Panel2.SuspendLayout()
        Me.SplitContainer.SuspendLayout()
        Me.GroupBoxFiltros.SuspendLayout()
        Me.TableLayoutPanelFiltros.SuspendLayout()
        Me.GroupBoxListado.SuspendLayout()
        Me.ContextMenuStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip
        '
        Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnSearch, Me.btnClearfilter, Me.ToolStripSeparator5, Me.btnNuevaOC, Me.btnEditarOC, Me.btnEliminarOC, Me.btnCancelarOC, Me.ToolStripSeparator1, Me.btnEnviarAprobacion, Me.ToolStripSeparator4, Me.btnRecepcionar, Me.btnAdjuntar, Me.ToolStripSeparator2, Me.btnImprimirOC, Me.btnExportar, Me.ToolStripSeparator3, Me.btnCerrar})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(936, 25)
        Me.ToolStrip.TabIndex = 0
        Me.ToolStrip.Text = "ToolStrip"
        '
        'btnSearch
        '
        Me.btnSearch.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(61, 22)
        Me.btnSearch.Text = "🔍 &Buscar"
        Me.btnSearch.ToolTipText = "Buscar"
        '
        'btnClearfilter
        '
        Me.btnClearfilter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnClearfilter.Name = "btnClearfilter"
        Me.btnClearfilter.Size = New System.Drawing.Size(66, 22)
        Me.btnClearfilter.Text = "🧹 &Limpiar"
        Me.btnClearfilter.ToolTipText = "Limpiar filtros"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 25)
        '
        'btnNuevaOC
        '
        Me.btnNuevaOC.Name = "btnNuevaOC"
        Me.btnNuevaOC.Size = New System.Drawing.Size(55, 22)
        Me.btnNuevaOC.Text = "➕ &Nueva"
        Me.btnNuevaOC.ToolTipText = "Crear nueva orden de compra"
        '
        'btnEditarOC
        '
        Me.btnEditarOC.Name = "btnEditarOC"
        Me.btnEditarOC.Size = New System.Drawing.Size(56, 22)
        Me.btnEditarOC.Text = "✏ &Editar"
        Me.btnEditarOC.ToolTipText = "Editar orden de compra seleccionada"
        '
        'btnCancelarOC
        '
        Me.btnCancelarOC.Name = "btnCancelarOC"
        Me.btnCancelarOC.Size = New System.Drawing.Size(75, 22)
        Me.btnCancelarOC.Text = "⊘ &Cancelar"
        Me.btnCancelarOC.ToolTipText = "Cancelar la orden: da de baja sus recepciones y extorna el stock"
        '
        'btnEliminarOC
        '
        Me.btnEliminarOC.Name = "btnEliminarOC"
        Me.btnEliminarOC.Size = New System.Drawing.Size(69, 22)
        Me.btnEliminarOC.Text = "🗑️ &Eliminar"
        Me.btnEliminarOC.ToolTipText = "Eliminar orden de compra seleccionada"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'btnEnviarAprobacion
        '
        Me.btnEnviarAprobacion.Name = "btnEnviarAprobacion"
        Me.btnEnviarAprobacion.Size = New System.Drawing.Size(88, 22)
        Me.btnEnviarAprobacion.Text = "📤 Aprobación"
        Me.btnEnviarAprobacion.ToolTipText = "Solicitar aprobación"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'btnRecepcionar
        '
        Me.btnRecepcionar.Name = "btnRecepcionar"
        Me.btnRecepcionar.Size = New System.Drawing.Size(68, 22)
        Me.btnRecepcionar.Text = "📦 Recepcionar"
        Me.btnRecepcionar.ToolTipText = "Registrar recepción de mercancía"
        '
        'btnAdjuntar
        '
        Me.btnAdjuntar.Name = "btnAdjuntar"
        Me.btnAdjuntar.Size = New System.Drawing.Size(72, 22)
        Me.btnAdjuntar.Text = "📎 Ad&juntar"
        Me.btnAdjuntar.ToolTipText = "Adjuntar documentos del proveedor a esta orden"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'btnImprimirOC
        '
        Me.btnImprimirOC.Name = "btnImprimirOC"
        Me.btnImprimirOC.Size = New System.Drawing.Size(72, 22)
        Me.btnImprimirOC.Text = "📄 &PDF"
        Me.btnImprimirOC.ToolTipText = "Ver / imprimir PDF de la orden de compra"
        '
        'btnExportar
        '
        Me.btnExportar.Name = "btnExportar"
        Me.btnExportar.Size = New System.Drawing.Size(69, 22)
        Me.btnExportar.Text = "📤 E&xportar"
        Me.btnExportar.ToolTipText = "Exportar listado a Excel"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'btnCerrar
        '
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(58, 22)
        Me.btnCerrar.Text = "🚪 &Cerrar"
        Me.btnCerrar.ToolTipText = "Cerrar ventana"
        '
        'StatusStrip
        '
        Me.StatusStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblEstado, Me.lblTotalRegistros})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 561)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Padding = New System.Windows.Forms.Padding(1, 0, 12, 0)
        Me.StatusStrip.Size = New System.Drawing.Size(936, 24)
        Me.StatusStrip.TabIndex = 1
        Me.StatusStrip.Text = "StatusStrip"
        '
        'lblEstado
        '
        Me.lblEstado.Name = "lblEstado"
        Me.lblEstado.Size = New System.Drawing.Size(858, 19)
        Me.lblEstado.Spring = True
        Me.lblEstado.Text = "Listo"
        Me.lblEstado.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTotalRegistros
        '
        Me.lblTotalRegistros.BorderSides = CType((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.lblTotalRegistros.Name = "lblTotalRegistros"
        Me.lblTotalRegistros.Size = New System.Drawing.Size(65, 19)
        Me.lblTotalRegistros.Text = "0 registros"
        '
        'SplitContainer
        '
        Me.SplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer.Location = New System.Drawing.Point(0, 25)
        Me.SplitContainer.Name = "SplitContainer"
        Me.SplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer.Panel1
        '
        Me.SplitContainer.Panel1.Controls.Add(Me.GroupBoxFiltros)
        Me.SplitContainer.Panel1MinSize = 69
        '
        'SplitContainer.Panel2
        '
        Me.SplitContainer.Panel2.Controls.Add(Me.GroupBoxListado)
        Me.SplitContainer.Panel2MinSize = 120
        Me.SplitContainer.Size = New System.Drawing.Size(936, 536)
        Me.SplitContainer.SplitterDistance = 80
        Me.SplitContainer.SplitterWidth = 3
        Me.SplitContainer.TabIndex = 2
        '
        'GroupBoxFiltros
        '
        Me.GroupBoxFiltros.Controls.Add(Me.TableLayoutPanelFiltros)
        Me.GroupBoxFiltros.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBoxFiltros.Location = New System.Drawing.Point(0, 0)
        Me.GroupBoxFiltros.Name = "GroupBoxFiltros"
        Me.GroupBoxFiltros.Size = New System.Drawing.Size(936, 69)
        Me.GroupBoxFiltros.TabIndex = 0
        Me.GroupBoxFiltros.TabStop = False
        Me.GroupBoxFiltros.Text = "Filtros de Búsqueda"
        '
        'TableLayoutPanelFiltros
        '
        Me.TableLayoutPanelFiltros.ColumnCount = 7
        Me.TableLayoutPanelFiltros.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.TableLayoutPanelFiltros.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 180.0!))
        Me.TableLayoutPanelFiltros.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.TableLayoutPanelFiltros.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 180.0!))
        Me.TableLayoutPanelFiltros.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.TableLayoutPanelFiltros.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 180.0!))
        Me.TableLayoutPanelFiltros.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelFiltros.Controls.Add(Me.cboFiltroEstado, 1, 0)
        Me.TableLayoutPanelFiltros.Controls.Add(Me.Label20, 2, 0)
        Me.TableLayoutPanelFiltros.Controls.Add(Me.cboFiltroProveedor, 3, 0)
        Me.TableLayoutPanelFiltros.Controls.Add(Me.Label22, 4, 0)
        Me.TableLayoutPanelFiltros.Controls.Add(Me.cboFiltroTipoCompra, 5, 0)
        Me.TableLayoutPanelFiltros.Controls.Add(Me.Label23, 0, 1)
        Me.TableLayoutPanelFiltros.Controls.Add(Me.dtpFiltroFechaDesde, 1, 1)
        Me.TableLayoutPanelFiltros.Controls.Add(Me.Label24, 2, 1)
        Me.TableLayoutPanelFiltros.Controls.Add(Me.dtpFiltroFechaHasta, 3, 1)
        Me.TableLayoutPanelFiltros.Controls.Add(Me.Label19, 0, 0)
        Me.TableLayoutPanelFiltros.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelFiltros.Location = New System.Drawing.Point(3, 16)
        Me.TableLayoutPanelFiltros.Name = "TableLayoutPanelFiltros"
        Me.TableLayoutPanelFiltros.RowCount = 2
        Me.TableLayoutPanelFiltros.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.TableLayoutPanelFiltros.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.TableLayoutPanelFiltros.Size = New System.Drawing.Size(930, 58)
        Me.TableLayoutPanelFiltros.TabIndex = 0
        '
        'cboFiltroEstado
        '
        Me.cboFiltroEstado.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboFiltroEstado.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFiltroEstado.FormattingEnabled = True
        Me.cboFiltroEstado.Location = New System.Drawing.Point(89, 3)
        Me.cboFiltroEstado.Name = "cboFiltroEstado"
        Me.cboFiltroEstado.Size = New System.Drawing.Size(161, 21)
        Me.cboFiltroEstado.TabIndex = 1
        '
        'Label20
        '
        Me.Label20.AutoSize = False
        Me.Label20.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label20.Name = "Label20"
        Me.Label20.TabIndex = 2
        Me.Label20.Text = "Proveedor:"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboFiltroProveedor
        '
        Me.cboFiltroProveedor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboFiltroProveedor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
        Me.cboFiltroProveedor.AutoCompleteMode = AutoCompleteMode.SuggestAppend
        Me.cboFiltroProveedor.AutoCompleteSource = AutoCompleteSource.ListItems
        Me.cboFiltroProveedor.FormattingEnabled = True
        Me.cboFiltroProveedor.Location = New System.Drawing.Point(337, 3)
        Me.cboFiltroProveedor.Name = "cboFiltroProveedor"
        Me.cboFiltroProveedor.Size = New System.Drawing.Size(161, 21)
        Me.cboFiltroProveedor.TabIndex = 3
        '
        'Label22
        '
        Me.Label22.AutoSize = False
        Me.Label22.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label22.Name = "Label22"
        Me.Label22.TabIndex = 4
        Me.Label22.Text = "Tipo Compra:"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboFiltroTipoCompra
        '
        Me.cboFiltroTipoCompra.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cboFiltroTipoCompra.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFiltroTipoCompra.FormattingEnabled = True
        Me.cboFiltroTipoCompra.Location = New System.Drawing.Point(592, 3)
        Me.cboFiltroTipoCompra.Name = "cboFiltroTipoCompra"
        Me.cboFiltroTipoCompra.Size = New System.Drawing.Size(161, 21)
        Me.cboFiltroTipoCompra.TabIndex = 5
        '
        'Label23
        '
        Me.Label23.AutoSize = False
        Me.Label23.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label23.Name = "Label23"
        Me.Label23.TabIndex = 6
        Me.Label23.Text = "Fecha Desde:"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'dtpFiltroFechaDesde
        '
        Me.dtpFiltroFechaDesde.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dtpFiltroFechaDesde.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFiltroFechaDesde.Location = New System.Drawing.Point(89, 25)
        Me.dtpFiltroFechaDesde.Name = "dtpFiltroFechaDesde"
        Me.dtpFiltroFechaDesde.Size = New System.Drawing.Size(161, 20)
        Me.dtpFiltroFechaDesde.TabIndex = 7
        '
        'Label24
        '
        Me.Label24.AutoSize = False
        Me.Label24.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label24.Name = "Label24"
        Me.Label24.TabIndex = 8
        Me.Label24.Text = "Fecha Hasta:"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'dtpFiltroFechaHasta
        '
        Me.dtpFiltroFechaHasta.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dtpFiltroFechaHasta.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFiltroFechaHasta.Location = New System.Drawing.Point(337, 25)
        Me.dtpFiltroFechaHasta.Name = "dtpFiltroFechaHasta"
        Me.dtpFiltroFechaHasta.Size = New System.Drawing.Size(161, 20)
        Me.dtpFiltroFechaHasta.TabIndex = 9
        '
        'Label19
        '
        Me.Label19.AutoSize = False
        Me.Label19.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label19.Name = "Label19"
        Me.Label19.TabIndex = 0
        Me.Label19.Text = "Estado:"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GroupBoxListado
        '
        Me.GroupBoxListado.Controls.Add(Me.dgvOrdenesCompra)
        Me.GroupBoxListado.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBoxListado.Location = New System.Drawing.Point(0, 0)
        Me.GroupBoxListado.Name = "GroupBoxListado"
        Me.GroupBoxListado.Size = New System.Drawing.Size(936, 464)
        Me.GroupBoxListado.TabIndex = 0
        Me.GroupBoxListado.TabStop = False
        Me.GroupBoxListado.Text = "Listado de Órdenes de Compra"
        '
        'dgvOrdenesCompra
        '
        Me.dgvOrdenesCompra.ContextMenuStrip = Me.ContextMenuStrip
        Me.dgvOrdenesCompra.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvOrdenesCompra.EnableSort = True
        Me.dgvOrdenesCompra.Location = New System.Drawing.Point(3, 16)
        Me.dgvOrdenesCompra.Name = "dgvOrdenesCompra"
        Me.dgvOrdenesCompra.OptimizeMode = SourceGrid.CellOptimizeMode.ForRows
        Me.dgvOrdenesCompra.SelectionMode = SourceGrid.GridSelectionMode.Row
        Me.dgvOrdenesCompra.Size = New System.Drawing.Size(930, 445)
        Me.dgvOrdenesCompra.TabIndex = 0
        Me.dgvOrdenesCompra.TabStop = True
        Me.dgvOrdenesCompra.ToolTipText = ""
        '
        'ContextMenuStrip
        '
        Me.ContextMenuStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EditarToolStripMenuItem, Me.EliminarToolStripMenuItem, Me.AprobarToolStripMenuItem, Me.VerDetalleToolStripMenuItem})
        Me.ContextMenuStrip.Name = "ContextMenuStrip"
        Me.ContextMenuStrip.Size = New System.Drawing.Size(130, 92)
        '
        'EditarToolStripMenuItem
        '
        Me.EditarToolStripMenuItem.Name = "EditarToolStripMenuItem"
        Me.EditarToolStripMenuItem.Size = New System.Drawing.Size(129, 22)
        Me.EditarToolStripMenuItem.Text = "Editar"
        '
        'EliminarToolStripMenuItem
        '
        Me.EliminarToolStripMenuItem.Name = "EliminarToolStripMenuItem"
        Me.EliminarToolStripMenuItem.Size = New System.Drawing.Size(129, 22)
        Me.EliminarToolStripMenuItem.Text = "Eliminar"
        '
        'AprobarToolStripMenuItem
        '
        Me.AprobarToolStripMenuItem.Name = "AprobarToolStripMenuItem"
        Me.AprobarToolStripMenuItem.Size = New System.Drawing.Size(129, 22)
        Me.AprobarToolStripMenuItem.Text = "Aprobar"
        '
        'VerDetalleToolStripMenuItem
        '
        Me.VerDetalleToolStripMenuItem.Name = "VerDetalleToolStripMenuItem"
        Me.VerDetalleToolStripMenuItem.Size = New System.Drawing.Size(129, 22)
        Me.VerDetalleToolStripMenuItem.Text = "Ver Detalle"
        '
        'frmGestionOrdenesCompra
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(936, 585)
        Me.Controls.Add(Me.SplitContainer)
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.ToolStrip)
        Me.Name = "frmGestionOrdenesCompra"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Gestión de Órdenes de Compra"
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.SplitContainer.Panel1.ResumeLayout(False)
        Me.SplitContainer.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer.ResumeLayout(False)
        Me.GroupBoxFiltros.ResumeLayout(False)
        Me.TableLayoutPanelFiltros.ResumeLayout(False)
        Me.TableLayoutPanelFiltros.PerformLayout()
        Me.GroupBoxListado.ResumeLayout(False)
        Me.ContextMenuStrip.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents btnNuevaOC As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnEditarOC As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnEliminarOC As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnCancelarOC As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnRecepcionar As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnImprimirOC As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnExportar As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnCerrar As System.Windows.Forms.ToolStripButton
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents lblEstado As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblTotalRegistros As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents SplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents GroupBoxFiltros As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanelFiltros As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents cboFiltroEstado As System.Windows.Forms.ComboBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents cboFiltroProveedor As System.Windows.Forms.ComboBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents cboFiltroTipoCompra As System.Windows.Forms.ComboBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents dtpFiltroFechaDesde As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents dtpFiltroFechaHasta As System.Windows.Forms.DateTimePicker
    Friend WithEvents GroupBoxListado As System.Windows.Forms.GroupBox
    Friend WithEvents dgvOrdenesCompra As SourceGrid.Grid
    Friend WithEvents ContextMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents EditarToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EliminarToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AprobarToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VerDetalleToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents btnEnviarAprobacion As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnSearch As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnClearfilter As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnAdjuntar As System.Windows.Forms.ToolStripButton
End Class
