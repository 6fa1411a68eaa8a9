Partial Class frmEntregaDelivery
    Inherits System.Windows.Forms.Form

    Private lblTitulo As Label
    Private lblTel As Label
    Private lblNom As Label
    Private lblDoc As Label
    Private lblDir As Label
    Private lblDis As Label
    Private lblRef As Label
    Private txtTel As TextBox
    Private txtNom As TextBox
    Private txtDoc As TextBox
    Private txtDir As TextBox
    Private txtDis As TextBox
    Private txtRef As TextBox
    Private lblNota As Label
    Private lblGeo As Label
    Private btnMapa As Button
    Private btnGuardar As Button
    Private btnCancelar As Button

    Private Sub InitializeComponent()
        lblTitulo = New Label()
        lblTel = New Label()
        txtTel = New TextBox()
        lblNom = New Label()
        txtNom = New TextBox()
        lblDoc = New Label()
        txtDoc = New TextBox()
        lblDir = New Label()
        txtDir = New TextBox()
        lblDis = New Label()
        txtDis = New TextBox()
        lblRef = New Label()
        txtRef = New TextBox()
        btnMapa = New Button()
        lblGeo = New Label()
        lblNota = New Label()
        btnGuardar = New Button()
        btnCancelar = New Button()
        Me.SuspendLayout()

        Dim cCtrl As Color = Color.FromArgb(41, 128, 185)   ' acento
        Dim colTexto As Color = Color.FromArgb(70, 78, 90)
        Dim fLbl As New Font("Segoe UI Semibold", 10.0!, FontStyle.Bold)
        Dim fTxt As New Font("Segoe UI", 12.0!)

        lblTitulo.Text = "Datos de entrega (delivery)" & If(_mesa.Length > 0, "  ·  " & _mesa, "")
        lblTitulo.Font = New Font("Segoe UI Semibold", 13.0!, FontStyle.Bold)
        lblTitulo.ForeColor = cCtrl
        lblTitulo.SetBounds(18, 14, 464, 30)

        Dim yy As Integer = 56

        ' helpers inline para label y textbox apilados
        Dim addLbl = Sub(lbl As Label, etiqueta As String)
                         lbl.Text = etiqueta : lbl.Font = fLbl : lbl.ForeColor = colTexto
                         lbl.SetBounds(18, yy, 464, 20) : yy += 22
                     End Sub
        Dim addTxt = Sub(txt As TextBox)
                         txt.Font = fTxt : txt.SetBounds(18, yy, 464, 30) : yy += 40
                     End Sub

        addLbl(lblTel, "Teléfono de contacto *")
        addTxt(txtTel)
        addLbl(lblNom, "Nombre de quien recibe")
        addTxt(txtNom)
        addLbl(lblDoc, "DNI (8) / RUC (11) — opcional. Si lo da, el pedido va a su nombre")
        addTxt(txtDoc)
        addLbl(lblDir, "Dirección de entrega *")
        addTxt(txtDir)
        addLbl(lblDis, "Distrito *")
        addTxt(txtDis)
        addLbl(lblRef, "Referencia (opcional)")
        addTxt(txtRef)

        txtTel.MaxLength = 20 : txtNom.MaxLength = 100 : txtDir.MaxLength = 100
        txtDis.MaxLength = 40 : txtRef.MaxLength = 100 : txtDoc.MaxLength = 11

        ' mapa
        btnMapa.Text = "📍  Ubicar en mapa"
        btnMapa.SetBounds(18, yy, 464, 40)
        btnMapa.FlatStyle = FlatStyle.Flat : btnMapa.BackColor = cCtrl : btnMapa.ForeColor = Color.White
        btnMapa.Font = New Font("Segoe UI Semibold", 10.0!, FontStyle.Bold) : btnMapa.Cursor = Cursors.Hand
        yy += 46

        lblGeo.Font = New Font("Segoe UI", 8.5!, FontStyle.Regular) : lblGeo.ForeColor = Color.FromArgb(120, 128, 140)
        lblGeo.Text = "Sin ubicación en el mapa (opcional)"
        lblGeo.SetBounds(18, yy, 464, 18) : yy += 26

        lblNota.Text = "* Obligatorio en delivery. Esta dirección se imprime en la boleta."
        lblNota.Font = New Font("Segoe UI", 8.5!, FontStyle.Italic) : lblNota.ForeColor = Color.FromArgb(120, 128, 140)
        lblNota.SetBounds(18, yy, 464, 18) : yy += 30

        btnGuardar.Text = "Guardar"
        btnGuardar.SetBounds(258, yy, 224, 46)
        btnGuardar.FlatStyle = FlatStyle.Flat : btnGuardar.BackColor = Color.FromArgb(39, 174, 96) : btnGuardar.ForeColor = Color.White
        btnGuardar.Font = New Font("Segoe UI Semibold", 11.0!, FontStyle.Bold) : btnGuardar.Cursor = Cursors.Hand

        btnCancelar.Text = "Cancelar"
        btnCancelar.SetBounds(18, yy, 224, 46)
        btnCancelar.FlatStyle = FlatStyle.Flat : btnCancelar.BackColor = Color.FromArgb(236, 239, 243) : btnCancelar.ForeColor = colTexto
        btnCancelar.Font = New Font("Segoe UI Semibold", 11.0!, FontStyle.Bold) : btnCancelar.Cursor = Cursors.Hand

        Me.AcceptButton = btnGuardar : Me.CancelButton = btnCancelar
        Me.ClientSize = New Size(500, yy + 62)
        Me.Controls.AddRange(New Control() {
            lblTitulo,
            lblTel, txtTel, lblNom, txtNom, lblDoc, txtDoc, lblDir, txtDir, lblDis, txtDis, lblRef, txtRef,
            btnMapa, lblGeo, lblNota, btnGuardar, btnCancelar})
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MaximizeBox = False : Me.MinimizeBox = False : Me.ShowInTaskbar = False
        Me.Text = "Dirección de entrega"
        Me.ResumeLayout(False)
    End Sub

End Class
