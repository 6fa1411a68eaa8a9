Imports Microsoft.Web.WebView2.WinForms

Partial Class frmMapaDireccion
    Inherits Form

    Private _web As WebView2
    Private lblAyuda As Label
    Private btnCancelar As Button

    Private Sub InitializeComponent()
        _web = New WebView2()
        lblAyuda = New Label()
        btnCancelar = New Button()
        SuspendLayout()

        _web.Dock = DockStyle.Fill

        lblAyuda.Dock = DockStyle.Top
        lblAyuda.Height = 26
        lblAyuda.TextAlign = ContentAlignment.MiddleLeft
        lblAyuda.Padding = New Padding(8, 0, 0, 0)
        lblAyuda.BackColor = Color.FromArgb(41, 128, 185)
        lblAyuda.ForeColor = Color.White
        lblAyuda.Font = New Font("Segoe UI Semibold", 9.0F, FontStyle.Bold)
        lblAyuda.Text = "Arrastra el pin al punto exacto de entrega y pulsa ""Usar esta ubicación""."

        btnCancelar.Dock = DockStyle.Bottom
        btnCancelar.Height = 40
        btnCancelar.Text = "Cancelar (sin fijar ubicación)"
        btnCancelar.FlatStyle = FlatStyle.Flat
        btnCancelar.BackColor = Color.FromArgb(236, 239, 243)
        btnCancelar.ForeColor = Color.FromArgb(70, 78, 90)
        btnCancelar.Font = New Font("Segoe UI Semibold", 10.0F, FontStyle.Bold)

        Controls.Add(_web)
        Controls.Add(lblAyuda)
        Controls.Add(btnCancelar)

        FormBorderStyle = FormBorderStyle.Sizable
        StartPosition = FormStartPosition.CenterParent
        MinimizeBox = False
        ShowInTaskbar = False
        ClientSize = New Size(720, 560)
        Text = "Ubicar la dirección de entrega en el mapa"

        ResumeLayout(False)
    End Sub

End Class
