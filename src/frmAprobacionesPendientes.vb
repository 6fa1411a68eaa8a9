Public Class frmAprobacionesPendientes

#Region "Variables y Constantes"
    ''' <summary>
    ''' This holds the last loaded result. The counter and the button state read it, while the
    ''' selected row's values are read from the grid.
    ''' </summary>
    Private dtAprobaciones As DataTable
    ''' <summary>
    ''' This guards CargarAprobacionesPendientesAsync against overlapping loads and is reset in its
    ''' Finally.
    ''' </summary>
    Private isLoading As Boolean = False
    ''' <summary>
    ''' This stays MinValue until the first load starts.
    ''' </summary>
    Private lastRefreshTime As DateTime = DateTime.MinValue

    ' Estilo corporativo
    Private ReadOnly COLOR_PRIMARIO As Color = Color.FromArgb(0, 77, 152)      ' Azul Oracle
    Private ReadOnly COLOR_SECUNDARIO As Color = Color.FromArgb(240, 240, 240) ' Gris suave
    Private ReadOnly COLOR_ALERTA_CRITICA As Color = Color.FromArgb(255, 235, 238) ' Rojo claro (>5 días)
    Private ReadOnly COLOR_ALERTA_MEDIA As Color = Color.FromArgb(255, 243, 224)   ' Naranja claro (3-5 días)
    Private ReadOnly COLOR_ALERTA_LEVE As Color = Color.FromArgb(255, 249, 196)    ' Amarillo claro (<3 días)
    Private ReadOnly COLOR_HOVER As Color = Color.FromArgb(245, 249, 255)      ' Celeste de hover

    ' Umbrales de alerta
    Private Const UMBRAL_CRITICO As Integer = 5  ' Más de 5 días
    Private Const UMBRAL_MEDIO As Integer = 3    ' 3-5 días
    Private Const UMBRAL_LEVE As Integer = 1     ' 1-2 días

    ' Tooltip para mejorar la experiencia de usuario
    Private WithEvents toolTipPrincipal As New ToolTip()

    ' Variable para guardar el color original de filas (para restaurar al quitar el hover)
    Private originalRowColors As New Dictionary(Of Integer, (fore As Color, back As Color))
#End Region

#Region "Inicialización del Formulario"
    ''' <summary>
    ''' InitializeAsync is an Async Sub. Everything up to its first pending Await, including
    ''' ConfigurarControlesIniciales, runs inside this constructor; the query continues after New
    ''' returns.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        ' Aplicar estándar 2026 al Toolbar
        Try
            ' Styling errors are swallowed, so the form still opens without the standard styling.
            OCStandards.AplicarEstandarToolbar(tsAcciones)
            If pnlTop IsNot Nothing Then OCStandards.AplicarEstandarPanelBusqueda(pnlTop)
        Catch
        End Try

        ' Cargar datos de forma asíncrona
        InitializeAsync()
    End Sub

    ''' <summary>
    ''' Configura los controles iniciales del formulario
    ''' </summary>
    Private Sub ConfigurarControlesIniciales()
        ' Configurar tooltips con delay para mejorar la experiencia del usuario
        With toolTipPrincipal
            ' AutomaticDelay must be set first. Assigning it also resets AutoPopDelay,
            ' InitialDelay and ReshowDelay, so the three lines after it replace those derived
            ' values.
            .AutomaticDelay = 500
            .AutoPopDelay = 5000
            .InitialDelay = 500
            .ReshowDelay = 100
            .ShowAlways = True
        End With

        ' Configurar iconos en botones
        ConfigurarBotonesConIconos()

        ' Configurar apariencia del grid
        ConfigurarGrid()

        ' Permitir al formulario recibir eventos de teclado
        Me.KeyPreview = True
    End Sub

    ''' <summary>
    ''' Configura los botones de la toolbar con iconos
    ''' </summary>
    Private Sub ConfigurarBotonesConIconos()
        ' If an icon or the renderer fails, the buttons stay as designed and the error is not
        ' shown.
        Try
            ' Usar el nuevo helper UIStyleHelper para asignar iconos con colores corporativos
            UIStyleHelper.AsignarIcono(tsbRefrescar, IconHelper.IconType.Refresh, UIStyleHelper.InfoColor, "Actualizar")
            UIStyleHelper.AsignarIcono(tsbAprobar, IconHelper.IconType.Check, UIStyleHelper.SuccessColor, "Aprobar")
            UIStyleHelper.AsignarIcono(tsbRechazar, IconHelper.IconType.Ban, UIStyleHelper.DangerColor, "Rechazar")
            UIStyleHelper.AsignarIcono(tsbVerDetalles, IconHelper.IconType.Eye, UIStyleHelper.InfoColor, "Detalles")

            ' Usar el renderer Bootstrap para mejorar la apariencia de los botones
            tsAcciones.Renderer = New UIStyleHelper.BootstrapToolStripRenderer()
        Catch
            ' No mostrar al usuario
        End Try
    End Sub

    ''' <summary>
    ''' Configura los parámetros iniciales del grid de aprobaciones
    ''' </summary>
    Private Sub ConfigurarGrid()
        ' Inicializar SourceGrid
        dgvAprobaciones.Redim(1, 1)
        ' This keeps the Row selection mode set in the designer.
        dgvAprobaciones.SelectionMode = SourceGrid.GridSelectionMode.Row
        dgvAprobaciones.EnableSort = True

        ' Aplicar estilo mediante helper estandarizado
        SourceGridStyleHelper.AplicarEstiloListado(dgvAprobaciones)

        ' Añadir eventos
        AddHandler dgvAprobaciones.Selection.SelectionChanged, AddressOf DgvAprobaciones_SelectionChanged
        ' The buttons are also updated when the focused row changes, not only when the selection
        ' changes.
        AddHandler dgvAprobaciones.Selection.FocusRowEntered, Sub(s, ev) UpdateActionButtons()
    End Sub

