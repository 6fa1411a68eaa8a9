' Data access for purchase orders and their catalogs: suppliers, products, incoterms, approval
' history and receptions, all read and written as parameterized MySQL statements. Most calls go
' through the shared DatabaseHelper; ObtenerHistorialOC opens its own connection instead. A
' purchase order is saved as a header row in tbl_oc_ordenes_compra plus line rows in
' tbl_oc_detalles. GuardarOrdenCompra picks between creating and updating by whether IdOC is 0,
' and both paths run inside a TransactionScope. Reading an order back assembles the header, its
' supplier and its lines through three separate queries.
Imports MySql.Data.MySqlClient
Imports MySql.Data

Public Class OrdenCompraRepository
    Dim _dbHelper As New DatabaseHelper()
    ''' <summary>
    ''' Obtiene lista de proveedores activos
    ''' </summary>
    Public Function ObtenerProveedores(Optional activo As Boolean = True) As DataTable
        ' The column list is fixed here, so callers binding this table see only these eight
        ' columns, without direccion, contacto_principal or the credit fields.
        Dim query = "SELECT id_proveedor, codigo_proveedor, nombre, rfc, telefono, email, tipo_proveedor, pais FROM tbl_oc_proveedores"
        ' Only a True argument adds a filter; passing False leaves the query unfiltered and
        ' returns every supplier, active or not, rather than only inactive ones.
        If activo Then
            query &= " WHERE activo = @activo"
            Dim parameters As MySqlParameter() = {
            New MySqlParameter("@activo", activo)
        }
            Return DatabaseHelper.ExecuteQuery(query, parameters)
        Else
            ' An empty array is still passed because ExecuteQuery always receives a parameter
            ' array, even when the statement has no placeholders.
            Dim parameters As MySqlParameter() = {}
            Return DatabaseHelper.ExecuteQuery(query, parameters)
        End If
    End Function

    ''' <summary>
    ''' Obtiene un proveedor por ID
    ''' </summary>
    Public Function ObtenerProveedorPorId(idProveedor As Integer) As Proveedores
        ' No activo filter is applied, so an inactive supplier is still returned by its id;
        ' ObtenerOrdenCompraPorId depends on this to load the supplier of an older order.
        Dim query = "SELECT * FROM tbl_oc_proveedores WHERE id_proveedor = @id"
        Dim parameters As MySqlParameter() = {
        New MySqlParameter("@id", idProveedor)
    }

        Dim dt = DatabaseHelper.ExecuteQuery(query, parameters)
        ' A missing id yields Nothing rather than an exception, so callers must check for Nothing
        ' before using the result.
        If dt.Rows.Count = 0 Then Return Nothing

        Dim row = dt.Rows(0)
        ' Nullable text columns map to String.Empty and nullable numbers to 0, so a NULL credit
        ' limit and a real limit of 0 look the same to the caller; codigo_proveedor, nombre,
        ' tipo_proveedor and activo are read without a null check.
        Return New Proveedores With {
        .IdProveedor = Convert.ToInt32(row("id_proveedor")),
        .CodigoProveedor = row("codigo_proveedor").ToString(),
        .Nombre = row("nombre").ToString(),
        .RFC = If(row.IsNull("rfc"), String.Empty, row("rfc").ToString()),
        .Direccion = If(row.IsNull("direccion"), String.Empty, row("direccion").ToString()),
        .Telefono = If(row.IsNull("telefono"), String.Empty, row("telefono").ToString()),
        .Email = If(row.IsNull("email"), String.Empty, row("email").ToString()),
        .ContactoPrincipal = If(row.IsNull("contacto_principal"), String.Empty, row("contacto_principal").ToString()),
        .TipoProveedor = row("tipo_proveedor").ToString(),
        .Pais = If(row.IsNull("pais"), String.Empty, row("pais").ToString()),
        .DiasCredito = If(row.IsNull("dias_credito"), 0, Convert.ToInt32(row("dias_credito"))),
        .LimiteCredito = If(row.IsNull("limite_credito"), 0, Convert.ToDecimal(row("limite_credito"))),
        .Activo = Convert.ToBoolean(row("activo"))
    }
    End Function

    ''' <summary>
    ''' Busca proveedores por múltiples criterios
    ''' </summary>
    Public Function BuscarProveedores(criterio As String) As List(Of Proveedores)
        Dim proveedores As New List(Of Proveedores)
        ' Only active suppliers are searched, and one pattern is matched against code, name and
        ' RFC, so a hit in any of the three columns returns the row.
        Dim query = "SELECT id_proveedor, codigo_proveedor, nombre, rfc, telefono, email " &
                   "FROM tbl_oc_proveedores WHERE activo = 1 AND " &
                   "(codigo_proveedor LIKE @criterio OR nombre LIKE @criterio OR rfc LIKE @criterio)"
        ' The criterion is wrapped on both sides for a contains match, e.g. "ab" becomes "%ab%";
        ' any % or _ inside the criterion still acts as a LIKE wildcard because it is not escaped.
        Dim parameters As MySqlParameter() = {
        New MySqlParameter("@criterio", "%" & criterio & "%")
    }

        Dim dt = DatabaseHelper.ExecuteQuery(query, parameters)
        For Each row As DataRow In dt.Rows
            proveedores.Add(New Proveedores With {
            .IdProveedor = Convert.ToInt32(row("id_proveedor")),
            .CodigoProveedor = row("codigo_proveedor").ToString(),
            .Nombre = row("nombre").ToString(),
            .RFC = If(row.IsNull("rfc"), String.Empty, row("rfc").ToString()),
            .Telefono = If(row.IsNull("telefono"), String.Empty, row("telefono").ToString()),
            .Email = If(row.IsNull("email"), String.Empty, row("email").ToString())
        })
        Next

        Return proveedores
    End Function

    ''' <summary>
    ''' Busca productos por código o descripción
    ''' </summary>
    Public Function BuscarProductos(criterio As String) As List(Of Producto)
        Dim productos As New List(Of Producto)
        ' Same contains search as BuscarProveedores, over code and description, limited to active
        ' products.
        Dim query = "SELECT id_producto, codigo, descripcion, unidad_medida, precio_compra, iva_porcentaje, partida_presupuestal " &
               "FROM tbl_productos WHERE activo = 1 AND " &
               "(codigo LIKE @criterio OR descripcion LIKE @criterio)"
        Dim parameters As MySqlParameter() = {
        New MySqlParameter("@criterio", "%" & criterio & "%")
    }

        Dim dt = DatabaseHelper.ExecuteQuery(query, parameters)
        For Each row As DataRow In dt.Rows
            productos.Add(New Producto With {
            .IdProducto = Convert.ToInt32(row("id_producto")),
            .Codigo = row("codigo").ToString(),
            .Descripcion = row("descripcion").ToString(),
            .UnidadMedida = row("unidad_medida").ToString(),
            .PrecioCompra = If(row.IsNull("precio_compra"), 0, Convert.ToDecimal(row("precio_compra"))),
            .IVAPorcentaje = If(row.IsNull("iva_porcentaje"), 0, Convert.ToDecimal(row("iva_porcentaje"))),
            .PartidaPresupuestal = If(row.IsNull("partida_presupuestal"), String.Empty, row("partida_presupuestal").ToString())
        })
        Next

        Return productos
    End Function

    ''' <summary>
    ''' Obtiene el historial de cambios de una orden de compra
    ''' </summary>
    Public Function ObtenerHistorialOC(idOC As Integer) As DataTable
        Dim dt As New DataTable()

        ' Rows come newest first by fecha_accion, so the first row of the result is the latest
        ' approval action for the order.
        Dim query As String = "
        SELECT 
            id_historial,
            id_aprobacion,
            id_oc,
            nivel_aprobacion,
            usuario_aprobador,
            estado_anterior,
            estado_nuevo,
            comentarios,
            usuario_accion,
            fecha_accion,
            ip_usuario,
            detalles_adicionales
        FROM tbl_oc_aprobaciones_historial
        WHERE id_oc = @idOC
        ORDER BY fecha_accion DESC;
    "

        Try
            ' This method builds its own connection from BDTools.cnString instead of going through
            ' DatabaseHelper; Fill opens and closes the connection itself, so no explicit Open is
            ' needed.
            Using conn As New MySqlConnection(BDTools.cnString)

                Using cmd As New MySqlDataAdapter(query, conn)
                    cmd.SelectCommand.Parameters.AddWithValue("@idOC", idOC)
                    ' The @idOC parameter must be added to the adapter's SelectCommand before Fill
                    ' runs, since the query text is taken from the string passed to the adapter.
                    cmd.Fill(dt)
                End Using
            End Using

        Catch ex As Exception
            ' Unlike the save methods, errors here are swallowed: they are logged, shown in the
            ' main window's status label, and the caller still receives a DataTable instead of an
            ' exception.
            EventLogHelper.LogError("Error al obtener historial de OC", ex, $"id_oc={idOC}")
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Error al obtener historial: " & ex.Message, MessageBoxEffects.MessageType.ErrorType)
        End Try

        Return dt
    End Function

    ''' <summary>
    ''' Obtiene un producto por ID
    ''' </summary>
    Public Function ObtenerProductoPorId(idProducto As Integer) As Producto
        ' Unlike ObtenerProveedorPorId, this lookup requires activo = 1, so an id of an inactive
        ' product returns Nothing.
        Dim query = "SELECT id_producto, codigo, descripcion, unidad_medida, precio_compra, iva_porcentaje, partida_presupuestal " &
            "FROM tbl_productos WHERE id_producto = @id AND activo = 1"
        Dim parameters As MySqlParameter() = {
        New MySqlParameter("@id", idProducto)
    }


        Dim dt = DatabaseHelper.ExecuteQuery(query, parameters)
        If dt.Rows.Count = 0 Then Return Nothing

        Dim row = dt.Rows(0)
        Return New Producto With {
        .IdProducto = Convert.ToInt32(row("id_producto")),
        .Codigo = row("codigo").ToString(),
        .Descripcion = row("descripcion").ToString(),
        .UnidadMedida = row("unidad_medida").ToString(),
        .PrecioCompra = If(row.IsNull("precio_compra"), 0, Convert.ToDecimal(row("precio_compra"))),
        .IVAPorcentaje = If(row.IsNull("iva_porcentaje"), 0, Convert.ToDecimal(row("iva_porcentaje"))),
        .PartidaPresupuestal = If(row.IsNull("partida_presupuestal"), String.Empty, row("partida_presupuestal").ToString())
    }
    End Function

    ''' <summary>
    ''' Obtiene una orden de compra por ID
    ''' </summary>
    Public Function ObtenerOrdenCompraPorId(idOC As Integer) As OrdenCompraH
        ' The query uses oc.*, so the set of columns depends on the table itself; that is why
        ' id_condicion_pago is checked with Columns.Contains below before being read.
        Dim query = "SELECT oc.*, p.nombre as proveedor_nombre FROM tbl_oc_ordenes_compra oc " &
                   "LEFT JOIN tbl_oc_proveedores p ON oc.id_proveedor = p.id_proveedor " &
                   "WHERE oc.id_oc = @id"
        Dim parameters As MySqlParameter() = {
        New MySqlParameter("@id", idOC)
    }

        Dim dt = DatabaseHelper.ExecuteQuery(query, parameters)
        If dt.Rows.Count = 0 Then Return Nothing

        Dim row = dt.Rows(0)
        ' NULL defaults are chosen per field: tipo_cambio falls back to 1, amounts to 0, optional
        ' ids, dates and plazo to Nothing, and text to String.Empty; numero_oc, tipo_compra,
        ' fecha_emision, id_proveedor, moneda, estado and prioridad are read without a null check.
        Dim orden As New OrdenCompraH With {
            .IdOC = Convert.ToInt32(row("id_oc")),
            .NumeroOC = row("numero_oc").ToString(),
            .TipoCompra = row("tipo_compra").ToString(),
            .FechaEmision = Convert.ToDateTime(row("fecha_emision")),
            .FechaEntregaEstimada = If(row.IsNull("fecha_entrega_estimada"), CType(Nothing, DateTime?), Convert.ToDateTime(row("fecha_entrega_estimada"))),
            .ReferenciaPI = If(row.IsNull("referencia_pi"), String.Empty, row("referencia_pi").ToString()),
            .PlazoEntregaDias = If(row.IsNull("plazo_entrega_dias"), CType(Nothing, Integer?), Convert.ToInt32(row("plazo_entrega_dias"))),
            .IdProveedor = Convert.ToInt32(row("id_proveedor")),
            .Proveedor = ObtenerProveedorPorId(Convert.ToInt32(row("id_proveedor"))),
            .IdIncoterm = If(row.IsNull("id_incoterm"), CType(Nothing, Integer?), Convert.ToInt32(row("id_incoterm"))),
    .IdCondicionPago = If(dt.Columns.Contains("id_condicion_pago") AndAlso Not row.IsNull("id_condicion_pago"), Convert.ToInt32(row("id_condicion_pago")), CType(Nothing, Integer?)),
    .Moneda = row("moneda").ToString(),
            .TipoCambio = If(row.IsNull("tipo_cambio"), 1, Convert.ToDecimal(row("tipo_cambio"))),
            .Subtotal = If(row.IsNull("subtotal"), 0, Convert.ToDecimal(row("subtotal"))),
            .IVA = If(row.IsNull("iva"), 0, Convert.ToDecimal(row("iva"))),
            .Total = If(row.IsNull("total"), 0, Convert.ToDecimal(row("total"))),
            .Estado = row("estado").ToString(),
            .Prioridad = row("prioridad").ToString(),
            .CentroCosto = If(row.IsNull("centro_costo"), String.Empty, row("centro_costo").ToString()),
            .Proyecto = If(row.IsNull("proyecto"), String.Empty, row("proyecto").ToString()),
            .Observaciones = If(row.IsNull("observaciones"), String.Empty, row("observaciones").ToString()),
            .UsuarioCreacion = If(row.IsNull("usuario_creacion"), String.Empty, row("usuario_creacion").ToString()),
            .UsuarioModificacion = If(row.IsNull("usuario_modificacion"), String.Empty, row("usuario_modificacion").ToString())
        }

        ' Obtener detalles
        orden.Detalles = ObtenerDetallesOrdenCompra(idOC)

        ' The returned order already carries its Proveedor, from a second query, and its Detalles,
        ' from a third, so no further loading is needed before editing or re-saving it.
        Return orden
    End Function

    ''' <summary>
    ''' Crea una nueva orden de compra con sus detalles
    ''' </summary>
    Public Function CrearOrdenCompra(ordenCompra As OrdenCompraH) As Integer
        ' The scope commits only when Complete is reached; any exception skips Complete, so
        ' disposing the scope at End Using aborts the ambient transaction.
        Using scope As New System.Transactions.TransactionScope()
            Try
                ' Validar que la OC tenga al menos un detalle
                If ordenCompra.Detalles Is Nothing OrElse ordenCompra.Detalles.Count = 0 Then
                    ' Orders without lines are refused before anything is written, so no header
                    ' row is created for them.
                    Throw New Exception("La orden de compra debe tener al menos un detalle.")
                End If

                ' Generar número automático si no está establecido
                If String.IsNullOrEmpty(ordenCompra.NumeroOC) Then
                    ' The number is generated only when the caller left it empty; a number
                    ' supplied by the caller is inserted as is, and VerificarNumeroOCExistente is
                    ' not called here.
                    ordenCompra.NumeroOC = CodeGenerator.GenerateOCNumber()
                End If

                ' Insertar encabezado
                Dim idOC As Integer = InsertarOrdenCompraEncabezado(ordenCompra)
                ' IdOC and a generated NumeroOC are written back onto the caller's object, and
                ' they stay there even if a later detail insert throws and the transaction is
                ' aborted.
                ordenCompra.IdOC = idOC

                ' Insertar detalles
                For Each detalle In ordenCompra.Detalles
                    ' Each line gets the new header id before its insert, since
                    ' InsertarDetalleOrden reads IdOC from the line itself.
                    detalle.IdOC = idOC
                    InsertarDetalleOrden(detalle)
                Next

                ' Complete runs only after the header and every line have been inserted without
                ' error.
                scope.Complete()
                Return idOC

            Catch ex As Exception
                EventLogHelper.LogError("Error al crear orden de compra", ex, ordenCompra?.NumeroOC)
                ' Only the message text of the original error is carried into the new exception,
                ' after the error has been logged with the order number.
                Throw New Exception($"Error al crear orden de compra: {ex.Message}")
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Actualiza una orden de compra existente con sus detalles
    ''' </summary>
    Public Function ActualizarOrdenCompra(ordenCompra As OrdenCompraH) As Boolean
        ' Lines are replaced rather than merged: the header is updated, every existing line of the
        ' order is deleted, then the current Detalles are inserted again, all in one scope so a
        ' failed insert does not leave the order without lines once the transaction aborts.
        Using scope As New System.Transactions.TransactionScope()
            Try
                ' Validar que la OC tenga al menos un detalle
                If ordenCompra.Detalles Is Nothing OrElse ordenCompra.Detalles.Count = 0 Then
                    ' Validation comes before the delete, so an update with an empty list never
                    ' removes the stored lines.
                    Throw New Exception("La orden de compra debe tener al menos un detalle.")
                End If

                ' Actualizar encabezado
                ActualizarOrdenCompraEncabezado(ordenCompra)

                ' Eliminar detalles existentes e insertar los nuevos
                EliminarDetallesOrden(ordenCompra.IdOC)

                ' Insertar detalles actualizados
                For Each detalle In ordenCompra.Detalles
                    ' Reinserted lines get new rows, because InsertarDetalleOrden does not write
                    ' id_detalle, so IdDetalle values read earlier do not survive an update.
                    detalle.IdOC = ordenCompra.IdOC
                    InsertarDetalleOrden(detalle)
                Next

                ' The function returns True or throws; it never returns False.
                scope.Complete()
                Return True

            Catch ex As Exception
                EventLogHelper.LogError("Error al actualizar orden de compra", ex, ordenCompra?.NumeroOC)
                Throw New Exception($"Error al actualizar orden de compra: {ex.Message}")
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Inserta el encabezado de una nueva orden de compra
    ''' </summary>
    Private Function InsertarOrdenCompraEncabezado(ordenCompra As OrdenCompraH) As Integer
        ' Both statements go in one command: the INSERT produces no result set, so ExecuteScalar
        ' returns the id from SELECT LAST_INSERT_ID() issued on the same connection.
        Dim query = "INSERT INTO tbl_oc_ordenes_compra (" &
           "numero_oc, tipo_compra, fecha_emision, fecha_entrega_estimada, plazo_entrega_dias, " &
           "id_proveedor, id_incoterm, id_condicion_pago, moneda, tipo_cambio, " &
           "subtotal, iva, total, estado, prioridad, centro_costo, proyecto, " &
           "observaciones, usuario_creacion, usuario_modificacion, referencia_pi) " &
           "VALUES (" &
           "@numero_oc, @tipo_compra, @fecha_emision, @fecha_entrega_estimada, @plazo_entrega_dias, " &
           "@id_proveedor, @id_incoterm, @id_condicion_pago, @moneda, @tipo_cambio, " &
           "@subtotal, @iva, @total, @estado, @prioridad, @centro_costo, @proyecto, " &
           "@observaciones, @usuario_creacion, @usuario_modificacion, @referencia_pi); " &
           "SELECT LAST_INSERT_ID();"

        ' Nullable values are sent as DBNull when they have no value; ReferenciaPI is trimmed, and
        ' whitespace-only text is stored as NULL, which ObtenerOrdenCompraPorId reads back as
        ' String.Empty.
        Dim parameters As MySqlParameter() = {
        New MySqlParameter("@numero_oc", ordenCompra.NumeroOC),
        New MySqlParameter("@tipo_compra", ordenCompra.TipoCompra),
        New MySqlParameter("@fecha_emision", ordenCompra.FechaEmision),
        New MySqlParameter("@fecha_entrega_estimada", If(ordenCompra.FechaEntregaEstimada.HasValue, CType(ordenCompra.FechaEntregaEstimada.Value, Object), DBNull.Value)),
        New MySqlParameter("@plazo_entrega_dias", If(ordenCompra.PlazoEntregaDias.HasValue, CType(ordenCompra.PlazoEntregaDias.Value, Object), DBNull.Value)),
        New MySqlParameter("@id_proveedor", ordenCompra.IdProveedor),
        New MySqlParameter("@id_incoterm", If(ordenCompra.IdIncoterm.HasValue, CType(ordenCompra.IdIncoterm.Value, Object), DBNull.Value)),
        New MySqlParameter("@id_condicion_pago", If(ordenCompra.IdCondicionPago.HasValue, CType(ordenCompra.IdCondicionPago.Value, Object), DBNull.Value)),
        New MySqlParameter("@moneda", ordenCompra.Moneda),
        New MySqlParameter("@tipo_cambio", ordenCompra.TipoCambio),
        New MySqlParameter("@subtotal", ordenCompra.Subtotal),
        New MySqlParameter("@iva", ordenCompra.IVA),
        New MySqlParameter("@total", ordenCompra.Total),
        New MySqlParameter("@estado", ordenCompra.Estado),
        New MySqlParameter("@prioridad", ordenCompra.Prioridad),
        New MySqlParameter("@centro_costo", ordenCompra.CentroCosto),
        New MySqlParameter("@proyecto", ordenCompra.Proyecto),
        New MySqlParameter("@observaciones", ordenCompra.Observaciones),
        New MySqlParameter("@usuario_creacion", ordenCompra.UsuarioCreacion),
        New MySqlParameter("@usuario_modificacion", ordenCompra.UsuarioModificacion),
        New MySqlParameter("@referencia_pi", If(String.IsNullOrWhiteSpace(ordenCompra.ReferenciaPI), DBNull.Value, ordenCompra.ReferenciaPI.Trim()))
    }

        ' The scalar comes back as a numeric object and is converted to Integer, which becomes the
        ' order's IdOC.
        Return Convert.ToInt32(DatabaseHelper.ExecuteScalar(query, parameters))
    End Function

    ''' <summary>
    ''' Actualiza el encabezado de una orden de compra existente
    ''' </summary>
    Private Sub ActualizarOrdenCompraEncabezado(ordenCompra As OrdenCompraH)
        ' numero_oc, usuario_creacion and the creation data are not in the SET list, so an update
        ' can never renumber an order or change its creator; fecha_modificacion is stamped by the
        ' server clock.
        Dim query = "UPDATE tbl_oc_ordenes_compra SET " &
               "tipo_compra = @tipo_compra, " &
               "fecha_emision = @fecha_emision, " &
               "fecha_entrega_estimada = @fecha_entrega_estimada, " &
               "plazo_entrega_dias = @plazo_entrega_dias, " &
               "id_proveedor = @id_proveedor, " &
               "id_incoterm = @id_incoterm, " &
               "id_condicion_pago = @id_condicion_pago, " &
               "referencia_pi = @referencia_pi, " &
               "moneda = @moneda, " &
               "tipo_cambio = @tipo_cambio, " &
               "subtotal = @subtotal, " &
               "iva = @iva, " &
               "total = @total, " &
               "estado = @estado, " &
               "prioridad = @prioridad, " &
               "centro_costo = @centro_costo, " &
               "proyecto = @proyecto, " &
               "observaciones = @observaciones, " &
               "usuario_modificacion = @usuario_modificacion, " &
               "fecha_modificacion = CURRENT_TIMESTAMP " &
               "WHERE id_oc = @id_oc"

        ' The same null and trim rules as the insert are used, so a round trip through create and
        ' update stores the same values.
        Dim parameters As MySqlParameter() = {
        New MySqlParameter("@tipo_compra", ordenCompra.TipoCompra),
        New MySqlParameter("@fecha_emision", ordenCompra.FechaEmision),
        New MySqlParameter("@fecha_entrega_estimada", If(ordenCompra.FechaEntregaEstimada.HasValue, CType(ordenCompra.FechaEntregaEstimada.Value, Object), DBNull.Value)),
        New MySqlParameter("@plazo_entrega_dias", If(ordenCompra.PlazoEntregaDias.HasValue, CType(ordenCompra.PlazoEntregaDias.Value, Object), DBNull.Value)),
        New MySqlParameter("@id_proveedor", ordenCompra.IdProveedor),
        New MySqlParameter("@id_incoterm", If(ordenCompra.IdIncoterm.HasValue, CType(ordenCompra.IdIncoterm.Value, Object), DBNull.Value)),
        New MySqlParameter("@id_condicion_pago", If(ordenCompra.IdCondicionPago.HasValue, CType(ordenCompra.IdCondicionPago.Value, Object), DBNull.Value)),
        New MySqlParameter("@moneda", ordenCompra.Moneda),
        New MySqlParameter("@tipo_cambio", ordenCompra.TipoCambio),
        New MySqlParameter("@subtotal", ordenCompra.Subtotal),
        New MySqlParameter("@iva", ordenCompra.IVA),
        New MySqlParameter("@total", ordenCompra.Total),
        New MySqlParameter("@estado", ordenCompra.Estado),
        New MySqlParameter("@prioridad", ordenCompra.Prioridad),
        New MySqlParameter("@centro_costo", ordenCompra.CentroCosto),
        New MySqlParameter("@proyecto", ordenCompra.Proyecto),
        New MySqlParameter("@observaciones", ordenCompra.Observaciones),
        New MySqlParameter("@usuario_modificacion", ordenCompra.UsuarioModificacion),
        New MySqlParameter("@referencia_pi", If(String.IsNullOrWhiteSpace(ordenCompra.ReferenciaPI), DBNull.Value, ordenCompra.ReferenciaPI.Trim())),
        New MySqlParameter("@id_oc", ordenCompra.IdOC)
    }

        ' The affected row count is ignored, so an IdOC that matches no row updates nothing and
        ' raises no error.
        DatabaseHelper.ExecuteNonQuery(query, parameters)
    End Sub

    ''' <summary>
    ''' Guarda una orden de compra (crear o actualizar)
    ''' </summary>
    Public Function GuardarOrdenCompra(ordenCompra As OrdenCompraH) As Integer
        ' IdOC = 0 is the marker for a new order; any other value is treated as an existing row to
        ' update.
        If ordenCompra.IdOC = 0 Then
            Return CrearOrdenCompra(ordenCompra)
        Else
            ' The returned id is the one the caller already set, since updates never change IdOC.
            ActualizarOrdenCompra(ordenCompra)
            Return ordenCompra.IdOC
        End If
    End Function

    ' Métodos privados de ayuda

    Private Function ObtenerDetallesOrdenCompra(idOC As Integer) As List(Of DetalleOrden)
        ' Reads all line rows of an order; the query has no ORDER BY, so the list order is
        ' whatever the server returns.
        Dim detalles As New List(Of DetalleOrden)
        ' SELECT * is used, so the mapping below depends on the table containing every column it
        ' reads, including cantidad_por_caja and num_cajas.
        Dim query = "SELECT * FROM tbl_oc_detalles WHERE id_oc = @id_oc"
        Dim parameters As MySqlParameter() = {
        New MySqlParameter("@id_oc", idOC)
    }

        Dim dt = DatabaseHelper.ExecuteQuery(query, parameters)
        For Each row As DataRow In dt.Rows
            ' A NULL id_producto becomes 0 here, and InsertarDetalleOrden turns 0 back into NULL,
            ' so lines without a catalog product keep NULL across a load and save.
            detalles.Add(New DetalleOrden With {
            .IdDetalle = Convert.ToInt32(row("id_detalle")),
            .IdOC = Convert.ToInt32(row("id_oc")),
            .IdProducto = If(row.IsNull("id_producto"), 0, Convert.ToInt32(row("id_producto"))),
            .CodigoProducto = If(row.IsNull("codigo_producto"), String.Empty, row("codigo_producto").ToString()),
            .Descripcion = row("descripcion").ToString(),
            .Cantidad = Convert.ToDecimal(row("cantidad")),
            .CantidadPorCaja = If(row.IsNull("cantidad_por_caja"), CType(Nothing, Decimal?), Convert.ToDecimal(row("cantidad_por_caja"))),
            .NumCajas = If(row.IsNull("num_cajas"), CType(Nothing, Decimal?), Convert.ToDecimal(row("num_cajas"))),
            .UnidadMedida = If(row.IsNull("unidad_medida"), String.Empty, row("unidad_medida").ToString()),
            .PrecioUnitario = Convert.ToDecimal(row("precio_unitario")),
            .Importe = If(row.IsNull("importe"), 0, Convert.ToDecimal(row("importe"))),
            .IVAPorcentaje = Convert.ToDecimal(row("iva_porcentaje")),
            .IVAImporte = If(row.IsNull("iva_importe"), 0, Convert.ToDecimal(row("iva_importe"))),
            .TotalLinea = If(row.IsNull("total_linea"), 0, Convert.ToDecimal(row("total_linea"))),
            .PartidaPresupuestal = If(row.IsNull("partida_presupuestal"), String.Empty, row("partida_presupuestal").ToString()),
            .CentroCostoLinea = If(row.IsNull("centro_costo_linea"), String.Empty, row("centro_costo_linea").ToString()),
            .Observaciones = If(row.IsNull("observaciones"), String.Empty, row("observaciones").ToString())
        })
        Next

        Return detalles
    End Function

    Private Sub InsertarDetalleOrden(detalle As DetalleOrden)
        ' id_detalle is not listed, so the line id comes from the database and is never taken from
        ' the DetalleOrden object.
        Dim query = "INSERT INTO tbl_oc_detalles (" &
           "id_oc, id_producto, codigo_producto, descripcion, cantidad, " &
           "unidad_medida, precio_unitario, importe, iva_porcentaje, " &
           "iva_importe, total_linea, partida_presupuestal, centro_costo_linea, " &
           "observaciones, cantidad_por_caja, num_cajas) VALUES (" &
           "@id_oc, @id_producto, @codigo_producto, @descripcion, @cantidad, " &
           "@unidad_medida, @precio_unitario, @importe, @iva_porcentaje, " &
           "@iva_importe, @total_linea, @partida_presupuestal, @centro_costo_linea, " &
           "@observaciones, @cantidad_por_caja, @num_cajas)"

        ' Calcular importe, IVA importe y total de línea
        Dim importe = detalle.Cantidad * detalle.PrecioUnitario
        ' Importe, IVA and line total are recomputed from quantity, price and IVA percentage
        ' instead of using the values on the object; e.g. 10 × 25.50 = 255.00, 16% gives 40.80,
        ' total 295.80.
        Dim ivaImporte = importe * (detalle.IVAPorcentaje / 100)
        Dim totalLinea = importe + ivaImporte


        ' id_producto is stored only when it has a value greater than 0; empty partida, cost
        ' center and observations become NULL, and box quantities become NULL when they have no
        ' value.
        Dim parameters As MySqlParameter() = {
        New MySqlParameter("@id_oc", detalle.IdOC),
        New MySqlParameter("@id_producto", If(detalle.IdProducto.HasValue AndAlso detalle.IdProducto > 0, detalle.IdProducto.Value, DBNull.Value)),
        New MySqlParameter("@codigo_producto", detalle.CodigoProducto),
        New MySqlParameter("@descripcion", detalle.Descripcion),
        New MySqlParameter("@cantidad", detalle.Cantidad),
        New MySqlParameter("@unidad_medida", detalle.UnidadMedida),
        New MySqlParameter("@precio_unitario", detalle.PrecioUnitario),
        New MySqlParameter("@importe", importe),
        New MySqlParameter("@iva_porcentaje", detalle.IVAPorcentaje),
        New MySqlParameter("@iva_importe", ivaImporte),
        New MySqlParameter("@total_linea", totalLinea),
        New MySqlParameter("@partida_presupuestal", If(String.IsNullOrEmpty(detalle.PartidaPresupuestal), DBNull.Value, detalle.PartidaPresupuestal)),
        New MySqlParameter("@centro_costo_linea", If(String.IsNullOrEmpty(detalle.CentroCostoLinea), DBNull.Value, detalle.CentroCostoLinea)),
        New MySqlParameter("@observaciones", If(String.IsNullOrEmpty(detalle.Observaciones), DBNull.Value, detalle.Observaciones)),
        New MySqlParameter("@cantidad_por_caja", If(detalle.CantidadPorCaja.HasValue, CType(detalle.CantidadPorCaja.Value, Object), DBNull.Value)),
        New MySqlParameter("@num_cajas", If(detalle.NumCajas.HasValue, CType(detalle.NumCajas.Value, Object), DBNull.Value))
    }

        ' Runs inside the caller's TransactionScope, so a failure here aborts the header insert or
        ' update together with the line inserts done so far.
        DatabaseHelper.ExecuteNonQuery(query, parameters)
    End Sub

    Private Sub EliminarDetallesOrden(idOC As Integer)
        ' Removes every line of the order; it is only called from ActualizarOrdenCompra, just
        ' before the current lines are inserted again.
        Dim query = "DELETE FROM tbl_oc_detalles WHERE id_oc = @id_oc"
        Dim parameters As MySqlParameter() = {
        New MySqlParameter("@id_oc", idOC)
    }

        DatabaseHelper.ExecuteNonQuery(query, parameters)
    End Sub

    ''' <summary>
    ''' Obtiene un listado de órdenes de compra con filtros
    ''' </summary>
    ''' <param name="filtros">Filtros de búsqueda</param>
    ''' <returns>DataTable con las órdenes de compra</returns>
    Public Function BuscarOrdenesCompra(filtros As Dictionary(Of String, Object)) As DataTable
        ' WHERE 1=1 lets each optional filter below append its own AND clause without checking
        ' whether it is the first condition.
        Dim query = "SELECT oc.id_oc, oc.numero_oc, oc.fecha_emision, p.nombre as proveedor, " &
               "oc.total, oc.estado, oc.tipo_compra " &
               "FROM tbl_oc_ordenes_compra oc " &
               "LEFT JOIN tbl_oc_proveedores p ON oc.id_proveedor = p.id_proveedor " &
               "WHERE 1=1"

        ' Aplicar filtros dinámicamente
        Dim parameters As New List(Of MySqlParameter)

        ' A filter applies only when its key is present and its value is not Nothing; unknown keys
        ' in the dictionary are ignored.
        If filtros.ContainsKey("id_proveedor") AndAlso filtros("id_proveedor") IsNot Nothing Then
            query &= " AND oc.id_proveedor = @id_proveedor"
            parameters.Add(New MySqlParameter("@id_proveedor", filtros("id_proveedor")))
        End If

        If filtros.ContainsKey("estado") AndAlso filtros("estado") IsNot Nothing Then
            query &= " AND oc.estado = @estado"
            parameters.Add(New MySqlParameter("@estado", filtros("estado")))
        End If

        ' Both date bounds are inclusive, and either can be given on its own to leave that side of
        ' the range open.
        If filtros.ContainsKey("fecha_desde") AndAlso filtros("fecha_desde") IsNot Nothing Then
            query &= " AND oc.fecha_emision >= @fecha_desde"
            parameters.Add(New MySqlParameter("@fecha_desde", filtros("fecha_desde")))
        End If

        If filtros.ContainsKey("fecha_hasta") AndAlso filtros("fecha_hasta") IsNot Nothing Then
            query &= " AND oc.fecha_emision <= @fecha_hasta"
            parameters.Add(New MySqlParameter("@fecha_hasta", filtros("fecha_hasta")))
        End If

        If filtros.ContainsKey("numero_oc") AndAlso filtros("numero_oc") IsNot Nothing Then
            query &= " AND oc.numero_oc LIKE @numero_oc"
            ' The value is concatenated into a contains pattern, e.g. "0012" becomes "%0012%", so
            ' partial order numbers match.
            parameters.Add(New MySqlParameter("@numero_oc", "%" & filtros("numero_oc") & "%"))
        End If

        ' Ordenación por fecha emisión más reciente primero
        query &= " ORDER BY oc.fecha_emision DESC"

        ' Ejecutar consulta
        Return DatabaseHelper.ExecuteQuery(query, parameters.ToArray())
    End Function

    ''' <summary>
    ''' Obtiene la lista de incoterms disponibles
    ''' </summary>
    ''' <returns>DataTable con los incoterms</returns>
    Public Function ObtenerIncoterms() As DataTable
        ' display_text is built by CONCAT in the query as codigo_incoterm, " - " and descripcion;
        ' CONCAT yields NULL if either column is NULL.
        Dim query = "SELECT id_incoterm, codigo_incoterm, descripcion, CONCAT(codigo_incoterm, ' - ', descripcion) AS display_text FROM tbl_oc_incoterms WHERE activo = 1 ORDER BY codigo_incoterm"
        Return DatabaseHelper.ExecuteQuery(query, New MySqlParameter() {})
    End Function

    ''' <summary>
    ''' Obtiene un incoterm específico por su ID
    ''' </summary>
    ''' <param name="idIncoterm">ID del incoterm</param>
    ''' <returns>DataRow con los datos del incoterm</returns>
    Public Function ObtenerIncotermPorId(idIncoterm As Integer) As DataRow
        ' Only active incoterms are returned, so an order that references an inactive incoterm
        ' gets Nothing here.
        Dim query = "SELECT id_incoterm, codigo_incoterm, descripcion , CONCAT(codigo_incoterm, ' - ', descripcion) AS display_text FROM tbl_oc_incoterms WHERE id_incoterm = @id AND activo = 1"
        Dim parameters As MySqlParameter() = {New MySqlParameter("@id", idIncoterm)}
        Dim dt = DatabaseHelper.ExecuteQuery(query, parameters)

        ' The DataRow is returned still attached to its DataTable, so the caller can read columns
        ' by name, including display_text.
        If dt.Rows.Count > 0 Then
            Return dt.Rows(0)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Verifica si ya existe un número de OC
    ''' </summary>
    ''' <param name="numeroOC">Número de OC a verificar</param>
    ''' <returns>True si ya existe, False en caso contrario</returns>
    Public Function VerificarNumeroOCExistente(numeroOC As String) As Boolean
        ' COUNT(*) always returns one row, so ExecuteScalar never yields an empty result here and
        ' the conversion gets a number.
        Dim query = "SELECT COUNT(*) FROM tbl_oc_ordenes_compra WHERE numero_oc = @numero_oc"
        Dim parameters As MySqlParameter() = {New MySqlParameter("@numero_oc", numeroOC)}
        Dim count = Convert.ToInt32(DatabaseHelper.ExecuteScalar(query, parameters))

        Return count > 0
    End Function

    ''' <summary>
    ''' Obtiene el siguiente número de OC disponible
    ''' </summary>
    ''' <returns>String con el siguiente número de OC</returns>
    Public Function ObtenerSiguienteNumeroOC() As String
        ' The same generator CrearOrdenCompra calls when NumeroOC is empty, so a number shown in
        ' advance comes from the same sequence.
        Return CodeGenerator.GenerateOCNumber()
    End Function

    ''' <summary>
    ''' Cambia el estado de una orden de compra
    ''' </summary>
    ''' <param name="idOC">ID de la orden de compra</param>
    ''' <param name="nuevoEstado">Nuevo estado a establecer</param>
    ''' <param name="usuario">Usuario que realiza el cambio</param>
    ''' <returns>True si se actualizó correctamente, False en caso contrario</returns>
    Public Function CambiarEstadoOrden(idOC As Integer, nuevoEstado As String, usuario As String) As Boolean
        ' Changes only estado, usuario_modificacion and fecha_modificacion, leaving lines and
        ' amounts untouched; any string is accepted as the new state without checking the current
        ' one.
        Using scope As New System.Transactions.TransactionScope()
            Try
                Dim query = "UPDATE tbl_oc_ordenes_compra SET estado = @estado, " &
                       "usuario_modificacion = @usuario_modificacion, " &
                       "fecha_modificacion = CURRENT_TIMESTAMP WHERE id_oc = @id_oc"
                Dim parameters As MySqlParameter() = {
                New MySqlParameter("@estado", nuevoEstado),
                New MySqlParameter("@usuario_modificacion", usuario),
                New MySqlParameter("@id_oc", idOC)
            }

                DatabaseHelper.ExecuteNonQuery(query, parameters)

                scope.Complete()
                ' True is returned whenever the UPDATE runs without error, even if no row had the
                ' given id; failures surface as exceptions, not False.
                Return True
            Catch ex As Exception
                EventLogHelper.LogError("Error al cambiar estado de orden", ex, $"id_oc={idOC}")
                ' The error is logged with the order id before the wrapping exception is thrown.
                Throw New Exception($"Error al cambiar estado de orden: {ex.Message}")
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Obtiene las recepciones de una orden de compra
    ''' </summary>
    Public Function ObtenerRecepcionesPorIdOC(idOC As Integer) As DataTable
        ' The LEFT JOIN keeps receptions that have no lines yet, and COALESCE turns their NULL sum
        ' into 0; e.g. lines of 5 and 3 units give total_recibido 8.
        Dim query = "
            SELECT
                r.id_recepcion,
                r.numero_recepcion,
                r.fecha_recepcion,
                r.tipo_recepcion,
                r.estado_recepcion,
                r.almacen_destino,
                r.usuario_recepcion,
                r.observaciones,
                COALESCE(SUM(dr.cantidad_recibida), 0) AS total_recibido
            FROM tbl_oc_recepciones r
            LEFT JOIN tbl_oc_detalles_recepcion dr ON r.id_recepcion = dr.id_recepcion
            WHERE r.id_oc = @id_oc
            GROUP BY r.id_recepcion
            ORDER BY r.fecha_recepcion DESC"

        Dim parameters As MySqlParameter() = {
            New MySqlParameter("@id_oc", idOC)
        }

        ' One row per reception, newest first by fecha_recepcion.
        Return DatabaseHelper.ExecuteQuery(query, parameters)
    End Function

End Class
