' Saves and loads a goods reception tied to a purchase order for this edit form. GuardarRecepcion
' drives a save: it copies the form controls into the shared _recepcion object, then either
' inserts the header with its lines or updates the header and replaces its lines, all inside one
' TransactionScope, and then refreshes the form. The exchange rate is resolved while mapping,
' based on the order currency, and one parameter builder serves both insert and update. _esNuevo
' selects the insert path and is cleared after a successful insert. Helper failures are logged and
' rethrown wrapped, so the outer catch reports them in the status label.
Imports MySql.Data.MySqlClient
Imports System.Text

Partial Public Class frmEditarRecepcion
    Inherits System.Windows.Forms.Form

#Region "Funciones para guardar cambios"
    ''' <summary>
    ''' Se guarda los datos de la recepcion en la BD
    ''' Se hace de manera directa (grabar al dar en el botón guardar)
    ''' No hay necesidad de guardar al salir
    ''' </summary>
    Private Sub GuardarRecepcion()
        Try
            ' Every database write below runs inside this scope; if any step throws before
            ' Complete, leaving the Using block without Complete rolls back the work enlisted in
            ' it, and the catch reports the error.
            Using scope As New System.Transactions.TransactionScope
                ' Mapear datos del formulario al objeto Recepcion
                MapearDatosFormulario()

                ' Guardar recepción
                If _esNuevo Then
                    ' The insert also sets IdRecepcion and clears _esNuevo, so a second save on
                    ' the same form takes the update path.
                    InsertarRecepcion()
                Else
                    ActualizarRecepcion()
                End If

                ' Actualizar estado de la OC si es necesario
                If _recepcion.EstadoRecepcion = "REGISTRADA" OrElse _recepcion.EstadoRecepcion = "VERIFICADA" Then
                    ' Only these two states trigger the order-status refresh; a reception saved in
                    ' any other state leaves the order untouched.
                    ActualizarEstadoOC(Nothing)
                End If

                ' Complete must come after both the header and line writes, so an exception in any
                ' of them skips it.
                scope.Complete()
                scope.Dispose()   ' confirma ya: lo que sigue (historial, estado OC) va fuera de la transacción

                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Recepción guardada correctamente.", MessageBoxEffects.MessageType.Hability)

                ' Actualizar cabecera y deshabilitar edición
                HabilitarEdicion(False)

                ' Actualizar historial de recepciones
                CargarHistorialRecepciones(_recepcion.IdOC)
            End Using
        Catch ex As Exception
            ' The null-conditional keeps the log call from failing when _recepcion was never set.
            EventLogHelper.LogError("Error al guardar recepción", ex, $"id_recepcion={_recepcion?.IdRecepcion}")
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error al guardar recepción: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' Mapea los datos del formulario al objeto Recepcion
    ''' </summary>
    Private Sub MapearDatosFormulario()
        Try
            ' Turns a missing reception into an error that names the cause, instead of failing at
            ' the first property assignment.
            If _recepcion Is Nothing Then
                Throw New NullReferenceException("La recepción no está inicializada.")
            End If

            With _recepcion
                .FechaRecepcion = dtpFechaRecepcion.Value
                ' Combo values are copied only when something is selected, so an empty selection
                ' keeps the value already in the object.
                If cboTipoRecepcion.SelectedItem IsNot Nothing Then
                    .TipoRecepcion = cboTipoRecepcion.SelectedItem.ToString()
                End If
                If cboEstadoRecepcion.SelectedItem IsNot Nothing Then
                    .EstadoRecepcion = cboEstadoRecepcion.SelectedItem.ToString()
                End If
                .AlmacenDestino = txtAlmacenDestino.Text.Trim()
                ' Whitespace-only input is stored as Nothing: "  " trims to empty and becomes
                ' Nothing, which the parameter builder then sends as NULL.
                .NumeroFactura = If(String.IsNullOrEmpty(txtNumeroFactura.Text.Trim()), Nothing, txtNumeroFactura.Text.Trim())
                .Observaciones = If(String.IsNullOrEmpty(txtObservaciones.Text.Trim()), Nothing, txtObservaciones.Text.Trim())
                ' Si no hay factura, no hay fecha de factura → limpiar el campo.
                If Not String.IsNullOrEmpty(.NumeroFactura) Then
                    ' Example: with invoice "F001-23" the picker's date is kept and the exchange
                    ' rate is looked up for that date; with a blank invoice FechaFactura is
                    ' Nothing and the lookup falls back to the reception date.
                    .FechaFactura = dtpFechaFactura.Value
                Else
                    .FechaFactura = Nothing
                End If
                ' TC por fecha del documento
                .TipoCambio = ResolverTipoCambio(If(.FechaFactura, dtpFechaRecepcion.Value))
                ' The order link, user and creation time are set only for a new reception; an
                ' existing one keeps the values it was loaded with.
                If _esNuevo Then
                    If _ordenCompra IsNot Nothing Then
                        .IdOC = _ordenCompra.IdOC
                    End If
                    .UsuarioRecepcion = BDTools._usuarioLogueado
                    .FechaCreacion = DateTime.Now
                End If
            End With
        Catch ex As Exception
            EventLogHelper.LogError("Error al mapear datos de recepción", ex, $"id_recepcion={_recepcion?.IdRecepcion}")
            ' Wrapped and rethrown so GuardarRecepcion stops before any write and the transaction
            ' is not completed.
            Throw New Exception($"Error al mapear datos del formulario: {ex.Message}", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Inserta una nueva recepción
    ''' </summary>
    Private Sub InsertarRecepcion()
        Try
            Dim query As String = "INSERT INTO tbl_oc_recepciones " &
                                  "(id_oc, numero_recepcion, fecha_recepcion, tipo_recepcion, estado_recepcion, " &
                                  "observaciones, usuario_recepcion, almacen_destino, numero_factura, fecha_factura, " &
                                  "tipo_cambio, fecha_creacion) " &
                                  "VALUES (@id_oc, @numero_recepcion, @fecha_recepcion, @tipo_recepcion, " &
                                  "@estado_recepcion, @observaciones, @usuario_recepcion, @almacen_destino, " &
                                  "@numero_factura, @fecha_factura, @tipo_cambio, @fecha_creacion); " &
                                  "SELECT LAST_INSERT_ID();"

            Dim parameters() As MySqlParameter = ObtenerParametrosRecepcion()
            Dim idRecepcion As Integer = Convert.ToInt32(DatabaseHelper.ExecuteScalar(query, parameters))

            _recepcion.IdRecepcion = idRecepcion
            _recepcion.FechaCreacion = DateTime.Now

            ' The new id is shown on the form at once.
            txtIdRecepcion.Text = idRecepcion.ToString()

            ' Insertar detalles
            For Each detalle As DetalleRecepcion In _recepcion.Detalles
                ' Lines with nothing received and nothing rejected are not stored: received 0 and
                ' rejected 0 is skipped, while received 0 and rejected 2 is kept.
                If detalle.CantidadRecibida > 0 Or detalle.CantidadRechazada > 0 Then
                    InsertarDetalleRecepcion(detalle, idRecepcion)
                End If
            Next

            ' Cleared only after the header and all lines succeed; if a line fails, the exception
            ' skips this and the form stays in insert mode.
            _esNuevo = False

        Catch ex As Exception
            EventLogHelper.LogError("Error al insertar recepción", ex, _recepcion?.NumeroRecepcion)
            Throw New Exception($"Error al insertar recepción: {ex.Message}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Actualiza una recepción existente
    ''' </summary>
    Private Sub ActualizarRecepcion()
        Try
            ' The order link, number, user and creation date are not in the SET list, so they keep
            ' their stored values even though the shared parameter builder supplies them.
            Dim query As String = "UPDATE tbl_oc_recepciones SET " &
                                  "fecha_recepcion = @fecha_recepcion, " &
                                  "tipo_recepcion = @tipo_recepcion, " &
                                  "estado_recepcion = @estado_recepcion, " &
                                  "observaciones = @observaciones, " &
                                  "almacen_destino = @almacen_destino, " &
                                  "numero_factura = @numero_factura, " &
                                  "fecha_factura = @fecha_factura, " &
                                  "tipo_cambio = @tipo_cambio " &
                                  "WHERE id_recepcion = @id_recepcion"

            Dim parameters As List(Of MySqlParameter) = ObtenerParametrosRecepcion().ToList()
            ' The key is appended to the shared header parameters because only the update needs
            ' it.
            parameters.Add(New MySqlParameter("@id_recepcion", MySqlDbType.Int32) With {.Value = _recepcion.IdRecepcion})
            DatabaseHelper.ExecuteNonQuery(query, parameters.ToArray())

            ' Eliminar detalles antiguos e insertar los nuevos
            EliminarDetallesRecepcion(_recepcion.IdRecepcion)

            ' Lines are replaced as a whole: the delete above removes every stored line, then the
            ' same filter as the insert path writes back only lines with a received or rejected
            ' quantity, so clearing both quantities on a line removes it.
            For Each detalle As DetalleRecepcion In _recepcion.Detalles
                If detalle.CantidadRecibida > 0 Or detalle.CantidadRechazada > 0 Then
                    InsertarDetalleRecepcion(detalle, _recepcion.IdRecepcion)
                End If
            Next

        Catch ex As Exception
            EventLogHelper.LogError("Error al actualizar recepción", ex, _recepcion?.NumeroRecepcion)
            Throw New Exception($"Error al actualizar recepción: {ex.Message}", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Compares each received article's purchase price, converted with the reception's exchange
    ''' rate, against its current average cost in the destination warehouse, and asks for
    ''' confirmation when any relative deviation exceeds DESVIO_COSTO_AVISO. Returns True when there
    ''' is no data, nothing is out of range, or an error occurs; otherwise it returns whether the
    ''' user answered Yes.
    ''' </summary>
    Private Function CostoRazonable() As Boolean
        Try
            If _recepcion Is Nothing Then Return True
            ' A missing or non-positive rate is treated as 1, so prices are taken as already being
            ' in PEN.
            Dim tc As Decimal = If(_recepcion.TipoCambio.HasValue AndAlso _recepcion.TipoCambio.Value > 0, _recepcion.TipoCambio.Value, 1D)

            ' Una línea por artículo con precio firme: precio compra en PEN vs costo promedio actual.
            Dim dt As DataTable = DatabaseHelper.ExecuteQuery(
            "SELECT COALESCE(d.id_producto, d.codigo_producto) AS articulo, " &
            "       LEFT(d.descripcion,40) AS descripcion, " &
            "       IFNULL(NULLIF(dr.precio_unitario,0), IFNULL(d.precio_unitario,0)) AS precio, " &
            "       IFNULL(s.c_Promedio,0) AS promedio " &
            "  FROM tbl_oc_detalles_recepcion dr " &
            "  JOIN tbl_oc_detalles d ON d.id_detalle = dr.id_detalle_oc " &
            "  LEFT JOIN tbl_stock s ON s.id_articulo = COALESCE(d.id_producto, d.codigo_producto) " &
            "        AND s.id_almacen = @alm AND IFNULL(s.c_Promedio,0) > 0 " &
            " WHERE dr.id_recepcion = @rec AND dr.cantidad_recibida > 0 " &
            " GROUP BY articulo, descripcion, precio",
            New MySqlParameter("@rec", _recepcion.IdRecepcion),
            New MySqlParameter("@alm", CInt(Val(txtAlmacenDestino.Tag))))
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return True

            Dim detalles As New StringBuilder
            For Each row As DataRow In dt.Rows
                Dim cPromedio As Decimal = Convert.ToDecimal(row("promedio"))
                ' Articles without a positive average (no stock row matched the join filter) have
                ' nothing to compare against and are skipped.
                If cPromedio <= 0 Then Continue For
                Dim precioPEN As Decimal = Convert.ToDecimal(row("precio")) * tc
                If precioPEN <= 0 Then Continue For
                ' Relative deviation from the average. Example: price 10 at rate 3.8 gives 38.00;
                ' with an average of 30.00 the deviation is 8/30 ≈ 0.267, listed as +27 % if above
                ' the threshold; price 6 gives 22.80 and -0.24, listed as -24 %.
                Dim dif As Decimal = (precioPEN - cPromedio) / cPromedio
                If Math.Abs(dif) > DESVIO_COSTO_AVISO Then
                    detalles.AppendLine($"  · {row("descripcion")}: entra a {precioPEN:N2} y su promedio es {cPromedio:N2} " &
                                         $"({If(dif > 0, "+", "")}{dif * 100:N0} %)")
                End If
            Next

            If detalles.Length = 0 Then Return True
            ' Button2 (No) is the default, so pressing Enter cancels.
            Return MessageBox.Show(Me, "El costo de estos artículos se aparta mucho del que ya tienen:" & vbCrLf & vbCrLf & detalles.ToString() & vbCrLf &
                                        "Suele significar que el precio de la orden está en otra moneda que la declarada, o que el tipo de cambio no corresponde." & vbCrLf & vbCrLf &
                                        "Verificar moverá el almacén con estos costos y afectará el promedio del artículo." & vbCrLf & vbCrLf &
                                        "¿Continuar?", "Revise el costo antes de verificar",
                                   MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = DialogResult.Yes
        Catch ex As Exception
            EventLogHelper.LogError("frmeditarRecepcion.CostoRazonable", ex, Nothing)
            ' A failure in the check does not block the user: it is treated as passed.
            Return True
        End Try
    End Function
#End Region

#Region "Funciones adicionales TC - Recepcion"
    ''' <summary>
    ''' Returns the exchange rate to freeze on the reception, or Nothing when the order is in PEN or
    ''' has no currency, when no rate exists for the date, or on error; the parameter builder stores
    ''' Nothing as NULL.
    ''' </summary>
    Private Function ResolverTipoCambio(fecha As DateTime) As Decimal?
        Try
            ' A missing order or a missing currency counts as PEN.
            Dim monedaOC As String = If(_ordenCompra Is Nothing, "PEN", If(_ordenCompra.Moneda, "PEN"))
            If monedaOC.Trim.ToUpperInvariant() = "PEN" Then
                Return Nothing
            End If
            ' Looks up the dollar rate for the given date; the result's Hay, EsArrastre,
            ' Descripcion and Venta drive the branches below.
            Dim r = TipoCambioService.Obtener(fecha, TipoCambioService.MONEDA_DOLAR, True)

            If Not r.Hay Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                            $"No hay tipo de cambio para el {fecha:dd/MM/yyyy}. Regístrelo en Finanzas › Tipo de cambio.",
                            MessageBoxEffects.MessageType.Warning)
                Return Nothing
            End If

            ' When the result is flagged EsArrastre, the rate is still used, but the user is shown
            ' its Descripcion as a warning.
            If r.EsArrastre Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                            $"Se usará el tipo de cambio {r.Descripcion}",
                            MessageBoxEffects.MessageType.Warning)
            End If
            Return r.Venta           ' en recepción congelamos el TC de venta
        Catch ex As Exception
            EventLogHelper.LogError("frmeditarRecepcion.ResolverTipoCambio", ex, fecha.ToString("yyyy-MM-dd"))

            ' Returning Nothing lets the save continue without a rate instead of aborting it.
            Return Nothing
        End Try
    End Function
