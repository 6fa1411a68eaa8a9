Partial Class frmAnularProduccion
    Inherits System.Windows.Forms.Form

    Private lblTitulo As Label
    Private lista As ListView
    Private txtMotivo As TextBox
    Private btnAnular As Button
    Private btnCerrar As Button
    Private btnRefrescar As Button
    Private lblAyuda As Label

    Private Sub InitializeComponent()
        lblTitulo = New Label
        lista = New ListView
        txtMotivo = New TextBox
        btnAnular = New Button
        btnCerrar = New Button
        btnRefrescar = New Button
        lblAyuda = New Label

        Me.SuspendLayout()
        Me.Text = "Anular producción"
        Me.ClientSize = New Size(820, 480)
        Me.Font = New Font("Segoe UI", 9)
        Me.StartPosition = FormStartPosition.CenterParent

        lblTitulo.BackColor = Color.FromArgb(12, 68, 124)
        lblTitulo.Dock = DockStyle.Top
        lblTitulo.Font = New Font("Segoe UI Semibold", 11, FontStyle.Bold)
        lblTitulo.ForeColor = Color.White
        lblTitulo.Height = 38
        lblTitulo.Padding = New Padding(15, 9, 0, 0)
        lblTitulo.Text = "Anular producción"

        lista.Location = New Point(15, 52)
        lista.Size = New Size(790, 300)
        lista.View = View.Details
        lista.FullRowSelect = True
        lista.MultiSelect = False
        lista.GridLines = True
        lista.HideSelection = False
        lista.Columns.Add("N°", 55, HorizontalAlignment.Right)
        lista.Columns.Add("Fecha", 120)
        lista.Columns.Add("Lote", 110)
        lista.Columns.Add("Producto", 280)
        lista.Columns.Add("Cantidad", 90, HorizontalAlignment.Right)
        lista.Columns.Add("Costo S/", 90, HorizontalAlignment.Right)
        lista.Columns.Add("Usuario", 100)

        lblAyuda.Location = New Point(15, 358)
        lblAyuda.AutoSize = True
        lblAyuda.ForeColor = Color.Gray

        Dim lblMot As New Label With {.Text = "Motivo de la anulación:", .Location = New Point(15, 385), .AutoSize = True}
        txtMotivo.Location = New Point(15, 405)
        txtMotivo.Size = New Size(560, 23)
        txtMotivo.MaxLength = 255

        btnRefrescar.Text = "Refrescar"
        btnRefrescar.Location = New Point(15, 440)
        btnRefrescar.Size = New Size(95, 28)

        btnAnular.Text = "Anular producción"
        btnAnular.Location = New Point(590, 402)
        btnAnular.Size = New Size(150, 30)
        btnAnular.BackColor = Color.FromArgb(192, 57, 43)
        btnAnular.FlatStyle = FlatStyle.Flat
        btnAnular.ForeColor = Color.White
        btnAnular.Font = New Font("Segoe UI Semibold", 9.5!, FontStyle.Bold)

        btnCerrar.Text = "Cerrar"
        btnCerrar.Location = New Point(745, 402)
        btnCerrar.Size = New Size(60, 30)

        Me.Controls.AddRange(New Control() {lblTitulo, lista, lblAyuda, lblMot, txtMotivo, btnRefrescar, btnAnular, btnCerrar})
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
