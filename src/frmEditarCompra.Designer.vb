Partial Friend Class frmEditarCompra
    Inherits Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblProveedor As Label
    Friend WithEvents txtProveedor As TextBox
    Friend WithEvents lblRUC As Label
    Friend WithEvents txtRUC As TextBox
    Friend WithEvents lblTipoDoc As Label
    Friend WithEvents cboTipoDoc As ComboBox
    Friend WithEvents lblSerie As Label
    Friend WithEvents txtSerie As TextBox
    Friend WithEvents lblNumero As Label
    Friend WithEvents txtNumero As TextBox
    Friend WithEvents lblFechaEmision As Label
    Friend WithEvents dtpFechaEmision As DateTimePicker
    Friend WithEvents lblFechaVence As Label
    Friend WithEvents dtpFechaVence As DateTimePicker
    Friend WithEvents lblMoneda As Label
    Friend WithEvents cboMoneda As ComboBox
    Friend WithEvents lblSubtotal As Label
    Friend WithEvents txtSubtotal As TextBox
    Friend WithEvents lblIGV As Label
    Friend WithEvents txtIGV As TextBox
    Friend WithEvents lblTotal As Label
    Friend WithEvents txtTotal As TextBox
    Friend WithEvents lblObservaciones As Label
    Friend WithEvents txtObservaciones As TextBox
    Friend WithEvents btnGuardar As Button
    Friend WithEvents btnCancelar As Button

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblProveedor = New System.Windows.Forms.Label()
        Me.txtProveedor = New System.Windows.Forms.TextBox()
        Me.lblRUC = New System.Windows.Forms.Label()
        Me.txtRUC = New System.Windows.Forms.TextBox()
        Me.lblTipoDoc = New System.Windows.Forms.Label()
        Me.cboTipoDoc = New System.Windows.Forms.ComboBox()
        Me.lblSerie = New System.Windows.Forms.Label()
        Me.txtSerie = New System.Windows.Forms.TextBox()
        Me.lblNumero = New System.Windows.Forms.Label()
        Me.txtNumero = New System.Windows.Forms.TextBox()
        Me.lblFechaEmision = New System.Windows.Forms.Label()
        Me.dtpFechaEmision = New System.Windows.Forms.DateTimePicker()
        Me.lblFechaVence = New System.Windows.Forms.Label()
        Me.dtpFechaVence = New System.Windows.Forms.DateTimePicker()
        Me.lblMoneda = New System.Windows.Forms.Label()
        Me.cboMoneda = New System.Windows.Forms.ComboBox()
        Me.lblSubtotal = New System.Windows.Forms.Label()
        Me.txtSubtotal = New System.Windows.Forms.TextBox()
        Me.lblIGV = New System.Windows.Forms.Label()
        Me.txtIGV = New System.Windows.Forms.TextBox()
        Me.lblTotal = New System.Windows.Forms.Label()
        Me.txtTotal = New System.Windows.Forms.TextBox()
        Me.lblObservaciones = New System.Windows.Forms.Label()
        Me.txtObservaciones = New System.Windows.Forms.TextBox()
        Me.btnGuardar = New System.Windows.Forms.Button()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblProveedor
        '
        Me.lblProveedor.AutoSize = True
        Me.lblProveedor.Location = New System.Drawing.Point(10, 15)
        Me.lblProveedor.Name = "lblProveedor"
        Me.lblProveedor.Text = "Proveedor:"
        '
        'txtProveedor
        '
        Me.txtProveedor.Location = New System.Drawing.Point(90, 12)
        Me.txtProveedor.Name = "txtProveedor"
        Me.txtProveedor.Size = New System.Drawing.Size(280, 23)
        Me.txtProveedor.TabIndex = 0
        '
        'lblRUC
        '
        Me.lblRUC.AutoSize = True
        Me.lblRUC.Location = New System.Drawing.Point(380, 15)
        Me.lblRUC.Name = "lblRUC"
        Me.lblRUC.Text = "RUC:"
        '
        'txtRUC
        '
        Me.txtRUC.Location = New System.Drawing.Point(420, 12)
        Me.txtRUC.Name = "txtRUC"
        Me.txtRUC.Size = New System.Drawing.Size(90, 23)
        Me.txtRUC.TabIndex = 1
        '
        'lblTipoDoc
        '
        Me.lblTipoDoc.AutoSize = True
        Me.lblTipoDoc.Location = New System.Drawing.Point(10, 45)
        Me.lblTipoDoc.Name = "lblTipoDoc"
        Me.lblTipoDoc.Text = "Tipo doc:"
        '
        'cboTipoDoc
        '
        Me.cboTipoDoc.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTipoDoc.FormattingEnabled = True
        Me.cboTipoDoc.Location = New System.Drawing.Point(90, 42)
        Me.cboTipoDoc.Name = "cboTipoDoc"
        Me.cboTipoDoc.Size = New System.Drawing.Size(160, 23)
        Me.cboTipoDoc.TabIndex = 2
        '
        'lblSerie
        '
        Me.lblSerie.AutoSize = True
        Me.lblSerie.Location = New System.Drawing.Point(265, 45)
        Me.lblSerie.Name = "lblSerie"
        Me.lblSerie.Text = "Serie:"
        '
        'txtSerie
        '
        Me.txtSerie.Location = New System.Drawing.Point(310, 42)
        Me.txtSerie.Name = "txtSerie"
        Me.txtSerie.Size = New System.Drawing.Size(80, 23)
        Me.txtSerie.TabIndex = 3
        '
        'lblNumero
        '
        Me.lblNumero.AutoSize = True
        Me.lblNumero.Location = New System.Drawing.Point(400, 45)
        Me.lblNumero.Name = "lblNumero"
        Me.lblNumero.Text = "Número:"
        '
        'txtNumero
        '
        Me.txtNumero.Location = New System.Drawing.Point(455, 42)
        Me.txtNumero.Name = "txtNumero"
        Me.txtNumero.Size = New System.Drawing.Size(60, 23)
        Me.txtNumero.TabIndex = 4
        '
        'lblFechaEmision
        '
        Me.lblFechaEmision.AutoSize = True
        Me.lblFechaEmision.Location = New System.Drawing.Point(10, 75)
        Me.lblFechaEmision.Name = "lblFechaEmision"
        Me.lblFechaEmision.Text = "F. Emisión:"
        '
        'dtpFechaEmision
        '
        Me.dtpFechaEmision.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFechaEmision.Location = New System.Drawing.Point(90, 72)
        Me.dtpFechaEmision.Name = "dtpFechaEmision"
        Me.dtpFechaEmision.Size = New System.Drawing.Size(120, 23)
        Me.dtpFechaEmision.TabIndex = 5
        '
        'lblFechaVence
        '
        Me.lblFechaVence.AutoSize = True
        Me.lblFechaVence.Location = New System.Drawing.Point(225, 75)
        Me.lblFechaVence.Name = "lblFechaVence"
        Me.lblFechaVence.Text = "F. Vencimiento:"
        '
        'dtpFechaVence
        '
        Me.dtpFechaVence.Checked = False
        Me.dtpFechaVence.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFechaVence.Location = New System.Drawing.Point(325, 72)
        Me.dtpFechaVence.Name = "dtpFechaVence"
        Me.dtpFechaVence.ShowCheckBox = True
        Me.dtpFechaVence.Size = New System.Drawing.Size(185, 23)
        Me.dtpFechaVence.TabIndex = 6
        '
        'lblMoneda
        '
        Me.lblMoneda.AutoSize = True
        Me.lblMoneda.Location = New System.Drawing.Point(10, 105)
        Me.lblMoneda.Name = "lblMoneda"
        Me.lblMoneda.Text = "Moneda:"
        '
        'cboMoneda
        '
        Me.cboMoneda.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMoneda.FormattingEnabled = True
        Me.cboMoneda.Location = New System.Drawing.Point(90, 102)
        Me.cboMoneda.Name = "cboMoneda"
        Me.cboMoneda.Size = New System.Drawing.Size(70, 23)
        Me.cboMoneda.TabIndex = 7
        '
        'lblSubtotal
        '
        Me.lblSubtotal.AutoSize = True
        Me.lblSubtotal.Location = New System.Drawing.Point(175, 105)
        Me.lblSubtotal.Name = "lblSubtotal"
        Me.lblSubtotal.Text = "Subtotal:"
        '
        'txtSubtotal
        '
        Me.txtSubtotal.Location = New System.Drawing.Point(240, 102)
        Me.txtSubtotal.Name = "txtSubtotal"
        Me.txtSubtotal.Size = New System.Drawing.Size(90, 23)
        Me.txtSubtotal.TabIndex = 8
        Me.txtSubtotal.Text = "0.00"
        Me.txtSubtotal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblIGV
        '
        Me.lblIGV.AutoSize = True
        Me.lblIGV.Location = New System.Drawing.Point(340, 105)
        Me.lblIGV.Name = "lblIGV"
        Me.lblIGV.Text = "IGV:"
        '
        'txtIGV
        '
        Me.txtIGV.Location = New System.Drawing.Point(380, 102)
        Me.txtIGV.Name = "txtIGV"
        Me.txtIGV.Size = New System.Drawing.Size(80, 23)
        Me.txtIGV.TabIndex = 9
        Me.txtIGV.Text = "0.00"
        Me.txtIGV.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblTotal
        '
        Me.lblTotal.AutoSize = True
        Me.lblTotal.Location = New System.Drawing.Point(10, 135)
        Me.lblTotal.Name = "lblTotal"
        Me.lblTotal.Text = "Total:"
        '
        'txtTotal
        '
        Me.txtTotal.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.txtTotal.Location = New System.Drawing.Point(60, 132)
        Me.txtTotal.Name = "txtTotal"
        Me.txtTotal.Size = New System.Drawing.Size(110, 23)
        Me.txtTotal.TabIndex = 10
        Me.txtTotal.Text = "0.00"
        Me.txtTotal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblObservaciones
        '
        Me.lblObservaciones.AutoSize = True
        Me.lblObservaciones.Location = New System.Drawing.Point(10, 165)
        Me.lblObservaciones.Name = "lblObservaciones"
        Me.lblObservaciones.Text = "Observaciones:"
        '
        'txtObservaciones
        '
        Me.txtObservaciones.Location = New System.Drawing.Point(10, 183)
        Me.txtObservaciones.Multiline = True
        Me.txtObservaciones.Name = "txtObservaciones"
        Me.txtObservaciones.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtObservaciones.Size = New System.Drawing.Size(500, 55)
        Me.txtObservaciones.TabIndex = 11
        '
        'btnGuardar
        '
        Me.btnGuardar.Location = New System.Drawing.Point(320, 255)
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(90, 30)
        Me.btnGuardar.TabIndex = 12
        Me.btnGuardar.Text = "💾 Guardar"
        Me.btnGuardar.UseVisualStyleBackColor = True
        '
        'btnCancelar
        '
        Me.btnCancelar.Location = New System.Drawing.Point(420, 255)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(90, 30)
        Me.btnCancelar.TabIndex = 13
        Me.btnCancelar.Text = "✖ Cancelar"
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'frmEditarCompra
        '
        Me.AcceptButton = Me.btnGuardar
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancelar
        Me.ClientSize = New System.Drawing.Size(524, 298)
        Me.Controls.Add(Me.lblProveedor)
        Me.Controls.Add(Me.txtProveedor)
        Me.Controls.Add(Me.lblRUC)
        Me.Controls.Add(Me.txtRUC)
        Me.Controls.Add(Me.lblTipoDoc)
        Me.Controls.Add(Me.cboTipoDoc)
        Me.Controls.Add(Me.lblSerie)
        Me.Controls.Add(Me.txtSerie)
        Me.Controls.Add(Me.lblNumero)
        Me.Controls.Add(Me.txtNumero)
        Me.Controls.Add(Me.lblFechaEmision)
        Me.Controls.Add(Me.dtpFechaEmision)
        Me.Controls.Add(Me.lblFechaVence)
        Me.Controls.Add(Me.dtpFechaVence)
        Me.Controls.Add(Me.lblMoneda)
        Me.Controls.Add(Me.cboMoneda)
        Me.Controls.Add(Me.lblSubtotal)
        Me.Controls.Add(Me.txtSubtotal)
        Me.Controls.Add(Me.lblIGV)
        Me.Controls.Add(Me.txtIGV)
        Me.Controls.Add(Me.lblTotal)
        Me.Controls.Add(Me.txtTotal)
        Me.Controls.Add(Me.lblObservaciones)
        Me.Controls.Add(Me.txtObservaciones)
        Me.Controls.Add(Me.btnGuardar)
        Me.Controls.Add(Me.btnCancelar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEditarCompra"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Documento de compra"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
End Class
