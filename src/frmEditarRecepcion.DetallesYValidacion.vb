' Builds and validates the line-item grid of a goods-receipt editing form. CargarDetallesRecepcion
' first adds up what earlier non-rejected receipts already received and rejected for each order
' line. It then ensures the extra price and balance columns exist, binds _recepcion.Detalles to
' dgvDetallesRecepcion and colours the balance cells. Grid rows are matched to Detalles by
' position, so row i is treated as Detalles(i) throughout. On save, the grid is read back into the
' details with clamping against each line's MaximoPermitido, and ValidarDatos checks header
' fields, quantities, dates and TOTAL receipts before GuardarRecepcion runs.
Imports Qios.DevSuite.Components
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing

Partial Public Class frmEditarRecepcion
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Garantiza que exista la columna "Precio Unit." (colPrecioUnit) en el
    ''' DataGridView. Si no existe, se añade en tiempo de ejecución.
    ''' </summary>
    Private Sub AsegurarColumnaPrecioUnit()
        ' The name check makes repeated calls harmless, so this can run on every reload without
        ' duplicating the column.
        If dgvDetallesRecepcion.Columns.Contains("colPrecioUnit") Then Return

        Try
            ' DataPropertyName ties the column to PrecioUnitario on each detail; this only takes
            ' effect because the column exists before the DataSource is assigned with
            ' AutoGenerateColumns off, which is the order CargarDetallesRecepcion uses.
            Dim colPrecio As New DataGridViewTextBoxColumn() With {
                .Name = "colPrecioUnit",
                .HeaderText = "Precio Unit.",
                .DataPropertyName = "PrecioUnitario",
                .ReadOnly = False,
                .ToolTipText = "Costo real de esta recepción. Si se deja en 0 se usa el precio de la orden.",
                .Visible = True,
                .Width = 95,
                .MinimumWidth = 80,
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.NotSet,
                .DefaultCellStyle = New DataGridViewCellStyle() With {
                    .Format = "N4",
                    .Alignment = DataGridViewContentAlignment.MiddleRight
                }
            }

            ' Colocarla justo después de la columna Descripción si existe
            Dim indiceInsercion As Integer = If(dgvDetallesRecepcion.Columns.Contains("colDescripcion"),
                                                dgvDetallesRecepcion.Columns("colDescripcion").Index + 1,
                                                4)
            ' Columns.Insert throws when the index is past Count; clamping turns, for example, the
            ' fallback 4 on a grid of 3 columns into 3, which appends the column at the end.
            If indiceInsercion > dgvDetallesRecepcion.Columns.Count Then indiceInsercion = dgvDetallesRecepcion.Columns.Count
            dgvDetallesRecepcion.Columns.Insert(indiceInsercion, colPrecio)
        Catch ex As Exception
            ' The recovery path appends a reduced column (read-only, with no format or tooltip)
            ' only if the first attempt did not already add it, and any error from that second
            ' attempt is swallowed.
            EventLogHelper.LogError("AsegurarColumnaPrecioUnit", ex, Nothing)
            ' Fallback: intentar añadirla al final
            Try
                If Not dgvDetallesRecepcion.Columns.Contains("colPrecioUnit") Then
                    Dim colPrecio As New DataGridViewTextBoxColumn() With {
                        .Name = "colPrecioUnit",
                        .HeaderText = "Precio Unit.",
                        .DataPropertyName = "PrecioUnitario",
                        .ReadOnly = True,
                        .Width = 95
                    }
                    dgvDetallesRecepcion.Columns.Add(colPrecio)
                End If
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Garantiza que existan las columnas de saldo por fila: "Ya Recibido" y
    ''' "Saldo" (la cantidad que falta por recibir). El saldo se calcula sobre
    ''' la CANTIDAD SOLICITADA de la orden, descontando lo ya contabilizado por
    ''' recepciones anteriores (recibido + rechazado) y lo que se digita en
    ''' esta recepción.
    ''' Columnas puramente informativas (no editables).
    ''' </summary>
    Private Sub AsegurarColumnasDeSaldo()
        ' Only colYaRecibido is checked; both columns are inserted together below, so its presence
        ' is taken to mean colSaldo exists as well.
        If dgvDetallesRecepcion.Columns.Contains("colYaRecibido") Then Return

        Try
            ' Only colYaRecibido uses this style object; colSaldo gets its own style so it can
            ' also carry a bold copy of the grid's default font.
            Dim estiloNum As New DataGridViewCellStyle() With {
                .Format = "N3",
                .Alignment = DataGridViewContentAlignment.MiddleRight,
                .BackColor = Color.FromArgb(245, 245, 245)
            }

            ' Neither balance column has a DataPropertyName, so binding never fills them;
            ' PintarColumnasDeSaldo writes their values by hand after each bind.
            Dim colYaRecibido As New DataGridViewTextBoxColumn() With {
                .Name = "colYaRecibido",
                .HeaderText = "Ya Recibido",
                .ReadOnly = True,
                .ToolTipText = "Unidades contabilizadas en recepciones anteriores de esta orden (no incluye las rechazadas).",
                .Width = 90,
                .MinimumWidth = 75,
                .SortMode = DataGridViewColumnSortMode.NotSortable,
                .DefaultCellStyle = estiloNum
            }

            Dim colSaldo As New DataGridViewTextBoxColumn() With {
                .Name = "colSaldo",
                .HeaderText = "Saldo",
                .ReadOnly = True,
                .ToolTipText = "Lo que queda por recibir: solicitada − ya recibido − rechazado − lo de esta recepción.",
                .Width = 85,
                .MinimumWidth = 70,
                .SortMode = DataGridViewColumnSortMode.NotSortable,
                .DefaultCellStyle = New DataGridViewCellStyle() With {
                    .Format = "N3",
                    .Alignment = DataGridViewContentAlignment.MiddleRight,
                    .BackColor = Color.FromArgb(245, 245, 245),
                    .Font = New Font(dgvDetallesRecepcion.DefaultCellStyle.Font, FontStyle.Bold)
                }
            }

            ' Insertar justo después de "Cant. Solicitada" si existe
            Dim indiceInsercion As Integer = If(dgvDetallesRecepcion.Columns.Contains("colCantidadSolicitada"),
                                                dgvDetallesRecepcion.Columns("colCantidadSolicitada").Index + 1,
                                                dgvDetallesRecepcion.Columns.Count)
            ' Without colCantidadSolicitada the index is already Count, and both columns go to the
            ' end.
            If indiceInsercion > dgvDetallesRecepcion.Columns.Count Then indiceInsercion = dgvDetallesRecepcion.Columns.Count
            dgvDetallesRecepcion.Columns.Insert(indiceInsercion, colYaRecibido)
            ' Inserting at the next index keeps Saldo immediately to the right of Ya Recibido.
            dgvDetallesRecepcion.Columns.Insert(indiceInsercion + 1, colSaldo)
        Catch ex As Exception
            EventLogHelper.LogError("AsegurarColumnasDeSaldo", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Tinta la columna Saldo y rellena Ya Recibido con las propiedades ya
    ''' calculadas en cada DetalleRecepcion:
    ''' verde = todo recibido, ámbar = queda saldo, rojo = excedido.
    ''' </summary>
    Private Sub PintarColumnasDeSaldo()
        ' Without the column there is nothing to paint, for instance when AsegurarColumnasDeSaldo
        ' failed and only logged the error.
        If Not dgvDetallesRecepcion.Columns.Contains("colSaldo") Then Return
        If _recepcion Is Nothing OrElse _recepcion.Detalles Is Nothing Then Return

        Try
            For i As Integer = 0 To dgvDetallesRecepcion.Rows.Count - 1
                ' Rows are paired with Detalles by index, and any grid rows beyond the list are
                ' ignored.
                If i >= _recepcion.Detalles.Count Then Exit For
                Dim fila = dgvDetallesRecepcion.Rows(i)
                If fila.IsNewRow Then Continue For
                Dim detalle = _recepcion.Detalles(i)

                ' The previous totals are read by name; in the load path,
                ' ActualizarCantidadesPendientes handed them to
                ' AñadirPropiedadesAdicionalesDetalle before this runs.
                Dim recibidoPrevio As Decimal = ObtenerPropiedadDetalle(detalle, "CantidadPreviaRecibida")
                Dim rechazadoPrevio As Decimal = ObtenerPropiedadDetalle(detalle, "CantidadPreviaRechazada")
                ' Cantidad que falta por recibir: lo solicitado menos todo lo ya
                ' contabilizado por recepciones previas (recibido + rechazado)
                ' menos lo que se digita en esta recepción.
                Dim saldo As Decimal = detalle.CantidadSolicitada - recibidoPrevio - _
                                       rechazadoPrevio - detalle.CantidadRecibida - _
                                       detalle.CantidadRechazada

                ' Ya Recibido shows only the previously received units; previously rejected units
                ' reduce Saldo but are not displayed here.
                fila.Cells("colYaRecibido").Value = recibidoPrevio
                ' Example: solicitada 100, previously received 30 and rejected 5, with 40 received
                ' and 10 rejected now, gives a balance of 100 − 30 − 5 − 40 − 10 = 15, which is
                ' painted as still pending.
                fila.Cells("colSaldo").Value = saldo

                Dim celda = fila.Cells("colSaldo")
                ' The style is set on the individual cell, so it overrides the column's grey
                ' default; each of the three branches sets both colours, so a cell that changes
                ' category on a later repaint does not keep its old colours.
                If saldo < 0 Then
                    ' Sobre-recepción (excede lo solicitado): destacado en rojo
                    celda.Style.ForeColor = Color.White
                    celda.Style.BackColor = Color.FromArgb(192, 57, 43)
                ElseIf saldo = 0 Then
                    ' A balance of exactly zero means the line is fully accounted for and gets the
                    ' green pairing described in the summary.
                    celda.Style.ForeColor = Color.FromArgb(21, 115, 71)
                    celda.Style.BackColor = Color.FromArgb(232, 245, 233)
                Else
                    ' Any positive balance, however small, falls into this branch as still
                    ' pending.
                    celda.Style.ForeColor = Color.FromArgb(150, 90, 0)
                    celda.Style.BackColor = Color.FromArgb(255, 248, 225)
                End If
            Next
        Catch ex As Exception
            ' The error is only logged, and painting stops for the remaining rows.
            EventLogHelper.LogError("PintarColumnasDeSaldo", ex, $"id_recepcion={_recepcion?.IdRecepcion}")
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the detail grid for _recepcion in a fixed order: recompute previous quantities,
    ''' ensure the extra columns, rebind Detalles, then paint the balance columns. Each step depends
    ''' on the one before it.
    ''' </summary>
    Private Sub CargarDetallesRecepcion()
        Try
            If _recepcion Is Nothing Then
                ' With no receipt, the grid is unbound rather than left showing a previous
                ' receipt's lines.
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No hay recepción seleccionada.", MessageBoxEffects.MessageType.ErrorType)
                dgvDetallesRecepcion.DataSource = Nothing
                Return
            End If

            ' Verificar que el detalle no sea nulo
            If _recepcion.Detalles Is Nothing Then
                ' An empty list lets the rest of the load bind an empty grid instead of failing on
                ' Nothing.
                _recepcion.Detalles = New List(Of DetalleRecepcion)()
            End If

            ' Refrescar las cantidades pendientes antes de pintar las columnas:
            ' esto descuenta también las cantidades ya recibidas en recepciones previas.
            ActualizarCantidadesPendientes()

            ' Garantizar columnas adicionales (Precio Unit. y Saldo) antes de
            ' asignar el DataSource, así quedan mapeadas a las propiedades de
            ' DetalleRecepcion (p.ej. PrecioUnitario).
            AsegurarColumnaPrecioUnit()
            ' Both column helpers check for existing columns first, so reloading the same form
            ' instance does not add duplicates.
            AsegurarColumnasDeSaldo()

            ' Configurar el DataGridView
            dgvDetallesRecepcion.AutoGenerateColumns = False
            ' Clearing first forces the grid to rebuild its rows from the new BindingSource, even
            ' when the same list object is bound again.
            dgvDetallesRecepcion.DataSource = Nothing
            ' Binding creates the rows that PintarColumnasDeSaldo then walks, which is why
            ' painting has to come after this line.
            dgvDetallesRecepcion.DataSource = New BindingSource(_recepcion.Detalles, Nothing)

            ' Pintar la columna Saldo con la información ya calculada.
            PintarColumnasDeSaldo()

        Catch ex As Exception
            EventLogHelper.LogError("Error al cargar detalles de recepción", ex, $"id_recepcion={_recepcion?.IdRecepcion}")
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error al cargar detalles: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
            ' On failure the grid is left unbound rather than partly populated.
            dgvDetallesRecepcion.DataSource = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' For each detail, sums what the historical receipts already received and rejected for the
    ''' same order line. It then derives the pending quantity and passes all three figures to
    ''' AñadirPropiedadesAdicionalesDetalle.
    ''' </summary>
    Private Sub ActualizarCantidadesPendientes()
        Try
            If _recepcion Is Nothing OrElse _recepcion.Detalles Is Nothing Then Return

            ' Actualizar información sobre cantidades ya recibidas o rechazadas en otras recepciones
            For Each detalle In _recepcion.Detalles
                ' Variable para sumar cantidades ya recibidas/rechazadas en otras recepciones
                Dim cantidadPreviaRecibida As Decimal = 0
                ' Both totals restart at zero for every detail, so each line's figures come only
                ' from its own matches.
                Dim cantidadPreviaRechazada As Decimal = 0

                ' Verificamos cuánto se ha recibido previamente
                For Each historial In _historialRecepciones
                    ' Omitir recepciones rechazadas o la recepción actual
                    If historial.EstadoRecepcion <> "RECHAZADA" Then
                        ' In edit mode, a history entry with the same id as the receipt being
                        ' edited is skipped, so its quantities count only as the current ones and
                        ' not also as previous ones. For a new receipt, no id is skipped.
                        If _esNuevo = False AndAlso historial.IdRecepcion = _recepcion.IdRecepcion Then
                            Continue For ' Omitir la recepción actual en modo edición
                        End If

                        ' A line matches only when product, order and order line all agree, and
                        ' only the first such line of each historical receipt is added.
                        Dim detalleHistorial = historial.Detalles.FirstOrDefault(
                            Function(d) d.CodigoProducto = detalle.CodigoProducto AndAlso
                                       d.IdOrden = detalle.IdOrden AndAlso
                                       d.IdDetalleOrden = detalle.IdDetalleOrden)

                        If detalleHistorial IsNot Nothing Then
                            cantidadPreviaRecibida += detalleHistorial.CantidadRecibida
                            cantidadPreviaRechazada += detalleHistorial.CantidadRechazada
                        End If
                    End If
                Next

                ' Calcular lo que ya se ha recibido o rechazado sobre el SOLICITADO de la orden.
                Dim cantidadTotalRecibidaYRechazada As Decimal = cantidadPreviaRecibida + cantidadPreviaRechazada
                ' Example: solicitada 50, previously received 20 and rejected 5, with 10 received
                ' and 0 rejected now, gives 50 − 25 − 10 − 0 = 15 pending. The result goes
                ' negative when a line is over-received.
                Dim cantidadPendiente As Decimal = detalle.CantidadSolicitada - cantidadTotalRecibidaYRechazada - detalle.CantidadRecibida - detalle.CantidadRechazada

                ' Agregamos propiedades adicionales al detalle
                AñadirPropiedadesAdicionalesDetalle(detalle, cantidadPreviaRecibida, cantidadPreviaRechazada, cantidadPendiente)
            Next
        Catch ex As Exception
            ' Any exception, such as a historical receipt whose Detalles is Nothing reaching
            ' FirstOrDefault, ends the loop for the remaining details and is only logged, with no
            ' message to the user.
            EventLogHelper.LogError("Error al actualizar cantidades pendientes", ex, $"id_recepcion={_recepcion?.IdRecepcion}")
            Debug.WriteLine($"Error al actualizar cantidades pendientes: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Copies each bound row's cells back into its detail by index and clamps the quantities to
    ''' MaximoPermitido. It then recomputes the pending figure and the form totals. Both
    ''' btnGuardar_Click and ValidarDatos call this, so it runs twice during a save.
    ''' </summary>
    Private Sub ActualizarDetallesDesdeDataGridView()
        Try
            If _recepcion Is Nothing OrElse _recepcion.Detalles Is Nothing Then Return

            For i As Integer = 0 To dgvDetallesRecepcion.Rows.Count - 1
                Dim fila = dgvDetallesRecepcion.Rows(i)
                ' The new-row placeholder and any row without a matching detail are skipped.
                If Not fila.IsNewRow AndAlso i < _recepcion.Detalles.Count Then
                    Dim detalle = _recepcion.Detalles(i)

                    ' Obtener valores de las celdas y actualizar el detalle
                    If fila.Cells("colCantidadRecibida").Value IsNot Nothing AndAlso
                       Not IsDBNull(fila.Cells("colCantidadRecibida").Value) Then
                        ' Convert.ToDecimal throws on non-numeric text; the catch below then
                        ' reports the error, and the remaining rows and ActualizarTotales are
                        ' skipped.
                        Dim cantRecibida As Decimal = Convert.ToDecimal(fila.Cells("colCantidadRecibida").Value)
                        ' Validar que no exceda la cantidad máxima permitida
                        Dim maxPermitidoRecibida As Decimal = ObtenerPropiedadDetalle(detalle, "MaximoPermitido")
                        ' Example: with MaximoPermitido 20 and 25 typed, the warning is shown and
                        ' both the cell and the detail are set to 20.
                        If cantRecibida > maxPermitidoRecibida Then
                            ' Informar al usuario sobre el valor máximo permitido (pendiente)
                            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"La cantidad recibida ({cantRecibida}) para el producto {detalle.CodigoProducto} no puede exceder {maxPermitidoRecibida} (pendiente de la OC).", MessageBoxEffects.MessageType.Warning)
                            fila.Cells("colCantidadRecibida").Value = maxPermitidoRecibida
                            detalle.CantidadRecibida = maxPermitidoRecibida
                        Else
                            detalle.CantidadRecibida = cantRecibida
                        End If
                    Else
                        ' An empty or DBNull cell counts as zero received.
                        detalle.CantidadRecibida = 0
                    End If

                    If fila.Cells("colCantidadRechazada").Value IsNot Nothing AndAlso
                       Not IsDBNull(fila.Cells("colCantidadRechazada").Value) Then
                        Dim cantRechazada As Decimal = Convert.ToDecimal(fila.Cells("colCantidadRechazada").Value)
                        ' Validar que la suma de recibida + rechazada no exceda el máximo permitido
                        Dim maxPermitidoRechazada As Decimal = ObtenerPropiedadDetalle(detalle, "MaximoPermitido")
                        ' Received is settled first, so the rejected amount only gets whatever
                        ' room the received amount leaves under the same maximum.
                        Dim sumaTotal As Decimal = detalle.CantidadRecibida + cantRechazada
                        If sumaTotal > maxPermitidoRechazada Then
                            ' Ajustar la cantidad rechazada para que no exceda el máximo
                            Dim maxRechazada As Decimal = maxPermitidoRechazada - detalle.CantidadRecibida
                            ' Example: with a maximum of 20, received 15 and rejected typed as 8,
                            ' the sum is 23, so rejected is cut to 20 − 15 = 5. When received
                            ' already equals the maximum, rejected becomes 0.
                            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"La suma de recibido y rechazado para el producto {detalle.CodigoProducto} no puede exceder {maxPermitidoRechazada}. Máximo rechazado permitido: {maxRechazada}", MessageBoxEffects.MessageType.Warning)
                            fila.Cells("colCantidadRechazada").Value = maxRechazada
                            detalle.CantidadRechazada = maxRechazada
                        Else
                            detalle.CantidadRechazada = cantRechazada
                        End If
                    Else
                        detalle.CantidadRechazada = 0
                    End If

                    ' Actualizamos los otros campos del detalle
                    If fila.Cells("colLote").Value IsNot Nothing AndAlso
                       Not IsDBNull(fila.Cells("colLote").Value) Then
                        detalle.Lote = fila.Cells("colLote").Value.ToString()
                    Else
                        ' Lote becomes Nothing when the cell is empty, so clearing the cell clears
                        ' the detail's value.
                        detalle.Lote = Nothing
                    End If

                    If fila.Cells("colFechaCaducidad").Value IsNot Nothing AndAlso
                       Not IsDBNull(fila.Cells("colFechaCaducidad").Value) Then
                        detalle.FechaCaducidad = Convert.ToDateTime(fila.Cells("colFechaCaducidad").Value)
                    Else
                        detalle.FechaCaducidad = Nothing
                    End If

                    ' Unlike Observaciones, an empty Condiciones cell leaves the detail's existing
                    ' value untouched.
                    If fila.Cells("colCondiciones").Value IsNot Nothing Then
                        detalle.CondicionesEntrega = fila.Cells("colCondiciones").Value.ToString()
                    End If

                    ' A DBNull value passes this check and becomes an empty string through
                    ' ToString, whereas Nothing clears the field.
                    If fila.Cells("colObservaciones").Value IsNot Nothing Then
                        detalle.Observaciones = fila.Cells("colObservaciones").Value.ToString()
                    Else
                        detalle.Observaciones = Nothing
                    End If

                    ' Recalcular la pendiente sobre el SOLICITADO de la orden.
                    Dim cantidadPreviaRecibida As Decimal = ObtenerPropiedadDetalle(detalle, "CantidadPreviaRecibida")
                    ' The previous totals are read back by name here rather than recomputed from
                    ' _historialRecepciones.
                    Dim cantidadPreviaRechazada As Decimal = ObtenerPropiedadDetalle(detalle, "CantidadPreviaRechazada")
                    ' This is the same formula as in ActualizarCantidadesPendientes and
                    ' PintarColumnasDeSaldo, now applied to the clamped current quantities.
                    Dim cantidadPendiente As Decimal = detalle.CantidadSolicitada - cantidadPreviaRecibida - _
                                                      cantidadPreviaRechazada - detalle.CantidadRecibida - _
                                                      detalle.CantidadRechazada

                    ' Actualizamos las propiedades adicionales
                    AñadirPropiedadesAdicionalesDetalle(detalle, cantidadPreviaRecibida, cantidadPreviaRechazada, cantidadPendiente)
                End If
            Next

            ' Actualizamos los totales basados en los nuevos valores
            ActualizarTotales()

        Catch ex As Exception
            ' Because the error is caught here, btnGuardar_Click still goes on to validation with
            ' whatever rows were copied before the failure.
            EventLogHelper.LogError("Error al actualizar detalles desde DataGridView", ex, $"id_recepcion={_recepcion?.IdRecepcion}")
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error al actualizar detalles desde DataGridView: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' Switches the form between editing and read-only. The entry fields and Guardar/Cancelar
    ''' follow the flag directly, while the workflow buttons depend on the receipt's state and are
    ''' available only outside edit mode.
    ''' </summary>
    Public Sub HabilitarEdicion(habilitar As Boolean)
        Try
            ' btnEditar_Click checks _modoEdicion to refuse entering edit mode twice.
            _modoEdicion = habilitar

            ' Habilitar/deshabilitar controles
            dtpFechaRecepcion.Enabled = habilitar
            cboTipoRecepcion.Enabled = habilitar
            txtAlmacenDestino.Enabled = habilitar
            txtNumeroFactura.Enabled = habilitar
            dtpFechaFactura.Enabled = habilitar
            txtObservaciones.Enabled = habilitar
            dgvDetallesRecepcion.Enabled = habilitar

            btnGuardar.Enabled = habilitar
            btnCancelar.Enabled = habilitar
            ' Example: a saved BORRADOR receipt viewed read-only enables Registrar and Editar and
            ' disables Verificar; a REGISTRADA one enables only Verificar among these three.
            If _recepcion IsNot Nothing Then
                cboEstadoRecepcion.Enabled = habilitar AndAlso _recepcion.EstadoRecepcion = "BORRADOR"
                btnRegistrarRecepcion.Enabled = Not habilitar AndAlso _recepcion.EstadoRecepcion = "BORRADOR"
                btnVerificarRecepcion.Enabled = Not habilitar AndAlso _recepcion.EstadoRecepcion = "REGISTRADA"
                ' Editar also needs a saved id, so an unsaved draft cannot re-enter edit mode
                ' through this button.
                btnEditar.Enabled = Not habilitar AndAlso _recepcion.IdRecepcion > 0 AndAlso _recepcion.EstadoRecepcion = "BORRADOR"
            Else
                ' With no receipt loaded, the state combo simply follows the flag and every
                ' workflow button is off.
                cboEstadoRecepcion.Enabled = habilitar
                btnRegistrarRecepcion.Enabled = False
                btnVerificarRecepcion.Enabled = False
                btnEditar.Enabled = False
            End If

            ' Printing depends only on the receipt having been saved, not on the edit flag.
            If _recepcion IsNot Nothing AndAlso _recepcion.IdRecepcion > 0 Then
                btnImprimir.Enabled = True
            Else
                btnImprimir.Enabled = False
            End If

        Catch ex As Exception
            EventLogHelper.LogError("Error al habilitar edición de recepción", ex, $"id_recepcion={_recepcion?.IdRecepcion}")
            Debug.WriteLine($"Error al habilitar edición: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Saves the receipt. It pulls the grid into the details, creates the receipt first when none
    ''' exists, and calls GuardarRecepcion only when ValidarDatos passes.
    ''' </summary>
    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        Try
            ' Actualizar los detalles desde el DataGridView antes de guardar
            ActualizarDetallesDesdeDataGridView()

            ' ActualizarDetallesDesdeDataGridView returns at once when _recepcion is Nothing, so
            ' in that case the rows are copied one by one through ActualizarDetalleDesdeFila after
            ' InicializarRecepcionNueva.
            If _recepcion Is Nothing Then
                ' Si es una nueva recepción, inicializarla primero y luego actualizarla
                InicializarRecepcionNueva()

                ' Actualizar los detalles desde el DataGridView
                For i As Integer = 0 To dgvDetallesRecepcion.Rows.Count - 1
                    If Not dgvDetallesRecepcion.Rows(i).IsNewRow Then
                        ActualizarDetalleDesdeFila(i)
                    End If
                Next
            End If

            ' Validar que todos los datos sean correctos
            If ValidarDatos() Then
                ' ValidarDatos reads the grid again and shows its own messages on failure, so
                ' nothing more is reported here.
                GuardarRecepcion()
            End If
        Catch ex As Exception
            EventLogHelper.LogError("Error al guardar recepción (botón)", ex, $"id_recepcion={_recepcion?.IdRecepcion}")
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' Enters edit mode only for a loaded receipt that is not already being edited and whose state
    ''' is BORRADOR; any other state gets a warning with a state-specific reason.
    ''' </summary>
    Private Sub btnEditar_Click(sender As Object, e As EventArgs) Handles btnEditar.Click
        Try
            If _recepcion Is Nothing Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No hay recepción cargada para editar.", MessageBoxEffects.MessageType.Warning)
                Exit Sub
            End If

            If _modoEdicion Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "La recepción ya está en modo edición.", MessageBoxEffects.MessageType.Warning)
                Exit Sub
            End If

            ' Solo se puede editar una recepción en BORRADOR; una REGISTRADA ya
            ' afectó el inventario y se corrige anulándola y creando una nueva.
            Dim estado As String = If(_recepcion.EstadoRecepcion, "").Trim().ToUpperInvariant()
            ' The state is trimmed and upper-cased before comparing, so " borrador" passes; a
            ' Nothing state becomes an empty string and gets the generic reason.
            If estado <> "BORRADOR" Then
                Dim motivo As String
                Select Case estado
                    Case "REGISTRADA"
                        motivo = "Ya fue registrada y afectó el inventario. Anúlela y cree una nueva recepción."
                    Case "VERIFICADA", "CONTABILIZADA"
                        motivo = "Ya fue verificada/contabilizada y no admite modificaciones."
                    Case "RECHAZADA"
                        motivo = "Está anulada. Registre una recepción nueva."
                    Case Else
                        motivo = "Solo se puede editar una recepción en estado BORRADOR."
                End Select
                ' The message shows the state as stored, not the normalised value.
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"No se puede editar la recepción (estado '{_recepcion.EstadoRecepcion}'). " & motivo, MessageBoxEffects.MessageType.Warning)
                Exit Sub
            End If

            HabilitarEdicion(True)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Recepción en modo edición.", MessageBoxEffects.MessageType.Hability)
        Catch ex As Exception
            EventLogHelper.LogError("Error al entrar en modo edición de recepción", ex, $"id_recepcion={_recepcion?.IdRecepcion}")
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error al habilitar edición: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when every check passes. The checks run in order, and the first failure
    ''' shows a warning, focuses the offending control where there is one, and returns False.
    ''' </summary>
    Private Function ValidarDatos() As Boolean
        Try
            ' Actualizar los detalles desde el DataGridView antes de validar
            ActualizarDetallesDesdeDataGridView()

            ' Validar datos generales
            If String.IsNullOrEmpty(txtAlmacenDestino.Text.Trim()) Then
                ' Whitespace-only text counts as empty because of the Trim.
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Debe especificar el almacén destino.", MessageBoxEffects.MessageType.Warning)
                txtAlmacenDestino.Focus()
                Return False
            End If

            If cboTipoRecepcion.SelectedIndex = -1 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Debe seleccionar el tipo de recepción.", MessageBoxEffects.MessageType.Warning)
                cboTipoRecepcion.Focus()
                Return False
            End If

            If cboEstadoRecepcion.SelectedIndex = -1 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Debe seleccionar el estado de recepción.", MessageBoxEffects.MessageType.Warning)
                cboEstadoRecepcion.Focus()
                Return False
            End If

            ' Validar que _recepcion no sea nulo y tenga detalles antes de acceder
            If _recepcion Is Nothing Then
                ' This check comes after the header checks, so header warnings can appear even
                ' when no receipt exists.
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Error interno: No se ha inicializado la recepción.", MessageBoxEffects.MessageType.ErrorType)
                Return False
            End If

            If _recepcion.Detalles Is Nothing OrElse _recepcion.Detalles.Count = 0 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No hay detalles de recepción para guardar.", MessageBoxEffects.MessageType.Warning)
                Return False
            End If

            ' Validar que al menos tenga un detalle con cantidades
            Dim totalReciboRechazo = _recepcion.Detalles.Sum(Function(d) d.CantidadRecibida + d.CantidadRechazada)
            ' The test is on the sum over all lines, so one line with any positive quantity is
            ' enough and the other lines may stay at zero.
            If totalReciboRechazo <= 0 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Debe registrar al menos una cantidad recibida o rechazada mayor a cero.", MessageBoxEffects.MessageType.Warning)
                Return False
            End If

            ' Validar que no se exceda el máximo permitido en ningún detalle
            For Each detalle In _recepcion.Detalles
                Dim cantidadTotalDetalle As Decimal = detalle.CantidadRecibida + detalle.CantidadRechazada
                Dim maximoPermitido As Decimal = ObtenerPropiedadDetalle(detalle, "MaximoPermitido")

                ' The re-read at the top has already clamped each line to this maximum; this check
                ' repeats the rule on the detail values themselves.
                If cantidadTotalDetalle > maximoPermitido Then
                    MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"La cantidad total para el producto {detalle.CodigoProducto} ({cantidadTotalDetalle}) no puede exceder {maximoPermitido} (pendiente de la OC).", MessageBoxEffects.MessageType.Warning)
                    Return False
                End If
            Next

            ' Validar fechas de caducidad
            For Each detalle In _recepcion.Detalles
                If detalle.FechaCaducidad.HasValue Then
                    ' The comparison is against today's date at midnight, so an expiry dated today
                    ' is accepted without asking. Answering Yes moves on to the remaining lines,
                    ' so each line with a past date gets its own prompt.
                    If detalle.FechaCaducidad.Value < DateTime.Now.Date Then
                        Dim result = MessageBox.Show($"La fecha de caducidad para el producto {detalle.CodigoProducto} es una fecha pasada. ¿Desea continuar de todos modos?",
                                                   "Advertencia",
                                                   MessageBoxButtons.YesNo,
                                                   MessageBoxIcon.Warning)

                        If result = DialogResult.No Then
                            Return False
                        End If
                    End If
                End If
            Next

            ' Validar fechas de factura
            If Not String.IsNullOrEmpty(txtNumeroFactura.Text.Trim()) Then
                ' The invoice date is checked only when an invoice number was typed, and it is
                ' compared with the current date and time, not just the date.
                If dtpFechaFactura.Value > DateTime.Now Then
                    MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "La fecha de factura no puede ser futura.", MessageBoxEffects.MessageType.Warning)
                    dtpFechaFactura.Focus()
                    Return False
                End If
            End If

            ' Validar que los tipos de recepción "TOTAL" tengan toda la cantidad recibida
            If _recepcion.TipoRecepcion = "TOTAL" Then
                ' This uses the receipt object's TipoRecepcion, not the combo's current selection.
                Dim detallesSinCompletar As Integer = 0

                For Each detalle In _recepcion.Detalles
                    ' The pending value is looked up by name; the re-read at the top of this
                    ' function computed a fresh pending figure for each line and passed it to
                    ' AñadirPropiedadesAdicionalesDetalle. Over-received lines, with a negative
                    ' pending value, do not count.
                    Dim cantPendiente As Decimal = ObtenerPropiedadDetalle(detalle, "CantidadPendiente")
                    If cantPendiente > 0 Then
                        detallesSinCompletar += 1
                    End If
                Next

                If detallesSinCompletar > 0 Then
                    ' Unlike the other checks, this one reports through a modal MessageBox instead
                    ' of the status strip.
                    MessageBox.Show($"Para una recepción TOTAL, todos los productos deben completar sus cantidades pendientes. Hay {detallesSinCompletar} producto(s) con cantidades pendientes.",
                                   "Validación",
                                   MessageBoxButtons.OK,
                                   MessageBoxIcon.Warning)
                    Return False
                End If
            End If

            Return True

        Catch ex As Exception
            ' Any exception counts as a failed validation, so GuardarRecepcion is not called.
            EventLogHelper.LogError("Error en validación de recepción", ex, $"id_recepcion={_recepcion?.IdRecepcion}")
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error en validación: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
            Return False
        End Try
    End Function

End Class
