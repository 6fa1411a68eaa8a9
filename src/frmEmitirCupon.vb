''' <summary>
''' Formulario para EMITIR un cupón de consumo: prepagado (el cliente paga, se
''' cobra por cualquier método) o cortesía (regalo, requiere autorización).
'''
'''   Dim f As New frmEmitirCupon()
'''   f.ShowDialog(Me)
'''   Dim r = f.UltimoEmitido      ' cupón emitido, o Nothing si se canceló
''' </summary>
Public Class frmEmitirCupon
    Inherits Form

    ''' <summary>
    ''' Prepaid and courtesy form a two-button group; Emitir branches on rbCortesia.
    ''' </summary>
    Private rbPrepagado As RadioButton
    Private rbCortesia As RadioButton
    Private txtMonto As TextBox
    Private txtDias As TextBox
    Private txtBeneficiario As TextBox
    Private txtEmail As TextBox
    ''' <summary>
    ''' Label and combo for the payment method, visible only while Prepaid is checked.
    ''' </summary>
    Private lblMedio As Label
    Private cboMedio As ComboBox
    Private btnEmitir As Button
    Private btnCerrar As Button
    Private lblResultado As Label
    Private btnPreview As Button
    Private btnReimprimir As Button
    Private btnEmail As Button
    ''' <summary>
    ''' Path of the last generated PDF. It is empty before any issue or after a print failure, and
    ''' VerPdf and EnviarCorreo also check that the file still exists.
    ''' </summary>
    Private _rutaPdf As String = ""

    ''' <summary>Último cupón emitido en esta ventana (para usar desde el llamador).</summary>
    Public Property UltimoEmitido As CuponService.ResultadoEmision = Nothing

    ''' <summary>
    ''' All controls are created in code rather than by a designer.
    ''' </summary>
    Public Sub New()
        Construir()
    End Sub

    Private Sub Construir()
        Text = "Emitir cupón de consumo"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(450, 430)
        BackColor = Color.White
        Font = New Font("Segoe UI", 9.75!)

        Dim lblTipo As New Label With {.Text = "Tipo de cupón:", .Location = New Point(20, 20), .AutoSize = True,
                                       .Font = New Font("Segoe UI", 9.75!, FontStyle.Bold)}

        ' Prepaid starts checked, so the payment method list is visible when the form opens.
        rbPrepagado = New RadioButton With {.Text = "Prepagado (el cliente paga)",
                                            .Location = New Point(30, 46), .AutoSize = True, .Checked = True}
        rbCortesia = New RadioButton With {.Text = "Cortesía (la empresa lo regala)",
                                           .Location = New Point(30, 72), .AutoSize = True}
        ' Only rbPrepagado is wired: in a two-button group, switching either way changes its
        ' Checked value and raises the event.
        AddHandler rbPrepagado.CheckedChanged, AddressOf CambioTipo

        Dim lblMonto As New Label With {.Text = "Valor del cupón (S/):", .Location = New Point(20, 108), .AutoSize = True}
        txtMonto = New TextBox With {.Location = New Point(210, 105), .Width = 120,
                                     .Font = New Font("Segoe UI", 11.0!, FontStyle.Bold),
                                     .TextAlign = HorizontalAlignment.Right}

        Dim lblDias As New Label With {.Text = "Vigencia (días):", .Location = New Point(20, 142), .AutoSize = True}
        ' 90 days is also the fallback Emitir uses when this field is invalid.
        txtDias = New TextBox With {.Location = New Point(210, 139), .Width = 70, .Text = "90",
                                    .TextAlign = HorizontalAlignment.Right}

        Dim lblBen As New Label With {.Text = "Beneficiario (opcional):", .Location = New Point(20, 176), .AutoSize = True}
        txtBeneficiario = New TextBox With {.Location = New Point(210, 173), .Width = 220}

        Dim lblMail As New Label With {.Text = "Correo (opcional):", .Location = New Point(20, 210), .AutoSize = True}
        txtEmail = New TextBox With {.Location = New Point(210, 207), .Width = 220}

        lblMedio = New Label With {.Text = "Paga con:", .Location = New Point(20, 244), .AutoSize = True}
        ' DropDownList limits the choice to the loaded methods.
        cboMedio = New ComboBox With {.Location = New Point(210, 241), .Width = 220,
                                      .DropDownStyle = ComboBoxStyle.DropDownList}

        ' Runs the full validation, authorization, issue, print and optional mail sequence.
        btnEmitir = New Button With {.Text = "Emitir cupón", .Location = New Point(210, 282), .Size = New Size(140, 40),
                                     .BackColor = Color.FromArgb(33, 118, 174), .ForeColor = Color.White,
                                     .FlatStyle = FlatStyle.Flat, .Font = New Font("Segoe UI", 10.0!, FontStyle.Bold)}
        AddHandler btnEmitir.Click, AddressOf Emitir

        btnCerrar = New Button With {.Text = "Cerrar", .Location = New Point(360, 282), .Size = New Size(70, 40),
                                     .FlatStyle = FlatStyle.Flat}
        AddHandler btnCerrar.Click, Sub() Close()

        ' Shows both success (green) and failure (red) messages; the color is set again on each
        ' outcome.
        lblResultado = New Label With {.Location = New Point(20, 332), .Size = New Size(410, 24),
                                       .Font = New Font("Segoe UI", 9.75!, FontStyle.Bold),
                                       .ForeColor = Color.FromArgb(30, 120, 30)}

        ' The three follow-up buttons stay hidden until a coupon has been issued successfully.
        btnPreview = New Button With {.Text = "Vista previa", .Location = New Point(20, 366),
                                      .Size = New Size(130, 38), .FlatStyle = FlatStyle.Flat, .Visible = False}
        AddHandler btnPreview.Click, Sub() VerPdf()
        btnReimprimir = New Button With {.Text = "Reimprimir", .Location = New Point(160, 366),
                                         .Size = New Size(130, 38), .FlatStyle = FlatStyle.Flat, .Visible = False}
        AddHandler btnReimprimir.Click, Sub() Reimprimir()
        btnEmail = New Button With {.Text = "Enviar por correo", .Location = New Point(300, 366),
                                    .Size = New Size(130, 38), .FlatStyle = FlatStyle.Flat, .Visible = False}
        AddHandler btnEmail.Click, Sub() EnviarCorreo()

        Controls.AddRange(New Control() {lblTipo, rbPrepagado, rbCortesia, lblMonto, txtMonto, lblDias, txtDias,
                                         lblBen, txtBeneficiario, lblMail, txtEmail, lblMedio, cboMedio,
                                         btnEmitir, btnCerrar, lblResultado, btnPreview, btnReimprimir, btnEmail})

        ' CambioTipo is called once directly so the visibility matches the default Prepaid choice.
        CargarMedios()
        CambioTipo(Nothing, Nothing)
    End Sub

    Private Sub CargarMedios()
        ' Loads methods in group 0 that are active and whose id differs from
        ' CuponService.MEDIO_CUPON. Any error leaves the combo unbound, and a prepaid issue is
        ' then refused.
        Try
            ' Medios que pueden cobrar la venta del cupón.
            Dim dt = DatabaseHelper.ExecuteQuery(
                "SELECT id, descripcion FROM tbl_metodos WHERE grupo = 0 AND Estado = 1 AND id <> @c ORDER BY id",
                {MySqlParameterHelper.CreateParameter("@c", CuponService.MEDIO_CUPON, Nothing)})
            cboMedio.DisplayMember = "descripcion"
            cboMedio.ValueMember = "id"
            cboMedio.DataSource = dt
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The parameters exist only to match the event signature; the constructor passes Nothing for
    ''' both.
    ''' </summary>
    Private Sub CambioTipo(sender As Object, e As EventArgs)
        ' El medio de cobro solo aplica al cupón prepagado.
        Dim pre As Boolean = rbPrepagado.Checked
        lblMedio.Visible = pre
        cboMedio.Visible = pre
    End Sub

    Private Sub Emitir(sender As Object, e As EventArgs)
        lblResultado.Text = ""
        ' Hides the follow-up buttons during validation so they never appear next to a failed
        ' attempt.
        OcultarAcciones()

        Dim valor As Decimal
        ' TryParse follows the current culture's separators; zero, negative or non-numeric input
        ' stops here with a warning.
        If Not Decimal.TryParse(txtMonto.Text.Trim(), valor) OrElse valor <= 0D Then
            MessageBox.Show("Ingrese un valor válido, mayor que cero.", "Cupón", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtMonto.Focus()
            Return
        End If

        Dim dias As Integer
        ' Invalid or non-positive values fall back to 90 without a warning: "0" or "abc" give 90,
        ' while "30" gives 30.
        If Not Integer.TryParse(txtDias.Text.Trim(), dias) OrElse dias <= 0 Then dias = 90
        ' The logged-in user is the default issuer; for a courtesy coupon the authorizing
        ' supervisor replaces it.
        Dim usuario As String = BDTools._usuarioLogueado
        Dim beneficiario As String = txtBeneficiario.Text.Trim()

        Dim res As CuponService.ResultadoEmision
        If rbCortesia.Checked Then
            ' La cortesía requiere autorización.
            Dim detalle As String = $"Emisión de cupón de CORTESÍA por S/ {valor:N2}" & If(beneficiario.Length > 0, " para " & beneficiario, "")
            Using auth As New frmAutorizacion("BONIFICAR", "CUPON CORTESIA", detalle)
                auth.ShowDialog(Me)
                ' A refusal shows the dialog's reason in red, and nothing is issued.
                If Not auth.Autorizado Then
                    lblResultado.ForeColor = Color.FromArgb(180, 30, 30)
                    lblResultado.Text = "Emisión cancelada: " & auth.MotivoDelRechazo
                    Return
                End If
                ' The supervisor identified by the authorization dialog is recorded as the issuer
                ' of the courtesy coupon.
                usuario = auth.SupervisorIdentificado
            End Using
            res = CuponService.EmitirCortesia(valor, dias, beneficiario, usuario)
        Else
            ' If nothing valid is selected, for example when the list failed to load, the
            ' voucher is not issued.
            Dim medio As Integer = 1
            ' IsNumeric keeps Convert.ToInt32 from failing on a non-numeric SelectedValue.
            If cboMedio.SelectedValue IsNot Nothing AndAlso IsNumeric(cboMedio.SelectedValue) Then
                medio = Convert.ToInt32(cboMedio.SelectedValue)
            Else
                MessageBox.Show("Seleccione un medio de pago válido.", "Cupón", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
            ' Prepaid issues also carry the chosen payment method and the terminal from
            ' Conexion.Lblterminal.
            res = CuponService.EmitirPrepagado(valor, dias, beneficiario, medio, Conexion.Lblterminal, usuario)
        End If

        ' A service failure is shown in both the label and a message box, and UltimoEmitido keeps
        ' its earlier value.
        If Not res.Ok Then
            lblResultado.ForeColor = Color.FromArgb(180, 30, 30)
            lblResultado.Text = res.Mensaje
            MessageBox.Show(res.Mensaje, "Cupón", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        ' Only a successful issue updates UltimoEmitido, which the caller and the follow-up
        ' buttons read.
        UltimoEmitido = res
        lblResultado.ForeColor = Color.FromArgb(30, 120, 30)
        lblResultado.Text = $"{res.IdCupon} · S/ {res.Valor:N2} · vence {res.Vencimiento:dd/MM/yyyy}"

        ' El cliente se lleva el cupón impreso al emitir. Si falla la impresión el
        ' cupón ya quedó emitido y se puede reimprimir después.
        Try
            ' True makes GenerarEImprimir print as well as generate, and the returned path feeds
            ' preview, reprint and mail.
            _rutaPdf = New PDFCupon().GenerarEImprimir(res, "", True)
        Catch ex As Exception
            ' An empty path makes EnviarCorreo generate a PDF again without printing.
            _rutaPdf = ""
            MessageBox.Show("El cupón se emitió, pero no se pudo imprimir: " & ex.Message & vbCrLf &
                            "Código: " & res.IdCupon, "Impresión", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

        ' The actions are shown even when printing failed, so the user can reprint or send the
        ' coupon.
        MostrarAcciones()
        ' A typed address sends the mail immediately; with the field empty, the button prompts for
        ' one later.
        If txtEmail.Text.Trim().Length > 0 Then EnviarCorreo()
    End Sub

    ''' <summary>Vista previa: abre el PDF en el visor del sistema (sin imprimir).</summary>
    Private Sub VerPdf()
        ' Checks the file as well as the path, since the file may have been removed after
        ' generation.
        If String.IsNullOrEmpty(_rutaPdf) OrElse Not System.IO.File.Exists(_rutaPdf) Then
            MessageBox.Show("No hay un PDF para mostrar.", "Cupón", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Try
            Process.Start(_rutaPdf)
        Catch ex As Exception
            MessageBox.Show("No se pudo abrir el PDF: " & ex.Message, "Cupón", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>Reimprime el último cupón emitido.</summary>
    Private Sub Reimprimir()
        ' Does nothing before the first successful issue in this window.
        If UltimoEmitido Is Nothing Then Return
        Try
            ' Replaces _rutaPdf with the newly generated file.
            _rutaPdf = New PDFCupon().GenerarEImprimir(UltimoEmitido, "", True)
            lblResultado.Text = "Cupón reimpreso: " & UltimoEmitido.IdCupon
        Catch ex As Exception
            MessageBox.Show("No se pudo reimprimir: " & ex.Message, "Cupón", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>Envía el cupón por correo al destinatario del campo, o lo pide si falta.</summary>
    Private Sub EnviarCorreo()
        If UltimoEmitido Is Nothing Then Return
        Dim correo As String = txtEmail.Text.Trim()
        If correo.Length = 0 Then
            ' InputBox returns an empty string on Cancel, which the length check treats as no
            ' address.
            correo = InputBox("Correo del destinatario:", "Enviar cupón")
            If correo Is Nothing OrElse correo.Trim().Length = 0 Then Return
        End If
        ' Asegura el PDF (si no hay uno, lo genera sin imprimir).
        If String.IsNullOrEmpty(_rutaPdf) OrElse Not System.IO.File.Exists(_rutaPdf) Then
            ' False generates the PDF without printing. A failure here is ignored, _rutaPdf keeps
            ' its previous value, and the mail is still attempted.
            Try
                _rutaPdf = New PDFCupon().GenerarEImprimir(UltimoEmitido, "", False)
            Catch
            End Try
        End If
        ' An empty string means the mail was sent; any other text is shown as the error.
        Dim error_ As String = CuponMail.Enviar(correo, _rutaPdf, UltimoEmitido)
        If error_.Length = 0 Then
            lblResultado.ForeColor = Color.FromArgb(30, 120, 30)
            lblResultado.Text = "Cupón enviado a " & correo
        Else
            MessageBox.Show("No se pudo enviar el correo: " & error_, "Cupón", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    ''' <summary>
    ''' The three actions are always shown and hidden together.
    ''' </summary>
    Private Sub MostrarAcciones()
        btnPreview.Visible = True
        btnReimprimir.Visible = True
        btnEmail.Visible = True
    End Sub

    Private Sub OcultarAcciones()
        btnPreview.Visible = False
        btnReimprimir.Visible = False
        btnEmail.Visible = False
    End Sub

End Class
