' Shows a confirmation dialog before a sale document is issued, listing the sale's lines flagged
' 'V' that are not in state 99, along with the amount given away on each. The shared Confirmar
' reads those lines first and opens the dialog only when at least one exists. The private
' constructor adds up the per-line amounts and asks the database once whether any active user with
' a PIN holds AUT_BONIFICAR. That flag decides both the layout and what the accept button does.
' The instance Confirmar then either just writes a log entry, or checks a numeric PIN through
' AutorizacionService and logs every attempt, and it sets DialogResult.OK only on success.
Imports MySql.Data.MySqlClient

''' <summary>
''' Confirmación de emisión para las cuentas que contienen bonificaciones
''' ("Regalados"). Muestra los artículos bonificados y su valor total.
''' Si hay autorizadores con PIN cargados, se exige uno; si no, facturar igual
''' deja la constancia en la bitácora.
'''
'''   Dim ok As Boolean = frmConfirmarBonificaciones.Confirmar(Me, terminal, venta, documento)
'''   If Not ok Then Return
''' </summary>
Public Class frmConfirmarBonificaciones
    Inherits Form

    ''' <summary>
    ''' Authorization type passed to AutorizacionService, both for PIN verification and for every
    ''' log entry this dialog writes.
    ''' </summary>
    Private Const TIPO As String = "BONIFICAR"

    Private ReadOnly _terminal As Integer
    Private ReadOnly _venta As Integer
    Private ReadOnly _documento As String
    ''' <summary>
    ''' Sum of the regalado column, fixed in the constructor; it is shown in the footer and included
    ''' in every log detail.
    ''' </summary>
    Private ReadOnly _total As Decimal
    ''' <summary>
    ''' Decided once in the constructor; when False, _txtPin is never created and the accept button
    ''' logs the event without asking for a PIN.
    ''' </summary>
    Private ReadOnly _exigePin As Boolean

    Private _txtPin As TextBox
    Private _lblAviso As Label
    ''' <summary>
    ''' Receives the verified user only after a PIN passes both the match and the permission checks.
    ''' </summary>
    Private _supervisor As String = ""

    ''' <returns>True si se autorizó la emisión (o no hace falta); False si la canceló</returns>
    Public Shared Function Confirmar(owner As IWin32Window, terminal As Integer,
                                     venta As Integer, documento As String) As Boolean
        Dim dt As DataTable
        ' A read failure is logged and the method returns True, so the sale continues without
        ' showing the dialog.
        Try
            dt = Lineas(terminal, venta)
        Catch ex As Exception
            EventLogHelper.LogError("Bonificaciones: no se pudieron leer las líneas", ex, Nothing)
            Return True
        End Try
        ' A Nothing table or an empty one means there is nothing to confirm, and the caller gets
        ' True.
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return True

        ' Using disposes the form after ShowDialog returns. Only an OK result set by the instance
        ' Confirmar yields True; Cancel, Escape or closing the window yields False.
        Using dlg As New frmConfirmarBonificaciones(terminal, venta, documento, dt)
            Return dlg.ShowDialog(owner) = DialogResult.OK
        End Using
    End Function

    ' ---------------- datos ----------------
    ''' <summary>
    ''' Líneas bonificadas de la venta. El importe regalado se calcula:
    ''' lo que valdría (PrecioO) menos lo que se cobra (Precio).
    ''' </summary>
    Private Shared Function Lineas(terminal As Integer, venta As Integer) As DataTable
        ' regalado is Cantidad times (list price minus charged price), rounded to two decimals.
        ' For example, 3 units listed at 12.50 and charged 0 give 37.50. A line charged above its
        ' list price gives a negative amount, which lowers the total. If Cantidad is NULL the
        ' whole product is NULL, which is why readers check regalado and Cantidad for DBNull.
        ' Articles missing from tbl_articulos fall back to their id as the description, cut to 60
        ' characters.
        Dim sql As String =
            "SELECT d.Secuencia, d.id_articulo," &
            "        LEFT(IFNULL(a.Descripcion, d.id_articulo), 60) AS descripcion," &
            "        d.Cantidad, IFNULL(d.PrecioO,0) AS lista, IFNULL(d.Precio,0) AS cobra," &
            "        ROUND(d.Cantidad * (IFNULL(d.PrecioO,0) - IFNULL(d.Precio,0)), 2) AS regalado" &
            "   FROM tbl_pedidod d" &
            "   LEFT JOIN tbl_articulos a ON a.id = d.id_articulo" &
            "  WHERE d.id_terminal = @t AND d.id_venta = @v" &
            "    AND d.Flag = 'V' AND IFNULL(d.Estado,0) <> 99" &
            "  ORDER BY d.Secuencia"
        ' Terminal and sale ids are passed as parameters rather than concatenated into the SQL.
        Return DatabaseHelper.ExecuteQuery(sql, {
            MySqlParameterHelper.CreateParameter("@t", terminal, Nothing),
            MySqlParameterHelper.CreateParameter("@v", venta, Nothing)
        })
    End Function

    ''' <summary>¿Alguien tiene el permiso AUT_BONIFICAR con PIN cargado?</summary>
    Private Shared Function HayAutorizadores() As Boolean
        Try
            ' Counts active users who have a non-empty PIN and the AUT_BONIFICAR permission set to
            ' 1; any count above zero switches the dialog to PIN mode.
            Dim n As Object = DatabaseHelper.ExecuteScalar(
                "SELECT COUNT(*) FROM tbl_usuarios u" &
                "  WHERE u.Estado = 1 AND IFNULL(u.pin,'') <> ''" &
                "    AND EXISTS (SELECT 1 FROM tbl_controlaccess c" &
                "                 WHERE c.id_user = u.id AND c.id = 'AUT_BONIFICAR' AND c.Permiso = 1)")
            ' A Nothing or DBNull scalar is treated as zero authorizers.
            Return n IsNot Nothing AndAlso Not IsDBNull(n) AndAlso Convert.ToInt32(n) > 0
        Catch ex As Exception
            EventLogHelper.LogError("Bonificaciones: no se pudo verificar autorizadores", ex, Nothing)
            ' On a query failure the dialog takes the no-PIN path, which still writes a log entry.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Private, so instances come only from the shared Confirmar, which has already made sure dt
    ''' holds at least one row.
    ''' </summary>
    Private Sub New(terminal As Integer, venta As Integer, documento As String, dt As DataTable)
        _terminal = terminal
        _venta = venta
        _documento = documento

        For Each r As DataRow In dt.Rows
            ' DBNull rows add zero. For example, regalado values of 37.50, NULL and 12.00 give a
            ' _total of 49.50.
            _total += If(IsDBNull(r("regalado")), 0D, Convert.ToDecimal(r("regalado")))
        Next
        _exigePin = HayAutorizadores()

        ' Must run after _total and _exigePin are set, because the layout reads both.
        ArmarInterfaz(dt)
    End Sub

    ' ---------------- interfaz ----------------
    Private Sub ArmarInterfaz(dt As DataTable)
        Text = "Bonificaciones en esta cuenta"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        BackColor = Color.White
        Font = New Font("Segoe UI", 9.0!)
        ClientSize = New Size(620, 470)

        ' --- cabecera ---
        Dim header As New Panel With {.Left = 0, .Top = 0, .Width = 620, .Height = 74, .BackColor = Color.FromArgb(163, 45, 45)}
        header.Controls.Add(New Label With {
            .Text = "ATENCIÓN: esta cuenta tiene productos REGALADOS",
            .Left = 18, .Top = 12, .Width = 580, .Height = 26,
            .Font = New Font("Segoe UI Semibold", 13.0!),
            .ForeColor = Color.White, .BackColor = Color.Transparent})
        ' The count refers to lines, not units.
        header.Controls.Add(New Label With {
            .Text = $"{dt.Rows.Count} ítem(s) bonificado(s) en {_documento}. Revise antes de facturar.",
            .Left = 18, .Top = 42, .Width = 580, .Height = 20,
            .ForeColor = Color.FromArgb(255, 225, 225), .BackColor = Color.Transparent})
        Controls.Add(header)

        ' --- detalle de artículos bonificados ---
        Dim grid As New DataGridView With {
            .Left = 18, .Top = 90, .Width = 584, .Height = 210,
            .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .ReadOnly = True,
            .RowHeadersVisible = False, .AllowUserToResizeRows = False,
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
            .BackgroundColor = Color.White, .BorderStyle = BorderStyle.FixedSingle,
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None}
        grid.ColumnHeadersDefaultCellStyle.Font = New Font("Segoe UI Semibold", 9.0!)
        grid.Columns.Add("art", "Artículo")
        grid.Columns.Add("cant", "Cant.")
        grid.Columns.Add("lista", "Precio lista")
        grid.Columns.Add("cobra", "Se cobra")
        grid.Columns.Add("regalado", "Se regala")
        ' Column 0 holds the description; columns 1 to 4 hold right-aligned N2 numbers, and the
        ' last one is highlighted.
        grid.Columns(0).Width = 250
        For k As Integer = 1 To 4
            grid.Columns(k).Width = 80
            grid.Columns(k).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        Next
        grid.Columns(4).DefaultCellStyle.ForeColor = Color.FromArgb(163, 45, 45)
        grid.Columns(4).DefaultCellStyle.Font = New Font("Segoe UI Semibold", 9.0!)
        For Each r As DataRow In dt.Rows
            ' Cells receive preformatted text. lista and cobra are converted directly because the
            ' query's IFNULL keeps them non-null, while Cantidad and regalado may be NULL and then
            ' show 0.00.
            grid.Rows.Add(Convert.ToString(r("descripcion")),
                          If(IsDBNull(r("Cantidad")), 0D, Convert.ToDecimal(r("Cantidad"))).ToString("N2"),
                          Convert.ToDecimal(r("lista")).ToString("N2"),
                          Convert.ToDecimal(r("cobra")).ToString("N2"),
                          If(IsDBNull(r("regalado")), 0D, Convert.ToDecimal(r("regalado"))).ToString("N2"))
        Next
        Controls.Add(grid)

        ' --- importe regalado ---
        Controls.Add(New Label With {
            .Text = "Valor total regalado", .Left = 18, .Top = 312, .Width = 300, .Height = 26,
            .Font = New Font("Segoe UI Semibold", 11.0!), .ForeColor = Color.FromArgb(55, 65, 81)})
        Controls.Add(New Label With {
            .Text = "S/ " & _total.ToString("N2"), .Left = 322, .Top = 306, .Width = 280, .Height = 36,
            .TextAlign = ContentAlignment.MiddleRight,
            .Font = New Font("Segoe UI", 20.0!, FontStyle.Bold),
            .ForeColor = Color.FromArgb(163, 45, 45)})

        ' Base row for either the PIN input or the no-authorizer notice; the message label sits 34
        ' pixels below it in both cases.
        Dim y As Integer = 356
        If _exigePin Then
            Controls.Add(New Label With {
                .Text = "PIN del supervisor:", .Left = 18, .Top = y + 4, .Width = 130, .Height = 22,
                .ForeColor = Color.FromArgb(55, 65, 81)})
            ' The PIN is limited to 8 characters.
            _txtPin = New TextBox With {.Left = 152, .Top = y, .Width = 130, .Font = New Font("Segoe UI", 13.0!),
                                        .PasswordChar = "●"c, .UseSystemPasswordChar = True, .MaxLength = 8}
            ' Digits and control keys such as Backspace pass; any other typed character is
            ' discarded.
            AddHandler _txtPin.KeyPress, Sub(s, e)
                                             If Not Char.IsControl(e.KeyChar) AndAlso Not Char.IsDigit(e.KeyChar) Then e.Handled = True
                                         End Sub
            Controls.Add(_txtPin)
        Else
            Controls.Add(New Label With {
                .Text = "Ningún usuario tiene el permiso AUT_BONIFICAR con PIN cargado, así que no se puede exigir autorización. Quedará anotado en la bitácora.",
                .Left = 18, .Top = y, .Width = 584, .Height = 34,
                .ForeColor = Color.FromArgb(150, 100, 20)})
        End If

        ' Starts empty and is where the accept path reports every PIN problem.
        _lblAviso = New Label With {.Text = "", .Left = 18, .Top = y + 34, .Width = 584, .Height = 20,
                                    .ForeColor = Color.FromArgb(192, 57, 43), .Font = New Font("Segoe UI Semibold", 9.0!)}
        Controls.Add(_lblAviso)

        ' --- botones ---
        Dim btnOk As New Button With {
            .Text = If(_exigePin, "Autorizar y facturar", "Facturar igual"), .Left = 300, .Top = 420, .Width = 160, .Height = 34,
            .FlatStyle = FlatStyle.Flat, .BackColor = Color.FromArgb(163, 45, 45), .ForeColor = Color.White,
            .Font = New Font("Segoe UI Semibold", 9.5!)}
        btnOk.FlatAppearance.BorderSize = 0
        ' This button has no DialogResult, so the form stays open until the instance Confirmar
        ' sets OK; Enter reaches it through AcceptButton.
        AddHandler btnOk.Click, Sub() Confirmar()

        Dim btnCancel As New Button With {
            .Text = "Cancelar", .Left = 468, .Top = 420, .Width = 134, .Height = 34, .FlatStyle = FlatStyle.Flat,
            .DialogResult = DialogResult.Cancel, .BackColor = Color.FromArgb(240, 242, 245),
            .ForeColor = Color.FromArgb(90, 100, 112), .Font = New Font("Segoe UI Semibold", 9.5!)}
        btnCancel.FlatAppearance.BorderSize = 0

        Controls.Add(btnOk)
        Controls.Add(btnCancel)
        ' Escape maps to Cancel, which the shared Confirmar turns into False.
        CancelButton = btnCancel
        AcceptButton = btnOk
    End Sub

    ''' <summary>Verifica el PIN y deja la constancia.</summary>
    Private Sub Confirmar()
        ' Common prefix for every log entry; for example, a total of 49.50 produces "49.50
        ' regalado en" followed by the document.
        Dim detalle As String = String.Format("{0:N2} regalado en {1}", _total, _documento)

        ' With no authorizers configured, the event is logged as accepted with an empty user and
        ' the dialog closes with OK.
        If Not _exigePin Then
            ' Trazabilidad obligatoria aunque no haya autorizadores configurados.
            AutorizacionService.Anotar(TIPO, "", _documento, detalle & "  ·  (sin autorizadores configurados)", True)
            DialogResult = DialogResult.OK
            Close()
            Return
        End If

        ' _txtPin always exists in this branch, because it is created whenever _exigePin is True.
        Dim pin As String = If(_txtPin Is Nothing, "", _txtPin.Text.Trim())
        ' An empty PIN is rejected here without calling Verificar and without writing to the log.
        If pin.Length = 0 Then
            _lblAviso.Text = "Ingrese el PIN del supervisor."
            _txtPin.Focus()
            Return
        End If

        ' The result reports separately whether the PIN matched a user and whether that user holds
        ' the permission, and each outcome is logged differently.
        Dim v As AutorizacionService.Verificacion = AutorizacionService.Verificar(TIPO, pin)
        If Not v.PinValido Then
            _lblAviso.Text = "PIN no reconocido."
            ' An unknown PIN is logged as rejected with no user, and the field is cleared for
            ' another try while the dialog stays open.
            AutorizacionService.Anotar(TIPO, "", _documento, detalle & "  ·  PIN no reconocido", False)
            _txtPin.Clear()
            _txtPin.Focus()
            Return
        End If
        If Not v.TienePermiso Then
            _lblAviso.Text = $"{v.Usuario} no tiene permiso para autorizar bonificaciones."
            ' Here the PIN identified a user, so the rejected entry records who tried.
            AutorizacionService.Anotar(TIPO, v.Usuario, _documento, detalle & "  ·  sin permiso AUT_BONIFICAR", False)
            _txtPin.Clear()
            _txtPin.Focus()
            Return
        End If

        ' This is the only path that closes the dialog with a named supervisor.
        _supervisor = v.Usuario
        AutorizacionService.Anotar(TIPO, v.Usuario, _documento, detalle, True)
        DialogResult = DialogResult.OK
        Close()
    End Sub

End Class
