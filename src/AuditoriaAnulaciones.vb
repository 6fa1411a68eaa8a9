' Records voided orders and sales in an audit table. Each public entry point reads the document
' header from its own tables and passes the header values and a payment-method query to
' InsertarLog. InsertarLog writes one audit header row and returns its id, and GuardarDetalle then
' copies the document's line items under that id. Order matters: the detail rows need the id
' returned by InsertarLog, and a zero id stops them. Errors in the public methods and in the
' detail copy are written to the event log instead of being thrown.
Imports System.Globalization
Imports MySql.Data.MySqlClient

''' <summary>
'''Bitacora de operaciones de anulacion. Conserva el estado previo completo
'''(cabecera + detalle) usando SQL simple, para que el caller no dependa de
'''las clases del POS.
'''
''' El log es best-effort: si la inserción falla, la excepción se traga y se
'''registra en EventLog, la anulación no se interrumpe por error de auditoria.
''' </summary>
Module AuditoriaAnulaciones

    ''' <summary>
    '''Registra en la bitácora la anulación de un pedido (tbl_pedidoh +
    '''tbl_pedidod + tbl_pagos). Tipo de documento fijo = "PD". La confirmación
    '''la maneja el caller, esta función solo inserta el registro listo.
    ''' </summary>
    Public Sub LogAnulacionPedido(ByVal idTerminal As String,
                                  ByVal idVenta As String,
                                  ByVal estadoPrevio As String)
        Try
            ' IFNULL on every column keeps the header values from being DBNull: a missing client
            ' becomes "" and a missing total or payment condition becomes 0.
            Dim dtCab = DatabaseHelper.ExecuteQuery(
                "SELECT IFNULL(id_cliente,'') AS cli, IFNULL(Cliente,'') AS nom, " &
                "       IFNULL(Venta,0) AS total, IFNULL(id_condpago,0) AS cp " &
                "  FROM tbl_pedidoh WHERE id_terminal=@term" &
                " AND id_venta=@venta",
                New MySqlParameter("@term", idTerminal),
                New MySqlParameter("@venta", idVenta))

            ' These defaults are logged when no header row matches. The audit row is still
            ' written, with an empty client, amount "0" and condition "0", and InsertarLog stores
            ' that condition as NULL.
            Dim idCliente As String = ""
            Dim nombreCliente As String = ""
            Dim monto As String = "0"
            Dim condPagoId As String = "0"
            If dtCab IsNot Nothing AndAlso dtCab.Rows.Count > 0 Then
                idCliente = dtCab.Rows(0)("cli").ToString()
                nombreCliente = dtCab.Rows(0)("nom").ToString()
                ' The total is fixed to two decimals with a dot separator whatever the machine
                ' culture, so 1234.5 becomes "1234.50".
                monto = Convert.ToDecimal(dtCab.Rows(0)("total")).ToString("0.00", CultureInfo.InvariantCulture)
                condPagoId = dtCab.Rows(0)("cp").ToString()
            End If

            ' The payment query is passed as text so InsertarLog can run it with @term, @venta and
            ' @td bound; for orders it does not filter by document type.
            Dim idAud As Long = InsertarLog("PD", idTerminal, idVenta,
                idCliente, nombreCliente, monto, condPagoId, estadoPrevio,
                "SELECT GROUP_CONCAT(DISTINCT IFNULL(m.descripcion,'?') ORDER BY 1 SEPARATOR ',') AS metodos, " &
                "       MAX(CASE WHEN p.id_tpago=1 THEN 1 ELSE 0 END) AS tiene_efectivo " &
                "  FROM tbl_pagos p LEFT JOIN tbl_metodos m ON m.id=p.id_tpago " &
                " WHERE p.id_terminal=@term AND p.id_venta=@venta")

            ' This runs only after the header insert, because the detail rows are keyed on the
            ' returned audit id; rows come out ordered by Secuencia.
            GuardarDetalle(idAud,
                "SELECT d.Secuencia AS sec, d.id_articulo, IFNULL(a.Descripcion,'') AS desc_art, " &
                "       d.Cantidad, d.Precio, d.Total " &
                "  FROM tbl_pedidod d LEFT JOIN tbl_articulos a ON a.id=d.id_articulo " &
                " WHERE d.id_terminal=@term AND d.id_venta=@venta" &
                " ORDER BY d.Secuencia",
                New MySqlParameter("@term", idTerminal),
                New MySqlParameter("@venta", idVenta))
        Catch ex As Exception
            ' Exceptions from any step end here, including those from the header insert inside
            ' InsertarLog, so the caller's voiding continues after a logging failure.
            EventLogHelper.LogError("LogAnulacionPedido", ex,
                $"term={idTerminal} venta={idVenta}")
        End Try
    End Sub

    ''' <summary>
    '''Registra en la bitácora la anulación de una venta (tbl_ventah + tbl_ventad
    '''+ tbl_pagos). El parámetro tipdoc se pasa explícito para que los callers
    '''decidan qué tipo de documento cubre la anulación.
    ''' </summary>
    Public Sub LogAnulacionVenta(ByVal tipdoc As String,
                                 ByVal idTerminal As String,
                                 ByVal idVenta As String,
                                 ByVal estadoPrevio As String)
        Try
            ' A Nothing tipdoc is turned into "" for the header and detail filters; InsertarLog
            ' does the same for its own parameters.
            Dim tipdocValor As String = If(tipdoc, "")

            ' Unlike the order header, the sales header is also filtered by tipdoc, so the same
            ' terminal and sale number under another document type is not picked up.
            Dim dtCab = DatabaseHelper.ExecuteQuery(
                "SELECT IFNULL(id_cliente,'') AS cli, IFNULL(Cliente,'') AS nom, " &
                "       IFNULL(Venta,0) AS total, IFNULL(id_condpago,0) AS cp " &
                "  FROM tbl_ventah WHERE tipdoc=@td AND id_terminal=@term" &
                " AND id_venta=@venta",
                New MySqlParameter("@td", tipdocValor),
                New MySqlParameter("@term", idTerminal),
                New MySqlParameter("@venta", idVenta))

            Dim idCliente As String = ""
            Dim nombreCliente As String = ""
            Dim monto As String = "0"
            Dim condPagoId As String = "0"
            If dtCab IsNot Nothing AndAlso dtCab.Rows.Count > 0 Then
                idCliente = dtCab.Rows(0)("cli").ToString()
                nombreCliente = dtCab.Rows(0)("nom").ToString()
                monto = Convert.ToDecimal(dtCab.Rows(0)("total")).ToString("0.00", CultureInfo.InvariantCulture)
                condPagoId = dtCab.Rows(0)("cp").ToString()
            End If

            ' Here the payment query adds p.tipdoc=@td, so payments of another document type that
            ' share the terminal and sale number stay out of the methods list and the cash flag.
            Dim idAud As Long = InsertarLog(tipdoc, idTerminal, idVenta,
                idCliente, nombreCliente, monto, condPagoId, estadoPrevio,
                "SELECT GROUP_CONCAT(DISTINCT IFNULL(m.descripcion,'?') ORDER BY 1 SEPARATOR ',') AS metodos, " &
                "       MAX(CASE WHEN p.id_tpago=1 THEN 1 ELSE 0 END) AS tiene_efectivo " &
                "  FROM tbl_pagos p LEFT JOIN tbl_metodos m ON m.id=p.id_tpago " &
                " WHERE p.id_terminal=@term AND p.id_venta=@venta" &
                " AND p.tipdoc=@td")

            GuardarDetalle(idAud,
                "SELECT d.Secuencia AS sec, d.id_articulo, IFNULL(a.Descripcion,'') AS desc_art, " &
                "       d.Cantidad, d.Precio, d.Total " &
                "  FROM tbl_ventad d LEFT JOIN tbl_articulos a ON a.id=d.id_articulo " &
                " WHERE d.TipDoc=@td AND d.id_terminal=@term" &
                " AND d.id_venta=@venta" &
                " ORDER BY d.Secuencia",
                New MySqlParameter("@td", tipdocValor),
                New MySqlParameter("@term", idTerminal),
                New MySqlParameter("@venta", idVenta))
        Catch ex As Exception
            EventLogHelper.LogError("LogAnulacionVenta", ex,
                $"td={tipdoc} term={idTerminal} venta={idVenta}")
        End Try
    End Sub

    ' ============================================================
    ' INTERNOS: insertar cabecera y devolver id_aud.
    ' ============================================================
    Private Function InsertarLog(ByVal tipoDoc As String,
                                 ByVal idTerminal As String,
                                 ByVal idVenta As String,
                                 ByVal idCliente As String,
                                 ByVal nombreCliente As String,
                                 ByVal monto As String,
                                 ByVal condPagoId As String,
                                 ByVal estadoPrevio As String,
                                 ByVal metodosCustomSql As String) As Long

        ' condpago_desc desde tbl_condpago.
        Dim condPagoDesc As String = ""
        ' The description lookup is skipped when the condition id is "0" or empty, which is also
        ' the case when no header row was found; cond_pago_desc is then stored as NULL.
        If condPagoId <> "0" AndAlso condPagoId <> "" Then
            condPagoDesc = Convert.ToString(DatabaseHelper.ExecuteScalar(
                "SELECT Descripcion FROM tbl_condpago WHERE id=@id",
                New MySqlParameter("@id", condPagoId)))
        End If

        ' Metodos de pago usados y si hubo pago en efectivo (id_tpago=1).
        Dim metodosPago As String = ""
        ' These defaults remain when the payment query fails, because its Try swallows the error
        ' and the audit row is still written without payment data.
        Dim pagoEfectivo As String = "0"
        Try
            Dim dtMet = DatabaseHelper.ExecuteQuery(metodosCustomSql,
                New MySqlParameter("@term", idTerminal),
                New MySqlParameter("@venta", idVenta),
                New MySqlParameter("@td", If(tipoDoc, "")))
            ' An aggregate query without GROUP BY returns one row even when there are no payments;
            ' GROUP_CONCAT and MAX then give NULL, which becomes "" and "0". tiene_efectivo is 1
            ' when at least one payment has id_tpago=1, so payments of types 1 and 3 give 1.
            If dtMet IsNot Nothing AndAlso dtMet.Rows.Count > 0 Then
                metodosPago = If(IsDBNull(dtMet.Rows(0)("metodos")),
                    "", dtMet.Rows(0)("metodos").ToString())
                pagoEfectivo = If(IsDBNull(dtMet.Rows(0)("tiene_efectivo")),
                    "0", dtMet.Rows(0)("tiene_efectivo").ToString())
            End If
        Catch
        End Try

        ' The logged user is the application's session user, or the Windows account name when that
        ' is empty.
        Dim usuario As String = If(String.IsNullOrEmpty(BDTools._usuarioLogueado),
            Environment.UserName, BDTools._usuarioLogueado)
        ' terminal_pc records the machine name, kept apart from the POS terminal id in
        ' id_terminal_pos.
        Dim terminal As String = My.Computer.Name

        ' Caja abierta actual (tbl_cajah con estado=0). Si no hay, queda NULL.
        Dim idCaja As Object = DBNull.Value
        Try
            ' The newest open cash register is taken (estado=0, highest id). id_caja stays NULL
            ' unless the result parses as an integer above zero, and lookup errors are ignored.
            Dim cajaActual = Conexion.BuscarDato("SELECT id FROM tbl_cajah WHERE estado=0 ORDER BY id DESC LIMIT 1", 0)
            Dim cid As Integer = 0
            If cajaActual IsNot Nothing AndAlso Integer.TryParse(cajaActual.ToString(), cid) AndAlso cid > 0 Then
                idCaja = cid
            End If
        Catch
        End Try

        ' The insert and SELECT LAST_INSERT_ID() go in one command, so the new header id comes
        ' back from the same ExecuteScalar call.
        Dim sqlCab = "INSERT INTO tbl_auditoria_anulaciones " &
            "(usuario_logueado, terminal_pc, id_caja, tipo_doc, id_terminal_pos, id_venta, " &
            " id_cliente, nombre_cliente, monto_total, cond_pago_id, cond_pago_desc, " &
            " pago_efectivo, metodos_pago, estado_previo) VALUES (" &
            "@usuario, @terminal_pc, @caja, @tipo_doc, @term, @venta, " &
            "@cli, @nom, @monto, @cp, @cp_desc, @efectivo, @metodos, @estado); " &
            "SELECT LAST_INSERT_ID()"

        ' An empty or "0" condition id, an empty description and an empty method list are stored
        ' as NULL rather than as empty strings; Nothing strings are stored as "".
        Dim nuevoId As Object = DatabaseHelper.ExecuteScalar(sqlCab,
            New MySqlParameter("@usuario", usuario),
            New MySqlParameter("@terminal_pc", terminal),
            New MySqlParameter("@caja", idCaja),
            New MySqlParameter("@tipo_doc", If(tipoDoc, "")),
            New MySqlParameter("@term", idTerminal),
            New MySqlParameter("@venta", idVenta),
            New MySqlParameter("@cli", If(idCliente, "")),
            New MySqlParameter("@nom", If(nombreCliente, "")),
            New MySqlParameter("@monto", monto),
            New MySqlParameter("@cp", If(condPagoId = "" OrElse condPagoId = "0", CObj(DBNull.Value), CObj(condPagoId))),
            New MySqlParameter("@cp_desc", If(condPagoDesc.Length > 0, CObj(condPagoDesc), CObj(DBNull.Value))),
            New MySqlParameter("@efectivo", pagoEfectivo),
            New MySqlParameter("@metodos", If(metodosPago.Length > 0, CObj(metodosPago), CObj(DBNull.Value))),
            New MySqlParameter("@estado", If(estadoPrevio, "")))

        ' If the returned value cannot be converted, 0 is returned, and GuardarDetalle then skips
        ' the detail copy.
        Try
            Return Convert.ToInt64(nuevoId)
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' This overload takes no query parameters and delegates with an empty array.
    ''' </summary>
    Private Sub GuardarDetalle(ByVal idAud As Long, ByVal sqlDetalle As String)
        GuardarDetalle(idAud, sqlDetalle, New MySqlParameter() {})
    End Sub

    Private Sub GuardarDetalle(ByVal idAud As Long, ByVal sqlDetalle As String,
                               ByVal ParamArray parametros() As MySqlParameter)
        ' A zero or negative id means no header row was inserted, so no detail rows without a
        ' header are written.
        If idAud <= 0 Then Return
        Try
            ' The query must return the columns sec, id_articulo, desc_art, Cantidad, Precio and
            ' Total, since these names are read below.
            Dim dt = DatabaseHelper.ExecuteQuery(sqlDetalle, parametros)
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return

            Dim inv As CultureInfo = CultureInfo.InvariantCulture
            For Each row As DataRow In dt.Rows
                Dim sec As Integer = Convert.ToInt32(row("sec"))
                Dim art As String = Convert.ToString(row("id_articulo"))
                Dim descArt As String = Convert.ToString(row("desc_art"))
                ' Quantities and amounts are written as invariant-culture strings with up to six
                ' decimals and no trailing zeros, so 2.500 becomes "2.5" and 3 becomes "3".
                Dim cant As String = Convert.ToDecimal(row("Cantidad")).ToString("0.######", inv)
                Dim pre As String = Convert.ToDecimal(row("Precio")).ToString("0.######", inv)
                Dim tot As String = Convert.ToDecimal(row("Total")).ToString("0.######", inv)

                ' Each line is inserted separately. If one insert fails, the loop stops, the
                ' earlier lines stay inserted and the error goes to the event log.
                DatabaseHelper.ExecuteNonQuery(
                    "INSERT INTO tbl_auditoria_anulaciones_detalle " &
                    "(id_aud, sec, id_articulo, descripcion, cantidad, precio, total) " &
                    "VALUES (@aud, @sec, @art, @desc, @cant, @pre, @tot)",
                    New MySqlParameter("@aud", idAud),
                    New MySqlParameter("@sec", sec),
                    New MySqlParameter("@art", art),
                    New MySqlParameter("@desc", descArt),
                    New MySqlParameter("@cant", cant),
                    New MySqlParameter("@pre", pre),
                    New MySqlParameter("@tot", tot))
            Next
        Catch ex As Exception
            EventLogHelper.LogError("AuditoriaAnulaciones.GuardarDetalle", ex,
                $"idAud={idAud}")
        End Try
    End Sub

End Module
