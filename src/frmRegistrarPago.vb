Imports System.Data
Imports System.Globalization
Imports System.Windows.Forms
Imports MySql.Data.MySqlClient

Friend Class frmRegistrarPago

    ''' <summary>
    ''' Purchase record that every payment row inserted by this form is attached to; it also feeds
    ''' the supplier lookup in the credit-note query.
    ''' </summary>
    Private _idCompra As Integer
    ''' <summary>
    ''' Amount still owed on the purchase. It pre-fills the amount, caps what a credit note applies,
    ''' and triggers the overpayment prompt on save.
    ''' </summary>
    Private _saldoPendiente As Decimal

    ''' <summary>
    ''' The caller supplies both values; the form does not re-read the balance from the database.
    ''' </summary>
    Public Sub New(idCompra As Integer, saldoPendiente As Decimal)
        InitializeComponent()
        _idCompra = idCompra
        _saldoPendiente = saldoPendiente
    End Sub

    Private Sub frmRegistrarPago_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' ── Tipos de pago ──────────────────────────────────────────────────────
        cboTipoPago.Items.AddRange(New Object() {
            "TRANSFERENCIA", "CHEQUE", "EFECTIVO", "OTRO", "NOTA DE CRÉDITO"})
        ' Setting the index raises the payment-type change handler before the account and
        ' credit-note lists are filled, so the first pass only adjusts visibility and unlocks the
        ' amount.
        cboTipoPago.SelectedIndex = 0
        dtpFechaPago.Value = DateTime.Today
        ' Pre-fills the full balance with thousands separators, e.g. 1234.5 shows as 1,234.50; the
        ' save handler strips the commas before parsing.
        txtMonto.Text = Format(_saldoPendiente, "##,##0.00")
        lblSaldoVal.Text = "S/ " & Format(_saldoPendiente, "##,##0.00")

        ' ── Cuentas bancarias ─────────────────────────────────────────────────
        CargarCuentasBancarias()

        ' ── Notas de crédito disponibles ──────────────────────────────────────
        CargarNotasCredito()
    End Sub

    Private Sub CargarCuentasBancarias()
        ' The first row has an empty id and acts as "no account", which is why the save handler
        ' only reads an id when the selected index is above zero.
        Conexion.Cargar_Combo(cboCuenta,
            "SELECT '' id, '-- Sin cuenta bancaria --' Banco " &
            "UNION ALL SELECT cuenta id, " &
            "CONCAT(Banco, ' ', Simbolo, '  ', Cuenta) Banco " &
            "FROM vw_bancocuenta")
        ' Starts on the "no account" row, so an unchanged selection saves NULL.
        cboCuenta.SelectedIndex = 0
    End Sub

    Private Sub CargarNotasCredito()
        ' Lists credit documents (negative total, not annulled) for the same business name as this
        ' purchase, one row per series and number. Remaining credit is the total minus the
        ' payments already recorded against those ids. Because each application is stored as a
        ' negative payment on the note, a note of -500 with one -200 application gives -500 -
        ' (-200) = -300. That is still below zero, so the row is kept and shows 300.00 available.
        ' Once the remaining amount reaches zero, the row drops out.
        Dim sql As String =
            "SELECT MIN(cc.id) AS id, " &
            "  CONCAT(cc.serie,'-',cc.numero, ' | Crédito disp.: ', " &
            "  FORMAT(ABS(MAX(cc.total) - COALESCE((SELECT SUM(p.monto) FROM tbl_compras_pago p " &
            "    WHERE p.id_compra IN (SELECT id FROM tbl_compras_cabecera x WHERE x.serie=cc.serie AND x.numero=cc.numero)),0)), 2)) AS descripcion, " &
            "  ABS(MAX(cc.total) - COALESCE((SELECT SUM(p.monto) FROM tbl_compras_pago p " &
            "    WHERE p.id_compra IN (SELECT id FROM tbl_compras_cabecera x WHERE x.serie=cc.serie AND x.numero=cc.numero)),0)) AS credito_disponible " &
            "FROM tbl_compras_cabecera cc " &
            "WHERE cc.razon_social = (SELECT razon_social FROM tbl_compras_cabecera WHERE id=" & _idCompra & " LIMIT 1) " &
            "  AND cc.total < 0 " &
            "  AND cc.estado <> 'ANULADO' " &
            "GROUP BY cc.serie, cc.numero " &
            "HAVING (MAX(cc.total) - COALESCE((SELECT SUM(p.monto) FROM tbl_compras_pago p " &
            "    WHERE p.id_compra IN (SELECT id FROM tbl_compras_cabecera x WHERE x.serie=cc.serie AND x.numero=cc.numero)),0)) < 0 " &
            "ORDER BY MIN(cc.fecha_emision) DESC"
        Conexion.Cargar_Combo(cboNotaCredito, sql)
    End Sub

    Private Sub cboTipoPago_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboTipoPago.SelectedIndexChanged
        ' These string checks must match the texts added in the load handler exactly, accent
        ' included.
        Dim esNC As Boolean = (cboTipoPago.Text = "NOTA DE CRÉDITO")
        Dim esBancario As Boolean = (cboTipoPago.Text = "TRANSFERENCIA" OrElse cboTipoPago.Text = "CHEQUE")
        lblNotaCredito.Visible = esNC
        cboNotaCredito.Visible = esNC
        lblCuenta.Visible = esBancario
        cboCuenta.Visible = esBancario
        ' Credit-note mode recomputes and locks the amount; every other type unlocks it for manual
        ' entry.
        If esNC Then cboNotaCredito_SelectedIndexChanged(sender, e) Else txtMonto.ReadOnly = False
    End Sub

    Private Sub cboNotaCredito_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboNotaCredito.SelectedIndexChanged
        ' Guard needed because changes to the note list also fire this handler while another
        ' payment type is active.
        If cboTipoPago.Text <> "NOTA DE CRÉDITO" Then Exit Sub
        Dim row = TryCast(cboNotaCredito.SelectedItem, DataRowView)
        If row Is Nothing Then Exit Sub
        Dim creditoDisponible As Decimal = Convert.ToDecimal(row("credito_disponible"))
        ' Applies the smaller of credit and balance, e.g. credit 300 against a balance of 450
        ' fills 300.00.
        Dim montoAplicar As Decimal = Math.Min(creditoDisponible, _saldoPendiente)
        txtMonto.Text = Format(montoAplicar, "##,##0.00")
        txtMonto.ReadOnly = True
        ' Keeps only the series-number part before the "|" in the description built by the query.
        Dim descNC As String = row("descripcion").ToString().Split("|"c)(0).Trim()
        txtReferencia.Text = "Compensacion NC: " & descNC
    End Sub

    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        Dim monto As Decimal
        ' Rejects text that does not parse as well as zero or negative amounts.
        If Not Decimal.TryParse(txtMonto.Text.Replace(",", ""), monto) OrElse monto <= 0 Then
            MessageBox.Show("El monto debe ser mayor a cero.", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtMonto.Focus() : Exit Sub
        End If
        ' Paying more than the balance is allowed after a Yes confirmation.
        If monto > _saldoPendiente Then
            If MessageBox.Show(
                $"El monto S/ {Format(monto, "##,##0.00")} supera el saldo S/ {Format(_saldoPendiente, "##,##0.00")}. ¿Continuar?",
                "Confirmar", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Sub
        End If

        ' The invariant culture guarantees a "." decimal point in the SQL text whatever the
        ' machine's regional settings, and the date is sent as yyyy-MM-dd.
        Dim inv As CultureInfo = CultureInfo.InvariantCulture
        Dim fechaStr As String = Format(dtpFechaPago.Value, "yyyy-MM-dd")
        Dim montoStr As String = monto.ToString("0.00", inv)
        ' Backslashes are doubled before quotes, so the quote doubling is not itself altered.
        Dim refEsc As String = txtReferencia.Text.Trim().Replace("\", "\\").Replace("'", "''")
        Dim usuarioEsc As String = MySqlHelper.EscapeString(BDTools._usuarioLogueado)

        If cboTipoPago.Text = "NOTA DE CRÉDITO" Then
            ' ── Compensación bidireccional: dos registros ──────────────────
            ' Registro 1: cuenta el pago en la factura actual (monto positivo)
            ' Registro 2: descuenta el crédito en la NC (monto negativo)
            Dim rowNC = TryCast(cboNotaCredito.SelectedItem, DataRowView)
            If rowNC Is Nothing Then
                MessageBox.Show("Selecciona una Nota de Crédito para aplicar.", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                cboNotaCredito.Focus() : Exit Sub
            End If
            Dim idNC As String = rowNC("id").ToString()
            Dim creditoDisponible As Decimal = Convert.ToDecimal(rowNC("credito_disponible"))
            ' Re-checks against the selected note's credit, because the amount box could hold a
            ' value from another payment type.
            If monto > creditoDisponible Then
                MessageBox.Show($"El monto S/ {Format(monto, "##,##0.00")} supera el crédito disponible S/ {Format(creditoDisponible, "##,##0.00")} de la NC.", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            Dim descNC As String = rowNC("descripcion").ToString().Split("|"c)(0).Trim()
            ' Writes mirrored rows: the purchase gets +monto and the note gets -monto. With the
            ' -500 example, applying 300 makes its remaining amount -500 - (-200 - 300) = 0, so
            ' the note no longer appears in the list.
            Try
                ' Aplicar NC a factura actual (pago positivo)
                BDTools.UpdateRegistrosS(
                    "INSERT INTO tbl_compras_pago " &
                    "(id_compra, fecha_pago, monto, tipo_pago, id_cuenta_bancaria, referencia, usuario) " &
                    "VALUES (" & _idCompra & ", '" & fechaStr & "', " & montoStr & ", " &
                    "'NOTA CREDITO', NULL, " &
                    "'Compensación NC: " & descNC.Replace("\", "\\").Replace("'", "''") & "', " &
                    "'" & usuarioEsc & "')")
                ' Marcar consumo en la NC (pago negativo)
                BDTools.UpdateRegistrosS(
                    "INSERT INTO tbl_compras_pago " &
                    "(id_compra, fecha_pago, monto, tipo_pago, id_cuenta_bancaria, referencia, usuario) " &
                    "VALUES (" & idNC & ", '" & fechaStr & "', " & (-monto).ToString("0.00", inv) & ", " &
                    "'APLICACION NC', NULL, " &
                    "'Aplicada a doc. ID " & _idCompra & "', " &
                    "'" & usuarioEsc & "')")
                ' The OK result lets the caller tell a saved payment from a cancel.
                Me.DialogResult = DialogResult.OK
                Me.Close()
            Catch ex As Exception
                MessageBox.Show("Error al registrar compensación: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Else
            ' Empty string means no bank account. It stays empty for cash, other and credit-note
            ' types, because the account list is hidden for them.
            Dim cuentaBancoId As String = ""
            If cboCuenta.Visible AndAlso cboCuenta.SelectedIndex > 0 Then
                Dim row = TryCast(cboCuenta.SelectedItem, DataRowView)
                If row IsNot Nothing Then cuentaBancoId = row("id").ToString()
            End If
            ' A real id is quoted and escaped; otherwise SQL NULL is written.
            Dim cuentaValor As String = If(cuentaBancoId.Length > 0, "'" & MySqlHelper.EscapeString(cuentaBancoId) & "'", "NULL")
            Try
                ' The payment type is stored as the visible combo text.
                BDTools.UpdateRegistrosS(
                    "INSERT INTO tbl_compras_pago " &
                    "(id_compra, fecha_pago, monto, tipo_pago, id_cuenta_bancaria, referencia, usuario) " &
                    "VALUES (" & _idCompra & ", '" & fechaStr & "', " & montoStr & ", " &
                    "'" & cboTipoPago.Text & "', " & cuentaValor & ", " &
                    "'" & refEsc & "', '" & usuarioEsc & "')")
                Me.DialogResult = DialogResult.OK
                Me.Close()
            Catch ex As Exception
                MessageBox.Show("Error al registrar pago: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The Cancel result tells the caller that nothing was inserted.
    ''' </summary>
    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