#End Region

#Region "Métodos de Asignación y Formateo de Datos"
    ''' <summary>
    ''' Carga el DataTable en el SourceGrid virtualizado
    ''' </summary>
    Private Sub CargarGridAprobaciones(ByVal dt As DataTable)
        ' cols and fields are parallel arrays with one entry per grid column. Other methods read
        ' cells by position: column 0 as the approval ID, column 1 as the OC number and column 8
        ' as the pending days. Reordering these arrays changes what approve, reject, details and
        ' row colouring read.
        Dim cols() = {"ID", "OC Número", "Solicitante", "Tipo Compra", "Monto", "Nivel", "Progreso", "Fecha Asignación", "Días Pendiente", "Observaciones"}
        ' nivel_aprobacion appears twice, so Nivel and Progreso show the same value.
        Dim fields() = {"id_aprobacion", "numero_oc", "solicitante", "tipo_compra", "total", "nivel_aprobacion", "nivel_aprobacion", "fecha_asignacion", "dias_pendiente", "observaciones"}

        ' The extra row is the header, so DataTable row r is written to grid row r + 1.
        dgvAprobaciones.Redim(dt.Rows.Count + 1, cols.Length)
        dgvAprobaciones.FixedRows = 1

        Dim headerView = CrearHeaderView()

        ' Cabeceras
        For i As Integer = 0 To cols.Length - 1
            Dim cellH As New SourceGrid.Cells.ColumnHeader(cols(i))
            cellH.View = headerView
            dgvAprobaciones(0, i) = cellH
        Next

        ' Celdas de datos
        For r As Integer = 0 To dt.Rows.Count - 1
            Dim row As DataRow = dt.Rows(r)
            For c As Integer = 0 To fields.Length - 1
                Dim colKey As String = fields(c)
                ' A field missing from the result set shows as an empty cell instead of throwing.
                Dim val = If(dt.Columns.Contains(colKey), row(colKey), DBNull.Value)
                ' DBNull is displayed as an empty string.
                Dim displayStr As String = If(val Is DBNull.Value, String.Empty, val.ToString())

                If fields(c) = "total" Then
                    Dim dAmount As Decimal
                    ' Formatting follows the current culture, and text that does not parse is kept
                    ' as it is. For example, 1234.5 shows as 1,234.50 under a culture with comma
                    ' grouping and a dot decimal.
                    If Decimal.TryParse(displayStr, dAmount) Then displayStr = dAmount.ToString("N2")
                ElseIf fields(c) = "fecha_asignacion" Then
                    Dim dDate As DateTime
                    If DateTime.TryParse(displayStr, dDate) Then displayStr = dDate.ToString("dd/MM/yyyy HH:mm")
                End If

                Dim align As DevAge.Drawing.ContentAlignment = DevAge.Drawing.ContentAlignment.MiddleLeft
                If fields(c) = "total" OrElse fields(c) = "dias_pendiente" Then
                    align = DevAge.Drawing.ContentAlignment.MiddleRight
                ElseIf fields(c) = "nivel_aprobacion" Then
                    align = DevAge.Drawing.ContentAlignment.MiddleCenter
                End If

                Dim cell As New SourceGrid.Cells.Cell(displayStr)
                cell.View = CrearVistaCelda(align)
                dgvAprobaciones(r + 1, c) = cell
            Next
        Next

        ' Autoajuste inteligente de columnas
        AutoSizeColumnasAprobaciones()

        ' Aplicar estilos de filas (colores según días pendientes)
        AplicarEstilosFilasSourceGrid()
    End Sub

    ''' <summary>
    ''' Crea vista estándar para cabeceras
    ''' </summary>
    Private Function CrearHeaderView() As SourceGrid.Cells.Views.ColumnHeader
        Return SourceGridStyleHelper.ObtenerHeaderView()
    End Function

    ''' <summary>
    ''' Crea vista estándar para celdas de datos
    ''' </summary>
    Private Function CrearVistaCelda(alineacion As DevAge.Drawing.ContentAlignment) As SourceGrid.Cells.Views.Cell
        Return SourceGridStyleHelper.ObtenerVistaSoloLectura(alineacion)
    End Function

    ''' <summary>
    ''' Ajusta inteligentemente el ancho de las columnas
    ''' </summary>
    Private Sub AutoSizeColumnasAprobaciones()
        Dim font As New Drawing.Font("Segoe UI", 9)
        Dim padding As Integer = 16
        ' Only the header and the first 200 data rows are measured. With 500 data rows, RowsCount
        ' is 501 and 200 rows are sampled; with no data rows the inner loop is skipped.
        Dim sampleRows As Integer = Math.Min(dgvAprobaciones.RowsCount - 1, 200)

        For c As Integer = 0 To dgvAprobaciones.ColumnsCount - 1
            Dim maxW As Integer = 60
            Dim cell As SourceGrid.Cells.ICell

            cell = dgvAprobaciones(0, c)
            If cell IsNot Nothing AndAlso cell.Value IsNot Nothing Then
                Dim headerSize = TextRenderer.MeasureText(cell.Value.ToString(), font)
                maxW = Math.Max(maxW, headerSize.Width + padding)
            End If

            For r As Integer = 1 To sampleRows
                cell = dgvAprobaciones(r, c)
                If cell IsNot Nothing AndAlso cell.Value IsNot Nothing Then
                    Dim size = TextRenderer.MeasureText(cell.Value.ToString(), font)
                    maxW = Math.Max(maxW, size.Width + padding)
                End If
            Next

            ' Widths stay between 60 and 350 pixels. For example, text measuring 100 pixels gives
            ' 116 once the padding is added.
            dgvAprobaciones.Columns(c).Width = Math.Min(maxW, 350)
        Next
        font.Dispose()
    End Sub

    ''' <summary>
    ''' Aplica colores de fila según los días de pendiente
    ''' </summary>
    Private Sub AplicarEstilosFilasSourceGrid()
        For r As Integer = 1 To dgvAprobaciones.RowsCount - 1

            ' Column 8 must stay the dias_pendiente field from CargarGridAprobaciones. A blank or
            ' non-integer value fails TryParse, and the row keeps its default view.
            Dim cellDays As SourceGrid.Cells.ICell = dgvAprobaciones(r, 8) ' columna Días Pendiente
            Dim days As Integer
            If cellDays IsNot Nothing Then
                If Integer.TryParse(Convert.ToString(cellDays.Value), days) Then
                    Dim backColor As Color = Color.White ' Sin color o Default
                    ' The bands are: 5 or more days is critical, 3 to 4 is medium, 1 to 2 is mild,
                    ' and 0 or negative stays white. For example, 5 days gets the critical colour
                    ' and 2 days the mild one.
                    If days >= UMBRAL_CRITICO Then
                        backColor = COLOR_ALERTA_CRITICA
                    ElseIf days >= UMBRAL_MEDIO Then
                        backColor = COLOR_ALERTA_MEDIA
                    ElseIf days >= UMBRAL_LEVE Then
                        backColor = COLOR_ALERTA_LEVE
                    End If

                    ' Aplicar el color de fondo a toda la fila
                    For col As Integer = 0 To dgvAprobaciones.ColumnsCount - 1
                        Dim cell As SourceGrid.Cells.ICell = dgvAprobaciones(r, col)
                        If cell IsNot Nothing Then
                            ' The new view is built from the cell's own alignment, so
                            ' right-aligned and centred columns keep their alignment when the
                            ' background changes.
                            Dim view = CrearVistaCelda(cell.View.TextAlignment)
                            view.BackColor = backColor
                            cell.View = view
                        End If
                    Next
                End If
            End If

        Next r
    End Sub

    Private Sub OrdenarGridPorDiasPendiente()
        If dgvAprobaciones.RowsCount <= 1 Then Exit Sub

    End Sub

    ''' <summary>
    ''' Muestra mensaje cuando no hay aprobaciones pendientes
    ''' </summary>
    Private Sub MostrarMensajeSinDatos()
        ' This replaces the table with one header row and one message row. The message sits in row
        ' 1, but UpdateActionButtons keeps the actions disabled because dtAprobaciones has no
        ' rows.
        dgvAprobaciones.Redim(2, 1)

        Dim cellH As New SourceGrid.Cells.ColumnHeader("Aprobaciones")
        cellH.View = CrearHeaderView()
        dgvAprobaciones(0, 0) = cellH

        Dim cell As New SourceGrid.Cells.Cell("🎉 ¡No tienes aprobaciones pendientes!")
        Dim view = CrearVistaCelda(DevAge.Drawing.ContentAlignment.MiddleCenter)
        view.Font = New Drawing.Font("Segoe UI", 10, Drawing.FontStyle.Italic)
        view.ForeColor = Drawing.Color.Gray
        cell.View = view
        dgvAprobaciones(1, 0) = cell
        ' The grid was hidden at the start of the load, and this path exits before the later
        ' Visible = True, so it is shown again here.
        dgvAprobaciones.Visible = True

        tsLblContador.Text = "Sin aprobaciones pendientes"
        tsLblContador.ForeColor = Color.Green
    End Sub

    ''' <summary>
    ''' Muestra mensaje de error cuando falla la carga
    ''' </summary>
    Private Sub MostrarErrorCarga(ex As Exception)
        tsLblContador.Text = "Error al cargar datos"
        tsLblContador.ForeColor = Color.Red

        Dim mensaje As String = "No se pudieron cargar las aprobaciones pendientes." & vbNewLine & vbNewLine &
                                $"Error: {ex.Message}" & vbNewLine & vbNewLine &
                                "Por favor, intente nuevamente o contacte al administrador."

        MessageBox.Show(mensaje, "Error de Carga", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' Ajusta el tamaño de las columnas para que se vean bien
    ''' </summary>
    Private Sub AjustarTamañoColumnas()
        AutoSizeColumnasAprobaciones()
    End Sub

    ''' <summary>
    ''' Actualiza el contador de elementos pendientes
    ''' </summary>
    Private Sub ActualizarContador()
        If dtAprobaciones Is Nothing Then
            tsLblContador.Text = "Sin datos"
            Exit Sub
        End If

        ' Counts come from dtAprobaciones, not from the grid, and use the same 5-day threshold as
        ' the row colours.
        Dim totalPendientes As Integer = dtAprobaciones.Rows.Count
        Dim criticas As Integer = ContarAprobacionesCriticas()

        ' Mostrar contador con información adicional si hay alertas críticas
        If criticas > 0 Then
            tsLblContador.Text = $"{totalPendientes} pendientes ({criticas} críticas)"
            tsLblContador.ForeColor = Color.FromArgb(183, 28, 28) ' Rojo oscuro
        Else
            tsLblContador.Text = $"{totalPendientes} aprobaciones pendientes"
            tsLblContador.ForeColor = COLOR_PRIMARIO
        End If

        ' Actualizar la fecha de última actualización en un tooltip
        tsLblContador.ToolTipText = $"Última actualización: {lastRefreshTime:HH:mm:ss}"
    End Sub

    ''' <summary>
    ''' Cuenta las aprobaciones críticas (más de 5 días pendientes)
    ''' </summary>
    Private Function ContarAprobacionesCriticas() As Integer
        ' Without a dias_pendiente column, nothing is counted as critical.
        If dtAprobaciones Is Nothing OrElse Not dtAprobaciones.Columns.Contains("dias_pendiente") Then Return 0

        Dim criticas As Integer = 0

        For Each row As DataRow In dtAprobaciones.Rows
            Dim diasPendiente As Integer = 0
            Dim value = row("dias_pendiente")

            ' DBNull is not Nothing. Its text is empty, so TryParse fails, the row counts as 0
            ' days, and it is never counted as critical.
            If value IsNot Nothing Then
                Integer.TryParse(value.ToString(), diasPendiente)
                If diasPendiente >= UMBRAL_CRITICO Then
                    criticas += 1
                End If
            End If
        Next

        Return criticas
    End Function

    ''' <summary>
    ''' Configura el estado de carga y actualiza la interfaz en consecuencia
    ''' </summary>
    Private Sub SetLoadingState(ByVal loading As Boolean)
        ' Actualizar cursor
        If loading Then
            ' While loading, all toolbar actions are disabled. Afterwards, refresh is re-enabled,
            ' and the other actions depend on the current selection rather than being enabled
            ' unconditionally.
            Cursor.Current = Cursors.WaitCursor
            tsbRefrescar.Enabled = False
            tsbAprobar.Enabled = False
            tsbRechazar.Enabled = False
            tsbVerDetalles.Enabled = False
        Else
            Cursor.Current = Cursors.Default
            tsbRefrescar.Enabled = True
            UpdateActionButtons()
        End If
    End Sub

    ''' <summary>
    ''' Actualiza el estado de los botones de acción según si hay elementos seleccionados
    ''' </summary>
    Private Sub UpdateActionButtons()

        Dim hasSingleSelection As Boolean = False

        ' Verificar si hay un elemento seleccionado en el grid
        Try
            ' Row 0 is the header, so only Row > 0 is a data row. Requiring rows in dtAprobaciones
            ' stops the no-data message row from enabling the actions. Any exception from the grid
            ' counts as no selection.
            hasSingleSelection = dgvAprobaciones.Selection.ActivePosition.Row > 0 AndAlso
                                 dgvAprobaciones.RowsCount > 1 AndAlso
                                 dtAprobaciones IsNot Nothing AndAlso
                                 dtAprobaciones.Rows.Count > 0
        Catch
            ' Si hay error en el grid, probablemente no hay selección
            hasSingleSelection = False
        End Try

        ' Habilitar/deshabilitar botones según la selección
        tsbAprobar.Enabled = hasSingleSelection
        tsbRechazar.Enabled = hasSingleSelection
        tsbVerDetalles.Enabled = hasSingleSelection
    End Sub

    ''' <summary>
    ''' Formatea las celdas del SourceGrid con colores según estado
    ''' </summary>
    Private Sub DgvAprobaciones_CellFormatting(sender As Object, e As EventArgs)
        ' Obsoleto, formatting se hace en AplicarEstilosFilasSourceGrid
    End Sub

    ''' <summary>
    ''' Maneja el evento de entrada del mouse sobre una celda (Hover por fila)
    ''' </summary>
    Private Sub DgvAprobaciones_CellMouseEnter(sender As Object, e As EventArgs) Handles dgvAprobaciones.MouseEnter
        ' Obsoleto
    End Sub

    ''' <summary>
    ''' Maneja el evento de salida del mouse de una celda (Hover por fila)
    ''' </summary>
    Private Sub DgvAprobaciones_CellMouseLeave(sender As Object, e As EventArgs) Handles dgvAprobaciones.MouseLeave
        ' Obsoleto
    End Sub

    ''' <summary>
    ''' Maneja el evento de doble clic en una celda
    ''' </summary>
    Private Sub DgvAprobaciones_CellDoubleClick(sender As Object, e As EventArgs) Handles dgvAprobaciones.DoubleClick
        ' Abrir el detalle de la aprobación al hacer doble clic
        BtnVerDetalles_Click(sender, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Maneja cambios en la selección para actualizar el estado de los botones
    ''' </summary>
    Private Sub DgvAprobaciones_SelectionChanged(ByVal sender As Object, e As SourceGrid.RangeRegionChangedEventArgs)
        UpdateActionButtons()
    End Sub

    ''' <summary>
    ''' Maneja el evento del clic en el botón de aprobar
    ''' </summary>
    Private Sub BtnAprobar_Click(sender As Object, e As EventArgs) Handles tsbAprobar.Click
        ProcesarAprobacion(frmProcesarAprobacion.TipoAccion.Aprobar)
    End Sub

    ''' <summary>
    ''' Maneja el evento del clic en el botón de rechazar
    ''' </summary>
    Private Sub BtnRechazar_Click(sender As Object, e As EventArgs) Handles tsbRechazar.Click
        ProcesarAprobacion(frmProcesarAprobacion.TipoAccion.Rechazar)
    End Sub

    ''' <summary>
    ''' Maneja el evento del clic en el botón de ver detalles
    ''' </summary>
    Private Sub BtnVerDetalles_Click(sender As Object, e As EventArgs) Handles tsbVerDetalles.Click
        ' GetIdOCSeleccionada queries the database on the UI thread. Both the ID and the OC number
        ' must be present to open the details.
        Dim idOC As Integer = GetIdOCSeleccionada()
        Dim numeroOC As String = GetNumeroOCSeleccionada()

        ' 0 means the OC was not found or the lookup failed.
        If idOC > 0 AndAlso Not String.IsNullOrEmpty(numeroOC) Then
            ' Abrir modal de detalles
            Using frmDetalles As New frmDetallesAprobacion(idOC, numeroOC)
                frmDetalles.ShowDialog()
            End Using
        Else
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                "No se pudo obtener la información de la orden de compra.", MessageBoxEffects.MessageType.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Obtiene el ID de la OC (orden de compra) seleccionada
    ''' </summary>
    Private Function GetIdOCSeleccionada() As Integer
        If dgvAprobaciones.Selection.ActivePosition.Row <= 0 Then Return 0

        Dim numeroOC As String = GetNumeroOCSeleccionada()

        If Not String.IsNullOrEmpty(numeroOC) Then
            Try
                Return ObtenerIdOCDesdeBD(numeroOC)
            Catch
                Return 0 ' En caso de error
            End Try
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Obtiene el número de OC de la fila seleccionada
    ''' </summary>
    Private Function GetNumeroOCSeleccionada() As String
        Dim pos = dgvAprobaciones.Selection.ActivePosition
        If pos.Row <= 0 Then Return String.Empty
        ' Column 1 holds numero_oc as displayed, with DBNull already turned into an empty string.
        Return Convert.ToString(dgvAprobaciones(pos.Row, 1).Value)
    End Function

    ''' <summary>
    ''' Maneja las teclas de función para atajos de teclado
    ''' </summary>
    Private Sub FrmAprobacionesPendientes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Select Case True takes the first case whose condition holds. The Ctrl shortcuts act only
        ' while their button is enabled, so they follow the same selection rules as the toolbar.
        Select Case True
            Case e.KeyCode = Keys.F5
                BtnRefrescar_Click(sender, e)
                e.Handled = True

            Case e.KeyCode = Keys.A AndAlso e.Control
                If tsbAprobar.Enabled Then
                    BtnAprobar_Click(sender, e)
                    e.Handled = True
                End If

            Case e.KeyCode = Keys.R AndAlso e.Control
                If tsbRechazar.Enabled Then
                    BtnRechazar_Click(sender, e)
                    e.Handled = True
                End If

            ' AndAlso binds tighter than OrElse, so this case matches Ctrl+D, or Enter with or
            ' without Ctrl.
            Case e.KeyCode = Keys.D AndAlso e.Control OrElse e.KeyCode = Keys.Enter
                If tsbVerDetalles.Enabled Then
                    BtnVerDetalles_Click(sender, e)
                    e.Handled = True
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Maneja el evento de cambio de tamaño del formulario
    ''' </summary>
    Private Sub FrmAprobacionesPendientes_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        If dgvAprobaciones.ColumnsCount > 0 Then
            AjustarTamañoColumnas()
        End If
    End Sub
#End Region

#Region "Funciones de Acceso a la Base de Datos"
    ''' <summary>
    ''' Obtiene el ID de aprobación desde la base de datos basado en el número de OC
    ''' </summary>
    Private Function ObtenerIdAprobacionDesdeBD(numeroOC As String) As Integer
        Try
            Using conn As New MySql.Data.MySqlClient.MySqlConnection(BDTools.cnString)
                conn.Open()

                ' Only PENDIENTE approvals match. Without ORDER BY, LIMIT 1 returns one of several
                ' pending approvals for the same number, with no fixed choice between them.
                Dim sql As String = "
                    SELECT a.id_aprobacion 
                    FROM tbl_oc_aprobaciones a
                    INNER JOIN tbl_oc_ordenes_compra oc ON a.id_oc = oc.id_oc
                    WHERE oc.numero_oc = @numero_oc
                    AND a.estado_aprobacion = 'PENDIENTE'
                    LIMIT 1"

                Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sql, conn)
                    cmd.Parameters.AddWithValue("@numero_oc", numeroOC)
                    Dim result = cmd.ExecuteScalar()

                    If result Is Nothing OrElse result Is DBNull.Value Then
                        Return 0
                    End If

                    Return Convert.ToInt32(result)
                End Using
            End Using
        Catch ex As Exception
            ' Errors are logged and returned as 0, the same value used for "not found".
            EventLogHelper.LogError("Error al obtener ID de aprobación", ex, numeroOC)
            System.Diagnostics.Debug.WriteLine($"Error al obtener ID de aprobación para OC {numeroOC}: {ex.Message}")
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Obtiene el ID de OC desde la BD basado en el número de OC
    ''' </summary>
    Private Function ObtenerIdOCDesdeBD(numeroOC As String) As Integer
        Try
            Using conn As New MySql.Data.MySqlClient.MySqlConnection(BDTools.cnString)
                conn.Open()

                ' If several orders share the number, ExecuteScalar returns the first column of
                ' the first row returned.
                Dim sql As String = "SELECT id_oc FROM tbl_oc_ordenes_compra WHERE numero_oc = @numero_oc"

                Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sql, conn)
                    cmd.Parameters.AddWithValue("@numero_oc", numeroOC)
                    Dim result = cmd.ExecuteScalar()

                    If result Is Nothing OrElse result Is DBNull.Value Then
                        Return 0
                    End If

                    Return Convert.ToInt32(result)
                End Using
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("Error al obtener ID de OC", ex, numeroOC)
            System.Diagnostics.Debug.WriteLine($"Error al obtener ID de OC para {numeroOC}: {ex.Message}")
            Return 0
        End Try
    End Function
