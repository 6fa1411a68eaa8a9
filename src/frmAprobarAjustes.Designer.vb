Partial Class frmAprobarAjustes
    Inherits System.Windows.Forms.Form

    Private lblTitulo As Label
    Private lblJustif As Label
    Private gridPend As DataGridView
    Private gridDet As DataGridView
    Private btnAprobar As Button
    Private btnRechazar As Button
    Private btnRefrescar As Button
    Private btnCerrar As Button

    ' ============================================================
    '  CONSTRUCCIÓN DE UI
    ' ============================================================
    Private Sub InitializeComponent()
        lblTitulo = New Label()
        lblJustif = New Label()
        gridPend = New DataGridView()
        gridDet = New DataGridView()
        btnAprobar = New Button()
        btnRechazar = New Button()
        btnRefrescar = New Button()
        btnCerrar = New Button()

        Me.SuspendLayout()
        Me.Text = "Aprobación de ajustes de inventario"
        Me.ClientSize = New Size(900, 600)
        Me.Font = New Font("Segoe UI", 9.0F)
        Me.StartPosition = FormStartPosition.CenterParent

        lblTitulo.BackColor = Color.FromArgb(12, 68, 124)
        lblTitulo.Dock = DockStyle.Top
        lblTitulo.Height = 38
        lblTitulo.Font = New Font("Segoe UI Semibold", 11.0F, FontStyle.Bold)
        lblTitulo.ForeColor = Color.White
        lblTitulo.Padding = New Padding(15, 9, 0, 0)
        lblTitulo.Text = "Ajustes pendientes de aprobación"

        btnRefrescar.Text = "🔄 Refrescar"
        btnRefrescar.Location = New Point(15, 48)
        btnRefrescar.Size = New Size(100, 26)

        ConfigPend()
        gridPend.Location = New Point(15, 82)
        gridPend.Size = New Size(870, 230)

        lblJustif.Location = New Point(15, 320)
        lblJustif.AutoSize = False : lblJustif.Size = New Size(870, 40)
        lblJustif.Font = New Font("Segoe UI", 9.0F, FontStyle.Italic)
        lblJustif.ForeColor = Color.FromArgb(80, 80, 80)
        lblJustif.Text = ""

        ConfigDet()
        gridDet.Location = New Point(15, 364)
        gridDet.Size = New Size(870, 175)

        btnAprobar.Text = "✔ Aprobar y ejecutar"
        btnAprobar.Location = New Point(15, 552)
        btnAprobar.Size = New Size(170, 32)
        btnAprobar.BackColor = Color.FromArgb(39, 174, 96)
        btnAprobar.FlatStyle = FlatStyle.Flat
        btnAprobar.ForeColor = Color.White
        btnAprobar.Font = New Font("Segoe UI Semibold", 9.5F, FontStyle.Bold)

        btnRechazar.Text = "✖ Rechazar"
        btnRechazar.Location = New Point(192, 552)
        btnRechazar.Size = New Size(120, 32)
        btnRechazar.BackColor = Color.FromArgb(163, 45, 45)
        btnRechazar.FlatStyle = FlatStyle.Flat
        btnRechazar.ForeColor = Color.White

        btnCerrar.Text = "Cerrar"
        btnCerrar.Location = New Point(790, 552)
        btnCerrar.Size = New Size(95, 32)

        Me.Controls.AddRange(New Control() {lblTitulo, btnRefrescar, gridPend, lblJustif, gridDet, btnAprobar, btnRechazar, btnCerrar})
        Me.ResumeLayout(False)
    End Sub

End Class
