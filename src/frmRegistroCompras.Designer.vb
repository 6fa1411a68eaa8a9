Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmRegistroCompras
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
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.btnNuevoCompra = New System.Windows.Forms.ToolStripButton()
        Me.btnEditarCompra = New System.Windows.Forms.ToolStripButton()
        Me.btnAnularCompra = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnImportarSIRE = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnExportarExcel = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnActualizar = New System.Windows.Forms.ToolStripButton()
        Me.SplitMain = New System.Windows.Forms.SplitContainer()
        Me.PnlFiltros = New System.Windows.Forms.Panel()
        Me.lblEstadoFiltro = New System.Windows.Forms.Label()
        Me.cboEstadoFiltro = New System.Windows.Forms.ComboBox()
        Me.lblDesde = New System.Windows.Forms.Label()
        Me.dtpDesde = New System.Windows.Forms.DateTimePicker()
        Me.lblHasta = New System.Windows.Forms.Label()
        Me.dtpHasta = New System.Windows.Forms.DateTimePicker()
        Me.lblBuscar = New System.Windows.Forms.Label()
        Me.txtBuscar = New System.Windows.Forms.TextBox()
        Me.LstCompras = New System.Windows.Forms.ListView()
        Me.PnlTotales = New System.Windows.Forms.Panel()
        Me.lblTotalPendiente = New System.Windows.Forms.Label()
        Me.lblTotalPendienteVal = New System.Windows.Forms.Label()
        Me.lblTotalVencido = New System.Windows.Forms.Label()
        Me.lblTotalVencidoVal = New System.Windows.Forms.Label()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.SplitMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitMain.Panel1.SuspendLayout()
        Me.SplitMain.Panel2.SuspendLayout()
        Me.SplitMain.SuspendLayout()
        Me.PnlFiltros.SuspendLayout()
        Me.PnlTotales.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnNuevoCompra, Me.btnEditarCompra, Me.btnAnularCompra, Me.ToolStripSeparator1, Me.btnImportarSIRE, Me.ToolStripSeparator2, Me.btnExportarExcel, Me.ToolStripSeparator3, Me.btnActualizar})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(1000, 27)
        Me.ToolStrip1.TabIndex = 0
        '
        'btnNuevoCompra
        '
        Me.btnNuevoCompra.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnNuevoCompra.Name = "btnNuevoCompra"
        Me.btnNuevoCompra.Text = "➕ Nuevo"
        Me.btnNuevoCompra.ToolTipText = "Registrar nuevo documento de compra"
        '
        'btnEditarCompra
        '
        Me.btnEditarCompra.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnEditarCompra.Name = "btnEditarCompra"
        Me.btnEditarCompra.Text = "✏ Editar"
        Me.btnEditarCompra.ToolTipText = "Editar documento seleccionado"
        Me.btnEditarCompra.Enabled = False
        '
        'btnAnularCompra
        '
        Me.btnAnularCompra.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnAnularCompra.Name = "btnAnularCompra"
        Me.btnAnularCompra.Text = "🚫 Anular"
        Me.btnAnularCompra.ToolTipText = "Anular documento seleccionado"
        Me.btnAnularCompra.Enabled = False
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        '
        'btnImportarSIRE
        '
        Me.btnImportarSIRE.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnImportarSIRE.Name = "btnImportarSIRE"
        Me.btnImportarSIRE.Text = "📥 Importar desde SIRE"
        Me.btnImportarSIRE.ToolTipText = "Importar documentos de la propuesta SIRE descargada"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        '
        'btnExportarExcel
        '
        Me.btnExportarExcel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnExportarExcel.Name = "btnExportarExcel"
        Me.btnExportarExcel.Text = "📊 Exportar a Excel"
        Me.btnExportarExcel.ToolTipText = "Exportar el listado filtrado a un archivo Excel (.xlsx)"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        '
        'btnActualizar
        '
        Me.btnActualizar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnActualizar.Name = "btnActualizar"
        Me.btnActualizar.Text = "🔄 Actualizar"
        '
        'SplitMain
        '
        Me.SplitMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitMain.Location = New System.Drawing.Point(0, 27)
        Me.SplitMain.Name = "SplitMain"
        Me.SplitMain.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitMain.Panel1
        '
        Me.SplitMain.Panel1.Controls.Add(Me.PnlFiltros)
        Me.SplitMain.Panel1MinSize = 44
        '
        'SplitMain.Panel2
        '
        Me.SplitMain.Panel2.Controls.Add(Me.LstCompras)
        Me.SplitMain.Panel2.Controls.Add(Me.PnlTotales)
        Me.SplitMain.Size = New System.Drawing.Size(1000, 600)
        Me.SplitMain.SplitterDistance = 44
        Me.SplitMain.TabIndex = 1
        '
        'PnlFiltros
        '
        Me.PnlFiltros.Controls.Add(Me.lblEstadoFiltro)
        Me.PnlFiltros.Controls.Add(Me.cboEstadoFiltro)
        Me.PnlFiltros.Controls.Add(Me.lblDesde)
        Me.PnlFiltros.Controls.Add(Me.dtpDesde)
        Me.PnlFiltros.Controls.Add(Me.lblHasta)
        Me.PnlFiltros.Controls.Add(Me.dtpHasta)
        Me.PnlFiltros.Controls.Add(Me.lblBuscar)
        Me.PnlFiltros.Controls.Add(Me.txtBuscar)
        Me.PnlFiltros.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PnlFiltros.Name = "PnlFiltros"
        '
        'lblEstadoFiltro
        '
        Me.lblEstadoFiltro.AutoSize = True
        Me.lblEstadoFiltro.Location = New System.Drawing.Point(6, 13)
        Me.lblEstadoFiltro.Text = "Estado:"
        '
        'cboEstadoFiltro
        '
        Me.cboEstadoFiltro.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEstadoFiltro.Location = New System.Drawing.Point(58, 10)
        Me.cboEstadoFiltro.Name = "cboEstadoFiltro"
        Me.cboEstadoFiltro.Size = New System.Drawing.Size(110, 22)
        Me.cboEstadoFiltro.TabIndex = 0
        '
        'lblDesde
        '
        Me.lblDesde.AutoSize = True
        Me.lblDesde.Location = New System.Drawing.Point(178, 13)
        Me.lblDesde.Text = "Desde:"
        '
        'dtpDesde
        '
        Me.dtpDesde.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtpDesde.Location = New System.Drawing.Point(224, 10)
        Me.dtpDesde.Name = "dtpDesde"
        Me.dtpDesde.Size = New System.Drawing.Size(100, 22)
        Me.dtpDesde.TabIndex = 1
        '
        'lblHasta
        '
        Me.lblHasta.AutoSize = True
        Me.lblHasta.Location = New System.Drawing.Point(332, 13)
        Me.lblHasta.Text = "Hasta:"
        '
        'dtpHasta
        '
        Me.dtpHasta.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtpHasta.Location = New System.Drawing.Point(378, 10)
        Me.dtpHasta.Name = "dtpHasta"
        Me.dtpHasta.Size = New System.Drawing.Size(100, 22)
        Me.dtpHasta.TabIndex = 2
        '
        'lblBuscar
        '
        Me.lblBuscar.AutoSize = True
        Me.lblBuscar.Location = New System.Drawing.Point(488, 13)
        Me.lblBuscar.Text = "Buscar:"
        '
        'txtBuscar
        '
        Me.txtBuscar.Location = New System.Drawing.Point(538, 10)
        Me.txtBuscar.Name = "txtBuscar"
        Me.txtBuscar.Size = New System.Drawing.Size(200, 22)
        Me.txtBuscar.TabIndex = 3
        '
        'LstCompras
        '
        Me.LstCompras.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LstCompras.FullRowSelect = True
        Me.LstCompras.GridLines = True
        Me.LstCompras.HideSelection = False
        Me.LstCompras.MultiSelect = False
        Me.LstCompras.Name = "LstCompras"
        Me.LstCompras.UseCompatibleStateImageBehavior = False
        Me.LstCompras.View = System.Windows.Forms.View.Details
        '
        'PnlTotales
        '
        Me.PnlTotales.Controls.Add(Me.lblTotalPendiente)
        Me.PnlTotales.Controls.Add(Me.lblTotalPendienteVal)
        Me.PnlTotales.Controls.Add(Me.lblTotalVencido)
        Me.PnlTotales.Controls.Add(Me.lblTotalVencidoVal)
        Me.PnlTotales.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PnlTotales.Height = 30
        Me.PnlTotales.Name = "PnlTotales"
        Me.PnlTotales.BackColor = System.Drawing.Color.FromArgb(240, 240, 240)
        '
        'lblTotalPendiente
        '
        Me.lblTotalPendiente.AutoSize = True
        Me.lblTotalPendiente.Location = New System.Drawing.Point(6, 7)
        Me.lblTotalPendiente.Text = "Total pendiente:"
        Me.lblTotalPendiente.Font = New System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Bold)
        '
        'lblTotalPendienteVal
        '
        Me.lblTotalPendienteVal.AutoSize = True
        Me.lblTotalPendienteVal.Location = New System.Drawing.Point(115, 7)
        Me.lblTotalPendienteVal.Text = "S/ 0.00"
        Me.lblTotalPendienteVal.Font = New System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Bold)
        Me.lblTotalPendienteVal.ForeColor = System.Drawing.Color.DarkBlue
        '
        'lblTotalVencido
        '
        Me.lblTotalVencido.AutoSize = True
        Me.lblTotalVencido.Location = New System.Drawing.Point(260, 7)
        Me.lblTotalVencido.Text = "Vencido:"
        Me.lblTotalVencido.Font = New System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Bold)
        '
        'lblTotalVencidoVal
        '
        Me.lblTotalVencidoVal.AutoSize = True
        Me.lblTotalVencidoVal.Location = New System.Drawing.Point(315, 7)
        Me.lblTotalVencidoVal.Text = "S/ 0.00"
        Me.lblTotalVencidoVal.Font = New System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Bold)
        Me.lblTotalVencidoVal.ForeColor = System.Drawing.Color.DarkRed
        '
        'frmRegistroCompras
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1000, 627)
        Me.Controls.Add(Me.SplitMain)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "frmRegistroCompras"
        Me.Text = "Registro de Compras"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.SplitMain.Panel1.ResumeLayout(False)
        Me.SplitMain.Panel2.ResumeLayout(False)
        CType(Me.SplitMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitMain.ResumeLayout(False)
        Me.PnlFiltros.ResumeLayout(False)
        Me.PnlFiltros.PerformLayout()
        Me.PnlTotales.ResumeLayout(False)
        Me.PnlTotales.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents btnNuevoCompra As ToolStripButton
    Friend WithEvents btnEditarCompra As ToolStripButton
    Friend WithEvents btnAnularCompra As ToolStripButton
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents btnImportarSIRE As ToolStripButton
    Friend WithEvents btnExportarExcel As ToolStripButton
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents btnActualizar As ToolStripButton
    Friend WithEvents SplitMain As SplitContainer
    Friend WithEvents PnlFiltros As Panel
    Friend WithEvents lblEstadoFiltro As Label
    Friend WithEvents cboEstadoFiltro As ComboBox
    Friend WithEvents lblDesde As Label
    Friend WithEvents dtpDesde As DateTimePicker
    Friend WithEvents lblHasta As Label
    Friend WithEvents dtpHasta As DateTimePicker
    Friend WithEvents lblBuscar As Label
    Friend WithEvents txtBuscar As TextBox
    Friend WithEvents LstCompras As ListView
    Friend WithEvents PnlTotales As Panel
    Friend WithEvents lblTotalPendiente As Label
    Friend WithEvents lblTotalPendienteVal As Label
    Friend WithEvents lblTotalVencido As Label
    Friend WithEvents lblTotalVencidoVal As Label
End Class
