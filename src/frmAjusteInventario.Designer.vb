Partial Class frmAjusteInventario
    Inherits System.Windows.Forms.Form

    Private lblTitulo, lblTotal As System.Windows.Forms.Label
    Private cboAlmacen, cboClase, cboMotivo As System.Windows.Forms.ComboBox
    Private txtJustificacion As System.Windows.Forms.TextBox
    Private grid As System.Windows.Forms.DataGridView
    Private btnAgregar, btnQuitar, btnBorrador, btnEnviar, btnCerrar As System.Windows.Forms.Button

    Private Sub InitializeComponent()
        lblTitulo = New System.Windows.Forms.Label() : cboAlmacen = New System.Windows.Forms.ComboBox()
        cboClase = New System.Windows.Forms.ComboBox() : cboMotivo = New System.Windows.Forms.ComboBox()
        txtJustificacion = New System.Windows.Forms.TextBox() : grid = New System.Windows.Forms.DataGridView()
        lblTotal = New System.Windows.Forms.Label()
        btnAgregar = New System.Windows.Forms.Button() : btnQuitar = New System.Windows.Forms.Button()
        btnBorrador = New System.Windows.Forms.Button() : btnEnviar = New System.Windows.Forms.Button()
        btnCerrar = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.Text = "Ajuste de inventario justificado"
        Me.ClientSize = New System.Drawing.Size(760, 560)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent

        lblTitulo.BackColor = System.Drawing.Color.FromArgb(163, 45, 45)
        lblTitulo.Dock = System.Windows.Forms.DockStyle.Top : lblTitulo.Height = 38
        lblTitulo.Font = New System.Drawing.Font("Segoe UI Semibold", 11.0!, System.Drawing.FontStyle.Bold)
        lblTitulo.ForeColor = System.Drawing.Color.White
        lblTitulo.Padding = New System.Windows.Forms.Padding(15, 9, 0, 0)
        lblTitulo.Text = "Ajuste de inventario (requiere justificación y aprobación)"

        Me.Controls.Add(NuevoLbl("Almacén:", 15, 55))
        cboAlmacen.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        cboAlmacen.Location = New System.Drawing.Point(95, 51) : cboAlmacen.Size = New System.Drawing.Size(220, 24)
        Me.Controls.Add(NuevoLbl("Tipo:", 335, 55))
        cboClase.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        cboClase.Location = New System.Drawing.Point(380, 51) : cboClase.Size = New System.Drawing.Size(180, 24)
        Me.Controls.Add(NuevoLbl("Motivo:", 575, 55))
        cboMotivo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        cboMotivo.Location = New System.Drawing.Point(575, 74) : cboMotivo.Size = New System.Drawing.Size(160, 24)

        Me.Controls.Add(NuevoLbl("Justificación (obligatoria):", 15, 88))
        txtJustificacion.Location = New System.Drawing.Point(95, 84) : txtJustificacion.Size = New System.Drawing.Size(465, 55)
        txtJustificacion.Multiline = True
        txtJustificacion.ScrollBars = System.Windows.Forms.ScrollBars.Vertical

        btnAgregar.Text = "+ Artículo" : btnAgregar.Location = New System.Drawing.Point(15, 150) : btnAgregar.Size = New System.Drawing.Size(90, 26)
        btnQuitar.Text = "− Quitar" : btnQuitar.Location = New System.Drawing.Point(112, 150) : btnQuitar.Size = New System.Drawing.Size(80, 26)

        grid.Location = New System.Drawing.Point(15, 184) : grid.Size = New System.Drawing.Size(730, 280)
        grid.AllowUserToAddRows = True : grid.RowHeadersVisible = False : grid.AutoGenerateColumns = False
        grid.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn() With {.Name = "Articulo", .HeaderText = "Artículo (id — desc)", .Width = 320})
        grid.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn() With {.Name = "UM", .HeaderText = "UM", .Width = 45, .ReadOnly = True})
        grid.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn() With {.Name = "Cantidad", .HeaderText = "Cantidad", .Width = 100})
        grid.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn() With {.Name = "Costo", .HeaderText = "Costo unit", .Width = 105, .ReadOnly = True})
        grid.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn() With {.Name = "Valor", .HeaderText = "Valor S/", .Width = 130, .ReadOnly = True})

        lblTotal.Location = New System.Drawing.Point(15, 472) : lblTotal.AutoSize = True
        lblTotal.Font = New System.Drawing.Font("Segoe UI Semibold", 10.0!, System.Drawing.FontStyle.Bold)
        lblTotal.ForeColor = System.Drawing.Color.FromArgb(163, 45, 45)
        lblTotal.Text = "Valor del ajuste: S/ 0.00"

        btnBorrador.Text = "Guardar borrador" : btnBorrador.Location = New System.Drawing.Point(360, 500) : btnBorrador.Size = New System.Drawing.Size(130, 30)
        btnEnviar.Text = "📤 Enviar a aprobación" : btnEnviar.Location = New System.Drawing.Point(497, 500) : btnEnviar.Size = New System.Drawing.Size(160, 30)
        btnEnviar.BackColor = System.Drawing.Color.FromArgb(39, 174, 96) : btnEnviar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        btnEnviar.ForeColor = System.Drawing.Color.White : btnEnviar.Font = New System.Drawing.Font("Segoe UI Semibold", 9.5!, System.Drawing.FontStyle.Bold)
        btnCerrar.Text = "Cerrar" : btnCerrar.Location = New System.Drawing.Point(664, 500) : btnCerrar.Size = New System.Drawing.Size(80, 30)

        Me.Controls.AddRange(New System.Windows.Forms.Control() {lblTitulo, cboAlmacen, cboClase, cboMotivo, txtJustificacion, btnAgregar, btnQuitar, grid, lblTotal, btnBorrador, btnEnviar, btnCerrar})
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
