<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MonitorSunat
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'Form invalida a Dispose para limpiar la lista de componentes.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MonitorSunat))
        Me.GridDetalle = New SourceGrid.Grid()
        Me.panTool = New System.Windows.Forms.Panel()
        Me.TxtIdDocumento = New System.Windows.Forms.TextBox()
        Me.TxtIdSerie = New System.Windows.Forms.TextBox()
        Me.TxtCliente = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TxtDesde = New System.Windows.Forms.DateTimePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtHasta = New System.Windows.Forms.DateTimePicker()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.btnBuscar = New System.Windows.Forms.ToolStripButton()
        Me.btnRefrescarMonitor = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnExcel = New System.Windows.Forms.ToolStripButton()
        Me.btnPdfExportar = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btlcpesunat = New System.Windows.Forms.ToolStripButton()
        Me.btnActualizarEstado = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnResetPendiente = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnAnularReemitir = New System.Windows.Forms.ToolStripButton()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.TimerStatus = New System.Windows.Forms.Timer()
        Me.panTool.SuspendLayout()
        Me.ToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridDetalle
        '
        Me.GridDetalle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.GridDetalle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridDetalle.EnableSort = True
        Me.GridDetalle.Location = New System.Drawing.Point(0, 83)
        Me.GridDetalle.Margin = New System.Windows.Forms.Padding(2)
        Me.GridDetalle.Name = "GridDetalle"
        Me.GridDetalle.OptimizeMode = SourceGrid.CellOptimizeMode.ForRows
        Me.GridDetalle.SelectionMode = SourceGrid.GridSelectionMode.Cell
        Me.GridDetalle.Size = New System.Drawing.Size(800, 344)
        Me.GridDetalle.TabIndex = 28
        '
        'panTool
        '
        Me.panTool.Controls.Add(Me.TxtIdDocumento)
        Me.panTool.Controls.Add(Me.TxtIdSerie)
        Me.panTool.Controls.Add(Me.TxtCliente)
        Me.panTool.Controls.Add(Me.Label6)
        Me.panTool.Controls.Add(Me.Label5)
        Me.panTool.Controls.Add(Me.Label8)
        Me.panTool.Controls.Add(Me.TxtDesde)
        Me.panTool.Controls.Add(Me.Label2)
        Me.panTool.Controls.Add(Me.TxtHasta)
        Me.panTool.Controls.Add(Me.Label1)
        Me.panTool.Controls.Add(Me.lblStatus)
        Me.panTool.Dock = System.Windows.Forms.DockStyle.Top
        Me.panTool.Location = New System.Drawing.Point(0, 27)
        Me.panTool.Margin = New System.Windows.Forms.Padding(2)
        Me.panTool.Name = "panTool"
        Me.panTool.Size = New System.Drawing.Size(800, 80)
        Me.panTool.TabIndex = 27
        '
        'TxtIdDocumento
        '
        Me.TxtIdDocumento.Location = New System.Drawing.Point(345, 29)
        Me.TxtIdDocumento.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtIdDocumento.Name = "TxtIdDocumento"
        Me.TxtIdDocumento.Size = New System.Drawing.Size(330, 20)
        Me.TxtIdDocumento.TabIndex = 50
        '
        'TxtIdSerie
        '
        Me.TxtIdSerie.Location = New System.Drawing.Point(217, 31)
        Me.TxtIdSerie.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtIdSerie.Name = "TxtIdSerie"
        Me.TxtIdSerie.Size = New System.Drawing.Size(53, 20)
        Me.TxtIdSerie.TabIndex = 48
        '
        'TxtCliente
        '
        Me.TxtCliente.Location = New System.Drawing.Point(217, 7)
        Me.TxtCliente.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtCliente.Name = "TxtCliente"
        Me.TxtCliente.Size = New System.Drawing.Size(458, 20)
        Me.TxtCliente.TabIndex = 47
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(274, 31)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(62, 13)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Documento"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(146, 10)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(67, 13)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Nom. Cliente"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(148, 33)
        Me.Label8.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(31, 13)
        Me.Label8.TabIndex = 8
        Me.Label8.Text = "Serie"
        '
        'TxtDesde
        '
        Me.TxtDesde.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.TxtDesde.Location = New System.Drawing.Point(55, 7)
        Me.TxtDesde.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtDesde.Name = "TxtDesde"
        Me.TxtDesde.Size = New System.Drawing.Size(88, 20)
        Me.TxtDesde.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 30)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(35, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Hasta"
        '
        'TxtHasta
        '
        Me.TxtHasta.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.TxtHasta.Location = New System.Drawing.Point(55, 26)
        Me.TxtHasta.Margin = New System.Windows.Forms.Padding(2)
        Me.TxtHasta.Name = "TxtHasta"
        Me.TxtHasta.Size = New System.Drawing.Size(88, 20)
        Me.TxtHasta.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 11)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Desde"
        '
        'ToolStrip
        '
        Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnBuscar, Me.btnRefrescarMonitor, Me.ToolStripSeparator1, Me.btnExcel, Me.btnPdfExportar, Me.ToolStripSeparator2, Me.btlcpesunat, Me.btnActualizarEstado, Me.ToolStripSeparator3, Me.btnResetPendiente, Me.ToolStripSeparator4, Me.btnAnularReemitir})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(800, 27)
        Me.ToolStrip.TabIndex = 26
        Me.ToolStrip.Text = "ToolStrip"
        '
        'btnBuscar
        '
        Me.btnBuscar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Size = New System.Drawing.Size(24, 36)
        Me.btnBuscar.Text = "🔍 Buscar documentos"
        Me.btnBuscar.ToolTipText = "Buscar documentos (F5)"
        '
        'btnRefrescarMonitor
        '
        Me.btnRefrescarMonitor.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnRefrescarMonitor.Name = "btnRefrescarMonitor"
        Me.btnRefrescarMonitor.Size = New System.Drawing.Size(24, 36)
        Me.btnRefrescarMonitor.Text = "🔄 Refrescar monitor"
        Me.btnRefrescarMonitor.ToolTipText = "Refrescar monitor (F5)"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 27)
        '
        'btnExcel
        '
        Me.btnExcel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnExcel.Enabled = False
        Me.btnExcel.Name = "btnExcel"
        Me.btnExcel.Size = New System.Drawing.Size(24, 36)
        Me.btnExcel.Text = "📊 Exportar a Excel"
        Me.btnExcel.ToolTipText = "Exportar a Excel"
        '
        'btnPdfExportar
        '
        Me.btnPdfExportar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnPdfExportar.Enabled = False
        Me.btnPdfExportar.Name = "btnPdfExportar"
        Me.btnPdfExportar.Size = New System.Drawing.Size(24, 36)
        Me.btnPdfExportar.Text = "🖨 Vista imprimible"
        Me.btnPdfExportar.ToolTipText = "Abre un reporte con colores por estado, listo para imprimir (desde el navegador " &
    "también se puede guardar como PDF)"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 27)
        '
        'btlcpesunat
        '
        Me.btlcpesunat.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btlcpesunat.Name = "btlcpesunat"
        Me.btlcpesunat.Size = New System.Drawing.Size(24, 36)
        Me.btlcpesunat.Text = "📤 Consultar estado en SUNAT"
        Me.btlcpesunat.ToolTipText = "Consultar estado del documento seleccionado en SUNAT"
        '
        'btnActualizarEstado
        '
        Me.btnActualizarEstado.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnActualizarEstado.Enabled = False
        Me.btnActualizarEstado.Name = "btnActualizarEstado"
        Me.btnActualizarEstado.Size = New System.Drawing.Size(24, 36)
        Me.btnActualizarEstado.Text = "🔄 Actualizar estados seleccionados"
        Me.btnActualizarEstado.ToolTipText = "Actualizar estado de documentos seleccionados"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 27)
        '
        'btnResetPendiente
        '
        Me.btnResetPendiente.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnResetPendiente.Enabled = False
        Me.btnResetPendiente.ForeColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(62, Byte), Integer), CType(CType(80, Byte), Integer))
        Me.btnResetPendiente.Name = "btnResetPendiente"
        Me.btnResetPendiente.Size = New System.Drawing.Size(120, 36)
        Me.btnResetPendiente.Text = "⟳ Poner en Pendiente"
        Me.btnResetPendiente.ToolTipText = "Reenviar el documento (lo recarga como pendiente). Solo permitido si NO fue acept" &
    "ado por SUNAT."
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 27)
        '
        'btnAnularReemitir
        '
        Me.btnAnularReemitir.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnAnularReemitir.Enabled = False
        Me.btnAnularReemitir.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(57, Byte), Integer), CType(CType(43, Byte), Integer))
        Me.btnAnularReemitir.Name = "btnAnularReemitir"
        Me.btnAnularReemitir.Size = New System.Drawing.Size(150, 36)
        Me.btnAnularReemitir.Text = "♻ Anular y reemitir"
        Me.btnAnularReemitir.ToolTipText = "Anula localmente un comprobante firmado NO aceptado y emite un reemplazo (nuevo n" &
    "úmero, misma caja). Solo administrador."
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = False
        Me.lblStatus.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(33, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(243, Byte), Integer))
        Me.lblStatus.Location = New System.Drawing.Point(8, 55)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(667, 20)
        Me.lblStatus.TabIndex = 51
        Me.lblStatus.Text = "Listo"
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblStatus.Visible = False
        '
        'TimerStatus
        '
        Me.TimerStatus.Interval = 3000
        '
        'MonitorSunat
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.GridDetalle)
        Me.Controls.Add(Me.panTool)
        Me.Controls.Add(Me.ToolStrip)
        Me.KeyPreview = True
        Me.Name = "MonitorSunat"
        Me.Text = "Monitor SUNAT - Documentos Electrónicos"
        Me.panTool.ResumeLayout(False)
        Me.panTool.PerformLayout()
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GridDetalle As SourceGrid.Grid
    Friend WithEvents panTool As System.Windows.Forms.Panel
    Friend WithEvents TxtIdDocumento As System.Windows.Forms.TextBox
    Friend WithEvents TxtIdSerie As System.Windows.Forms.TextBox
    Friend WithEvents TxtCliente As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TxtDesde As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TxtHasta As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents btnBuscar As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnExcel As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnPdfExportar As System.Windows.Forms.ToolStripButton
    Friend WithEvents btlcpesunat As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnActualizarEstado As System.Windows.Forms.ToolStripButton
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents TimerStatus As System.Windows.Forms.Timer
    Friend WithEvents btnRefrescarMonitor As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnAnularReemitir As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnResetPendiente As System.Windows.Forms.ToolStripButton
End Class
