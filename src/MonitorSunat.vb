' Lists the monitor rows of tbl_monitor_sunat_pe, joined to their sales in tbl_ventah, for a date
' range in a SourceGrid, and lets the user edit notification and cancellation states, query SUNAT
' for a document's CDR, delete monitor rows so they are rebuilt, export the list, and, as
' administrator, cancel and reissue a document. CargarMonitor is the hub: it runs the query,
' copies each result row into the in-memory monitorTable, and then CargarGridDesdeDataTable
' rebuilds the grid from that table, so grid row r shows table row r - 1 until the next reload.
' Edits go from the two combo controllers through the ActualizarXDesdeCelda methods to an UPDATE
' and a matching patch of monitorTable. The bulk CDR query runs on a BackgroundWorker and reloads
' the monitor when it completes, while the single query patches monitorTable and rebuilds the grid
' without reloading.
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography.Xml
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml
Imports MySql.Data.MySqlClient
Imports SourceGrid
Imports SourceGrid.Cells
Imports SourceGrid.Cells.Controllers
Imports SourceGrid.Cells.Editors
Imports SourceGrid.Cells.Views
Imports System.Net
Imports System.IO
Imports System.IO.Compression

Public Class MonitorSunat
    ''' <summary>
    ''' Debounce timer for form resizes. Every resize restarts it, so its tick fires only once the
    ''' resizing has paused for the 200 ms interval set in Load, and only then are column widths
    ''' recomputed.
    ''' </summary>
    Private resizeTimer As New Timer()
    ''' <summary>
    ''' Set by a form resize and cleared by the timer tick, so a tick that was not preceded by a
    ''' resize does nothing.
    ''' </summary>
    Private isResizing As Boolean = False
    ''' <summary>
    ''' Stays False until the first CargarMonitor in Load has finished. While it is False,
    ''' AbrirEnFecha only stores the date, and resize handling does not refit columns.
    ''' </summary>
    Private isLoaded As Boolean = False
    ''' <summary>
    ''' A new instance is created and wired on every bulk status update, so its handlers belong to
    ''' that run only.
    ''' </summary>
    Private BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Private cancelarOperacion As Boolean = False
    ''' <summary>
    ''' In-memory copy of the loaded rows, recreated by every CargarMonitor. Grid row r shows table
    ''' row r - 1, and the save methods patch rows here by id, so exports, the title summary and the
    ''' estado_baja lock see the change before any reload.
    ''' </summary>
    Private monitorTable As DataTable
    ''' <summary>
    ''' Created once in Load. Its Checked state adds an extra WHERE clause in CargarMonitor, so the
    ''' filter is applied by the database and not by monitorTable.
    ''' </summary>
    Private _btnIrrecuperables As ToolStripButton
    ''' <summary>
    ''' Date requested before the form finished loading. Load applies it and clears it after the
    ''' first load.
    ''' </summary>
    Private _fechaSolicitada As Date? = Nothing
    ''' <summary>
    ''' Allowed values for the three notification columns. The same array feeds the combo editor and
    ''' the validation of the edited text, so adding a state here makes it both selectable and
    ''' savable.
    ''' </summary>
    Private ReadOnly estadosNotificacion As String() = {"PENDIENTE", "OMITIDO", "NOTIFICADO"}
    ''' <summary>
    ''' Allowed raw values for estado_baja, used in the same two ways. The grid shows decorated
    ''' labels produced by the query (an emoji prefix), while saves store these raw values.
    ''' </summary>
    Private ReadOnly estadosBaja As String() = {"NINGUNO", "SOLICITADA", "GENERADA", "FIRMADA", "ENVIADA", "ACEPTADO", "RECHAZADO", "OBSERVADO", "EXPIRADO"}

    ''' <summary>
    ''' The order of steps matters. The grid is configured before the first load, buttons stay
    ''' disabled until CargarMonitor finds rows, and isLoaded is set only after that load, so a
    ''' deferred date request is applied last and replaces the today-only range of the first load.
    ''' </summary>
    Private Sub MonitorSunat_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        resizeTimer.Interval = 200
        AddHandler resizeTimer.Tick, AddressOf ResizeTimer_Tick
        ConfigurarGrid()

        ' Both pickers default to today, so the first load shows only today's documents.
        TxtDesde.Value = DateTime.Now
        TxtHasta.Value = DateTime.Now

        ActivarBotones(False)
        CargarMonitor()
        isLoaded = True

        ' The reissue button and its separator are visible only to administrators. The click
        ' handler checks the role again.
        btnAnularReemitir.Visible = EsUsuarioAdmin()
        ToolStripSeparator4.Visible = EsUsuarioAdmin()

        ' Filtro rápido: solo NO ACEPTADO (irrecuperables, rechazados o con error de envío)
        If _btnIrrecuperables Is Nothing Then
            ' The Nothing check keeps the toolbar from getting a second filter button if this
            ' handler runs again.
            _btnIrrecuperables = New ToolStripButton("🛑 Irrecuperables") With {
                .CheckOnClick = True,
                .DisplayStyle = ToolStripItemDisplayStyle.Text,
                .ToolTipText = "Mostrar solo documentos NO aceptados por SUNAT (irrecuperables, rechazados o con error de envío)"
            }
            ' Every toggle reloads from the database, because the filter lives in the SQL WHERE
            ' clause.
            AddHandler _btnIrrecuperables.CheckedChanged, Sub() CargarMonitor()
            ToolStrip.Items.Add(_btnIrrecuperables)
        End If

        ' KeyPreview para capturar F5 a nivel de formulario
        Me.KeyPreview = True

        ' Si hubo una apertura diferida en fecha, aplicarla ahora que el form ya renderizó.
        If _fechaSolicitada.HasValue Then
            ' Cleared before the call so that AbrirEnFecha, which now sees isLoaded as True,
            ' applies the date instead of storing it again.
            Dim f As Date = _fechaSolicitada.Value
            _fechaSolicitada = Nothing
            AbrirEnFecha(f)
        End If
    End Sub

    ''' <summary>
    ''' Solicita que, tras cargar, el monitor ponga desde/hasta en la fecha indicada y refresque.
    ''' Usado por el clic en el calendario del Inicio.
    ''' </summary>
    Public Sub SolicitarFecha(ByVal f As Date)
        _fechaSolicitada = f
    End Sub

    ''' <summary>
    ''' Sets both pickers to the given day and reloads. Before the first load has finished it only
    ''' stores the date for Load to apply. Any failure is written to the event log and not shown to
    ''' the user.
    ''' </summary>
    Public Sub AbrirEnFecha(ByVal f As Date)
        Try
            If Not isLoaded Then
                _fechaSolicitada = f
                Return
            End If
            ' The time part is dropped and the day is clamped to the picker's MinDate..MaxDate,
            ' because a DateTimePicker throws when Value is set outside that range. For example, a
            ' day before MinDate opens on MinDate.
            Dim d As Date = f.Date
            If d < TxtDesde.MinDate Then d = TxtDesde.MinDate
            If d > TxtDesde.MaxDate Then d = TxtDesde.MaxDate
            TxtDesde.Value = d
            TxtHasta.Value = d
            CargarMonitor()
            ' Activation errors are ignored so that a failed focus change is not logged as a
            ' failed open after the data has already loaded.
            Try
                Me.Activate()
            Catch
            End Try
        Catch ex As Exception
            EventLogHelper.LogError("MonitorSunat.AbrirEnFecha", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' F5 reaches this handler even while the grid has focus, thanks to KeyPreview. Handled keeps
    ''' the key from being processed further.
    ''' </summary>
    Private Sub MonitorSunat_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F5 Then
            CargarMonitor()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Stopping the timer first makes each tick one-shot. Columns are refit only when a resize
    ''' actually happened and the form has loaded.
    ''' </summary>
    Private Sub ResizeTimer_Tick(sender As Object, e As EventArgs)
        resizeTimer.Stop()
        If isResizing Then
            isResizing = False
            If isLoaded Then AjustarColumnasGrid()
        End If
    End Sub

    ''' <summary>
    ''' The grid starts as a 1x1 placeholder. Its real size comes from CargarGridDesdeDataTable. The
    ''' handlers are added with AddHandler, so running this more than once would attach them twice
    ''' and fire each event twice.
    ''' </summary>
    Private Sub ConfigurarGrid()
        GridDetalle.Redim(1, 1)
        GridDetalle.SelectionMode = SourceGrid.GridSelectionMode.Cell
        GridDetalle.EnableSort = True
        GridDetalle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        GridDetalle.BackColor = Color.White

        AddHandler GridDetalle.MouseDoubleClick, AddressOf GridDetalle_DoubleClick
        AddHandler GridDetalle.Resize, AddressOf GridDetalle_Resize
    End Sub

    ''' <summary>
    ''' Grid resizes refit columns at once, unlike form resizes, which go through the timer.
    ''' Zero-width or zero-height events, such as during layout or minimize, are skipped.
    ''' </summary>
    Private Sub GridDetalle_Resize(sender As Object, e As EventArgs)
        If GridDetalle.Width > 0 AndAlso GridDetalle.Height > 0 Then AjustarColumnasGrid()
    End Sub

    ''' <summary>
    ''' Acts only when data rows exist (more than the header row), the form has loaded and the
    ''' window is not minimized. Restarting the timer pushes the refit 200 ms past the last resize.
    ''' </summary>
    Private Sub MonitorSunat_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        If Me.WindowState <> FormWindowState.Minimized AndAlso GridDetalle.RowsCount > 1 AndAlso isLoaded Then
            isResizing = True
            resizeTimer.Stop()
            resizeTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Width fitting is cosmetic, so any exception from measuring is swallowed rather than
    ''' interrupting a load or a resize.
    ''' </summary>
    Private Sub AjustarColumnasGrid()
        If GridDetalle.ColumnsCount <= 0 Then Exit Sub
        Try
            AutoSizeColumnasGrid()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Writes estado_baja for one id together with the current user and the time, then patches the
    ''' matching monitorTable row. Failures are reported with a message box, not with a return
    ''' value.
    ''' </summary>
    Private Sub ActualizarEstadoBajaBase(ByVal id As Long, ByVal nuevoValor As String)
        Try
            Dim sql As String = String.Format("UPDATE tbl_monitor_sunat_pe SET estado_baja = '{0}', usuario_actualizacion = '{1}', fecha_actualizacion = NOW() WHERE id = {2}", MySqlHelper.EscapeString(If(nuevoValor, "")), MySqlHelper.EscapeString(BDTools._usuarioLogueado), id)
            BDTools.UpdateRegistrosS(sql)

            ' monitorTable.Select filters on the id column, and only the first match is patched.
            Dim rows = monitorTable.Select(String.Format("id = {0}", id))
            If rows.Length > 0 Then rows(0)("estado_baja") = nuevoValor
        Catch ex As Exception
            MessageBox.Show(String.Format("Error al actualizar estado de baja: {0}", ex.Message), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Each column gets the widest measured text among its header and the first 200 data rows, plus
    ''' 16 px of padding, with at least 60 px and at most 350. For example, a header measuring 70 px
    ''' and a cell measuring 400 px give max(60, 86, 416) = 416, which is then capped to 350.
    ''' Sampling 200 rows keeps large loads from measuring every cell.
    ''' </summary>
    Private Sub AutoSizeColumnasGrid()
        Dim ft As New Font("Segoe UI", 9)
        Const ANCHO_EXTRA As Integer = 16
        ' RowsCount includes the header row, hence the minus one. With only a header row the inner
        ' loop does not run.
        Dim maxRows As Integer = Math.Min(GridDetalle.RowsCount - 1, 200)

        For col As Integer = 0 To GridDetalle.ColumnsCount - 1
            Dim maxWidth As Integer = 60
            Dim headerCell As ICell = GridDetalle(0, col)
            If headerCell IsNot Nothing AndAlso headerCell.Value IsNot Nothing Then
                Dim s As Size = TextRenderer.MeasureText(headerCell.Value.ToString(), ft)
                maxWidth = Math.Max(maxWidth, s.Width + ANCHO_EXTRA)
            End If

            For row As Integer = 1 To maxRows
                Dim cell As ICell = GridDetalle(row, col)
                If cell IsNot Nothing AndAlso cell.Value IsNot Nothing Then
                    Dim s As Size = TextRenderer.MeasureText(cell.Value.ToString(), ft)
                    maxWidth = Math.Max(maxWidth, s.Width + ANCHO_EXTRA)
                End If
            Next

            GridDetalle.Columns(col).Width = Math.Min(maxWidth, 350)
        Next
    End Sub

    ''' <summary>
    ''' Chooses the color by substring and not by equality, because the grid text carries a prefix,
    ''' as in '✅ ACEPTADO'. The tests run in order and the first match wins. Text matching none of
    ''' them gets blue-grey.
    ''' </summary>
    Private Function ObtenerColorEstadoBaja(ByVal estadoBaja As String) As Color
        Dim e As String = estadoBaja.ToUpper()
        Dim c As Color
        If e.Contains("ACEPTADO") Then
            c = Color.FromArgb(76, 175, 80)
        ElseIf e.Contains("RECHAZADO") Then
            c = Color.FromArgb(244, 67, 54)
        ElseIf e.Contains("OBSERVADO") Then
            c = Color.FromArgb(255, 152, 0)
        ElseIf e.Contains("SOLICITADA") Then
            c = Color.FromArgb(33, 150, 243)
        ElseIf e.Contains("GENERADA") Then
            c = Color.FromArgb(156, 39, 176)
        ElseIf e.Contains("FIRMADA") Then
            c = Color.FromArgb(63, 81, 181)
        ElseIf e.Contains("ENVIADA") Then
            c = Color.FromArgb(0, 150, 136)
        ElseIf e.Contains("EXPIRADO") Then
            c = Color.FromArgb(121, 85, 72)
        ElseIf e.Contains("NINGUNO") Then
            c = Color.FromArgb(158, 158, 158)
        Else
            c = Color.FromArgb(96, 125, 139)
        End If
        Return c
    End Function

    ''' <summary>
    ''' ANULADO is tested first, so it wins over every other word. '🛑 IRRECUPERABLE' matches none of
    ''' the tests and falls to the default grey.
    ''' </summary>
    Private Function ObtenerColorEstado(ByVal estado As String) As Color
        Dim e As String = estado.ToUpper()
        Dim c As Color
        If e.Contains("ANULADO") Then
            c = Color.FromArgb(120, 120, 120)
        ElseIf e.Contains("ACEPTADO") Then
            c = Color.FromArgb(76, 175, 80)
        ElseIf e.Contains("RECHAZADO") Then
            c = Color.FromArgb(244, 67, 54)
        ElseIf e.Contains("OBSERVADO") Then
            c = Color.FromArgb(255, 152, 0)
        ElseIf e.Contains("PENDIENTE") Then
            c = Color.FromArgb(255, 193, 7)
        Else
            c = Color.FromArgb(158, 158, 158)
        End If
        Return c
    End Function

    ''' <summary>
    ''' Finds the two state columns by header text rather than by index, and stops if either ESTADO
    ''' or ESTADO BAJA is missing. Even data rows get a light grey background on every other column,
    ''' and both state columns get a state color with white text. Each styled cell receives a fresh
    ''' view from ClonarVistaConColor, which keeps its font, alignment and border.
    ''' </summary>
    Private Sub AplicarEstilosGrid()
        If monitorTable Is Nothing OrElse GridDetalle.RowsCount <= 1 Then Return

        Dim colEstado As Integer = ObtenerIndiceColumnaPorEncabezado("ESTADO")
        Dim colEstadoBaja As Integer = ObtenerIndiceColumnaPorEncabezado("ESTADO BAJA")
        If colEstado < 0 OrElse colEstadoBaja < 0 Then Return

        For r As Integer = 1 To GridDetalle.RowsCount - 1
            ' Row 1 is the first data row, so the striping falls on the second, fourth and later
            ' data rows.
            If r Mod 2 = 0 Then
                For c As Integer = 0 To GridDetalle.ColumnsCount - 1
                    If c = colEstado OrElse c = colEstadoBaja Then Continue For
                    Dim cell As SourceGrid.Cells.Cell = TryCast(GridDetalle(r, c), SourceGrid.Cells.Cell)
                    If cell IsNot Nothing Then
                        cell.View = ClonarVistaConColor(DirectCast(cell.View, SourceGrid.Cells.Views.Cell), Color.FromArgb(248, 248, 248), Nothing)
                    End If
                Next
            End If

            Dim estadoCell As SourceGrid.Cells.Cell = TryCast(GridDetalle(r, colEstado), SourceGrid.Cells.Cell)
            If estadoCell IsNot Nothing Then
                ' Value is the displayed text. For example, '❌ RECHAZADO' maps to red.
                Dim c As Color = ObtenerColorEstado(estadoCell.Value.ToString())
                estadoCell.View = ClonarVistaConColor(DirectCast(estadoCell.View, SourceGrid.Cells.Views.Cell), c, Color.White)
            End If

            Dim estadoBajaCell As SourceGrid.Cells.Cell = TryCast(GridDetalle(r, colEstadoBaja), SourceGrid.Cells.Cell)
            If estadoBajaCell IsNot Nothing Then
                Dim c As Color = ObtenerColorEstadoBaja(estadoBajaCell.Value.ToString())
                estadoBajaCell.View = ClonarVistaConColor(DirectCast(estadoBajaCell.View, SourceGrid.Cells.Views.Cell), c, Color.White)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Case-insensitive exact match on the header row. It returns -1 when the header is absent, and
    ''' AplicarEstilosGrid then skips styling altogether.
    ''' </summary>
    Private Function ObtenerIndiceColumnaPorEncabezado(ByVal encabezado As String) As Integer
        For i As Integer = 0 To GridDetalle.ColumnsCount - 1
            Dim cell As ICell = GridDetalle(0, i)
            If cell IsNot Nothing AndAlso cell.Value IsNot Nothing AndAlso
                String.Equals(cell.Value.ToString(), encabezado, StringComparison.OrdinalIgnoreCase) Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Copies only the font, alignment and border of the base view. When foreColor is Nothing, as
    ''' for striped cells, the text color stays at the new view's default.
    ''' </summary>
    Private Function ClonarVistaConColor(ByVal baseView As SourceGrid.Cells.Views.Cell, ByVal backColor As Color, ByVal foreColor As Color?) As SourceGrid.Cells.Views.Cell
        Dim vista As New SourceGrid.Cells.Views.Cell()
        If baseView IsNot Nothing Then
            vista.Font = baseView.Font
            vista.TextAlignment = baseView.TextAlignment
            vista.Border = baseView.Border
        End If
        vista.BackColor = backColor
        If foreColor.HasValue Then vista.ForeColor = foreColor.Value
        Return vista
    End Function

    ''' <summary>
    ''' Returns an empty string for a null row, a missing column or DBNull, so callers can use it on
    ''' result sets that lack a column. A DateTime is formatted only when a format is given. Every
    ''' call in this class passes Nothing, so values come back through ToString.
    ''' </summary>
    Private Function ObtenerCampo(ByVal row As DataRow, ByVal columnName As String, Optional ByVal formatoFecha As String = Nothing) As String
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) Then Return String.Empty
        If row(columnName) Is DBNull.Value Then Return String.Empty
        Dim valor As Object = row(columnName)
        If TypeOf valor Is DateTime AndAlso Not String.IsNullOrWhiteSpace(formatoFecha) Then
            Return CDate(valor).ToString(formatoFecha)
        End If
        Return valor.ToString()
    End Function

    ''' <summary>
    ''' Centering takes precedence over right alignment. With both flags False the text is
    ''' left-aligned.
    ''' </summary>
    Private Function ObtenerAlineacionHorizontal(ByVal alinearDerecha As Boolean, ByVal centrar As Boolean) As DevAge.Drawing.ContentAlignment
        If centrar Then Return DevAge.Drawing.ContentAlignment.MiddleCenter
        If alinearDerecha Then Return DevAge.Drawing.ContentAlignment.MiddleRight
        Return DevAge.Drawing.ContentAlignment.MiddleLeft
    End Function

    ''' <summary>
    ''' Turns a stored list into one comma-separated line. Line breaks, pipes and semicolons all
    ''' become commas, spaces around commas collapse to ', ', runs of whitespace become one space,
    ''' and leading or trailing commas are removed. For example 'a; b|' gives 'a, b, ' after the
    ''' replacements and 'a, b' after trimming. An empty or blank input gives an empty string.
    ''' </summary>
    Private Function LimpiarNotificacion(ByVal valor As String) As String
        If String.IsNullOrWhiteSpace(valor) Then Return String.Empty
        ' CRLF is replaced before LF, so a Windows line break becomes one comma and does not leave
        ' a stray carriage return.
        Dim t As String = valor.Replace(vbCrLf, ", ").Replace(vbLf, ", ").Replace("|", ", ").Replace(";", ", ")
        t = Regex.Replace(t, "\s*,\s*", ", ")
        t = Regex.Replace(t, "\s{2,}", " ")
        ' Trim runs before Trim(","c), so a trailing ', ' first loses its space and then its
        ' comma.
        Return t.Trim().Trim(","c)
    End Function

    ''' <summary>
    ''' Turns the cleaned list into one ' - item' line per entry for the detail dialog. For example
    ''' 'ok|fail' becomes '- ok' and ' - fail' on two lines, because the final Trim also removes the
    ''' leading space of the first line. Empty entries are dropped.
    ''' </summary>
    Private Function FormatearListaNotificacion(ByVal valor As String) As String
        Dim limpio As String = LimpiarNotificacion(valor)
        If String.IsNullOrWhiteSpace(limpio) Then Return String.Empty
        Dim partes() As String = limpio.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
        Dim sb As New StringBuilder()
        For Each parte As String In partes
            Dim item As String = parte.Trim()
            If item.Length > 0 Then sb.AppendLine($" - {item}")
        Next
        Return sb.ToString().Trim()
    End Function

    ''' <summary>
    ''' Builds a new view on every call, so each grid cell owns its view with Segoe UI 9 and a light
    ''' grey border, and later restyling of one cell leaves the others alone.
    ''' </summary>
    Private Function CrearVistaCelda(ByVal alineacion As DevAge.Drawing.ContentAlignment) As SourceGrid.Cells.Views.Cell
        Dim vista As New SourceGrid.Cells.Views.Cell
        vista.Font = New Font("Segoe UI", 9)
        vista.Border = New DevAge.Drawing.RectangleBorder(New DevAge.Drawing.BorderLine(Color.FromArgb(230, 230, 230)))
        vista.TextAlignment = alineacion
        Return vista
    End Function

    ''' <summary>
    ''' Calls itself through Invoke when it runs off the UI thread, so it is safe to call from any
    ''' thread. The CPE query button is not toggled here.
    ''' </summary>
    Private Sub ActivarBotones(ByVal activo As Boolean)
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of Boolean)(AddressOf ActivarBotones), activo)
        Else
            btnExcel.Enabled = activo
            btnPdfExportar.Enabled = activo
            btnActualizarEstado.Enabled = activo
            btnRefrescarMonitor.Enabled = activo
            btnResetPendiente.Enabled = activo
            btnAnularReemitir.Enabled = activo
        End If
    End Sub

    ''' <summary>
    ''' Administrator-only flow for a single document. It reads the row, lets ReemisionLocal block
    ''' or warn, asks for confirmation, requires an administrator PIN, and then calls a stored
    ''' procedure that returns the replacement number in DocNuevo. After that it prints the
    ''' replacement ticket and reloads. Notes (types 07 and 08) use a different procedure and a
    ''' different confirmation text.
    ''' </summary>
    Private Sub btnAnularReemitir_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAnularReemitir.Click
        ' Checked again here even though the button is hidden for non-administrators.
        If Not EsUsuarioAdmin() Then
            MessageBox.Show("Solo un administrador puede anular y reemitir comprobantes.", "Acceso restringido",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return
        End If

        Dim ids As List(Of Long) = ObtenerIdsSeleccionados()
        ' Exactly one id is required. A selection spanning several rows is refused rather than
        ' reissuing only the first.
        If ids.Count <> 1 Then
            MessageBox.Show("Seleccione exactamente UN documento para reemitir.", "Aviso",
                            MessageBoxButtons.OK, MessageBoxIcon.Information) : Return
        End If

        Dim id As Long = ids(0)
        ' Each field is read with its own query. The IFNULL defaults keep the conversions away
        ' from NULL, and Val turns any non-numeric text into 0.
        Dim tdoc As String = If(Conexion.BuscarDato($"SELECT IFNULL(tipo_documento,'') FROM tbl_monitor_sunat_pe WHERE id={id}", 0), "")
        Dim serie As Integer = CInt(Val(If(Conexion.BuscarDato($"SELECT IFNULL(serie,0) FROM tbl_monitor_sunat_pe WHERE id={id}", 0), "0")))
        Dim num As Integer = CInt(Val(If(Conexion.BuscarDato($"SELECT IFNULL(numero,0) FROM tbl_monitor_sunat_pe WHERE id={id}", 0), "0")))
        Dim estadoComp As String = UCase(Conexion.BuscarDato($"SELECT IFNULL(estado_comprobante,'') FROM tbl_monitor_sunat_pe WHERE id={id}", 0))
        Dim estadoEnvio As String = UCase(Conexion.BuscarDato($"SELECT IFNULL(estado_envio_sunat,'') FROM tbl_monitor_sunat_pe WHERE id={id}", 0))
        Dim estadoFirmado As String = UCase(Conexion.BuscarDato($"SELECT IFNULL(estado_firmado,'') FROM tbl_monitor_sunat_pe WHERE id={id}", 0))

        ' A non-empty reason from ReemisionLocal stops the flow and is shown to the user. An empty
        ' string means the reissue is allowed.
        Dim motivoBloqueo As String = ReemisionLocal.MotivoBloqueoReemision(tdoc, serie, num)
        If motivoBloqueo.Length > 0 Then
            MessageBox.Show(motivoBloqueo, "No permitido", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return
        End If

        ' A non-empty warning asks for confirmation, with No as the default button.
        Dim advEnvio As String = ReemisionLocal.AdvertenciaEnvioEstancado(tdoc, serie, num)
        If advEnvio.Length > 0 Then
            If MessageBox.Show(advEnvio, "Envío sin respuesta de SUNAT",
                               MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = DialogResult.No Then Return
        End If

        ' Documentos nunca firmados (PENDIENTE/vacío) ni aceptados deben ser manejados por flujo normal
        Dim esNota As Boolean = (tdoc = "07" OrElse tdoc = "08")
        ' The flow goes on without asking only when the document is FIRMADO or its send state
        ' contains ERROR or RECHAZADO. In every other case the user must confirm.
        If estadoFirmado <> "FIRMADO" AndAlso Not estadoEnvio.Contains("ERROR") AndAlso Not estadoEnvio.Contains("RECHAZADO") Then
            If MessageBox.Show("El documento no figura FIRMADO ni con envío ERROR/RECHAZADO. ¿Continuar de todos modos con la anulación y reemisión?",
                               "Confirmar", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Return
        End If

        ' Label built from the raw values without the zero padding the grid shows. For example,
        ' type 01, series 1 and number 123 give '01 1-123'. It is used in messages, logs and the
        ' PIN request.
        Dim docOriginal As String = $"{tdoc} {serie}-{num}"
        Dim desc As String = If(esNota,
            "(fecha de hoy, mismo contenido; sus efectos —inventario de reingreso, enlace con el documento de origen y " &
            "cuentas por cobrar— pasan al nuevo número; las notas no mueven caja).",
            "(fecha de hoy, mismo contenido, mismo medio de pago, imputado a la caja original y re-moviendo inventario).")
        If MessageBox.Show($"Se ANULARÁ el comprobante {docOriginal} y se emitirá un REEMPLAZO con el próximo número disponible " &
                           desc & vbCrLf & vbCrLf & "¿Confirmar la reemisión?",
                           "Anular y reemitir", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then Return

        ' The PIN is requested last, after every confirmation, so the authorization log records
        ' only requests that got that far.
        If Not PedirPinAdmin(docOriginal) Then Return

        Me.Cursor = Cursors.WaitCursor
        Dim nuevoNum As Integer = 0
        Try
            ' Notes go to sp_anular_local_reemitir_nota and every other type to
            ' sp_anular_local_reemplazar. The text arguments are escaped, while serie and num are
            ' integers.
            Dim proc As String = If(esNota, "sp_anular_local_reemitir_nota", "sp_anular_local_reemplazar")
            ' Uses EjecutarConsultaConError so that the procedure's own error message reaches the
            ' Catch below.
            Dim ds As DataSet = EjecutarConsultaConError($"call {proc}('{MySqlHelper.EscapeString(tdoc)}',{serie},{num},'{MySqlHelper.EscapeString(If(BDTools._usuarioLogueado, ""))}')")
            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
                ' A missing or non-numeric DocNuevo becomes 0 through Val, which the check below
                ' treats as a failure.
                nuevoNum = CInt(Val(ds.Tables(0).Rows(0)("DocNuevo").ToString()))
            End If
        Catch ex As Exception
            ' There is no Finally here, so the cursor is reset by hand on each exit path.
            Me.Cursor = Cursors.Default
            EventLogHelper.LogError("MonitorSunat.btnAnularReemitir", ex, docOriginal)
            MessageBox.Show("No se pudo reemitir: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error) : Return
        End Try

        ' The procedure ran but returned no number, so the monitor is reloaded to show whatever
        ' state it left behind.
        If nuevoNum <= 0 Then
            Me.Cursor = Cursors.Default
            CargarMonitor()
            MessageBox.Show("La reemisión no devolvió un número nuevo. Revise el monitor.", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' Imprimir el ticket del reemplazo inmediatamente.
        Try
            ' Tickets are written to a ReemisionTickets folder under the user's temp path, which
            ' is created if it is missing.
            Dim dirTickets As String = IO.Path.Combine(IO.Path.GetTempPath(), "ReemisionTickets")
            If Not IO.Directory.Exists(dirTickets) Then IO.Directory.CreateDirectory(dirTickets)
            ' Prints with the original type and series but with the new number.
            InvocaImpresiones.MandaImpresionComprobantes(tdoc, serie, nuevoNum, dirTickets, True)
        Catch ex As Exception
            ' A print failure does not undo the reissue. The user is told the new number so the
            ' ticket can be printed again.
            EventLogHelper.LogError("MonitorSunat.btnAnularReemitir print", ex, $"{tdoc} {serie}-{nuevoNum}")
            MessageBox.Show("El reemplazo se creó (N° " & nuevoNum & ") pero no se pudo imprimir el ticket: " & ex.Message & vbCrLf &
                            "Puedes reimprimirlo desde el listado; SunatService lo enviará igual.",
                            "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
        Me.Cursor = Cursors.Default

        CargarMonitor()
        MostrarStatus(String.Format("✓ {0} anulado y reemitido como {1} {2}-{3}", docOriginal, tdoc, serie, nuevoNum), False)
    End Sub

    ''' <summary>
    ''' True for the ADMINISTRADOR or SUPERADMIN role, or for the user named admin, compared after
    ''' trimming and ignoring case. Otherwise the answer comes from the monitor.sunat.admin
    ''' permission, and any exception there counts as not admin.
    ''' </summary>
    Private Function EsUsuarioAdmin() As Boolean
        Dim rolActual As String = UCase(Trim(Declaraciones.Rol))
        If rolActual = "ADMINISTRADOR" OrElse rolActual = "SUPERADMIN" OrElse LCase(Trim(BDTools._usuarioLogueado)) = "admin" Then Return True
        Try
            Return PermisosHelper.PuedeVer("monitor.sunat.admin")
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs sql on the shared BDTools connection and returns all result sets. Exceptions from
    ''' Open or Fill are not caught here, so the caller's Catch can show the real message.
    ''' </summary>
    Private Function EjecutarConsultaConError(ByVal sql As String) As DataSet
        ' IdentidadSesion.Aplicar runs only when this method opens the connection itself. A
        ' connection that is already open keeps whatever identity was applied to it earlier.
        Dim ds As New DataSet
        If BDTools.cnMySQL.State <> ConnectionState.Open Then
            BDTools.cnMySQL.Open()
            IdentidadSesion.Aplicar(BDTools.cnMySQL)
        End If
        ' Fill collects every result set the call returns. The reissue caller reads only the first
        ' table.
        Using da As New MySqlDataAdapter(sql, BDTools.cnMySQL)
            da.Fill(ds)
        End Using
        Return ds
    End Function

    ''' <summary>
    ''' Shows the authorization dialog and then checks separately that the identified supervisor has
    ''' an administrator role, because a dialog that accepts any valid PIN is not enough here. Both
    ''' outcomes are recorded with AutorizacionService under REEMITIRDOC: the rejection with False
    ''' and the approval with True. Cancelling the dialog returns False without writing any record.
    ''' </summary>
    Private Function PedirPinAdmin(ByVal referencia As String) As Boolean
        Using dlgPin As New frmAutorizacion("ANULARDOCUMENTO", referencia, "Anular localmente y reemitir (solo administrador)")
            If dlgPin.ShowDialog(Me) <> DialogResult.OK OrElse Not dlgPin.Autorizado Then Return False
            Dim idSup As String = dlgPin.SupervisorIdentificado
            ' Looks up the role by the supervisor id. An unknown id yields an empty role, which
            ' fails the check unless the id itself is admin.
            Dim rolSup As String = UCase(Trim(Conexion.BuscarDato($"SELECT IFNULL(ROL,'') FROM tbl_usuarios WHERE id='{MySqlHelper.EscapeString(If(idSup, ""))}'", 0)))
            If rolSup <> "ADMINISTRADOR" AndAlso rolSup <> "SUPERADMIN" AndAlso LCase(Trim(idSup)) <> "admin" Then
                AutorizacionService.Anotar("REEMITIRDOC", idSup, referencia, "PIN no-admin: reemisión rechazada", False)
                MessageBox.Show("El PIN debe ser de un ADMINISTRADOR para la reemisión.", "Autorización",
                                MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return False
            End If
            AutorizacionService.Anotar("REEMITIRDOC", idSup, referencia, "Reemisión autorizada por administrador", True)
            Return True
        End Using
    End Function

    ''' <summary>
    ''' The column set matches the SELECT aliases in CargarMonitor. Every column except id and monto
    ''' holds text, including dates that SQL has already formatted. Columns are referenced by name
    ''' in the grid loader, the save methods, the controllers and the exports, so renaming one means
    ''' changing all those places.
    ''' </summary>
    Private Sub InicializarDataTable()
        monitorTable = New DataTable("MonitorSunat")
        monitorTable.Columns.Add("id", GetType(Long))
        monitorTable.Columns.Add("prefijo", GetType(String))
        monitorTable.Columns.Add("documento", GetType(String))
        monitorTable.Columns.Add("fecha", GetType(String))
        monitorTable.Columns.Add("tipo", GetType(String))
        monitorTable.Columns.Add("ruc", GetType(String))
        monitorTable.Columns.Add("cliente", GetType(String))
        ' The only numeric column besides id, so the summary can add it up and the grid can format
        ' it with N2.
        monitorTable.Columns.Add("monto", GetType(Decimal))
        monitorTable.Columns.Add("estado", GetType(String))
        monitorTable.Columns.Add("firmado", GetType(String))
        monitorTable.Columns.Add("envio", GetType(String))
        monitorTable.Columns.Add("codigo", GetType(String))
        monitorTable.Columns.Add("observacion", GetType(String))
        monitorTable.Columns.Add("notifica_cliente", GetType(String))
        monitorTable.Columns.Add("notifica_vendedor", GetType(String))
        monitorTable.Columns.Add("notifica_emisor", GetType(String))
        monitorTable.Columns.Add("contactos_notificados", GetType(String))
        monitorTable.Columns.Add("resultado_notificacion", GetType(String))
        monitorTable.Columns.Add("fecha_notificacion", GetType(String))
        monitorTable.Columns.Add("intentos", GetType(String))
        monitorTable.Columns.Add("fecha_envio", GetType(String))
        monitorTable.Columns.Add("fecha_respuesta", GetType(String))
        monitorTable.Columns.Add("estado_baja", GetType(String))
        monitorTable.Columns.Add("respuesta_baja", GetType(String))
        monitorTable.Columns.Add("fecha_baja", GetType(String))
        monitorTable.Columns.Add("vendedor", GetType(String))
        monitorTable.Columns.Add("estado_venta", GetType(String))
        monitorTable.Columns.Add("tipo_documento", GetType(String))
    End Sub

    ''' <summary>
    ''' Shows the message in red for errors and in blue otherwise, makes the label visible, and
    ''' restarts TimerStatus, whose tick hides the label again. It calls itself through Invoke when
    ''' it runs off the UI thread.
    ''' </summary>
    Private Sub MostrarStatus(ByVal mensaje As String, ByVal esError As Boolean)
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of String, Boolean)(AddressOf MostrarStatus), mensaje, esError)
        Else
            lblStatus.Text = mensaje
            lblStatus.ForeColor = If(esError, Color.FromArgb(244, 67, 54), Color.FromArgb(33, 150, 243))
            lblStatus.Visible = True
            TimerStatus.Start()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the whole grid from monitorTable: row 0 holds the headers and row r + 1 shows table
    ''' row r. Only 25 of the 28 table columns are shown. vendedor, estado_venta and tipo_documento
    ''' stay in the table for the reissue and query code. Other methods address grid columns by
    ''' position (0 id, 2 documento, 13 to 15 notifications, 22 estado baja), so the order of the
    ''' two arrays below must match those indexes.
    ''' </summary>
    Private Sub CargarGridDesdeDataTable()
        If monitorTable Is Nothing Then Exit Sub

        ' headers and columnasMonitor are parallel arrays: index c gives both the grid caption and
        ' the DataTable column. The captions ESTADO and ESTADO BAJA are looked up by text in
        ' AplicarEstilosGrid, so renaming them turns off the coloring.
        Dim headers() As String = {"ID", "PREFIJO", "DOCUMENTO", "FECHA", "TIPO", "RUC", "CLIENTE", "MONTO", "ESTADO", "FIRMADO", "ENVÍO", "CÓDIGO", "OBSERVACIÓN", "NOTIF. CLIENTE", "NOTIF. VENDEDOR", "NOTIF. EMISOR", "CONTACTOS", "RESULTADO", "F. NOTIF.", "INTENTOS", "F. ENVÍO", "F. RESPUESTA", "ESTADO BAJA", "RESPUESTA BAJA", "F. BAJA"}
        Dim columnasMonitor() As String = {"id", "prefijo", "documento", "fecha", "tipo", "ruc", "cliente", "monto", "estado", "firmado", "envio", "codigo", "observacion", "notifica_cliente", "notifica_vendedor", "notifica_emisor", "contactos_notificados", "resultado_notificacion", "fecha_notificacion", "intentos", "fecha_envio", "fecha_respuesta", "estado_baja", "respuesta_baja", "fecha_baja"}

        ' One extra row for the header. The number of columns comes from the header array.
        GridDetalle.Redim(monitorTable.Rows.Count + 1, headers.Length)
        GridDetalle.FixedRows = 1
        GridDetalle.FixedColumns = 0

        ' A single header view is shared by all the header cells.
        Dim headerView As New SourceGrid.Cells.Views.ColumnHeader
        headerView.Font = New Font("Segoe UI", 9, FontStyle.Bold)
        headerView.BackColor = Color.FromArgb(240, 248, 255)
        headerView.Border = New DevAge.Drawing.RectangleBorder(New DevAge.Drawing.BorderLine(Color.FromArgb(200, 220, 240)), New DevAge.Drawing.BorderLine(Color.FromArgb(200, 220, 240)))

        For c As Integer = 0 To headers.Length - 1
            Dim headerCell As New SourceGrid.Cells.ColumnHeader(headers(c))
            headerCell.View = headerView
            GridDetalle(0, c) = headerCell
        Next

        ' One editor and one controller instance serve the three notification columns of every
        ' row. The controller reads the cell position from its context, so sharing them is enough.
        Dim comboBoxNotificacion As New SourceGrid.Cells.Editors.ComboBox(GetType(String), estadosNotificacion, True)
        ' With exclusive values, the editor accepts only the listed states.
        comboBoxNotificacion.StandardValuesExclusive = True

        Dim controladorNotificacion As New NotificacionComboController(Me)

        ' Editor para estado de baja
        Dim comboBoxEstadoBaja As New SourceGrid.Cells.Editors.ComboBox(GetType(String), estadosBaja, True)
        comboBoxEstadoBaja.StandardValuesExclusive = True
        ' Shared in the same way by every estado_baja cell. The controller also blocks editing for
        ' rows whose current value contains ACEPTADO.
        Dim controladorEstadoBaja As New EstadoBajaComboController(Me)

        For r As Integer = 0 To monitorTable.Rows.Count - 1
            Dim fila As DataRow = monitorTable.Rows(r)
            For c As Integer = 0 To columnasMonitor.Length - 1
                Dim columnName As String = columnasMonitor(c)
                Dim valorObj As Object = fila(columnName)
                ' DBNull is shown as empty text.
                Dim texto As String = If(valorObj Is DBNull.Value, String.Empty, valorObj.ToString())

                Dim celda As New SourceGrid.Cells.Cell(texto)

                If columnName = "notifica_cliente" OrElse columnName = "notifica_vendedor" OrElse columnName = "notifica_emisor" Then
                    celda.Editor = comboBoxNotificacion
                    celda.AddController(controladorNotificacion)
                ElseIf columnName = "estado_baja" Then
                    celda.Editor = comboBoxEstadoBaja
                    celda.AddController(controladorEstadoBaja)
                End If

                If columnName = "monto" Then
                    Dim montoValue As Decimal
                    ' The amount is reformatted with N2 in the current culture, for example 1234.5
                    ' as 1,234.50 where a comma groups thousands. If parsing fails, the raw text
                    ' stays.
                    If Decimal.TryParse(texto, montoValue) Then celda.Value = montoValue.ToString("N2")
                    celda.View = CrearVistaCelda(ObtenerAlineacionHorizontal(True, False))
                Else
                    celda.View = CrearVistaCelda(ObtenerAlineacionHorizontal(False, False))
                End If

                GridDetalle(r + 1, c) = celda
            Next
        Next

        ' Column widths are fitted before styling. Styling swaps views but keeps their fonts, so
        ' the measured widths still hold.
        AjustarColumnasGrid()
        AplicarEstilosGrid()
        GridDetalle.SelectionMode = SourceGrid.GridSelectionMode.Cell
        GridDetalle.Refresh()
        GridDetalle.Visible = True
    End Sub

    ''' <summary>
    ''' Takes the active cell of the selection and forwards it to ActualizarNotificacionDesdeCelda.
    ''' An empty selection, the header row and negative columns are ignored.
    ''' </summary>
    Private Sub EditorNotificacion_EditEnded(ByVal sender As Object, ByVal e As EventArgs)
        If GridDetalle.Selection Is Nothing OrElse GridDetalle.Selection.GetSelectionRegion().IsEmpty() Then Return
        Dim pos As Position = GridDetalle.Selection.ActivePosition
        If pos.Row <= 0 OrElse pos.Column < 0 Then Return
        ActualizarNotificacionDesdeCelda(pos.Row, pos.Column)
    End Sub

    ''' <summary>
    ''' Saves one notification cell. The id comes from grid column 0, and columns 13, 14 and 15 map
    ''' to notifica_cliente, notifica_vendedor and notifica_emisor. Any other column, the header row
    ''' or a non-numeric id returns silently. An empty value is saved as PENDIENTE, and anything
    ''' outside estadosNotificacion is refused with a status message.
    ''' </summary>
    Private Sub ActualizarNotificacionDesdeCelda(ByVal rowIndex As Integer, ByVal columnIndex As Integer)
        If rowIndex <= 0 Then Return

        Dim idCell As ICell = GridDetalle(rowIndex, 0)
        If idCell Is Nothing OrElse idCell.Value Is Nothing Then Return

        Dim id As Long
        If Not Long.TryParse(idCell.Value.ToString(), id) Then Return

        Dim fieldName As String = String.Empty
        ' These fixed indexes must match the column order in CargarGridDesdeDataTable. The mapping
        ' also limits fieldName to three known names, which ActualizarEstadoNotificacion puts
        ' unquoted into its UPDATE.
        Select Case columnIndex
            Case 13 : fieldName = "notifica_cliente"
            Case 14 : fieldName = "notifica_vendedor"
            Case 15 : fieldName = "notifica_emisor"
        End Select
        If String.IsNullOrWhiteSpace(fieldName) Then Return

        Dim celdaNotificacion As ICell = GridDetalle(rowIndex, columnIndex)
        Dim nuevoEstado As String = If(celdaNotificacion Is Nothing OrElse celdaNotificacion.Value Is Nothing, String.Empty, celdaNotificacion.Value.ToString())
        ' Normalized to upper case, so ' omitido ' is saved as OMITIDO.
        nuevoEstado = nuevoEstado.Trim().ToUpper()
        If String.IsNullOrWhiteSpace(nuevoEstado) Then nuevoEstado = "PENDIENTE"

        ' The check ignores case, but the value was already upper-cased, so what gets stored is
        ' always the upper-case form.
        Dim estadoValido As Boolean = Array.Exists(estadosNotificacion, Function(x) String.Equals(x, nuevoEstado, StringComparison.OrdinalIgnoreCase))

        If Not estadoValido Then
            MostrarStatus("Valor de notificación no válido.", True)
            Return
        End If

        If ActualizarEstadoNotificacion(id, fieldName, nuevoEstado) Then
            MostrarStatus("✓ Notificación actualizada", False)
        Else
            MostrarStatus("No se pudo actualizar la notificación.", True)
        End If
    End Sub

    ''' <summary>
    ''' Saves the cancellation state edited in grid column 22. An empty value becomes NINGUNO, and
    ''' unknown values are refused. SOLICITADA is accepted only when the send state is exactly
    ''' ACEPTADO and the comprobante state is neither ANULADO nor IRRECUPERABLE. When it is refused,
    ''' the monitor reloads so the grid drops the unsaved text.
    ''' </summary>
    Private Sub ActualizarEstadoBajaDesdeCelda(ByVal rowIndex As Integer, ByVal columnIndex As Integer)
        If rowIndex <= 0 OrElse columnIndex <> 22 Then Return
        Dim idCell As ICell = GridDetalle(rowIndex, 0)
        If idCell Is Nothing OrElse idCell.Value Is Nothing Then Return

        Dim id As Long
        If Not Long.TryParse(idCell.Value.ToString(), id) Then Return

        Dim estadoBajaCell As ICell = GridDetalle(rowIndex, columnIndex)
        Dim nuevoEstadoBaja As String = If(estadoBajaCell Is Nothing OrElse estadoBajaCell.Value Is Nothing, String.Empty, estadoBajaCell.Value.ToString())
        nuevoEstadoBaja = nuevoEstadoBaja.Trim().ToUpper()
        If String.IsNullOrWhiteSpace(nuevoEstadoBaja) Then nuevoEstadoBaja = "NINGUNO"

        Dim estadoBajaValido As Boolean = Array.Exists(estadosBaja, Function(x) String.Equals(x, nuevoEstadoBaja, StringComparison.OrdinalIgnoreCase))
        If Not estadoBajaValido Then
            MostrarStatus("Valor de baja no válido.", True)
            Return
        End If

        ' ===== VALIDACIONES ESTRICTAS SOLO PARA SOLICITADA =====
        If nuevoEstadoBaja = "SOLICITADA" Then
            ' Both states are read fresh from the database, not from monitorTable, whose values
            ' carry display prefixes and may be out of date.
            Dim estadoEnvio As String = UCase(Conexion.BuscarDato($"SELECT IFNULL(estado_envio_sunat,'') FROM tbl_monitor_sunat_pe WHERE id={id}", 0))
            Dim estadoComprobante As String = UCase(Conexion.BuscarDato($"SELECT IFNULL(estado_comprobante,'') FROM tbl_monitor_sunat_pe WHERE id={id}", 0))

            If estadoComprobante = "ANULADO" OrElse estadoComprobante = "IRRECUPERABLE" Then
                MessageBox.Show("El comprobante ya está anulado/irrecuperable: no corresponde solicitar baja.",
                                "Baja no permitida", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' The reload reverts the combo text that was not saved.
                CargarMonitor() : Return
            End If
            If estadoEnvio <> "ACEPTADO" Then
                MessageBox.Show("La factura no está ACEPTADA por SUNAT. Espere su aceptación antes de solicitar la baja." &
                                vbCrLf & "Si quedó firmada pero NO aceptada, use ♻ Anular y reemitir.",
                                "Baja no permitida", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                CargarMonitor() : Return
            End If
        End If

        If ActualizarEstadoBaja(id, nuevoEstadoBaja) Then
            MostrarStatus("✓ Estado de baja actualizado", False)
        Else
            MostrarStatus("No se pudo actualizar la baja.", True)
        End If
    End Sub

    ''' <summary>
    ''' Repeats the SOLICITADA rule so that a direct call cannot skip the grid's validation. A
    ''' refusal and any exception both return False. On success, the matching monitorTable row gets
    ''' the raw value, without the emoji label the query would give it, until the next reload.
    ''' </summary>
    Private Function ActualizarEstadoBaja(ByVal id As Long, ByVal nuevoValor As String) As Boolean
        Try
            ' Validación backend: solo permitir SOLICITADA si envío es ACEPTADO y comprobante NO está ANULADO/IRRECUPERABLE
            If UCase(Trim(nuevoValor)) = "SOLICITADA" Then
                Dim estadoEnvio As String = UCase(Conexion.BuscarDato($"SELECT IFNULL(estado_envio_sunat,'') FROM tbl_monitor_sunat_pe WHERE id={id}", 0))
                Dim estadoComprobante As String = UCase(Conexion.BuscarDato($"SELECT IFNULL(estado_comprobante,'') FROM tbl_monitor_sunat_pe WHERE id={id}", 0))
                If estadoEnvio <> "ACEPTADO" OrElse estadoComprobante = "ANULADO" OrElse estadoComprobante = "IRRECUPERABLE" Then
                    Return False
                End If
            End If
            Dim usuario As String = MySqlHelper.EscapeString(BDTools._usuarioLogueado)
            ' The value and the user name are escaped. id is a Long, so it is formatted as plain
            ' digits.
            Dim sql As String = $"UPDATE tbl_monitor_sunat_pe SET estado_baja = '{MySqlHelper.EscapeString(nuevoValor)}', usuario_actualizacion = '{usuario}', fecha_actualizacion = NOW() WHERE id = {id}"
            BDTools.UpdateRegistrosS(sql)

            If monitorTable IsNot Nothing Then
                Dim rows() As DataRow = monitorTable.Select($"id = {id}")
                If rows.Length > 0 Then rows(0)("estado_baja") = nuevoValor
            End If
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' fieldName is inserted as a column name, so callers must pass one of the three notification
    ''' columns, and ActualizarNotificacionDesdeCelda produces only those. Any exception returns
    ''' False without detail. On success the monitorTable row is patched with the raw value.
    ''' </summary>
    Private Function ActualizarEstadoNotificacion(ByVal id As Long, ByVal fieldName As String, ByVal nuevoValor As String) As Boolean
        Try
            Dim usuario As String = MySqlHelper.EscapeString(BDTools._usuarioLogueado)
            Dim sql As String = $"UPDATE tbl_monitor_sunat_pe SET {fieldName} = '{MySqlHelper.EscapeString(nuevoValor)}', usuario_actualizacion = '{usuario}', fecha_actualizacion = NOW() WHERE id = {id}"
            BDTools.UpdateRegistrosS(sql)

            If monitorTable IsNot Nothing Then
                Dim rows() As DataRow = monitorTable.Select($"id = {id}")
                If rows.Length > 0 Then rows(0)(fieldName) = nuevoValor
            End If
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' One-shot: hides the status label after one interval. Each MostrarStatus call restarts the
    ''' countdown.
    ''' </summary>
    Private Sub TimerStatus_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TimerStatus.Tick
        TimerStatus.Stop()
        lblStatus.Visible = False
    End Sub

    ''' <summary>
    ''' Full reload. It disables the buttons, hides and shrinks the grid, recreates monitorTable,
    ''' runs the query, copies the rows, rebuilds the grid and puts the summary in the title bar.
    ''' Buttons are enabled again only when rows were found, so an empty range leaves exports and
    ''' actions disabled. Errors are shown to the user, and Finally always restores the cursor.
    ''' </summary>
    Private Sub CargarMonitor()
        Try
            ActivarBotones(False)
            GridDetalle.Visible = False
            GridDetalle.Redim(1, 1)
            InicializarDataTable()
            Me.Cursor = Cursors.WaitCursor
            MostrarStatus("Cargando documentos...", False)

            ' Because the date filter is on v.fechahora, only monitor rows whose sale falls in the
            ' range are returned. Dates are sent as yyyy-MM-dd, and BETWEEN on the cast date
            ' includes both whole days. Text filters are escaped, and an empty box adds no
            ' condition. The ORDER BY lists RECHAZADO first, then OBSERVADO, then PENDIENTE, then
            ' everything else, with the newest emission first in each group.
            Dim sql As String = $"
                SELECT 
                    m.id,
                    m.prefijo,
                    CONCAT(m.prefijo, LPAD(m.serie, 3, '0'), '-', LPAD(m.numero, 8, '0')) AS documento,
                    DATE_FORMAT(v.fechahora, '%d/%m/%Y') AS fecha,
                    CASE m.tipo_documento
                        WHEN '01' THEN 'Factura'
                        WHEN '03' THEN 'Boleta de Venta'
                        WHEN '07' THEN 'Nota de Crédito'
                        WHEN '08' THEN 'Nota de Débito'
                        WHEN '09' THEN 'Guía de Remisión'
                        WHEN '20' THEN 'Comprobante de Retención'
                        WHEN '40' THEN 'Comprobante de Percepción'
                        ELSE m.tipo_documento
                    END AS tipo,
                    m.tipo_documento AS tipo_documento,
                    m.ruc_emisor AS ruc,
                    CASE 
                        WHEN v.id_cliente IS NOT NULL AND v.id_cliente != 'BOLETA' THEN 
                            LEFT(CONCAT(COALESCE(v.id_cliente, ''), ' - ', COALESCE(v.Cliente, '')), 50)
                        ELSE LEFT(COALESCE(v.Cliente, 'CLIENTE VARIOS'), 50)
                    END AS cliente,
                    CASE 
                        WHEN m.tipo_documento IN ('01', '03', '07', '08') THEN 
                            COALESCE(v.Total, 0)
                        ELSE 0
                    END AS monto,
                    CASE m.estado_comprobante
                        WHEN 'ACEPTADO' THEN '✅ ACEPTADO'
                        WHEN 'RECHAZADO' THEN '❌ RECHAZADO'
                        WHEN 'OBSERVADO' THEN '⚠️ OBSERVADO'
                        WHEN 'ANULADO' THEN '🚫 ANULADO'
                        WHEN 'IRRECUPERABLE' THEN '🛑 IRRECUPERABLE'
                        ELSE '⏳ PENDIENTE'
                    END AS estado,
                    CASE m.estado_firmado
                        WHEN 'PENDIENTE' THEN 'PENDIENTE'
                        WHEN 'FIRMADO' THEN 'FIRMADO'
                        WHEN 'ERROR' THEN 'ERROR'
                        ELSE m.estado_firmado
                    END AS firmado,
                    CASE m.estado_envio_sunat
                        WHEN 'PENDIENTE' THEN 'PENDIENTE'
                        WHEN 'ENVIADO' THEN 'ENVIADO'
                        WHEN 'ACEPTADO' THEN 'ACEPTADO'
                        WHEN 'RECHAZADO' THEN 'RECHAZADO'
                        WHEN 'ERROR' THEN 'ERROR'
                        WHEN 'ANULADO' THEN 'ANULADO'
                        WHEN 'IRRECUPERABLE' THEN 'IRRECUPERABLE'
                        ELSE m.estado_envio_sunat
                    END AS envio,
                    IFNULL(LEFT(m.codigo_respuesta_sunat, 15), '') AS codigo,
                    CASE m.estado_baja
                        WHEN 'NINGUNO' THEN '⚪ NINGUNO'
                        WHEN 'SOLICITADA' THEN '📋 SOLICITADA'
                        WHEN 'GENERADA' THEN '📄 GENERADA'
                        WHEN 'FIRMADA' THEN '✍️ FIRMADA'
                        WHEN 'ENVIADA' THEN '📨 ENVIADA'
                        WHEN 'ACEPTADO' THEN '✅ ACEPTADO'
                        WHEN 'RECHAZADO' THEN '❌ RECHAZADO'
                        WHEN 'OBSERVADO' THEN '⚠️ OBSERVADO'
                        WHEN 'EXPIRADO' THEN '⏰ EXPIRADO'
                        ELSE m.estado_baja
                    END AS estado_baja,
                    IFNULL(LEFT(m.respuesta_baja, 30), '') AS respuesta_baja,
                    IFNULL(LEFT(m.observaciones, 80), '') AS observacion,
                    IFNULL(m.notifica_cliente, '') AS notifica_cliente,
                    IFNULL(m.notifica_vendedor, '') AS notifica_vendedor,
                    IFNULL(m.notifica_emisor, '') AS notifica_emisor,
                    IFNULL(LEFT(m.contactos_notificados, 80), '') AS contactos_notificados,
                    IFNULL(LEFT(m.resultado_notificacion, 80), '') AS resultado_notificacion,
                    DATE_FORMAT(m.fecha_notificacion, '%d/%m/%Y %H:%i') AS fecha_notificacion,
                    CONCAT(m.intento_envio, '/', m.maximo_intentos) AS intentos,
                    DATE_FORMAT(m.fecha_envio_sunat, '%d/%m/%Y %H:%i') AS fecha_envio,
                    DATE_FORMAT(m.fecha_respuesta, '%d/%m/%Y %H:%i') AS fecha_respuesta,
                    DATE_FORMAT(m.fecha_baja, '%d/%m/%Y %H:%i') AS fecha_baja,
                    COALESCE(v.id_vendedor, '') AS vendedor,
                    COALESCE(v.Estado, 0) AS estado_venta
                FROM tbl_monitor_sunat_pe m
                LEFT JOIN tbl_ventah v ON m.tipo_documento = v.TipDoc 
                    AND m.serie = v.id_terminal 
                    AND m.numero = v.id_venta
                WHERE cast(v.fechahora as date) BETWEEN '{Format(TxtDesde.Value, "yyyy-MM-dd")}' 
                    AND '{Format(TxtHasta.Value, "yyyy-MM-dd")}'
                    {If(TxtCliente.Text.Trim.Length > 0, $" AND (v.Cliente LIKE '%{MySqlHelper.EscapeString(TxtCliente.Text)}%' OR v.id_cliente LIKE '%{MySqlHelper.EscapeString(TxtCliente.Text)}%')", "")}
                    {If(TxtIdSerie.Text.Trim.Length > 0, $" AND m.serie = '{MySqlHelper.EscapeString(TxtIdSerie.Text)}'", "")}
                    {If(TxtIdDocumento.Text.Trim.Length > 0, $" AND m.numero = '{MySqlHelper.EscapeString(TxtIdDocumento.Text)}'", "")}
                    {If(_btnIrrecuperables IsNot Nothing AndAlso _btnIrrecuperables.Checked, " AND (m.estado_comprobante IN ('IRRECUPERABLE','RECHAZADO') OR m.estado_envio_sunat IN ('ERROR','RECHAZADO','IRRECUPERABLE'))", "")}
                ORDER BY
                    CASE m.estado_comprobante
                        WHEN 'RECHAZADO' THEN 1
                        WHEN 'OBSERVADO' THEN 2
                        WHEN 'PENDIENTE' THEN 3
                        ELSE 4
                    END,
                    m.fecha_emision DESC"

            Dim DT As DataSet = BDTools.CargaDS(sql)

            If DT.Tables(0).Rows.Count > 0 Then
                For Each fila As DataRow In DT.Tables(0).Rows
                    ' Text is shortened a second time on top of SQL's LEFT. For example, a
                    ' 50-character cliente keeps 45 characters plus '...', 48 in all.
                    ' respuesta_baja is cut at 25 characters and the observation and notification
                    ' texts at 60.
                    Dim clienteText As String = fila("cliente").ToString()
                    If clienteText.Length > 45 Then clienteText = clienteText.Substring(0, 45) & "..."
                    Dim respuestaBajaText As String = fila("respuesta_baja").ToString()
                    If respuestaBajaText.Length > 25 Then respuestaBajaText = respuestaBajaText.Substring(0, 25) & "..."
                    Dim observacionText As String = ObtenerCampo(fila, "observacion", Nothing)
                    If observacionText.Length > 60 Then observacionText = observacionText.Substring(0, 60) & "..."
                    Dim contactosNotifText As String = ObtenerCampo(fila, "contactos_notificados", Nothing)
                    If contactosNotifText.Length > 60 Then contactosNotifText = contactosNotifText.Substring(0, 60) & "..."
                    Dim resultadoNotifText As String = ObtenerCampo(fila, "resultado_notificacion", Nothing)
                    If resultadoNotifText.Length > 60 Then resultadoNotifText = resultadoNotifText.Substring(0, 60) & "..."
                    ' Never NULL here, because the SQL CASE returns COALESCE(v.Total, 0) or 0.
                    Dim montoValor As Decimal = Convert.ToDecimal(fila("monto"))

                    Dim newRow As DataRow = monitorTable.NewRow()
                    newRow("id") = Convert.ToInt64(fila("id"))
                    newRow("prefijo") = fila("prefijo").ToString()
                    ' Built by SQL from the prefix, the series padded to 3 digits and the number
                    ' padded to 8. For example, prefix F, series 1 and number 42 give
                    ' F001-00000042.
                    newRow("documento") = fila("documento").ToString()
                    newRow("fecha") = fila("fecha").ToString()
                    newRow("tipo") = fila("tipo").ToString()
                    newRow("ruc") = fila("ruc").ToString()
                    newRow("cliente") = clienteText
                    newRow("monto") = montoValor
                    newRow("estado") = fila("estado").ToString()
                    newRow("firmado") = fila("firmado").ToString()
                    newRow("envio") = fila("envio").ToString()
                    newRow("codigo") = fila("codigo").ToString()
                    newRow("observacion") = observacionText
                    newRow("notifica_cliente") = ObtenerCampo(fila, "notifica_cliente", Nothing)
                    newRow("notifica_vendedor") = ObtenerCampo(fila, "notifica_vendedor", Nothing)
                    newRow("notifica_emisor") = ObtenerCampo(fila, "notifica_emisor", Nothing)
                    newRow("contactos_notificados") = contactosNotifText
                    newRow("resultado_notificacion") = resultadoNotifText
                    newRow("fecha_notificacion") = ObtenerCampo(fila, "fecha_notificacion", Nothing)
                    newRow("intentos") = fila("intentos").ToString()
                    newRow("fecha_envio") = fila("fecha_envio").ToString()
                    newRow("fecha_respuesta") = fila("fecha_respuesta").ToString()
                    newRow("estado_baja") = fila("estado_baja").ToString()
                    newRow("respuesta_baja") = respuestaBajaText
                    newRow("fecha_baja") = fila("fecha_baja").ToString()
                    newRow("vendedor") = fila("vendedor").ToString()
                    newRow("estado_venta") = fila("estado_venta").ToString()
                    newRow("tipo_documento") = fila("tipo_documento").ToString()
                    monitorTable.Rows.Add(newRow)
                Next

                ' The grid is built first, then the buttons are enabled and the title summary is
                ' computed from the same monitorTable.
                CargarGridDesdeDataTable()
                ActivarBotones(True)
                ActualizarResumenDesdeDataTable()
                AjustarColumnasGrid()
                MostrarStatus($"✓ {DT.Tables(0).Rows.Count} documentos cargados", False)
            Else
                ' Leaves a 1x1 grid, so the selection helpers find no data rows.
                GridDetalle.Redim(1, 1)
                GridDetalle.Visible = True
                MostrarStatus("No se encontraron documentos", True)
                MessageBox.Show("No se encontraron documentos en el rango de fechas seleccionado.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            DT.Dispose()
        Catch ex As Exception
            GridDetalle.Visible = True
            MostrarStatus($"Error: {ex.Message}", True)
            MessageBox.Show($"Error al cargar monitor: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Counts rows by the display text of estado, in order of precedence: ANULADO or IRRECUPERABLE
    ''' first, then ACEPTADO, RECHAZADO and OBSERVADO, and anything else as pending. It also adds up
    ''' monto. The result goes into the window title. Errors are swallowed, since the title is only
    ''' informational.
    ''' </summary>
    Private Sub ActualizarResumenDesdeDataTable()
        Try
            If monitorTable Is Nothing Then Exit Sub

            Dim totalDocs As Integer = monitorTable.Rows.Count
            Dim aceptados As Integer = 0, rechazados As Integer = 0
            Dim observados As Integer = 0, pendientes As Integer = 0, anulados As Integer = 0
            Dim totalMonto As Decimal = 0

            For Each fila As DataRow In monitorTable.Rows
                Dim estado As String = fila("estado").ToString().ToUpper()
                ' Tested first so that these rows are counted once, as cancelled, and never reach
                ' the later tests.
                If estado.Contains("ANULADO") OrElse estado.Contains("IRRECUPERABLE") Then
                    anulados += 1
                ElseIf estado.Contains("ACEPTADO") Then
                    aceptados += 1
                ElseIf estado.Contains("RECHAZADO") Then
                    rechazados += 1
                ElseIf estado.Contains("OBSERVADO") Then
                    observados += 1
                Else
                    pendientes += 1
                End If
                If fila("monto") IsNot DBNull.Value Then totalMonto += Convert.ToDecimal(fila("monto"))
            Next

            ' For example, three rows with one accepted and two pending show 'Total: 3 | ✅ 1 | ❌ 0
            ' | ⚠️ 0 | ⏳ 2 | 🚫 0' followed by the summed amount.
            Me.Text = $"Monitor SUNAT - Total: {totalDocs} | ✅ {aceptados} | ❌ {rechazados} | ⚠️ {observados} | ⏳ {pendientes} | 🚫 {anulados} | S/ {totalMonto:N2}"
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnBuscar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBuscar.Click
        CargarMonitor()
    End Sub

    Private Sub btnRefrescarMonitor_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRefrescarMonitor.Click
        CargarMonitor()
    End Sub

    ''' <summary>
    ''' Deletes monitor rows rather than changing their states. Documents whose comprobante or send
    ''' state contains ACEPTADO are counted as skipped and are never deleted, and ResetearAPendiente
    ''' checks this again. The final status lists the deleted, skipped and failed counts, and shows
    ''' in red when anything was skipped or failed.
    ''' </summary>
    Private Sub btnResetPendiente_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnResetPendiente.Click
        Dim ids As List(Of Long) = ObtenerIdsSeleccionados()
        If ids.Count = 0 Then
            MessageBox.Show("Seleccione al menos un documento para resetear.", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim msg As String = If(ids.Count = 1, "¿Desea reenviar el documento seleccionado?", $"¿Desea reenviar los {ids.Count} documentos seleccionados?")
        If MessageBox.Show(msg & vbCrLf & vbCrLf & "Se ELIMINARÁ la fila del monitor para que el documento se recargue desde cero en el próximo refresh (más confiable que cambiar estados, que a veces no se propagan correctamente).", "Confirmar reenvío", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then
            Return
        End If

        Dim contadorOk As Integer = 0
        Dim contadorError As Integer = 0
        Dim contadorAceptado As Integer = 0
        Me.Cursor = Cursors.WaitCursor

        For Each id As Long In ids
            ' Appending "" turns a Nothing result into an empty string before ToUpper.
            Dim estComp As String = (Conexion.BuscarDato($"SELECT IFNULL(estado_comprobante,'') FROM tbl_monitor_sunat_pe WHERE id={id}", 0) & "").ToUpper()
            Dim estEnvio As String = (Conexion.BuscarDato($"SELECT IFNULL(estado_envio_sunat,'') FROM tbl_monitor_sunat_pe WHERE id={id}", 0) & "").ToUpper()
            ' Contains is used instead of equality, so any state text that includes ACEPTADO also
            ' blocks the deletion.
            If estComp.Contains("ACEPTADO") OrElse estEnvio.Contains("ACEPTADO") Then
                contadorAceptado += 1
            ElseIf ResetearAPendiente(id) Then
                contadorOk += 1
            Else
                contadorError += 1
            End If
        Next

        Me.Cursor = Cursors.Default
        CargarMonitor()

        Dim partes As New List(Of String)
        If contadorOk > 0 Then partes.Add($"✓ {contadorOk} eliminado(s)")
        If contadorAceptado > 0 Then partes.Add($"🔒 {contadorAceptado} omitido(s) (ACEPTADO en SUNAT — usar nota de crédito)")
        If contadorError > 0 Then partes.Add($"⚠ {contadorError} con error")
        MostrarStatus(String.Join("  ·  ", partes), contadorError > 0 OrElse contadorAceptado > 0)
    End Sub

    ''' <summary>
    ''' A second guard against deleting accepted documents. A blocked attempt is written to the
    ''' event log as an error, and a failed delete is logged and returns False.
    ''' </summary>
    Private Function ResetearAPendiente(ByVal id As Long) As Boolean
        Try
            Dim estComp As String = (Conexion.BuscarDato($"SELECT IFNULL(estado_comprobante,'') FROM tbl_monitor_sunat_pe WHERE id={id}", 0) & "").ToUpper()
            Dim estEnvio As String = (Conexion.BuscarDato($"SELECT IFNULL(estado_envio_sunat,'') FROM tbl_monitor_sunat_pe WHERE id={id}", 0) & "").ToUpper()
            If estComp.Contains("ACEPTADO") OrElse estEnvio.Contains("ACEPTADO") Then
                EventLogHelper.LogError("MonitorSunat.ResetearAPendiente bloqueado", New Exception("Intento de reenviar doc ACEPTADO por SUNAT"), $"id={id} estComp={estComp} estEnvio={estEnvio}")
                Return False
            End If

            ' The row is deleted outright, so its notification, cancellation and retry fields are
            ' lost along with it.
            BDTools.UpdateRegistrosS($"DELETE FROM tbl_monitor_sunat_pe WHERE id = {id}")
            Return True
        Catch ex As Exception
            EventLogHelper.LogError("MonitorSunat.ResetearAPendiente", ex, "id=" & id)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Exports the whole monitorTable, including the three columns the grid hides, with XlsxWriter,
    ''' and opens the saved file in the spreadsheet application.
    ''' </summary>
    Private Sub btnExcel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnExcel.Click
        If monitorTable Is Nothing OrElse monitorTable.Rows.Count = 0 Then
            MessageBox.Show("No hay datos para exportar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Try
            ' The default file name carries a yyyyMMdd_HHmmss stamp, so repeated exports get
            ' different names.
            Dim saveDialog As New SaveFileDialog() With {
                .Filter = "Archivos Excel (*.xlsx)|*.xlsx",
                .DefaultExt = "xlsx",
                .Title = "Exportar a Excel",
                .FileName = $"Monitor_SUNAT_{Format(DateAndTime.Now, "yyyyMMdd_HHmmss")}.xlsx"
            }
            If saveDialog.ShowDialog() = DialogResult.OK Then
                Dim excelPath As String = XlsxWriter.GuardarTablaXlsx(saveDialog.FileName, monitorTable, "MonitorSUNAT")
                ExcelXmlExporter.OpenWithSpreadsheetApp(excelPath)
                MostrarStatus("✓ Exportado a Excel", False)
                MessageBox.Show("Exportación completada exitosamente.", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MostrarStatus($"Error al exportar: {ex.Message}", True)
            MessageBox.Show($"Error al exportar: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Writes an HTML report, not a PDF, and then opens the file just written.
    ''' </summary>
    Private Sub btnPdfExportar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPdfExportar.Click
        If monitorTable Is Nothing OrElse monitorTable.Rows.Count = 0 Then
            MessageBox.Show("No hay datos para exportar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Try
            Dim saveDialog As New SaveFileDialog() With {
                .Filter = "Archivos HTML (*.html)|*.html",
                .Title = "Exportar a HTML (vista previa)",
                .FileName = $"Monitor_SUNAT_{Format(DateAndTime.Now, "yyyyMMdd_HHmmss")}.html"
            }
            If saveDialog.ShowDialog() = DialogResult.OK Then
                ExportarDataTableAHTML(monitorTable, saveDialog.FileName)
                ' Starts the file by its path, so it opens in whatever program is associated with
                ' .html.
                Process.Start(saveDialog.FileName)
                MostrarStatus("✓ Exportado a HTML", False)
                MessageBox.Show("Reporte generado exitosamente.", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MostrarStatus($"Error al exportar: {ex.Message}", True)
            MessageBox.Show($"Error al exportar: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a self-contained UTF-8 HTML table with one header per DataTable column, using the raw
    ''' column names, and one row per DataRow. Every value is HTML-encoded. The row class sets the
    ''' background from estado. The default is pendiente, which also covers ANULADO and
    ''' IRRECUPERABLE rows.
    ''' </summary>
    Private Sub ExportarDataTableAHTML(ByVal dataTable As DataTable, ByVal filePath As String)
        Using writer As New StreamWriter(filePath, False, System.Text.Encoding.UTF8)
            writer.WriteLine("<!DOCTYPE html><html><head><meta charset='UTF-8'>")
            writer.WriteLine($"<title>Monitor SUNAT - {DateTime.Now:dd/MM/yyyy HH:mm:ss}</title>")
            writer.WriteLine("<style>")
            writer.WriteLine("body{font-family:'Segoe UI',Arial,sans-serif;margin:20px}")
            writer.WriteLine("h2{color:#333;border-bottom:2px solid #4CAF50;padding-bottom:10px}")
            writer.WriteLine(".fecha{color:#666;margin-bottom:20px}")
            writer.WriteLine("table{border-collapse:collapse;width:100%;font-size:11px}")
            writer.WriteLine("th,td{border:1px solid #ddd;padding:6px;text-align:left;white-space:nowrap}")
            writer.WriteLine("th{background-color:#4CAF50;color:white;font-weight:bold;position:sticky;top:0}")
            writer.WriteLine("tr:nth-child(even){background-color:#f9f9f9}")
            writer.WriteLine(".aceptado{background-color:#d4edda !important}")
            writer.WriteLine(".rechazado{background-color:#f8d7da !important}")
            writer.WriteLine(".observado{background-color:#fff3cd !important}")
            writer.WriteLine(".pendiente{background-color:#e2e3e5 !important}")
            writer.WriteLine(".monto{text-align:right}")
            writer.WriteLine(".intentos{text-align:center}")
            writer.WriteLine(".table-container{overflow-x:auto;max-width:100%}")
            writer.WriteLine("</style></head><body>")
            writer.WriteLine("<h2>📊 Monitor de Documentos SUNAT</h2>")
            writer.WriteLine($"<div class='fecha'>Generado: {DateTime.Now:dd/MM/yyyy HH:mm:ss}</div>")
            writer.WriteLine("<div class='table-container'><table>")

            writer.WriteLine("<tr>")
            For Each column As DataColumn In dataTable.Columns
                ' Column names are written as they are in the DataTable, not as the grid's
                ' captions.
                writer.WriteLine($"<th style='min-width:80px'>{System.Web.HttpUtility.HtmlEncode(column.ColumnName)}</th>")
            Next
            writer.WriteLine("</tr>")

            For Each row As DataRow In dataTable.Rows
                Dim rowClass As String = "pendiente"

                ' The three tests are separate If statements, not ElseIf, so a later match
                ' overrides an earlier one.
                Dim estadoValue As String = row("estado").ToString().ToUpper()
                If estadoValue.Contains("ACEPTADO") Then rowClass = "aceptado"
                If estadoValue.Contains("RECHAZADO") Then rowClass = "rechazado"
                If estadoValue.Contains("OBSERVADO") Then rowClass = "observado"
                writer.WriteLine($"<tr class='{rowClass}'>")
                For Each column As DataColumn In dataTable.Columns
                    Dim cellClass As String = ""
                    If column.ColumnName = "monto" Then cellClass = "class='monto'"
                    If column.ColumnName = "intentos" Then cellClass = "class='intentos'"
                    ' An empty cellClass produces '<td >', which browsers accept.
                    writer.WriteLine($"<td {cellClass}>{System.Web.HttpUtility.HtmlEncode(row(column).ToString())}</td>")
                Next
                writer.WriteLine("</tr>")
            Next
            writer.WriteLine("</table></div></body></html>")
        End Using
    End Sub

    ''' <summary>
    ''' Double-clicking a data row opens the detail dialog, except on the notification columns 13 to
    ''' 15, where clicks belong to the combo editor.
    ''' </summary>
    Private Sub GridDetalle_DoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs)
        If GridDetalle.Selection Is Nothing OrElse GridDetalle.Selection.GetSelectionRegion().IsEmpty() Then Return

        Dim rowIndex As Integer = GridDetalle.Selection.ActivePosition.Row
        Dim columnIndex As Integer = GridDetalle.Selection.ActivePosition.Column

        ' These indexes must stay aligned with the column order in CargarGridDesdeDataTable.
        If columnIndex = 13 OrElse columnIndex = 14 OrElse columnIndex = 15 Then Return

        If rowIndex > 0 Then VerDetalleDocumentoDesdeGrid(rowIndex)
    End Sub

    ''' <summary>
    ''' Reads the full monitor row and its sale by id again, builds six text blocks and shows them
    ''' in DetalleMonitorSunat. The id and the document label are taken from grid columns 0 and 2.
    ''' Nothing is shown unless the query returns exactly one row, and any error is reported in a
    ''' message box.
    ''' </summary>
    Private Sub VerDetalleDocumentoDesdeGrid(ByVal rowIndex As Integer)
        Try
            Dim id As String = GridDetalle(rowIndex, 0).Value.ToString()
            Dim documento As String = GridDetalle(rowIndex, 2).Value.ToString()

            Dim sqlDetalle As String = $"
                SELECT m.*, v.Cliente, v.id_cliente, v.Total, v.Estado as estado_venta, v.id_vendedor, v.FechaHora, v.Comentarios
                FROM tbl_monitor_sunat_pe m
                LEFT JOIN tbl_ventah v ON m.tipo_documento = v.TipDoc AND m.serie = v.id_terminal AND m.numero = v.id_venta
                WHERE m.id = {id}"
            Dim ds As DataSet = BDTools.CargaDS(sqlDetalle)

            ' Exactly one row is expected, because the query filters on a single m.id.
            If ds.Tables(0).Rows.Count = 1 Then
                Dim row As DataRow = ds.Tables(0).Rows(0)
                Dim infoBasica As New StringBuilder()
                Dim infoCliente As New StringBuilder()
                Dim infoSunat As New StringBuilder()
                Dim infoCorreo As New StringBuilder()
                Dim infoBaja As New StringBuilder()
                Dim infoFechas As New StringBuilder()

                infoBasica.AppendLine($"Documento: {documento}")
                infoBasica.AppendLine($"Prefijo: {row("prefijo")}")
                infoBasica.AppendLine($"Tipo: {row("tipo_documento")}")
                infoBasica.AppendLine($"Serie: {row("serie")}")
                infoBasica.AppendLine($"Número: {row("numero")}")
                ' A NULL fecha_emision makes Convert.ToDateTime throw, which ends in the error
                ' message below.
                infoBasica.AppendLine($"Fecha Emisión: {Convert.ToDateTime(row("fecha_emision")):dd/MM/yyyy}")

                infoCliente.AppendLine($"RUC: {row("id_cliente")}")
                infoCliente.AppendLine($"Nombre: {row("Cliente")}")
                If row("Total") IsNot DBNull.Value Then infoCliente.AppendLine($"Monto: {Convert.ToDecimal(row("Total")):N2}")

                infoSunat.AppendLine($"Estado Comprobante: {row("estado_comprobante")}")
                infoSunat.AppendLine($"Estado Envío: {row("estado_envio_sunat")}")
                infoSunat.AppendLine($"Código Respuesta: {row("codigo_respuesta_sunat")}")
                infoSunat.AppendLine($"Observaciones: {row("observaciones")}")
                infoSunat.AppendLine($"Intentos: {row("intento_envio")}/{row("maximo_intentos")}")

                ' ===== CORREO DE NOTIFICACIÓN - SEPARADO DEL CAMPO OBSERVACIONES =====
                Dim nocliente As String = LimpiarNotificacion(ObtenerCampo(row, "notifica_cliente", Nothing))
                Dim novendedor As String = LimpiarNotificacion(ObtenerCampo(row, "notifica_vendedor", Nothing))
                Dim noemisor As String = LimpiarNotificacion(ObtenerCampo(row, "notifica_emisor", Nothing))

                infoCorreo.AppendLine($"Cliente    : {nocliente}")
                infoCorreo.AppendLine($"Vendedor   : {novendedor}")
                infoCorreo.AppendLine($"Notificador: {noemisor}")
                infoCorreo.AppendLine()
                infoCorreo.AppendLine("Contactos:")
                infoCorreo.AppendLine(LimpiarNotificacion(ObtenerCampo(row, "contactos_notificados", Nothing)))
                infoCorreo.AppendLine()
                infoCorreo.AppendLine("Resultado:")
                infoCorreo.AppendLine(FormatearListaNotificacion(ObtenerCampo(row, "resultado_notificacion", Nothing)))
                Dim fechaNotificacion As String = ObtenerCampo(row, "fecha_notificacion", Nothing)
                infoCorreo.AppendLine($"Fecha Notificación: {If(String.IsNullOrWhiteSpace(fechaNotificacion), "Pendiente", fechaNotificacion)}")

                infoBaja.AppendLine($"Estado Baja: {row("estado_baja")}")
                infoBaja.AppendLine($"Respuesta Baja: {row("respuesta_baja")}")
                ' DBNull dates show Pendiente. Present dates include seconds, unlike the minute
                ' precision in the grid.
                infoBaja.AppendLine($"Fecha Baja: {If(row("fecha_baja") Is DBNull.Value, "Pendiente", Convert.ToDateTime(row("fecha_baja")).ToString("dd/MM/yyyy HH:mm:ss"))}")

                infoFechas.AppendLine($"Fecha Envío: {If(row("fecha_envio_sunat") Is DBNull.Value, "Pendiente", Convert.ToDateTime(row("fecha_envio_sunat")).ToString("dd/MM/yyyy HH:mm:ss"))}")
                infoFechas.AppendLine($"Fecha Respuesta: {If(row("fecha_respuesta") Is DBNull.Value, "Pendiente", Convert.ToDateTime(row("fecha_respuesta")).ToString("dd/MM/yyyy HH:mm:ss"))}")

                ' Using disposes the dialog after ShowDialog returns.
                Using detalleForm As New DetalleMonitorSunat()
                    detalleForm.Text = $"Detalle del Documento - {documento}"
                    detalleForm.CargarDetalle(infoBasica.ToString(), infoCliente.ToString(), infoSunat.ToString(), infoCorreo.ToString(), infoBaja.ToString(), infoFechas.ToString())
                    detalleForm.ShowDialog(Me)
                End Using
            End If

            ds.Dispose()
        Catch ex As Exception
            MessageBox.Show($"Error al obtener detalles: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Enter (character 13) in any of the three filter boxes runs the same search as the button.
    ''' </summary>
    Private Sub TxtCliente_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles TxtCliente.KeyPress
        If (e.KeyChar = System.Convert.ToChar(13)) Then
            btnBuscar_Click(sender, e)
        End If
    End Sub

    Private Sub TxtIdSerie_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles TxtIdSerie.KeyPress
        If (e.KeyChar = System.Convert.ToChar(13)) Then
            btnBuscar_Click(sender, e)
        End If
    End Sub

    Private Sub TxtIdDocumento_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles TxtIdDocumento.KeyPress
        If (e.KeyChar = System.Convert.ToChar(13)) Then
            btnBuscar_Click(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Bulk CDR query. It keeps only the selected ids whose prefijo in monitorTable is exactly 'F',
    ''' reports how many were dropped, asks for confirmation above five documents, and then hands
    ''' the list to a new BackgroundWorker. Progress and completion come back through the worker's
    ''' events.
    ''' </summary>
    Private Sub btnActualizarEstado_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnActualizarEstado.Click
        Dim idsSeleccionados As List(Of Long) = ObtenerIdsSeleccionados()
        If idsSeleccionados.Count = 0 Then
            MessageBox.Show("Por favor, seleccione al menos un documento para actualizar.", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim idsConPrefijoF As New List(Of Long)
        For Each id As Long In idsSeleccionados
            Dim rows() As DataRow = monitorTable.Select($"id = {id}")
            If rows.Length > 0 Then
                Dim prefijo As String = rows(0)("prefijo").ToString()
                ' Exact, case-sensitive comparison, which is stricter than the trimmed,
                ' case-insensitive check in btlcpesunat_Click.
                If prefijo = "F" Then idsConPrefijoF.Add(id)
            End If
        Next

        If idsConPrefijoF.Count = 0 Then
            MessageBox.Show("Ninguno de los documentos seleccionados tiene prefijo 'F'.", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' The message is only informational; processing continues with the filtered list.
        If idsConPrefijoF.Count <> idsSeleccionados.Count Then
            MessageBox.Show($"Se omitieron {idsSeleccionados.Count - idsConPrefijoF.Count} documento(s) sin prefijo 'F'.{vbCrLf}Se procesarán {idsConPrefijoF.Count} documento(s).", "Documentos omitidos", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        ' For example, six documents ask for confirmation and five do not.
        If idsConPrefijoF.Count > 5 Then
            If MessageBox.Show($"Ha seleccionado {idsConPrefijoF.Count} documentos.{vbCrLf}¿Desea continuar?", "Confirmar", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                Return
            End If
        End If

        ' Handlers are attached to the new instance only, so each run has exactly one set.
        BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        BackgroundWorker1.WorkerReportsProgress = True
        BackgroundWorker1.WorkerSupportsCancellation = True
        AddHandler BackgroundWorker1.DoWork, AddressOf ActualizarEstadosEnBackground
        AddHandler BackgroundWorker1.ProgressChanged, AddressOf ActualizarEstadosProgress
        AddHandler BackgroundWorker1.RunWorkerCompleted, AddressOf ActualizarEstadosCompleted

        cancelarOperacion = False
        MostrarStatus($"Iniciando actualización de {idsConPrefijoF.Count} documento(s)...", False)
        Me.Cursor = Cursors.WaitCursor

        ' The filtered list is passed as the argument, so the worker never reads the grid.
        BackgroundWorker1.RunWorkerAsync(idsConPrefijoF)
    End Sub

    ''' <summary>
    ''' Runs off the UI thread. Each id is queried on its own, and a failure only adds to the error
    ''' count. Progress is an integer percentage: with 3 ids the steps are CInt(33.3) = 33,
    ''' CInt(66.7) = 67 and 100.
    ''' </summary>
    Private Sub ActualizarEstadosEnBackground(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim worker As System.ComponentModel.BackgroundWorker = CType(sender, System.ComponentModel.BackgroundWorker)
        Dim idsSeleccionados As List(Of Long) = CType(e.Argument, List(Of Long))
        Dim totalDocs As Integer = idsSeleccionados.Count
        Dim docsErrores As Integer = 0
        Dim docsActualizados As Integer = 0

        For i As Integer = 0 To idsSeleccionados.Count - 1
            ' A cancellation request is honored only between documents, not during a call to
            ' SUNAT.
            If worker.CancellationPending Then
                e.Cancel = True
                Exit Sub
            End If

            Dim id As Long = idsSeleccionados(i)
            Try
                If ConsultarEstadoSunatEnBackground(id) Then
                    docsActualizados += 1
                Else
                    docsErrores += 1
                End If
            Catch
                docsErrores += 1
            End Try

            ' Multiplying before dividing gives the percentage, and totalDocs is at least 1
            ' because the caller never starts with an empty list.
            Dim progreso As Integer = CInt(((i + 1) * 100) / totalDocs)
            worker.ReportProgress(progreso, $"Procesando {i + 1} de {totalDocs} - ✓{docsActualizados} ✗{docsErrores}")
        Next

        ' A (updated, errors) pair, read by ActualizarEstadosCompleted.
        e.Result = New Tuple(Of Integer, Integer)(docsActualizados, docsErrores)
    End Sub

    Private Sub ActualizarEstadosProgress(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        MostrarStatus(e.UserState.ToString(), False)
    End Sub

    ''' <summary>
    ''' Only a normal completion reloads the monitor. A cancelled or failed run leaves the grid as
    ''' it was.
    ''' </summary>
    Private Sub ActualizarEstadosCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Me.Cursor = Cursors.Default

        If e.Cancelled Then
            MostrarStatus("✓ Actualización cancelada", True)
        ElseIf e.Error IsNot Nothing Then
            MostrarStatus($"✗ Error: {e.Error.Message}", True)
        Else
            Dim resultado As Tuple(Of Integer, Integer) = CType(e.Result, Tuple(Of Integer, Integer))
            ' The reload shows its own status message. The result message comes after it and
            ' replaces it.
            CargarMonitor()
            MostrarStatus($"✓ Actualización completada - ✓{resultado.Item1} ✗{resultado.Item2}", False)
        End If
    End Sub

    ''' <summary>
    ''' Walks every range in the selection, in any column, and collects the distinct ids from grid
    ''' column 0 of the rows it covers, in the order first seen. The header row and values that do
    ''' not parse as Long are skipped. For example, selecting three cells in the same row yields one
    ''' id.
    ''' </summary>
    Private Function ObtenerIdsSeleccionados() As List(Of Long)
        Dim ret As New List(Of Long)

        If GridDetalle.Selection Is Nothing OrElse GridDetalle.Selection.GetSelectionRegion().IsEmpty() Then
            Return ret
        End If

        Dim region As RangeRegion = GridDetalle.Selection.GetSelectionRegion()

        ' A range may span several rows, so every row from Start to End is visited.
        For Each rangeToAnalize As Range In region
            Dim irow As Integer = rangeToAnalize.Start.Row
            Dim endRow As Integer = rangeToAnalize.End.Row

            For Row As Integer = irow To endRow
                If Row > 0 Then
                    Dim id As Object = GridDetalle(Row, 0).Value
                    If id IsNot Nothing Then
                        Dim idLong As Long
                        If Long.TryParse(id.ToString(), idLong) Then
                            ' Contains keeps the list free of duplicates when several ranges cover
                            ' the same row.
                            If Not ret.Contains(idLong) Then ret.Add(idLong)
                        End If
                    End If
                End If
            Next
        Next

        Return ret
    End Function

    ''' <summary>
    ''' Background form of the single query. It reads type, series, number and prefix from the
    ''' database, asks SUNAT's getStatusCdr for the CDR, saves and parses it with GuardarCDR, and
    ''' writes the mapped state. Unlike btlcpesunat_Click, it appends the description to
    ''' observaciones instead of replacing it, and it does not patch monitorTable, because the
    ''' completion handler reloads everything. Any exception returns False.
    ''' </summary>
    Private Function ConsultarEstadoSunatEnBackground(ByVal id As Long) As Boolean
        Try
            Dim sqlGet As String = $"SELECT m.tipo_documento, m.serie, m.numero, m.prefijo FROM tbl_monitor_sunat_pe m WHERE m.id = {id}"
            Dim dsGet As DataSet = BDTools.CargaDS(sqlGet)
            ' The prefix is checked again against the database, since the filter in the caller
            ' used monitorTable.
            If dsGet.Tables(0).Rows.Count = 0 Then Return False

            Dim row As DataRow = dsGet.Tables(0).Rows(0)

            Dim prefijo As String = row("prefijo").ToString()
            If prefijo <> "F" Then Return False
            Dim tipoDoc As String = row("tipo_documento").ToString()
            Dim serie As String = row("serie").ToString()
            Dim numero As Integer = Convert.ToInt32(row("numero"))

            Using webService As New RalraLio.SunatStateInvoice.billServiceClient
                ' The credential's user name is the company RUC followed by the SUNAT user, added
                ' as an endpoint behavior before the call.
                Dim ssl As New PasswordDigestBehavior(Declaraciones.RucdeEmpresa & Declaraciones.UserSunat, Declaraciones.PassSunat)
                webService.Endpoint.EndpointBehaviors.Add(ssl)
                ' The series is sent as 'F' plus the number padded to three digits. For example,
                ' series 1 becomes F001.
                Dim serieCompleta As String = "F" & serie.PadLeft(3, "0"c)
                Dim statusResponse As RalraLio.SunatStateInvoice.statusResponse = webService.getStatusCdr(Declaraciones.RucdeEmpresa, tipoDoc, serieCompleta, numero)
                ' The number is padded to seven digits, so number 42 of type 01 in series F001
                ' gives RUC-01-F001-0000042. A number with more digits stays as it is.
                Dim nombreArchivo As String = $"{Declaraciones.RucdeEmpresa}-{tipoDoc}-{serieCompleta}-{numero.ToString().PadLeft(7, "0"c)}"

                ' The document is marked as checked without a CDR, and the call returns False, so
                ' it counts as an error in the run.
                If statusResponse Is Nothing OrElse statusResponse.content Is Nothing Then
                    ' SUNAT no devolvió CDR: se marca la verificación y la fila no se modifica.
                    ReemisionLocal.MarcarVerificadoSinCdr(tipoDoc, CInt(Val(serie)), numero)
                    EventLogHelper.LogInfo($"Consulta masiva: SUNAT no devolvió CDR para {nombreArchivo}. Fila sin modificar.", $"id={id}")
                    Return False
                End If

                ' Saved in a Temp folder next to the executable. GuardarCDR creates the folder if
                ' it is missing.
                Dim rutaArchivo As String = Path.Combine(Application.StartupPath, "Temp", $"{nombreArchivo}.zip")
                Dim respuesta As RespuestaCDR = GuardarCDR(statusResponse.content, rutaArchivo)

                ' An invalid CDR leaves the row unchanged and only logs the reason GuardarCDR
                ' gave.
                If Not respuesta.EsValido Then
                    EventLogHelper.LogInfo($"Consulta masiva sin resultado para {nombreArchivo}: {respuesta.Motivo}. Fila sin modificar.", $"id={id}")
                    Return False
                End If

                ' Código de respuesta:
                ' 0  = ACEPTADO
                ' 0XXX = OBSERVADO
                ' otro = RECHAZADO
                Dim estadoComprobante As String
                Dim estadoEnvio As String

                ' Codes are compared as text. For example, '0102' starts with '0' and maps to
                ' OBSERVADO, while '2800' maps to RECHAZADO. Both state columns always get the
                ' same value.
                If respuesta.Codigo = "0" Then
                    estadoComprobante = "ACEPTADO"
                    estadoEnvio = "ACEPTADO"
                ElseIf respuesta.Codigo.StartsWith("0") Then
                    estadoComprobante = "OBSERVADO"
                    estadoEnvio = "OBSERVADO"
                Else
                    estadoComprobante = "RECHAZADO"
                    estadoEnvio = "RECHAZADO"
                End If

                ' Only monitor-level fields change. The CONCAT keeps earlier observations, with '|
                ' ' between them and the new description.
                Dim sqlUpdateEstado As String = $"
                    UPDATE tbl_monitor_sunat_pe
                    SET estado_comprobante = '{estadoComprobante}',
                        codigo_respuesta_sunat = '{MySqlHelper.EscapeString(respuesta.Codigo)}',
                        estado_envio_sunat = '{estadoEnvio}',
                        fecha_respuesta = NOW(),
                        observaciones = CONCAT(IFNULL(observaciones, ''), '| {MySqlHelper.EscapeString(respuesta.Descripcion)}')
                    WHERE id = {id}"

                BDTools.UpdateRegistrosS(sqlUpdateEstado)
                Return True
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Single-document CDR query on the UI thread. With several rows selected it offers the bulk
    ''' path, and answering No falls through to query only the first id. The document must have
    ''' prefix F (trimmed, any case), type 01, 07 or 08, and a display state that does not contain
    ''' ACEPTADO.
    ''' </summary>
    Private Sub btlcpesunat_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btlcpesunat.Click
        Dim idsSeleccionados As List(Of Long) = ObtenerIdsSeleccionados()
        If idsSeleccionados.Count = 0 Then
            MessageBox.Show("Seleccione un documento para consultar.", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' Yes hands the whole selection to btnActualizarEstado_Click, which applies its own prefix
        ' filter and confirmation.
        If idsSeleccionados.Count > 1 Then
            If MessageBox.Show($"Ha seleccionado {idsSeleccionados.Count} documentos. ¿Desea actualizar todos?", "Múltiple", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                btnActualizarEstado_Click(sender, e)
                Return
            End If
        End If

        ' The first id in the order ObtenerIdsSeleccionados found it.
        Dim id As Long = idsSeleccionados(0)
        Dim rows() As DataRow = monitorTable.Select($"id = {id}")
        If rows.Length = 0 Then Return
        Dim documento As String = rows(0)("documento").ToString()
        Dim prefijo As String = rows(0)("prefijo").ToString()
        Dim tipo_doc As String = rows(0)("tipo_documento").ToString()
        Dim estado_actual As String = rows(0)("estado").ToString()

        ' Compared after trimming and ignoring case, so ' f ' passes here even though the bulk
        ' path would skip it.
        If Not prefijo.Trim.Equals("F", StringComparison.OrdinalIgnoreCase) Then
            MessageBox.Show($"El documento {documento} tiene prefijo '{prefijo}'. Solo documentos con prefijo 'F' pueden consultarse.", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        If tipo_doc <> "01" AndAlso tipo_doc <> "07" AndAlso tipo_doc <> "08" Then
            MessageBox.Show($"Tipo {tipo_doc} no válido. Solo 01, 07, 08.", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' Checks the display text, for example '✅ ACEPTADO'.
        If estado_actual.ToUpper.Contains("ACEPTADO") Then
            MessageBox.Show("No se puede consultar CPE cuando el documento está ACEPTADO.", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        If MessageBox.Show($"¿Consultar estado de {documento}?", "Confirmar", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Return

        MostrarStatus("Consultando SUNAT...", False)
        Me.Cursor = Cursors.WaitCursor

        Try
            Dim sqlGet As String = $"SELECT m.tipo_documento, m.serie, m.numero FROM tbl_monitor_sunat_pe m WHERE m.id = {id}"
            Dim dsGet As DataSet = BDTools.CargaDS(sqlGet)
            ' This early Return still runs Finally, which restores the cursor.
            If dsGet.Tables(0).Rows.Count = 0 Then Return

            Dim row As DataRow = dsGet.Tables(0).Rows(0)
            Dim tipoDoc As String = row("tipo_documento").ToString()
            Dim serie As String = row("serie").ToString()
            Dim numero As Integer = Convert.ToInt32(row("numero"))

            Using webService As New RalraLio.SunatStateInvoice.billServiceClient
                Dim ssl As New PasswordDigestBehavior(Declaraciones.RucdeEmpresa & Declaraciones.UserSunat, Declaraciones.PassSunat)
                webService.Endpoint.EndpointBehaviors.Add(ssl)
                Dim serieCompleta As String = "F" & serie.PadLeft(3, "0"c)
                Dim statusResponse As RalraLio.SunatStateInvoice.statusResponse = webService.getStatusCdr(Declaraciones.RucdeEmpresa, tipoDoc, serieCompleta, numero)

                If statusResponse Is Nothing OrElse statusResponse.content Is Nothing Then
                    ' SUNAT no devolvió CDR: se marca la verificación y la fila no se modifica.
                    ReemisionLocal.MarcarVerificadoSinCdr(tipoDoc, CInt(Val(serie)), numero)
                    MostrarStatus("SUNAT no devolvió CDR para este documento.", True)
                    MessageBox.Show("SUNAT no devolvió un CDR para este documento. Es posible que aún no haya sido procesado.", "Sin CDR", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                End If

                ' The same naming as the bulk path: RUC, type, padded series and the number padded
                ' to seven digits.
                Dim rutaArchivo As String = Path.Combine(Application.StartupPath, "Temp", $"{Declaraciones.RucdeEmpresa}-{tipoDoc}-{serieCompleta}-{numero.ToString().PadLeft(7, "0"c)}.zip")
                Dim respuesta As RespuestaCDR = GuardarCDR(statusResponse.content, rutaArchivo)

                If Not respuesta.EsValido Then
                    EventLogHelper.LogInfo($"Consulta CDR sin resultado para {documento}: {respuesta.Motivo}. No se modificó la fila del monitor.", $"id={id}")
                    MostrarStatus("SUNAT no devolvió información para este documento.", True)
                    MessageBox.Show("SUNAT no devolvió información para este comprobante." & vbCrLf & vbCrLf & "Puede deberse a que el ticket original ha expirado, el comprobante fue rechazado hace tiempo o no está registrado." & vbCrLf & vbCrLf & "Revise el detalle en el campo Observaciones para el diagnóstico original.", "Sin información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If

                ' Código de respuesta:
                ' 0  = ACEPTADO
                ' 0XXX = OBSERVADO
                ' otro = RECHAZADO
                Dim estadoComprobante As String
                Dim estadoEnvio As String
                Dim estadoVisual As String

                If respuesta.Codigo = "0" Then
                    estadoComprobante = "ACEPTADO"
                    estadoEnvio = "ACEPTADO"
                    estadoVisual = "✅ ACEPTADO"
                ElseIf respuesta.Codigo.StartsWith("0") Then
                    estadoComprobante = "OBSERVADO"
                    estadoEnvio = "OBSERVADO"
                    estadoVisual = "⚠️ OBSERVADO"
                Else
                    estadoComprobante = "RECHAZADO"
                    estadoEnvio = "RECHAZADO"
                    estadoVisual = "❌ RECHAZADO"
                End If

                ' Here observaciones is overwritten with the CDR description, while the bulk path
                ' appends to it.
                Dim sqlUpdateEstado As String = $"
                    UPDATE tbl_monitor_sunat_pe 
                    SET estado_comprobante = '{estadoComprobante}',
                        codigo_respuesta_sunat = '{MySqlHelper.EscapeString(respuesta.Codigo)}',
                        estado_envio_sunat = '{estadoEnvio}',
                        fecha_respuesta = NOW(),
                        observaciones = '{MySqlHelper.EscapeString(respuesta.Descripcion)}'
                    WHERE id = {id}"

                BDTools.UpdateRegistrosS(sqlUpdateEstado)

                ' monitorTable is patched with the same labels the SQL CASE produces, and
                ' fecha_respuesta uses the query's dd/MM/yyyy HH:mm format, so the grid can be
                ' rebuilt without going back to the database and the current rows and their order
                ' stay.
                rows(0)("estado") = estadoVisual
                rows(0)("envio") = estadoEnvio
                rows(0)("codigo") = respuesta.Codigo
                rows(0)("fecha_respuesta") = DateTime.Now.ToString("dd/MM/yyyy HH:mm")

                ' Rebuilding the grid also reapplies the state colors, and the title summary is
                ' recounted from the patched table.
                CargarGridDesdeDataTable()
                ActualizarResumenDesdeDataTable()

                MostrarStatus($"✓ Consulta completada - {estadoEnvio}", False)
                ' The Information icon is used only for code '0'. Observed and rejected results
                ' show the warning icon.
                MessageBox.Show($"Documento: {documento}{vbCrLf}Código: {respuesta.Codigo}{vbCrLf}{respuesta.Descripcion}", "Resultado", MessageBoxButtons.OK, If(respuesta.Codigo = "0", MessageBoxIcon.Information, MessageBoxIcon.Warning))
            End Using
        Catch ex As Exception
            MostrarStatus($"✗ Error: {ex.Message}", True)
            MessageBox.Show($"Error: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Result of GuardarCDR. EsValido becomes True only after a ResponseCode is found; otherwise
    ''' Motivo gives the reason and Codigo stays empty. Callers check EsValido before mapping
    ''' Codigo, because an empty code does not start with '0' and would fall into RECHAZADO.
    ''' </summary>
    Public Class RespuestaCDR
        Public Property Codigo As String = ""
        Public Property Descripcion As String = ""
        Public Property Observaciones As String = ""
        Public Property EsValido As Boolean = False
        Public Property Motivo As String = ""
    End Class

    ''' <summary>
    ''' Writes the ZIP bytes to rutaZip, replacing any earlier file, and then reads the archive from
    ''' memory. Only the first entry is parsed. Its text must start with '&lt;', and ResponseCode,
    ''' Description and every Note are found by local name anywhere in the document, whatever their
    ''' namespace. Any exception, such as a corrupt ZIP or malformed XML, gives an invalid result
    ''' with the exception message as Motivo.
    ''' </summary>
    Public Function GuardarCDR(ByVal content As Byte(), ByVal rutaZip As String) As RespuestaCDR
        Dim resultado As New RespuestaCDR()

        ' Null or empty content returns at once with a reason, without creating any file.
        If content Is Nothing OrElse content.Length = 0 Then
            resultado.Motivo = "SUNAT devolvió el contenido vacío."
            Return resultado
        End If

        Try
            Dim directorio As String = System.IO.Path.GetDirectoryName(rutaZip)
            If Not System.IO.Directory.Exists(directorio) Then
                System.IO.Directory.CreateDirectory(directorio)
            End If

            ' Written before any validation, so the raw response stays on disk even when parsing
            ' fails.
            System.IO.File.WriteAllBytes(rutaZip, content)

            Using ms As New System.IO.MemoryStream(content)
                Using archiveZip As New System.IO.Compression.ZipArchive(ms)

                    ' An archive with no entries is reported with its own reason and not treated
                    ' as a parse error.
                    If archiveZip.Entries.Count = 0 Then
                        resultado.Motivo = "El ZIP del CDR llegó sin archivos adentro."
                        Return resultado
                    End If

                    ' Every branch of the loop body returns, so only the first entry is ever read.
                    For Each entrada As System.IO.Compression.ZipArchiveEntry In archiveZip.Entries
                        Using lector As New System.IO.StreamReader(entrada.Open())
                            Dim xmlText As String = lector.ReadToEnd()

                            ' Text that does not start with '<' after leading whitespace gets its
                            ' own reason instead of a LoadXml exception.
                            If String.IsNullOrWhiteSpace(xmlText) OrElse
                               Not xmlText.TrimStart().StartsWith("<") Then
                                resultado.Motivo = "SUNAT devolvió una respuesta que no es XML."
                                Return resultado
                            End If

                            Dim docXml As New System.Xml.XmlDocument()
                            docXml.LoadXml(xmlText)

                            ' local-name() matches the element whatever namespace prefix it
                            ' carries. SelectSingleNode takes the first match in document order.
                            Dim responseCode As System.Xml.XmlNode = docXml.SelectSingleNode("//*[local-name()='ResponseCode']")
                            Dim description As System.Xml.XmlNode = docXml.SelectSingleNode("//*[local-name()='Description']")
                            Dim notes As System.Xml.XmlNodeList = docXml.SelectNodes("//*[local-name()='Note']")

                            ' A missing or blank ResponseCode makes the CDR invalid even when the
                            ' XML parsed correctly.
                            If responseCode Is Nothing OrElse String.IsNullOrWhiteSpace(responseCode.InnerText) Then
                                resultado.Motivo = "El CDR no trae ResponseCode."
                                Return resultado
                            End If

                            resultado.Codigo = responseCode.InnerText.Trim()

                            If description IsNot Nothing Then
                                resultado.Descripcion = description.InnerText
                            End If

                            If notes IsNot Nothing Then
                                For Each nota As System.Xml.XmlNode In notes
                                    ' Notes are joined with CRLF, and the trailing line break is
                                    ' trimmed after the loop.
                                    resultado.Observaciones &= nota.InnerText & vbCrLf
                                Next
                                resultado.Observaciones = resultado.Observaciones.Trim()
                            End If

                            resultado.EsValido = True
                            Return resultado
                        End Using
                    Next

                End Using
            End Using

        Catch ex As Exception
            ' The exception message becomes the reason, which both callers write to the log.
            resultado.EsValido = False
            resultado.Motivo = ex.Message
        End Try

        Return resultado
    End Function

    ''' <summary>
    ''' Grid controller for the notification cells. It opens the combo editor on a mouse down or a
    ''' click outside the header row, and when editing ends it passes the cell position back to the
    ''' form to save. As a nested class it holds the form and can call its private methods.
    ''' </summary>
    Private Class NotificacionComboController
        Inherits ControllerBase

        Private ReadOnly parent As MonitorSunat

        Public Sub New(ByVal parent As MonitorSunat)
            Me.parent = parent
        End Sub

        Public Overrides Sub OnMouseDown(ByVal context As CellContext, ByVal e As System.Windows.Forms.MouseEventArgs)
            MyBase.OnMouseDown(context, e)
            ' Starts editing at once, so a single click opens the combo.
            If context.Position.Row > 0 Then context.StartEdit()
        End Sub

        Public Overrides Sub OnClick(ByVal context As CellContext, ByVal e As System.EventArgs)
            MyBase.OnClick(context, e)
            If context.Position.Row > 0 Then context.StartEdit()
        End Sub

        Public Overrides Sub OnEditEnded(ByVal context As CellContext, ByVal e As System.EventArgs)
            MyBase.OnEditEnded(context, e)
            Dim rowIndex As Integer = context.Position.Row
            Dim columnIndex As Integer = context.Position.Column
            ' Called on every edit end, whether or not the value changed. The form method
            ' validates and writes in both cases.
            parent.ActualizarNotificacionDesdeCelda(rowIndex, columnIndex)
        End Sub
    End Class

    ''' <summary>
    ''' Works like the notification controller, but does not open the editor when the row's current
    ''' estado_baja in monitorTable contains ACEPTADO, or when the id cell is missing or not
    ''' numeric. The save methods patch monitorTable, so once a value containing ACEPTADO is saved
    ''' the cell locks even before a reload.
    ''' </summary>
    Private Class EstadoBajaComboController
        Inherits ControllerBase

        Private ReadOnly parent As MonitorSunat

        Public Sub New(ByVal parent As MonitorSunat)
            Me.parent = parent
        End Sub

        Public Overrides Sub OnMouseDown(ByVal context As CellContext, ByVal e As System.Windows.Forms.MouseEventArgs)
            MyBase.OnMouseDown(context, e)
            If context.Position.Row > 0 Then
                Dim idCell As ICell = parent.GridDetalle(context.Position.Row, 0)
                If idCell IsNot Nothing AndAlso idCell.Value IsNot Nothing Then
                    Dim id As Long
                    If Long.TryParse(idCell.Value.ToString(), id) Then
                        Dim rows() As DataRow = parent.monitorTable.Select($"id = {id}")
                        If rows.Length > 0 Then
                            Dim estadoActual As String = rows(0)("estado_baja").ToString().ToUpper()
                            ' Contains is used instead of equality, because loaded values carry
                            ' the '✅ ' prefix.
                            If estadoActual.Contains("ACEPTADO") Then Return
                        End If
                    Else
                        Return
                    End If
                Else
                    Return
                End If
                context.StartEdit()
            End If
        End Sub

        Public Overrides Sub OnClick(ByVal context As CellContext, ByVal e As System.EventArgs)
            MyBase.OnClick(context, e)
            ' A click reuses the mouse-down logic with a synthetic left click, so both paths share
            ' the ACEPTADO lock and the id checks.
            If context.Position.Row > 0 Then OnMouseDown(context, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
        End Sub

        Public Overrides Sub OnEditEnded(ByVal context As CellContext, ByVal e As System.EventArgs)
            MyBase.OnEditEnded(context, e)
            Dim rowIndex As Integer = context.Position.Row
            Dim columnIndex As Integer = context.Position.Column
            ' The form method ignores any column other than 22.
            parent.ActualizarEstadoBajaDesdeCelda(rowIndex, columnIndex)
        End Sub
    End Class

End Class
