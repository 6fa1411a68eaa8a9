Partial Public Class frmCierreProduccion
    Inherits System.Windows.Forms.Form

    Private lblTitulo As Label
    Private txtFiltro As TextBox
    Private lblFiltro, lblAyuda As Label
    Private lista As ListView
    Private lblCab, lblTeorico, lblRendReal As Label
    Private txtProducidoReal As TextBox
    Private cboMotivoTerm As ComboBox
    Private lblMotivoTerm As Label
    Private grid As DataGridView
    Private lblMerma, lblCostoReal As Label
    Private btnCerrar, btnRefrescar, btnSalir As Button

    Private Sub InitializeComponent()
        lblTitulo = New Label() : txtFiltro = New TextBox() : lblFiltro = New Label() : lblAyuda = New Label()
        lista = New ListView()
        lblCab = New Label() : lblTeorico = New Label() : lblRendReal = New Label()
        txtProducidoReal = New TextBox()
        cboMotivoTerm = New ComboBox() : lblMotivoTerm = New Label()
        grid = New DataGridView()
        lblMerma = New Label() : lblCostoReal = New Label()
        btnCerrar = New Button() : btnRefrescar = New Button() : btnSalir = New Button()
        CType(grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()

        Me.Text = "Cerrar producción" : Me.ClientSize = New Size(940, 640)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!) : Me.StartPosition = FormStartPosition.CenterParent

        lblTitulo.BackColor = Color.FromArgb(12, 68, 124) : lblTitulo.Dock = DockStyle.Top
        lblTitulo.Font = New Font("Segoe UI Semibold", 11.0!, FontStyle.Bold)
        lblTitulo.ForeColor = Color.White : lblTitulo.Height = 38
        lblTitulo.Padding = New Padding(15, 9, 0, 0) : lblTitulo.Text = "Cerrar producción — captura de lo real"

        lblFiltro.Text = "Buscar (lote / producto / N°):" : lblFiltro.Location = New Point(15, 50) : lblFiltro.AutoSize = True
        txtFiltro.Location = New Point(200, 47) : txtFiltro.Size = New Size(260, 23)

        lista.Location = New Point(15, 78) : lista.Size = New Size(910, 165) : lista.View = View.Details
        lista.FullRowSelect = True : lista.MultiSelect = False : lista.GridLines = True : lista.HideSelection = False
        lista.Columns.Add("N°", 55, HorizontalAlignment.Right)
        lista.Columns.Add("Fecha", 120)
        lista.Columns.Add("Lote", 120)
        lista.Columns.Add("Producto", 360)
        lista.Columns.Add("Producido teór.", 110, HorizontalAlignment.Right)
        lista.Columns.Add("Usuario", 110)

        lblAyuda.Location = New Point(470, 50) : lblAyuda.AutoSize = True : lblAyuda.ForeColor = Color.Gray

        lblCab.Location = New Point(15, 250) : lblCab.AutoSize = True
        lblCab.Font = New Font("Segoe UI Semibold", 10.0!, FontStyle.Bold)
        lblTeorico.Location = New Point(15, 274) : lblTeorico.AutoSize = True : lblTeorico.ForeColor = Color.DimGray
        Dim lblRealProd As New Label() With {.Text = "Producido REAL:", .Location = New Point(300, 274), .AutoSize = True}
        txtProducidoReal.Location = New Point(400, 271) : txtProducidoReal.Size = New Size(90, 23) : txtProducidoReal.TextAlign = HorizontalAlignment.Right
        lblRendReal.Location = New Point(500, 274) : lblRendReal.AutoSize = True : lblRendReal.ForeColor = Color.FromArgb(12, 68, 124)

        lblMotivoTerm.Text = "Motivo merma terminado:" : lblMotivoTerm.Location = New Point(15, 300) : lblMotivoTerm.AutoSize = True
        cboMotivoTerm.Location = New Point(170, 297) : cboMotivoTerm.Size = New Size(320, 23)
        cboMotivoTerm.DropDownStyle = ComboBoxStyle.DropDownList

        grid.Location = New Point(15, 328) : grid.Size = New Size(910, 232)
        grid.AllowUserToAddRows = False : grid.AllowUserToDeleteRows = False : grid.RowHeadersVisible = False
        grid.MultiSelect = False : grid.AutoGenerateColumns = False
        grid.SelectionMode = DataGridViewSelectionMode.CellSelect
        grid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing

        Dim cSec As New DataGridViewTextBoxColumn() With {.Name = "cSec", .HeaderText = "Sec", .Visible = False}
        Dim cInsumo As New DataGridViewTextBoxColumn() With {.Name = "cInsumo", .HeaderText = "Insumo", .Width = 250, .ReadOnly = True}
        Dim cUM As New DataGridViewTextBoxColumn() With {.Name = "cUM", .HeaderText = "UM", .Width = 45, .ReadOnly = True}
        Dim cTeorico As New DataGridViewTextBoxColumn() With {.Name = "cTeorico", .HeaderText = "Teórico", .Width = 80, .ReadOnly = True}
        Dim cReal As New DataGridViewTextBoxColumn() With {.Name = "cReal", .HeaderText = "Consumido real", .Width = 100}
        Dim cMerma As New DataGridViewTextBoxColumn() With {.Name = "cMerma", .HeaderText = "Merma", .Width = 75, .ReadOnly = True}
        Dim cMotivo As New DataGridViewComboBoxColumn() With {.Name = "cMotivo", .HeaderText = "Motivo", .Width = 190, .FlatStyle = FlatStyle.Flat, .DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing}
        Dim dtMotTmp As New DataTable()
        dtMotTmp.Columns.Add("id", GetType(Integer)) : dtMotTmp.Columns.Add("nombre", GetType(String))
        dtMotTmp.Rows.Add(0, "— sin merma —")
        cMotivo.DataSource = dtMotTmp : cMotivo.DisplayMember = "nombre" : cMotivo.ValueMember = "id"
        Dim cCategoria As New DataGridViewTextBoxColumn() With {.Name = "cCategoria", .HeaderText = "Categoría", .Width = 80, .ReadOnly = True}
        Dim cSustento As New DataGridViewTextBoxColumn() With {.Name = "cSustento", .HeaderText = "Sustento", .Width = 150}
        Dim cCosto As New DataGridViewTextBoxColumn() With {.Name = "cCosto", .HeaderText = "Costo u.", .Visible = False}
        Dim cCostoMerma As New DataGridViewTextBoxColumn() With {.Name = "cCostoMerma", .HeaderText = "Merma S/", .Width = 85, .ReadOnly = True}
        grid.Columns.AddRange(New DataGridViewColumn() {cSec, cInsumo, cUM, cTeorico, cReal, cMerma, cMotivo, cCategoria, cSustento, cCosto, cCostoMerma})
        For Each cn As String In {"cTeorico", "cMerma", "cCategoria", "cCostoMerma"}
            grid.Columns(cn).DefaultCellStyle.BackColor = Color.FromArgb(244, 247, 250)
        Next

        lblMerma.Location = New Point(15, 570) : lblMerma.AutoSize = True
        lblMerma.Font = New Font("Segoe UI Semibold", 9.5!, FontStyle.Bold)
        lblCostoReal.Location = New Point(15, 592) : lblCostoReal.AutoSize = True : lblCostoReal.ForeColor = Color.Gray

        btnRefrescar.Text = "Refrescar" : btnRefrescar.Location = New Point(560, 596) : btnRefrescar.Size = New Size(95, 30)
        btnCerrar.Text = "✔ Cerrar producción" : btnCerrar.Location = New Point(665, 596) : btnCerrar.Size = New Size(180, 30)
        btnCerrar.BackColor = Color.FromArgb(10, 157, 110) : btnCerrar.FlatStyle = FlatStyle.Flat
        btnCerrar.ForeColor = Color.White : btnCerrar.Font = New Font("Segoe UI Semibold", 9.5!, FontStyle.Bold)
        btnSalir.Text = "Salir" : btnSalir.Location = New Point(850, 596) : btnSalir.Size = New Size(75, 30)

        Me.Controls.AddRange(New Control() {lblTitulo, lblFiltro, txtFiltro, lblAyuda, lista,
            lblCab, lblTeorico, lblRealProd, txtProducidoReal, lblRendReal,
            lblMotivoTerm, cboMotivoTerm, grid, lblMerma, lblCostoReal,
            btnRefrescar, btnCerrar, btnSalir})
        CType(grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False) : Me.PerformLayout()
    End Sub
End Class
