Partial Class frmAgregarGastoImportacion
    Inherits System.Windows.Forms.Form

    Private lblTitulo As Label
    Private lblConcepto As Label
    Private lblTipo As Label
    Private lblMonto As Label
    Private lblMoneda As Label
    Private lblTC As Label
    Private lblMontoLocal As Label
    Private lblFecha As Label
    Private lblProveedor As Label
    Private lblNumFact As Label
    Private lblEstado As Label
    Private lblObs As Label

    Private txtConcepto As TextBox
    Private txtMonto As TextBox
    Private txtTC As TextBox
    Private txtMontoLocal As TextBox
    Private txtProveedor As TextBox
    Private txtNumFact As TextBox
    Private txtObs As TextBox

    Private cmbTipo As ComboBox
    Private cmbMoneda As ComboBox
    Private cmbEstado As ComboBox

    Private dtpFecha As DateTimePicker

    Private panelBotones As Panel
    Private btnGuardar As Button
    Private btnCancelar As Button
    Private btnBuscarCxP As Button


    Private Sub InitializeComponent()
        lblTitulo = New Label()
        lblConcepto = New Label()
        txtConcepto = New TextBox()
        lblTipo = New Label()
        cmbTipo = New ComboBox()
        lblMonto = New Label()
        txtMonto = New TextBox()
        lblMoneda = New Label()
        cmbMoneda = New ComboBox()
        lblTC = New Label()
        txtTC = New TextBox()
        lblMontoLocal = New Label()
        txtMontoLocal = New TextBox()
        lblFecha = New Label()
        dtpFecha = New DateTimePicker()
        lblProveedor = New Label()
        txtProveedor = New TextBox()
        lblNumFact = New Label()
        txtNumFact = New TextBox()
        lblEstado = New Label()
        cmbEstado = New ComboBox()
        lblObs = New Label()
        txtObs = New TextBox()
        panelBotones = New Panel()
        btnGuardar = New Button()
        btnCancelar = New Button()
        btnBuscarCxP = New Button()
        SuspendLayout()

        AutoScaleDimensions = New SizeF(8.0!, 16.0!)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(540, 540)
        Font = New Font("Segoe UI", 9.0!)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        Me.Text = "Agregar gasto de importación"
        KeyPreview = True

        lblTitulo.AutoSize = False
        lblTitulo.BackColor = Color.FromArgb(33, 73, 117)
        lblTitulo.Dock = DockStyle.Top
        lblTitulo.Font = New Font("Segoe UI Semibold", 10.5F, FontStyle.Bold)
        lblTitulo.ForeColor = Color.White
        lblTitulo.Height = 36
        lblTitulo.Padding = New Padding(15, 8, 0, 0)
        lblTitulo.Text = "Nuevo gasto de importación"

        ' Botón "Buscar en CxP" anclado al título
        btnBuscarCxP.BackColor = Color.FromArgb(39, 174, 96)
        btnBuscarCxP.FlatStyle = FlatStyle.Flat
        btnBuscarCxP.Font = New Font("Segoe UI", 9.0!)
        btnBuscarCxP.ForeColor = Color.White
        btnBuscarCxP.Location = New Point(395, 6)
        btnBuscarCxP.Size = New Size(130, 24)
        btnBuscarCxP.Text = "Buscar en CxP"
        btnBuscarCxP.UseVisualStyleBackColor = False
        lblTitulo.Controls.Add(btnBuscarCxP)

        ' ------- filas -------
        Dim y = 50

        ' Concepto
        SetLabel(lblConcepto, "Concepto:", y)
        SetField(txtConcepto, y)
        y += 30

        ' Tipo
        SetLabel(lblTipo, "Tipo de gasto:", y)
        SetField(cmbTipo, y)
        cmbTipo.DropDownStyle = ComboBoxStyle.DropDownList
        cmbTipo.Width = 380
        y += 30

        ' Monto + Moneda (misma fila)
        SetLabel(lblMonto, "Monto:", y)
        txtMonto.Location = New Point(145, y)
        txtMonto.Size = New Size(120, 23)
        txtMonto.TextAlign = HorizontalAlignment.Right
        txtMonto.Text = "0.00"
        SetLabel(lblMoneda, "Moneda:", y) : lblMoneda.Location = New Point(275, y) : lblMoneda.Size = New Size(65, 23)
        cmbMoneda.Location = New Point(345, y)
        cmbMoneda.Size = New Size(80, 23)
        cmbMoneda.DropDownStyle = ComboBoxStyle.DropDownList
        y += 30

        ' Tipo de cambio + Monto local
        SetLabel(lblTC, "Tipo de cambio:", y)
        txtTC.Location = New Point(145, y)
        txtTC.Size = New Size(120, 23)
        txtTC.TextAlign = HorizontalAlignment.Right
        txtTC.Text = "1.0000"
        SetLabel(lblMontoLocal, "Monto S/:", y) : lblMontoLocal.Location = New Point(275, y) : lblMontoLocal.Size = New Size(65, 23)
        txtMontoLocal.Location = New Point(345, y)
        txtMontoLocal.Size = New Size(160, 23)
        txtMontoLocal.TextAlign = HorizontalAlignment.Right
        txtMontoLocal.ReadOnly = True
        txtMontoLocal.BackColor = Color.FromArgb(245, 245, 245)
        txtMontoLocal.Text = "0.00"
        y += 30

        ' Fecha
        SetLabel(lblFecha, "Fecha:", y)
        dtpFecha.Location = New Point(145, y)
        dtpFecha.Size = New Size(160, 23)
        dtpFecha.Format = DateTimePickerFormat.Short
        y += 30

        ' Proveedor / Nº factura
        SetLabel(lblProveedor, "Proveedor servicio:", y)
        SetField(txtProveedor, y) : y += 30

        SetLabel(lblNumFact, "Nº factura gasto:", y)
        SetField(txtNumFact, y) : y += 30

        ' Estado
        SetLabel(lblEstado, "Estado:", y)
        SetField(cmbEstado, y)
        cmbEstado.DropDownStyle = ComboBoxStyle.DropDownList
        cmbEstado.Width = 180
        y += 30

        ' Observaciones
        SetLabel(lblObs, "Observaciones:", y)
        txtObs.Location = New Point(145, y)
        txtObs.Size = New Size(380, 70)
        txtObs.Multiline = True
        txtObs.ScrollBars = ScrollBars.Vertical

        ' Panel botones
        panelBotones.BackColor = Color.WhiteSmoke
        panelBotones.Dock = DockStyle.Bottom
        panelBotones.Height = 50
        btnGuardar.BackColor = Color.FromArgb(33, 73, 117)
        btnGuardar.FlatStyle = FlatStyle.Flat
        btnGuardar.ForeColor = Color.White
        btnGuardar.Font = New Font("Segoe UI Semibold", 9.0!, FontStyle.Bold)
        btnGuardar.Location = New Point(340, 10)
        btnGuardar.Size = New Size(90, 30)
        btnGuardar.Text = "Guardar"
        btnGuardar.UseVisualStyleBackColor = False
        btnCancelar.Location = New Point(435, 10)
        btnCancelar.Size = New Size(90, 30)
        btnCancelar.Text = "Cancelar"
        panelBotones.Controls.Add(btnGuardar)
        panelBotones.Controls.Add(btnCancelar)

        Controls.AddRange({lblConcepto, txtConcepto, lblTipo, cmbTipo,
                       lblMonto, txtMonto, lblMoneda, cmbMoneda,
                       lblTC, txtTC, lblMontoLocal, txtMontoLocal,
                       lblFecha, dtpFecha,
                       lblProveedor, txtProveedor, lblNumFact, txtNumFact,
                       lblEstado, cmbEstado,
                       lblObs, txtObs,
                       panelBotones, lblTitulo})

        AcceptButton = btnGuardar
        CancelButton = btnCancelar

        ResumeLayout(False)
        PerformLayout()
    End Sub

End Class