#End Region

#Region "Funciones para insertar y actualizar la Recepcion en la base de datos"
    ''' <summary>
    ''' Obtiene los parámetros para insertar/actualizar una recepción
    ''' </summary>
    Private Function ObtenerParametrosRecepcion() As MySqlParameter()
        Try
            If _recepcion Is Nothing Then
                Throw New NullReferenceException("La recepción no está inicializada.")
            End If

            ' Optional text and dates become DBNull when empty, and tipo_cambio is stored only
            ' when positive, so zero or Nothing becomes NULL. CType to Object gives both branches
            ' of If a common type with DBNull.Value. fecha_creacion is the current time for a new
            ' reception and the loaded value otherwise.
            Return {
        New MySqlParameter("@id_oc", MySqlDbType.Int32) With {.Value = _recepcion.IdOC},
        New MySqlParameter("@numero_recepcion", MySqlDbType.VarChar) With {.Value = _recepcion.NumeroRecepcion},
        New MySqlParameter("@fecha_recepcion", MySqlDbType.DateTime) With {.Value = _recepcion.FechaRecepcion},
        New MySqlParameter("@tipo_recepcion", MySqlDbType.VarChar) With {.Value = _recepcion.TipoRecepcion},
        New MySqlParameter("@estado_recepcion", MySqlDbType.VarChar) With {.Value = _recepcion.EstadoRecepcion},
        New MySqlParameter("@observaciones", MySqlDbType.VarChar) With {.Value = If(Not String.IsNullOrEmpty(_recepcion.Observaciones), _recepcion.Observaciones, DBNull.Value)},
        New MySqlParameter("@usuario_recepcion", MySqlDbType.VarChar) With {.Value = _recepcion.UsuarioRecepcion},
        New MySqlParameter("@almacen_destino", MySqlDbType.VarChar) With {.Value = If(Not String.IsNullOrEmpty(_recepcion.AlmacenDestino), _recepcion.AlmacenDestino, DBNull.Value)},
        New MySqlParameter("@numero_factura", MySqlDbType.VarChar) With {.Value = If(Not String.IsNullOrEmpty(_recepcion.NumeroFactura), _recepcion.NumeroFactura, DBNull.Value)},
        New MySqlParameter("@fecha_factura", MySqlDbType.DateTime) With {.Value = If(_recepcion.FechaFactura.HasValue, _recepcion.FechaFactura.Value, DBNull.Value)},
        New MySqlParameter("@tipo_cambio", MySqlDbType.Decimal) With {.Value = If((_recepcion.TipoCambio.HasValue AndAlso _recepcion.TipoCambio.Value > 0), CType(_recepcion.TipoCambio.Value, Object), DBNull.Value)},
        New MySqlParameter("@fecha_creacion", MySqlDbType.DateTime) With {.Value = If(_esNuevo, DateTime.Now, _recepcion.FechaCreacion)}
    }
        Catch ex As Exception
            EventLogHelper.LogError("Error al obtener parámetros de recepción", ex, _recepcion?.NumeroRecepcion)
            Throw New Exception($"Error al obtener parámetros: {ex.Message}", ex)
        End Try
    End Function

    ''' <summary>
    ''' Inserta un detalle de recepción
    ''' </summary>
    ''' <param name="detalle">El detalle a insertar.</param>
    ''' <param name="idRecepcion">El ID de la recepción.</param>
    Private Sub InsertarDetalleRecepcion(detalle As DetalleRecepcion, idRecepcion As Integer)
        Try
            Dim query As String = "INSERT INTO tbl_oc_detalles_recepcion (id_recepcion, id_detalle_oc, cantidad_solicitada, cantidad_recibida, cantidad_rechazada, precio_unitario, lote, fecha_caducidad, condiciones_entrega, observaciones) VALUES (@id_recepcion, @id_detalle_oc, @cantidad_solicitada, @cantidad_recibida, @cantidad_rechazada, @precio_unitario, @lote, @fecha_caducidad, @condiciones_entrega, @observaciones)"

            ' A price of zero or less is stored as NULL; CostoRazonable's query then falls back to
            ' the order line's price through NULLIF and IFNULL.
            Dim precioSql As Object = If(detalle.PrecioUnitario > 0D, CType(detalle.PrecioUnitario, Object), DBNull.Value)

            Dim parameters() As MySqlParameter = {
                New MySqlParameter("@id_recepcion", MySqlDbType.Int32) With {.Value = idRecepcion},
                New MySqlParameter("@id_detalle_oc", MySqlDbType.Int32) With {.Value = detalle.IdDetalleOC},
                New MySqlParameter("@precio_unitario", MySqlDbType.Decimal) With {.Value = precioSql},
                New MySqlParameter("@cantidad_solicitada", MySqlDbType.Decimal) With {.Value = detalle.CantidadSolicitada},
                New MySqlParameter("@cantidad_recibida", MySqlDbType.Decimal) With {.Value = detalle.CantidadRecibida},
                New MySqlParameter("@cantidad_rechazada", MySqlDbType.Decimal) With {.Value = detalle.CantidadRechazada},
                New MySqlParameter("@lote", MySqlDbType.VarChar) With {.Value = If(Not String.IsNullOrEmpty(detalle.Lote), detalle.Lote, DBNull.Value)},
                New MySqlParameter("@fecha_caducidad", MySqlDbType.DateTime) With {.Value = If(detalle.FechaCaducidad.HasValue, detalle.FechaCaducidad.Value, DBNull.Value)},
                New MySqlParameter("@condiciones_entrega", MySqlDbType.VarChar) With {.Value = detalle.CondicionesEntrega},
                New MySqlParameter("@observaciones", MySqlDbType.VarChar) With {.Value = If(Not String.IsNullOrEmpty(detalle.Observaciones), detalle.Observaciones, DBNull.Value)}
            }

            DatabaseHelper.ExecuteNonQuery(query, parameters)

        Catch ex As Exception
            EventLogHelper.LogError("Error al insertar detalle de recepción", ex, $"id_recepcion={idRecepcion}")
            Throw New Exception($"Error al insertar detalle de recepción: {ex.Message}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Elimina los detalles de una recepción
    ''' </summary>
    ''' <param name="idRecepcion">El ID de la recepción.</param>
    Private Sub EliminarDetallesRecepcion(idRecepcion As Integer)
        Try
            ' Removes every line of the reception; ActualizarRecepcion calls it before writing the
            ' current lines back.
            Dim query As String = "DELETE FROM tbl_oc_detalles_recepcion WHERE id_recepcion = @id_recepcion"

            Dim parameters() As MySqlParameter = {
                New MySqlParameter("@id_recepcion", MySqlDbType.Int32) With {.Value = idRecepcion}
            }
            DatabaseHelper.ExecuteNonQuery(query, parameters)
        Catch ex As Exception
            EventLogHelper.LogError("Error al eliminar detalles de recepción", ex, $"id_recepcion={idRecepcion}")
            Throw New Exception($"Error al eliminar detalles de recepción: {ex.Message}", ex)
        End Try
    End Sub
#End Region

#Region "Funciones para obtener datos de Recepcion para la edición"
    ''' <summary>
    ''' Obtiene una recepción por ID
    ''' </summary>
    ''' <param name="idRecepcion">El ID de la recepción.</param>
    ''' <returns>La recepción encontrada o Nothing.</returns>
    Private Function ObtenerRecepcionPorId(idRecepcion As Integer) As Recepcion
        Try
            Dim query As String = "SELECT * FROM tbl_oc_recepciones WHERE id_recepcion = @id_recepcion"
            Dim parameters() As MySqlParameter = {
            New MySqlParameter("@id_recepcion", MySqlDbType.Int32) With {.Value = idRecepcion}
        }

            Dim dt As DataTable = DatabaseHelper.ExecuteQuery(query, parameters)

            ' An unknown id yields Nothing, the same result as a read error below.
            If dt.Rows.Count = 0 Then
                Return Nothing
            End If

            Dim row As DataRow = dt.Rows(0)
            Dim recepcion As New Recepcion With {
            .IdRecepcion = Convert.ToInt32(row("id_recepcion")),
            .IdOC = Convert.ToInt32(row("id_oc")),
            .NumeroRecepcion = row("numero_recepcion").ToString(),
            .FechaRecepcion = Convert.ToDateTime(row("fecha_recepcion")),
            .TipoRecepcion = row("tipo_recepcion").ToString(),
            .EstadoRecepcion = row("estado_recepcion").ToString()
        }
            recepcion.Observaciones = If(row.IsNull("observaciones"), Nothing, row("observaciones").ToString())
            recepcion.UsuarioRecepcion = row("usuario_recepcion").ToString()
            recepcion.AlmacenDestino = If(row.IsNull("almacen_destino"), Nothing, row("almacen_destino").ToString())
            recepcion.NumeroFactura = If(row.IsNull("numero_factura"), Nothing, row("numero_factura").ToString())
            ' CType(Nothing, Date?) gives the If operator a nullable result type; without it
            ' Nothing would become Date.MinValue instead of an empty value.
            recepcion.FechaFactura = If(row.IsNull("fecha_factura"), CType(Nothing, Date?), Convert.ToDateTime(row("fecha_factura")))
            ' Cargar fechas de creación y verificación
            recepcion.FechaCreacion = Convert.ToDateTime(row("fecha_creacion"))
            recepcion.FechaVerificacion = If(row.IsNull("fecha_verificacion"), CType(Nothing, Date?), Convert.ToDateTime(row("fecha_verificacion")))
            recepcion.UsuarioVerificacion = If(row.IsNull("usuario_verificacion"), Nothing, row("usuario_verificacion").ToString())
            ' Cargar detalles
            recepcion.Detalles = ObtenerDetallesRecepcion(idRecepcion)
            Return recepcion

        Catch ex As Exception
            EventLogHelper.LogError("Error al obtener recepción", ex, $"id_recepcion={idRecepcion}")
            ' Errors are shown in the status label and swallowed here instead of being rethrown.
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error al obtener recepción: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
            Return Nothing
        End Try
    End Function
#End Region

End Class
