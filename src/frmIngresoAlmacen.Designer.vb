Partial Class frmIngresoAlmacen
    Inherits System.Windows.Forms.Form

    Private lblTitulo As Label
    Private cboOrigen As ComboBox, cboAlmacen As ComboBox, cboPagado As ComboBox
    Private cboTipoComp As ComboBox, cboCajaChica As ComboBox, lblCajaChica As Label
    Private txtProvRuc As TextBox, txtProvNombre As TextBox, txtSerie As TextBox, txtNumero As TextBox, txtResponsable As TextBox
    Private dtpComprobante As DateTimePicker
    Private chkSustento As CheckBox
    Private grid As DataGridView
    Private lblTotal As Label
    Private btnAgregar As Button, btnQuitar As Button, btnGuardar As Button, btnCerrar As Button

    Private Sub InitializeComponent()
        lblTitulo = New Label()
        cboOrigen = New ComboBox() : cboAlmacen = New ComboBox() : cboPagado = New ComboBox()
        cboTipoComp = New ComboBox() : cboCajaChica = New ComboBox()
        txtProvRuc = New TextBox() : txtProvNombre = New TextBox()
        txtSerie = New TextBox() : txtNumero = New TextBox() : txtResponsable = New TextBox()
        dtpComprobante = New DateTimePicker()
        chkSustento = New CheckBox()
        grid = New DataGridView()
        lblTotal = New Label()
        btnAgregar = New Button() : btnQuitar = New Button() : btnGuardar = New Button() : btnCerrar = New Button()
        Me.SuspendLayout()
        Me.Text = "Ingreso al almacén"
        Me.ClientSize = New Drawing.Size(820, 595)
        Me.Font = New Drawing.Font("Segoe UI", 9.0!)
        Me.StartPosition = FormStartPosition.CenterParent

        lblTitulo.BackColor = Drawing.Color.FromArgb(12, 68, 124)
        lblTitulo.Dock = DockStyle.Top : lblTitulo.Height = 38
        lblTitulo.Font = New Drawing.Font("Segoe UI Semibold", 11.0!, Drawing.FontStyle.Bold)
        lblTitulo.ForeColor = Drawing.Color.White
        lblTitulo.Padding = New Padding(15, 9, 0, 0)
        lblTitulo.Text = "Ingreso al almacén"

        ' Fila 1: Origen + Almacén
        Dim y As Integer = 50
        Me.Controls.Add(NuevoLbl("Origen:", 15, y + 3))
        cboOrigen.DropDownStyle = ComboBoxStyle.DropDownList : cboOrigen.Location = New Drawing.Point(110, y)
        cboOrigen.Size = New Drawing.Size(240, 24)
        Me.Controls.Add(NuevoLbl("Almacén:", 370, y + 3))
        cboAlmacen.DropDownStyle = ComboBoxStyle.DropDownList : cboAlmacen.Location = New Drawing.Point(445, y)
        cboAlmacen.Size = New Drawing.Size(220, 24)
        ' Fila 2: Proveedor
        y += 32
        Me.Controls.Add(NuevoLbl("Prov. RUC:", 15, y + 3))
        txtProvRuc.Location = New Drawing.Point(110, y) : txtProvRuc.Size = New Drawing.Size(130, 23)
        Me.Controls.Add(NuevoLbl("Nombre:", 255, y + 3))
        txtProvNombre.Location = New Drawing.Point(315, y) : txtProvNombre.Size = New Drawing.Size(350, 23)
        ' Fila 3: Comprobante
        y += 32
        Me.Controls.Add(NuevoLbl("Comprobante:", 15, y + 3))
        cboTipoComp.DropDownStyle = ComboBoxStyle.DropDownList : cboTipoComp.Location = New Drawing.Point(110, y)
        cboTipoComp.Size = New Drawing.Size(110, 24)
        txtSerie.Location = New Drawing.Point(228, y) : txtSerie.Size = New Drawing.Size(70, 23)
        Me.Controls.Add(NuevoLbl("Serie", 228, y - 15))
        txtNumero.Location = New Drawing.Point(304, y) : txtNumero.Size = New Drawing.Size(90, 23)
        Me.Controls.Add(NuevoLbl("Número", 304, y - 15))
        dtpComprobante.Location = New Drawing.Point(402, y) : dtpComprobante.Size = New Drawing.Size(120, 23)
        dtpComprobante.Format = DateTimePickerFormat.Short
        chkSustento.Text = "Con sustento tributario" : chkSustento.Location = New Drawing.Point(535, y + 2)
        chkSustento.AutoSize = True : chkSustento.Checked = True
        ' Fila 4: Responsable + Pagado con.
        y += 32
        Me.Controls.Add(NuevoLbl("Responsable:", 15, y + 3))
        txtResponsable.Location = New Drawing.Point(110, y) : txtResponsable.Size = New Drawing.Size(240, 23)
        Me.Controls.Add(NuevoLbl("Pagado con:", 370, y + 3))
        cboPagado.DropDownStyle = ComboBoxStyle.DropDownList : cboPagado.Location = New Drawing.Point(455, y)
        cboPagado.Size = New Drawing.Size(210, 24)
        ' Fila 5: Caja chica (solo visible si Pagado = CAJA_CHICA)
        y += 32
        lblCajaChica = NuevoLbl("Caja chica:", 370, y + 3)
        lblCajaChica.Visible = False
        Me.Controls.Add(lblCajaChica)
        cboCajaChica.DropDownStyle = ComboBoxStyle.DropDownList : cboCajaChica.Location = New Drawing.Point(455, y)
        cboCajaChica.Size = New Drawing.Size(350, 24)
        cboCajaChica.Visible = False

        ' Botones de fila del grid
        y += 34
        btnAgregar.Text = "+ Artículo" : btnAgregar.Location = New Drawing.Point(15, y)
        btnAgregar.Size = New Drawing.Size(90, 26)
        btnQuitar.Text = "− Quitar" : btnQuitar.Location = New Drawing.Point(112, y)
        btnQuitar.Size = New Drawing.Size(80, 26)

        ' Grid de detalle
        y += 32
        grid.Location = New Drawing.Point(15, y) : grid.Size = New Drawing.Size(790, 240)
        grid.AllowUserToAddRows = True : grid.RowHeadersVisible = False : grid.AutoGenerateColumns = False
        grid.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Articulo", .HeaderText = "Artículo (id — desc)", .Width = 280})
        grid.Columns.Add(New DataGridViewButtonColumn() With {.Name = "Buscar", .HeaderText = "", .Text = "…", .UseColumnTextForButtonValue = True, .Width = 30})
        grid.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "UM", .HeaderText = "UM", .Width = 45, .ReadOnly = True})
        grid.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Cantidad", .HeaderText = "Cantidad", .Width = 90})
        grid.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Merma", .HeaderText = "Merma", .Width = 70})
        grid.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Costo", .HeaderText = "Costo unit", .Width = 95})
        grid.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Subtotal", .HeaderText = "Subtotal S/", .Width = 100, .ReadOnly = True})

        y += 248
        lblTotal.Location = New Drawing.Point(15, y) : lblTotal.AutoSize = True
        lblTotal.Font = New Drawing.Font("Segoe UI Semibold", 10.0!, Drawing.FontStyle.Bold)
        lblTotal.ForeColor = Drawing.Color.FromArgb(12, 68, 124)
        lblTotal.Text = "Total: S/ 0.00"
        btnGuardar.Text = "💾 Confirmar ingreso" : btnGuardar.Location = New Drawing.Point(540, y - 5)
        btnGuardar.Size = New Drawing.Size(160, 30)
        btnGuardar.BackColor = Drawing.Color.FromArgb(39, 174, 96)
        btnGuardar.FlatStyle = FlatStyle.Flat : btnGuardar.ForeColor = Drawing.Color.White
        btnGuardar.Font = New Drawing.Font("Segoe UI Semibold", 9.5!, Drawing.FontStyle.Bold)
        btnCerrar.Text = "Cerrar" : btnCerrar.Location = New Drawing.Point(710, y - 5)
        btnCerrar.Size = New Drawing.Size(95, 30)

        Me.Controls.AddRange({lblTitulo, cboOrigen, cboAlmacen, txtProvRuc, txtProvNombre, cboTipoComp, txtSerie, txtNumero, dtpComprobante, chkSustento, txtResponsable, cboPagado, cboCajaChica, btnAgregar, btnQuitar, grid, lblTotal, btnGuardar, btnCerrar})
        Me.ResumeLayout(False) : Me.PerformLayout()
    End Sub

End Class
