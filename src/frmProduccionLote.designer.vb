Partial Class frmProduccionLote
    Inherits System.Windows.Forms.Form

    Private cboReceta As ComboBox
    Private cboAlmacen As ComboBox
    Private txtCantidad As TextBox
    Private txtLote As TextBox
    Private lblRend As Label
    Private lblCostoUnit As Label
    Private grid As DataGridView
    Private btnCalcular As Button
    Private btnEjecutar As Button
    Private btnCerrar As Button
    Private btnAnularProd As Button
    Private btnCerrarProd As Button
    Private lblTitulo As Label

    Private Sub InitializeComponent()
        Me.lblTitulo = New Label()
        Me.cboReceta = New ComboBox()
        Me.cboAlmacen = New ComboBox()
        Me.txtCantidad = New TextBox()
        Me.txtLote = New TextBox()
        Me.lblRend = New Label()
        Me.lblCostoUnit = New Label()
        Me.grid = New DataGridView()
        Me.btnCalcular = New Button()
        Me.btnEjecutar = New Button()
        Me.btnCerrar = New Button()
        Me.SuspendLayout()
        '
        ' FORM
        '
        Me.Text = "Producción por lote"
        Me.ClientSize = New Size(760, 520)
        Me.Font = New Font("Segoe UI", 9.0F)
        Me.StartPosition = FormStartPosition.CenterParent
        '
        ' Titulo
        '
        Me.lblTitulo.BackColor = Color.FromArgb(12, 68, 124)
        Me.lblTitulo.Dock = DockStyle.Top
        Me.lblTitulo.Font = New Font("Segoe UI Semibold", 11.0F, FontStyle.Bold)
        Me.lblTitulo.ForeColor = Color.White
        Me.lblTitulo.Height = 38
        Me.lblTitulo.Padding = New Padding(15, 9, 0, 0)
        Me.lblTitulo.Text = "Producción por lote"
        '
        ' cabecera (fila 1)
        '
        Dim lblRec As New Label() With {.Text = "Receta:", .Location = New Point(15, 55), .AutoSize = True}
        Me.cboReceta.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cboReceta.Location = New Point(95, 51)
        Me.cboReceta.Size = New Size(360, 24)
        Me.lblRend.Location = New Point(465, 55)
        Me.lblRend.AutoSize = True
        Me.lblRend.ForeColor = Color.FromArgb(12, 68, 124)
        Me.lblRend.Text = "Rinde: —"
        '
        ' cabecera (fila 2)
        '
        Dim lblAlm As New Label() With {.Text = "Almacén:", .Location = New Point(15, 88), .AutoSize = True}
        Me.cboAlmacen.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cboAlmacen.Location = New Point(95, 84)
        Me.cboAlmacen.Size = New Size(220, 24)
        Dim lblCant As New Label() With {.Text = "Cantidad:", .Location = New Point(335, 88), .AutoSize = True}
        Me.txtCantidad.Location = New Point(410, 84)
        Me.txtCantidad.Size = New Size(90, 23)
        Me.txtCantidad.TextAlign = HorizontalAlignment.Right
        Dim lblLote As New Label() With {.Text = "Lote *:", .Location = New Point(515, 88), .AutoSize = True}
        Me.txtLote.Location = New Point(555, 84)
        Me.txtLote.Size = New Size(120, 23)
        Me.txtLote.BackColor = Color.FromArgb(255, 249, 224)
        '
        ' botón recalcular
        '
        Me.btnCalcular.Text = "↻ Recalcular stock"
        Me.btnCalcular.Location = New Point(15, 118)
        Me.btnCalcular.Size = New Size(140, 26)
        '
        ' Grid
        '
        Me.grid.Location = New Point(15, 152)
        Me.grid.Size = New Size(730, 285)
        Me.grid.AllowUserToAddRows = False
        Me.grid.AllowUserToDeleteRows = False
        Me.grid.ReadOnly = True
        Me.grid.RowHeadersVisible = False
        Me.grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Me.grid.AutoGenerateColumns = False
        Me.grid.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Insumo", .HeaderText = "Insumo", .Width = 240})
        Me.grid.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "UM", .HeaderText = "UM", .Width = 40})
        Me.grid.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Base", .HeaderText = "Base receta", .Width = 85})
        Me.grid.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "MermaPlan", .HeaderText = "Merma plan.", .Width = 80})
        Me.grid.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Requerido", .HeaderText = "Requerido", .Width = 90})
        Me.grid.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Disponible", .HeaderText = "Disponible", .Width = 90})
        Me.grid.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Costo", .HeaderText = "Costo unit", .Width = 80})
        Me.grid.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Subtotal", .HeaderText = "Subtotal S/", .Width = 85})
        '
        ' costo
        '
        Me.lblCostoUnit.Location = New Point(15, 445)
        Me.lblCostoUnit.AutoSize = True
        Me.lblCostoUnit.Font = New Font("Segoe UI Semibold", 9.5F, FontStyle.Bold)
        Me.lblCostoUnit.ForeColor = Color.FromArgb(12, 68, 124)
        Me.lblCostoUnit.Text = "Costo estimado: —"
        '
        ' Botones
        '
        Me.btnEjecutar.Text = "▶ Ejecutar producción"
        Me.btnEjecutar.Location = New Point(480, 478)
        Me.btnEjecutar.Size = New Size(160, 30)
        Me.btnEjecutar.BackColor = Color.FromArgb(39, 174, 96)
        Me.btnEjecutar.FlatStyle = FlatStyle.Flat
        Me.btnEjecutar.ForeColor = Color.White
        Me.btnEjecutar.Font = New Font("Segoe UI Semibold", 9.5F, FontStyle.Bold)
        Me.btnEjecutar.Enabled = False
        Me.btnCerrar.Text = "Cerrar"
        Me.btnCerrar.Location = New Point(650, 478)
        Me.btnCerrar.Size = New Size(95, 30)
        Me.btnAnularProd = New Button()
        Me.btnAnularProd.Text = "Anular producción…"
        Me.btnAnularProd.Location = New Point(15, 478)
        Me.btnAnularProd.Size = New Size(145, 30)
        Me.btnCerrarProd = New Button()
        Me.btnCerrarProd.Text = "Cerrar producción…"
        Me.btnCerrarProd.Location = New Point(168, 478)
        Me.btnCerrarProd.Size = New Size(150, 30)
        Me.btnCerrarProd.BackColor = Color.FromArgb(10, 157, 110)
        Me.btnCerrarProd.FlatStyle = FlatStyle.Flat
        Me.btnCerrarProd.ForeColor = Color.White
        Me.btnCerrarProd.Font = New Font("Segoe UI Semibold", 9.0F, FontStyle.Bold)
        Me.Controls.AddRange(New Control() {Me.lblTitulo, lblRec, Me.cboReceta, Me.lblRend, lblAlm, Me.cboAlmacen,
            lblCant, Me.txtCantidad, lblLote, Me.txtLote, Me.btnCalcular, Me.grid, Me.lblCostoUnit,
            Me.btnEjecutar, Me.btnAnularProd, Me.btnCerrarProd, Me.btnCerrar})
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
