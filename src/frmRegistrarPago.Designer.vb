<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRegistrarPago
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblSaldoTit As Label
    Friend WithEvents lblSaldoVal As Label
    Friend WithEvents lblFechaPago As Label
    Friend WithEvents dtpFechaPago As DateTimePicker
    Friend WithEvents lblMonto As Label
    Friend WithEvents txtMonto As TextBox
    Friend WithEvents lblTipoPago As Label
    Friend WithEvents cboTipoPago As ComboBox
    Friend WithEvents lblNotaCredito As Label
    Friend WithEvents cboNotaCredito As ComboBox
    Friend WithEvents lblCuenta As Label
    Friend WithEvents cboCuenta As ComboBox
    Friend WithEvents lblReferencia As Label
    Friend WithEvents txtReferencia As TextBox
    Friend WithEvents btnGuardar As Button
    Friend WithEvents btnCancelar As Button

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblSaldoTit = New System.Windows.Forms.Label()
        Me.lblSaldoVal = New System.Windows.Forms.Label()
        Me.lblFechaPago = New System.Windows.Forms.Label()
        Me.dtpFechaPago = New System.Windows.Forms.DateTimePicker()
        Me.lblMonto = New System.Windows.Forms.Label()
        Me.txtMonto = New System.Windows.Forms.TextBox()
        Me.lblTipoPago = New System.Windows.Forms.Label()
        Me.cboTipoPago = New System.Windows.Forms.ComboBox()
        Me.lblNotaCredito = New System.Windows.Forms.Label()
        Me.cboNotaCredito = New System.Windows.Forms.ComboBox()
        Me.lblCuenta = New System.Windows.Forms.Label()
        Me.cboCuenta = New System.Windows.Forms.ComboBox()
        Me.lblReferencia = New System.Windows.Forms.Label()
        Me.txtReferencia = New System.Windows.Forms.TextBox()
        Me.btnGuardar = New System.Windows.Forms.Button()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblSaldoTit
        '
        Me.lblSaldoTit.AutoSize = True
        Me.lblSaldoTit.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblSaldoTit.Location = New System.Drawing.Point(10, 15)
        Me.lblSaldoTit.Name = "lblSaldoTit"
        Me.lblSaldoTit.Text = "Saldo pendiente:"
        '
        'lblSaldoVal
        '
        Me.lblSaldoVal.AutoSize = True
        Me.lblSaldoVal.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblSaldoVal.ForeColor = System.Drawing.Color.DarkRed
        Me.lblSaldoVal.Location = New System.Drawing.Point(140, 15)
        Me.lblSaldoVal.Name = "lblSaldoVal"
        Me.lblSaldoVal.Text = "S/ 0.00"
        '
        'lblFechaPago
        '
        Me.lblFechaPago.AutoSize = True
        Me.lblFechaPago.Location = New System.Drawing.Point(10, 47)
        Me.lblFechaPago.Name = "lblFechaPago"
        Me.lblFechaPago.Text = "Fecha pago:"
        '
        'dtpFechaPago
        '
        Me.dtpFechaPago.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFechaPago.Location = New System.Drawing.Point(140, 44)
        Me.dtpFechaPago.Name = "dtpFechaPago"
        Me.dtpFechaPago.Size = New System.Drawing.Size(120, 23)
        Me.dtpFechaPago.TabIndex = 0
        '
        'lblMonto
        '
        Me.lblMonto.AutoSize = True
        Me.lblMonto.Location = New System.Drawing.Point(10, 77)
        Me.lblMonto.Name = "lblMonto"
        Me.lblMonto.Text = "Monto S/:"
        '
        'txtMonto
        '
        Me.txtMonto.Location = New System.Drawing.Point(140, 74)
        Me.txtMonto.Name = "txtMonto"
        Me.txtMonto.Size = New System.Drawing.Size(120, 23)
        Me.txtMonto.TabIndex = 1
        Me.txtMonto.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblTipoPago
        '
        Me.lblTipoPago.AutoSize = True
        Me.lblTipoPago.Location = New System.Drawing.Point(10, 107)
        Me.lblTipoPago.Name = "lblTipoPago"
        Me.lblTipoPago.Text = "Tipo pago:"
        '
        'cboTipoPago
        '
        Me.cboTipoPago.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTipoPago.FormattingEnabled = True
        Me.cboTipoPago.Location = New System.Drawing.Point(140, 104)
        Me.cboTipoPago.Name = "cboTipoPago"
        Me.cboTipoPago.Size = New System.Drawing.Size(220, 23)
        Me.cboTipoPago.TabIndex = 2
        '
        'lblNotaCredito
        '
        Me.lblNotaCredito.AutoSize = True
        Me.lblNotaCredito.Location = New System.Drawing.Point(10, 137)
        Me.lblNotaCredito.Name = "lblNotaCredito"
        Me.lblNotaCredito.Text = "Nota de crédito:"
        Me.lblNotaCredito.Visible = False
        '
        'cboNotaCredito
        '
        Me.cboNotaCredito.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNotaCredito.FormattingEnabled = True
        Me.cboNotaCredito.Location = New System.Drawing.Point(140, 134)
        Me.cboNotaCredito.Name = "cboNotaCredito"
        Me.cboNotaCredito.Size = New System.Drawing.Size(280, 23)
        Me.cboNotaCredito.TabIndex = 3
        Me.cboNotaCredito.Visible = False
        '
        'lblCuenta
        '
        Me.lblCuenta.AutoSize = True
        Me.lblCuenta.Location = New System.Drawing.Point(10, 167)
        Me.lblCuenta.Name = "lblCuenta"
        Me.lblCuenta.Text = "Cuenta bancaria:"
        '
        'cboCuenta
        '
        Me.cboCuenta.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCuenta.FormattingEnabled = True
        Me.cboCuenta.Location = New System.Drawing.Point(140, 164)
        Me.cboCuenta.Name = "cboCuenta"
        Me.cboCuenta.Size = New System.Drawing.Size(280, 23)
        Me.cboCuenta.TabIndex = 3
        '
        'lblReferencia
        '
        Me.lblReferencia.AutoSize = True
        Me.lblReferencia.Location = New System.Drawing.Point(10, 197)
        Me.lblReferencia.Name = "lblReferencia"
        Me.lblReferencia.Text = "Referencia / N° op.:"
        '
        'txtReferencia
        '
        Me.txtReferencia.Location = New System.Drawing.Point(140, 194)
        Me.txtReferencia.Name = "txtReferencia"
        Me.txtReferencia.Size = New System.Drawing.Size(280, 23)
        Me.txtReferencia.TabIndex = 4
        '
        'btnGuardar
        '
        Me.btnGuardar.Location = New System.Drawing.Point(210, 236)
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(100, 30)
        Me.btnGuardar.TabIndex = 5
        Me.btnGuardar.Text = "💾 Guardar"
        Me.btnGuardar.UseVisualStyleBackColor = True
        '
        'btnCancelar
        '
        Me.btnCancelar.Location = New System.Drawing.Point(320, 236)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(100, 30)
        Me.btnCancelar.TabIndex = 6
        Me.btnCancelar.Text = "✖ Cancelar"
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'frmRegistrarPago
        '
        Me.AcceptButton = Me.btnGuardar
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancelar
        Me.ClientSize = New System.Drawing.Size(440, 280)
        Me.Controls.Add(Me.lblSaldoTit)
        Me.Controls.Add(Me.lblSaldoVal)
        Me.Controls.Add(Me.lblFechaPago)
        Me.Controls.Add(Me.dtpFechaPago)
        Me.Controls.Add(Me.lblMonto)
        Me.Controls.Add(Me.txtMonto)
        Me.Controls.Add(Me.lblTipoPago)
        Me.Controls.Add(Me.cboTipoPago)
        Me.Controls.Add(Me.lblNotaCredito)
        Me.Controls.Add(Me.cboNotaCredito)
        Me.Controls.Add(Me.lblCuenta)
        Me.Controls.Add(Me.cboCuenta)
        Me.Controls.Add(Me.lblReferencia)
        Me.Controls.Add(Me.txtReferencia)
        Me.Controls.Add(Me.btnGuardar)
        Me.Controls.Add(Me.btnCancelar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRegistrarPago"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Registrar pago"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
