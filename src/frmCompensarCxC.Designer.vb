<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmCompensarCxC
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.PnlTop = New System.Windows.Forms.Panel()
        Me.lblTitulo = New System.Windows.Forms.Label()
        Me.PnlInfo = New System.Windows.Forms.Panel()
        Me.lblDocCompra = New System.Windows.Forms.Label()
        Me.lblSaldoCompra = New System.Windows.Forms.Label()
        Me.lblProveedor = New System.Windows.Forms.Label()
        Me.LstCxCobrar = New System.Windows.Forms.ListView()
        Me.lblListaTit = New System.Windows.Forms.Label()
        Me.PnlMonto = New System.Windows.Forms.Panel()
        Me.lblMontoTit = New System.Windows.Forms.Label()
        Me.txtMonto = New System.Windows.Forms.TextBox()
        Me.lblFechaTit = New System.Windows.Forms.Label()
        Me.dtpFecha = New System.Windows.Forms.DateTimePicker()
        Me.lblObsTit = New System.Windows.Forms.Label()
        Me.txtObservacion = New System.Windows.Forms.TextBox()
        Me.PnlBotones = New System.Windows.Forms.Panel()
        Me.btnGuardar = New System.Windows.Forms.Button()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.PnlTop.SuspendLayout()
        Me.PnlInfo.SuspendLayout()
        Me.PnlMonto.SuspendLayout()
        Me.PnlBotones.SuspendLayout()
        Me.SuspendLayout()
        '
        'PnlTop
        '
        Me.PnlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlTop.Height = 44
        Me.PnlTop.BackColor = System.Drawing.Color.FromArgb(30, 80, 160)
        Me.PnlTop.Controls.Add(Me.lblTitulo)
        Me.PnlTop.Name = "PnlTop"
        '
        'lblTitulo
        '
        Me.lblTitulo.AutoSize = True
        Me.lblTitulo.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitulo.ForeColor = System.Drawing.Color.White
        Me.lblTitulo.Location = New System.Drawing.Point(12, 10)
        Me.lblTitulo.Text = "Comercio Compensado"
        Me.lblTitulo.Name = "lblTitulo"
        '
        'PnlInfo
        '
        Me.PnlInfo.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnlInfo.Height = 70
        Me.PnlInfo.BackColor = System.Drawing.Color.FromArgb(240, 244, 255)
        Me.PnlInfo.Padding = New System.Windows.Forms.Padding(10, 6, 10, 6)
        Me.PnlInfo.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblProveedor, Me.lblDocCompra, Me.lblSaldoCompra})
        Me.PnlInfo.Name = "PnlInfo"
        '
        'lblProveedor
        '
        Me.lblProveedor.AutoSize = True
        Me.lblProveedor.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblProveedor.Location = New System.Drawing.Point(10, 10)
        Me.lblProveedor.ForeColor = System.Drawing.Color.FromArgb(30, 80, 160)
        Me.lblProveedor.Text = "Proveedor:"
        Me.lblProveedor.Name = "lblProveedor"
        '
        'lblDocCompra
        '
        Me.lblDocCompra.AutoSize = True
        Me.lblDocCompra.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblDocCompra.Location = New System.Drawing.Point(10, 32)
        Me.lblDocCompra.Text = "Documento de compra:"
        Me.lblDocCompra.Name = "lblDocCompra"
        '
        'lblSaldoCompra
        '
        Me.lblSaldoCompra.AutoSize = True
        Me.lblSaldoCompra.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblSaldoCompra.Location = New System.Drawing.Point(300, 32)
        Me.lblSaldoCompra.Text = "Saldo pendiente: S/ 0.00"
        Me.lblSaldoCompra.Name = "lblSaldoCompra"
        '
        'lblListaTit
        '
        Me.lblListaTit.AutoSize = True
        Me.lblListaTit.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblListaTit.Location = New System.Drawing.Point(12, 126)
        Me.lblListaTit.Text = "Documentos pendientes de cobro al mismo proveedor/cliente:"
        Me.lblListaTit.Name = "lblListaTit"
        '
        'LstCxCobrar
        '
        Me.LstCxCobrar.FullRowSelect = True
        Me.LstCxCobrar.GridLines = True
        Me.LstCxCobrar.HideSelection = False
        Me.LstCxCobrar.MultiSelect = False
        Me.LstCxCobrar.View = System.Windows.Forms.View.Details
        Me.LstCxCobrar.Location = New System.Drawing.Point(12, 148)
        Me.LstCxCobrar.Size = New System.Drawing.Size(660, 180)
        Me.LstCxCobrar.Name = "LstCxCobrar"
        Me.LstCxCobrar.TabIndex = 0
        '
        'PnlMonto
        '
        Me.PnlMonto.Location = New System.Drawing.Point(12, 340)
        Me.PnlMonto.Size = New System.Drawing.Size(660, 100)
        Me.PnlMonto.Name = "PnlMonto"
        Me.PnlMonto.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblMontoTit, Me.txtMonto, Me.lblFechaTit, Me.dtpFecha, Me.lblObsTit, Me.txtObservacion})
        '
        'lblMontoTit
        '
        Me.lblMontoTit.AutoSize = True
        Me.lblMontoTit.Location = New System.Drawing.Point(0, 10)
        Me.lblMontoTit.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblMontoTit.Text = "Monto a compensar:"
        Me.lblMontoTit.Name = "lblMontoTit"
        '
        'txtMonto
        '
        Me.txtMonto.Location = New System.Drawing.Point(130, 7)
        Me.txtMonto.Size = New System.Drawing.Size(120, 24)
        Me.txtMonto.TabIndex = 1
        Me.txtMonto.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtMonto.Name = "txtMonto"
        '
        'lblFechaTit
        '
        Me.lblFechaTit.AutoSize = True
        Me.lblFechaTit.Location = New System.Drawing.Point(270, 10)
        Me.lblFechaTit.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblFechaTit.Text = "Fecha:"
        Me.lblFechaTit.Name = "lblFechaTit"
        '
        'dtpFecha
        '
        Me.dtpFecha.Location = New System.Drawing.Point(315, 7)
        Me.dtpFecha.Size = New System.Drawing.Size(140, 24)
        Me.dtpFecha.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtpFecha.Name = "dtpFecha"
        Me.dtpFecha.TabIndex = 2
        '
        'lblObsTit
        '
        Me.lblObsTit.AutoSize = True
        Me.lblObsTit.Location = New System.Drawing.Point(0, 48)
        Me.lblObsTit.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblObsTit.Text = "Observación:"
        Me.lblObsTit.Name = "lblObsTit"
        '
        'txtObservacion
        '
        Me.txtObservacion.Location = New System.Drawing.Point(130, 45)
        Me.txtObservacion.Size = New System.Drawing.Size(530, 24)
        Me.txtObservacion.TabIndex = 3
        Me.txtObservacion.Name = "txtObservacion"
        '
        'PnlBotones
        '
        Me.PnlBotones.Location = New System.Drawing.Point(12, 450)
        Me.PnlBotones.Size = New System.Drawing.Size(660, 44)
        Me.PnlBotones.Name = "PnlBotones"
        Me.PnlBotones.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnGuardar, Me.btnCancelar})
        '
        'btnGuardar
        '
        Me.btnGuardar.Location = New System.Drawing.Point(490, 6)
        Me.btnGuardar.Size = New System.Drawing.Size(80, 30)
        Me.btnGuardar.Text = "Registrar"
        Me.btnGuardar.TabIndex = 0
        Me.btnGuardar.BackColor = System.Drawing.Color.FromArgb(30, 80, 160)
        Me.btnGuardar.ForeColor = System.Drawing.Color.White
        Me.btnGuardar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnGuardar.Name = "btnGuardar"
        '
        'btnCancelar
        '
        Me.btnCancelar.Location = New System.Drawing.Point(580, 6)
        Me.btnCancelar.Size = New System.Drawing.Size(80, 30)
        Me.btnCancelar.Text = "Cancelar"
        Me.btnCancelar.TabIndex = 1
        Me.btnCancelar.Name = "btnCancelar"
        '
        'frmCompensarCxC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(684, 506)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.PnlTop, Me.PnlInfo, Me.lblListaTit, Me.LstCxCobrar, Me.PnlMonto, Me.PnlBotones})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Comercio Compensado"
        Me.Name = "frmCompensarCxC"
        Me.PnlTop.ResumeLayout(False)
        Me.PnlTop.PerformLayout()
        Me.PnlInfo.ResumeLayout(False)
        Me.PnlInfo.PerformLayout()
        Me.PnlMonto.ResumeLayout(False)
        Me.PnlMonto.PerformLayout()
        Me.PnlBotones.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents PnlTop As System.Windows.Forms.Panel
    Friend WithEvents lblTitulo As System.Windows.Forms.Label
    Friend WithEvents PnlInfo As System.Windows.Forms.Panel
    Friend WithEvents lblProveedor As System.Windows.Forms.Label
    Friend WithEvents lblDocCompra As System.Windows.Forms.Label
    Friend WithEvents lblSaldoCompra As System.Windows.Forms.Label
    Friend WithEvents lblListaTit As System.Windows.Forms.Label
    Friend WithEvents LstCxCobrar As System.Windows.Forms.ListView
    Friend WithEvents PnlMonto As System.Windows.Forms.Panel
    Friend WithEvents lblMontoTit As System.Windows.Forms.Label
    Friend WithEvents txtMonto As System.Windows.Forms.TextBox
    Friend WithEvents lblFechaTit As System.Windows.Forms.Label
    Friend WithEvents dtpFecha As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblObsTit As System.Windows.Forms.Label
    Friend WithEvents txtObservacion As System.Windows.Forms.TextBox
    Friend WithEvents PnlBotones As System.Windows.Forms.Panel
    Friend WithEvents btnGuardar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button

End Class
