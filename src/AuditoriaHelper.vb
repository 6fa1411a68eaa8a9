' Writes audit entries for purchase orders into tbl_oc_log and reads them back. Each public
' Registrar method packs its event-specific data into a dictionary and a readable description. It
' then passes everything to RegistrarEvento, which adds the logged-in user, the machine name and a
' cached IPv4 address, serializes the dictionary to JSON and inserts one row. Failures while
' auditing are logged and turned into a False result rather than rethrown, so callers keep
' running. ObtenerHistorialOC returns the rows for one order, newest first.
Imports System.Diagnostics
Imports System.Net.Sockets
Imports System.Net
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json

Public Class AuditoriaHelper
    ''' <summary>
    ''' Read once when the class is first used, so later changes to BDTools.cnString are not picked
    ''' up here.
    ''' </summary>
    Private Shared ReadOnly _connectionString As String = BDTools.cnString
    ''' <summary>
    ''' Cache for ObtenerIPUsuario, where Nothing means not resolved yet. Once it is set, even to a
    ''' fallback text, it is reused for the life of the process.
    ''' </summary>
    Private Shared _ipEquipo As String = Nothing
    ''' <summary>
    ''' Inserts one audit row and returns True, or returns False after logging if anything fails,
    ''' such as the connection, the SQL or the parameters. Empty or Nothing strings are stored as
    ''' NULL and the event type as its enum member name. The timestamp comes from the database clock
    ''' via NOW(), not from this machine.
    ''' </summary>
    Public Shared Function RegistrarEvento(idOC As Integer, numeroOC As String, tipoEvento As TipoEvento, campoModificado As String, valorAnterior As String, valorNuevo As String, descripcion As String, detallesAdicionales As Dictionary(Of String, Object)) As Boolean
        Try
            Using cn As New MySqlConnection(_connectionString)
                cn.Open()

                Dim sqlInsert As String = "
                INSERT INTO tbl_oc_log (
                    id_oc, 
                    numero_oc, 
                    tipo_evento, 
                    campo_modificado,
                    valor_anterior, 
                    valor_nuevo, 
                    descripcion, 
                    usuario,
                    ip_usuario, 
                    estacion_trabajo, 
                    detalles_adicionales,
                    fecha_evento
                ) VALUES (
                    @id_oc, 
                    @numero_oc, 
                    @tipo_evento, 
                    @campo_modificado,
                    @valor_anterior, 
                    @valor_nuevo, 
                    @descripcion, 
                    @usuario,
                    @ip_usuario, 
                    @estacion_trabajo, 
                    @detalles_adicionales,
                    NOW()
                )"

                Using cmdInsert As New MySqlCommand(sqlInsert, cn)
                    ' Obtener información del equipo
                    Dim usuario As String = RalraLio.BDTools._usuarioLogueado
                    ' Resolved once per process and then served from _ipEquipo.
                    Dim ipEquipo As String = ObtenerIPUsuario()
                    Dim nombreEquipo As String = Environment.MachineName

                    ' Serializar detalles adicionales a JSON
                    Dim jsonDetalles As String = Nothing
                    ' With no dictionary the column ends up NULL. If serialization throws, "{}" is
                    ' stored instead, so the audit row is still written.
                    If detallesAdicionales IsNot Nothing Then
                        Try
                            jsonDetalles = JsonConvert.SerializeObject(detallesAdicionales)
                        Catch
                            jsonDetalles = "{}"
                        End Try
                    End If
                    ' Parámetros
                    cmdInsert.Parameters.AddWithValue("@id_oc", idOC)
                    ' String.IsNullOrEmpty treats "" like Nothing, so an empty value and a missing
                    ' value look the same in the log.
                    cmdInsert.Parameters.AddWithValue("@numero_oc", If(String.IsNullOrEmpty(numeroOC), DBNull.Value, numeroOC))
                    ' Stored as the member name, so TipoEvento.CAMBIO_ESTADO becomes
                    ' "CAMBIO_ESTADO". Renaming an enum member changes what new rows contain.
                    cmdInsert.Parameters.AddWithValue("@tipo_evento", tipoEvento.ToString())
                    cmdInsert.Parameters.AddWithValue("@campo_modificado", If(String.IsNullOrEmpty(campoModificado), DBNull.Value, campoModificado))
                    cmdInsert.Parameters.AddWithValue("@valor_anterior", If(String.IsNullOrEmpty(valorAnterior), DBNull.Value, valorAnterior))
                    cmdInsert.Parameters.AddWithValue("@valor_nuevo", If(String.IsNullOrEmpty(valorNuevo), DBNull.Value, valorNuevo))
                    cmdInsert.Parameters.AddWithValue("@descripcion", If(String.IsNullOrEmpty(descripcion), DBNull.Value, descripcion))
                    cmdInsert.Parameters.AddWithValue("@usuario", usuario)
                    cmdInsert.Parameters.AddWithValue("@ip_usuario", ipEquipo)
                    cmdInsert.Parameters.AddWithValue("@estacion_trabajo", nombreEquipo)
                    cmdInsert.Parameters.AddWithValue("@detalles_adicionales", If(String.IsNullOrEmpty(jsonDetalles), DBNull.Value, jsonDetalles))

                    cmdInsert.ExecuteNonQuery()

                    ' Returning inside the Using blocks still disposes the command and closes the
                    ' connection.
                    Return True
                End Using
            End Using

        Catch ex As Exception
            EventLogHelper.LogError("Error en auditoría", ex, Nothing)
            Debug.WriteLine($"Error en auditoría: {ex.Message}")
            Return False
        End Try
    End Function

    Private Shared Function ObtenerIPUsuario() As String
        ' Every call after the first returns the cached value.
        If _ipEquipo IsNot Nothing Then Return _ipEquipo

        Try
            Dim hostName As String = Dns.GetHostName()
            Dim hostAddresses As IPAddress() = Dns.GetHostAddresses(hostName)

            ' This default is kept when the host has no IPv4 address, for example when it has only
            ' IPv6 entries.
            _ipEquipo = "127.0.0.1"
            For Each addr As IPAddress In hostAddresses
                ' Takes the first IPv4 address in the order Dns returns them and skips IPv6
                ' addresses.
                If addr.AddressFamily = AddressFamily.InterNetwork Then
                    _ipEquipo = addr.ToString()
                    Exit For
                End If
            Next
        Catch
            ' The fallback text is cached too, so a failed lookup is not retried.
            _ipEquipo = "IP_NO_DISPONIBLE"
        End Try

        Return _ipEquipo
    End Function


    ''' <summary>
    ''' Logs a change to one line item and chooses the description by field name. The Boolean from
    ''' RegistrarEvento is discarded, so the caller never sees an audit failure.
    ''' </summary>
    Public Shared Sub RegistrarModificacionDetalleConValores(
      idOC As Integer, numeroOC As String, campoModificado As String,
      valorAnterior As String, valorNuevo As String, productoCodigo As String, productoDescripcion As String)

        Dim detallesAdicionales As New Dictionary(Of String, Object) From {
        {"producto_codigo", productoCodigo},
        {"producto_descripcion", productoDescripcion},
        {"fecha_modificacion", Date.Now.ToString("yyyy-MM-dd HH:mm:ss")},
        {"usuario", RalraLio.BDTools._usuarioLogueado}
    }

        Dim descripcion As String = ""
        ' Matching ignores case, so "precio" becomes "PRECIO" and hits the price case.
        ' campoModificado must not be Nothing, because ToUpper would throw here, outside any Try.
        ' Any other name falls to the generic description, which has no old or new values in its
        ' text.
        Select Case campoModificado.ToUpper()
            Case "CANTIDAD"
                descripcion = $"Cantidad modificada en {productoCodigo}: {valorAnterior} → {valorNuevo}"
            Case "PRECIOUNITARIO", "PRECIO"
                descripcion = $"Precio modificado en {productoCodigo}: {valorAnterior} → {valorNuevo}"
            Case "IVAPORCENTAJE", "IVA"
                descripcion = $"%IVA modificado en {productoCodigo}: {valorAnterior}% → {valorNuevo}%"
            Case Else
                descripcion = $"Producto modificado: {productoCodigo}"
        End Select

        RegistrarEvento(idOC, numeroOC,
                      TipoEvento.MODIFICAR_DETALLE,
                      campoModificado,
                      valorAnterior,
                      valorNuevo,
                      descripcion,
                      detallesAdicionales)
    End Sub
    Public Shared Sub RegistrarModificacionCampo(idOC As Integer, numeroOC As String, campo As String, valorAnterior As Object, valorNuevo As Object)
        ' Nothing becomes the literal text "NULL", so such values are stored as that word rather
        ' than as a database NULL. An object whose ToString is empty still becomes NULL in
        ' RegistrarEvento.
        Dim valorAnt As String = If(valorAnterior Is Nothing, "NULL", valorAnterior.ToString())
        Dim valorNvo As String = If(valorNuevo Is Nothing, "NULL", valorNuevo.ToString())

        Dim detallesAdicionales As New Dictionary(Of String, Object) From {
        {"usuario_modificacion", RalraLio.BDTools._usuarioLogueado},
        {"fecha_modificacion", Date.Now.ToString("yyyy-MM-dd HH:mm:ss")}
    }

        RegistrarEvento(idOC, numeroOC, TipoEvento.MODIFICACION, campo,
                    valorAnt, valorNvo, $"Campo '{campo}' modificado: {valorAnt} → {valorNvo}",
                    detallesAdicionales)
    End Sub
    ''' <summary>
    ''' Logs a removed line item with the product code as the old value and the fixed word
    ''' "ELIMINADO" as the new one. Quantity, price and motivo go only into the JSON details.
    ''' </summary>
    Public Shared Sub RegistrarEliminacionDetalleConMotivo(
    idOC As Integer, numeroOC As String, detalle As DetalleOrden, motivo As String)

        Dim detallesAdicionales As New Dictionary(Of String, Object) From {
        {"producto_codigo", detalle.CodigoProducto},
        {"producto_descripcion", detalle.Descripcion},
        {"cantidad_eliminada", If(CBool(detalle.Cantidad), detalle.Cantidad, 0D)},
        {"precio_eliminado", If(CBool(detalle.PrecioUnitario), detalle.PrecioUnitario, 0D)},
        {"motivo", motivo},
        {"usuario", RalraLio.BDTools._usuarioLogueado}
    }

        RegistrarEvento(idOC, numeroOC,
                      TipoEvento.ELIMINAR_DETALLE,
                      "ELIMINACION",
                      detalle.CodigoProducto,
                      "ELIMINADO",
                      $"Producto eliminado: {detalle.CodigoProducto} - {detalle.Descripcion}",
                      detallesAdicionales)
    End Sub
    ''' <summary>
    ''' Logs the creation of an order. Field name, old value and new value are Nothing, so they are
    ''' stored as NULL. A missing detail list counts as 0 lines, and a Total without a value counts
    ''' as 0.
    ''' </summary>
    Public Shared Sub RegistrarCreacionOC(ordenCompra As OrdenCompraH)
        Dim detallesAdicionales As New Dictionary(Of String, Object) From {
        {"proveedor_id", ordenCompra.IdProveedor},
        {"estado_inicial", ordenCompra.Estado},
        {"cantidad_detalles", If(ordenCompra.Detalles IsNot Nothing, ordenCompra.Detalles.Count, 0)},
        {"total_orden", If(ordenCompra.Total.HasValue, ordenCompra.Total.Value, 0D)},
        {"usuario", RalraLio.BDTools._usuarioLogueado}
    }

        RegistrarEvento(ordenCompra.IdOC, ordenCompra.NumeroOC,
                      TipoEvento.CREACION,
                      Nothing, Nothing, Nothing,
                      $"Orden de compra creada por {RalraLio.BDTools._usuarioLogueado}",
                      detallesAdicionales)
    End Sub
    ''' <summary>
    ''' Records a status change under the field name "Estado", with the reason kept only in the JSON
    ''' details.
    ''' </summary>
    Public Shared Sub RegistrarCambioEstado(
    idOC As Integer, numeroOC As String, estadoAnterior As String, estadoNuevo As String, motivo As String)

        Dim detallesAdicionales As New Dictionary(Of String, Object) From {
        {"motivo_cambio", motivo},
        {"usuario", RalraLio.BDTools._usuarioLogueado}
    }

        RegistrarEvento(idOC, numeroOC,
                      TipoEvento.CAMBIO_ESTADO,
                      "Estado",
                      estadoAnterior,
                      estadoNuevo,
                      $"Cambio de estado: {estadoAnterior} → {estadoNuevo}",
                      detallesAdicionales)
    End Sub
    ''' <summary>
    ''' Logs an added line item. The old value is NULL and the product code is the new value, while
    ''' quantity, price and IVA are kept in the JSON details.
    ''' </summary>
    Public Shared Sub RegistrarAdicionDetalle(
    idOC As Integer, numeroOC As String, detalle As DetalleOrden)

        Dim detallesAdicionales As New Dictionary(Of String, Object) From {
        {"producto_codigo", detalle.CodigoProducto},
        {"producto_descripcion", detalle.Descripcion},
        {"cantidad", If(CBool(detalle.Cantidad), detalle.Cantidad, 0D)},
        {"precio_unitario", If(CBool(detalle.PrecioUnitario), detalle.PrecioUnitario, 0D)},
        {"iva_porcentaje", If(CBool(detalle.IVAPorcentaje), detalle.IVAPorcentaje, 0D)},
        {"usuario", RalraLio.BDTools._usuarioLogueado}
    }

        RegistrarEvento(idOC, numeroOC,
                      TipoEvento.AGREGAR_DETALLE,
                      "AGREGAR",
                      Nothing,
                      detalle.CodigoProducto,
                      $"Producto agregado: {detalle.CodigoProducto} - {detalle.Descripcion}",
                      detallesAdicionales)
    End Sub
    ''' <summary>
    ''' Returns the audit rows of one order, newest first, with fecha_evento formatted as
    ''' day/month/year and 24-hour time in fecha_formateada. detalles_adicionales and id_oc are not
    ''' selected. On any error the message goes only to Debug output and the table comes back empty
    ''' or partly filled, so callers cannot tell a failure from an order with no history.
    ''' </summary>
    Public Shared Function ObtenerHistorialOC(idOC As Integer) As DataTable
        Dim dt As New DataTable()

        Try
            Using cn As New MySqlConnection(_connectionString)
                cn.Open()

                Dim sql As String = "
                    SELECT 
                        id_log,
                        numero_oc,
                        tipo_evento,
                        campo_modificado,
                        valor_anterior,
                        valor_nuevo,
                        descripcion,
                        usuario,
                        ip_usuario,
                        estacion_trabajo,
                        DATE_FORMAT(fecha_evento, '%d/%m/%Y %H:%i:%s') AS fecha_formateada
                    FROM tbl_oc_log 
                    WHERE id_oc = @idOC 
                    ORDER BY fecha_evento DESC"

                Using cmd As New MySqlCommand(sql, cn)
                    cmd.Parameters.AddWithValue("@idOC", idOC)

                    Using adapter As New MySqlDataAdapter(cmd)
                        adapter.Fill(dt)
                    End Using
                End Using
            End Using
        Catch ex As Exception
            Debug.WriteLine($"Error obteniendo historial: {ex.Message}")
        End Try

        Return dt
    End Function
    ''' <summary>
    ''' Event kinds written to tipo_evento by name. The helper methods here use six of them, but any
    ''' member can be passed to RegistrarEvento.
    ''' </summary>
    Public Enum TipoEvento
        CREACION
        MODIFICACION
        ELIMINACION
        CAMBIO_ESTADO
        AGREGAR_DETALLE
        ELIMINAR_DETALLE
        MODIFICAR_DETALLE
        APROBACION
        RECHAZO
        DUPLICACION
        EXPORTACION
        CONSULTA
    End Enum
End Class
