<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCuentasxPagar
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.btnRegistrarPago = New System.Windows.Forms.ToolStripButton()
        Me.btnAnularPago = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnActualizarCxP = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnCompensarCxC = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnActTipoCambio = New System.Windows.Forms.ToolStripButton()
        Me.PnlBusqueda = New System.Windows.Forms.Panel()
        Me.lblFiltroAlerta = New System.Windows.Forms.Label()
        Me.cboFiltroAlerta = New System.Windows.Forms.ComboBox()
        Me.lblBuscar = New System.Windows.Forms.Label()
        Me.txtBuscar = New System.Windows.Forms.TextBox()
        Me.SplitMain = New System.Windows.Forms.SplitContainer()
        Me.PnlResumen = New System.Windows.Forms.FlowLayoutPanel()
        Me.PnlCardVencido = New System.Windows.Forms.Panel()
        Me.lblCardVencidoTit = New System.Windows.Forms.Label()
        Me.lblCardVencidoVal = New System.Windows.Forms.Label()
        Me.PnlCardPorVencer = New System.Windows.Forms.Panel()
        Me.lblCardPorVencerTit = New System.Windows.Forms.Label()
        Me.lblCardPorVencerVal = New System.Windows.Forms.Label()
        Me.PnlCardSinFecha = New System.Windows.Forms.Panel()
        Me.lblCardSinFechaTit = New System.Windows.Forms.Label()
        Me.lblCardSinFechaVal = New System.Windows.Forms.Label()
        Me.PnlCardTotal = New System.Windows.Forms.Panel()
        Me.lblCardTotalTit = New System.Windows.Forms.Label()
        Me.lblCardTotalVal = New System.Windows.Forms.Label()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnSincronizar = New System.Windows.Forms.ToolStripButton()
        Me.LstCxP = New System.Windows.Forms.ListView()
        Me.PnlPagos = New System.Windows.Forms.Panel()
        Me.lblHistorialTit = New System.Windows.Forms.Label()
        Me.LstPagos = New System.Windows.Forms.ListView()
        Me.ToolStrip1.SuspendLayout()
        Me.PnlBusqueda.SuspendLayout()
        CType(Me.SplitMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitMain.Panel1.SuspendLayout()
        Me.SplitMain.Panel2.SuspendLayout()
        Me.SplitMain.SuspendLayout()
        Me.PnlResumen.SuspendLayout()
        Me.PnlCardVencido.SuspendLayout()
        Me.PnlCardPorVencer.SuspendLayout()
        Me.PnlCardTotal.SuspendLayout()
        Me.PnlPagos.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.Top
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnRegistrarPago, Me.btnAnularPago, Me.ToolStripSeparator1, Me.btnActualizarCxP, Me.ToolStripSeparator2, Me.btnSincronizar, Me.ToolStripSeparator3, Me.btnCompensarCxC, Me.ToolStripSeparator4, Me.btnActTipoCambio})
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.TabIndex = 0
        '
        'btnRegistrarPago
        '
        Me.btnRegistrarPago.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnRegistrarPago.Name = "btnRegistrarPago"
        Me.btnRegistrarPago.Text = "Registrar pago"
        Me.btnRegistrarPago.ToolTipText = "Registrar pago manual para el documento seleccionado"
        Me.btnRegistrarPago.Enabled = False
        '
        'btnAnularPago
        '
        Me.btnAnularPago.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnAnularPago.Name = "btnAnularPago"
        Me.btnAnularPago.Text = "Anular pago"
        Me.btnAnularPago.ToolTipText = "Anular el pago seleccionado en el historial"
        Me.btnAnularPago.Enabled = False
        Me.btnAnularPago.ForeColor = System.Drawing.Color.DarkRed
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        '
        'btnActualizarCxP
        '
        Me.btnActualizarCxP.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnActualizarCxP.Name = "btnActualizarCxP"
        Me.btnActualizarCxP.Text = "Actualizar"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        '
        'btnCompensarCxC
        '
        Me.btnCompensarCxC.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnCompensarCxC.Name = "btnCompensarCxC"
        Me.btnCompensarCxC.Text = "Comercio Compensado"
        Me.btnCompensarCxC.ToolTipText = "Registrar un comercio compensado: salda deuda de compra contra un documento p" & _
    "endiente de cobro del mismo proveedor"
        Me.btnCompensarCxC.ForeColor = System.Drawing.Color.DarkBlue
        Me.btnCompensarCxC.Enabled = False
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        '
        'btnActTipoCambio
        '
        Me.btnActTipoCambio.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnActTipoCambio.Name = "btnActTipoCambio"
        Me.btnActTipoCambio.Text = "T/C SUNAT (USD)"
        Me.btnActTipoCambio.ToolTipText = "Consulta SUNAT y actualiza el tipo de cambio de todos los documentos en USD sin " & _
    "T/C registrado"
        Me.btnActTipoCambio.ForeColor = System.Drawing.Color.DarkGoldenrod
        '
        'PnlBusqueda
        '
        Me.PnlBusqueda.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlBusqueda.Height = 40
        Me.PnlBusqueda.Name = "PnlBusqueda"
        Me.PnlBusqueda.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.PnlBusqueda.Padding = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.PnlBusqueda.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblFiltroAlerta, Me.cboFiltroAlerta, Me.lblBuscar, Me.txtBuscar})
        '
        'lblFiltroAlerta
        '
        Me.lblFiltroAlerta.AutoSize = True
        Me.lblFiltroAlerta.Location = New System.Drawing.Point(10, 12)
        Me.lblFiltroAlerta.Text = "Filtrar:"
        Me.lblFiltroAlerta.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        '
        'cboFiltroAlerta
        '
        Me.cboFiltroAlerta.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFiltroAlerta.Location = New System.Drawing.Point(55, 8)
        Me.cboFiltroAlerta.Name = "cboFiltroAlerta"
        Me.cboFiltroAlerta.Size = New System.Drawing.Size(140, 24)
        Me.cboFiltroAlerta.TabIndex = 0
        '
        'lblBuscar
        '
        Me.lblBuscar.AutoSize = True
        Me.lblBuscar.Location = New System.Drawing.Point(210, 12)
        Me.lblBuscar.Text = "Buscar:"
        Me.lblBuscar.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        '
        'txtBuscar
        '
        Me.txtBuscar.Location = New System.Drawing.Point(258, 8)
        Me.txtBuscar.Name = "txtBuscar"
        Me.txtBuscar.Size = New System.Drawing.Size(260, 24)
        Me.txtBuscar.TabIndex = 1
        '
        'SplitMain
        '
        Me.SplitMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitMain.Name = "SplitMain"
        Me.SplitMain.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.SplitMain.Panel1.Controls.Add(Me.LstCxP)
        Me.SplitMain.Panel1.Controls.Add(Me.PnlResumen)
        Me.SplitMain.Panel2.Controls.Add(Me.PnlPagos)
        Me.SplitMain.Size = New System.Drawing.Size(1000, 558)
        Me.SplitMain.SplitterDistance = 370
        Me.SplitMain.TabIndex = 1
        '
        'PnlResumen
        '
        Me.PnlResumen.Dock = System.Windows.Forms.DockStyle.Right
        Me.PnlResumen.Width = 200
        Me.PnlResumen.Name = "PnlResumen"
        Me.PnlResumen.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.PnlResumen.Padding = New System.Windows.Forms.Padding(6)
        Me.PnlResumen.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.PnlResumen.WrapContents = False
        Me.PnlResumen.AutoScroll = False
        Me.PnlResumen.Controls.AddRange(New System.Windows.Forms.Control() {Me.PnlCardVencido, Me.PnlCardPorVencer, Me.PnlCardSinFecha, Me.PnlCardTotal})
        '
        'PnlCardVencido
        '
        Me.PnlCardVencido.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer))
        Me.PnlCardVencido.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PnlCardVencido.Size = New System.Drawing.Size(182, 60)
        Me.PnlCardVencido.Margin = New System.Windows.Forms.Padding(0, 0, 0, 6)
        Me.PnlCardVencido.Name = "PnlCardVencido"
        Me.PnlCardVencido.Padding = New System.Windows.Forms.Padding(6)
        Me.PnlCardVencido.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblCardVencidoTit, Me.lblCardVencidoVal})
        '
        'lblCardVencidoTit
        '
        Me.lblCardVencidoTit.Text = "VENCIDO"
        Me.lblCardVencidoTit.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblCardVencidoTit.Location = New System.Drawing.Point(6, 4)
        Me.lblCardVencidoTit.AutoSize = True
        '
        'lblCardVencidoVal
        '
        Me.lblCardVencidoVal.Text = "S/ 0.00"
        Me.lblCardVencidoVal.Font = New System.Drawing.Font("Segoe UI", 13.0!, System.Drawing.FontStyle.Bold)
        Me.lblCardVencidoVal.ForeColor = System.Drawing.Color.DarkRed
        Me.lblCardVencidoVal.Location = New System.Drawing.Point(6, 22)
        Me.lblCardVencidoVal.AutoSize = True
        '
        'PnlCardPorVencer
        '
        Me.PnlCardPorVencer.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(243, Byte), Integer), CType(CType(200, Byte), Integer))
        Me.PnlCardPorVencer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PnlCardPorVencer.Size = New System.Drawing.Size(182, 60)
        Me.PnlCardPorVencer.Margin = New System.Windows.Forms.Padding(0, 0, 0, 6)
        Me.PnlCardPorVencer.Name = "PnlCardPorVencer"
        Me.PnlCardPorVencer.Padding = New System.Windows.Forms.Padding(6)
        Me.PnlCardPorVencer.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblCardPorVencerTit, Me.lblCardPorVencerVal})
        '
        'lblCardPorVencerTit
        '
        Me.lblCardPorVencerTit.Text = "POR VENCER (7d)"
        Me.lblCardPorVencerTit.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblCardPorVencerTit.Location = New System.Drawing.Point(6, 4)
        Me.lblCardPorVencerTit.AutoSize = True
        '
        'lblCardPorVencerVal
        '
        Me.lblCardPorVencerVal.Text = "S/ 0.00"
        Me.lblCardPorVencerVal.Font = New System.Drawing.Font("Segoe UI", 13.0!, System.Drawing.FontStyle.Bold)
        Me.lblCardPorVencerVal.ForeColor = System.Drawing.Color.DarkOrange
        Me.lblCardPorVencerVal.Location = New System.Drawing.Point(6, 22)
        Me.lblCardPorVencerVal.AutoSize = True
        '
        'PnlCardSinFecha
        '
        Me.PnlCardSinFecha.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer))
        Me.PnlCardSinFecha.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PnlCardSinFecha.Size = New System.Drawing.Size(182, 60)
        Me.PnlCardSinFecha.Margin = New System.Windows.Forms.Padding(0, 0, 0, 6)
        Me.PnlCardSinFecha.Name = "PnlCardSinFecha"
        Me.PnlCardSinFecha.Padding = New System.Windows.Forms.Padding(6)
        Me.PnlCardSinFecha.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblCardSinFechaTit, Me.lblCardSinFechaVal})
        '
        'lblCardSinFechaTit
        '
        Me.lblCardSinFechaTit.Text = "SIN FECHA VENC."
        Me.lblCardSinFechaTit.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblCardSinFechaTit.Location = New System.Drawing.Point(6, 4)
        Me.lblCardSinFechaTit.AutoSize = True
        '
        'lblCardSinFechaVal
        '
        Me.lblCardSinFechaVal.Text = "S/ 0.00"
        Me.lblCardSinFechaVal.Font = New System.Drawing.Font("Segoe UI", 13.0!, System.Drawing.FontStyle.Bold)
        Me.lblCardSinFechaVal.ForeColor = System.Drawing.Color.DimGray
        Me.lblCardSinFechaVal.Location = New System.Drawing.Point(6, 22)
        Me.lblCardSinFechaVal.AutoSize = True
        '
        'PnlCardTotal
        '
        Me.PnlCardTotal.BackColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.PnlCardTotal.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PnlCardTotal.Size = New System.Drawing.Size(182, 60)
        Me.PnlCardTotal.Margin = New System.Windows.Forms.Padding(0, 0, 0, 6)
        Me.PnlCardTotal.Name = "PnlCardTotal"
        Me.PnlCardTotal.Padding = New System.Windows.Forms.Padding(6)
        Me.PnlCardTotal.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblCardTotalTit, Me.lblCardTotalVal})
        '
        'lblCardTotalTit
        '
        Me.lblCardTotalTit.Text = "TOTAL PENDIENTE"
        Me.lblCardTotalTit.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblCardTotalTit.Location = New System.Drawing.Point(6, 4)
        Me.lblCardTotalTit.AutoSize = True
        '
        'lblCardTotalVal
        '
        Me.lblCardTotalVal.Text = "S/ 0.00"
        Me.lblCardTotalVal.Font = New System.Drawing.Font("Segoe UI", 13.0!, System.Drawing.FontStyle.Bold)
        Me.lblCardTotalVal.ForeColor = System.Drawing.Color.DarkBlue
        Me.lblCardTotalVal.Location = New System.Drawing.Point(6, 22)
        Me.lblCardTotalVal.AutoSize = True
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        '
        'btnSincronizar
        '
        Me.btnSincronizar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnSincronizar.Name = "btnSincronizar"
        Me.btnSincronizar.Text = "Sincronizar pagos"
        Me.btnSincronizar.ToolTipText = "Recalcula saldos y estado de todos los documentos. Reprocesa compensaciones de N" & _
    "C pendientes."
        Me.btnSincronizar.ForeColor = System.Drawing.Color.DarkGreen
        '
        'LstCxP
        '
        Me.LstCxP.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LstCxP.FullRowSelect = True
        Me.LstCxP.GridLines = True
        Me.LstCxP.HideSelection = False
        Me.LstCxP.MultiSelect = False
        Me.LstCxP.Name = "LstCxP"
        Me.LstCxP.UseCompatibleStateImageBehavior = False
        Me.LstCxP.View = System.Windows.Forms.View.Details
        '
        'PnlPagos
        '
        Me.PnlPagos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PnlPagos.Controls.AddRange(New System.Windows.Forms.Control() {Me.LstPagos, Me.lblHistorialTit})
        Me.PnlPagos.Name = "PnlPagos"
        '
        'lblHistorialTit
        '
        Me.lblHistorialTit.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblHistorialTit.Text = "  Historial de pagos del documento seleccionado"
        Me.lblHistorialTit.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblHistorialTit.Height = 22
        Me.lblHistorialTit.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(240, Byte), Integer))
        '
        'LstPagos
        '
        Me.LstPagos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LstPagos.FullRowSelect = True
        Me.LstPagos.GridLines = True
        Me.LstPagos.Name = "LstPagos"
        Me.LstPagos.UseCompatibleStateImageBehavior = False
        Me.LstPagos.View = System.Windows.Forms.View.Details
        '
        'frmCuentasxPagar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1000, 627)
        Me.Controls.Add(Me.SplitMain)
        Me.Controls.Add(Me.PnlBusqueda)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "frmCuentasxPagar"
        Me.Text = "Cuentas por Pagar"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.PnlBusqueda.ResumeLayout(False)
        Me.PnlBusqueda.PerformLayout()
        Me.SplitMain.Panel1.ResumeLayout(False)
        Me.SplitMain.Panel2.ResumeLayout(False)
        CType(Me.SplitMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitMain.ResumeLayout(False)
        Me.PnlResumen.ResumeLayout(False)
        Me.PnlCardVencido.ResumeLayout(False)
        Me.PnlCardPorVencer.ResumeLayout(False)
        Me.PnlCardTotal.ResumeLayout(False)
        Me.PnlPagos.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents btnRegistrarPago As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnAnularPago As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnActualizarCxP As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnSincronizar As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnCompensarCxC As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnActTipoCambio As System.Windows.Forms.ToolStripButton
    Friend WithEvents PnlBusqueda As System.Windows.Forms.Panel
    Friend WithEvents lblFiltroAlerta As System.Windows.Forms.Label
    Friend WithEvents cboFiltroAlerta As System.Windows.Forms.ComboBox
    Friend WithEvents lblBuscar As System.Windows.Forms.Label
    Friend WithEvents txtBuscar As System.Windows.Forms.TextBox
    Friend WithEvents SplitMain As System.Windows.Forms.SplitContainer
    Friend WithEvents PnlResumen As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents PnlCardVencido As System.Windows.Forms.Panel
    Friend WithEvents lblCardVencidoTit As System.Windows.Forms.Label
    Friend WithEvents lblCardVencidoVal As System.Windows.Forms.Label
    Friend WithEvents PnlCardPorVencer As System.Windows.Forms.Panel
    Friend WithEvents lblCardPorVencerTit As System.Windows.Forms.Label
    Friend WithEvents lblCardPorVencerVal As System.Windows.Forms.Label
    Friend WithEvents PnlCardSinFecha As System.Windows.Forms.Panel
    Friend WithEvents lblCardSinFechaTit As System.Windows.Forms.Label
    Friend WithEvents lblCardSinFechaVal As System.Windows.Forms.Label
    Friend WithEvents PnlCardTotal As System.Windows.Forms.Panel
    Friend WithEvents lblCardTotalTit As System.Windows.Forms.Label
    Friend WithEvents lblCardTotalVal As System.Windows.Forms.Label
    Friend WithEvents LstCxP As System.Windows.Forms.ListView
    Friend WithEvents PnlPagos As System.Windows.Forms.Panel
    Friend WithEvents lblHistorialTit As System.Windows.Forms.Label
    Friend WithEvents LstPagos As System.Windows.Forms.ListView

End Class
