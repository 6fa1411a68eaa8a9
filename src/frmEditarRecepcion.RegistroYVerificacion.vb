Imports MySql.Data.MySqlClient

Partial Public Class frmEditarRecepcion
    Inherits System.Windows.Forms.Form

#Region "Declaraciones y construcción"

    ' Variables privadas del formulario

    ' Controles del formulario

#End Region

#Region "Métodos adicionales para completar funcionalidad"

    ''' <summary>
    ''' Obtiene los detalles de recepción para una recepción específica
    ''' </summary>
    Private Function ObtenerDetallesRecepcion(idRecepcion As Integer) As List(Of DetalleRecepcion)
        Dim detalles As New List(Of DetalleRecepcion)()

        ' The price falls back to the order line price when the receipt price is null or 0, e.g. 0
        ' on the receipt and 12.50 on the order gives 12.50; both null gives 0.
        Try
            ' Consulta para obtener los detalles de la recepción
            Dim query As String = "SELECT dr.id_detalle_recepcion, dr.id_recepcion, dr.id_detalle_oc, " &
                                "dr.cantidad_solicitada, dr.cantidad_recibida, dr.cantidad_rechazada, " &
                                "dr.lote, dr.fecha_caducidad, dr.condiciones_entrega, dr.observaciones, " &
                                "d.codigo_producto, d.descripcion, " &
                                "IFNULL(NULLIF(dr.precio_unitario,0), IFNULL(d.precio_unitario,0)) AS precio_unitario " &
                                "FROM tbl_oc_detalles_recepcion dr " &
                                "INNER JOIN tbl_oc_detalles d ON dr.id_detalle_oc = d.id_detalle " &
                                "WHERE dr.id_recepcion = @id_recepcion"

            Dim parameters() As MySqlParameter = {
                New MySqlParameter("@id_recepcion", MySqlDbType.Int32) With {.Value = idRecepcion}
            }

            ' The INNER JOIN drops receipt lines whose order line no longer exists, so they never
            ' appear in the grid.
            Dim dt As DataTable = DatabaseHelper.ExecuteQuery(query, parameters)

            For Each row As DataRow In dt.Rows
                ' Convert.ToInt32 and Convert.ToDecimal throw on DBNull, so these columns must be
                ' non-null; one bad row aborts the whole load into the catch.
                Dim detalle As New DetalleRecepcion With {
                    .IdDetalleRecepcion = Convert.ToInt32(row("id_detalle_recepcion")),
                    .IdDetalleOC = Convert.ToInt32(row("id_detalle_oc")),
                    .CodigoProducto = row("codigo_producto").ToString(),
                    .Descripcion = row("descripcion").ToString(),
                    .PrecioUnitario = Convert.ToDecimal(row("precio_unitario")),
                    .CantidadSolicitada = Convert.ToDecimal(row("cantidad_solicitada")),
                    .CantidadRecibida = Convert.ToDecimal(row("cantidad_recibida")),
                    .CantidadRechazada = Convert.ToDecimal(row("cantidad_rechazada"))
                }

                detalle.Lote = If(row.IsNull("lote"), Nothing, row("lote").ToString())
                ' Both branches are cast to Date? because a bare Nothing would be typed as Date
                ' and yield Date.MinValue instead of no date.
                detalle.FechaCaducidad = If(row.IsNull("fecha_caducidad"), CType(Nothing, Date?), CType(Convert.ToDateTime(row("fecha_caducidad")), Date?))
                ' Not null-checked: DBNull.ToString gives an empty string, so a null here becomes
                ' "" rather than Nothing.
                detalle.CondicionesEntrega = row("condiciones_entrega").ToString()
                detalle.Observaciones = If(row.IsNull("observaciones"), Nothing, row("observaciones").ToString())

                detalles.Add(detalle)
            Next
        Catch ex As Exception
            ' Registrar error
            EventLogHelper.LogError("Error al obtener detalles de recepción", ex, $"id_recepcion={idRecepcion}")

            ' Mostrar mensaje al usuario
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error al obtener detalles de recepción: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try

        ' After an error this holds only the rows added before the failure, or none, and the
        ' caller cannot tell that from a receipt with no lines.
        Return detalles
    End Function

    ''' <summary>
    ''' Maneja el clic en el botón Cancelar
    ''' </summary>
    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Try
            ' Only edit mode asks for confirmation; otherwise the form closes straight away.
            If _modoEdicion Then
                ' Si está en modo edición, preguntar si desea cancelar los cambios
                If MessageBox.Show("¿Está seguro de que desea cancelar los cambios?", "Confirmar",
                                  MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    ' A new receipt has nothing stored to reload, so it closes; an existing one is
                    ' reloaded from the database, discarding the edits.
                    If _esNuevo Then
                        ' Si es nueva, cerrar el formulario
                        Me.Close()
                    Else
                        ' Si es existente, recargar los datos
                        CargarRecepcion(_recepcion.IdRecepcion)
                    End If
                End If
            Else
                ' Si no está en modo edición, cerrar directamente
                Me.Close()
            End If
        Catch ex As Exception
            ' Registrar error
            EventLogHelper.LogError("Error al cancelar cambios de recepción", ex, $"id_recepcion={_recepcion?.IdRecepcion}")

            ' Mostrar mensaje al usuario
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error al cancelar: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' Maneja el clic en el botón Registrar Recepción (cambiar a REGISTRADA)
    ''' </summary>
    Private Sub btnRegistrarRecepcion_Click(sender As Object, e As EventArgs) Handles btnRegistrarRecepcion.Click
        Try
            If _recepcion Is Nothing Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No hay recepción seleccionada para registrar.", MessageBoxEffects.MessageType.ErrorType)
                Exit Sub
            End If

            ' Actualizar los detalles de la recepción con los valores del DataGridView antes de validar
            ActualizarDetallesDesdeDataGridView()

            ' Validar datos mínimos para registro
            If Not ValidarDatosParaRegistro() Then
                Exit Sub
            End If

            ' Confirmar registro
            If MessageBox.Show("¿Está seguro de que desea registrar esta recepción? Esta acción no se puede deshacer.",
                              "Confirmar Registro", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                ' Iniciar transacción para actualizar estados de manera consistente
                Try
                    ' The early exit on a zero total leaves the scope before Commit is reached, so
                    ' the state UPDATE below is never run.
                    Using scope As New System.Transactions.TransactionScope()
                        ' Validación adicional antes de registrar: asegurar que al menos una cantidad esté recibida
                        Dim totalRecibido = _recepcion.Detalles.Sum(Function(d) d.CantidadRecibida)
                        ' The sum covers CantidadRecibida only; rejected units do not count, and a
                        ' negative line offsets others, e.g. 5 and -5 gives 0 and is blocked, 5
                        ' and -2 gives 3 and passes.
                        If totalRecibido <= 0 Then
                            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No puede registrar una recepción sin cantidades recibidas.", MessageBoxEffects.MessageType.Warning)
                            Exit Sub
                        End If

                        ' Actualizar estado de recepción a REGISTRADA
                        Dim query As String = "UPDATE tbl_oc_recepciones SET estado_recepcion = 'REGISTRADA' WHERE id_recepcion = @id_recepcion"
                        Dim parameters() As MySqlParameter = {
                            New MySqlParameter("@id_recepcion", MySqlDbType.Int32) With {.Value = _recepcion.IdRecepcion}
                        }
                        ' Only the state changes here; unlike verification, no user or date is
                        ' recorded.
                        DatabaseHelper.ExecuteNonQuery(query, parameters)

                        ' Actualizar el objeto recepción en memoria
                        _recepcion.EstadoRecepcion = "REGISTRADA"

                        ' Actualizar estado de la OC
                        ActualizarEstadoOC()

                        ' Confirmar transacción
                        scope.Complete()
                        scope.Dispose()   ' confirma ya: lo que sigue (historial, estado OC) va fuera de la transacción

                        ' Actualizar ComboBox
                        cboEstadoRecepcion.SelectedItem = "REGISTRADA"

                        ' Mostrar mensaje de éxito
                        MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Recepción registrada correctamente.", MessageBoxEffects.MessageType.Hability)

                        ' Deshabilitar edición
                        HabilitarEdicion(False)

                        ' Recargar historial de recepciones
                        CargarHistorialRecepciones(_recepcion.IdOC)

                        ' Actualizar estado de OC
                        ActualizarEstadoOC()
                    End Using
                Catch ex As Exception
                    ' Registrar error
                    EventLogHelper.LogError("Error al registrar recepción", ex, $"id_recepcion={_recepcion?.IdRecepcion}")

                    ' Mostrar mensaje al usuario
                    MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error al registrar recepción: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
                End Try
            End If
        Catch ex As Exception
            ' Registrar error
            EventLogHelper.LogError("Error en proceso de registro de recepción", ex, $"id_recepcion={_recepcion?.IdRecepcion}")

            ' Mostrar mensaje al usuario
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error en el proceso de registro: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' Valida los datos básicos para poder registrar la recepción
    ''' </summary>
    Private Function ValidarDatosParaRegistro() As Boolean
        ' Verificar que se haya especificado el almacén destino
        If String.IsNullOrEmpty(txtAlmacenDestino.Text.Trim()) Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Debe especificar el almacén destino antes de registrar.", MessageBoxEffects.MessageType.Warning)
            Return False
        End If

        ' Verificar que exista al menos un producto recibido
        Dim totalRecibido = _recepcion.Detalles.Sum(Function(d) d.CantidadRecibida)
        ' A receipt with only rejected quantities sums to 0 here and cannot be registered.
        If totalRecibido <= 0 Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Debe haber al menos una cantidad recibida mayor a cero para registrar.", MessageBoxEffects.MessageType.Warning)
            Return False
        End If

        ' Si es recepción TOTAL, verificar que todos los productos estén completos
        If _recepcion.TipoRecepcion = "TOTAL" Then
            ' TOTAL requires zero pending on every line; the first line with pending units stops
            ' the check.
            For Each detalle In _recepcion.Detalles
                ' Obtener cantidad pendiente real desde la propiedad del detalle
                Dim cantidadPendiente As Decimal = ObtenerPropiedadDetalle(detalle, "CantidadPendiente")
                If cantidadPendiente > 0 Then
                    ' A modal box is used here, so the user must dismiss it before continuing.
                    MessageBox.Show($"Para una recepción TOTAL, todos los productos deben tener cantidades completas. El producto {detalle.CodigoProducto} tiene {cantidadPendiente} unidades pendientes.",
                                  "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
            Next
        End If

        Return True
    End Function

    ''' <summary>
    ''' Maneja el clic en el botón Verificar
    ''' </summary>
    Private Sub btnVerificarRecepcion_Click(sender As Object, e As EventArgs) Handles btnVerificarRecepcion.Click
        Try
            ' Validar que hay una recepción seleccionada
            If _recepcion Is Nothing Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No hay recepción seleccionada para verificar.", MessageBoxEffects.MessageType.ErrorType)
                Exit Sub
            End If

            ' Actualizar los detalles de la recepción con los valores del DataGridView antes de validar
            ActualizarDetallesDesdeDataGridView()

            ' Falta la factura del proveedor: el ingreso a inventario se puede hacer, pero
            ' sin número de factura no se puede registrar en el registro de compras (contabilidad /
            ' SIRE) ni generar la cuenta por pagar al proveedor. Se advierte con confirmación
            ' (opcional, no bloqueante).
            If String.IsNullOrWhiteSpace(_recepcion.NumeroFactura) Then
                ' Only a warning: No cancels the verification, Yes continues without an invoice
                ' number.
                If MessageBox.Show("Esta recepción no tiene número de factura del proveedor." & vbCrLf & vbCrLf &
                                   "Sin él, el ingreso NO se registrará en el registro de compras (contabilidad / SIRE) y no generará cuenta por pagar." & vbCrLf & vbCrLf &
                                   "¿Verificar de todas formas?",
                                   "Falta factura del proveedor", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then
                    Exit Sub
                End If
            End If

            ' Costos razonables (aviso blando): validar antes de verificar
            If Not CostoRazonable() Then Exit Sub

            ' Validar datos antes de verificación
            If Not ValidarDatosParaVerificacion() Then
                Exit Sub
            End If

            ' Confirmar verificación
            If MessageBox.Show("¿Está seguro de que desea verificar esta recepción?",
                              "Confirmar Verificación", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

                ' El estado anterior se lee fuera del try para poder revertirlo en el catch
                Dim estadoOriginal As String = _recepcion.EstadoRecepcion
                ' Both states are captured before any write so the catch can restore the in-memory
                ' values after a rollback.
                Dim estadoOcOriginal As String = _ordenCompra.Estado
                Dim estadoHistorialOriginal As String = Nothing

                ' Envolver toda la verificación (estado de recepción + OC) en UNA sola
                ' transacción: si algo falla, la verificación completa se revierte y el
                ' estado no queda inconsistente.
                Dim tx As MySqlTransaction = Nothing
                Try
                    ' One transaction covers the destination warehouse, the VERIFICADA state and
                    ' the order status, so all three commit or none do.
                    tx = DatabaseHelper.BeginTransaction()

                    ' Persistir el almacén destino si se seleccionó
                    Dim idAlmDest = LeerIdAlmacenDestino()
                    ' When LeerIdAlmacenDestino returns 0 or less, the stored warehouse is left as
                    ' it was even though the text box passed validation.
                    If idAlmDest > 0 Then
                        DatabaseHelper.ExecuteNonQuery(tx,
                            "UPDATE tbl_oc_recepciones SET id_almacen_destino = @idalm " &
                            " WHERE id_recepcion = @id_recepcion",
                            New MySqlParameter() {
                                New MySqlParameter("@idalm", MySqlDbType.Int32) With {.Value = idAlmDest},
                                New MySqlParameter("@id_recepcion", MySqlDbType.Int32) With {.Value = _recepcion.IdRecepcion}
                            })
                    End If

                    ' Actualizar estado de recepción a VERIFICADA
                    Dim query As String = "UPDATE tbl_oc_recepciones SET estado_recepcion = 'VERIFICADA', fecha_verificacion = NOW(), usuario_verificacion = @usuario WHERE id_recepcion = @id_recepcion"
                    ' The date comes from NOW(), so it is the database server's clock, not the
                    ' client's.
                    Dim parameters() As MySqlParameter = {
                        New MySqlParameter("@usuario", MySqlDbType.VarChar) With {.Value = BDTools._usuarioLogueado},
                        New MySqlParameter("@id_recepcion", MySqlDbType.Int32) With {.Value = _recepcion.IdRecepcion}
                    }
                    DatabaseHelper.ExecuteNonQuery(tx, query, parameters)

                    ' Actualizar el objeto recepción en memoria
                    _recepcion.EstadoRecepcion = "VERIFICADA"

                    ' Actualizar el estado en el historial también
                    If _historialRecepciones IsNot Nothing Then
                        ' Keep the history entry in step with the in-memory state before
                        ' ActualizarEstadoOC runs, because that method decides CERRADA from the
                        ' VERIFICADA states in this list; without it, verifying the last receipt
                        ' would leave the order at RECIBIDA_TOTAL.
                        For Each recep In _historialRecepciones
                            If recep.IdRecepcion = _recepcion.IdRecepcion Then
                                estadoHistorialOriginal = recep.EstadoRecepcion
                                recep.EstadoRecepcion = "VERIFICADA"
                                Exit For
                            End If
                        Next
                    End If

                    ' Actualizar estado de la OC (dentro de la misma transacción)
                    ActualizarEstadoOC(tx)

                    ' OK — la verificación de la recepción quedó consistente
                    DatabaseHelper.CommitTransaction(tx)
                    ' Cleared right after commit so that if a later UI step throws, the catch does
                    ' not try to roll back a committed transaction.
                    tx = Nothing

                    ' Vincular la recepción al comprobante CxP del proveedor.
                    ' Es best-effort y separado: no afecta a la verificación ya confirmada.
                    Try
                        ' Runs after the commit; a failure here is only logged and the
                        ' verification stands.
                        VincularComprobanteProveedor()
                    Catch exLink As Exception
                        EventLogHelper.LogError("Aviso: no se pudo vincular comprobante CxP", exLink,
                            $"id_recepcion={_recepcion?.IdRecepcion}")
                    End Try

                    ' Actualizar ComboBox
                    cboEstadoRecepcion.SelectedItem = "VERIFICADA"

                    ' Mostrar mensaje de éxito
                    MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Recepción verificada e inventario ingresado con landed cost.",
                        MessageBoxEffects.MessageType.Hability)

                    ' Deshabilitar edición
                    HabilitarEdicion(False)

                    ' Recargar historial de recepciones
                    CargarHistorialRecepciones(_recepcion.IdOC)
                Catch ex As Exception
                    ' Revertir toda la transacción y restaurar estados en memoria
                    Try
                        ' A failing rollback is swallowed so the original error is still logged
                        ' and shown.
                        If tx IsNot Nothing Then DatabaseHelper.RollbackTransaction(tx)
                    Catch
                    End Try
                    _recepcion.EstadoRecepcion = estadoOriginal
                    _ordenCompra.Estado = estadoOcOriginal
                    If tx IsNot Nothing AndAlso estadoHistorialOriginal IsNot Nothing Then
                        For Each recep In _historialRecepciones
                            If recep.IdRecepcion = _recepcion.IdRecepcion Then
                                recep.EstadoRecepcion = estadoHistorialOriginal
                                Exit For
                            End If
                        Next
                    End If

                    EventLogHelper.LogError("Error al verificar recepción", ex, $"id_recepcion={_recepcion?.IdRecepcion}")
                    MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error al verificar recepción (revertido): {ex.Message}",
                        MessageBoxEffects.MessageType.ErrorType)
                End Try
            End If
        Catch ex As Exception
            EventLogHelper.LogError("Error en proceso de verificación de recepción", ex, $"id_recepcion={_recepcion?.IdRecepcion}")
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error en el proceso de verificación: {ex.Message}",
                MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' Valida los datos para poder verificar la recepción
    ''' </summary>
    Private Function ValidarDatosParaVerificacion() As Boolean
        ' Verificar que un almacén destino ha sido especificado
        If String.IsNullOrEmpty(txtAlmacenDestino.Text.Trim()) Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "El almacén destino es requerido para verificar.", MessageBoxEffects.MessageType.Warning)
            Return False
        End If

        ' Verificar que no se excedan las cantidades pendientes
        For Each detalle In _recepcion.Detalles
            ' Received plus rejected must not exceed this limit, e.g. with a maximum of 10,
            ' receiving 8 and rejecting 3 gives 11 and is blocked.
            Dim maximoPermitido = ObtenerPropiedadDetalle(detalle, "MaximoPermitido")

            If (detalle.CantidadRecibida + detalle.CantidadRechazada) > maximoPermitido Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"La cantidad recibida más la rechazada excede la cantidad pendiente para el producto {detalle.CodigoProducto}.", MessageBoxEffects.MessageType.Warning)
                Return False
            End If
        Next

        ' Si es recepción TOTAL, verificar que todos los productos estén completos
        If _recepcion.TipoRecepcion = "TOTAL" Then
            For Each detalle In _recepcion.Detalles
                ' Obtener cantidad pendiente real desde la propiedad del detalle
                Dim cantidadPendiente As Decimal = ObtenerPropiedadDetalle(detalle, "CantidadPendiente")
                If cantidadPendiente > 0 Then
                    MessageBox.Show($"Para una recepción TOTAL, no debe haber cantidades pendientes para el producto {detalle.CodigoProducto}.",
                                  "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
            Next
        End If

        Return True
    End Function

    ''' <summary>
    ''' Actualiza el estado de la orden de compra según las recepciones verificadas
    ''' </summary>
    Private Sub ActualizarEstadoOC(Optional tx As MySqlTransaction = Nothing)
        ' Without tx the status UPDATE commits on its own, outside any caller transaction.
        Try
            ' Se usan los datos del historial de recepciones para calcular correctamente

            ' Calcular totales de todas las recepciones
            Dim totalCantidadRecibida As Decimal = 0
            Dim totalCantidadRechazada As Decimal = 0
            ' The requested total is summed across all order lines, so the comparison is
            ' aggregate, not per product: 12 of 10 received on one line and 8 of 10 on another
            ' gives 20 of 20 and counts as total.
            Dim totalCantidadSolicitada As Decimal = _ordenCompra.Detalles.Sum(Function(d) d.Cantidad)

            ' Sumar las cantidades de todas las recepciones
            For Each recepcion In _historialRecepciones
                ' Solo incluir recepciones válidas (no rechazadas)
                If recepcion.EstadoRecepcion <> "RECHAZADA" Then
                    ' Every receipt that is not RECHAZADA is counted, including ones only
                    ' REGISTRADA, so RECIBIDA_TOTAL can be reached before any verification.
                    For Each detalle In recepcion.Detalles
                        totalCantidadRecibida += detalle.CantidadRecibida
                        totalCantidadRechazada += detalle.CantidadRechazada
                    Next
                End If
            Next

            ' Determinar el estado en el que quedara la orden de compra
            Dim estadoOC As String = _ordenCompra.Estado

            ' No cambiar estado si la OC está cancelada o cerrada
            If estadoOC = "CANCELADA" OrElse estadoOC = "CERRADA" Then
                ' CANCELADA and CERRADA are final; nothing is written and the totals above are
                ' discarded.
                Exit Sub
            End If

            ' Rejected units count as processed, so an order can reach the total branch without
            ' all goods accepted, e.g. 100 requested, 90 received and 10 rejected gives 100.
            Dim totalProcesado As Decimal = totalCantidadRecibida + totalCantidadRechazada

            ' Caso 1: Se han recibido y rechazado todas las cantidades (en total o en parciales)
            If totalProcesado >= totalCantidadSolicitada Then
                ' Si todas las recepciones válidas están verificadas, cerrar la orden;
                ' en caso contrario queda como recibida en su totalidad.
                Dim todasVerificadas = True, hayRecepcionesValidas = False
                ' CERRADA needs every non-rejected receipt to be VERIFICADA or CONTABILIZADA; the
                ' loop stops at the first one that is not.
                For Each recepcion In _historialRecepciones
                    If recepcion.EstadoRecepcion <> "RECHAZADA" Then
                        hayRecepcionesValidas = True
                        If recepcion.EstadoRecepcion <> "VERIFICADA" AndAlso recepcion.EstadoRecepcion <> "CONTABILIZADA" Then
                            todasVerificadas = False
                            Exit For
                        End If
                    End If
                Next

                ' With no valid receipts the order never closes here, e.g. an order with no lines
                ' sums to 0 requested, enters this branch and becomes RECIBIDA_TOTAL.
                If hayRecepcionesValidas AndAlso todasVerificadas Then
                    estadoOC = "CERRADA"
                Else
                    estadoOC = "RECIBIDA_TOTAL"
                End If

                ' Caso 2: Se han recibido parcialmente las cantidades
            ElseIf totalProcesado > 0 Then
                estadoOC = "RECIBIDA_PARCIAL"

                ' Caso 3: No se ha recibido ninguna cantidad
            Else
                ' Verificar si se ha recibido alguna cantidad solo para determinar el estado
                ' (Podría ser EJECUTADA o AUTORIZADA dependiendo del estado inicial)
                If totalCantidadRecibida > 0 Then
                    estadoOC = "RECIBIDA_PARCIAL"
                End If
            End If

            ' Actualizar estado de OC solo si ha cambiado
            If estadoOC <> _ordenCompra.Estado Then
                Dim queryOC As String = "UPDATE tbl_oc_ordenes_compra SET estado = @estado WHERE id_oc = @id_oc"
                Dim parametersOC() As MySqlParameter = {
                    New MySqlParameter("@estado", MySqlDbType.VarChar) With {.Value = estadoOC},
                    New MySqlParameter("@id_oc", MySqlDbType.Int32) With {.Value = _ordenCompra.IdOC}
                }
                ' Escribir sobre la transacción del llamador si la hay (p.ej. verificación)
                If tx IsNot Nothing Then
                    ' With tx the write joins the caller's transaction and is undone by its
                    ' rollback.
                    DatabaseHelper.ExecuteNonQuery(tx, queryOC, parametersOC)
                Else
                    DatabaseHelper.ExecuteNonQuery(queryOC, parametersOC)
                End If

                ' Actualizar el objeto orden compra
                _ordenCompra.Estado = estadoOC

                ' Actualizar txtEstadoOC
                txtEstadoOC.Text = estadoOC

                Debug.WriteLine($"Estado OC actualizado: {estadoOC} (Recibido: {totalCantidadRecibida}, Rechazado: {totalCantidadRechazada}, Solicitado: {totalCantidadSolicitada})")
            End If

        Catch ex As Exception
            EventLogHelper.LogError("Error al actualizar estado de OC desde recepción", ex, _ordenCompra?.NumeroOC)
            ' Rethrown wrapped so the caller's catch rolls back its transaction; the original
            ' exception stays as InnerException.
            Throw New Exception($"Error al actualizar estado de OC: {ex.Message}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Maneja la edición de celda en el DataGridView
    ''' </summary>
    Private Sub dgvDetallesRecepcion_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles dgvDetallesRecepcion.CellEndEdit
        Try
            ' Verificar que la fila y columna son válidas
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then
                ' Header cells report index -1 and map to no receipt line.
                Exit Sub
            End If

            ' Obtener el nombre de la columna
            Dim nombreColumna As String = dgvDetallesRecepcion.Columns(e.ColumnIndex).Name

            ' Actualizar el detalle correspondiente dependiendo de la columna editada
            If nombreColumna = "colCantidadRecibida" OrElse _
               nombreColumna = "colCantidadRechazada" OrElse _
               nombreColumna = "colLote" OrElse _
               nombreColumna = "colFechaCaducidad" OrElse _
               nombreColumna = "colCondiciones" OrElse _
               nombreColumna = "colObservaciones" Then

                ' Actualizar el detalle en la colección
                ActualizarDetalleDesdeFila(e.RowIndex)

                ' Recalcular totales
                ActualizarTotales()
                ' Repintar los saldos tras la edicion
                PintarColumnasDeSaldo()
            End If
        Catch ex As Exception
            ' Registrar error
            EventLogHelper.LogError("Error al procesar edición de celda", ex, $"id_recepcion={_recepcion?.IdRecepcion}")

            ' Mostrar mensaje al usuario
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error al procesar edición de celda: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

#End Region

End Class
