Imports MySql.Data.MySqlClient

''' <summary>
''' Completa la salida de almacén de los documentos y pedidos de la caja que
''' quedaron sin movimiento en el kárdex (<c>tbl_inventah</c>).
'''
''' <para>Es idempotente a propósito: cada lote pendiente (pedido surtido sin
''' movimiento en el kárdex) recibe la salida de almacén con el procedimiento
''' <c>sp_inventario_salida_pedido</c>, y uno ya surtido se salta solo. Al
''' cajero solo se le deja un aviso del resultado.</para>
''' </summary>
Public Module CierreFlujo

    Public Class Resultado
        Public Property Revisados As Integer = 0
        Public Property Completados As Integer = 0
        Public Property NoResueltos As Integer = 0
        ''' <summary>Una línea legible por cada lote revisado: qué se encontró
        ''' y qué pasó con él.</summary>
        Public Property Detalle As New List(Of String)()
        Public ReadOnly Property HuboAlgo As Boolean
            Get
                ' Lots skipped because nothing was delivered do not count here.
                Return Completados > 0 OrElse NoResueltos > 0
            End Get
        End Property
    End Class

    Public Function CompletarPendientes(ByVal idCaja As Integer) As Resultado
        Dim r As New Resultado()
        If idCaja <= 0 Then Return r
        ' A sale counts as handled when the kárdex holds its own reference (TipDoc, terminal
        ' padded to 3, number padded to 6, e.g. "F 001-000025"). For a sale whose comment starts
        ' with "Pedido:", the kárdex reference "PD " plus the text after the last colon also
        ' counts.
        Try
            ' Documentos de la caja sin salida de almacén registrada.
            Dim documentos = DatabaseHelper.ExecuteQuery(
                "SELECT v.TipDoc, v.id_terminal, v.id_venta, IFNULL(v.Comentarios,'') AS coment, v.Total " &
                "  FROM tbl_ventah v " &
                " WHERE v.id_caja = @c AND IFNULL(v.Estado,0) <> 99 " &
                "   AND NOT EXISTS (SELECT 1 FROM tbl_inventah i " &
                "        WHERE i.Referencia1 = CONCAT(v.TipDoc,' ',LPAD(v.id_terminal,3,'0'),'-',LPAD(v.id_venta,6,'0')) " &
                "           OR (v.Comentarios LIKE 'Pedido:%' " &
                "               AND i.Referencia1 = CONCAT('PD ', TRIM(SUBSTRING_INDEX(v.Comentarios,':',-1))))) " &
                " ORDER BY v.id_venta",
                New MySqlParameter() {MySqlParameterHelper.CreateParameter("@c", idCaja, Nothing)})
            If documentos Is Nothing Then Return r
            ' Every document found counts as reviewed, including those left unresolved below.
            r.Revisados = documentos.Rows.Count
            For Each d As DataRow In documentos.Rows
                Dim td = Convert.ToString(d("TipDoc")).Trim()
                Dim serD = Convert.ToInt32(d("id_terminal"))
                Dim nroD = Convert.ToInt32(d("id_venta"))
                Dim coment = Convert.ToString(d("coment")).Trim()
                Dim etiqueta = $"{td} {serD:000}-{nroD:000000}"
                If Not coment.StartsWith("Pedido:", StringComparison.OrdinalIgnoreCase) Then
                    r.NoResueltos += 1
                    r.Detalle.Add($"{etiqueta}: sin referencia al pedido de origen, no se puede descargar.")
                    Continue For
                End If
                ' Takes the text after the first colon, trimmed. Example: "Pedido: 001-000123"
                ' gives serPed 1 and nroPed 123.
                Dim refPedido = coment.Substring(coment.IndexOf(":"c) + 1).Trim()   ' 'SSS-NNNNNN'
                Dim p = refPedido.Split("-"c)
                Dim serPed As Integer = 0, nroPed As Integer = 0
                ' Both parts must parse as integers and the order number must be positive. Any
                ' parts after the second are ignored.
                If p.Length >= 2 AndAlso Integer.TryParse(p(0), serPed) AndAlso Integer.TryParse(p(1), nroPed) AndAlso nroPed > 0 Then
                    ' For a sale, the movement is recorded under the sale's own reference with
                    ' origin VENTA, not under the order's reference.
                    If CompletarInventario(serPed, nroPed, "VENTA", serD, nroD, td, etiqueta, r) Then r.Completados += 1
                Else
                    r.NoResueltos += 1
                    r.Detalle.Add($"{etiqueta}: no se pudo leer el pedido de «{coment}».")
                End If
            Next

            ' Pedidos de la caja (Tipo 50) que no tienen salida de almacén.
            Dim porSurtir = DatabaseHelper.ExecuteQuery(
                "SELECT DISTINCT CAST(d.Serie AS UNSIGNED) AS ser, CAST(d.Documento AS UNSIGNED) AS ped " &
                "  FROM tbl_cajad d " &
                " WHERE d.id = @c AND d.Tipo = '50' " &
                "   AND CAST(d.Documento AS UNSIGNED) > 0 " &
                "   AND NOT EXISTS (SELECT 1 FROM tbl_inventah i " &
                "        WHERE i.Referencia1 = CONCAT('PD ', LPAD(d.Serie,3,'0'), '-', LPAD(d.Documento,6,'0')))",
                New MySqlParameter() {MySqlParameterHelper.CreateParameter("@c", idCaja, Nothing)})
            ' DISTINCT checks an order with several Tipo 50 rows only once. Orders with a document
            ' number of 0 are left out.
            If porSurtir IsNot Nothing Then
                For Each f As DataRow In porSurtir.Rows
                    Dim serP = Convert.ToInt32(f("ser"))
                    Dim nroP = Convert.ToInt32(f("ped"))
                    r.Revisados += 1
                    Dim etiqueta = $"PD {serP:000}-{nroP:000000}"
                    ' For an order, the document reference is the order itself, typed "PD".
                    If CompletarInventario(serP, nroP, "PEDIDO", serP, nroP, "PD", etiqueta, r) Then r.Completados += 1
                Next
            End If
        Catch ex As Exception
            ' An error here stops the remaining rows. Counters keep what was already done. The
            ' detail line alone does not make HuboAlgo true, so RevisarYAvisar may show nothing.
            EventLogHelper.LogError("CierreFlujo: no se pudo revisar el flujo de la caja", ex, idCaja.ToString())
            r.Detalle.Add("No se pudo completar la revisión: " & ex.Message)
        End Try
        Return r
    End Function

    ''' <summary>Corre la salida de almacén de un pedido (almacén, condición de
    ''' pago y moneda se releen del propio pedido) y confirma que quedó el
    ''' movimiento. Devuelve si quedó surtido.</summary>
    Private Function CompletarInventario(ByVal serPed As Integer, ByVal nroPed As Integer, ByVal origen As String, ByVal serDoc As Integer, ByVal nroDoc As Integer, ByVal tdDoc As String, ByVal etiqueta As String, ByVal r As Resultado) As Boolean
        Try
            ' El pedido debe traer despacho real, no solo existir: si nada se
            ' entregó no hay nada que descargar todavía.
            Dim tieneDespacho As Integer = 0
            Integer.TryParse(Convert.ToString(
                Conexion.BuscarDato($"SELECT COUNT(*) FROM tbl_pedidod WHERE id_terminal={serPed} AND id_venta={nroPed} " &
                                    " AND Inventario=1 AND IFNULL(Estado,0)<>99", 0)), tieneDespacho)
            ' With nothing delivered, the lot is neither counted nor described. It stays without a
            ' movement, so the next run finds it again.
            If tieneDespacho = 0 Then Return False
            ' Missing header values are passed as warehouse 0, condition 0 and currency 1.
            Dim cab = DatabaseHelper.ExecuteQuery(
                "SELECT IFNULL(Id_almacen,0) a, IFNULL(Id_condPago,0) c, IFNULL(id_moneda,1) m " &
                "  FROM tbl_pedidoh WHERE id_terminal = @s AND id_venta = @p",
                New MySqlParameter() {MySqlParameterHelper.CreateParameter("@s", serPed, Nothing),
                                      MySqlParameterHelper.CreateParameter("@p", nroPed, Nothing)})
            If cab Is Nothing OrElse cab.Rows.Count = 0 Then
                r.NoResueltos += 1
                r.Detalle.Add($"{etiqueta}: no se encontró el pedido {serPed:000}-{nroPed:000000}.")
                Return False
            End If
            Dim idAlm As Integer = Convert.ToInt32(cab.Rows(0)("a"))
            Dim idCond As Integer = Convert.ToInt32(cab.Rows(0)("c"))
            Dim idMon As Integer = Convert.ToInt32(cab.Rows(0)("m"))
            DatabaseHelper.ExecuteNonQuery(
                $"CALL sp_inventario_salida_pedido({serPed}, {nroPed}, {idAlm}, {idCond}, {idMon}, " &
                $"@origen, {serDoc}, {nroDoc}, @td)",
                New MySqlParameter() {MySqlParameterHelper.CreateParameter("@origen", origen, Nothing),
                                      MySqlParameterHelper.CreateParameter("@td", tdDoc, Nothing)})
            ' Confirmación: el procedimiento es silencioso; se valida que el
            ' movimiento quedó en tbl_inventah.
            Dim refNueva = $"{tdDoc} {serDoc:000}-{nroDoc:000000}"
            ' The reference has the same format the sale query matches. Any existing movement with
            ' it counts, not only one written by this call.
            Dim movs As Integer = 0
            Integer.TryParse(Convert.ToString(
                Conexion.BuscarDato("SELECT COUNT(*) FROM tbl_inventah WHERE Referencia1 = '" & refNueva.Replace("'", "''") & "'", 0)), movs)
            If movs = 0 Then
                r.NoResueltos += 1
                r.Detalle.Add($"{etiqueta}: el procedimiento corrió pero no quedó movimiento.")
                Return False
            End If
            r.Detalle.Add($"{etiqueta}: salida de almacén generada.")
            Return True
        Catch ex As Exception
            ' A failure on one lot is recorded and returns False, so the loops go on with the
            ' rest.
            r.NoResueltos += 1
            r.Detalle.Add($"{etiqueta}: {ex.Message}")
            EventLogHelper.LogError("CierreFlujo: falló la salida de inventario", ex, etiqueta)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Revisa la caja y, si encontró lotes inconclusos, se lo cuenta al cajero
    ''' con un resumen corto. Queda silencioso cuando no había nada pendiente.
    ''' </summary>
    Public Sub RevisarYAvisar(ByVal owner As IWin32Window, ByVal idCaja As Integer)
        Dim r As Resultado
        Try
            r = CompletarPendientes(idCaja)
            If Not r.HuboAlgo Then Return

            Dim msg As New System.Text.StringBuilder()
            If r.Completados > 0 Then
                ' Completados counts lots, while Detalle also lists unresolved and failed ones.
                msg.AppendLine($"Se completó el flujo de {r.Completados} documento(s) que habían quedado " &
                               "sin descargar del almacén:")
                msg.AppendLine()
            End If
            ' Only the first 12 lines are listed. The rest are reduced to a count so the message
            ' stays short.
            For Each d As String In r.Detalle.Take(12)
                msg.AppendLine("  · " & d)
            Next
            If r.Detalle.Count > 12 Then msg.AppendLine($"  · … y {r.Detalle.Count - 12} más.")
            If r.NoResueltos > 0 Then
                msg.AppendLine()
                msg.AppendLine($"Quedaron {r.NoResueltos} sin resolver: revíselos antes de cerrar el mes.")
            End If
            MessageBox.Show(owner, msg.ToString(), "Revisión del flujo del turno",
                            MessageBoxButtons.OK, If(r.NoResueltos > 0, MessageBoxIcon.Exclamation, MessageBoxIcon.Information))
        Catch ex As Exception
            EventLogHelper.LogError("CierreFlujo: falló la revisión del cierre", ex, Nothing)
        End Try
    End Sub

End Module
