' Loads and shows the data behind the purchase-order receipt form: it fills the fixed lists and
' defaults, numbers new receipts, reads the order and its receipt history from the database, and
' builds each detail line with its previous and pending quantities. For a new receipt,
' CargarOrdenCompra checks that the order's state allows receiving, shows the order, loads the
' history, picks a receipt type, creates the receipt and builds its lines; for an existing one,
' CargarRecepcion loads the receipt, then its order, then fills the controls. Load failures only
' record _motivoCargaFallida, which CerrarSiLaCargaFallo later reports before closing the form.
' InicializarControles creates the history list that the load methods only clear and refill, and
' it puts into txtNumeroRecepcion the number that InicializarRecepcionNueva copies, so it must run
' before them.
Imports UblLarsen.Ubl2
Imports UblLarsen.Ubl2.Udt
Imports UblLarsen.Ubl2.Cbc
Imports UblLarsen.Ubl2.Cac
Imports System.Media
Imports Newtonsoft.Json
Imports RalraLio.XmlSettings

Partial Public Class frmEditarRecepcion
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sets the form's starting state: current dates, the logged-in user, the fixed type, state and
    ''' condition lists, and a first selection in each combo. It hides the summary labels until an
    ''' order is loaded, and enables editing only for a new receipt, which also gets a freshly
    ''' generated number.
    ''' </summary>
    Private Sub InicializarControles()
        dtpFechaRecepcion.Value = Date.Now
        dtpFechaFactura.Value = Date.Now
        txtUsuarioRecepcion.Text = BDTools._usuarioLogueado

        ConfigurarAutoCompleteAlmacen()

        cboTipoRecepcion.Items.Clear()
        ' These strings are compared literally elsewhere: DeterminarTipoRecepcionAutomatico
        ' selects "PARCIAL" or "COMPLEMENTARIA" by value, and InicializarDetallesRecepcion
        ' prefills quantities only when the type is "TOTAL".
        cboTipoRecepcion.Items.AddRange({"PARCIAL", "TOTAL", "COMPLEMENTARIA"})

        cboEstadoRecepcion.Items.Clear()
        ' "RECHAZADA" is the state that every history calculation in this file leaves out.
        cboEstadoRecepcion.Items.AddRange({"BORRADOR", "REGISTRADA", "VERIFICADA", "RECHAZADA"})

        ' Index 0 is chosen only when nothing is selected, so a new form starts as PARCIAL and
        ' BORRADOR, while a selection made before a repeated call is kept.
        If cboTipoRecepcion.Items.Count > 0 AndAlso cboTipoRecepcion.SelectedIndex = -1 Then
            cboTipoRecepcion.SelectedIndex = 0
        End If
        If cboEstadoRecepcion.Items.Count > 0 AndAlso cboEstadoRecepcion.SelectedIndex = -1 Then
            cboEstadoRecepcion.SelectedIndex = 0
        End If

        ' ✅ Inicializar el DataGridViewComboBoxColumn correctamente
        Dim colCondiciones As DataGridViewComboBoxColumn = CType(dgvDetallesRecepcion.Columns("colCondiciones"), DataGridViewComboBoxColumn)
        ' Columns("colCondiciones") gives Nothing when the grid has no such column, and the cast
        ' passes Nothing through, so this guard is what keeps a missing column from throwing.
        If colCondiciones IsNot Nothing Then
            colCondiciones.Items.Clear()
            ' InicializarDetallesRecepcion gives every new line the condition "BUEN_ESTADO", so
            ' that value has to stay in this list for the grid cell to show it.
            colCondiciones.Items.AddRange({"BUEN_ESTADO", "DANADO", "INCOMPLETO", "ERRONEO"})
        End If

        dtpFechaRecepcion.CustomFormat = "dd/MM/yyyy"
        dtpFechaFactura.CustomFormat = "dd/MM/yyyy"

        ' Ocultar etiquetas de información hasta que se cargue una OC
        If lblInfoOC IsNot Nothing Then
            lblInfoOC.Visible = False
        End If

        If LblPorcentajeRecibido IsNot Nothing Then
            LblPorcentajeRecibido.Visible = False
        End If

        ' Only a new receipt gets a generated number here; an existing receipt's number is written
        ' into the same box by MostrarDatosRecepcion.
        If _esNuevo Then
            txtNumeroRecepcion.Text = GenerarNumeroRecepcion()
            HabilitarEdicion(True)
        Else
            HabilitarEdicion(False)
        End If

        ' The history list is created here and nowhere else; CargarHistorialRecepciones clears and
        ' refills this instance, so this method has to run before any load.
        _historialRecepciones = New List(Of Recepcion)()
    End Sub

    ''' <summary>
    ''' Builds a number of the form REC-yyyyMM-NNNN by reading the highest numeric suffix among this
    ''' month's numbers and adding one. For example, if the month's highest existing number ends in
    ''' 0012, the result ends in 0013.
    ''' </summary>
    Private Function GenerarNumeroRecepcion() As String
        Dim anioMes As String = Date.Now.ToString("yyyyMM")
        Dim siguiente As Integer = 1

        ' SUBSTRING_INDEX with -1 keeps the text after the last hyphen, which is cast to an
        ' unsigned number so that 0010 sorts above 0009 as a number, not as text.
        Dim consulta As String = "SELECT MAX(CAST(SUBSTRING_INDEX(numero_recepcion, '-', -1) AS UNSIGNED)) as ultimo_numero " &
                                 "FROM tbl_oc_recepciones WHERE numero_recepcion LIKE CONCAT('REC-', @anioMes, '-%')"
        Dim parametros As MySql.Data.MySqlClient.MySqlParameter() = {
            MySqlParameterHelper.CreateStringParameter("@anioMes", anioMes)
        }

        Try
            Dim resultado As Object = DatabaseHelper.ExecuteScalar(consulta, parametros)
            ' MAX over no rows gives NULL, which arrives as DBNull, so the first receipt of a
            ' month keeps siguiente = 1 and ends in 0001.
            If resultado IsNot Nothing AndAlso Not DBNull.Value.Equals(resultado) Then
                siguiente = Convert.ToInt32(resultado) + 1
            End If
        Catch ex As Exception
            EventLogHelper.LogError("Error al generar número de recepción", ex, Nothing)
            Debug.WriteLine($"Error al generar número de recepción: {ex.Message}")
            ' When the query fails, the suffix is a random value from 1000 to 9998, since the
            ' upper bound of Random.Next is exclusive.
            Dim random As New Random()
            siguiente = random.Next(1000, 9999)
        End Try

        ' PadLeft only fills up to four digits: 7 becomes 0007, while 12345 keeps all five digits.
        Return $"REC-{anioMes}-{siguiente.ToString().PadLeft(4, "0"c)}"
    End Function

    ''' <summary>
    ''' Si la carga falló, informa el motivo y cierra el formulario
    ''' en el hilo de la interfaz.
    ''' </summary>
    Private Sub CerrarSiLaCargaFallo()
        ' A zero-length reason means every load step succeeded, so the form stays open.
        If _motivoCargaFallida.Length = 0 Then
            Return
        End If
        MessageBox.Show(Me, _motivoCargaFallida, "No se puede abrir la recepción",
                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
        ' DialogResult is set to Cancel before Close so that whoever opened the form as a dialog
        ' sees the open as cancelled.
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    ''' <summary>
    ''' Reads the order by id into _ordenCompra. For a new receipt, it first refuses orders whose
    ''' state does not allow receiving. It then shows the order and loads its history, and for a new
    ''' receipt it also picks a type, creates the receipt and builds its lines. Every failure,
    ''' including a missing order, is stored in _motivoCargaFallida instead of being shown here.
    ''' </summary>
    Private Sub CargarOrdenCompra(idOC As Integer)
        Try
            Dim repo As New OrdenCompraRepository()
            _ordenCompra = repo.ObtenerOrdenCompraPorId(idOC)

            If _ordenCompra IsNot Nothing Then
                If _esNuevo Then
                    ' The state check applies only to new receipts, so an existing receipt still
                    ' opens after its order has moved to a state that no longer allows receiving.
                    If Not OCEstadosHelper.PermiteRecepcion(_ordenCompra.Estado) Then
                        _motivoCargaFallida = OCEstadosHelper.MensajeNoPermiteRecepcion(_ordenCompra.Estado)
                        EventLogHelper.LogInfo("EditarRecepción: OC no permite recepción",
                                               $"id_oc={idOC} estado={_ordenCompra.Estado}")
                        ' Returning here leaves the order fields and grid empty; the recorded
                        ' message is what CerrarSiLaCargaFallo later shows.
                        Return
                    End If
                End If

                ' The history is loaded before the type is chosen and the lines are built, because
                ' both of those read _historialRecepciones.
                MostrarDatosOrdenCompra()
                CargarHistorialRecepciones(idOC)

                If _esNuevo Then
                    ' The type is chosen before the receipt is created so that
                    ' InicializarRecepcionNueva copies it from the combo. The automatic choice is
                    ' only PARCIAL or COMPLEMENTARIA, so a receipt created here never starts as
                    ' TOTAL and gets no prefilled quantities.
                    DeterminarTipoRecepcionAutomatico()

                    ' An existing _recepcion object is kept, and only its lines are rebuilt below.
                    If _recepcion Is Nothing Then
                        InicializarRecepcionNueva()
                    End If

                    InicializarDetallesRecepcion()
                End If
            Else
                _motivoCargaFallida = $"No se encontró la orden de compra (id {idOC})."
                EventLogHelper.LogInfo("EditarRecepción: OC no encontrada", $"id_oc={idOC}")
            End If
        Catch ex As Exception
            EventLogHelper.LogError("Error al cargar orden de compra en recepción", ex, $"id_oc={idOC}")
            ' Exceptions become the failure reason, so the user sees the cause in the warning that
            ' CerrarSiLaCargaFallo shows.
            _motivoCargaFallida = $"Error al cargar la orden de compra: {ex.Message}"
        End Try
    End Sub

    ''' <summary>
    ''' Picks the type of a new receipt from the non-rejected history. With no such receipts the
    ''' type is PARCIAL. If any of them is TOTAL, the type is COMPLEMENTARIA. Otherwise the type is
    ''' COMPLEMENTARIA only when every order line has been fully received.
    ''' </summary>
    Private Sub DeterminarTipoRecepcionAutomatico()
        Try
            Dim recepcionesActivas = _historialRecepciones.Where(Function(r) r.EstadoRecepcion <> "RECHAZADA").ToList()

            If recepcionesActivas.Count = 0 Then
                cboTipoRecepcion.SelectedItem = "PARCIAL"
                Return
            End If

            Dim tieneTotal As Boolean = recepcionesActivas.Any(Function(r) r.TipoRecepcion = "TOTAL")
            If tieneTotal Then
                cboTipoRecepcion.SelectedItem = "COMPLEMENTARIA"
                Return
            End If

            ' Only received quantities count toward completeness here, unlike the pending
            ' calculation, which also subtracts rejected units. A line with 10 ordered and 6 plus
            ' 4 received makes the new receipt COMPLEMENTARIA.
            Dim cantidadTotalRecibida As New Dictionary(Of Integer, Decimal)()

            ' Received quantities are summed per order line across all active receipts, because
            ' one line can be delivered over several receipts.
            For Each recepcion In recepcionesActivas
                For Each detalle In recepcion.Detalles
                    If Not cantidadTotalRecibida.ContainsKey(detalle.IdDetalleOC) Then
                        cantidadTotalRecibida(detalle.IdDetalleOC) = 0
                    End If
                    cantidadTotalRecibida(detalle.IdDetalleOC) += detalle.CantidadRecibida
                Next
            Next

            ' Starts as True, so an order with no lines and at least one active receipt is
            ' classified as COMPLEMENTARIA.
            Dim completamenteRecibido As Boolean = True
            For Each detalleOC In _ordenCompra.Detalles
                Dim cantidadRecibida As Decimal = 0
                If cantidadTotalRecibida.ContainsKey(detalleOC.IdDetalle) Then
                    cantidadRecibida = cantidadTotalRecibida(detalleOC.IdDetalle)
                End If

                ' The first line that is short stops the check. For example, with lines ordered 10
                ' and 5 and received 10 and 3, the second line fails and the type is PARCIAL.
                If cantidadRecibida < detalleOC.Cantidad Then
                    completamenteRecibido = False
                    Exit For
                End If
            Next

            cboTipoRecepcion.SelectedItem = If(completamenteRecibido, "COMPLEMENTARIA", "PARCIAL")
        Catch ex As Exception
            EventLogHelper.LogError("Error al determinar tipo de recepción", ex, _ordenCompra?.NumeroOC)
            Debug.WriteLine($"Error al determinar tipo de recepción: {ex.Message}")
            ' On any error the combo falls back to index 0, which is PARCIAL given the order set
            ' in InicializarControles.
            cboTipoRecepcion.SelectedIndex = 0
        End Try
    End Sub

    ''' <summary>
    ''' Carga el historial de recepciones de la orden de compra
    ''' </summary>
    ''' <param name="idOC">ID de la orden de compra</param>
    Private Sub CargarHistorialRecepciones(idOC As Integer)
        ' Rebuilds _historialRecepciones from the order's receipts, newest first. It loads each
        ' receipt's lines with a separate ObtenerDetallesRecepcion call, and then refreshes both
        ' the summary label and the processed-percentage label from the new list.
        Try
            ' Consultar recepciones
            Dim consulta As String = "SELECT r.* FROM tbl_oc_recepciones r WHERE r.id_oc = @id_oc ORDER BY r.fecha_recepcion DESC"
            Dim parametros As MySql.Data.MySqlClient.MySqlParameter() = {
            MySqlParameterHelper.CreateIntParameter("@id_oc", idOC)
        }

            Dim resultado As DataTable = DatabaseHelper.ExecuteQuery(consulta, parametros)

            ' The list is cleared only after the query succeeds, so a failed query keeps the
            ' previous history; clearing also stops a reload from adding duplicates.
            _historialRecepciones.Clear()

            ' Procesar recepciones
            For Each row As DataRow In resultado.Rows
                Dim recepcion As New Recepcion With {
                .IdRecepcion = Convert.ToInt32(row("id_recepcion")),
                .IdOC = Convert.ToInt32(row("id_oc")),
                .NumeroRecepcion = row("numero_recepcion").ToString(),
                .FechaRecepcion = Convert.ToDateTime(row("fecha_recepcion")),
                .TipoRecepcion = row("tipo_recepcion").ToString(),
                .EstadoRecepcion = row("estado_recepcion").ToString()
            }
                ' Nullable columns are checked with IsNull and map to Nothing. Columns converted
                ' directly, such as fecha_creacion, throw InvalidCastException on a NULL, which
                ' ends the whole load in the Catch and leaves the list holding only the receipts
                ' added so far. usuario_recepcion instead turns a NULL into an empty string
                ' through ToString.
                recepcion.Observaciones = If(row.IsNull("observaciones"), Nothing, row("observaciones").ToString())
                recepcion.UsuarioRecepcion = row("usuario_recepcion").ToString()
                recepcion.AlmacenDestino = If(row.IsNull("almacen_destino"), Nothing, row("almacen_destino").ToString())
                recepcion.NumeroFactura = If(row.IsNull("numero_factura"), Nothing, row("numero_factura").ToString())
                recepcion.FechaFactura = If(row.IsNull("fecha_factura"), CType(Nothing, Date?), Convert.ToDateTime(row("fecha_factura")))
                recepcion.FechaCreacion = Convert.ToDateTime(row("fecha_creacion"))
                recepcion.FechaVerificacion = If(row.IsNull("fecha_verificacion"), CType(Nothing, Date?), Convert.ToDateTime(row("fecha_verificacion")))
                recepcion.UsuarioVerificacion = If(row.IsNull("usuario_verificacion"), Nothing, row("usuario_verificacion").ToString())

                recepcion.Detalles = ObtenerDetallesRecepcion(recepcion.IdRecepcion)

                _historialRecepciones.Add(recepcion)
            Next

            ' Both refreshes run after the loop so they read the complete new list.
            MostrarResumenHistorial()
            CalcularEstadoOC()
        Catch ex As Exception
            EventLogHelper.LogError("Error al cargar historial de recepciones", ex, $"id_oc={idOC}")
            ' This error is only shown in the main form's status strip and does not set
            ' _motivoCargaFallida, so the form stays open with an empty or partial history.
            MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, $"Error al cargar historial de recepciones: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' Calcula el estado global de la OC basado en las recepciones
    ''' </summary>
    Private Sub CalcularEstadoOC()
        ' Shows what share of the ordered quantity has been processed, counting received plus
        ' rejected units from the non-rejected receipts. For example, 20 ordered, 12 received and
        ' 3 rejected give 15 / 20 * 100 = 75.0%. The value can go above 100 when more than the
        ' ordered amount is processed, and it stays 0 when nothing was ordered, which avoids a
        ' division by zero.
        Try
            If _ordenCompra Is Nothing Then Return

            ' Calcular cantidades totales solicitadas, recibidas y rechazadas
            Dim cantidadTotalSolicitada As Decimal = _ordenCompra.Detalles.Sum(Function(d) d.Cantidad)

            Dim cantidadTotalRecibida As Decimal = 0
            Dim cantidadTotalRechazada As Decimal = 0

            For Each recepcion In _historialRecepciones
                If recepcion.EstadoRecepcion <> "RECHAZADA" Then
                    For Each detalle In recepcion.Detalles
                        cantidadTotalRecibida += detalle.CantidadRecibida
                        cantidadTotalRechazada += detalle.CantidadRechazada
                    Next
                End If
            Next

            ' Calcular porcentaje procesado (recibido + rechazado)
            Dim cantidadProcesada As Decimal = cantidadTotalRecibida + cantidadTotalRechazada
            Dim porcentajeProcesado As Decimal = 0

            If cantidadTotalSolicitada > 0 Then
                porcentajeProcesado = (cantidadProcesada / cantidadTotalSolicitada) * 100
            End If

            ' Actualizar etiqueta de información
            If lblInfoOC IsNot Nothing Then
                ' N1 formats the percentage with one decimal using the current culture.
                lblInfoOC.Text = $"OC: {_ordenCompra.NumeroOC} | Estado: {_ordenCompra.Estado} | Procesado: {porcentajeProcesado:N1}%"
                lblInfoOC.Visible = True
            End If

            Debug.WriteLine($"Cálculo estado OC - Recibido: {cantidadTotalRecibida}, Rechazado: {cantidadTotalRechazada}, Solicitado: {cantidadTotalSolicitada}, Porcentaje: {porcentajeProcesado:N1}%")

        Catch ex As Exception
            EventLogHelper.LogError("Error al calcular estado de OC", ex, _ordenCompra?.NumeroOC)
            Debug.WriteLine($"Error al calcular estado OC: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Muestra resumen del historial de recepciones
    ''' </summary>
    Private Sub MostrarResumenHistorial()
        ' Unlike CalcularEstadoOC, the percentage here counts received units only, and rejected
        ' units are shown as an absolute quantity. With 20 ordered, 12 received and 3 rejected,
        ' the label reads 60.0% received and 3.00 rejected. The label is hidden when there are no
        ' active receipts.
        Try
            Dim recepcionesActivas = _historialRecepciones.Where(Function(r) r.EstadoRecepcion <> "RECHAZADA").ToList()

            ' Mostrar porcentaje recibido y rechazado si hay recepciones activas
            If recepcionesActivas.Count > 0 Then
                Dim cantidadTotalSolicitada As Decimal = _ordenCompra.Detalles.Sum(Function(d) d.Cantidad)

                Dim cantidadTotalRecibida As Decimal = 0
                Dim cantidadTotalRechazada As Decimal = 0

                For Each recepcion In recepcionesActivas
                    For Each detalle In recepcion.Detalles
                        cantidadTotalRecibida += detalle.CantidadRecibida
                        cantidadTotalRechazada += detalle.CantidadRechazada
                    Next
                Next

                Dim porcentajeRecibido As Decimal = 0
                If cantidadTotalSolicitada > 0 Then
                    porcentajeRecibido = (cantidadTotalRecibida / cantidadTotalSolicitada) * 100
                End If

                If LblPorcentajeRecibido IsNot Nothing Then
                    LblPorcentajeRecibido.Text = $"Total Recibido: {porcentajeRecibido:N1}% | Rechazado: {cantidadTotalRechazada:N2}"
                    LblPorcentajeRecibido.Visible = True
                End If
            Else
                If LblPorcentajeRecibido IsNot Nothing Then
                    LblPorcentajeRecibido.Visible = False
                End If
            End If
        Catch ex As Exception
            EventLogHelper.LogError("Error al mostrar resumen de historial", ex, _ordenCompra?.NumeroOC)
            Debug.WriteLine($"Error al mostrar resumen de historial: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Carga una recepción existente y su orden de compra
    ''' </summary>
    Private Sub CargarRecepcion(idRecepcion As Integer)
        ' Loads an existing receipt, then its order through CargarOrdenCompra, then fills the
        ' controls. When _esNuevo is False, CargarOrdenCompra skips the state check and the line
        ' rebuild, so the grid shows the stored lines. A missing receipt or an exception is
        ' recorded in _motivoCargaFallida.
        Try
            _recepcion = ObtenerRecepcionPorId(idRecepcion)

            If _recepcion IsNot Nothing Then
                ' Cargar la orden de compra correspondiente
                CargarOrdenCompra(_recepcion.IdOC)

                ' Mostrar datos de la recepción
                MostrarDatosRecepcion()

                ' Inicialmente, los controles principales están deshabilitados
                HabilitarEdicion(False)
            Else
                _motivoCargaFallida = $"No se encontró la recepción (id {idRecepcion})."
                EventLogHelper.LogInfo("EditarRecepción: recepción no encontrada", $"id_recepcion={idRecepcion}")
            End If
        Catch ex As Exception
            EventLogHelper.LogError("Error al cargar recepción", ex, $"id_recepcion={idRecepcion}")
            _motivoCargaFallida = $"Error al cargar la recepción: {ex.Message}"
        End Try
    End Sub

    ''' <summary>
    ''' Inicializa una nueva recepción
    ''' </summary>
    Private Sub InicializarRecepcionNueva()
        ' Creates an unsaved receipt from the current control values. IdRecepcion 0 marks it as
        ' new, and PARCIAL and BORRADOR are used when the combos have no selection.
        Try
            ' Crear nueva instancia de recepción
            _recepcion = New Recepcion() With {
            .IdRecepcion = 0,
            .NumeroRecepcion = txtNumeroRecepcion.Text,
            .FechaRecepcion = dtpFechaRecepcion.Value,
            .TipoRecepcion = If(cboTipoRecepcion.SelectedItem IsNot Nothing, cboTipoRecepcion.SelectedItem.ToString(), "PARCIAL"),
            .EstadoRecepcion = If(cboEstadoRecepcion.SelectedItem IsNot Nothing, cboEstadoRecepcion.SelectedItem.ToString(), "BORRADOR"),
            .UsuarioRecepcion = BDTools._usuarioLogueado,
            .FechaCreacion = Date.Now,
            .Detalles = New List(Of DetalleRecepcion)()
        }

            ' Si hay OC seleccionada, asignar ID
            If _ordenCompra IsNot Nothing Then
                ' Without a loaded order, IdOC keeps the default value of its type.
                _recepcion.IdOC = _ordenCompra.IdOC
            End If
        Catch ex As Exception
            EventLogHelper.LogError("Error al inicializar recepción", ex, Nothing)
            MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, $"Error al inicializar recepción: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' Inicializa los detalles de la recepción con los datos de la OC
    ''' </summary>
    Private Sub InicializarDetallesRecepcion()
        ' Replaces the receipt's lines with one line per order line. Each line's pending quantity
        ' is the ordered quantity minus what non-rejected receipts already received and rejected.
        ' For example, 10 ordered with 6 received and 1 rejected earlier leave 3 pending. A TOTAL
        ' receipt prefills 3 as received; any other type starts at 0.
        Try
            If _recepcion Is Nothing Then
                MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, "No se ha inicializado la recepción.", MessageBoxEffects.MessageType.ErrorType)
                Return
            End If

            If _ordenCompra IsNot Nothing AndAlso _ordenCompra.Detalles IsNot Nothing Then
                ' Limpiar detalles existentes
                _recepcion.Detalles = New List(Of DetalleRecepcion)()

                ' Calcular cantidades recibidas previamente
                Dim cantidadRecibidaPrevia As New Dictionary(Of Integer, Decimal)()
                Dim cantidadRechazadaPrevia As New Dictionary(Of Integer, Decimal)()

                For Each recepcion In _historialRecepciones
                    If recepcion.EstadoRecepcion <> "RECHAZADA" Then
                        For Each detalle In recepcion.Detalles
                            If Not cantidadRecibidaPrevia.ContainsKey(detalle.IdDetalleOC) Then
                                cantidadRecibidaPrevia(detalle.IdDetalleOC) = 0
                            End If
                            cantidadRecibidaPrevia(detalle.IdDetalleOC) += detalle.CantidadRecibida

                            If Not cantidadRechazadaPrevia.ContainsKey(detalle.IdDetalleOC) Then
                                cantidadRechazadaPrevia(detalle.IdDetalleOC) = 0
                            End If
                            cantidadRechazadaPrevia(detalle.IdDetalleOC) += detalle.CantidadRechazada
                        Next
                    End If
                Next

                ' Crear detalles de recepción
                For Each detalleOC In _ordenCompra.Detalles
                    Dim cantidadPreviaRecibida As Decimal = 0
                    Dim cantidadPreviaRechazada As Decimal = 0

                    If cantidadRecibidaPrevia.ContainsKey(detalleOC.IdDetalle) Then
                        cantidadPreviaRecibida = cantidadRecibidaPrevia(detalleOC.IdDetalle)
                    End If

                    If cantidadRechazadaPrevia.ContainsKey(detalleOC.IdDetalle) Then
                        cantidadPreviaRechazada = cantidadRechazadaPrevia(detalleOC.IdDetalle)
                    End If

                    ' Pending can be zero or negative when earlier receipts reached or passed the
                    ' ordered amount; the > 0 check then leaves the received quantity at 0 even
                    ' for TOTAL.
                    Dim cantidadPendiente As Decimal = detalleOC.Cantidad - cantidadPreviaRecibida - cantidadPreviaRechazada
                    Dim cantidadRecibida As Decimal = 0

                    If cantidadPendiente > 0 AndAlso _recepcion.TipoRecepcion = "TOTAL" Then
                        cantidadRecibida = cantidadPendiente
                    End If

                    Dim detalleRecepcion As New DetalleRecepcion() With {
                    .IdDetalleRecepcion = 0,
                    .IdDetalleOC = detalleOC.IdDetalle,
                    .CodigoProducto = detalleOC.CodigoProducto,
                    .Descripcion = detalleOC.Descripcion,
                    .PrecioUnitario = detalleOC.PrecioUnitario,
                    .CantidadSolicitada = detalleOC.Cantidad,
                    .CantidadRecibida = cantidadRecibida,
                    .CantidadRechazada = 0,
                    .CondicionesEntrega = "BUEN_ESTADO"
                }

                    ' The previous and pending quantities travel with the line in its
                    ' extra-properties dictionary, since DetalleRecepcion holds them in no field
                    ' of its own here.
                    AñadirPropiedadesAdicionalesDetalle(detalleRecepcion, cantidadPreviaRecibida, cantidadPreviaRechazada, cantidadPendiente)
                    _recepcion.Detalles.Add(detalleRecepcion)
                Next

                ' The grid is refilled only after every line has been added.
                CargarDetallesRecepcion()
            Else
                MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, "No se encontraron detalles en la orden de compra.", MessageBoxEffects.MessageType.Warning)
            End If
        Catch ex As Exception
            EventLogHelper.LogError("Error al inicializar detalles de recepción", ex, _ordenCompra?.NumeroOC)
            MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, $"Error al inicializar detalles: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the previous received and rejected quantities, the pending quantity and a maximum
    ''' allowed quantity under fixed keys, creating the dictionary when needed. The maximum is
    ''' recomputed from CantidadSolicitada, which equals the pending value when called from
    ''' InicializarDetallesRecepcion. A repeated call overwrites the existing keys.
    ''' </summary>
    Private Sub AñadirPropiedadesAdicionalesDetalle(ByRef detalle As DetalleRecepcion,
                                                     cantidadPreviaRecibida As Decimal,
                                                     cantidadPreviaRechazada As Decimal,
                                                     cantidadPendiente As Decimal)
        If detalle.PropiedadesAdicionales Is Nothing Then
            detalle.PropiedadesAdicionales = New Dictionary(Of String, Object)()
        End If
        detalle.PropiedadesAdicionales("CantidadPreviaRecibida") = cantidadPreviaRecibida
        detalle.PropiedadesAdicionales("CantidadPreviaRechazada") = cantidadPreviaRechazada
        detalle.PropiedadesAdicionales("CantidadPendiente") = cantidadPendiente
        detalle.PropiedadesAdicionales("MaximoPermitido") =
            detalle.CantidadSolicitada - cantidadPreviaRecibida - cantidadPreviaRechazada
    End Sub

    ''' <summary>
    ''' Obtiene el valor de una propiedad adicional con manejo de nulos
    ''' </summary>
    Private Function ObtenerPropiedadDetalle(detalle As DetalleRecepcion, propiedad As String) As Decimal
        ' Returns 0 when the dictionary or the key is absent, so lines that never went through
        ' AñadirPropiedadesAdicionalesDetalle read as having no previous or pending quantity. A
        ' stored value that is not numeric makes Convert.ToDecimal throw.
        If detalle.PropiedadesAdicionales IsNot Nothing AndAlso detalle.PropiedadesAdicionales.ContainsKey(propiedad) Then
            Return Convert.ToDecimal(detalle.PropiedadesAdicionales(propiedad))
        End If
        Return 0
    End Function


    ''' <summary>
    ''' Muestra los datos de la orden de compra en los controles
    ''' </summary>
    Private Sub MostrarDatosOrdenCompra()
        ' Reads _ordenCompra without a null check; CargarOrdenCompra calls this only after
        ' confirming the order exists. When the order has no supplier, the supplier box shows N/A.
        Try
            txtNumeroOC.Text = _ordenCompra.NumeroOC
            txtProveedor.Text = If(_ordenCompra.Proveedor IsNot Nothing, _ordenCompra.Proveedor.Nombre, "N/A")
            txtEstadoOC.Text = _ordenCompra.Estado
        Catch ex As Exception
            EventLogHelper.LogError("Error al mostrar datos de OC en recepción", ex, _ordenCompra?.NumeroOC)
            Debug.WriteLine($"Error al mostrar datos de OC: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Muestra los datos de la recepción en los controles
    ''' </summary>
    Private Sub MostrarDatosRecepcion()
        ' Copies the stored receipt into the controls and falls back to defaults for values the
        ' controls cannot show. It then refills the grid from _recepcion.Detalles.
        Try
            ' Validar que _recepcion no sea nulo
            If _recepcion Is Nothing Then
                MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, "La recepción no está inicializada.", MessageBoxEffects.MessageType.ErrorType)
                Return
            End If

            txtIdRecepcion.Text = _recepcion.IdRecepcion.ToString()
            txtNumeroRecepcion.Text = _recepcion.NumeroRecepcion

            ' Establecer fecha asegurándose de que sea válida
            If _recepcion.FechaRecepcion > dtpFechaRecepcion.MinDate Then
                dtpFechaRecepcion.Value = _recepcion.FechaRecepcion
            Else
                dtpFechaRecepcion.Value = Date.Now
            End If

            ' Seleccionar tipo de recepción en el combo
            If cboTipoRecepcion.Items.Contains(_recepcion.TipoRecepcion) Then
                cboTipoRecepcion.SelectedItem = _recepcion.TipoRecepcion
            Else
                cboTipoRecepcion.SelectedIndex = 0
            End If

            ' Seleccionar estado de recepción en el combo
            If cboEstadoRecepcion.Items.Contains(_recepcion.EstadoRecepcion) Then
                cboEstadoRecepcion.SelectedItem = _recepcion.EstadoRecepcion
            Else
                cboEstadoRecepcion.SelectedIndex = 0
            End If

            ' Cargar almacén destino en el combobox editable
            CargarAlmacenDestinoSilencioso()

            txtUsuarioRecepcion.Text = _recepcion.UsuarioRecepcion
            ' The two-argument If returns the empty string when the stored value is Nothing.
            txtNumeroFactura.Text = If(_recepcion.NumeroFactura, "")

            ' Establecer fecha de factura
            If _recepcion.FechaFactura.HasValue AndAlso _recepcion.FechaFactura.Value > dtpFechaFactura.MinDate Then
                dtpFechaFactura.Value = _recepcion.FechaFactura.Value
            Else
                dtpFechaFactura.Value = Date.Now
            End If

            txtObservaciones.Text = If(_recepcion.Observaciones, "")

            ' Cargar detalles de la recepción
            CargarDetallesRecepcion()
        Catch ex As Exception
            EventLogHelper.LogError("Error al mostrar datos de recepción", ex, $"id_recepcion={_recepcion?.IdRecepcion}")
            MessageBoxEffects.ShowMessageToolsTrip(My.Forms.Main.LblMensaje, $"Error al mostrar datos de recepción: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

End Class
