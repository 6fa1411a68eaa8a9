<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmConfigurarAprobaciones
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim FormatStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim FormatStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim FormatStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.tsAcciones = New System.Windows.Forms.ToolStrip()
        Me.tsNueva = New System.Windows.Forms.ToolStripButton()
        Me.tsSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsEditar = New System.Windows.Forms.ToolStripButton()
        Me.tsSep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsEliminar = New System.Windows.Forms.ToolStripButton()
        Me.tsSep3 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsRefrescar = New System.Windows.Forms.ToolStripButton()
        Me.tsSep4 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsDuplicar = New System.Windows.Forms.ToolStripButton()
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.btnEliminar = New System.Windows.Forms.Button()
        Me.btnEditar = New System.Windows.Forms.Button()
        Me.btnNuevaConfig = New System.Windows.Forms.Button()
        Me.lblTitulo = New System.Windows.Forms.Label()
        Me.dgvConfiguraciones = New System.Windows.Forms.DataGridView()
        Me.pnlFiltros = New System.Windows.Forms.Panel()
        Me.cmbFiltroTipo = New System.Windows.Forms.ComboBox()
        Me.lblFiltro = New System.Windows.Forms.Label()
        Me.colActivo = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colTipoCompra = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colNivel = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMontoMinimo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMontoMaximo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRolAprobador = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUsuarioAsignado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCreadoPor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFechaCreacion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colIdConfig = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tsAcciones.SuspendLayout()
        Me.pnlTop.SuspendLayout()
        CType(Me.dgvConfiguraciones, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFiltros.SuspendLayout()
        Me.SuspendLayout()
        'tsAcciones
        '
        Me.tsAcciones.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsAcciones.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.tsAcciones.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsNueva, Me.tsSep1, Me.tsEditar, Me.tsSep2, Me.tsEliminar, Me.tsSep3, Me.tsDuplicar, Me.tsSep4, Me.tsRefrescar})
        Me.tsAcciones.Location = New System.Drawing.Point(0, 0)
        Me.tsAcciones.Name = "tsAcciones"
        Me.tsAcciones.Size = New System.Drawing.Size(1100, 27)
        '
        'tsNueva
        '
        Me.tsNueva.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsNueva.Name = "tsNueva"
        Me.tsNueva.Size = New System.Drawing.Size(120, 24)
        Me.tsNueva.Text = "+ Nueva configuración"
        '
        'tsSep1
        '
        Me.tsSep1.Name = "tsSep1"
        Me.tsSep1.Size = New System.Drawing.Size(6, 27)
        '
        'tsEditar
        '
        Me.tsEditar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsEditar.Name = "tsEditar"
        Me.tsEditar.Size = New System.Drawing.Size(70, 24)
        Me.tsEditar.Text = "✎ Editar"
        '
        'tsSep2
        '
        Me.tsSep2.Name = "tsSep2"
        Me.tsSep2.Size = New System.Drawing.Size(6, 27)
        '
        'tsEliminar
        '
        Me.tsEliminar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsEliminar.Name = "tsEliminar"
        Me.tsEliminar.Size = New System.Drawing.Size(80, 24)
        Me.tsEliminar.Text = "🗑 Eliminar"
        '
        'tsSep3
        '
        Me.tsSep3.Name = "tsSep3"
        Me.tsSep3.Size = New System.Drawing.Size(6, 27)
        '
        'tsRefrescar
        '
        Me.tsRefrescar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsRefrescar.Name = "tsRefrescar"
        Me.tsRefrescar.Size = New System.Drawing.Size(75, 24)
        Me.tsRefrescar.Text = "⟳ Refrescar"
        '
        'tsSep4
        '
        Me.tsSep4.Name = "tsSep4"
        '
        'tsDuplicar
        '
        Me.tsDuplicar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsDuplicar.Name = "tsDuplicar"
        Me.tsDuplicar.Size = New System.Drawing.Size(130, 24)
        Me.tsDuplicar.Text = "⧉ Duplicar para otro usuario"
        Me.tsDuplicar.Enabled = False
        '
        'pnlTop
        '
        Me.pnlTop.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.pnlTop.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.pnlTop.Controls.Add(Me.btnEliminar)
        Me.pnlTop.Controls.Add(Me.btnEditar)
        Me.pnlTop.Controls.Add(Me.btnNuevaConfig)
        Me.pnlTop.Controls.Add(Me.lblTitulo)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTop.Location = New System.Drawing.Point(0, 27)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Padding = New System.Windows.Forms.Padding(16, 8, 16, 8)
        Me.pnlTop.Size = New System.Drawing.Size(1100, 42)
        Me.pnlTop.TabIndex = 0
        '
        'btnNuevaConfig
        '
        Me.btnNuevaConfig.Visible = False
        '
        'btnEditar
        '
        Me.btnEditar.Visible = False
        '
        'btnEliminar
        '
        Me.btnEliminar.Visible = False
        Me.btnEliminar.BackColor = System.Drawing.Color.FromArgb(CType(CType(231, Byte), Integer), CType(CType(76, Byte), Integer), CType(CType(60, Byte), Integer))
        Me.btnEliminar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnEliminar.ForeColor = System.Drawing.Color.White
        Me.btnEliminar.Location = New System.Drawing.Point(320, 55)
        Me.btnEliminar.Name = "btnEliminar"
        Me.btnEliminar.Size = New System.Drawing.Size(100, 35)
        Me.btnEliminar.TabIndex = 3
        Me.btnEliminar.Text = "🗑️ Eliminar"
        Me.btnEliminar.UseVisualStyleBackColor = False
        '
        'btnEditar
        '
        Me.btnEditar.Location = New System.Drawing.Point(210, 55)
        Me.btnEditar.Name = "btnEditar"
        Me.btnEditar.Size = New System.Drawing.Size(100, 35)
        Me.btnEditar.TabIndex = 2
        Me.btnEditar.Text = "✏️ Editar"
        Me.btnEditar.UseVisualStyleBackColor = True
        '
        'btnNuevaConfig
        '
        Me.btnNuevaConfig.BackColor = System.Drawing.Color.FromArgb(CType(CType(52, Byte), Integer), CType(CType(152, Byte), Integer), CType(CType(219, Byte), Integer))
        Me.btnNuevaConfig.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnNuevaConfig.ForeColor = System.Drawing.Color.White
        Me.btnNuevaConfig.Location = New System.Drawing.Point(20, 55)
        Me.btnNuevaConfig.Name = "btnNuevaConfig"
        Me.btnNuevaConfig.Size = New System.Drawing.Size(180, 35)
        Me.btnNuevaConfig.TabIndex = 1
        Me.btnNuevaConfig.Text = "+ Nueva Configuración"
        Me.btnNuevaConfig.UseVisualStyleBackColor = False
        '
        'lblTitulo
        '
        Me.lblTitulo.AutoSize = True
        Me.lblTitulo.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitulo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(77, Byte), Integer), CType(CType(152, Byte), Integer))
        Me.lblTitulo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitulo.AutoSize = False
        Me.lblTitulo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblTitulo.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitulo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(12, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(124, Byte), Integer))
        Me.lblTitulo.Name = "lblTitulo"
        Me.lblTitulo.TabIndex = 0
        Me.lblTitulo.Text = "Configuración de Flujos de Aprobación"
        '
        'dgvConfiguraciones
        '
        Me.dgvConfiguraciones.AllowUserToAddRows = False
        Me.dgvConfiguraciones.AllowUserToDeleteRows = False
        Me.dgvConfiguraciones.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvConfiguraciones.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvConfiguraciones.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colActivo, Me.colTipoCompra, Me.colNivel, Me.colMontoMinimo, Me.colMontoMaximo, Me.colRolAprobador, Me.colUsuarioAsignado, Me.colCreadoPor, Me.colFechaCreacion, Me.colIdConfig})
        Me.dgvConfiguraciones.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvConfiguraciones.Location = New System.Drawing.Point(0, 69)
        Me.dgvConfiguraciones.MultiSelect = False
        Me.dgvConfiguraciones.Name = "dgvConfiguraciones"
        Me.dgvConfiguraciones.ReadOnly = True
        Me.dgvConfiguraciones.RowHeadersVisible = False
        Me.dgvConfiguraciones.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvConfiguraciones.Size = New System.Drawing.Size(1100, 490)
        Me.dgvConfiguraciones.TabIndex = 1
        '
        'pnlFiltros
        '
        Me.pnlFiltros.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.pnlFiltros.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.pnlFiltros.Padding = New System.Windows.Forms.Padding(16, 8, 16, 8)
        Me.pnlFiltros.Controls.Add(Me.cmbFiltroTipo)
        Me.pnlFiltros.Controls.Add(Me.lblFiltro)
        Me.pnlFiltros.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlFiltros.Location = New System.Drawing.Point(0, 590)
        Me.pnlFiltros.Name = "pnlFiltros"
        Me.pnlFiltros.Size = New System.Drawing.Size(1100, 60)
        Me.pnlFiltros.TabIndex = 2
        '
        'cmbFiltroTipo
        '
        Me.cmbFiltroTipo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFiltroTipo.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbFiltroTipo.FormattingEnabled = True
        Me.cmbFiltroTipo.Items.AddRange(New Object() {"Todos", "BIENES", "SERVICIOS", "OBRAS", "SUMINISTROS"})
        Me.cmbFiltroTipo.Location = New System.Drawing.Point(120, 17)
        Me.cmbFiltroTipo.Name = "cmbFiltroTipo"
        Me.cmbFiltroTipo.Size = New System.Drawing.Size(200, 25)
        Me.cmbFiltroTipo.TabIndex = 1
        '
        'lblFiltro
        '
        Me.lblFiltro.AutoSize = True
        Me.lblFiltro.Location = New System.Drawing.Point(20, 20)
        Me.lblFiltro.Name = "lblFiltro"
        Me.lblFiltro.Size = New System.Drawing.Size(94, 17)
        Me.lblFiltro.TabIndex = 0
        Me.lblFiltro.Text = "Filtrar por tipo:"
        '
        'colActivo
        '
        Me.colActivo.HeaderText = "Activo"
        Me.colActivo.Name = "colActivo"
        Me.colActivo.DataPropertyName = "activo"
        Me.colActivo.ReadOnly = True
        '
        'colTipoCompra
        '
        Me.colTipoCompra.HeaderText = "Tipo Compra"
        Me.colTipoCompra.Name = "colTipoCompra"
        Me.colTipoCompra.DataPropertyName = "tipo_compra"
        Me.colTipoCompra.ReadOnly = True
        '
        'colNivel
        '
        Me.colNivel.HeaderText = "Nivel"
        Me.colNivel.Name = "colNivel"
        Me.colNivel.DataPropertyName = "nivel_aprobacion"
        Me.colNivel.ReadOnly = True
        '
        'colMontoMinimo
        '
        FormatStyle8.Format = "C2"
        FormatStyle8.NullValue = Nothing
        Me.colMontoMinimo.DefaultCellStyle = FormatStyle8
        Me.colMontoMinimo.HeaderText = "Monto Mínimo"
        Me.colMontoMinimo.Name = "colMontoMinimo"
        Me.colMontoMinimo.DataPropertyName = "monto_minimo"
        Me.colMontoMinimo.ReadOnly = True
        '
        'colMontoMaximo
        '
        FormatStyle9.Format = "C2"
        FormatStyle9.NullValue = Nothing
        Me.colMontoMaximo.DefaultCellStyle = FormatStyle9
        Me.colMontoMaximo.HeaderText = "Monto Máximo"
        Me.colMontoMaximo.Name = "colMontoMaximo"
        Me.colMontoMaximo.DataPropertyName = "monto_maximo"
        Me.colMontoMaximo.ReadOnly = True
        '
        'colRolAprobador
        '
        Me.colRolAprobador.HeaderText = "Rol Aprobador"
        Me.colRolAprobador.Name = "colRolAprobador"
        Me.colRolAprobador.DataPropertyName = "rol_aprobador"
        Me.colRolAprobador.ReadOnly = True
        '
        'colUsuarioAsignado
        '
        Me.colUsuarioAsignado.HeaderText = "Usuario Asignado"
        Me.colUsuarioAsignado.Name = "colUsuarioAsignado"
        Me.colUsuarioAsignado.DataPropertyName = "usuario_aprobador"
        Me.colUsuarioAsignado.ReadOnly = True
        '
        'colCreadoPor
        '
        Me.colCreadoPor.HeaderText = "Creado Por"
        Me.colCreadoPor.Name = "colCreadoPor"
        Me.colCreadoPor.DataPropertyName = "usuario_creacion"
        Me.colCreadoPor.ReadOnly = True
        '
        'colFechaCreacion
        '
        FormatStyle10.Format = "dd/MM/yyyy"
        Me.colFechaCreacion.DefaultCellStyle = FormatStyle10
        Me.colFechaCreacion.HeaderText = "Fecha Creación"
        Me.colFechaCreacion.Name = "colFechaCreacion"
        Me.colFechaCreacion.DataPropertyName = "fecha_creacion"
        Me.colFechaCreacion.ReadOnly = True
        '
        'colIdConfig
        '
        Me.colIdConfig.HeaderText = "ID"
        Me.colIdConfig.Name = "colIdConfig"
        Me.colIdConfig.DataPropertyName = "id_configuracion"
        Me.colIdConfig.ReadOnly = True
        Me.colIdConfig.Visible = False
        '
        'frmConfigurarAprobaciones
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1100, 650)
        Me.Controls.Add(Me.dgvConfiguraciones)
        Me.Controls.Add(Me.pnlFiltros)
        Me.Controls.Add(Me.pnlTop)
        Me.Controls.Add(Me.tsAcciones)
        Me.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "frmConfigurarAprobaciones"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configuración de Aprobaciones"
        Me.tsAcciones.ResumeLayout(False)
        Me.tsAcciones.PerformLayout()
        Me.pnlTop.ResumeLayout(False)
        Me.pnlTop.PerformLayout()
        CType(Me.dgvConfiguraciones, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFiltros.ResumeLayout(False)
        Me.pnlFiltros.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlTop As Panel
    Friend WithEvents lblTitulo As Label
    Friend WithEvents dgvConfiguraciones As DataGridView
    Friend WithEvents pnlFiltros As Panel
    Friend WithEvents cmbFiltroTipo As ComboBox
    Friend WithEvents lblFiltro As Label
    Friend WithEvents btnNuevaConfig As Button
    Friend WithEvents btnEditar As Button
    Friend WithEvents btnEliminar As Button
    ' Toolbar (disenador)
    Friend WithEvents tsAcciones As ToolStrip
    Friend WithEvents tsNueva As ToolStripButton
    Friend WithEvents tsSep1 As ToolStripSeparator
    Friend WithEvents tsEditar As ToolStripButton
    Friend WithEvents tsSep2 As ToolStripSeparator
    Friend WithEvents tsEliminar As ToolStripButton
    Friend WithEvents tsSep3 As ToolStripSeparator
    Friend WithEvents tsRefrescar As ToolStripButton
    Friend WithEvents tsSep4 As ToolStripSeparator
    Friend WithEvents tsDuplicar As ToolStripButton
    Friend WithEvents colActivo As DataGridViewCheckBoxColumn
    Friend WithEvents colTipoCompra As DataGridViewTextBoxColumn
    Friend WithEvents colNivel As DataGridViewTextBoxColumn
    Friend WithEvents colMontoMinimo As DataGridViewTextBoxColumn
    Friend WithEvents colMontoMaximo As DataGridViewTextBoxColumn
    Friend WithEvents colRolAprobador As DataGridViewTextBoxColumn
    Friend WithEvents colUsuarioAsignado As DataGridViewTextBoxColumn
    Friend WithEvents colCreadoPor As DataGridViewTextBoxColumn
    Friend WithEvents colFechaCreacion As DataGridViewTextBoxColumn
    Friend WithEvents colIdConfig As DataGridViewTextBoxColumn
End Class
