''' <summary>
''' Dialog that checks a coupon code and then redeems it against one sale. Pressing Enter in the
''' text box validates the code and keeps the result in _validado, which also enables the apply
''' button; any edit to the text clears that result, so Aplicar only acts on the code currently
''' shown. Aplicar asks for a supervisor's authorization when the coupon is a courtesy one or its
''' signature is not valid. It then redeems min(coupon value, balance), stores the outcome in
''' Redimido and closes with DialogResult.OK.
''' </summary>
Public Class frmRedimirCupon
    Inherits Form
    Private ReadOnly _tipdoc As String
    Private ReadOnly _terminal, _venta, _idCaja As Integer
    Private ReadOnly _saldo As Decimal

    ''' <summary>
    ''' Last successful validation, or Nothing when no valid code is pending.
    ''' </summary>
    Private _validado As CuponService.ResultadoValidacion = Nothing

    ''' <summary>
    ''' Set only when the redemption succeeds, just before the form closes with OK.
    ''' </summary>
    Public Property Redimido As CuponService.ResultadoRedencion = Nothing

    Public Sub New(tipdoc As String, terminal As Integer, venta As Integer,
                   idCaja As Integer, saldo As Decimal)
        _tipdoc = tipdoc : _terminal = terminal : _venta = venta
        _idCaja = idCaja : _saldo = saldo
        Construir()
    End Sub

    Private Sub Construir()
        Text = "Redimir cupón de consumo" : FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent : MaximizeBox = False : MinimizeBox = False
        ClientSize = New Size(430, 220) : BackColor = Color.White : Font = New Font("Segoe UI", 9.75!)

        Dim lbl As New Label With {.Text = "Escanee el QR del cupón o teclee su código:", .Location = New Point(20, 20), .AutoSize = True}
        txtCupon = New TextBox With {.Location = New Point(20, 46), .Width = 390, .Font = New Font("Segoe UI", 12.0!, FontStyle.Bold), .CharacterCasing = CharacterCasing.Upper}
        AddHandler txtCupon.KeyDown, Sub(s, e)
                                         If e.KeyCode = Keys.Enter Then
                                             ' Suppressing the key stops Enter from reaching the
                                             ' text box or triggering any default handling before
                                             ' validation runs.
                                             e.SuppressKeyPress = True
                                             Validar()
                                         End If
                                     End Sub
        AddHandler txtCupon.TextChanged, Sub(s, e)
                                             ' Editing the code invalidates the earlier
                                             ' validation, so a changed code must be validated
                                             ' again before it can be applied.
                                             btnAplicar.Enabled = False : _validado = Nothing
                                         End Sub
        lblInfo = New Label With {.Location = New Point(20, 86), .Size = New Size(390, 60), .Font = New Font("Segoe UI", 10.0!, FontStyle.Bold)}
        btnAplicar = New Button With {.Text = "Aplicar cupón", .Location = New Point(180, 165), .Size = New Size(140, 42),
            .BackColor = Color.FromArgb(43, 139, 43), .ForeColor = Color.White, .FlatStyle = FlatStyle.Flat,
            .Font = New Font("Segoe UI", 10.0!, FontStyle.Bold), .Enabled = False}
        AddHandler btnAplicar.Click, Sub() Aplicar()
        btnCancelar = New Button With {.Text = "Cancelar", .Location = New Point(330, 165), .Size = New Size(80, 42),
            .FlatStyle = FlatStyle.Flat, .DialogResult = DialogResult.Cancel}
        Controls.AddRange(New Control() {lbl, txtCupon, lblInfo, btnAplicar, btnCancelar})
        ' Escape closes the dialog through btnCancelar with DialogResult.Cancel.
        CancelButton = btnCancelar
        AddHandler Me.Shown, Sub() txtCupon.Focus()
    End Sub

    ' Valida el código ingresado. No consume aún.
    Private Sub Validar()
        btnAplicar.Enabled = False : _validado = Nothing
        Dim raw = txtCupon.Text.Trim()
        ' Blank input returns with the button already disabled and the label unchanged.
        If raw.Length = 0 Then Return
        Dim r = CuponService.ValidarEntrada(raw)
        If Not r.Ok Then
            lblInfo.ForeColor = Color.FromArgb(180, 30, 30) : lblInfo.Text = r.Mensaje : Return
        End If
        _validado = r
        ' A coupon whose signature does not check out is treated as typed by hand.
        Dim manual = Not r.FirmaValida
        Dim origenTxt = If(r.EsCortesia, "Cortesía", "Prepagado")
        ' The amount applied is capped by the sale balance. For example, a 50.00 coupon on a 30.00
        ' balance applies 30.00, and a 20.00 coupon applies 20.00.
        Dim aplica = Math.Min(r.Valor, _saldo)
        lblInfo.ForeColor = Color.FromArgb(30, 120, 30)
        lblInfo.Text = $"{r.IdCupon} · {origenTxt} · S/ {r.Valor:N2}" & vbCrLf &
            $"Se aplicará S/ {aplica:N2} a esta venta." &
            If(manual, vbCrLf & "Ingresado a mano: requerirá autorización.", "")
        btnAplicar.Enabled = True
    End Sub

    ' Consume el cupón tras autorizar lo que corresponda.
    Private Sub Aplicar()
        If _validado Is Nothing Then Return
        Dim manual = Not _validado.FirmaValida
        Dim usuario = BDTools._usuarioLogueado
        ' Permiso: cortesía -> "BONIFICAR"; si no, firma ausente/inválida -> "CUPON_MANUAL"
        Dim permiso As String = ""
        ' The courtesy check comes first, so a courtesy coupon with an invalid signature asks only
        ' for BONIFICAR.
        If _validado.EsCortesia Then
            permiso = "BONIFICAR"
        ElseIf manual Then
            permiso = "CUPON_MANUAL"
        End If
        If permiso.Length > 0 Then
            Dim motivo = $"Redención de cupón {_validado.IdCupon} por S/ {_validado.Valor:N2}"
            Using fa As New frmAutorizacion(permiso, "CUPON " & _validado.IdCupon, motivo)
                fa.ShowDialog(Me)
                If Not fa.Autorizado Then
                    lblInfo.ForeColor = Color.FromArgb(180, 30, 30) : lblInfo.Text = "No autorizado: " & fa.MotivoDelRechazo : Return
                End If
                ' After authorization, the redemption is recorded under the supervisor instead of
                ' the logged-in user.
                usuario = fa.SupervisorIdentificado
            End Using
        End If
        ' Computed the same way as in Validar, so it matches the amount the label showed.
        Dim aplica = Math.Min(_validado.Valor, _saldo)
        Dim rr = CuponService.EjecutarRedencion(_validado.IdCupon, _tipdoc, _terminal, _venta, aplica, _idCaja, usuario)
        If rr.Ok Then
            Redimido = rr : DialogResult = DialogResult.OK : Close()
        Else
            ' The button stays disabled until the code is validated again with Enter.
            lblInfo.ForeColor = Color.FromArgb(180, 30, 30) : lblInfo.Text = rr.Mensaje : btnAplicar.Enabled = False
        End If
    End Sub
End Class
