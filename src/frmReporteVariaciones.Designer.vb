Partial Public Class frmReporteVariaciones
    Inherits Form

#Region "Componentes"
    Private lblTitulo As Label
    Private gridRec As DataGridView
    Private gridIns As DataGridView
    Private lblDetalle As Label
    Private btnRefrescar As Button
    Private btnRecalcular As Button
    Private btnExcel As Button
    Private btnCerrar As Button
#End Region

    Private Sub InitializeComponent()
        Me.lblTitulo       = New Label()
        Me.gridRec         = New DataGridView()
        Me.gridIns         = New DataGridView()
        Me.lblDetalle      = New Label()
        Me.btnRefrescar    = New Button()
        Me.btnRecalcular   = New Button()
        Me.btnExcel        = New Button()
        Me.btnCerrar       = New Button()
        Me.SuspendLayout()

        Me.Text            = "Reporte de variaciones (estándar vs real)"
        Me.ClientSize      = New Size(900, 640)
        Me.Font            = New Font("Segoe UI", 9.0!)
        Me.StartPosition   = FormStartPosition.CenterParent

        ' -- Título azul oscuro
        Me.lblTitulo.BackColor   = Color.FromArgb(12, 68, 124)
        Me.lblTitulo.Dock        = DockStyle.Top
        Me.lblTitulo.Height      = 38
        Me.lblTitulo.Font        = New Font("Segoe UI Semibold", 11.0!, FontStyle.Bold)
        Me.lblTitulo.ForeColor   = Color.White
        Me.lblTitulo.Padding     = New Padding(15, 9, 0, 0)
        Me.lblTitulo.Text        = "Reporte de variaciones — precio vs cantidad (merma real)"

        ' -- Toolbar
        Me.btnRefrescar.Text     = "🔄 Refrescar"
        Me.btnRefrescar.Location = New Point(15, 48)
        Me.btnRefrescar.Size     = New Size(100, 26)
        Me.btnRecalcular.Text    = "Recalcular costos"
        Me.btnRecalcular.Location = New Point(122, 48)
        Me.btnRecalcular.Size    = New Size(140, 26)
        Me.btnExcel.Text         = "Excel"
        Me.btnExcel.Location     = New Point(269, 48)
        Me.btnExcel.Size         = New Size(75, 26)
        ' Leyenda
        Dim lblLeyenda As New Label() With {
            .Text = "Sobreprecio:  ● <5%   ● 5–10%   ● >10%    ·    Merma real = de producciones cerradas",
            .Location = New Point(360, 53), .AutoSize = True, _
            .ForeColor = Color.FromArgb(90, 100, 118), .Font = New Font("Segoe UI", 8.5!) _
        }

        ' -- Grilla de recetas (arriba)
        ConfigurarGridRec()
        Me.gridRec.Location = New Point(15, 82)
        Me.gridRec.Size     = New Size(870, 260)

        ' -- Detalle por insumo (abajo)
        Me.lblDetalle.Location = New Point(15, 350)
        Me.lblDetalle.AutoSize = True
        Me.lblDetalle.Font     = New Font("Segoe UI Semibold", 9.5!, FontStyle.Bold)
        Me.lblDetalle.ForeColor = Color.FromArgb(12, 68, 124)
        Me.lblDetalle.Text     = "Detalle por insumo"
        ConfigurarGridIns()
        Me.gridIns.Location = New Point(15, 372)
        Me.gridIns.Size     = New Size(870, 220)

        Me.btnCerrar.Text     = "Cerrar"
        Me.btnCerrar.Location = New Point(790, 600)
        Me.btnCerrar.Size     = New Size(95, 30)

        Me.Controls.AddRange(New Control() {lblTitulo, btnRefrescar, btnRecalcular, btnExcel, _
            lblLeyenda, gridRec, lblDetalle, gridIns, btnCerrar})
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