#End Region

#Region "Cierre del Formulario"
    ''' <summary>
    ''' Libera los recursos al cerrar el formulario
    ''' </summary>
    Private Sub FrmAprobacionesPendientes_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' The tooltip is created outside the designer's components container, so it is disposed
        ' here.
        originalRowColors.Clear()
        If toolTipPrincipal IsNot Nothing Then toolTipPrincipal.Dispose()
    End Sub
#End Region

#Region "Carga Asíncrona de Datos"
    ''' <summary>
    ''' Inicializa el formulario de forma asíncrona
    ''' </summary>
    Private Async Sub InitializeAsync()
        ' Guardar estado de carga
        SetLoadingState(True)

        ' Configuración de controles e interfaz inicial
        ConfigurarControlesIniciales()

        ' Cargar datos usando programación asíncrona
        Await CargarAprobacionesPendientesAsync()

        ' This runs even when the load found no rows or failed, because
        ' CargarAprobacionesPendientesAsync catches its own exceptions.
        SetLoadingState(False)
    End Sub

    ''' <summary>
    ''' Carga las aprobaciones pendientes de forma asíncrona
    ''' </summary>
    Private Async Function CargarAprobacionesPendientesAsync() As Task
        ' A refresh requested while a load is still running returns at once and is not queued, for
        ' example when F5 is pressed repeatedly.
        If isLoading Then Exit Function

        Try
            isLoading = True
            lastRefreshTime = DateTime.Now

            ' Limpiar caché de colores originales de filas
            originalRowColors.Clear()

            ' Ocultar el grid durante la carga
            dgvAprobaciones.Visible = False

            ' Mostrar mensajes de carga en las barras de estado
            tsLblContador.Text = "Cargando..."

            ' Obtener las aprobaciones pendientes usando el helper actualizado
            dtAprobaciones = Await Task.Run(Function() AprobacionHelper.ObtenerAprobacionesPendientesUsuario(BDTools._usuarioLogueado))

            ' Verificar si hay datos
            If dtAprobaciones Is Nothing OrElse dtAprobaciones.Rows.Count = 0 Then
                ' Exit Function inside Try still runs Finally, so isLoading is reset on this path
                ' too.
                MostrarMensajeSinDatos()
                Exit Function
            End If

            ' Mostrar datos y suspender el repint de la grilla mientras se actualizan
            dgvAprobaciones.SuspendLayout()
            CargarGridAprobaciones(dtAprobaciones)
            ActualizarContador()
            OrdenarGridPorDiasPendiente()
            dgvAprobaciones.ResumeLayout(True)
            dgvAprobaciones.Visible = True

            ' Actualizar el estado de los botones de acción basado en si hay aprobaciones
            UpdateActionButtons()
        Catch ex As Exception
            ' Registrar el error
            EventLogHelper.LogError("Error al cargar aprobaciones pendientes", ex, Nothing)
            MostrarErrorCarga(ex)
        Finally
            ' Restaurar el estado de carga
            isLoading = False
        End Try
    End Function
#End Region

#Region "Métodos de Eventos"
    ''' <summary>
    ''' Maneja el evento del clic en el botón de refrescar
    ''' </summary>
    Private Async Sub BtnRefrescar_Click(sender As Object, e As EventArgs) Handles tsbRefrescar.Click
        Await CargarAprobacionesPendientesAsync()
    End Sub

    ''' <summary>
    ''' Procesa una aprobación o rechazo para el elemento seleccionado
    ''' </summary>
    Private Async Sub ProcesarAprobacion(accion As frmProcesarAprobacion.TipoAccion)
        Dim pos = dgvAprobaciones.Selection.ActivePosition
        ' Verificar si hay una fila seleccionada
        If pos.Row > 0 Then
            ' Obtener el ID de aprobación de la fila seleccionada
            Dim idAprobacion As Integer = Await GetIdAprobacionSeleccionadaAsync()

            If idAprobacion > 0 Then
                ' Mostrar confirmación antes de procesar
                Dim accionTexto As String = If(accion = frmProcesarAprobacion.TipoAccion.Aprobar, "aprobar", "rechazar")
                Dim resultadoConfirmacion = MessageBox.Show(
                    $"¿Está seguro de que desea {accionTexto} esta aprobación?",
                    $"Confirmar {accionTexto}",
                    MessageBoxButtons.YesNo,
                    MessageBoxIcon.Question)

                If resultadoConfirmacion = DialogResult.Yes Then
                    ' Mostrar el formulario de procesamiento
                    Using frmProcesar As New frmProcesarAprobacion(idAprobacion, accion)
                        ' The list is reloaded only when the processing dialog returns OK; a
                        ' cancel leaves it unchanged.
                        If frmProcesar.ShowDialog() = DialogResult.OK Then
                            ' Recargar la lista si se procesó correctamente
                            Await CargarAprobacionesPendientesAsync()
                            ' TrimEnd("r"c) drops the final r before "da" is added, so "aprobar"
                            ' becomes "aprobada" and "rechazar" becomes "rechazada". This message
                            ' appears only after the reload has finished.
                            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"La aprobación ha sido {accionTexto.TrimEnd("r"c)}da correctamente.", MessageBoxEffects.MessageType.Hability)
                        End If
                    End Using
                End If
            Else
                ' Si no se pudo obtener el ID, mostrar mensaje
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No se pudo obtener la información de la aprobación.", MessageBoxEffects.MessageType.ErrorType)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Obtiene el ID de aprobación de la fila actualmente seleccionada
    ''' </summary>
    Private Async Function GetIdAprobacionSeleccionadaAsync() As Task(Of Integer)
        Dim pos = dgvAprobaciones.Selection.ActivePosition
        ' La columna 0 debe ser el ID
        If pos.Row > 0 Then
            Dim idVal As Integer = 0
            Dim v As Object = dgvAprobaciones(pos.Row, 0).Value
            ' A value that does not parse leaves 0, which the caller reports as missing
            ' information.
            If v IsNot Nothing Then Integer.TryParse(v.ToString(), idVal)
            Return Await Task.FromResult(idVal)
        End If
        Return 0
    End Function
#End Region
End Class
