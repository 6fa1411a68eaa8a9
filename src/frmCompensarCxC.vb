''' <summary>
''' Offsets a purchase invoice's pending balance against receivable documents owed by the same
''' party, matched by comparing the supplier's RUC with the receivables view's client id. Loading
''' builds the list columns, fills the header labels and lists open receivables. Selecting a row
''' suggests the smaller of the two balances. Saving checks the amount against both balances, then
''' writes a purchase payment, a receivable voucher header and a detail line. The dialog result is
''' OK only when every write succeeds.
''' </summary>
Public Class frmCompensarCxC

    Private _idCompra As Integer
    ''' <summary>
    ''' Purchase balance supplied by the caller. It is used for the label, the suggestion and the
    ''' upper limit, and is never reread from the database here.
    ''' </summary>
    Private _saldoCompra As Decimal
    Private _rucProveedor As String

    Public Sub New(idCompra As Integer, saldoCompra As Decimal, rucProveedor As String)
        InitializeComponent()
        _idCompra = idCompra
        _saldoCompra = saldoCompra
        _rucProveedor = rucProveedor
    End Sub

    Private Sub frmCompensarCxC_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Columns must exist before the list is filled, because later code reads subitems by fixed
        ' position.
        ConfigurarColumnas()
        CargarInfoCompra()
        CargarDocumentosCobrables()
    End Sub

    Private Sub ConfigurarColumnas()
        LstCxCobrar.Columns.Clear()
        ' Zero-width columns hide the sale and terminal ids but keep them as subitems 0 and 1,
        ' which the save handler reads back.
        LstCxCobrar.Columns.Add("id_venta", 0)
        LstCxCobrar.Columns.Add("id_terminal", 0)
        LstCxCobrar.Columns.Add("Tipo", 60)
        LstCxCobrar.Columns.Add("Serie", 60)
        LstCxCobrar.Columns.Add("Documento", 80)
        LstCxCobrar.Columns.Add("F. Vencimiento", 105)
        LstCxCobrar.Columns.Add("Total", 90)
        LstCxCobrar.Columns.Add("Abonado", 90)
        ' This order fixes the subitem indexes: 2 type, 3 series, 4 number, 8 balance.
        LstCxCobrar.Columns.Add("Saldo", 90)
    End Sub

    Private Sub CargarInfoCompra()
        ' The LEFT JOIN with COALESCE gives pagado 0 for a purchase with no payments, and GROUP BY
        ' cc.id returns a single row.
        Dim sql As String = "SELECT cc.razon_social, CONCAT(cc.serie,'-',cc.numero) AS documento," &
                            " cc.total, COALESCE(SUM(p.monto),0) AS pagado" &
                            " FROM tbl_compras_cabecera cc" &
                            " LEFT JOIN tbl_compras_pago p ON p.id_compra = cc.id" &
                            $" WHERE cc.id = {_idCompra} GROUP BY cc.id"
        Dim ds As DataSet = BDTools.CargaDS(sql)
        If ds IsNot Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
            Dim dr As DataRow = ds.Tables(0).Rows(0)
            lblProveedor.Text = "Proveedor: " & dr("razon_social").ToString()
            lblDocCompra.Text = "Documento de compra: " & dr("documento").ToString()
            ' The balance shown is the constructor value, not total minus pagado from this query.
            lblSaldoCompra.Text = "Saldo pendiente: S/ " & Format(_saldoCompra, "##,##0.00")
        End If
    End Sub

    Private Sub CargarDocumentosCobrables()
        LstCxCobrar.Items.Clear()
        Dim sql As String = "SELECT id_venta, id_terminal, tipdoc, serie, documento, vence, total, abono, saldo" &
                            " FROM vw_cuentasxcobrar" &
                            $" WHERE saldo > 0 AND id_cliente = '{_rucProveedor.Replace("'", "''")}' " &
                            "ORDER BY vence ASC"
        Dim ds As DataSet = BDTools.CargaDS(sql)
        If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
            For Each dr As DataRow In ds.Tables(0).Rows
                Dim item As New ListViewItem(dr("id_venta").ToString())
                item.SubItems.Add(dr("id_terminal").ToString())
                item.SubItems.Add(dr("tipdoc").ToString())
                item.SubItems.Add(dr("serie").ToString())
                item.SubItems.Add(dr("documento").ToString())
                ' A null due date is shown as "Sin fecha" instead of failing in CDate.
                item.SubItems.Add(If(IsDBNull(dr("vence")), "Sin fecha", Format(CDate(dr("vence")), "dd/MM/yyyy")))
                ' Amounts are shown with thousands separators, so 1234.5 becomes "1,234.50". The
                ' handlers remove the commas before parsing the text back.
                item.SubItems.Add(Format(Convert.ToDecimal(dr("total")), "##,##0.00"))
                item.SubItems.Add(Format(Convert.ToDecimal(dr("abono")), "##,##0.00"))
                Dim saldo As Decimal = Convert.ToDecimal(dr("saldo"))
                item.SubItems.Add(Format(saldo, "##,##0.00"))
                LstCxCobrar.Items.Add(item)
            Next
        End If
        ' With nothing to offset, Save is disabled and the heading explains why.
        If LstCxCobrar.Items.Count = 0 Then
            btnGuardar.Enabled = False
            lblListaTit.Text = "No se encontraron documentos pendientes de cobro para este proveedor."
        End If
    End Sub

    Private Sub LstCxCobrar_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LstCxCobrar.SelectedIndexChanged
        If LstCxCobrar.SelectedItems.Count = 0 Then Return
        ' Example: a receivable balance of "1,500.00" parses to 1500. With a purchase balance of
        ' 800, the suggested amount is 800.
        Dim saldoDocCobrar As Decimal = Convert.ToDecimal(LstCxCobrar.SelectedItems(0).SubItems(8).Text.Replace(",", ""))
        ' El monto sugerido es el minimo entre el saldo de CxC y el saldo de la compra
        Dim montoSugerido As Decimal = Math.Min(saldoDocCobrar, _saldoCompra)
        txtMonto.Text = Format(montoSugerido, "##,##0.00")
        txtObservacion.Text = "Compensación contra " & LstCxCobrar.SelectedItems(0).SubItems(2).Text & " " & LstCxCobrar.SelectedItems(0).SubItems(3).Text & "-" & LstCxCobrar.SelectedItems(0).SubItems(4).Text
    End Sub

    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        If LstCxCobrar.SelectedItems.Count = 0 Then
            MessageBox.Show("Seleccione el documento de cobro a compensar.", "Requerido", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Dim monto As Decimal
        ' Commas are removed before parsing. Text that is not a number, zero and negative values
        ' are all rejected.
        If Not Decimal.TryParse(txtMonto.Text.Replace(",", ""), monto) OrElse monto <= 0 Then
            MessageBox.Show("Ingrese un monto válido mayor a cero.", "Monto inválido", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Dim saldoDocCobrar As Decimal = Convert.ToDecimal(LstCxCobrar.SelectedItems(0).SubItems(8).Text.Replace(",", ""))
        ' Together with the next check, this limits the amount to the smaller of the two balances.
        ' The user may still enter less than the suggestion.
        If monto > saldoDocCobrar Then
            MessageBox.Show($"El monto ({monto:N2}) no puede superar el saldo del documento de cobro ({saldoDocCobrar:N2}).", "Monto excedido", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        If monto > _saldoCompra Then
            MessageBox.Show($"El monto ({monto:N2}) no puede superar el saldo de la factura de compra ({_saldoCompra:N2}).", "Monto excedido", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Dim idVenta As Integer = Convert.ToInt32(LstCxCobrar.SelectedItems(0).Text)
        Dim idTerminal As Integer = Convert.ToInt32(LstCxCobrar.SelectedItems(0).SubItems(1).Text)
        Dim tipDoc As String = LstCxCobrar.SelectedItems(0).SubItems(2).Text
        Dim fechaPago As String = Format(dtpFecha.Value, "yyyy-MM-dd")
        ' Both sides get the same reference. For example, purchase 15 and sale 42 give
        ' "COMP-15/42".
        Dim referencia As String = $"COMP-{_idCompra}/{idVenta}"
        ' Backslashes and single quotes are doubled so the free text fits inside a SQL string
        ' literal.
        Dim observacion As String = txtObservacion.Text.Replace("\", "\\").Replace("'", "''")

        Dim msg As String = $"¿Confirmar compensación de S/ {monto:N2}?" & Environment.NewLine &
                            $"Se descontará de la factura de compra (ID {_idCompra}) y del documento de cobro (ID {idVenta})."
        ' Answering No leaves the method before anything is written.
        If MessageBox.Show(msg, "Confirmar compensación", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Return

        Try
            ' The button is disabled so a second click cannot repeat the writes. The Catch block
            ' enables it again.
            btnGuardar.Enabled = False
            ' Abono a CxP (reduce saldo de la compra)
            BDTools.UpdateRegistrosS("INSERT INTO tbl_compras_pago (id_compra, fecha_pago, monto, tipo_pago, referencia, usuario)" &
                                     $" VALUES ({_idCompra}, '{fechaPago}', {monto}, 'COMPENSACION', '{referencia}', '{Replace(Conexion.NombreUsuario, "'", "''")}')")
            ' Abono automatico a CxC (cancela el doc de cobro)
            BDTools.UpdateRegistrosE("INSERT INTO tbl_cuentaxcobrarv (fecha) VALUES (CURRENT_TIMESTAMP());")
            ' LAST_INSERT_ID must refer to the voucher header inserted just above, so no other
            ' insert may run between the two calls.
            Dim idVoucher As Integer = CType(Conexion.BuscarDato("SELECT LAST_INSERT_ID()", 0), Integer)
            ' For a fresh voucher MAX(sec) is NULL, so COALESCE sets the sequence to 1. The next
            ' insert reads the session variable @sec_comp.
            BDTools.UpdateRegistrosS("SET @sec_comp = COALESCE((SELECT MAX(sec)+1 FROM tbl_cuentasxcobrard WHERE voucher=" & idVoucher & "), 1);")
            ' The payment method id is looked up by the name COMPENSACION, and the observation is
            ' stored in otros.
            BDTools.UpdateRegistrosS("INSERT INTO tbl_cuentasxcobrard (voucher, id_terminal, id_venta, tipdoc, sec, fecha, tippag, referencia, Monto, otros, cuenta)" &
                $" VALUES ({idVoucher}, {idTerminal}, {idVenta}, '{Replace(tipDoc, "'", "''")}', @sec_comp, '{fechaPago}', " &
                "(SELECT id FROM tbl_metodospago WHERE nombre='COMPENSACION' LIMIT 1), " &
                $"'{referencia}', {monto}, '{observacion}', NULL)")
            ' Reached only after all three writes succeed, so a caller can treat OK as a completed
            ' offset.
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            ' Enabled again so the user can read the error and retry.
            btnGuardar.Enabled = True
            MessageBox.Show("Error al registrar la compensación: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Private Sub frmCompensarCxC_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' The form is disposed as soon as it closes, so callers should not reuse the instance
        ' afterwards.
        Dispose()
    End Sub

End Class
