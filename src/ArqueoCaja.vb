' Runs the blind cash count at the daily close and later shows how it compared with the expected
' cash. SoportaArqueo checks once whether tbl_cajah has the three count columns and caches the
' answer. Without them, PedirConteoCiego lets the close continue and MostrarResultadoArqueo shows
' nothing. PedirConteoCiego sums the denomination boxes into lblTotal.Tag and saves that sum as
' EfectivoDeclarado. MostrarResultadoArqueo reads back the expected, declared and difference
' columns of the same caja row. SqlEfectivoEsperado and EfectivoEsperado apply one cash filter to
' tbl_cajad, as an SQL fragment and as a finished query.
Imports MySql.Data.MySqlClient

''' <summary>
''' Arqueo del cierre diario: el conteo ciego y su exhibición, separados del
''' formulario de cierre.
'''
''' <para>El conteo es ciego a propósito: el efectivo esperado no se le muestra
''' al cajero antes de que cuente; recién al registrar el conteo se enseña la
''' diferencia.</para>
'''
''' <para>Si la base no está actualizada (sin las columnas <c>EfectivoDeclarado</c>,
''' <c>EfectivoEsperado</c> y <c>DiferenciaArqueo</c>), el cierre sigue exactamente
''' como hasta hoy: nada se rompe.</para>
''' </summary>
Public Module ArqueoCaja

    ''' <summary>
    ''' Three states: -1 means not checked yet, 0 means unsupported and 1 means supported. The
    ''' answer is kept for the life of the process, and a failed check is also stored as 0, so the
    ''' check is not retried.
    ''' </summary>
    Private _soporta As Integer = -1
    ''' <summary>
    ''' Each value becomes one row of the dialog and a key of the cajas and parciales dictionaries,
    ''' so values must be distinct within and across both arrays.
    ''' </summary>
    Private ReadOnly BILLETES As Decimal() = {200D, 100D, 50D, 20D, 10D}
    Private ReadOnly MONEDAS As Decimal() = {5D, 2D, 1D, 0.5D, 0.2D, 0.1D}

    ''' <summary>
    ''' Fórmula única del efectivo esperado, sobre el detalle de movimientos de
    ''' la caja (<c>tbl_cajad</c> con alias <c>d</c>).
    ''' </summary>
    Public Function SqlEfectivoEsperado(Optional ByVal aliasD As String = "d") As String
        ' A row counts when its movement type is 1 and its medium is not 56, or when its medium is
        ' 1 whatever its type. This must stay in step with the WHERE clause in EfectivoEsperado.
        Return $"SUM(CASE WHEN ({aliasD}.id_tipmov = 1 AND {aliasD}.id_medio <> 56) " &
               $"OR {aliasD}.id_medio = 1 THEN {aliasD}.Monto ELSE 0 END)"
    End Function

    Public Function EfectivoEsperado(ByVal idCaja As Integer) As Decimal
        Try
            ' Uses the same condition as SqlEfectivoEsperado, filtered to the rows of this caja.
            ' IFNULL turns a caja with no matching rows into 0.
            Dim valor = DatabaseHelper.ExecuteScalar(
                "SELECT IFNULL(SUM(d.Monto), 0) FROM tbl_cajad d " &
                "WHERE d.id = @id AND ((d.id_tipmov = 1 AND d.id_medio <> 56) OR d.id_medio = 1)",
                New MySqlParameter() {MySqlParameterHelper.CreateParameter("@id", idCaja, Nothing)})
            If valor Is Nothing OrElse IsDBNull(valor) Then Return 0D
            Return Convert.ToDecimal(valor)
        Catch ex As Exception
            EventLogHelper.LogError("ArqueoCaja: no se pudo calcular el efectivo esperado", ex, Nothing)
            ' A failed query also yields 0, so callers cannot tell an error from an empty till
            ' except through the log.
            Return 0D
        End Try
    End Function

    Public Function SoportaArqueo() As Boolean
        If _soporta >= 0 Then Return _soporta = 1
        Try
            Dim cant = DatabaseHelper.ExecuteScalar(
                "SELECT COUNT(*) FROM information_schema.columns " &
                "WHERE table_schema = DATABASE() AND table_name = 'tbl_cajah' " &
                "AND column_name IN ('EfectivoDeclarado','EfectivoEsperado','DiferenciaArqueo')",
                New MySqlParameter() {})
            ' Support needs all three columns; finding only one or two of them counts as
            ' unsupported.
            _soporta = If(cant IsNot Nothing AndAlso Not IsDBNull(cant) AndAlso Convert.ToInt32(cant) >= 3, 1, 0)
        Catch ex As Exception
            EventLogHelper.LogError("ArqueoCaja: no se pudo verificar el soporte de arqueo", ex, Nothing)
            _soporta = 0
        End Try
        Return _soporta = 1
    End Function

    ''' <summary>
    ''' Pide el conteo ciego de efectivo. Devuelve <c>False</c> si el cajero
    ''' cancela.
    ''' </summary>
    Public Function PedirConteoCiego(ByVal owner As IWin32Window, ByVal idCaja As Integer, ByVal serieCaja As String) As Boolean
        ' Returning True lets the caller go on with the close as if no count were needed.
        If Not SoportaArqueo() Then Return True

        Dim f As New Form() With {
            .Text = $"Arqueo de caja nro {serieCaja} — conteo de efectivo",
            .FormBorderStyle = FormBorderStyle.FixedDialog,
            .StartPosition = FormStartPosition.CenterParent,
            .MaximizeBox = False, .MinimizeBox = False,
            .BackColor = Color.White, .Font = New Font("Segoe UI", 9.0F),
            .ClientSize = New Size(470, 430)}
        f.Controls.Add(New Label() With {.Text = "Cuente el efectivo de la gaveta",
            .Left = 18, .Top = 14, .Width = 430, .Height = 24,
            .Font = New Font("Segoe UI Semibold", 12.0F), .ForeColor = Color.FromArgb(31, 39, 51)})
        f.Controls.Add(New Label() With {.Text = "Indique cuántos billetes y monedas hay de cada valor. " &
            "El sistema le mostrará la diferencia recién después de registrar el conteo.",
            .Left = 18, .Top = 38, .Width = 434, .Height = 34, .ForeColor = Color.FromArgb(107, 118, 132)})

        Dim lblTotal As New Label() With {.Text = "S/ 0.00", .Left = 250, .Top = 350,
            .Width = 200, .Height = 34, .TextAlign = ContentAlignment.MiddleRight,
            .Font = New Font("Segoe UI", 18.0F, FontStyle.Bold),
            .ForeColor = Color.FromArgb(13, 110, 106)}
        ' Both dictionaries are keyed by denomination so that recalcular can pair each box with
        ' its partial label.
        Dim cajas As New Dictionary(Of Decimal, TextBox)()
        Dim parciales As New Dictionary(Of Decimal, Label)()
        ' A box that is empty or fails to parse counts as 0. For example, 3 in the 20 box and 5 in
        ' the 0.5 box give 60.00 + 2.50 = 62.50. The Decimal total is kept in lblTotal.Tag for the
        ' OK handler and for the code after the dialog.
        Dim recalcular As Action = Sub()
            Dim total As Decimal = 0
            For Each v In cajas
                Dim cant As Integer
                ' Text that is not a number, or is too large for an Integer, leaves cant at 0.
                Integer.TryParse(v.Value.Text.Trim(), cant)
                Dim monto = v.Key * cant
                total += monto
                parciales(v.Key).Text = If(cant > 0, monto.ToString("N2"), "")
            Next
            lblTotal.Text = "S/ " & total.ToString("N2")
            lblTotal.Tag = total
        End Sub
        ' Builds one column at horizontal offset x. Rows start at top 102 and are 30 pixels apart,
        ' so the six coin rows end at 252.
        Dim armarColumna As Action(Of String, Decimal(), Integer) = Sub(titulo As String, valores As Decimal(), x As Integer)
            f.Controls.Add(New Label() With {.Text = titulo, .Left = x, .Top = 80, .Width = 200, .Height = 18,
                .Font = New Font("Segoe UI Semibold", 9.0F), .ForeColor = Color.FromArgb(55, 65, 81)})
            Dim t = 102
            For Each valor In valores
                f.Controls.Add(New Label() With {.Text = "S/ " & valor.ToString("N2"),
                    .Left = x, .Top = t + 4, .Width = 62, .Height = 20,
                    .TextAlign = ContentAlignment.MiddleRight, .ForeColor = Color.FromArgb(55, 65, 81)})
                Dim caja As New TextBox() With {.Left = x + 68, .Top = t, .Width = 48,
                    .TextAlign = HorizontalAlignment.Right, .Font = New Font("Segoe UI", 10.0F)}
                ' Only digits and control keys such as Backspace are accepted when typed.
                AddHandler caja.KeyPress, Sub(s, e)
                    If Not Char.IsControl(e.KeyChar) AndAlso Not Char.IsDigit(e.KeyChar) Then e.Handled = True
                End Sub
                ' Every edit recalculates all partials and the total, not only the row that
                ' changed.
                AddHandler caja.TextChanged, Sub() recalcular()
                Dim lblP As New Label() With {.Text = "", .Left = x + 120, .Top = t + 4, .Width = 74, .Height = 20,
                    .TextAlign = ContentAlignment.MiddleRight, .ForeColor = Color.FromArgb(107, 118, 132)}
                f.Controls.Add(caja) : f.Controls.Add(lblP)
                cajas(valor) = caja : parciales(valor) = lblP
                t += 30
            Next
        End Sub
        armarColumna.Invoke("BILLETES", BILLETES, 18)
        armarColumna.Invoke("MONEDAS", MONEDAS, 250)
        f.Controls.Add(New Label() With {.Text = "Total contado", .Left = 18, .Top = 360, .Width = 200, .Height = 20,
            .Font = New Font("Segoe UI Semibold", 10.0F), .ForeColor = Color.FromArgb(55, 65, 81)})
        f.Controls.Add(lblTotal)

        Dim btnOk As New Button() With {.Text = "Registrar conteo", .Left = 18, .Top = 392, .Width = 220, .Height = 30,
            .FlatStyle = FlatStyle.Flat, .BackColor = Color.FromArgb(13, 110, 106), .ForeColor = Color.White}
        btnOk.FlatAppearance.BorderSize = 0
        Dim btnCancel As New Button() With {.Text = "Cancelar cierre", .Left = 246, .Top = 392, .Width = 204, .Height = 30,
            .FlatStyle = FlatStyle.Flat, .DialogResult = DialogResult.Cancel,
            .BackColor = Color.FromArgb(240, 242, 245), .ForeColor = Color.FromArgb(90, 100, 112)}
        btnCancel.FlatAppearance.BorderSize = 0
        f.Controls.AddRange(New Control() {btnOk, btnCancel})
        f.CancelButton = btnCancel
        AddHandler btnOk.Click, Sub()
            ' Tag stays Nothing until the first edit, which is treated as a total of 0.
            Dim t = If(lblTotal.Tag Is Nothing, 0D, CDec(lblTotal.Tag))
            ' A zero total must be confirmed, and the default button is No. Answering No returns
            ' without closing, so the cashier can keep counting.
            If t <= 0 AndAlso
               MessageBox.Show(f, "El conteo está en S/ 0.00. ¿La gaveta quedó realmente vacía?", "Confirmar conteo",
                               MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                               MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return
            f.DialogResult = DialogResult.OK : f.Close()
        End Sub

        ' The Cancel button, Escape or closing the window all give Cancel, which aborts the close.
        Dim resultado As DialogResult = f.ShowDialog(owner)
        ' The total is read before Dispose because the label goes away with the form.
        Dim declarado As Decimal = If(lblTotal.Tag Is Nothing, 0D, CDec(lblTotal.Tag))
        f.Dispose()
        ' False means only that the cashier cancelled. A failed save below still returns True.
        If resultado <> DialogResult.OK Then Return False
        Try
            DatabaseHelper.ExecuteNonQuery(
                "UPDATE tbl_cajah SET EfectivoDeclarado = @m WHERE id = @id",
                New MySqlParameter() {MySqlParameterHelper.CreateDecimalParameter("@m", declarado),
                                      MySqlParameterHelper.CreateParameter("@id", idCaja, Nothing)})
        Catch ex As Exception
            ' No detiene el cierre.
            EventLogHelper.LogError("ArqueoCaja: no se pudo guardar el conteo declarado", ex, Nothing)
            MessageBox.Show(owner, "No se pudo guardar el conteo: " & ex.Message, "Arqueo",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Muestra el resultado del arqueo con la diferencia cuando el cierre ya
    ''' quedó registrado con arqueo.
    ''' </summary>
    Public Sub MostrarResultadoArqueo(ByVal owner As IWin32Window, ByVal idCaja As Integer)
        ' Does nothing on a database without the count columns.
        If Not SoportaArqueo() Then Return
        Try
            Dim tabla = DatabaseHelper.ExecuteQuery(
                "SELECT EfectivoEsperado, EfectivoDeclarado, DiferenciaArqueo FROM tbl_cajah WHERE id = @id",
                New MySqlParameter() {MySqlParameterHelper.CreateParameter("@id", idCaja, Nothing)})
            If tabla Is Nothing OrElse tabla.Rows.Count = 0 Then Return
            Dim r = tabla.Rows(0)
            ' With no declared count there is nothing to compare, so no message is shown.
            If IsDBNull(r("EfectivoDeclarado")) Then Return
            Dim esperado As Decimal = If(IsDBNull(r("EfectivoEsperado")), 0D, Convert.ToDecimal(r("EfectivoEsperado")))
            Dim declarado As Decimal = Convert.ToDecimal(r("EfectivoDeclarado"))
            ' The stored difference is preferred; otherwise it is computed as counted minus
            ' expected. For example, expected 150.00 and counted 148.50 give -1.50, shown as
            ' "FALTAN S/ 1.50".
            Dim diferencia As Decimal = If(IsDBNull(r("DiferenciaArqueo")), declarado - esperado,
                                           Convert.ToDecimal(r("DiferenciaArqueo")))
            Dim resumen As String
            Dim icono As MessageBoxIcon
            ' Differences under half a cent are treated as zero, which absorbs rounding.
            If Math.Abs(diferencia) < 0.005D Then
                resumen = "La caja cuadra."
                icono = MessageBoxIcon.Information
            ElseIf diferencia < 0 Then
                resumen = $"FALTAN S/ {Math.Abs(diferencia):N2}."
                icono = MessageBoxIcon.Warning
            Else
                resumen = $"SOBRAN S/ {diferencia:N2}."
                icono = MessageBoxIcon.Warning
            End If
            MessageBox.Show(owner,
                $"Efectivo esperado:  S/ {esperado:N2}" & vbCrLf &
                $"Efectivo contado:   S/ {declarado:N2}" & vbCrLf & vbCrLf &
                resumen & vbCrLf & vbCrLf &
                "La diferencia quedó registrada en el cierre y en el informe.",
                "Resultado del arqueo", MessageBoxButtons.OK, icono)
        Catch ex As Exception
            ' Errors are only logged, and the cashier sees no message.
            EventLogHelper.LogError("ArqueoCaja: no se pudo mostrar el resultado del arqueo", ex, Nothing)
        End Try
    End Sub

End Module
