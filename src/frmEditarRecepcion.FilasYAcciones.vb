' Edits the lines of a reception and runs the form's action buttons. Each grid cell is copied into
' the entry of _recepcion.Detalles at the same index, capped against that detail's
' MaximoPermitido. The running totals are then rebuilt into the window title, so grid order and
' Detalles order must stay identical. Switching the type to TOTAL fills each detail from the
' CantidadPendiente that ActualizarDetalleDesdeFila stored earlier. Buttons generate and open the
' PDF, cancel the reception in the database and refresh the purchase order state, while the
' warehouse helpers resolve the destination id that EjecutarEntradaInventario writes before
' calling the inventory procedure.
#Region "frmEditarRecepcion"
Imports System.Data
Imports System.Drawing.Drawing2D
Imports MySql.Data.MySqlClient
Imports System.Linq
Imports System.IO

Partial Public Class frmEditarRecepcion
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies every editable cell of one grid row into the matching detail, clamping quantities so
    ''' received and received plus rejected never pass MaximoPermitido, then recomputes the detail's
    ''' pending quantity.
    ''' </summary>
    Private Sub ActualizarDetalleDesdeFila(rowIndex As Integer)
        Try
            ' The same index addresses both Detalles and the grid rows, so an index outside
            ' Detalles is ignored rather than reading a grid row with no detail behind it.
            If rowIndex < 0 OrElse rowIndex >= _recepcion.Detalles.Count Then Return

            Dim detalle = _recepcion.Detalles(rowIndex)
            Dim row = dgvDetallesRecepcion.Rows(rowIndex)

            ' Cantidad recibida
            If row.Cells("colCantidadRecibida").Value IsNot Nothing AndAlso Not IsDBNull(row.Cells("colCantidadRecibida").Value) Then
                Dim cantRecibida = Convert.ToDecimal(row.Cells("colCantidadRecibida").Value)

                ' Validar que no exceda el máximo permitido
                Dim maximoPermitido = ObtenerPropiedadDetalle(detalle, "MaximoPermitido")

                ' Example: with MaximoPermitido 10 and 12 typed, the warning shows and both the
                ' cell and the detail become 10.
                If cantRecibida > maximoPermitido Then
                    MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, $"No puede recibir más de {maximoPermitido} unidades para este producto.", MessageBoxEffects.MessageType.Warning)
                    ' The cell is overwritten too, so the grid shows the clamped value instead of
                    ' what was typed.
                    row.Cells("colCantidadRecibida").Value = maximoPermitido
                    detalle.CantidadRecibida = maximoPermitido
                Else
                    detalle.CantidadRecibida = cantRecibida
                End If
            Else
                ' An empty or DBNull cell counts as zero received.
                detalle.CantidadRecibida = 0
            End If

            ' Cantidad rechazada
            If row.Cells("colCantidadRechazada").Value IsNot Nothing AndAlso Not IsDBNull(row.Cells("colCantidadRechazada").Value) Then
                Dim cantRechazada = Convert.ToDecimal(row.Cells("colCantidadRechazada").Value)

                ' Validar que la suma de recibida más rechazada no exceda el máximo permitido
                Dim maximoPermitido = ObtenerPropiedadDetalle(detalle, "MaximoPermitido")

                ' This check uses detail.CantidadRecibida, which was set just above, so the
                ' received block must run first. Example: maximum 10, received 7, rejected 5 gives
                ' 12 > 10, so rejected is set to 10 - 7 = 3.
                If detalle.CantidadRecibida + cantRechazada > maximoPermitido Then
                    Dim nuevoMaximo = maximoPermitido - detalle.CantidadRecibida
                    MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, $"La suma de recibido y rechazado no puede exceder {maximoPermitido}. Máximo rechazado permitido: {nuevoMaximo}", MessageBoxEffects.MessageType.Warning)
                    row.Cells("colCantidadRechazada").Value = nuevoMaximo
                    detalle.CantidadRechazada = nuevoMaximo
                Else
                    detalle.CantidadRechazada = cantRechazada
                End If
            Else
                detalle.CantidadRechazada = 0
            End If

            ' Lote
            If row.Cells("colLote").Value IsNot Nothing AndAlso Not IsDBNull(row.Cells("colLote").Value) Then
                ' Lot text is stored as typed; an empty or DBNull cell clears it to Nothing.
                detalle.Lote = row.Cells("colLote").Value.ToString()
            Else
                detalle.Lote = Nothing
            End If

            ' Fecha de caducidad
            If row.Cells("colFechaCaducidad").Value IsNot Nothing AndAlso Not IsDBNull(row.Cells("colFechaCaducidad").Value) Then
                ' Convert.ToDateTime throws FormatException for unparsable text, which is handled
                ' by the FormatException branch below.
                detalle.FechaCaducidad = Convert.ToDateTime(row.Cells("colFechaCaducidad").Value)
            Else
                detalle.FechaCaducidad = Nothing
            End If

            ' Condiciones de entrega
            If row.Cells("colCondiciones").Value IsNot Nothing Then
                ' With no Else here, a Nothing cell leaves the previous CondicionesEntrega
                ' untouched, unlike Observaciones below, which is cleared.
                detalle.CondicionesEntrega = row.Cells("colCondiciones").Value.ToString()
            End If

            ' Observaciones
            If row.Cells("colObservaciones").Value IsNot Nothing Then
                detalle.Observaciones = row.Cells("colObservaciones").Value.ToString()
            Else
                detalle.Observaciones = Nothing
            End If

            ' Actualizar propiedades adicionales para el seguimiento visual
            ' Primero recuperamos las propiedades previas (estas no cambiarán)
            Dim cantidadPreviaRecibida = ObtenerPropiedadDetalle(detalle, "CantidadPreviaRecibida")
            ' Pending is requested minus previous and current quantities. Example: requested 100,
            ' previously received 40 and rejected 10, now received 30 and rejected 5 gives 15. The
            ' value is stored on the detail and later read by CompletarPendientesParaTotal.
            Dim cantidadPreviaRechazada = ObtenerPropiedadDetalle(detalle, "CantidadPreviaRechazada")

            ' Recalcular pendiente basado en lo solicitado menos lo que ya está en las recepciones
            Dim cantidadPendiente = detalle.CantidadSolicitada - cantidadPreviaRecibida - cantidadPreviaRechazada -
                               detalle.CantidadRecibida - detalle.CantidadRechazada

            ' Añadir las propiedades adicionales al detalle
            AñadirPropiedadesAdicionalesDetalle(detalle, cantidadPreviaRecibida, cantidadPreviaRechazada, cantidadPendiente)

        Catch ex As FormatException
            ' Fields assigned before the failing conversion keep their new values; only the rest
            ' of the row is skipped.
            EventLogHelper.LogError("Error de formato en detalle de recepción", ex, $"id_recepcion={_recepcion?.IdRecepcion}")
            MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, "Por favor ingrese un valor válido.", MessageBoxEffects.MessageType.ErrorType)
        Catch ex As Exception
            EventLogHelper.LogError("Error al actualizar detalle de recepción", ex, $"id_recepcion={_recepcion?.IdRecepcion}")
            MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, $"Error al actualizar detalle: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' Stricter check used separately from ActualizarDetalleDesdeFila: instead of clamping each
    ''' value, it resets both quantities to zero when their sum is over the maximum, and it does not
    ''' touch lot, dates, notes or pending.
    ''' </summary>
    Private Sub ValidarCantidades(rowIndex As Integer)
        Try
            If rowIndex < 0 OrElse rowIndex >= _recepcion.Detalles.Count Then Return

            Dim detalle = _recepcion.Detalles(rowIndex)
            Dim row = dgvDetallesRecepcion.Rows(rowIndex)

            ' Empty cells count as zero, so a row with only one quantity filled is checked against
            ' that value alone.
            Dim cantidadRecibida As Decimal = 0
            Dim cantidadRechazada As Decimal = 0

            If row.Cells("colCantidadRecibida").Value IsNot Nothing AndAlso Not IsDBNull(row.Cells("colCantidadRecibida").Value) Then
                cantidadRecibida = Convert.ToDecimal(row.Cells("colCantidadRecibida").Value)
            End If

            If row.Cells("colCantidadRechazada").Value IsNot Nothing AndAlso Not IsDBNull(row.Cells("colCantidadRechazada").Value) Then
                cantidadRechazada = Convert.ToDecimal(row.Cells("colCantidadRechazada").Value)
            End If

            ' Validar que lo recibido más lo rechazado no exceda el máximo permitido
            Dim maximoPermitido = ObtenerPropiedadDetalle(detalle, "MaximoPermitido")

            ' Example: maximum 10, received 6 and rejected 5 gives 11 > 10, so both cells and both
            ' detail fields become 0.
            If cantidadRecibida + cantidadRechazada > maximoPermitido Then
                MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, $"La cantidad recibida más la rechazada no puede exceder la cantidad pendiente.", MessageBoxEffects.MessageType.Warning)

                ' Restablecer a 0 ambos valores
                row.Cells("colCantidadRecibida").Value = 0
                row.Cells("colCantidadRechazada").Value = 0
                detalle.CantidadRecibida = 0
                detalle.CantidadRechazada = 0
            Else
                ' Actualizar valores en el detalle
                detalle.CantidadRecibida = cantidadRecibida
                detalle.CantidadRechazada = cantidadRechazada
            End If

        Catch ex As FormatException
            EventLogHelper.LogError("Error de formato al validar cantidades", ex, $"id_recepcion={_recepcion?.IdRecepcion}")
            MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, "Por favor ingrese un valor numérico válido.", MessageBoxEffects.MessageType.ErrorType)
        Catch ex As Exception
            EventLogHelper.LogError("Error al validar cantidades", ex, $"id_recepcion={_recepcion?.IdRecepcion}")
            MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, $"Error al validar cantidades: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the window title from all details: current quantities come from the detail fields,
    ''' previous ones from the stored extra properties. It runs after edits, on load and after a
    ''' type change.
    ''' </summary>
    Private Sub ActualizarTotales()
        Try
            If _recepcion IsNot Nothing AndAlso _recepcion.Detalles IsNot Nothing Then
                ' Sumar todas las cantidades recibidas y rechazadas actuales (en edición)
                Dim totalRecibido As Decimal = _recepcion.Detalles.Sum(Function(d) d.CantidadRecibida)
                Dim totalRechazado As Decimal = _recepcion.Detalles.Sum(Function(d) d.CantidadRechazada)
                ' These three sums cover every detail, including rows whose quantities are still
                ' zero.
                Dim totalSolicitado As Decimal = _recepcion.Detalles.Sum(Function(d) d.CantidadSolicitada)

                ' Calcular totales previos (de recepciones anteriores)
                Dim totalPreviamenteRecibido As Decimal = 0
                ' Previous totals come from the values stored on each detail, not from the
                ' database.
                Dim totalPreviamenteRechazado As Decimal = 0

                ' Extraer cantidades previas de las propiedades adicionales de cada detalle
                For Each detalle In _recepcion.Detalles
                    ' These are accumulated detail by detail because they live in stored
                    ' properties rather than typed fields, so LINQ Sum is not used here.
                    totalPreviamenteRecibido += ObtenerPropiedadDetalle(detalle, "CantidadPreviaRecibida")
                    totalPreviamenteRechazado += ObtenerPropiedadDetalle(detalle, "CantidadPreviaRechazada")
                Next

                ' Total pendiente por recibir (considerando ambos lotes previos y actual)
                Dim totalPendiente As Decimal = totalSolicitado - totalPreviamenteRecibido -
                                                totalPreviamenteRechazado - totalRecibido - totalRechazado

                ' Calcular porcentajes de la recepción actual y acumulada
                Dim porcentajeRecepcionAcumulado As Decimal = If(totalSolicitado > 0,
                               ((totalPreviamenteRecibido + totalRecibido) / totalSolicitado) * 100, 0)

                ' Both percentages are 0 when nothing was requested, avoiding a division by zero.
                ' Example: requested 200, previously received 50, now 30 gives 40.0% accumulated
                ' and 15.0% for this reception.
                Dim porcentajeRecepcionActual As Decimal = If(totalSolicitado > 0,
                                    (totalRecibido / totalSolicitado) * 100, 0)

                ' Mostrar información detallada, incluyendo el total de la recepción actual
                Me.Text = $"Editar Recepción - Esta recepción: {totalRecibido:N2} ({porcentajeRecepcionActual:N1}%) | " &
                          $"Total recibido: {totalPreviamenteRecibido + totalRecibido:N2} ({porcentajeRecepcionAcumulado:N1}%) | " &
                          $"Pendiente: {totalPendiente:N2}"
            End If
        Catch ex As Exception
            ' Failures here only affect the title text, so they are logged and written to the
            ' debug output without interrupting the user.
            EventLogHelper.LogError("Error al actualizar totales de recepción", ex, $"id_recepcion={_recepcion?.IdRecepcion}")
            ' No mostramos error al usuario porque es una función visual
            Debug.WriteLine($"Error al actualizar totales: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Handles values the grid cannot convert or commit for a cell.
    ''' </summary>
    Private Sub dgvDetallesRecepcion_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgvDetallesRecepcion.DataError
        ' Capturar errores de validación
        MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, $"Error en el dato ingresado: {e.Exception.Message}", MessageBoxEffects.MessageType.ErrorType)
        ' Cancelling the failed operation keeps the invalid value out of the bound data after the
        ' message is shown.
        e.Cancel = True
    End Sub

    Private Sub cboEstadoRecepcion_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboEstadoRecepcion.SelectedIndexChanged
        Try
            If _recepcion IsNot Nothing AndAlso cboEstadoRecepcion.SelectedItem IsNot Nothing Then
                ' The selected item's text becomes the state string. Comparisons elsewhere, such
                ' as "VERIFICADA" and "RECHAZADA", are exact string matches.
                _recepcion.EstadoRecepcion = cboEstadoRecepcion.SelectedItem.ToString()
            End If
        Catch ex As Exception
            EventLogHelper.LogError("Error al cambiar estado de recepción", ex, $"id_recepcion={_recepcion?.IdRecepcion}")
            Debug.WriteLine($"Error al cambiar estado: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Order matters here: quantities are filled first for TOTAL, then the totals and the balance
    ''' columns are redrawn from the updated details.
    ''' </summary>
    Private Sub cboTipoRecepcion_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboTipoRecepcion.SelectedIndexChanged
        Try
            If _recepcion IsNot Nothing AndAlso cboTipoRecepcion.SelectedItem IsNot Nothing Then
                ' The automatic fill below only happens for exactly "TOTAL" and only while
                ' _modoEdicion is set; other types leave the quantities as they are.
                _recepcion.TipoRecepcion = cboTipoRecepcion.SelectedItem.ToString()

                ' Si cambia a tipo TOTAL y estamos en modo edición
                If _recepcion.TipoRecepcion = "TOTAL" AndAlso _modoEdicion Then
                    ' Actualizar los valores de cantidad recibida al pendiente total
                    CompletarPendientesParaTotal()
                End If

                ' Actualizar los totales para reflejar cualquier cambio
                ActualizarTotales()

                ' Actualizar visualización de columnas según el nuevo tipo
                PintarColumnasDeSaldo()
            End If
        Catch ex As Exception
            EventLogHelper.LogError("Error al cambiar tipo de recepción", ex, $"id_recepcion={_recepcion?.IdRecepcion}")
            Debug.WriteLine($"Error al cambiar tipo: {ex.Message}")
        End Try
    End Sub

    ' Método para completar todas las cantidades pendientes cuando se selecciona tipo TOTAL
    Private Sub CompletarPendientesParaTotal()
        ' Details with zero or negative stored pending are skipped, so calling this twice adds
        ' nothing the second time once pending was stored as 0.
        Try
            ' Recorrer los detalles y actualizar las cantidades recibidas para todo lo pendiente
            For Each detalle As DetalleRecepcion In _recepcion.Detalles
                ' This uses the CantidadPendiente stored on the detail earlier, not a fresh
                ' calculation. Received is only ever raised by it, never lowered, and rejected is
                ' left as it is.
                Dim cantidadPendiente = ObtenerPropiedadDetalle(detalle, "CantidadPendiente")

                ' Si hay pendiente, completarlo como recibido
                If cantidadPendiente > 0 Then
                    ' Example: received 30 with stored pending 15 becomes 45.
                    detalle.CantidadRecibida = detalle.CantidadRecibida + cantidadPendiente

                    ' Actualizar propiedades adicionales para el seguimiento visual
                    ' Primero recuperamos las propiedades previas (estas no cambiarán)
                    Dim cantidadPreviaRecibida = ObtenerPropiedadDetalle(detalle, "CantidadPreviaRecibida")
                    Dim cantidadPreviaRechazada = ObtenerPropiedadDetalle(detalle, "CantidadPreviaRechazada")

                    ' Como estamos completando todo lo pendiente, la cantidad pendiente es siempre 0
                    AñadirPropiedadesAdicionalesDetalle(detalle, cantidadPreviaRecibida, cantidadPreviaRechazada, 0)
                End If
            Next

            ' Refrescar la tabla para mostrar los nuevos valores
            dgvDetallesRecepcion.Refresh()

            ' Actualizar los totales
            ActualizarTotales()

        Catch ex As Exception
            EventLogHelper.LogError("Error al completar pendientes para recepción TOTAL", ex, $"id_recepcion={_recepcion?.IdRecepcion}")
            Debug.WriteLine($"Error al completar pendientes: {ex.Message}")
        End Try
    End Sub

    ' Botón para el reporte de la recepción
    Private Sub btnImprimir_Click(sender As Object, e As EventArgs) Handles btnImprimir.Click
        Try
            ' An IdRecepcion of 0 is treated as nothing to print, since the PDF is built from the
            ' id alone.
            If _recepcion Is Nothing OrElse _recepcion.IdRecepcion = 0 Then
                MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, "No hay recepción para imprimir.", MessageBoxEffects.MessageType.Warning)
                Return
            End If

            ' A blank configured path falls back to the user's temporary folder.
            Dim rutaDestino As String = If(String.IsNullOrWhiteSpace(Declaraciones.Ruta),
                                               IO.Path.GetTempPath(),
                                               Declaraciones.Ruta)

            ' The configured folder is created when missing so the PDF writer has a place to save.
            If Not IO.Directory.Exists(rutaDestino) Then
                IO.Directory.CreateDirectory(rutaDestino)
            End If

            Dim archivoGenerado As String = Nothing
            ' The generator returns the full path of the written file, which is checked below
            ' before opening.
            archivoGenerado = PdfRecepcionDoc.PdfRecepcion(_recepcion.IdRecepcion, rutaDestino)

            ' Verificar si el archivo se generó correctamente
            If String.IsNullOrEmpty(archivoGenerado) OrElse Not IO.File.Exists(archivoGenerado) Then
                ' Both an empty return and a path that does not exist on disk are treated as a
                ' failed generation.
                MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, "No se pudo generar el PDF de la recepción.", MessageBoxEffects.MessageType.ErrorType)
                Return
            End If

            ' Abrir el PDF con la aplicación predeterminada
            Process.Start(New ProcessStartInfo With {
            .FileName = archivoGenerado,
            .UseShellExecute = True
        })

            ' El mensaje confirma que se generó el acta.
            MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje,
                                                   $"Acta de recepción generada: {IO.Path.GetFileName(archivoGenerado)}",
                                                   MessageBoxEffects.MessageType.Hability)

        Catch ex As Exception
            EventLogHelper.LogError("Error al preparar impresión de recepción", ex, $"id_recepcion={_recepcion?.IdRecepcion}")
            MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, $"Error al preparar la impresión: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' Load only refreshes the title and adds the flow button when loading succeeded; otherwise
    ''' closing is scheduled.
    ''' </summary>
    Private Sub frmEditarRecepcion_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If _motivoCargaFallida.Length > 0 Then
            ' BeginInvoke posts the close so it runs after Load returns, instead of closing the
            ' form while it is still loading.
            Me.BeginInvoke(New MethodInvoker(AddressOf CerrarSiLaCargaFallo))
            Return
        End If

        ActualizarTotales()
        AgregarBotonFlujo()
    End Sub

    ''' <summary>
    ''' Adds a toolbar button at runtime that opens the document flow view for the loaded purchase
    ''' order.
    ''' </summary>
    Private Sub AgregarBotonFlujo()
        Try
            Dim btnFlujo As New ToolStripButton("🔗 Ver &flujo OC") With {
                .DisplayStyle = ToolStripItemDisplayStyle.Text,
                .AutoSize = True
            }
            AddHandler btnFlujo.Click, Sub(s, e)
                                           Try
                                               ' _ordenCompra is read at click time, not when the
                                               ' button is created, so a purchase order loaded
                                               ' later is still used.
                                               Dim idOC As Integer = If(_ordenCompra IsNot Nothing, _ordenCompra.IdOC, 0)
                                               ' Without a loaded purchase order the click does
                                               ' nothing and shows no message.
                                               If idOC <= 0 Then Return
                                               Dim frm As New frmFlujoDocumento("OC", 0, idOC)
                                               frm.Show()
                                           Catch ex As Exception
                                               EventLogHelper.LogError("VerFlujoOC desde recepción", ex, Nothing)
                                           End Try
                                       End Sub
            ' Failures while building the button are only logged; the form still opens without it.
            ToolStrip.Items.Add(btnFlujo)
        Catch ex As Exception
            EventLogHelper.LogError("AgregarBotonFlujo", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Marks the reception as RECHAZADA in tbl_oc_recepciones after confirmation, then locks
    ''' editing and refreshes the history and purchase order state.
    ''' </summary>
    Private Sub btnCancelarrecepcion_Click(sender As Object, e As EventArgs) Handles btnCancelarRecepcion.Click
        ' Comprobar si hay una recepcion seleccionada
        Try
            If _recepcion Is Nothing Then
                MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, "No hay recepción seleccionada para cancelar.", MessageBoxEffects.MessageType.ErrorType)
                Return
            End If

            ' Verificar que la recepción esté en un estado que permita la cancelación
            If _recepcion.EstadoRecepcion = "VERIFICADA" Then
                ' A verified reception cannot be cancelled; any other state, including RECHAZADA,
                ' passes this check.
                MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, "No se puede cancelar una recepción ya verificada.", MessageBoxEffects.MessageType.Warning)
                Return
            End If

            ' Confirmar la cancelación con el usuario
            Dim confirmacion As DialogResult = MessageBox.Show("¿Está seguro de que desea cancelar esta recepción? Esta acción no se puede deshacer.",
                                                   "Confirmar Cancelación",
                                                   MessageBoxButtons.YesNo,
                                                   MessageBoxIcon.Question)

            ' Any answer other than Yes leaves the reception untouched.
            If confirmacion = DialogResult.Yes Then
                ' Cambiar el estado a RECHAZADA (equivalente a cancelada)
                Try
                    ' Usar transacción para garantizar la integridad
                    Using scope As New System.Transactions.TransactionScope()
                        ' Actualizar el estado en la base de datos
                        Dim sql As String = "UPDATE tbl_oc_recepciones SET estado_recepcion = 'RECHAZADA' WHERE id_recepcion = @id_recepcion"
                        ' The id is sent as a typed Int32 parameter instead of being concatenated
                        ' into the SQL text.
                        Dim parameters As MySqlParameter() = {
                        New MySqlParameter("@id_recepcion", MySqlDbType.Int32) With {.Value = _recepcion.IdRecepcion}
                    }

                        ' Ejecutar la actualización
                        DatabaseHelper.ExecuteNonQuery(sql, parameters)

                        ' Actualizar el objeto en memoria
                        _recepcion.EstadoRecepcion = "RECHAZADA"

                        ' Actualizar la interfaz de usuario
                        cboEstadoRecepcion.SelectedItem = "RECHAZADA"

                        ' Confirmar la transacción
                        scope.Complete()
                        scope.Dispose()   ' confirma ya: lo que sigue (historial, estado OC) va fuera de la transacción

                        ' Everything after the commit works with the state already set in memory,
                        ' so the history reload sees the reception as RECHAZADA.
                        MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, "Recepción cancelada correctamente.", MessageBoxEffects.MessageType.Hability)

                        ' Deshabilitar controles de edición
                        HabilitarEdicion(False)

                        ' Recargar historial y actualizar estado de OC
                        CargarHistorialRecepciones(_recepcion.IdOC)
                        ' A failure in the reload or state update is caught by the inner handler,
                        ' even though the cancellation was already committed.
                        ActualizarEstadoOC(Nothing)
                    End Using
                Catch ex As Exception
                    EventLogHelper.LogError("Error al cancelar recepción", ex, $"id_recepcion={_recepcion?.IdRecepcion}")
                    MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, $"Error al cancelar recepción: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
                End Try
            End If
        Catch ex As Exception
            EventLogHelper.LogError("Error en proceso de cancelación de recepción", ex, $"id_recepcion={_recepcion?.IdRecepcion}")
            MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, $"Error en el proceso de cancelación: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' Manual refresh of the purchase order state; it requires _ordenCompra, while cancellation
    ''' refreshes through _recepcion.IdOC.
    ''' </summary>
    Private Sub btnActualizarEstadoOC_Click(sender As Object, e As EventArgs) Handles btnActualizarEstadoOC.Click
        Try
            If _ordenCompra Is Nothing Then
                MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, "No hay orden de compra cargada.", MessageBoxEffects.MessageType.ErrorType)
                Return
            End If

            ' Actualizar estado de la OC
            CargarHistorialRecepciones(_ordenCompra.IdOC)
            ' The history is reloaded first so the state update works from current receptions.
            ActualizarEstadoOC(Nothing)

            ' The success message is shown only if both calls above returned without throwing.
            MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, "Estado de la orden de compra actualizado correctamente.", MessageBoxEffects.MessageType.Hability)
        Catch ex As Exception
            EventLogHelper.LogError("Error al actualizar estado de OC (botón)", ex, _ordenCompra?.NumeroOC)
            MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, $"Error al actualizar estado de OC: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' Sets up autocomplete on the destination warehouse box from tbl_almacenes, showing
    ''' Descripcion, reading id and Descripcion, limited to rows with Estado=1 sorted by
    ''' description.
    ''' </summary>
    Private Sub ConfigurarAutoCompleteAlmacen()
        Try
            If txtAlmacenDestino Is Nothing Then Return
            AutoCompleteModule.ConfigurarAutoComplete(
                txtAlmacenDestino,
                Nothing,
                "tbl_almacenes",
                "Descripcion",
                New String() {"id", "Descripcion"},
                Nothing,
                Nothing,
                "Estado=1 ORDER BY Descripcion",
                1,
                False,
                True
            )
        Catch ex As Exception
            ' A failure is only logged; the box keeps working as plain text.
            EventLogHelper.LogError("ConfigurarAutoCompleteAlmacen", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the stored destination warehouse in the box without raising its change logic,
    ''' resolving the stored value to an id when possible.
    ''' </summary>
    Private Sub CargarAlmacenDestinoSilencioso()
        Try
            If txtAlmacenDestino Is Nothing Then Return
            ' _recepcion.AlmacenDestino guarda el id (compat.) o la descripción (flujo normal).
            Dim cur As String = If(_recepcion IsNot Nothing, (If(_recepcion.AlmacenDestino, "")), "").Trim()
            ' An empty or missing stored value clears the box and passes no id.
            If cur.Length = 0 Then
                AutoCompleteModule.EstablecerTextoSilencioso(txtAlmacenDestino, "", Nothing)
                Return
            End If
            ' The stored value may be either an id or a description, so both are tried: id
            ' compared as text, description trimmed and case-insensitive. Example: "3" matches id
            ' 3, and "bodega central" matches "Bodega Central".
            Dim dt As DataTable = DatabaseHelper.ExecuteQuery(
                               "SELECT id, Descripcion FROM tbl_almacenes " &
                               " WHERE CAST(id AS CHAR) = @v OR UPPER(TRIM(Descripcion)) = UPPER(@v) LIMIT 1",
                               New MySqlParameter() {New MySqlParameter("@v", cur)})
            ' With LIMIT 1, only the first match is used when both an id and a description match.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                AutoCompleteModule.EstablecerTextoSilencioso(txtAlmacenDestino, dt.Rows(0)("Descripcion").ToString(),
                                          dt.Rows(0)("id").ToString())
            Else
                ' With no match, the raw text is kept but no id is passed, so LeerIdAlmacenDestino
                ' will return 0 until a warehouse is chosen.
                AutoCompleteModule.EstablecerTextoSilencioso(txtAlmacenDestino, cur, Nothing)
            End If
        Catch ex As Exception
            EventLogHelper.LogError("CargarAlmacenDestinoSilencioso", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' id_almacen_destino actual leído del Tag del TextBox.
    ''' </summary>
    Private Function LeerIdAlmacenDestino() As Integer
        ' A missing box or empty Tag means no warehouse is chosen, returned as 0.
        If txtAlmacenDestino Is Nothing OrElse txtAlmacenDestino.Tag Is Nothing Then Return 0
        Dim id As Integer = 0
        ' TryParse leaves id as 0 for text that is not a whole number. Example: "12" gives 12,
        ' "abc" gives 0.
        Integer.TryParse(txtAlmacenDestino.Tag.ToString(), id)
        Return id
    End Function

    ''' <summary>
    ''' Guarda el almacén destino elegido en la recepción (campo id_almacen_destino)
    ''' y llama al SP de entrada de inventario. Devuelve el valor de salida @v del SP.
    ''' </summary>
    Private Function EjecutarEntradaInventario(idRecepcion As Integer) As Integer
        ' Unlike the other methods in this form, this one throws instead of showing a message, so
        ' the caller must handle the missing warehouse case.
        Dim idAlm As Integer = LeerIdAlmacenDestino()
        If idAlm <= 0 Then
            Throw New Exception("Debe seleccionar un almacén destino (id válido) antes de verificar la recepción.")
        End If

        ' The warehouse id is saved on the reception before the procedure runs.
        Dim sqlUpd As String = "UPDATE tbl_oc_recepciones SET id_almacen_destino = @ida WHERE id_recepcion = @idr"
        DatabaseHelper.ExecuteNonQuery(sqlUpd, New MySqlParameter() {
            New MySqlParameter("@ida", MySqlDbType.Int32) With {.Value = idAlm},
            New MySqlParameter("@idr", MySqlDbType.Int32) With {.Value = idRecepcion}})

        ' Ejecutar el SP y leer su variable de salida.
        Dim sp As String =
            "CALL sp_inventario_entrada_recepcion(@id, @v)"
        ' Only @id is sent as a parameter; @v is a MySQL user variable that the procedure fills as
        ' its output.
        DatabaseHelper.ExecuteNonQuery(sp, New MySqlParameter() {
            New MySqlParameter("@id", MySqlDbType.Int32) With {.Value = idRecepcion}})
        ' MySQL user variables belong to the session, so this read only sees the procedure's @v
        ' when both calls run on the same connection.
        Dim scalar As Object = DatabaseHelper.ExecuteScalar("SELECT @v", Nothing)
        ' A missing or NULL output is returned as 0.
        Return If(scalar Is Nothing OrElse IsDBNull(scalar), 0, Convert.ToInt32(scalar))
    End Function

End Class

#End Region
