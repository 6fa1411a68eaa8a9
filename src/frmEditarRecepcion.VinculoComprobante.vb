Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text.Json
Imports System.Text.Json.Serialization

Partial Public Class frmEditarRecepcion
    Inherits Form

    ' ══════════════════════════════════════════════════════════════════
    '  VINCULAR COMPROBANTE CON PROVEEDOR
    '  Crea (o actualiza) el registro en tbl_compras_cabecera para que
    '  la trazabilidad OC → Rec → Comprobante quede completa.
    ' ══════════════════════════════════════════════════════════════════
    Private Sub VincularComprobanteProveedor()
        ' Without an order or an invoice number nothing is recorded.
        If _recepcion Is Nothing OrElse _ordenCompra Is Nothing Then Return

        Dim nroFact = If(_recepcion.NumeroFactura, "").Trim()
        If nroFact.Length = 0 Then Return

        ' Parsear serie-número (F001-123 / B001-5)
        Dim serieDoc As String = ""
        ' Without a dash the whole text is the numero and serie stays empty, so tipo_doc remains
        ' "01".
        Dim numeroDoc As String = nroFact
        If nroFact.Contains("-") Then
            ' Splits on every dash but keeps only the first two pieces, e.g. "F001-123" gives
            ' serie "F001" and numero "123".
            Dim parts = nroFact.Split("-"c)
            serieDoc = parts(0).Trim()
            numeroDoc = parts(1).Trim()
        End If

        ' Detectar tipo_doc por serie
        Dim tipoDoc = "01"   ' FA por defecto
        If serieDoc.Length > 0 Then
            ' Only the first letter of the serie decides; any other letter keeps "01".
            Select Case Char.ToUpper(serieDoc(0))
                Case "B"c : tipoDoc = "03"   ' BOLETA
                Case "F"c : tipoDoc = "01"   ' FACTURA
                Case "T"c : tipoDoc = "12"   ' TICKET
            End Select
        End If

        ' Obtener id_proveedor y ruc/razon desde el proveedor de la OC
        Dim rucProv As String = ""
        Dim razonProv As String = ""
        Dim proveedorId As Integer = 0
        ' If the lookup fails nothing is recorded, so no header is written with an unknown
        ' provider; the error goes to the caller, which logs it.
        Try
            Dim dsProv = BDTools.CargaDS($"SELECT id_proveedor, IFNULL(rfc,''), IFNULL(nombre,'') FROM tbl_oc_proveedores WHERE id_proveedor={_ordenCompra.IdProveedor}")
            If dsProv.Tables(0).Rows.Count > 0 Then
                proveedorId = Convert.ToInt32(dsProv.Tables(0).Rows(0)(0))
                rucProv = dsProv.Tables(0).Rows(0)(1).ToString()
                razonProv = dsProv.Tables(0).Rows(0)(2).ToString()
            End If
        Catch
            Throw
        End Try

        ' Buscar si ya existe un comprobante con el mismo proveedor + tipo + serie + numero
        Dim existId As Object = Nothing
        ' If the search throws, nothing is recorded, so no duplicate row is inserted; the error
        ' goes to the caller, which logs it.
        Try
            existId = DatabaseHelper.ExecuteScalar(
                "SELECT id FROM tbl_compras_cabecera WHERE id_proveedor=@p AND tipo_doc=@t AND serie=@s AND numero=@n LIMIT 1",
                New MySql.Data.MySqlClient.MySqlParameter("@p", proveedorId),
                New MySql.Data.MySqlClient.MySqlParameter("@t", tipoDoc),
                New MySql.Data.MySqlClient.MySqlParameter("@s", serieDoc),
                New MySql.Data.MySqlClient.MySqlParameter("@n", numeroDoc))
        Catch
            Throw
        End Try

        ' An existing row is linked only when it has no order yet; a row already tied to another
        ' order stays unchanged, and the Return still skips the insert so no duplicate is created.
        If existId IsNot Nothing AndAlso Not IsDBNull(existId) Then
            ' Ya existe: solo vincular id_orden_compra si estaba desvinculado
            DatabaseHelper.ExecuteNonQuery(
                "UPDATE tbl_compras_cabecera SET id_orden_compra=@oc, origen='OC' " &
                " WHERE id=@id AND (id_orden_compra IS NULL OR id_orden_compra=0)",
                New MySql.Data.MySqlClient.MySqlParameter("@oc", _ordenCompra.IdOC),
                New MySql.Data.MySqlClient.MySqlParameter("@id", Convert.ToInt32(existId)))
            Return
        End If

        ' No existe: crear el registro de cabecera
        Dim fechaComp As DateTime = If(_recepcion.FechaFactura > DateTime.MinValue,
                           _recepcion.FechaFactura,
                           _recepcion.FechaRecepcion)
        Dim monedaComp = If(String.IsNullOrEmpty(_ordenCompra.Moneda), "PEN", _ordenCompra.Moneda)
        ' A zero or negative rate is stored as 1.
        Dim tcComp As Decimal = If(_ordenCompra.TipoCambio > 0, _ordenCompra.TipoCambio, 1D)
        ' Amounts are the whole order's totals, not the received quantities.
        Dim subtotal As Decimal = _ordenCompra.Subtotal
        Dim igv As Decimal = _ordenCompra.IVA
        Dim total As Decimal = _ordenCompra.Total

        ' Due date is the invoice date, or the reception date when none is set, plus 30 days, e.g.
        ' 1 March gives 31 March.
        DatabaseHelper.ExecuteNonQuery(
            "INSERT INTO tbl_compras_cabecera " &
            "(id_proveedor, ruc_proveedor, razon_social, tipo_doc, serie, numero, " &
            " fecha_emision, fecha_vencimiento, moneda, tipo_cambio, subtotal, igv, total, " &
            " estado, origen, id_orden_compra, usuario_alta, created_at) " &
            "VALUES (@p,@r,@rs,@t,@s,@n,@fe,@fv,@m,@tc,@st,@ig,@tt,'PENDIENTE','OC',@oc,@u,NOW())",
            New MySql.Data.MySqlClient.MySqlParameter("@p", proveedorId),
            New MySql.Data.MySqlClient.MySqlParameter("@r", rucProv),
            New MySql.Data.MySqlClient.MySqlParameter("@rs", razonProv),
            New MySql.Data.MySqlClient.MySqlParameter("@t", tipoDoc),
            New MySql.Data.MySqlClient.MySqlParameter("@s", serieDoc),
            New MySql.Data.MySqlClient.MySqlParameter("@n", numeroDoc),
            New MySql.Data.MySqlClient.MySqlParameter("@fe", fechaComp),
            New MySql.Data.MySqlClient.MySqlParameter("@fv", fechaComp.AddDays(30)),
            New MySql.Data.MySqlClient.MySqlParameter("@m", monedaComp),
            New MySql.Data.MySqlClient.MySqlParameter("@tc", tcComp),
            New MySql.Data.MySqlClient.MySqlParameter("@st", subtotal),
            New MySql.Data.MySqlClient.MySqlParameter("@ig", igv),
            New MySql.Data.MySqlClient.MySqlParameter("@tt", total),
            New MySql.Data.MySqlClient.MySqlParameter("@oc", _ordenCompra.IdOC),
            New MySql.Data.MySqlClient.MySqlParameter("@u", BDTools._usuarioLogueado))
    End Sub

    Private Const DESVIO_COSTO_AVISO As Decimal = 0.6D

End Class
