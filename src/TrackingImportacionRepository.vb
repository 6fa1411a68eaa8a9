' Reads and writes import tracking events for purchase orders in a MySQL table, sending
' parameterized SQL through the static DatabaseHelper query methods. A single event is fetched
' with a join that adds its order number, while an order's full history comes back as a raw
' DataTable with the newest events first. A separate lookup lists imported orders that are not
' closed or cancelled. Insert and update share one mapping that turns unset dates and empty text
' into database NULL. On error, every method except the history query logs through EventLogHelper
' and throws a new Exception carrying the original message; the history query logs and returns an
' empty table instead.
Imports MySql.Data.MySqlClient

Public Class TrackingImportacionRepository

    Private helper As New DatabaseHelper()

    ''' <summary>
    ''' Obtiene un tracking por ID
    ''' </summary>
    Public Function ObtenerTrackingPorId(idTracking As Integer) As TrackingImportacion
        Try
            ' The INNER JOIN means a tracking row whose id_oc matches no order yields zero rows,
            ' so that case returns Nothing just like an unknown id.
            Dim query As String = "SELECT 
                t.id_tracking,
                t.id_oc,
                o.numero_oc,
                t.evento,
                t.fecha_evento,
                t.fecha_estimada,
                t.fecha_real,
                t.ubicacion,
                t.observaciones,
                t.documento_referencia,
                t.estado_evento,
                t.usuario_registro,
                t.fecha_registro
            FROM tbl_oc_tracking_importacion t
            INNER JOIN tbl_oc_ordenes_compra o ON t.id_oc = o.id_oc
            WHERE t.id_tracking = @IdTracking"

            Dim parameters() As MySqlParameter = {
                New MySqlParameter("@IdTracking", idTracking)
            }

            Dim dt As DataTable = DatabaseHelper.ExecuteQuery(query, parameters)

            ' A missing row is not an error here; callers must check for Nothing.
            If dt.Rows.Count = 0 Then
                Return Nothing
            End If

            Dim row As DataRow = dt.Rows(0)

            ' Nullable date columns map to an empty DateTime? and nullable text columns map to "",
            ' so these text properties are never Nothing on this path. estado_evento,
            ' usuario_registro and fecha_registro are read with no DBNull check; a NULL
            ' fecha_registro would make Convert.ToDateTime throw and land in the Catch below.
            Return New TrackingImportacion() With {
                .IdTracking = Convert.ToInt32(row("id_tracking")),
                .IdOC = Convert.ToInt32(row("id_oc")),
                .NumeroOC = row("numero_oc").ToString(),
                .Evento = row("evento").ToString(),
                .FechaEvento = If(IsDBNull(row("fecha_evento")), CType(Nothing, DateTime?), Convert.ToDateTime(row("fecha_evento"))),
                .FechaEstimada = If(IsDBNull(row("fecha_estimada")), CType(Nothing, DateTime?), Convert.ToDateTime(row("fecha_estimada"))),
                .FechaReal = If(IsDBNull(row("fecha_real")), CType(Nothing, DateTime?), Convert.ToDateTime(row("fecha_real"))),
                .Ubicacion = If(IsDBNull(row("ubicacion")), "", row("ubicacion").ToString()),
                .Observaciones = If(IsDBNull(row("observaciones")), "", row("observaciones").ToString()),
                .DocumentoReferencia = If(IsDBNull(row("documento_referencia")), "", row("documento_referencia").ToString()),
                .EstadoEvento = row("estado_evento").ToString(),
                .UsuarioRegistro = row("usuario_registro").ToString(),
                .FechaRegistro = Convert.ToDateTime(row("fecha_registro"))
            }
        Catch ex As Exception
            ' The id goes into the log context; callers then receive a plain Exception whose
            ' message is the Spanish prefix followed by the original message.
            EventLogHelper.LogError("Error al obtener tracking", ex, $"id_tracking={idTracking}")
            Throw New Exception("Error al obtener tracking: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Obtiene órdenes de compra importadas que no están cerradas ni canceladas
    ''' </summary>
    Public Function ObtenerOrdenesCompraImportadas() As List(Of OrdenCompraInfo)
        Try
            ' The supplier name comes from a correlated subquery rather than a join, so an order
            ' with no matching supplier still appears, with a NULL proveedor. Only orders with
            ' tipo_compra 'IMPORTADA' whose estado is neither 'CERRADA' nor 'CANCELADA' are kept.
            Dim query As String = "SELECT 
                id_oc, numero_oc, 
                (SELECT nombre FROM tbl_oc_proveedores WHERE id_proveedor = oc.id_proveedor) as proveedor,
                estado
            FROM tbl_oc_ordenes_compra oc 
            WHERE tipo_compra = 'IMPORTADA' 
            AND estado NOT IN ('CERRADA', 'CANCELADA')
            ORDER BY numero_oc"

            ' The query takes no inputs, so no parameters are passed.
            Dim dt As DataTable = DatabaseHelper.ExecuteQuery(query)
            Dim lista As New List(Of OrdenCompraInfo)

            For Each row As DataRow In dt.Rows
                ' A NULL supplier becomes "" so the Proveedor property is never Nothing.
                lista.Add(New OrdenCompraInfo() With {
                    .IdOC = Convert.ToInt32(row("id_oc")),
                    .NumeroOC = row("numero_oc").ToString(),
                    .Proveedor = If(IsDBNull(row("proveedor")), "", row("proveedor").ToString()),
                    .Estado = row("estado").ToString()
                })
            Next

            ' No matching orders gives an empty list, not Nothing.
            Return lista
        Catch ex As Exception
            EventLogHelper.LogError("Error al obtener órdenes de compra importadas", ex)
            Throw New Exception("Error al obtener órdenes de compra: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Inserta un nuevo tracking
    ''' </summary>
    Public Sub InsertarTracking(tracking As TrackingImportacion)
        Try
            Dim query As String = "INSERT INTO tbl_oc_tracking_importacion (
                id_oc, evento, fecha_evento, fecha_estimada, fecha_real,
                ubicacion, observaciones, documento_referencia, estado_evento, usuario_registro
            ) VALUES (
                @IdOC, @Evento, @FechaEvento, @FechaEstimada, @FechaReal,
                @Ubicacion, @Observaciones, @DocumentoReferencia, @Estado, @Usuario
            )"

            ' CType(..., Object) gives both branches of If a common type, since DateTime and
            ' DBNull share none otherwise. Both an empty string and Nothing are stored as NULL, so
            ' an Ubicacion of "" is saved as NULL and comes back as "" from ObtenerTrackingPorId.
            ' fecha_registro is not supplied, so its value is left to the table.
            Dim parameters() As MySqlParameter = {
                New MySqlParameter("@IdOC", tracking.IdOC),
                New MySqlParameter("@Evento", tracking.Evento),
                New MySqlParameter("@FechaEvento", If(tracking.FechaEvento.HasValue, CType(tracking.FechaEvento.Value, Object), DBNull.Value)),
                New MySqlParameter("@FechaEstimada", If(tracking.FechaEstimada.HasValue, CType(tracking.FechaEstimada.Value, Object), DBNull.Value)),
                New MySqlParameter("@FechaReal", If(tracking.FechaReal.HasValue, CType(tracking.FechaReal.Value, Object), DBNull.Value)),
                New MySqlParameter("@Ubicacion", If(String.IsNullOrEmpty(tracking.Ubicacion), CType(DBNull.Value, Object), tracking.Ubicacion)),
                New MySqlParameter("@Observaciones", If(String.IsNullOrEmpty(tracking.Observaciones), CType(DBNull.Value, Object), tracking.Observaciones)),
                New MySqlParameter("@DocumentoReferencia", If(String.IsNullOrEmpty(tracking.DocumentoReferencia), CType(DBNull.Value, Object), tracking.DocumentoReferencia)),
                New MySqlParameter("@Estado", tracking.EstadoEvento),
                New MySqlParameter("@Usuario", tracking.UsuarioRegistro)
            }

            ' The affected-row count, if any, is not inspected.
            DatabaseHelper.ExecuteNonQuery(query, parameters)
        Catch ex As Exception
            ' The null-conditional keeps logging from throwing when tracking itself is Nothing;
            ' NumeroOC may be empty because the insert never uses it.
            EventLogHelper.LogError("Error al insertar tracking", ex, tracking?.NumeroOC)
            Throw New Exception("Error al insertar tracking: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Actualiza un tracking existente
    ''' </summary>
    Public Sub ActualizarTracking(tracking As TrackingImportacion)
        Try
            ' Every editable column is overwritten, including id_oc and usuario_registro, while
            ' fecha_registro keeps its stored value. An id that matches nothing updates zero rows
            ' without raising an error here.
            Dim query As String = "UPDATE tbl_oc_tracking_importacion SET
                id_oc = @IdOC,
                evento = @Evento,
                fecha_evento = @FechaEvento,
                fecha_estimada = @FechaEstimada,
                fecha_real = @FechaReal,
                ubicacion = @Ubicacion,
                observaciones = @Observaciones,
                documento_referencia = @DocumentoReferencia,
                estado_evento = @Estado,
                usuario_registro = @Usuario
            WHERE id_tracking = @IdTracking"

            ' This mapping mirrors the one in InsertarTracking plus @IdTracking; the two lists
            ' must stay in step, or insert and update will store the same object differently.
            Dim parameters() As MySqlParameter = {
                New MySqlParameter("@IdOC", tracking.IdOC),
                New MySqlParameter("@Evento", tracking.Evento),
                New MySqlParameter("@FechaEvento", If(tracking.FechaEvento.HasValue, CType(tracking.FechaEvento.Value, Object), DBNull.Value)),
                New MySqlParameter("@FechaEstimada", If(tracking.FechaEstimada.HasValue, CType(tracking.FechaEstimada.Value, Object), DBNull.Value)),
                New MySqlParameter("@FechaReal", If(tracking.FechaReal.HasValue, CType(tracking.FechaReal.Value, Object), DBNull.Value)),
                New MySqlParameter("@Ubicacion", If(String.IsNullOrEmpty(tracking.Ubicacion), CType(DBNull.Value, Object), tracking.Ubicacion)),
                New MySqlParameter("@Observaciones", If(String.IsNullOrEmpty(tracking.Observaciones), CType(DBNull.Value, Object), tracking.Observaciones)),
                New MySqlParameter("@DocumentoReferencia", If(String.IsNullOrEmpty(tracking.DocumentoReferencia), CType(DBNull.Value, Object), tracking.DocumentoReferencia)),
                New MySqlParameter("@Estado", tracking.EstadoEvento),
                New MySqlParameter("@Usuario", tracking.UsuarioRegistro),
                New MySqlParameter("@IdTracking", tracking.IdTracking)
            }

            DatabaseHelper.ExecuteNonQuery(query, parameters)
        Catch ex As Exception
            ' tracking?.IdTracking leaves the id blank in the log text when tracking is Nothing,
            ' rather than throwing inside the Catch.
            EventLogHelper.LogError("Error al actualizar tracking", ex, $"id_tracking={tracking?.IdTracking}")
            Throw New Exception("Error al actualizar tracking: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Elimina un tracking por ID
    ''' </summary>
    Public Sub EliminarTracking(idTracking As Integer)
        Try
            ' Deleting an id that does not exist affects no rows and is not reported as an error.
            Dim query As String = "DELETE FROM tbl_oc_tracking_importacion WHERE id_tracking = @IdTracking"
            Dim parameters() As MySqlParameter = {
                New MySqlParameter("@IdTracking", idTracking)
            }
            DatabaseHelper.ExecuteNonQuery(query, parameters)
        Catch ex As Exception
            EventLogHelper.LogError("Error al eliminar tracking", ex, $"id_tracking={idTracking}")
            Throw New Exception("Error al eliminar tracking: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Obtiene el historial de tracking de una OC importada
    ''' </summary>
    Public Function ObtenerTrackingPorIdOC(idOC As Integer) As DataTable
        Try
            ' There is no join here, so numero_oc is not returned and rows come back even when the
            ' order row is gone. In MySQL, NULL values sort last under DESC, so events without
            ' fecha_evento appear at the end.
            Dim sql As String = "
                SELECT
                    t.id_tracking,
                    t.evento,
                    t.fecha_evento,
                    t.fecha_estimada,
                    t.fecha_real,
                    t.ubicacion,
                    t.estado_evento,
                    t.observaciones,
                    t.documento_referencia,
                    t.usuario_registro,
                    t.fecha_registro
                FROM tbl_oc_tracking_importacion t
                WHERE t.id_oc = @IdOC
                ORDER BY t.fecha_evento DESC"

            ' The list is flattened with ToArray to match the array parameter that ExecuteQuery
            ' takes elsewhere in this class.
            Dim params As New List(Of MySqlParameter) From {
                New MySqlParameter("@IdOC", idOC)
            }

            Return DatabaseHelper.ExecuteQuery(sql, params.ToArray())
        Catch ex As Exception
            EventLogHelper.LogError("Error al obtener tracking por idOC", ex, $"id_oc={idOC}")
            ' On failure the caller gets a new DataTable with no columns and no rows, so a failed
            ' query looks like an empty history except in the event log.
            Return New DataTable()
        End Try
    End Function

End Class
