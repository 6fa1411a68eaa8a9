Partial Class frmAgregarDocumentoOC
    Inherits System.Windows.Forms.Form

    Private lblTitulo As System.Windows.Forms.Label
    Private lblTipoDocumento As System.Windows.Forms.Label
    Private cmbTipoDocumento As System.Windows.Forms.ComboBox
    Private lblSerie As System.Windows.Forms.Label
    Private txtSerie As System.Windows.Forms.TextBox
    Private lblNumero As System.Windows.Forms.Label
    Private txtNumero As System.Windows.Forms.TextBox
    Private btnConsultarSunat As System.Windows.Forms.Button
    Private btnBuscarCxP As System.Windows.Forms.Button
    Private lblEstadoSunat As System.Windows.Forms.Label
    Private lblRucEmisor As System.Windows.Forms.Label
    Private txtRucEmisor As System.Windows.Forms.TextBox
    Private lblRazonSocial As System.Windows.Forms.Label
    Private txtRazonSocial As System.Windows.Forms.TextBox
    Private lblFechaEmision As System.Windows.Forms.Label
    Private dtpFechaEmision As System.Windows.Forms.DateTimePicker
    Private lblFechaRecepcion As System.Windows.Forms.Label
    Private dtpFechaRecepcion As System.Windows.Forms.DateTimePicker
    Private lblMonto As System.Windows.Forms.Label
    Private txtMonto As System.Windows.Forms.TextBox
    Private lblMoneda As System.Windows.Forms.Label
    Private cmbMoneda As System.Windows.Forms.ComboBox
    Private lblEstado As System.Windows.Forms.Label
    Private cmbEstado As System.Windows.Forms.ComboBox
    Private lblObservaciones As System.Windows.Forms.Label
    Private txtObservaciones As System.Windows.Forms.TextBox
    Private lblArchivo As System.Windows.Forms.Label
    Private txtArchivoRuta As System.Windows.Forms.TextBox
    Private btnSeleccionarArchivo As System.Windows.Forms.Button
    Private panelBotones As System.Windows.Forms.Panel
    Private btnGuardar As System.Windows.Forms.Button
    Private btnCancelar As System.Windows.Forms.Button

    Private Sub InitializeComponent()
        Me.lblTitulo = New System.Windows.Forms.Label()
        Me.lblTipoDocumento = New System.Windows.Forms.Label()
        Me.cmbTipoDocumento = New System.Windows.Forms.ComboBox()
        Me.lblSerie = New System.Windows.Forms.Label()
        Me.txtSerie = New System.Windows.Forms.TextBox()
        Me.lblNumero = New System.Windows.Forms.Label()
        Me.txtNumero = New System.Windows.Forms.TextBox()
        Me.btnConsultarSunat = New System.Windows.Forms.Button()
        Me.lblEstadoSunat = New System.Windows.Forms.Label()
        Me.lblRucEmisor = New System.Windows.Forms.Label()
        Me.txtRucEmisor = New System.Windows.Forms.TextBox()
        Me.lblRazonSocial = New System.Windows.Forms.Label()
        Me.txtRazonSocial = New System.Windows.Forms.TextBox()
        Me.lblFechaEmision = New System.Windows.Forms.Label()
        Me.dtpFechaEmision = New System.Windows.Forms.DateTimePicker()
        Me.lblFechaRecepcion = New System.Windows.Forms.Label()
        Me.dtpFechaRecepcion = New System.Windows.Forms.DateTimePicker()
        Me.lblMonto = New System.Windows.Forms.Label()
        Me.txtMonto = New System.Windows.Forms.TextBox()
        Me.lblMoneda = New System.Windows.Forms.Label()
        Me.cmbMoneda = New System.Windows.Forms.ComboBox()
        Me.lblEstado = New System.Windows.Forms.Label()
        Me.cmbEstado = New System.Windows.Forms.ComboBox()
        Me.lblObservaciones = New System.Windows.Forms.Label()
        Me.txtObservaciones = New System.Windows.Forms.TextBox()
        Me.lblArchivo = New System.Windows.Forms.Label()
        Me.txtArchivoRuta = New System.Windows.Forms.TextBox()
        Me.btnSeleccionarArchivo = New System.Windows.Forms.Button()
        Me.panelBotones = New System.Windows.Forms.Panel()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnGuardar = New System.Windows.Forms.Button()
        Me.panelBotones.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblTitulo
        '
        Me.lblTitulo.BackColor = System.Drawing.Color.FromArgb(CType(CType(45, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(175, Byte), Integer))
        Me.lblTitulo.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblTitulo.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitulo.ForeColor = System.Drawing.Color.White
        Me.lblTitulo.Location = New System.Drawing.Point(0, 0)
        Me.lblTitulo.Name = "lblTitulo"
        Me.lblTitulo.Size = New System.Drawing.Size(463, 35)
        Me.lblTitulo.TabIndex = 40
        Me.lblTitulo.Text = "  Agregar Documento"
        Me.lblTitulo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTipoDocumento
        '
        Me.lblTipoDocumento.AutoSize = True
        Me.lblTipoDocumento.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblTipoDocumento.Location = New System.Drawing.Point(14, 45)
        Me.lblTipoDocumento.Name = "lblTipoDocumento"
        Me.lblTipoDocumento.Size = New System.Drawing.Size(115, 15)
        Me.lblTipoDocumento.TabIndex = 41
        Me.lblTipoDocumento.Text = "Tipo de documento:"
        '
        'cmbTipoDocumento
        '
        Me.cmbTipoDocumento.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoDocumento.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.cmbTipoDocumento.Location = New System.Drawing.Point(137, 42)
        Me.cmbTipoDocumento.Name = "cmbTipoDocumento"
        Me.cmbTipoDocumento.Size = New System.Drawing.Size(241, 23)
        Me.cmbTipoDocumento.TabIndex = 0
        '
        'lblSerie
        '
        Me.lblSerie.AutoSize = True
        Me.lblSerie.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblSerie.Location = New System.Drawing.Point(14, 76)
        Me.lblSerie.Name = "lblSerie"
        Me.lblSerie.Size = New System.Drawing.Size(35, 15)
        Me.lblSerie.TabIndex = 42
        Me.lblSerie.Text = "Serie:"
        '
        'txtSerie
        '
        Me.txtSerie.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtSerie.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.txtSerie.Location = New System.Drawing.Point(137, 73)
        Me.txtSerie.MaxLength = 10
        Me.txtSerie.Name = "txtSerie"
        Me.txtSerie.Size = New System.Drawing.Size(78, 23)
        Me.txtSerie.TabIndex = 1
        '
        'lblNumero
        '
        Me.lblNumero.AutoSize = True
        Me.lblNumero.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblNumero.Location = New System.Drawing.Point(225, 76)
        Me.lblNumero.Name = "lblNumero"
        Me.lblNumero.Size = New System.Drawing.Size(54, 15)
        Me.lblNumero.TabIndex = 43
        Me.lblNumero.Text = "Numero:"
        '
        'txtNumero
        '
        Me.txtNumero.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.txtNumero.Location = New System.Drawing.Point(279, 73)
        Me.txtNumero.MaxLength = 20
        Me.txtNumero.Name = "txtNumero"
        Me.txtNumero.Size = New System.Drawing.Size(112, 23)
        Me.txtNumero.TabIndex = 2
        '
        'btnConsultarSunat
        '
        Me.btnConsultarSunat.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(120, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btnConsultarSunat.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnConsultarSunat.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.btnConsultarSunat.ForeColor = System.Drawing.Color.White
        Me.btnConsultarSunat.Location = New System.Drawing.Point(137, 102)
        Me.btnConsultarSunat.Name = "btnConsultarSunat"
        Me.btnConsultarSunat.Size = New System.Drawing.Size(141, 24)
        Me.btnConsultarSunat.TabIndex = 3
        Me.btnConsultarSunat.Text = "Consultar SUNAT"
        Me.btnConsultarSunat.UseVisualStyleBackColor = False
        Me.btnConsultarSunat.Visible = False
        '
        'btnBuscarCxP
        '
        Me.btnBuscarCxP = New System.Windows.Forms.Button()
        Me.btnBuscarCxP.BackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(174, Byte), Integer), CType(CType(96, Byte), Integer))
        Me.btnBuscarCxP.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBuscarCxP.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.btnBuscarCxP.ForeColor = System.Drawing.Color.White
        Me.btnBuscarCxP.Location = New System.Drawing.Point(137, 102)
        Me.btnBuscarCxP.Name = "btnBuscarCxP"
        Me.btnBuscarCxP.Size = New System.Drawing.Size(141, 24)
        Me.btnBuscarCxP.TabIndex = 4
        Me.btnBuscarCxP.Text = "Buscar en CxP"
        Me.btnBuscarCxP.UseVisualStyleBackColor = False
        '
        'lblEstadoSunat
        '
        Me.lblEstadoSunat.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Italic)
        Me.lblEstadoSunat.ForeColor = System.Drawing.Color.Gray
        Me.lblEstadoSunat.Location = New System.Drawing.Point(14, 387)
        Me.lblEstadoSunat.Name = "lblEstadoSunat"
        Me.lblEstadoSunat.Size = New System.Drawing.Size(437, 28)
        Me.lblEstadoSunat.TabIndex = 44
        '
        'lblRucEmisor
        '
        Me.lblRucEmisor.AutoSize = True
        Me.lblRucEmisor.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblRucEmisor.Location = New System.Drawing.Point(14, 139)
        Me.lblRucEmisor.Name = "lblRucEmisor"
        Me.lblRucEmisor.Size = New System.Drawing.Size(72, 15)
        Me.lblRucEmisor.TabIndex = 45
        Me.lblRucEmisor.Text = "RUC Emisor:"
        '
        'txtRucEmisor
        '
        Me.txtRucEmisor.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.txtRucEmisor.Location = New System.Drawing.Point(137, 135)
        Me.txtRucEmisor.MaxLength = 20
        Me.txtRucEmisor.Name = "txtRucEmisor"
        Me.txtRucEmisor.Size = New System.Drawing.Size(129, 23)
        Me.txtRucEmisor.TabIndex = 5
        '
        'lblRazonSocial
        '
        Me.lblRazonSocial.AutoSize = True
        Me.lblRazonSocial.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblRazonSocial.Location = New System.Drawing.Point(14, 170)
        Me.lblRazonSocial.Name = "lblRazonSocial"
        Me.lblRazonSocial.Size = New System.Drawing.Size(75, 15)
        Me.lblRazonSocial.TabIndex = 46
        Me.lblRazonSocial.Text = "Razon social:"
        '
        'txtRazonSocial
        '
        Me.txtRazonSocial.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.txtRazonSocial.Location = New System.Drawing.Point(137, 166)
        Me.txtRazonSocial.MaxLength = 200
        Me.txtRazonSocial.Name = "txtRazonSocial"
        Me.txtRazonSocial.Size = New System.Drawing.Size(254, 23)
        Me.txtRazonSocial.TabIndex = 6
        '
        'lblFechaEmision
        '
        Me.lblFechaEmision.AutoSize = True
        Me.lblFechaEmision.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblFechaEmision.Location = New System.Drawing.Point(14, 201)
        Me.lblFechaEmision.Name = "lblFechaEmision"
        Me.lblFechaEmision.Size = New System.Drawing.Size(86, 15)
        Me.lblFechaEmision.TabIndex = 47
        Me.lblFechaEmision.Text = "Fecha emision:"
        '
        'dtpFechaEmision
        '
        Me.dtpFechaEmision.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.dtpFechaEmision.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFechaEmision.Location = New System.Drawing.Point(137, 198)
        Me.dtpFechaEmision.Name = "dtpFechaEmision"
        Me.dtpFechaEmision.Size = New System.Drawing.Size(129, 23)
        Me.dtpFechaEmision.TabIndex = 7
        '
        'lblFechaRecepcion
        '
        Me.lblFechaRecepcion.AutoSize = True
        Me.lblFechaRecepcion.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblFechaRecepcion.Location = New System.Drawing.Point(278, 201)
        Me.lblFechaRecepcion.Name = "lblFechaRecepcion"
        Me.lblFechaRecepcion.Size = New System.Drawing.Size(65, 15)
        Me.lblFechaRecepcion.TabIndex = 48
        Me.lblFechaRecepcion.Text = "Recepcion:"
        '
        'dtpFechaRecepcion
        '
        Me.dtpFechaRecepcion.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.dtpFechaRecepcion.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFechaRecepcion.Location = New System.Drawing.Point(343, 198)
        Me.dtpFechaRecepcion.Name = "dtpFechaRecepcion"
        Me.dtpFechaRecepcion.Size = New System.Drawing.Size(112, 23)
        Me.dtpFechaRecepcion.TabIndex = 8
        '
        'lblMonto
        '
        Me.lblMonto.AutoSize = True
        Me.lblMonto.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblMonto.Location = New System.Drawing.Point(14, 232)
        Me.lblMonto.Name = "lblMonto"
        Me.lblMonto.Size = New System.Drawing.Size(46, 15)
        Me.lblMonto.TabIndex = 49
        Me.lblMonto.Text = "Monto:"
        '
        'txtMonto
        '
        Me.txtMonto.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.txtMonto.Location = New System.Drawing.Point(137, 229)
        Me.txtMonto.Name = "txtMonto"
        Me.txtMonto.Size = New System.Drawing.Size(103, 23)
        Me.txtMonto.TabIndex = 9
        Me.txtMonto.Text = "0.00"
        '
        'lblMoneda
        '
        Me.lblMoneda.AutoSize = True
        Me.lblMoneda.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblMoneda.Location = New System.Drawing.Point(252, 232)
        Me.lblMoneda.Name = "lblMoneda"
        Me.lblMoneda.Size = New System.Drawing.Size(54, 15)
        Me.lblMoneda.TabIndex = 50
        Me.lblMoneda.Text = "Moneda:"
        '
        'cmbMoneda
        '
        Me.cmbMoneda.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMoneda.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.cmbMoneda.Location = New System.Drawing.Point(309, 229)
        Me.cmbMoneda.Name = "cmbMoneda"
        Me.cmbMoneda.Size = New System.Drawing.Size(78, 23)
        Me.cmbMoneda.TabIndex = 10
        '
        'lblEstado
        '
        Me.lblEstado.AutoSize = True
        Me.lblEstado.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblEstado.Location = New System.Drawing.Point(14, 263)
        Me.lblEstado.Name = "lblEstado"
        Me.lblEstado.Size = New System.Drawing.Size(45, 15)
        Me.lblEstado.TabIndex = 51
        Me.lblEstado.Text = "Estado:"
        '
        'cmbEstado
        '
        Me.cmbEstado.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEstado.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.cmbEstado.Location = New System.Drawing.Point(137, 260)
        Me.cmbEstado.Name = "cmbEstado"
        Me.cmbEstado.Size = New System.Drawing.Size(138, 23)
        Me.cmbEstado.TabIndex = 11
        '
        'lblObservaciones
        '
        Me.lblObservaciones.AutoSize = True
        Me.lblObservaciones.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblObservaciones.Location = New System.Drawing.Point(14, 295)
        Me.lblObservaciones.Name = "lblObservaciones"
        Me.lblObservaciones.Size = New System.Drawing.Size(87, 15)
        Me.lblObservaciones.TabIndex = 52
        Me.lblObservaciones.Text = "Observaciones:"
        '
        'txtObservaciones
        '
        Me.txtObservaciones.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.txtObservaciones.Location = New System.Drawing.Point(137, 291)
        Me.txtObservaciones.Multiline = True
        Me.txtObservaciones.Name = "txtObservaciones"
        Me.txtObservaciones.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtObservaciones.Size = New System.Drawing.Size(254, 53)
        Me.txtObservaciones.TabIndex = 12
        '
        'lblArchivo
        '
        Me.lblArchivo.AutoSize = True
        Me.lblArchivo.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblArchivo.Location = New System.Drawing.Point(14, 357)
        Me.lblArchivo.Name = "lblArchivo"
        Me.lblArchivo.Size = New System.Drawing.Size(95, 15)
        Me.lblArchivo.TabIndex = 53
        Me.lblArchivo.Text = "Archivo adjunto:"
        '
        'txtArchivoRuta
        '
        Me.txtArchivoRuta.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.txtArchivoRuta.Location = New System.Drawing.Point(137, 354)
        Me.txtArchivoRuta.Name = "txtArchivoRuta"
        Me.txtArchivoRuta.ReadOnly = True
        Me.txtArchivoRuta.Size = New System.Drawing.Size(189, 23)
        Me.txtArchivoRuta.TabIndex = 13
        '
        'btnSeleccionarArchivo
        '
        Me.btnSeleccionarArchivo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSeleccionarArchivo.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.btnSeleccionarArchivo.Location = New System.Drawing.Point(333, 352)
        Me.btnSeleccionarArchivo.Name = "btnSeleccionarArchivo"
        Me.btnSeleccionarArchivo.Size = New System.Drawing.Size(60, 24)
        Me.btnSeleccionarArchivo.TabIndex = 14
        Me.btnSeleccionarArchivo.Text = "Buscar"
        '
        'panelBotones
        '
        Me.panelBotones.BackColor = System.Drawing.Color.WhiteSmoke
        Me.panelBotones.Controls.Add(Me.btnCancelar)
        Me.panelBotones.Controls.Add(Me.btnGuardar)
        Me.panelBotones.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panelBotones.Location = New System.Drawing.Point(0, 420)
        Me.panelBotones.Name = "panelBotones"
        Me.panelBotones.Size = New System.Drawing.Size(463, 43)
        Me.panelBotones.TabIndex = 15
        '
        'btnCancelar
        '
        Me.btnCancelar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancelar.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.btnCancelar.Location = New System.Drawing.Point(353, 9)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(77, 28)
        Me.btnCancelar.TabIndex = 1
        Me.btnCancelar.Text = "Cancelar"
        '
        'btnGuardar
        '
        Me.btnGuardar.BackColor = System.Drawing.Color.FromArgb(CType(CType(45, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(175, Byte), Integer))
        Me.btnGuardar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnGuardar.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.btnGuardar.ForeColor = System.Drawing.Color.White
        Me.btnGuardar.Location = New System.Drawing.Point(252, 9)
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(94, 28)
        Me.btnGuardar.TabIndex = 0
        Me.btnGuardar.Text = "Guardar"
        Me.btnGuardar.UseVisualStyleBackColor = False
        '
        'frmAgregarDocumentoOC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(463, 463)
        Me.Controls.Add(Me.btnSeleccionarArchivo)
        Me.Controls.Add(Me.txtArchivoRuta)
        Me.Controls.Add(Me.lblArchivo)
        Me.Controls.Add(Me.txtObservaciones)
        Me.Controls.Add(Me.lblObservaciones)
        Me.Controls.Add(Me.cmbEstado)
        Me.Controls.Add(Me.lblEstado)
        Me.Controls.Add(Me.cmbMoneda)
        Me.Controls.Add(Me.lblMoneda)
        Me.Controls.Add(Me.txtMonto)
        Me.Controls.Add(Me.lblMonto)
        Me.Controls.Add(Me.dtpFechaRecepcion)
        Me.Controls.Add(Me.lblFechaRecepcion)
        Me.Controls.Add(Me.dtpFechaEmision)
        Me.Controls.Add(Me.lblFechaEmision)
        Me.Controls.Add(Me.txtRazonSocial)
        Me.Controls.Add(Me.lblRazonSocial)
        Me.Controls.Add(Me.txtRucEmisor)
        Me.Controls.Add(Me.lblRucEmisor)
        Me.Controls.Add(Me.lblEstadoSunat)
        Me.Controls.Add(Me.btnConsultarSunat)
        Me.Controls.Add(Me.btnBuscarCxP)
        Me.Controls.Add(Me.txtNumero)
        Me.Controls.Add(Me.lblNumero)
        Me.Controls.Add(Me.txtSerie)
        Me.Controls.Add(Me.lblSerie)
        Me.Controls.Add(Me.cmbTipoDocumento)
        Me.Controls.Add(Me.lblTipoDocumento)
        Me.Controls.Add(Me.panelBotones)
        Me.Controls.Add(Me.lblTitulo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAgregarDocumentoOC"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Agregar Documento a Orden de Compra"
        Me.panelBotones.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
