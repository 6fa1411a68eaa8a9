' Turns loose grid and query values into numbers, runs the form's load sequence, and manages the
' history of cash assignments that make up a petty-cash box's delivered amount. LblNumero.Text
' holds the box id; IdCajaActual reads it, and every database step treats 0 as a box not yet
' saved. _formLoaded and _estadoCargado are shared state: the sync step does nothing until loading
' finishes, and migration and sync run only while the box is editable. Adding or deleting an
' assignment always ends by reloading the history and then writing the sum of the amounts back to
' TxtEntregado and to the header's MontoEntregado.
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Imports System.Web
Imports Qios.DevSuite.Components
Imports MySql.Data.MySqlClient

Partial Public Class CajaChica
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ''' <summary>
    ''' Returns 0 for Nothing, DBNull, blank or unparseable input instead of throwing. It tries the
    ''' current culture first and the invariant culture second, so when both would accept the text
    ''' the current culture wins, and the same string can give different values on machines with
    ''' different regional settings.
    ''' </summary>
    Private Function SafeDecimal(value As Object) As Decimal
        If value Is Nothing OrElse IsDBNull(value) Then Return 0D

        Dim str As String = value.ToString().Trim()
        If str.Length = 0 Then Return 0D

        Dim result As Decimal
        If Decimal.TryParse(str, System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.CurrentCulture, result) Then
            Return result
        End If

        If Decimal.TryParse(str, System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, result) Then
            Return result
        End If

        ' This uses the same style and culture as the first attempt, but with every comma removed
        ' first.
        If Decimal.TryParse(str.Replace(",", ""), result) Then
            Return result
        End If

        Return 0D
    End Function

    ''' <summary>
    ''' Integer.TryParse uses the default integer style, so text with group separators or a decimal
    ''' part ("1,000", "3.0") and values outside the Integer range all give 0.
    ''' </summary>
    Private Function SafeInteger(value As Object) As Integer
        If value Is Nothing OrElse IsDBNull(value) Then Return 0

        Dim str As String = value.ToString().Trim()
        Dim result As Integer
        If Integer.TryParse(str, result) Then
            Return result
        End If
        Return 0
    End Function

    ''' <summary>SafeDecimal as a Double: 0 for Nothing, DBNull, blank or unparseable input.</summary>
    Private Function SafeDouble(value As Object) As Double
        Return Convert.ToDouble(SafeDecimal(value))
    End Function

    'GASTOS
    Private Sub Calculos(ByVal Id As Integer)
        ' Fills the spent and to-return labels from the stored procedure's first result row. It
        ' does this only when exactly one row comes back, and a null column leaves its label
        ' unchanged. The format groups thousands and keeps two decimals, so 1234.5 is shown as
        ' "1,234.50" under the current culture's separators.
        Dim dsTotFactura As New DataSet

        dsTotFactura = BDTools.CargaDS("CALL sp_calculacajachica('" & Id & "')")
        If Not dsTotFactura Is Nothing Then
            If dsTotFactura.Tables.Count > 0 AndAlso dsTotFactura.Tables(0).Rows.Count = 1 Then
                With dsTotFactura.Tables(0).Rows(0)
                    If Not IsDBNull(.Item(0)) Then LblGasto.Text = Format(Convert.ToDecimal(.Item(0)), "##,##0.00")
                    If Not IsDBNull(.Item(1)) Then LblDevolver.Text = Format(Convert.ToDecimal(.Item(1)), "##,##0.00")
                End With
            End If
        End If

        dsTotFactura?.Dispose()

    End Sub

    Private Sub CajaChica_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The validation flags stay off until the end of the load, so changes made in code while
        ' the grid and combos fill are not treated as user edits. The combos and lookup lists are
        ' filled before Cargar, so a loaded record can select values in them.
        If DesignMode Then Exit Sub

        _formLoaded = False
        _cellValidatingActive = False
        InicializarControlesExtra()
        CargarTiposDocumentoSincrono(0)
        ConfigurarDataGridViewCompleto()
        Call Conexion.Cargar_Combo(dtmoneda, "SELECT id, Descripcion FROM tbl_monedas WHERE estado=1")

        ' Cargar datos enriquecidos
        CargarProveedores()
        CargarCentrosCosto()
        CargarGestores()
        PoblarEstados()

        ' Enlazar manejador de evento para el cambio de estado
        AddHandler cbEstado.SelectedIndexChanged, AddressOf cbEstado_SelectedIndexChanged

        ' The state is set to draft before any record is loaded, so a form with no saved box
        ' starts as an editable draft.
        SeleccionarEstado(CajaChicaEstados.EST_BORRADOR)
        _estadoCargado = CajaChicaEstados.EST_BORRADOR

        Dim ID As Integer
        ' IsNumeric accepts text that Integer.TryParse rejects. For example, "12.5" passes the
        ' outer test and fails the inner one, so nothing is loaded and no placeholder row is added
        ' either.
        If Not String.IsNullOrEmpty(LblNumero.Text) AndAlso IsNumeric(LblNumero.Text) Then
            If Integer.TryParse(LblNumero.Text, ID) Then
                ' Actualiza los elementos de la GUI desde la clase de datos
                MGrid.EditMode = DataGridViewEditMode.EditProgrammatically ' Desactivar temporalmente
                Cargar(ID)
                MGrid.EditMode = DataGridViewEditMode.EditOnEnter ' Reactivar después de la carga
                Application.DoEvents()

                ' Each cell that has a value is reset to the grid's default colour and font, so no
                ' styling applied while the data was loading is carried over.
                For Each Row As DataGridViewRow In MGrid.Rows
                    For Each Cell As DataGridViewCell In Row.Cells
                        If Cell.Value IsNot Nothing Then
                            Cell.Style.ForeColor = MGrid.DefaultCellStyle.ForeColor
                            Cell.Style.Font = MGrid.DefaultCellStyle.Font
                        End If
                    Next
                Next
                MGrid.Refresh()
            End If
        Else
            ' Garantizar al menos una fila visible para que el menú contextual funcione
            MGrid.Rows.Add()
            ' A new box gets one placeholder row, so the grid's context menu has a row to act on.
            EstablecerValorCelda(0, COL_DESCRIPCION, "(Vacío - Sin documento)")
        End If
        LblGasto.ForeColor = Color.FromArgb(0, 100, 0)
        LblDevolver.ForeColor = Color.Blue

        ' Both flags are turned on here, before the assignment steps below, because
        ' ActualizarMontoEntregadoDesdeAsignaciones returns at once while _formLoaded is False.
        _formLoaded = True
        _cellValidatingActive = True

        ' Asegurar que existe la tabla para asignaciones de monto
        EnsureTablaAsignacionesExists()
        ' The order of these steps matters. The table must exist before the migration counts its
        ' rows, and the migrated row must exist before the history is shown and summed.
        MigrarMontoEntregadoLegacy()

        ' Cargar historial de asignaciones y sincronizar monto entregado
        CargarAsignacionesHistoricas()
        ActualizarMontoEntregadoDesdeAsignaciones()

        ' Primer pintado del estado SIRE en las filas precargadas (si las hay)
        PintarEstadoSire()
    End Sub


    '=== Manejo de asignaciones de monto entregado ===

    Private Function IdCajaActual() As Integer
        ' Returns 0 for an empty or non-integer label. Callers use 0 to skip every database step
        ' that needs a saved box.
        Dim result As Integer
        If Integer.TryParse(LblNumero.Text, result) Then Return result
        Return 0
    End Function

    ''' <summary>Assignments can be added only while the box is in an editable state.</summary>
    Private Function PuedeEditarAsignaciones() As Boolean
        Return CajaChicaEstados.EsEditable(_estadoCargado)
    End Function

    ''' <summary>
    ''' Id of the open cash register (tbl_cajah, Estado 0) of that series, the newest if there are
    ''' several; 0 when none is open.
    ''' </summary>
    Private Function GetIdCajaFromSerie(serie As Integer) As Integer
        Dim r As Object = DatabaseHelper.ExecuteScalar(
            "SELECT id FROM tbl_cajah WHERE serie = @serie AND Estado = 0 ORDER BY id DESC LIMIT 1",
            MySqlParameterHelper.CreateParameter("@serie", serie))
        Return SafeInteger(r)
    End Function

    ''' <summary>
    ''' Binds the assignment grid to the box's rows, newest first. The origen column is built in
    ''' SQL: a row with no id_cajah shows 'Externo', and any other row shows 'Caja nro ' followed by
    ''' caja_serie. Any error is logged, and the grid keeps whatever it showed before.
    ''' </summary>
    Private Sub CargarAsignacionesHistoricas()
        Try
            Dim idcaja As Integer = IdCajaActual()
            If idcaja = 0 Then
                DgvAsignaciones.DataSource = Nothing
                Return
            End If

            Dim dt As DataTable = DatabaseHelper.ExecuteQuery(
                "SELECT id, fecha, monto, tipo, " &
                "CASE WHEN id_cajah IS NULL THEN 'Externo' ELSE CONCAT('Caja nro ', caja_serie) END AS origen, " &
                "descripcion, usuario, id_cajah, cajad_sec " &
                "FROM tbl_cajachica_asignaciones WHERE id_caja = @idcaja " &
                "ORDER BY fecha DESC, id DESC",
                MySqlParameterHelper.CreateParameter("@idcaja", idcaja))

            ' The table is wrapped in a DataSet only so that a Nothing result can be detected as
            ' zero tables and the grid unbound.
            Dim ds As New DataSet
            If dt IsNot Nothing Then ds.Tables.Add(dt)
            If ds.Tables.Count = 0 Then
                DgvAsignaciones.DataSource = Nothing
                Return
            End If

            '--- Añadir fila virtual "Saldo anterior" (no se persiste, solo muestra saldo
            ' no descuadrado de cajas cerradas del mismo gestor) ---
            Try
                ' Adds a display-only first row that carries over the SaldoaDevolver of the same
                ' manager's other boxes in state 3. For example, two such boxes with 50 and -20
                ' give a row of 30 described as carried from 2 boxes. A net zero still shows a row
                ' whenever at least one box exists. The row is never saved, and
                ' ObtenerUltimoSaldoAsignaciones sums the table rather than the grid, so this
                ' amount never reaches TxtEntregado.
                Dim gestorActual As String = ObtenerGestorParaGuardar()
                If Not String.IsNullOrWhiteSpace(gestorActual) Then
                    Dim sqlPrev As String =
                        "SELECT IFNULL(SUM(SaldoaDevolver),0), COUNT(*) FROM tbl_cajachicah " &
                        "WHERE Gestor=@gestor AND estado=3 AND id <> " & idcaja
                    Dim dtPrev As DataTable = DatabaseHelper.ExecuteQuery(sqlPrev,
                        MySqlParameterHelper.CreateParameter("@gestor", gestorActual))
                    If dtPrev IsNot Nothing AndAlso dtPrev.Rows.Count > 0 Then
                        Dim saldoAnterior As Decimal = SafeDecimal(dtPrev.Rows(0)(0))
                        Dim cajasAnteriores As Integer = SafeInteger(dtPrev.Rows(0)(1))
                        If saldoAnterior <> 0 OrElse cajasAnteriores > 0 Then
                            Dim dtView As DataTable = ds.Tables(0)
                            ' Every column is made nullable because the virtual row leaves id,
                            ' fecha, id_cajah and cajad_sec null. A DBNull id is what the delete
                            ' handler checks to refuse deleting this row.
                            For Each col As DataColumn In dtView.Columns
                                col.AllowDBNull = True
                            Next
                            Dim rowSaldo As DataRow = dtView.NewRow()
                            rowSaldo("id") = DBNull.Value
                            rowSaldo("fecha") = DBNull.Value
                            rowSaldo("monto") = saldoAnterior
                            rowSaldo("tipo") = "Saldo anterior"
                            rowSaldo("origen") = ""
                            rowSaldo("descripcion") = $"Arrastrado de {cajasAnteriores} caja(s) cerrada(s) del gestor"
                            rowSaldo("usuario") = ""
                            dtView.Rows.InsertAt(rowSaldo, 0)
                        End If
                    End If
                End If
            Catch exSaldo As Exception
                ' A failure here only loses the virtual row; the real assignments are still bound
                ' below.
                EventLogHelper.LogError("CajaChica: no se pudo calcular saldo anterior", exSaldo)
            End Try

            DgvAsignaciones.DataSource = ds.Tables(0)

            ' Configurar columnas
            If DgvAsignaciones.Columns.Contains("fecha") Then
                ' Each column is checked by name before it is configured, so a query that returns
                ' fewer columns does not throw here.
                DgvAsignaciones.Columns("fecha").HeaderText = "Fecha"
                DgvAsignaciones.Columns("fecha").DefaultCellStyle.Format = "dd/MM/yyyy HH:mm"
                DgvAsignaciones.Columns("fecha").Width = 130
            End If
            If DgvAsignaciones.Columns.Contains("monto") Then
                DgvAsignaciones.Columns("monto").DefaultCellStyle.Format = "N2"
                DgvAsignaciones.Columns("monto").Width = 90
                DgvAsignaciones.Columns("monto").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            End If
            If DgvAsignaciones.Columns.Contains("tipo") Then
                DgvAsignaciones.Columns("tipo").Width = 85
            End If
            If DgvAsignaciones.Columns.Contains("origen") Then
                DgvAsignaciones.Columns("origen").HeaderText = "Origen"
                DgvAsignaciones.Columns("origen").Width = 95
            End If
            If DgvAsignaciones.Columns.Contains("usuario") Then
                DgvAsignaciones.Columns("usuario").Width = 90
            End If
            If DgvAsignaciones.Columns.Contains("descripcion") Then
                DgvAsignaciones.Columns("descripcion").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            End If
            ' Ocultar columnas internas (id, id_cajah, cajad_sec)
            If DgvAsignaciones.Columns.Contains("id") Then
                DgvAsignaciones.Columns("id").Visible = False
            End If
            If DgvAsignaciones.Columns.Contains("id_cajah") Then
                DgvAsignaciones.Columns("id_cajah").Visible = False
            End If
            If DgvAsignaciones.Columns.Contains("cajad_sec") Then
                DgvAsignaciones.Columns("cajad_sec").Visible = False
            End If

            ' Siempre solo lectura (no se puede modificar en la grilla)
            DgvAsignaciones.ReadOnly = True
            ' The grid is read-only, so the delete button column is the only way a user can change
            ' the assignments from it.
            DgvAsignaciones.AllowUserToAddRows = False
            DgvAsignaciones.AllowUserToDeleteRows = False

            ' Agregar columna de eliminación (solo si no existe)
            If Not DgvAsignaciones.Columns.Contains("colEliminarAsig") Then
                ' The name check keeps repeated reloads from adding a second delete button column.
                Dim colEliminar As New DataGridViewButtonColumn()
                colEliminar.Name = "colEliminarAsig"
                colEliminar.HeaderText = ""
                colEliminar.Text = "🗑 Eliminar"
                colEliminar.Width = 80
                colEliminar.UseColumnTextForButtonValue = True
                colEliminar.DefaultCellStyle.BackColor = Color.FromArgb(220, 53, 69)
                colEliminar.DefaultCellStyle.ForeColor = Color.White
                colEliminar.FlatStyle = FlatStyle.Flat
                DgvAsignaciones.Columns.Add(colEliminar)
            End If

        Catch ex As Exception
            EventLogHelper.LogError("CajaChica: error al cargar asignaciones", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Turns a header MontoEntregado recorded outside the assignment table into a single
    ''' 'Asignación' row dated on TxtDesde's date. It runs only for a saved, editable box that has
    ''' no assignment rows yet, so once a row exists every later call returns early and the amount
    ''' is never copied twice. A zero, negative or unconvertible amount is not migrated.
    ''' </summary>
    Private Sub MigrarMontoEntregadoLegacy()
        Try
            Dim idcaja As Integer = IdCajaActual()
            If idcaja = 0 Then Exit Sub
            ' Solo migrar en estado editable (evita duplicar el saldo inicial al recargar una caja cerrada/arqueada)
            If Not CajaChicaEstados.EsEditable(_estadoCargado) Then Exit Sub

            Dim qCount As String = "SELECT COUNT(*) FROM tbl_cajachica_asignaciones WHERE id_caja = @id"
            Dim countObj As Object = DatabaseHelper.ExecuteScalar(qCount, MySqlParameterHelper.CreateParameter("@id", idcaja))

            If countObj IsNot Nothing AndAlso Convert.ToInt64(countObj) > 0 Then Return

            Dim qMontoVal As String = "SELECT IFNULL(MontoEntregado, 0) FROM tbl_cajachicah WHERE id = @id"
            Dim montoObj As Object = DatabaseHelper.ExecuteScalar(qMontoVal, MySqlParameterHelper.CreateParameter("@id", idcaja))

            Dim montoAnterior As Decimal = 0
            Try
                If montoObj IsNot Nothing Then montoAnterior = Convert.ToDecimal(montoObj)
            Catch
                montoAnterior = 0
            End Try

            If montoAnterior > 0 Then
                DatabaseHelper.ExecuteNonQuery(
                    "INSERT INTO tbl_cajachica_asignaciones (id_caja, fecha, monto, tipo, descripcion, usuario) VALUES (@id, @fecha, @monto, 'Asignación', 'Asignación inicial (migrada)', @usuario)",
                    MySqlParameterHelper.CreateParameter("@id", idcaja),
                    MySqlParameterHelper.CreateParameter("@usuario", UsuarioAuditoria()),
                    MySqlParameterHelper.CreateParameter("@fecha", TxtDesde.Value.Date),
                    MySqlParameterHelper.CreateDecimalParameter("@monto", montoAnterior))
            End If
        Catch ex As Exception
            EventLogHelper.LogError("CajaChica: error al migrar monto entregado legacy a asignación", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sums every assignment amount, so negative rows reduce the total. It returns 0 when there is
    ''' no saved box or no rows.
    ''' </summary>
    Private Function ObtenerUltimoSaldoAsignaciones() As Decimal
        Dim idcaja As Integer = IdCajaActual()
        If idcaja = 0 Then Return 0
        Dim saldoObj As Object = DatabaseHelper.ExecuteScalar(
            "SELECT IFNULL(SUM(monto),0) FROM tbl_cajachica_asignaciones WHERE id_caja = @idcaja",
            MySqlParameterHelper.CreateParameter("@idcaja", idcaja))
        Dim ultimoSaldo As Decimal = 0
        Decimal.TryParse(If(saldoObj Is Nothing, "0", saldoObj.ToString()), ultimoSaldo)
        Return ultimoSaldo
    End Function

    ''' <summary>
    ''' Copies the assignment total into TxtEntregado and into the header's MontoEntregado. For
    ''' example, rows of 500 and -120 give "380.00" in the text box and 380 in the database. An
    ''' unsaved box still shows the total, which is 0, but nothing is written to the database. A
    ''' saved box that is no longer editable is left untouched.
    ''' </summary>
    Private Sub ActualizarMontoEntregadoDesdeAsignaciones()
        Try
            If Not _formLoaded Then Return

            Dim idcaja As Integer = IdCajaActual()
            ' Solo sincronizar el monto entregado en estado editable (no recalcular una caja cerrada/contabilizada)
            If idcaja > 0 AndAlso Not CajaChicaEstados.EsEditable(_estadoCargado) Then Return

            Dim ultimoSaldo As Decimal = ObtenerUltimoSaldoAsignaciones()

            TxtEntregado.Text = Format(ultimoSaldo, "##,##0.00")

            If idcaja > 0 Then
                DatabaseHelper.ExecuteNonQuery(
                    "UPDATE tbl_cajachicah SET MontoEntregado = @monto WHERE id = @idcaja",
                    MySqlParameterHelper.CreateDecimalParameter("@monto", ultimoSaldo),
                    MySqlParameterHelper.CreateParameter("@idcaja", idcaja))
            End If

        Catch ex As Exception
            EventLogHelper.LogError("CajaChica: error al actualizar monto entregado desde asignaciones", ex)
        End Try
    End Sub

    Private Sub DgvAsignaciones_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DgvAsignaciones.CellContentClick
        ' Clicks on the header row come with a negative row index and are ignored.
        If e.RowIndex < 0 Then Return

        ' Manejar click en botón de eliminar
        If DgvAsignaciones.Columns(e.ColumnIndex).Name = "colEliminarAsig" Then
            Dim idAsignacion = DgvAsignaciones.Rows(e.RowIndex).Cells("id").Value

            ' No se puede borrar el saldo anterior (fila informativa sin id real)
            If idAsignacion Is Nothing OrElse IsDBNull(idAsignacion) Then
                ' Only the virtual carried-balance row has a null id, so this check protects
                ' exactly that row.
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "El 'Saldo anterior' es informativo y no se puede eliminar.", MessageBoxEffects.MessageType.Warning)
                Return
            End If

            Dim rowData = DgvAsignaciones.Rows(e.RowIndex)
            ' Preparar datos de asignación antes de confirmar eliminación
            Dim idCajaOrigen As Integer = SafeInteger(If(DgvAsignaciones.Columns.Contains("id_cajah"), rowData.Cells("id_cajah").Value, Nothing))
            Dim cajadSecOrigen As Integer = SafeInteger(If(DgvAsignaciones.Columns.Contains("cajad_sec"), rowData.Cells("cajad_sec").Value, Nothing))
            Dim origenNombre As String = If(DgvAsignaciones.Columns.Contains("origen"), Convert.ToString(rowData.Cells("origen").Value), "")

            ' Una transferencia de caja a caja solo la revierte un administrador
            Dim autorizadorEliminacion As String = ""
            ' Removing cash that was moved from another box needs an administrator. The current
            ' user's name is used when that user is one; otherwise the name comes from the PIN
            ' prompt. An empty result is logged as a refused attempt and the delete stops.
            If idCajaOrigen > 0 Then
                If CajaChicaEstados.EsAdministradorActual() Then
                    autorizadorEliminacion = If(BDTools._usuarioLogueado, "")
                Else
                    autorizadorEliminacion = CajaChicaEstados.PedirPinAdministrador(Me,
                        "ELIMINARASIGNACIONCAJA",
                        $"Eliminar efectivo transferido desde {origenNombre} (asignación {idAsignacion})")
                    If autorizadorEliminacion.Length = 0 Then
                        Try
                            EventLogHelper.LogInfo("CajaChica: intento NO autorizado de eliminar transferencia de caja",
                                $"asignacion={idAsignacion} origen={origenNombre} id_cajah={idCajaOrigen} usuario={BDTools._usuarioLogueado}")
                        Catch
                        End Try
                        MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "El efectivo transferido desde una caja solo lo puede eliminar un administrador.", MessageBoxEffects.MessageType.Warning)
                        Return
                    End If
                End If
            End If

            ' Confirmar eliminación
            Dim msgEliminar As String = $"¿Eliminar esta asignación (ID: {idAsignacion})?"
            ' The warning about reversing the egress appears only when both the origin box and the
            ' egress position are known, which is the same condition that triggers the reversal.
            If idCajaOrigen > 0 AndAlso cajadSecOrigen > 0 Then
                msgEliminar &= vbCrLf & vbCrLf & $"Se revertirá también el egreso registrado en {origenNombre}."
            End If
            ' The default button is No, so pressing Enter does not delete.
            Dim result = MessageBox.Show(msgEliminar, "Confirmar eliminación", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)
            If result <> DialogResult.Yes Then Return

            ' Eliminar de BD
            Dim tx As MySqlTransaction = Nothing
            Try
                ' The reversal and the delete share one transaction, and the reversal runs first.
                ' If AnularEgreso reports that the origin box is closed, the transaction is rolled
                ' back and the assignment stays in place.
                tx = DatabaseHelper.BeginTransaction()
                ' Primero revertir el egreso si existe (propaga el cambio de caja origen)

                If idCajaOrigen > 0 AndAlso cajadSecOrigen > 0 Then
                    ' Si AnularEgreso devuelve False, es que la caja origen está cerrada.
                    ' En este caso, NO devolvemos el dinero al descuadre porque ya fue arqueado.
                    ' El efectivo debe registrarse como un nuevo "Ingreso" en la caja del día.
                    If Not CajaChicaOrigen.AnularEgreso(tx, idCajaOrigen, cajadSecOrigen) Then
                        DatabaseHelper.RollbackTransaction(tx)
                        tx = Nothing
                        ' Aviso con el nombre real de la caja origen
                        MessageBox.Show($"{origenNombre} ya está cerrada y arqueada: el egreso no se puede revertir desde aquí." & vbCrLf &
                                        "Si corresponde devolver el efectivo, regístrelo como ingreso en la caja del día.",
                                        "Caja cerrada", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return
                    End If
                End If

                ' Recién con el egreso revertido, se borra la asignación (lleva la autorización firmada)
                If idCajaOrigen > 0 Then
                    ' The authorizer name is set as a session variable on the transaction's
                    ' connection just before the DELETE and cleared right after it, so it applies
                    ' only to this delete. "ADMIN" is used when the name came back empty.
                    EjecutarNonQueryTx(tx, "SET @cajachica_asig_autoriza = @aut",
                        P("@aut", If(autorizadorEliminacion.Length > 0, autorizadorEliminacion, "ADMIN")))
                End If
                EjecutarNonQueryTx(tx, "DELETE FROM tbl_cajachica_asignaciones WHERE id = @id", P("@id", Convert.ToInt32(idAsignacion)))
                EjecutarNonQueryTx(tx, "SET @cajachica_asig_autoriza = NULL", New MySqlParameter() {})
                ' tx is set to Nothing right after the commit, so the catch block below never
                ' tries to roll back a committed transaction.
                DatabaseHelper.CommitTransaction(tx)
                tx = Nothing

                ' Recargar historial y sincronizar monto entregado
                CargarAsignacionesHistoricas()
                ActualizarMontoEntregadoDesdeAsignaciones()

                Try
                    ' Logging is wrapped in its own empty handler, so a logging failure is not
                    ' reported as a failed delete.
                    EventLogHelper.LogInfo("CajaChica: asignación eliminada",
                        $"asignacion={idAsignacion} origen={origenNombre} id_cajah={idCajaOrigen} cajad_sec={cajadSecOrigen} " &
                        $"autorizo={If(autorizadorEliminacion.Length > 0, autorizadorEliminacion, BDTools._usuarioLogueado)} usuario={BDTools._usuarioLogueado}")
                Catch
                End Try
            Catch ex As Exception
                If tx IsNot Nothing Then
                    Try : DatabaseHelper.RollbackTransaction(tx) : Catch : End Try
                End If
                MessageBox.Show("Error al eliminar asignación: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    Private Sub EnsureTablaAsignacionesExists()
        ' Idempotente: crea la tabla de asignaciones si no existe y la
        ' migra de forma no destructiva (incluye la vinculación con la
        ' posición de egreso de la caja origen, cajad_sec).
        Try
            CajaChicaOrigen.AsegurarEsquemaAsignaciones()
        Catch ex As Exception
            ' A failure here is only logged and the load continues. Later queries against the
            ' table then fail and are logged by their own handlers.
            EventLogHelper.LogError("CajaChica: error al asegurar/migrar tbl_cajachica_asignaciones", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Asegura que la cabecera de la caja (tbl_cajachicah) exista antes de registrar
    ''' asignaciones. Si la caja es nueva (LblNumero vacío), inserta un registro con los
    ''' datos mínimos de los controles visibles para habilitar posteriormente el flujo
    ''' de asignaciones y el cálculo del monto entregado.
    ''' </summary>
    Private Function AsegurarCabeceraGuardada() As Boolean
        ' Si ya existe, nada que hacer.
        If IdCajaActual() > 0 Then Return True

        ' Validaciones mínimas antes de insertar la cabecera
        If String.IsNullOrWhiteSpace(TxtUsuario.Text) Then
            ' The manager and currency checks run before any transaction is opened, so a rejected
            ' attempt writes nothing.
            TxtUsuario.Focus()
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Indique el gestor responsable antes de registrar asignaciones.", MessageBoxEffects.MessageType.Warning)
            Return False
        End If

        If dtmoneda.SelectedValue Is Nothing OrElse Not IsNumeric(dtmoneda.SelectedValue) Then
            dtmoneda.Focus()
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Seleccione una moneda antes de registrar asignaciones.", MessageBoxEffects.MessageType.Warning)
            Return False
        End If

        ' Aplicar fecha de caducidad y lógica de monto límite
        Dim vFechaLimite As Date? = If(dtpFechaLimite.Checked, dtpFechaLimite.Value.Date, CType(Nothing, Date?))
        Dim vMontoLimite As Decimal? = Nothing
        Dim tmpMontoLimite As Decimal
        ' Commas are removed before parsing, so "1,500" becomes 1500. Zero, negative or
        ' unparseable text stores a NULL limit.
        If Decimal.TryParse(txtMontoLimite.Text.Replace(",", ""), tmpMontoLimite) AndAlso tmpMontoLimite > 0 Then
            vMontoLimite = tmpMontoLimite
        End If

        ' Insertar cabecera con estado Abierto y recuperar el id recién creado
        Dim tx As MySqlTransaction = Nothing
        Try
            tx = DatabaseHelper.BeginTransaction()
            ' The header is inserted with MontoEntregado 0 because the assignments set that amount
            ' later. id_Usuario takes the MySQL session user, and the manager and reason are
            ' stored in upper case.
            EjecutarNonQueryTx(tx,
                "INSERT INTO tbl_cajachicah (Fecha, id_Usuario, id_moneda, Gestor, Motivo, MontoEntregado, estado, fecha_limite, monto_limite) VALUES (@fecha, USER(), @moneda, @gestor, @motivo, 0, @estado, @flim, @mlim)",
                P("@fecha", TxtDesde.Value.Date),
                P("@moneda", Convert.ToInt32(dtmoneda.SelectedValue)),
                P("@gestor", TxtUsuario.Text.Trim().ToUpper()),
                P("@motivo", TxtComent.Text.Trim().ToUpper()),
                P("@estado", CajaChicaEstados.EST_BORRADOR),
                MySqlParameterHelper.CreateDateParameter("@flim", vFechaLimite),
                MySqlParameterHelper.CreateDecimalParameter("@mlim", vMontoLimite)
            )
            ' LAST_INSERT_ID is read on the same transaction, so it returns this INSERT's id. It
            ' is stored in LblNumero after the commit, and IdCajaActual reads it from then on.
            Dim nuevoId As String = Convert.ToString(EjecutarScalarTx(tx, "SELECT LAST_INSERT_ID()"))
            _estadoCargado = CajaChicaEstados.EST_BORRADOR
            DatabaseHelper.CommitTransaction(tx)
            tx = Nothing
            ' LblNumero is filled only after the commit succeeds, so after a rollback IdCajaActual
            ' still returns 0 and the next call tries the insert again.
            LblNumero.Text = nuevoId
        Catch ex As Exception
            If tx IsNot Nothing Then
                Try : DatabaseHelper.RollbackTransaction(tx) : Catch : End Try
            End If
            EventLogHelper.LogError("CajaChica: error al crear cabecera para asignación", ex)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No se pudo crear la caja: " & ex.Message, MessageBoxEffects.MessageType.ErrorType)
            Return False
        End Try

        ' The audit entry, the print and export buttons, and the state lock run only after a
        ' successful insert, using the id now stored in LblNumero.
        RegistrarAuditoria(IdCajaActual(), "CREAR", $"Cabecera creada para asignaciones. Gestor={TxtUsuario.Text}")
        btnimprimir.Enabled = True
        btnPrint.Enabled = True
        btnExcel.Enabled = True
        AplicarBloqueoEstado()
        Return True
    End Function

End Class
