<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDetallesAprobacion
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
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.tableInfo = New System.Windows.Forms.TableLayoutPanel()
        Me.lblEstadoValor = New System.Windows.Forms.Label()
        Me.lblEstado = New System.Windows.Forms.Label()
        Me.lblTipoValor = New System.Windows.Forms.Label()
        Me.lblTipo = New System.Windows.Forms.Label()
        Me.lblMontoValor = New System.Windows.Forms.Label()
        Me.lblMonto = New System.Windows.Forms.Label()
        Me.lblSolicitanteValor = New System.Windows.Forms.Label()
        Me.lblSolicitante = New System.Windows.Forms.Label()
        Me.lblTitulo = New System.Windows.Forms.Label()
        Me.tabControl = New System.Windows.Forms.TabControl()
        Me.tabFlujo = New System.Windows.Forms.TabPage()
        Me.dgvFlujoAprobacion = New System.Windows.Forms.DataGridView()
        Me.colNivel = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAprobador = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colEstado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAsignado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAprobado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colComentarios = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tabHistorial = New System.Windows.Forms.TabPage()
        Me.dgvHistorial = New System.Windows.Forms.DataGridView()
        Me.colFechaHistorial = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUsuarioHistorial = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAccion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDetalle = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colIP = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tabDocumentos = New System.Windows.Forms.TabPage()
        Me.lstDocumentos = New System.Windows.Forms.ListView()
        Me.colDocumento = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colTipo = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colFecha = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colTamano = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.btnCerrar = New System.Windows.Forms.Button()
        Me.pnlTop.SuspendLayout()
        Me.tableInfo.SuspendLayout()
        Me.tabControl.SuspendLayout()
        Me.tabFlujo.SuspendLayout()
        CType(Me.dgvFlujoAprobacion, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabHistorial.SuspendLayout()
        CType(Me.dgvHistorial, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabDocumentos.SuspendLayout()
        Me.pnlBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlTop
        '
        Me.pnlTop.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(248, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.pnlTop.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlTop.Controls.Add(Me.tableInfo)
        Me.pnlTop.Controls.Add(Me.lblTitulo)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Padding = New System.Windows.Forms.Padding(20)
        Me.pnlTop.Size = New System.Drawing.Size(1000, 150)
        Me.pnlTop.TabIndex = 0
        '
        'tableInfo
        '
        Me.tableInfo.ColumnCount = 4
        Me.tableInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tableInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tableInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tableInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tableInfo.Controls.Add(Me.lblEstadoValor, 1, 0)
        Me.tableInfo.Controls.Add(Me.lblEstado, 0, 0)
        Me.tableInfo.Controls.Add(Me.lblTipoValor, 3, 0)
        Me.tableInfo.Controls.Add(Me.lblTipo, 2, 0)
        Me.tableInfo.Controls.Add(Me.lblMontoValor, 1, 1)
        Me.tableInfo.Controls.Add(Me.lblMonto, 0, 1)
        Me.tableInfo.Controls.Add(Me.lblSolicitanteValor, 3, 1)
        Me.tableInfo.Controls.Add(Me.lblSolicitante, 2, 1)
        Me.tableInfo.Location = New System.Drawing.Point(20, 60)
        Me.tableInfo.Name = "tableInfo"
        Me.tableInfo.RowCount = 2
        Me.tableInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tableInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tableInfo.Size = New System.Drawing.Size(950, 60)
        Me.tableInfo.TabIndex = 1
        '
        'lblEstadoValor
        '
        Me.lblEstadoValor.AutoSize = True
        Me.lblEstadoValor.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEstadoValor.ForeColor = System.Drawing.Color.OrangeRed
        Me.lblEstadoValor.Location = New System.Drawing.Point(240, 0)
        Me.lblEstadoValor.Name = "lblEstadoValor"
        Me.lblEstadoValor.Size = New System.Drawing.Size(79, 19)
        Me.lblEstadoValor.TabIndex = 1
        Me.lblEstadoValor.Text = "PENDIENTE"
        '
        'lblEstado
        '
        Me.lblEstado.AutoSize = True
        Me.lblEstado.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEstado.Location = New System.Drawing.Point(3, 0)
        Me.lblEstado.Name = "lblEstado"
        Me.lblEstado.Size = New System.Drawing.Size(57, 19)
        Me.lblEstado.TabIndex = 0
        Me.lblEstado.Text = "Estado:"
        '
        'lblTipoValor
        '
        Me.lblTipoValor.AutoSize = True
        Me.lblTipoValor.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTipoValor.Location = New System.Drawing.Point(714, 0)
        Me.lblTipoValor.Name = "lblTipoValor"
        Me.lblTipoValor.Size = New System.Drawing.Size(75, 19)
        Me.lblTipoValor.TabIndex = 3
        Me.lblTipoValor.Text = "SERVICIOS"
        '
        'lblTipo
        '
        Me.lblTipo.AutoSize = True
        Me.lblTipo.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTipo.Location = New System.Drawing.Point(477, 0)
        Me.lblTipo.Name = "lblTipo"
        Me.lblTipo.Size = New System.Drawing.Size(101, 19)
        Me.lblTipo.TabIndex = 2
        Me.lblTipo.Text = "Tipo Compra:"
        '
        'lblMontoValor
        '
        Me.lblMontoValor.AutoSize = True
        Me.lblMontoValor.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMontoValor.Location = New System.Drawing.Point(240, 30)
        Me.lblMontoValor.Name = "lblMontoValor"
        Me.lblMontoValor.Size = New System.Drawing.Size(79, 19)
        Me.lblMontoValor.TabIndex = 5
        Me.lblMontoValor.Text = "$25,000.00"
        '
        'lblMonto
        '
        Me.lblMonto.AutoSize = True
        Me.lblMonto.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMonto.Location = New System.Drawing.Point(3, 30)
        Me.lblMonto.Name = "lblMonto"
        Me.lblMonto.Size = New System.Drawing.Size(94, 19)
        Me.lblMonto.TabIndex = 4
        Me.lblMonto.Text = "Monto Total:"
        '
        'lblSolicitanteValor
        '
        Me.lblSolicitanteValor.AutoSize = True
        Me.lblSolicitanteValor.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSolicitanteValor.Location = New System.Drawing.Point(714, 30)
        Me.lblSolicitanteValor.Name = "lblSolicitanteValor"
        Me.lblSolicitanteValor.Size = New System.Drawing.Size(126, 19)
        Me.lblSolicitanteValor.TabIndex = 7
        Me.lblSolicitanteValor.Text = "LUIS RAMIREZ"
        '
        'lblSolicitante
        '
        Me.lblSolicitante.AutoSize = True
        Me.lblSolicitante.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSolicitante.Location = New System.Drawing.Point(477, 30)
        Me.lblSolicitante.Name = "lblSolicitante"
        Me.lblSolicitante.Size = New System.Drawing.Size(83, 19)
        Me.lblSolicitante.TabIndex = 6
        Me.lblSolicitante.Text = "Solicitante:"
        '
        'lblTitulo
        '
        Me.lblTitulo.AutoSize = True
        Me.lblTitulo.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitulo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(77, Byte), Integer), CType(CType(152, Byte), Integer))
        Me.lblTitulo.Location = New System.Drawing.Point(20, 20)
        Me.lblTitulo.Name = "lblTitulo"
        Me.lblTitulo.Size = New System.Drawing.Size(227, 25)
        Me.lblTitulo.TabIndex = 0
        Me.lblTitulo.Text = "ORDEN DE COMPRA: {0}"
        '
        'tabControl
        '
        Me.tabControl.Controls.Add(Me.tabFlujo)
        Me.tabControl.Controls.Add(Me.tabHistorial)
        Me.tabControl.Controls.Add(Me.tabDocumentos)
        Me.tabControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabControl.Location = New System.Drawing.Point(0, 150)
        Me.tabControl.Name = "tabControl"
        Me.tabControl.SelectedIndex = 0
        Me.tabControl.Size = New System.Drawing.Size(1000, 500)
        Me.tabControl.TabIndex = 1
        '
        'tabFlujo
        '
        Me.tabFlujo.BackColor = System.Drawing.Color.White
        Me.tabFlujo.Controls.Add(Me.dgvFlujoAprobacion)
        Me.tabFlujo.Location = New System.Drawing.Point(4, 22)
        Me.tabFlujo.Name = "tabFlujo"
        Me.tabFlujo.Padding = New System.Windows.Forms.Padding(3)
        Me.tabFlujo.Size = New System.Drawing.Size(992, 474)
        Me.tabFlujo.TabIndex = 0
        Me.tabFlujo.Text = "🎯 Flujo de Aprobación"
        '
        'dgvFlujoAprobacion
        '
        Me.dgvFlujoAprobacion.AllowUserToAddRows = False
        Me.dgvFlujoAprobacion.AllowUserToDeleteRows = False
        Me.dgvFlujoAprobacion.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvFlujoAprobacion.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvFlujoAprobacion.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colNivel, Me.colAprobador, Me.colRol, Me.colEstado, Me.colAsignado, Me.colAprobado, Me.colComentarios})
        Me.dgvFlujoAprobacion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvFlujoAprobacion.Location = New System.Drawing.Point(3, 3)
        Me.dgvFlujoAprobacion.Name = "dgvFlujoAprobacion"
        Me.dgvFlujoAprobacion.ReadOnly = True
        Me.dgvFlujoAprobacion.RowHeadersVisible = False
        Me.dgvFlujoAprobacion.Size = New System.Drawing.Size(986, 468)
        Me.dgvFlujoAprobacion.TabIndex = 0
        '
        'colNivel
        '
        Me.colNivel.HeaderText = "Nivel"
        Me.colNivel.Name = "colNivel"
        Me.colNivel.ReadOnly = True
        '
        'colAprobador
        '
        Me.colAprobador.HeaderText = "Aprobador"
        Me.colAprobador.Name = "colAprobador"
        Me.colAprobador.ReadOnly = True
        '
        'colRol
        '
        Me.colRol.HeaderText = "Rol"
        Me.colRol.Name = "colRol"
        Me.colRol.ReadOnly = True
        '
        'colEstado
        '
        Me.colEstado.HeaderText = "Estado"
        Me.colEstado.Name = "colEstado"
        Me.colEstado.ReadOnly = True
        '
        'colAsignado
        '
        Me.colAsignado.HeaderText = "Asignado"
        Me.colAsignado.Name = "colAsignado"
        Me.colAsignado.ReadOnly = True
        '
        'colAprobado
        '
        Me.colAprobado.HeaderText = "Aprobado/Rechazado"
        Me.colAprobado.Name = "colAprobado"
        Me.colAprobado.ReadOnly = True
        '
        'colComentarios
        '
        Me.colComentarios.HeaderText = "Comentarios"
        Me.colComentarios.Name = "colComentarios"
        Me.colComentarios.ReadOnly = True
        '
        'tabHistorial
        '
        Me.tabHistorial.Controls.Add(Me.dgvHistorial)
        Me.tabHistorial.Location = New System.Drawing.Point(4, 22)
        Me.tabHistorial.Name = "tabHistorial"
        Me.tabHistorial.Padding = New System.Windows.Forms.Padding(3)
        Me.tabHistorial.Size = New System.Drawing.Size(992, 474)
        Me.tabHistorial.TabIndex = 1
        Me.tabHistorial.Text = "📋 Historial"
        '
        'dgvHistorial
        '
        Me.dgvHistorial.AllowUserToAddRows = False
        Me.dgvHistorial.AllowUserToDeleteRows = False
        Me.dgvHistorial.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvHistorial.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvHistorial.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colFechaHistorial, Me.colUsuarioHistorial, Me.colAccion, Me.colDetalle, Me.colIP})
        Me.dgvHistorial.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvHistorial.Location = New System.Drawing.Point(3, 3)
        Me.dgvHistorial.Name = "dgvHistorial"
        Me.dgvHistorial.ReadOnly = True
        Me.dgvHistorial.RowHeadersVisible = False
        Me.dgvHistorial.Size = New System.Drawing.Size(986, 468)
        Me.dgvHistorial.TabIndex = 0
        '
        'colFechaHistorial
        '
        Me.colFechaHistorial.HeaderText = "Fecha/Hora"
        Me.colFechaHistorial.Name = "colFechaHistorial"
        Me.colFechaHistorial.ReadOnly = True
        '
        'colUsuarioHistorial
        '
        Me.colUsuarioHistorial.HeaderText = "Usuario"
        Me.colUsuarioHistorial.Name = "colUsuarioHistorial"
        Me.colUsuarioHistorial.ReadOnly = True
        '
        'colAccion
        '
        Me.colAccion.HeaderText = "Acción"
        Me.colAccion.Name = "colAccion"
        Me.colAccion.ReadOnly = True
        '
        'colDetalle
        '
        Me.colDetalle.HeaderText = "Detalle"
        Me.colDetalle.Name = "colDetalle"
        Me.colDetalle.ReadOnly = True
        '
        'colIP
        '
        Me.colIP.HeaderText = "IP"
        Me.colIP.Name = "colIP"
        Me.colIP.ReadOnly = True
        '
        'tabDocumentos
        '
        Me.tabDocumentos.Controls.Add(Me.lstDocumentos)
        Me.tabDocumentos.Location = New System.Drawing.Point(4, 22)
        Me.tabDocumentos.Name = "tabDocumentos"
        Me.tabDocumentos.Size = New System.Drawing.Size(992, 474)
        Me.tabDocumentos.TabIndex = 2
        Me.tabDocumentos.Text = "📎 Documentos Adjuntos"
        Me.tabDocumentos.UseVisualStyleBackColor = True
        '
        'lstDocumentos
        '
        Me.lstDocumentos.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colDocumento, Me.colTipo, Me.colFecha, Me.colTamano})
        Me.lstDocumentos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstDocumentos.FullRowSelect = True
        Me.lstDocumentos.HideSelection = False
        Me.lstDocumentos.Location = New System.Drawing.Point(0, 0)
        Me.lstDocumentos.Name = "lstDocumentos"
        Me.lstDocumentos.Size = New System.Drawing.Size(992, 474)
        Me.lstDocumentos.TabIndex = 0
        Me.lstDocumentos.UseCompatibleStateImageBehavior = False
        Me.lstDocumentos.View = System.Windows.Forms.View.Details
        '
        'colDocumento
        '
        Me.colDocumento.Text = "Documento"
        Me.colDocumento.Width = 300
        '
        'colTipo
        '
        Me.colTipo.Text = "Tipo"
        Me.colTipo.Width = 150
        '
        'colFecha
        '
        Me.colFecha.Text = "Fecha"
        Me.colFecha.Width = 150
        '
        'colTamano
        '
        Me.colTamano.Text = "Tamaño"
        Me.colTamano.Width = 100
        '
        'pnlBottom
        '
        Me.pnlBottom.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnlBottom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBottom.Controls.Add(Me.btnCerrar)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Location = New System.Drawing.Point(0, 650)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(1000, 50)
        Me.pnlBottom.TabIndex = 2
        '
        'btnCerrar
        '
        Me.btnCerrar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCerrar.Location = New System.Drawing.Point(450, 8)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(100, 35)
        Me.btnCerrar.TabIndex = 0
        Me.btnCerrar.Text = "Cerrar"
        Me.btnCerrar.UseVisualStyleBackColor = True
        '
        'frmDetallesAprobacion
        '
        Me.CancelButton = Me.btnCerrar
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1000, 700)
        Me.Controls.Add(Me.tabControl)
        Me.Controls.Add(Me.pnlBottom)
        Me.Controls.Add(Me.pnlTop)
        Me.Name = "frmDetallesAprobacion"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Detalles de Aprobación"
        Me.pnlTop.ResumeLayout(False)
        Me.pnlTop.PerformLayout()
        Me.tableInfo.ResumeLayout(False)
        Me.tableInfo.PerformLayout()
        Me.tabControl.ResumeLayout(False)
        Me.tabFlujo.ResumeLayout(False)
        CType(Me.dgvFlujoAprobacion, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabHistorial.ResumeLayout(False)
        CType(Me.dgvHistorial, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabDocumentos.ResumeLayout(False)
        Me.pnlBottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Friend WithEvents lblTitulo As System.Windows.Forms.Label
    Friend WithEvents tabControl As System.Windows.Forms.TabControl
    Friend WithEvents tabFlujo As System.Windows.Forms.TabPage
    Friend WithEvents dgvFlujoAprobacion As System.Windows.Forms.DataGridView
    Friend WithEvents tabHistorial As System.Windows.Forms.TabPage
    Friend WithEvents dgvHistorial As System.Windows.Forms.DataGridView
    Friend WithEvents tabDocumentos As System.Windows.Forms.TabPage
    Friend WithEvents lstDocumentos As System.Windows.Forms.ListView
    Friend WithEvents colDocumento As System.Windows.Forms.ColumnHeader
    Friend WithEvents colTipo As System.Windows.Forms.ColumnHeader
    Friend WithEvents colFecha As System.Windows.Forms.ColumnHeader
    Friend WithEvents colTamano As System.Windows.Forms.ColumnHeader
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents btnCerrar As System.Windows.Forms.Button
    Friend WithEvents tableInfo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblEstadoValor As System.Windows.Forms.Label
    Friend WithEvents lblEstado As System.Windows.Forms.Label
    Friend WithEvents lblTipoValor As System.Windows.Forms.Label
    Friend WithEvents lblTipo As System.Windows.Forms.Label
    Friend WithEvents lblMontoValor As System.Windows.Forms.Label
    Friend WithEvents lblMonto As System.Windows.Forms.Label
    Friend WithEvents lblSolicitanteValor As System.Windows.Forms.Label
    Friend WithEvents lblSolicitante As System.Windows.Forms.Label
    Friend WithEvents colNivel As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colAprobador As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colRol As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colEstado As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colAsignado As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colAprobado As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colComentarios As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colFechaHistorial As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colUsuarioHistorial As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colAccion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDetalle As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colIP As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
