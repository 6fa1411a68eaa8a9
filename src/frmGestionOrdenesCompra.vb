' Lists purchase orders from MySQL in a SourceGrid, filtered by state, supplier, purchase type and
' emission date, and runs the actions on the marked order: edit, receive, attach documents, print
' a PDF, view its flow and approvers, send it to approval, cancel, delete and export to Excel.
' Load fills the filter combos, sets up the grid and adds two toolbar buttons before the first
' query. CargarOrdenesCompra builds a parameterised SELECT from the filters, and CargarGridOrdenes
' writes the header in row 0 and data from row 1, then sizes the columns and paints the badges.
' The actions read the marked row through OrdenSeleccionada, which depends on fixed column
' positions (0 ID, 1 number, 9 state), and most of them reload the list afterwards so the grid
' shows the state stored in the database.
Imports System.Text
Imports WeifenLuo.WinFormsUI.Docking

Public Class frmGestionOrdenesCompra
    ''' <summary>
    ''' Used here only to fill the supplier filter; the order list itself is queried through
    ''' DatabaseHelper.
    ''' </summary>
    Private _repositorio As New OrdenCompraRepository()
    ''' <summary>
    ''' Activity panel that Avisar writes to. It is created in Load, so Avisar calls made before
    ''' that are dropped by its null check.
    ''' </summary>
    Private _bitacora As RalraLio.PanelActividad
    ''' <summary>
    ''' Re-entrancy guard for the SizeChanged handler: setting column widths inside
    ''' AutoSizeColumnasOrdenes can resize the grid and raise SizeChanged again.
    ''' </summary>
    Private _reAutosizeEnCurso As Boolean = False
    ''' <summary>
    ''' Exact text of the default state option. CargarOrdenesCompra compares against it to choose
    ''' the NOT IN condition, and btnClearfilter restores it, so all of them stay in step through
    ''' this constant.
    ''' </summary>
    Private Const FILTRO_ACTIVAS As String = "ACTIVAS (sin canceladas ni cerradas)"
    ''' <summary>
    ''' Header of the column that takes the leftover width. AutoSizeColumnasOrdenes finds that
    ''' column by matching this text, so CargarGridOrdenes must use the constant for the supplier
    ''' header.
    ''' </summary>
    Private Const COL_FLEX_HEADER As String = "Proveedor"

    ''' <summary>
    ''' Styling errors are only logged so the form still opens. Filters are loaded before the first
    ''' query because CargarOrdenesCompra reads every combo and date picker. The toolbar buttons are
    ''' appended before the data arrives.
    ''' </summary>
    Private Sub frmGestionOrdenesCompra_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            OCStandards.AplicarEstandarToolbar(ToolStrip)
            OCStandards.AplicarEstandarGroupBox(GroupBoxFiltros)
            SplitContainer.Panel2.Padding = New Padding(4, 0, 4, 4)
        Catch ex As Exception
            EventLogHelper.LogError("Error aplicando estándar visual en frmGestionOrdenesCompra", ex)
        End Try
        ' The panel must exist before the first Info/Avisar call; earlier messages would be lost.
        _bitacora = New RalraLio.PanelActividad(Me, 132)
        _bitacora.Info("Modulo", "Gestion de ordenes de compra abierta.")
        CargarFiltros()
        ConfigurarGrid()
        AgregarBotonVerFlujo()
        AgregarBotonVerAprobadores()
        CargarOrdenesCompra()
    End Sub

    ' Avisar una accion en el panel de actividad (accion / detalle) en lugar de
    ' un MessageBox modal por cada clic.
    Private Sub Avisar(accion As String, detalle As String,
                       Optional clase As RalraLio.PanelActividad.Tipo =
                       RalraLio.PanelActividad.Tipo.Info)
        ' Silently does nothing while the panel has not been created yet.
        If _bitacora IsNot Nothing Then _bitacora.Registrar(accion, detalle, clase)
    End Sub

    Private Sub frmGestionOrdenesCompra_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' Ajustar alto del panel de filtros al contenido
        Try
            ' Shown runs after layout, so the filter panel height and the grid width are the real
            ' ones here, unlike in Load.
            OCStandards.AjustarAltoPanelFiltros(SplitContainer, GroupBoxFiltros)
            ' En Shown el panel ya tiene altura real: re-corremos el autosize
            ' para que las columnas tomen el espacio disponible al abrir la ventana.
            AutoSizeColumnasOrdenes()
            dgvOrdenesCompra.Refresh()
            ' The handler is attached here and not in the designer, so the resizes during
            ' construction and Load do not trigger autosizing before the form is visible.
            AddHandler dgvOrdenesCompra.SizeChanged, AddressOf dgvOrdenesCompra_SizeChanged
        Catch ex As Exception
            EventLogHelper.LogError("Error en re-autosize tras Shown", ex)
        End Try
    End Sub

    Private Sub dgvOrdenesCompra_SizeChanged(sender As Object, e As EventArgs)
        ' Skips while a resize is already being handled, and when the grid holds only its header
        ' row (RowsCount of 1 or less), because there is no data to measure.
        If _reAutosizeEnCurso OrElse dgvOrdenesCompra.RowsCount <= 1 Then Exit Sub
        Try
            _reAutosizeEnCurso = True
            AutoSizeColumnasOrdenes()
        Catch ex As Exception
            EventLogHelper.LogError("Error en re-autosize por SizeChanged", ex)
        Finally
            ' Reset in Finally so that one failed autosize does not leave the guard set and block
            ' every later resize.
            _reAutosizeEnCurso = False
        End Try
    End Sub

    ''' <summary>
    ''' Fills the combos in their default state. Free text is never used as a filter value: the
    ''' state and type filters read SelectedItem, and the supplier filter reads the Value of the
    ''' selected ComboBoxItem.
    ''' </summary>
    Private Sub CargarFiltros()
        ' Estado: por defecto se muestran las ACTIVAS (sin canceladas ni cerradas).
        cboFiltroEstado.Items.Add(FILTRO_ACTIVAS)
        cboFiltroEstado.Items.Add("TODOS")
        ' El estado CANCELADA tambien se puede filtrar.
        cboFiltroEstado.Items.AddRange(New String() {
            "BORRADOR", "PENDIENTE_APROBACION", "APROBADA", "RECHAZADA",
            "EN_PROCESO", "RECIBIDA_PARCIAL", "RECIBIDA_TOTAL", "CERRADA", "CANCELADA"})
        ' Selecting by the same constant that was added first makes ACTIVAS the default filter for
        ' the initial load.
        cboFiltroEstado.SelectedItem = FILTRO_ACTIVAS

        ' Tipo compra por defecto "TODOS"
        cboFiltroTipoCompra.Items.Add("TODOS")
        ' These strings are sent as the tipo_compra parameter, so they must match the values
        ' stored in the column.
        cboFiltroTipoCompra.Items.AddRange(New String() {"LOCAL", "IMPORTADA"})
        cboFiltroTipoCompra.SelectedItem = "TODOS"

        ' Cargar proveedores para el filtro (DropDown editable para permitir filtrar)
        CargarProveedoresFiltro()

        ' Filtro de fecha: 1 mes atras
        dtpFiltroFechaDesde.Value = DateTime.Now.AddMonths(-1)
        ' Only the day part matters: CargarOrdenesCompra and the export strip the time with .Date
        ' before building the range.
        dtpFiltroFechaHasta.Value = DateTime.Now
    End Sub

    ''' <summary>
    ''' Placeholder 1x1 grid until CargarGridOrdenes redimensions it to the real row and column
    ''' count.
    ''' </summary>
    Private Sub ConfigurarGrid()
        ' Grid inicial de una celda; las columnas se crean al cargar los datos.
        dgvOrdenesCompra.Redim(1, 1)
        ' Keeps row 0 as a fixed header, so sorting moves only data rows and the code can address
        ' data from row 1.
        dgvOrdenesCompra.FixedRows = 1
        dgvOrdenesCompra.SelectionMode = SourceGrid.GridSelectionMode.Column
        dgvOrdenesCompra.EnableSort = True
        dgvOrdenesCompra.BorderStyle = BorderStyle.FixedSingle
    End Sub

    ' Estado sin el icono con el que arranca el texto ("✔ APROBADA" -> "APROBADA").
    Private Function EstadoSinIcono(texto As String) As String
        ' Skips leading icon characters up to the first letter. Example: "✔  APROBADA" has its
        ' first letter at index 3, so the result is "APROBADA". Text with no letter at all is
        ' returned trimmed, and null or blank text gives "".
        If String.IsNullOrWhiteSpace(texto) Then Return ""
        For i As Integer = 0 To texto.Length - 1
            If Char.IsLetter(texto(i)) Then Return texto.Substring(i).Trim()
        Next
        Return texto.Trim()
    End Function

    ' Matriz de estados: cada estado del flujo tiene un color de fondo y un icono
    ' que se muestran en la insignia de la celda.
    Private Function EstiloEstado(estado As String) As (Fondo As Color, Texto As String)
        ' Matching is trimmed and upper-cased, and it accepts synonyms such as APROBADO or
        ' ANULADA. Any other value gets the neutral colour and an empty icon, and an empty icon
        ' tells AplicarColorEstado not to add a prefix.
        Select Case estado.Trim().ToUpperInvariant()
            Case "BORRADOR"              ' en elaboracion todavia
                Return (Color.FromArgb(120, 134, 150), "✎")
            Case "PENDIENTE", "PENDIENTE_APROBACION"   ' espera al aprobador
                Return (Color.FromArgb(217, 143, 20), "⏳")
            Case "APROBADA", "APROBADO"  ' visto bueno, lista para recibir
                Return (Color.FromArgb(46, 139, 87), "✔")
            Case "VALORIZADA"
                Return (Color.FromArgb(56, 128, 168), "$")
            Case "EN_PROCESO"            ' en curso
                Return (Color.FromArgb(52, 110, 180), "→")
            Case "RECIBIDA_PARCIAL"      ' a medio recibir
                Return (Color.FromArgb(13, 130, 130), "◐")
            Case "RECIBIDA_TOTAL"        ' recibida completa
                Return (Color.FromArgb(13, 110, 106), "●")
            Case "CERRADA"
                Return (Color.FromArgb(80, 96, 112), "🔒")
            Case "RECHAZADA", "ANULADA"
                Return (Color.FromArgb(192, 57, 43), "✕")
            Case "CANCELADA"
                Return (Color.FromArgb(150, 70, 60), "⊘")
            Case Else
                Return (Color.FromArgb(140, 150, 162), "")
        End Select
    End Function

    ' Rellena la columna Estado con la insignia, la Prioridad con su badge y
    ' el Total con la vista de cifras.
    Private Sub AplicarColorEstado()
        ' Column indexes 6, 8 and 9 follow the fieldNames order in CargarGridOrdenes (total,
        ' prioridad, estado); if columns are reordered there, these indexes must change with them.
        If dgvOrdenesCompra.RowsCount <= 1 Then Exit Sub

        ' Starts at 1 to skip the header row.
        For fila As Integer = 1 To dgvOrdenesCompra.RowsCount - 1
            ' Columna 9: Estado. Si el texto ya trae el icono no se repite.
            Dim cellEstado As SourceGrid.Cells.ICell = dgvOrdenesCompra(fila, 9)
            If cellEstado IsNot Nothing AndAlso cellEstado.Value IsNot Nothing Then
                Dim raw As String = cellEstado.Value.ToString().Trim()
                ' Each row gets its own view instance, so the colours of one state do not spread
                ' to cells that share a view.
                Dim sty = EstiloEstado(raw)

                Dim insignia As SourceGrid.Cells.Views.Cell = SourceGridStyleHelper.ObtenerVistaSoloLectura(DevAge.Drawing.ContentAlignment.MiddleCenter)
                insignia.BackColor = sty.Fondo
                insignia.ForeColor = Color.White
                insignia.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold)
                cellEstado.View = insignia

                If sty.Texto.Length > 0 AndAlso Not raw.StartsWith(sty.Texto) Then
                    ' Example: "EN_PROCESO" becomes "→  EN_PROCESO". OrdenSeleccionada later
                    ' strips that prefix back off with EstadoSinIcono.
                    cellEstado.Value = sty.Texto & "  " & raw
                End If
            End If

            ' Columna 8: Prioridad. Badge coloreado (texto centrado, fondo clarito, letra oscura).
            Dim cellPrioridad As SourceGrid.Cells.ICell = dgvOrdenesCompra(fila, 8)
            If cellPrioridad IsNot Nothing AndAlso cellPrioridad.Value IsNot Nothing Then
                Dim prio As String = cellPrioridad.Value.ToString().Trim().ToUpperInvariant()
                Dim fondoPrio, textoPrio As Color
                ' URGENTE shares the ALTA colours and NORMAL shares MEDIA. Any other value,
                ' including empty text, falls to the neutral grey badge.
                Select Case prio
                    Case "ALTA", "URGENTE"
                        fondoPrio = Color.FromArgb(253, 232, 230)
                        textoPrio = Color.FromArgb(170, 45, 35)
                    Case "MEDIA", "NORMAL"
                        fondoPrio = Color.FromArgb(255, 246, 229)
                        textoPrio = Color.FromArgb(150, 95, 10)
                    Case Else
                        fondoPrio = Color.FromArgb(240, 243, 246)
                        textoPrio = Color.FromArgb(95, 108, 122)
                End Select
                Dim cellView As SourceGrid.Cells.Views.Cell = SourceGridStyleHelper.ObtenerVistaSoloLectura(DevAge.Drawing.ContentAlignment.MiddleCenter)
                cellView.BackColor = fondoPrio
                cellView.ForeColor = textoPrio
                cellView.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold)
                cellPrioridad.View = cellView
            End If

            ' Columna 6: Total. Vista de cifras del estilo uniforme.
            Dim cellTotal As SourceGrid.Cells.ICell = dgvOrdenesCompra(fila, 6)
            If cellTotal IsNot Nothing Then
                ' Every row gets the total view, even when the amount is empty.
                cellTotal.View = SourceGridStyleHelper.ObtenerVistaTotal()
            End If
        Next

        ' Reaplicar banding para no sobrescribir el estilo base
        SourceGridStyleHelper.PintarFilasAlternas(dgvOrdenesCompra)
    End Sub

    Private Sub CargarProveedoresFiltro()
        Try
            ' Cleared first so that calling it again does not duplicate entries.
            cboFiltroProveedor.Items.Clear()
            cboFiltroProveedor.Items.Add("TODOS")

            ' Solo proveedores activos para el filtro
            Dim dt As DataTable = _repositorio.ObtenerProveedores(True)
            For Each row As DataRow In dt.Rows
                cboFiltroProveedor.Items.Add(New ComboBoxItem(
                    $"{row("codigo_proveedor")} - {row("nombre")}",
                    row("id_proveedor")
                ))
            Next

            ' Configurar AutoComplete para filtrado por texto
            cboFiltroProveedor.AutoCompleteMode = AutoCompleteMode.SuggestAppend
            ' Suggestions come from the items already loaded, so only active suppliers can be
            ' suggested.
            cboFiltroProveedor.AutoCompleteSource = AutoCompleteSource.ListItems

            cboFiltroProveedor.SelectedIndex = 0 ' TODOS por defecto
        Catch ex As Exception
            EventLogHelper.LogError("Error al cargar proveedores", ex)
            ' Errors go to the main window's status label instead of a modal box.
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error al cargar proveedores: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the whole grid from the current filter values; every action that changes an order
    ''' calls this afterwards.
    ''' </summary>
    Private Sub CargarOrdenesCompra()
        Try
            Dim sql As New StringBuilder()
            sql.AppendLine("SELECT")
            sql.AppendLine("  oc.id_oc,")
            sql.AppendLine("  oc.numero_oc,")
            sql.AppendLine("  oc.fecha_emision,")
            sql.AppendLine("  oc.fecha_entrega_estimada,")
            sql.AppendLine("  oc.Plazo_entrega_dias,")
            sql.AppendLine("  p.nombre AS proveedor,")
            sql.AppendLine("  oc.total,")
            sql.AppendLine("  oc.estado,")
            sql.AppendLine("  oc.tipo_compra,")
            sql.AppendLine("  oc.prioridad,")
            sql.AppendLine("  oc.usuario_creacion")
            sql.AppendLine("FROM tbl_oc_ordenes_compra oc")
            sql.AppendLine("INNER JOIN tbl_oc_proveedores p ON oc.id_proveedor = p.id_proveedor")
            ' Always-true condition so each filter below can append its own "AND ..." without
            ' tracking whether it is the first one.
            sql.AppendLine("WHERE 1 = 1")

            Dim params As New List(Of MySql.Data.MySqlClient.MySqlParameter)()

            ' Estado: ACTIVAS (sin canceladas ni cerradas) es el filtro por defecto
            Dim estadoSel As String = If(cboFiltroEstado.SelectedItem Is Nothing, "", cboFiltroEstado.SelectedItem.ToString())
            ' The default view excludes CANCELADA and CERRADA with a fixed literal list, so no
            ' parameter is needed.
            If estadoSel = FILTRO_ACTIVAS Then
                sql.AppendLine("AND oc.estado NOT IN ('CANCELADA','CERRADA')")
            ElseIf estadoSel.Length > 0 AndAlso estadoSel <> "TODOS" Then
                sql.AppendLine("AND oc.estado = @estado")
                params.Add(MySqlParameterHelper.CreateParameter("@estado", estadoSel))
            End If

            ' Proveedor (por ID)
            If TypeOf cboFiltroProveedor.SelectedItem Is ComboBoxItem Then
                Dim selectedItem = CType(cboFiltroProveedor.SelectedItem, ComboBoxItem)
                ' An item without a Value adds no supplier condition.
                If selectedItem.Value IsNot Nothing Then
                    sql.AppendLine("AND oc.id_proveedor = @id_proveedor")
                    params.Add(MySqlParameterHelper.CreateParameter("@id_proveedor", selectedItem.Value))
                End If
            End If

            ' Tipo compra
            If cboFiltroTipoCompra.SelectedItem IsNot Nothing AndAlso cboFiltroTipoCompra.SelectedItem.ToString() <> "TODOS" Then
                sql.AppendLine("AND oc.tipo_compra = @tipo_compra")
                params.Add(MySqlParameterHelper.CreateParameter("@tipo_compra", cboFiltroTipoCompra.SelectedItem.ToString()))
            End If

            ' Fechas. El limite superior va con BETWEEN y las 23:59:59 del
            ' ultimo dia: asi abarca cualquier hora de ese dia.
            Dim fechaDesde As DateTime = dtpFiltroFechaDesde.Value.Date
            Dim fechaHasta As DateTime = dtpFiltroFechaHasta.Value.Date.AddDays(1).AddSeconds(-1)
            sql.AppendLine("AND oc.fecha_emision BETWEEN @fecha_desde AND @fecha_hasta")
            ' The lower bound is the start day at midnight (through .Date), so the whole first day
            ' is included as well. Example: picking the same day in both pickers covers that day
            ' from midnight to 23:59:59.
            params.Add(MySqlParameterHelper.CreateDateTimeParameter("@fecha_desde", fechaDesde))
            params.Add(MySqlParameterHelper.CreateDateTimeParameter("@fecha_hasta", fechaHasta))

            ' Newest first; clicking a header later can re-sort the grid, because EnableSort is
            ' set in ConfigurarGrid.
            sql.AppendLine("ORDER BY oc.fecha_emision DESC")

            ' Every user value is passed as a parameter; only the fixed ACTIVAS list is written
            ' into the SQL.
            Dim dt As DataTable = DatabaseHelper.ExecuteQuery(sql.ToString(), params.ToArray())

            ' Cargar datos en SourceGrid
            CargarGridOrdenes(dt)

            ' Shows the number of rows the query returned.
            lblTotalRegistros.Text = $"{dt.Rows.Count} registros"

        Catch ex As Exception
            EventLogHelper.LogError("Error al cargar órdenes de compra", ex)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error al cargar órdenes de compra: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' columnas and fieldNames are parallel arrays: index N in both arrays describes grid column N.
    ''' Other methods read cells by these positions.
    ''' </summary>
    Private Sub CargarGridOrdenes(dt As DataTable)
        If dt Is Nothing Then Exit Sub

        ' Definir columnas a mostrar y sus encabezados (11 columnas)
        Dim columnas() As String = {"ID", "Número OC", "Fecha Emisión", "Fecha Entrega",
                                    "Plazo", COL_FLEX_HEADER, "Total", "Tipo", "Prioridad",
                                    "Estado", "Creador"}
        ' Names of the query columns in the DataTable, in display order. Changing this order moves
        ' ID, number, total, type, priority or state away from the indexes the rest of the form
        ' reads.
        Dim fieldNames() As String = {"id_oc", "numero_oc", "fecha_emision", "fecha_entrega_estimada",
                                      "plazo_entrega_dias", "proveedor", "total", "tipo_compra",
                                      "prioridad", "estado", "usuario_creacion"}

        ' Aplicar estilo uniforme del SourceGrid
        SourceGridStyleHelper.AplicarEstiloListado(dgvOrdenesCompra)

        ' Redimensionar con header + filas
        dgvOrdenesCompra.Redim(dt.Rows.Count + 1, columnas.Length)
        ' Redim resets the layout, so the fixed header row is set again afterwards.
        dgvOrdenesCompra.FixedRows = 1

        ' Header con estilo uniforme
        Dim viewHeader = SourceGridStyleHelper.ObtenerHeaderView()
        For col As Integer = 0 To columnas.Length - 1
            Dim headerCell As New SourceGrid.Cells.ColumnHeader(columnas(col))
            headerCell.View = viewHeader
            ' Row 0 holds the header cells, and AutoSizeColumnasOrdenes and ExportarAExcel read
            ' their text back from it.
            dgvOrdenesCompra(0, col) = headerCell
        Next

        ' Datos con estilo condicional
        For fila As Integer = 0 To dt.Rows.Count - 1
            Dim dr = dt.Rows(fila)
            For col As Integer = 0 To fieldNames.Length - 1
                Dim val = dr(fieldNames(col))
                ' Nulls are shown as empty text, so the later parsing below finds nothing and
                ' leaves the cell blank.
                Dim displayValue As String = If(val Is DBNull.Value, String.Empty, val.ToString())

                ' Formateos
                If fieldNames(col) = "fecha_emision" OrElse fieldNames(col) = "fecha_entrega_estimada" Then
                    Dim fecha As Date
                    ' Uses the current culture; if the value cannot be parsed as a date, its raw
                    ' text stays in the cell.
                    If Date.TryParse(displayValue, fecha) Then
                        displayValue = fecha.ToString("dd/MM/yyyy")
                    End If
                ElseIf fieldNames(col) = "total" Then
                    Dim monto As Decimal
                    If Decimal.TryParse(displayValue, monto) Then
                        ' Two decimals with group separators in the current culture. The cell then
                        ' holds text, and btnEnviarAprobacion turns it back into a Decimal under
                        ' that same culture.
                        displayValue = monto.ToString("N2")
                    End If
                End If

                Dim cell As New SourceGrid.Cells.Cell(displayValue)
                ' Alineación: montos y plazo a la derecha, texto general a la izquierda
                Dim alineacion As DevAge.Drawing.ContentAlignment = DevAge.Drawing.ContentAlignment.MiddleLeft
                If fieldNames(col) = "total" OrElse fieldNames(col) = "plazo_entrega_dias" Then
                    alineacion = DevAge.Drawing.ContentAlignment.MiddleRight
                End If
                ' Each data cell gets a read-only view, so the grid cannot be edited in place.
                cell.View = CrearVistaCeldaOrden(alineacion)

                ' fila+1 because row 0 is the header.
                dgvOrdenesCompra(fila + 1, col) = cell
            Next
        Next

        ' Auto-ajustar columnas y aplicar banding
        AutoSizeColumnasOrdenes()
        ' Banding runs before AplicarColorEstado, so the state, priority and total views replace
        ' the banded view on those cells and are not painted over by it.
        SourceGridStyleHelper.AplicarBanding(dgvOrdenesCompra)
        AplicarColorEstado()

        ' Forces a repaint after all cells and views have been replaced.
        dgvOrdenesCompra.Refresh()
    End Sub

    Private Function CrearVistaCeldaOrden(alineacion As DevAge.Drawing.ContentAlignment) As SourceGrid.Cells.Views.Cell
        ' Every data cell in the list gets its view through this one helper.
        Return SourceGridStyleHelper.ObtenerVistaSoloLectura(alineacion)
    End Function

    ' Recalcula el ancho de cada columna para que quepa el contenido y ningun
    ' valor se corte. Cada columna tiene un tope maximo para no ensancharse
    ' mas de la cuenta; el espacio sobrante va a la columna del Proveedor.
    Private Sub AutoSizeColumnasOrdenes()
        ' Nothing to size before the grid has rows and columns.
        If dgvOrdenesCompra.ColumnsCount = 0 OrElse dgvOrdenesCompra.RowsCount = 0 Then Exit Sub

        Dim fontDato As New Font("Segoe UI", 9.0F)
        Dim padding As Integer = 16
        ' Caps the measuring cost. Example: a grid with 501 rows (header plus 500) measures 200
        ' data rows; a grid with only the header measures none.
        Dim maxFilasAMedir As Integer = Math.Min(dgvOrdenesCompra.RowsCount - 1, 200) ' mide max 200 filas de datos

        ' 1) Calcular el ancho ideal de cada columna y recordar la del proveedor.
        Dim idxProveedor As Integer = -1
        Dim anchoIdeal(dgvOrdenesCompra.ColumnsCount - 1) As Integer
        For col As Integer = 0 To dgvOrdenesCompra.ColumnsCount - 1
            ' Lower bound in pixels, so short columns such as ID keep a usable width.
            Dim maxAncho As Integer = 60

            ' Medir encabezado
            Dim cellHeader As SourceGrid.Cells.ICell = dgvOrdenesCompra(0, col)
            If cellHeader IsNot Nothing AndAlso cellHeader.Value IsNot Nothing Then
                Dim textoHeader As String = cellHeader.Value.ToString()
                Dim medidaHeader As Size = TextRenderer.MeasureText(textoHeader, fontDato)
                maxAncho = Math.Max(maxAncho, medidaHeader.Width + padding)
                ' Remembers which column receives the leftover space; the comparison ignores case
                ' and surrounding spaces.
                If textoHeader.Trim().Equals(COL_FLEX_HEADER, StringComparison.OrdinalIgnoreCase) Then
                    idxProveedor = col
                End If
            End If

            ' Medir los primeros 200 registros
            For fila As Integer = 1 To maxFilasAMedir
                Dim cell As SourceGrid.Cells.ICell = dgvOrdenesCompra(fila, col)
                If cell IsNot Nothing AndAlso cell.Value IsNot Nothing Then
                    Dim texto As String = cell.Value.ToString()
                    Dim medida As Size = TextRenderer.MeasureText(texto, fontDato)
                    maxAncho = Math.Max(maxAncho, medida.Width + padding)
                End If
            Next

            ' Tope para evitar que columnas muy largas quiten espacio a las otras
            anchoIdeal(col) = Math.Min(maxAncho, 350)
        Next

        ' 2) Calcular el espacio disponible y, si sobra, ensanchar el Proveedor.
        Dim sumaAnchos As Integer = anchoIdeal.Sum()
        ' Client width less a fixed margin, so that the last column fits inside the visible area.
        Dim espacioDisponible As Integer = dgvOrdenesCompra.ClientSize.Width - 4
        Dim espacioSobrante As Integer = espacioDisponible - sumaAnchos
        ' Only extra space is handed out; when the measured widths already exceed the client width
        ' nothing shrinks. Example: client width 1000, usable 996, ideal widths summing 800, so
        ' 196 px go to the Proveedor column.
        If espacioSobrante > 0 Then
            ' If no Proveedor header is found, the last column takes the extra space.
            Dim idxAEnsanchar As Integer = If(idxProveedor >= 0, idxProveedor, dgvOrdenesCompra.ColumnsCount - 1)
            anchoIdeal(idxAEnsanchar) += espacioSobrante
        End If

        ' 3) Aplicar los anchos finales.
        For col As Integer = 0 To dgvOrdenesCompra.ColumnsCount - 1
            dgvOrdenesCompra.Columns(col).Width = anchoIdeal(col)
        Next
        ' The measuring font is created on every call and released here.
        fontDato.Dispose()
    End Sub

    ''' <summary>
    ''' Opens a new order as a docked document tab, not a modal dialog.
    ''' </summary>
    Private Sub btnNuevaOC_Click(sender As Object, e As EventArgs) Handles btnNuevaOC.Click
        ' Abrir ventana de nueva orden de compra
        Dim frm As New frmEditarOrdenCompra()
        ' The list reloads when the editor closes, so a saved order appears without pressing
        ' Search.
        AddHandler frm.FormClosed, Sub() CargarOrdenesCompra()
        frm.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub btnEditarOC_Click(sender As Object, e As EventArgs) Handles btnEditarOC.Click
        ' Shares the edit path with the context menu and double click.
        EditarOrdenSeleccionada()
    End Sub

    ' Orden seleccionada en el grid: (ID, Numero OC, Estado).
    ' Avisa y devuelve Nothing si no hay ninguna marcada.
    Private Function OrdenSeleccionada() As (Id As Integer, Numero As String, Estado As String)?
        ' Index 0 is the header row, so any value of 0 or below means there is no data row to use.
        Dim idx As Integer = SourceGridStyleHelper.FilaSeleccionada(dgvOrdenesCompra)
        If idx <= 0 Then
            Avisar("Seleccion", "No hay ninguna orden marcada en la lista.",
                   RalraLio.PanelActividad.Tipo.Aviso)
            Return Nothing
        End If
        Try
            ' Reads ID, number and state from columns 0, 1 and 9. The state loses its badge icon,
            ' so callers can compare it with plain names such as "BORRADOR". A conversion error is
            ' only logged and returns Nothing, without a panel message.
            Return (Convert.ToInt32(dgvOrdenesCompra(idx, 0).Value),
                    Convert.ToString(dgvOrdenesCompra(idx, 1).Value),
                    EstadoSinIcono(Convert.ToString(dgvOrdenesCompra(idx, 9).Value)))
        Catch ex As Exception
            EventLogHelper.LogError("frmGestionOrdenesCompra.OrdenSeleccionada", ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Receives goods for the marked order. The order state decides whether that is allowed.
    ''' </summary>
    Private Sub btnRecepcionar_Click(sender As Object, e As EventArgs) Handles btnRecepcionar.Click
        Dim sel = OrdenSeleccionada()
        If Not sel.HasValue Then Exit Sub
        ' OCEstadosHelper decides which states allow receiving; the reason shown comes from the
        ' same helper.
        If Not OCEstadosHelper.PermiteRecepcion(sel.Value.Estado) Then
            Avisar("Recepcionar",
                   $"{sel.Value.Numero} esta {sel.Value.Estado}. " &
                   OCEstadosHelper.MensajeNoPermiteRecepcion(sel.Value.Estado),
                   RalraLio.PanelActividad.Tipo.Aviso)
            Exit Sub
        End If
        Avisar("Recepcionar", $"Abriendo recepcion de {sel.Value.Numero}.",
               RalraLio.PanelActividad.Tipo.Info)
        Try
            ' La recepcion se abre como dialogo modal.
            Using frm As New frmEditarRecepcion(sel.Value.Id, True)
                ' Modal: the reload below runs only after the receiving dialog is closed, whatever
                ' the user did in it.
                frm.ShowDialog(Me)
            End Using
            ' Refrescar grilla tras recepcionar (estado de OC cambia)
            CargarOrdenesCompra()
        Catch ex As Exception
            EventLogHelper.LogError("frmGestionOrdenesCompra.btnRecepcionar_Click", ex, sel.Value.Numero)
            MessageBox.Show(Me, "No se pudo abrir la recepción:" & vbCrLf & vbCrLf & ex.Message,
                            "Recepcionar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the document register for the supplier of the marked order.
    ''' </summary>
    Private Sub btnAdjuntar_Click(sender As Object, e As EventArgs) Handles btnAdjuntar.Click
        Dim sel = OrdenSeleccionada()
        If Not sel.HasValue Then Exit Sub
        Try
            ' Proveedor de la OC -> contexto del registro de documentos.
            Dim idProv As Integer = 0
            ' The supplier comes from the database, not from the grid, because the grid shows only
            ' the supplier name. If the result is not an integer, idProv stays 0.
            Integer.TryParse(Conexion.BuscarDato(
                $"SELECT id_proveedor FROM tbl_oc_ordenes_compra WHERE id_oc = {sel.Value.Id}", 0), idProv)
            Avisar("Adjuntar", $"Documentos del proveedor de {sel.Value.Numero}.",
                   RalraLio.PanelActividad.Tipo.Info)
            Using frm As New RalraLio.frmAgregarDocumentoOC()
                ' Gives the document form the supplier of the marked order as its context.
                frm.IdProveedorContexto = idProv
                frm.ShowDialog(Me)
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("frmGestionOrdenesCompra.btnAdjuntar_Click", ex, sel.Value.Numero)
            MessageBox.Show(Me, "No se pudo abrir el registro de documentos:" & vbCrLf & vbCrLf & ex.Message,
                            "Adjuntar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Generates the order's PDF into a temp folder and opens it in a docked viewer tab.
    ''' </summary>
    Private Sub btnImprimirOC_Click(sender As Object, e As EventArgs) Handles btnImprimirOC.Click
        Dim sel = OrdenSeleccionada()
        If Not sel.HasValue Then Exit Sub

        Try
            Dim idOC As Integer = sel.Value.Id
            Dim numeroOC As String = sel.Value.Numero
            Avisar("PDF", $"Generando el PDF de {numeroOC}.", RalraLio.PanelActividad.Tipo.Info)

            ' Carpeta temporal para el PDF generado por PdfOrdenCompraDoc.
            Dim carpetaTmp As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "OCompra")
            ' The subfolder under the user's temp path is created the first time it is needed.
            If Not System.IO.Directory.Exists(carpetaTmp) Then System.IO.Directory.CreateDirectory(carpetaTmp)
            Dim pdfPath As String = PdfOrdenCompraDoc.PdfOrdenCompra(idOC, carpetaTmp, False)
            ' Without a path or an existing file the method ends quietly; the panel only shows the
            ' "Generando" message.
            If String.IsNullOrEmpty(pdfPath) OrElse Not System.IO.File.Exists(pdfPath) Then Exit Sub

            ' Abrir en una pestaña del panel de documentos.
            Dim frmPdf As New FormReportPDFViewer()
            ' Tag keeps the file path together with the viewer tab.
            frmPdf.Tag = pdfPath
            frmPdf.Text = "Orden de Compra " & numeroOC
            frmPdf.Show(DockPanel, DockState.Document)
            ' The PDF is loaded after Show, when the viewer tab has been created.
            frmPdf.LoadPdfInWebBrowser(pdfPath)

        Catch ex As Exception
            EventLogHelper.LogError("btnImprimirOC_Click", ex)
            System.Windows.Forms.MessageBox.Show("No se pudo generar el PDF: " & ex.Message, "OC PDF",
                System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the flow button to the toolbar at run time. The &amp; before "f" makes Alt+F its access
    ''' key.
    ''' </summary>
    Private Sub AgregarBotonVerFlujo()
        Try
            Dim btn As New ToolStripButton("🔗 Ver &flujo") With {
                .DisplayStyle = ToolStripItemDisplayStyle.Text,
                .AutoSize = True,
                .ForeColor = Color.FromArgb(30, 64, 175)
            }
            AddHandler btn.Click, Sub(s, e)
                                      ' Used only to validate the selection (and show its
                                      ' warning); the row index is then read again to get the ID.
                                      If Not OrdenSeleccionada().HasValue Then Exit Sub
                                      Dim pos As New SourceGrid.Position(SourceGridStyleHelper.FilaSeleccionada(dgvOrdenesCompra), 0)
                                      Dim idOC As Integer = Convert.ToInt32(dgvOrdenesCompra(pos.Row, 0).Value)
                                      Dim frm As New frmFlujoDocumento("OC", 0, idOC)
                                      ' The flow viewer opens as a docked document tab.
                                      frm.Show(DockPanel, DockState.Document)
                                  End Sub
            ' A separator and then the button go at the end of the toolbar. Load adds this button
            ' before the approvers button, so it appears first.
            ToolStrip.Items.Add(New ToolStripSeparator())
            ToolStrip.Items.Add(btn)
        Catch ex As Exception
            EventLogHelper.LogError("AgregarBotonVerFlujo Gestion OC", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the flow button; the &amp; makes Alt+A the access key.
    ''' </summary>
    Private Sub AgregarBotonVerAprobadores()
        Try
            Dim btn As New ToolStripButton("👤 Ver &aprobadores") With {
                .DisplayStyle = ToolStripItemDisplayStyle.Text,
                .AutoSize = True,
                .ForeColor = Color.FromArgb(30, 64, 175)
            }
            AddHandler btn.Click, Sub(s, e)
                                      Dim sel = OrdenSeleccionada()
                                      ' With no selection the user sees two messages: the panel
                                      ' warning from OrdenSeleccionada and this status-bar
                                      ' warning.
                                      If Not sel.HasValue Then
                                          MessageBoxEffects.ShowMessageToolsTrip(
                                              Main.LblMensaje, "Seleccione una orden de compra.",
                                              MessageBoxEffects.MessageType.Warning)
                                          Exit Sub
                                      End If
                                      MostrarAprobadores(sel.Value.Id, sel.Value.Numero)
                                  End Sub
            ToolStrip.Items.Add(New ToolStripSeparator())
            ToolStrip.Items.Add(btn)
        Catch ex As Exception
            EventLogHelper.LogError("AgregarBotonVerAprobadores Gestion OC", ex)
        End Try
    End Sub

    ' Lee tbl_oc_aprobaciones y muestra los niveles con el nombre del usuario
    ' aprobador, su estado y, si faltan por aprobar, a quien hay que avisar.
    Private Sub MostrarAprobadores(idOC As Integer, numeroOC As String)
        Try
            ' idOC is an Integer, so only digits enter the SQL text. Rows come ordered by level,
            ' then by id within each level.
            Dim ds = BDTools.CargaDS("SELECT nivel_aprobacion, usuario_aprobador, estado_aprobacion, " &
                                     "fecha_aprobacion FROM tbl_oc_aprobaciones WHERE id_oc = " & idOC &
                                     " ORDER BY nivel_aprobacion, id_aprobacion")
            ' Maps each login to a display name; logins missing from it show an empty name.
            Dim usuarios = AprobacionHelper.NombresUsuarios()

            Dim dt As New DataTable()
            dt.Columns.Add("Nivel", GetType(Integer))
            dt.Columns.Add("Usuario", GetType(String))
            dt.Columns.Add("Nombre", GetType(String))
            dt.Columns.Add("Estado", GetType(String))
            dt.Columns.Add("Aprobado", GetType(String))

            ' Quien todavia no aprueba
            Dim pendientes As New List(Of String)()
            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
                For Each r As DataRow In ds.Tables(0).Rows
                    Dim usuario As String = r("usuario_aprobador").ToString()
                    Dim nombre As String = If(usuarios.ContainsKey(usuario), usuarios(usuario), "")
                    Dim estado As String = r("estado_aprobacion").ToString()
                    ' An approval without a date shows an empty cell.
                    Dim fecha As String = If(IsDBNull(r("fecha_aprobacion")),
                                             "",
                                             Convert.ToDateTime(r("fecha_aprobacion")).ToString("dd/MM/yyyy HH:mm"))
                    dt.Rows.Add(Convert.ToInt32(r("nivel_aprobacion")), usuario, nombre, estado, fecha)
                    If estado.Equals("PENDIENTE", StringComparison.OrdinalIgnoreCase) Then
                        ' Pending approvers are listed as "Nombre (usuario)", or as the bare login
                        ' when no name is known.
                        pendientes.Add(If(nombre.Length > 0, nombre & " (" & usuario & ")", usuario))
                    End If
                Next
            End If

            ' No approval rows means the order was never sent to approval, so only a warning is
            ' shown.
            If dt.Rows.Count = 0 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                    $"La orden {numeroOC} aún no tiene aprobadores asignados (¿está en borrador?).",
                    MessageBoxEffects.MessageType.Warning)
                Exit Sub
            End If

            Using dlg As New Form()
                dlg.Text = $"Aprobadores · {numeroOC}"
                dlg.StartPosition = FormStartPosition.CenterParent
                dlg.ClientSize = New Size(560, 320)
                dlg.MinimizeBox = False
                dlg.MaximizeBox = False
                dlg.ShowInTaskbar = False

                ' Cabecera con los aprobadores pendientes
                Dim lblResumen As New Label() With {
                    .Dock = DockStyle.Top, .Height = 44,
                    .Padding = New Padding(8, 8, 8, 0),
                    .Font = New System.Drawing.Font("Segoe UI", 9.0F, FontStyle.Bold)
                }
                ' Uses the masculine APROBADO that the approval rows use, not the order state
                ' APROBADA. An empty table never reaches this point.
                Dim todosAprobados As Boolean = dt.Rows.Cast(Of DataRow)().All(
                    Function(x) x("Estado").ToString().Equals("APROBADO", StringComparison.OrdinalIgnoreCase))
                ' Three cases: some row is PENDIENTE; every row is APROBADO; or no row is pending
                ' but at least one has another state, which is shown in red.
                If pendientes.Count > 0 Then
                    lblResumen.Text = "Falta aprobar (avisar a):  " & String.Join("   ·   ", pendientes)
                    lblResumen.ForeColor = Color.FromArgb(198, 40, 40)
                ElseIf todosAprobados Then
                    lblResumen.Text = "Esta orden ya fue aprobada por todos sus niveles."
                    lblResumen.ForeColor = Color.FromArgb(46, 125, 50)
                Else
                    lblResumen.Text = "No quedan niveles pendientes, pero no todos aprobaron esta orden."
                    lblResumen.ForeColor = Color.FromArgb(198, 40, 40)
                End If

                ' Bound directly to the table built above; AutoSizeColumnsMode Fill spreads the
                ' five columns across the dialog width.
                Dim dgvAprobadores As New DataGridView() With {
                    .Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
                    .RowHeadersVisible = False,
                    .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill,
                    .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
                    .DataSource = dt
                }
                ' El coloreo de las filas va al terminar el bind: es ahi cuando se
                ' sabe que la grilla ya esta cargada.
                AddHandler dgvAprobadores.DataBindingComplete,
                    Sub(gs, ge)
                        ' Green for approved rows and yellow for pending ones; rows in any other
                        ' state keep the default colour.
                        For Each fila As DataGridViewRow In dgvAprobadores.Rows
                            Dim estadoFila As String = Convert.ToString(fila.Cells("Estado").Value)
                            If estadoFila.Equals("APROBADO", StringComparison.OrdinalIgnoreCase) Then
                                fila.DefaultCellStyle.BackColor = Color.FromArgb(232, 245, 233)
                            ElseIf estadoFila.Equals("PENDIENTE", StringComparison.OrdinalIgnoreCase) Then
                                fila.DefaultCellStyle.BackColor = Color.FromArgb(255, 249, 196)
                            End If
                        Next
                    End Sub

                Dim btnCerrar As New Button() With {
                    .Text = "Cerrar", .Dock = DockStyle.Bottom, .Height = 30,
                    .DialogResult = DialogResult.OK
                }

                ' The Fill grid is added first and the Top label last, so WinForms docks the label
                ' and the button at the edges before the grid takes the remaining space.
                dlg.Controls.Add(dgvAprobadores)
                dlg.Controls.Add(btnCerrar)
                dlg.Controls.Add(lblResumen)
                ' Enter presses Cerrar, and its DialogResult closes the modal dialog.
                dlg.AcceptButton = btnCerrar
                ' Modal over this form; Using disposes the dialog and its controls after it
                ' closes.
                dlg.ShowDialog(Me)
            End Using

        Catch ex As Exception
            ' The order id goes into the log context so the failing order can be found.
            EventLogHelper.LogError("frmGestionOrdenesCompra.MostrarAprobadores", ex,
                                    $"id_oc={idOC}")
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                $"No se pudieron leer los aprobadores: {ex.Message}",
                MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ' Abre el editor sobre la orden que esta marcada.
    Private Sub EditarOrdenSeleccionada()
        ' With no selection the user gets both the panel warning from OrdenSeleccionada and this
        ' status-bar message.
        Dim sel = OrdenSeleccionada()
        If Not sel.HasValue Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Por favor seleccione una orden de compra de la lista.", MessageBoxEffects.MessageType.Warning)
            Exit Sub
        End If
        Dim idOC As Integer = sel.Value.Id
        Avisar("Editar", $"Abriendo {sel.Value.Numero} ({sel.Value.Estado}).",
               RalraLio.PanelActividad.Tipo.Info)
        Dim frm As New frmEditarOrdenCompra(idOC)
        ' Reloads the list when the editor tab closes, so state changes made there are shown.
        AddHandler frm.FormClosed, Sub() CargarOrdenesCompra()
        frm.Show(DockPanel, DockState.Document)
    End Sub

    ' Eliminar (baja definitiva) o CANCELAR. Con recepciones ya bajadas al
    ' almacen se cancela: las recepciones se dan de baja y su stock se extorna.
    Private Sub btnEliminarOC_Click(sender As Object, e As EventArgs) Handles btnEliminarOC.Click
        ' Same path as the context-menu Eliminar item.
        EliminarOrdenSeleccionada()
    End Sub

    ''' <summary>
    ''' Cancels the order instead of deleting it; the order row stays for consultation.
    ''' </summary>
    Private Sub btnCancelarOC_Click(sender As Object, e As EventArgs) Handles btnCancelarOC.Click
        Dim sel = OrdenSeleccionada()
        If Not sel.HasValue Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                "Por favor seleccione una orden de compra de la lista.",
                MessageBoxEffects.MessageType.Warning)
            Exit Sub
        End If
        Dim idOC As Integer = sel.Value.Id
        Dim numero As String = sel.Value.Numero
        Dim estado As String = sel.Value.Estado

        ' Recepciones con mercaderia ya ingresada al almacen.
        Dim recepVigentes As Integer = 0
        ' Counts only receipts in VERIFICADA or CONTABILIZADA. The count only changes the warning
        ' text; if the result cannot be parsed it stays 0.
        Integer.TryParse(Conexion.BuscarDato(
            $"SELECT COUNT(*) FROM tbl_oc_recepciones WHERE id_oc = {idOC}" &
            " AND estado_recepcion IN ('VERIFICADA','CONTABILIZADA')", 0), recepVigentes)

        Dim msg As String = $"Se va a CANCELAR la orden {numero} (hoy en {estado})." & vbCrLf & vbCrLf
        If recepVigentes > 0 Then
            msg &= $"Tiene {recepVigentes} recepción(es) con mercadería ya ingresada al almacén." & vbCrLf &
                   "Se darán de baja y su stock se extornará." & vbCrLf & vbCrLf
        End If
        msg &= "La orden se conserva para consulta: se cancela, no se borra." & vbCrLf & vbCrLf & "¿Continuar?"

        ' Any answer other than Yes, including closing the box, leaves the order unchanged.
        If MessageBox.Show(Me, msg, "Cancelar orden de compra",
                           MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then Exit Sub

        Try
            Cursor = Cursors.WaitCursor
            ' OCEstadosHelper.CancelarOC does the work and returns a message. The form only reads
            ' that message to choose the panel tone.
            Dim res As String = OCEstadosHelper.CancelarOC(idOC, BDTools._usuarioLogueado, "")
            ' Text that does not start with "Orden cancelada" is shown as a warning. Text that
            ' does start with it is shown as success, and so is an empty result, which gets a
            ' default message.
            If res.Length > 0 AndAlso Not res.StartsWith("Orden cancelada") Then
                Avisar("Cancelar", $"{numero}: {res}", RalraLio.PanelActividad.Tipo.Aviso)
            Else
                Avisar("Cancelar", If(res.Length > 0, $"{numero}: {res}", $"{numero} quedó CANCELADA."),
                       RalraLio.PanelActividad.Tipo.Exito)
            End If
            ' Reloads after either outcome so the grid shows the state now stored in the database.
            CargarOrdenesCompra()
        Catch ex As Exception
            EventLogHelper.LogError("frmGestionOrdenesCompra.Cancelar", ex, $"id_oc={idOC}")
            Avisar("Cancelar", $"No se pudo cancelar {numero}: {ex.Message}",
                   RalraLio.PanelActividad.Tipo.Aviso)
        Finally
            ' Restores the cursor even when the cancellation throws.
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Permanent delete, with preconditions checked against the database instead of the grid.
    ''' </summary>
    Private Sub EliminarOrdenSeleccionada()
        ' Obtener la fila seleccionada en el grid
        Dim sel = OrdenSeleccionada()
        If Not sel.HasValue Then Exit Sub
        Dim idOC As Integer = sel.Value.Id
        Dim numeroOC As String = sel.Value.Numero
        Dim estadoActual As String = sel.Value.Estado

        ' Recepciones vigentes (bloquean el borrado) y rechazadas (se borran con la orden).
        Dim recepVigentes As Integer = 0
        ' Here "vigentes" means any receipt that is not RECHAZADA, which is broader than the count
        ' used when cancelling. Any such receipt blocks the delete.
        Integer.TryParse(Conexion.BuscarDato(
            $"SELECT COUNT(*) FROM tbl_oc_recepciones WHERE id_oc = {idOC} AND estado_recepcion <> 'RECHAZADA'", 0), recepVigentes)
        Dim recepRechazadas As Integer = 0
        Integer.TryParse(Conexion.BuscarDato(
            $"SELECT COUNT(*) FROM tbl_oc_recepciones WHERE id_oc = {idOC} AND estado_recepcion = 'RECHAZADA'", 0), recepRechazadas)

        ' Solo se borra una orden en BORRADOR o CANCELADA sin recepciones vigentes.
        Dim bajaDefinitivaOk As Boolean = (estadoActual = "BORRADOR" OrElse estadoActual = "CANCELADA") AndAlso recepVigentes = 0
        If Not bajaDefinitivaOk Then
            Dim porque As String
            ' The receipts reason takes priority over the state reason when both apply.
            If recepVigentes > 0 Then
                ' Queda fuera de las condiciones de borrado, aunque viniera cancelada.
                porque = $"tiene {recepVigentes} recepción(es) vigentes. Recháce{ChrW(&HAD)}las primero " &
                         "desde Abastecimiento: al rechazarlas el stock se extorna solo."
            Else
                porque = $"está en {estadoActual}. Se borra una orden en BORRADOR, o una CANCELADA " &
                         "a la que no le quede ninguna recepción vigente." & vbCrLf & vbCrLf &
                         "Use ⊘ Cancelar para sacarla del flujo y luego elimínela si quiere."
            End If
            Avisar("Eliminar", $"{numeroOC} no se puede borrar: {porque}", RalraLio.PanelActividad.Tipo.Aviso)
            Exit Sub
        End If

        ' Contar renglones de detalle (para informar al usuario)
        Dim lineas As Integer = 0
        ' Used only for the confirmation and result texts; if the count cannot be read it stays 0.
        Integer.TryParse(Conexion.BuscarDato($"SELECT COUNT(*) FROM tbl_oc_detalles WHERE id_oc = {idOC}", 0), lineas)

        ' Confirmación explícita: es una baja definitiva
        Dim nota As String = ""
        If recepRechazadas > 0 Then
            nota = $"También se borran {recepRechazadas} recepción(es) ya rechazadas y su detalle." & vbCrLf &
                   "Su stock ya fue extornado al rechazarlas." & vbCrLf & vbCrLf
        End If
        ' Button2 makes No the default, so pressing Enter does not delete.
        Dim resp As DialogResult = MessageBox.Show(Me,
            $"Se va a eliminar la orden {numeroOC} ({estadoActual})." & vbCrLf & vbCrLf &
            $"Incluye {lineas} línea(s) de detalle, y sus aprobaciones, gastos de " &
            "importación, tracking y bitácora." & vbCrLf & vbCrLf &
            nota &
            "No se puede deshacer. ¿Continuar?",
            "Confirmar eliminación", MessageBoxButtons.YesNo,
            MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)
        If resp <> DialogResult.Yes Then
            ' Declining is logged in the panel as information.
            Avisar("Eliminar", $"{numeroOC}: cancelado por el usuario.", RalraLio.PanelActividad.Tipo.Info)
            Exit Sub
        End If

        Try
            ' Registrar el borrado en la bitácora de eventos ANTES del DELETE.
            Try
                ' Single quotes in the event text are doubled so the text stays inside the SQL
                ' string literal. The order number, state and user name all go into that text.
                BDTools.UpdateRegistrosS($"INSERT INTO tbl_eventos (Evento) VALUES ('" &
                    ($"OC eliminada: {numeroOC} (estado {estadoActual}, {lineas} linea(s), " &
                    $"{recepRechazadas} recepcion(es) rechazadas) por {BDTools._usuarioLogueado} " &
                    $"desde {My.Computer.Name}").Replace("'", "''") & "')")
            Catch
                ' Un fallo de bitácora no frena la eliminación.
            End Try

            ' Borrar primero las recepciones ya rechazadas y su detalle (no
            ' tienen stock que extornar). Las vigentes ya no llegan aca.
            If recepRechazadas > 0 Then
                ' Removes every receipt of the order. Only rejected ones can exist at this point,
                ' because the check above required zero vigentes.
                BDTools.UpdateRegistrosS($"DELETE FROM tbl_oc_recepciones WHERE id_oc = {idOC}")
            End If

            ' Borrar la OC.
            Dim qDel As String = "DELETE FROM tbl_oc_ordenes_compra WHERE id_oc = @id_oc"
            Dim qParams() As MySql.Data.MySqlClient.MySqlParameter = {
                MySqlParameterHelper.CreateIntParameter("@id_oc", idOC)
            }
            ' The order row is deleted with a bound parameter, after the event log entry and after
            ' its rejected receipts.
            DatabaseHelper.ExecuteNonQuery(qDel, qParams)

            ' The success message reuses the line count read before the delete.
            Avisar("Eliminar", $"{numeroOC} eliminada junto con {lineas} línea(s).", RalraLio.PanelActividad.Tipo.Exito)
            CargarOrdenesCompra()
        Catch ex As Exception
            EventLogHelper.LogError("Error al eliminar orden de compra", ex, $"id_oc={idOC}")
            ' Failures go to the activity panel with the error type, and not to a modal box.
            Avisar("Eliminar", $"{numeroOC}: {ex.Message}", RalraLio.PanelActividad.Tipo.Error_)
        End Try
    End Sub

    Private Sub dgvOrdenesCompra_CellValueChanged(sender As Object, e As EventArgs)
    End Sub

    ' Obtiene el estado guardado de una OC en la BD
    Private Function ObtenerEstadoAnterior(idOC As Integer) As String
        Dim sql As String = "SELECT estado FROM tbl_oc_ordenes_compra WHERE id_oc = @id_oc"
        Dim params() As MySql.Data.MySqlClient.MySqlParameter = {
            MySqlParameterHelper.CreateIntParameter("@id_oc", idOC)
        }
        Dim result = DatabaseHelper.ExecuteScalar(sql, params)
        Return result.ToString()
    End Function

    Private Sub ActualizarColorFila(row As DataGridViewRow, nuevoEstado As String)
        Select Case nuevoEstado
            Case "BORRADOR"
                row.DefaultCellStyle.BackColor = Color.LightGray
            Case "PENDIENTE_APROBACION"
                row.DefaultCellStyle.BackColor = Color.LightYellow
            Case "APROBADA"
                row.DefaultCellStyle.BackColor = Color.LightGreen
            Case "RECHAZADA"
                row.DefaultCellStyle.BackColor = Color.LightPink
            Case "EN_PROCESO"
                row.DefaultCellStyle.BackColor = Color.LightBlue
            Case "RECIBIDA_PARCIAL", "RECIBIDA_TOTAL"
                row.DefaultCellStyle.BackColor = Color.LightCyan
            Case "CERRADA"
                row.DefaultCellStyle.BackColor = Color.LightGreen
            Case "CANCELADA"
                row.DefaultCellStyle.BackColor = Color.LightSalmon
        End Select
    End Sub


    ''' <summary>
    ''' Wired to the grid's DoubleClick, so a double click anywhere, even on the header, lands here;
    ''' OrdenSeleccionada rejects the header row.
    ''' </summary>
    Private Sub dgvOrdenesCompra_CellDoubleClick(sender As Object, e As EventArgs) Handles dgvOrdenesCompra.DoubleClick
        ' Doble clic = atajo de edicion sobre la orden marcada.
        EditarOrdenSeleccionada()
    End Sub


    Private Sub dgvOrdenesCompra_CellContentClick(sender As Object, e As EventArgs) Handles dgvOrdenesCompra.Click
    End Sub

    Private Sub btnCerrar_Click(sender As Object, e As EventArgs) Handles btnCerrar.Click
        ' Closes the form.
        Close()
    End Sub

    ''' <summary>
    ''' Yes exports the per-product view, No exports the grid as shown, and Cancel does nothing.
    ''' </summary>
    Private Sub btnExportar_Click(sender As Object, e As EventArgs) Handles btnExportar.Click
        Dim r As DialogResult = MessageBox.Show(Me,
            "¿Exportar el CONSOLIDADO DE CONTENEDORES?" & vbCrLf & vbCrLf &
            "Sí   → una fila por producto, con PI, cajas, FOB y fechas de embarque." & vbCrLf &
            "No   → el listado tal como se ve en pantalla, una fila por orden.",
            "Exportar a Excel", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
        If r = DialogResult.Cancel Then Exit Sub
        If r = DialogResult.Yes Then
            ExportarDetalleContenedores()
        Else
            ExportarAExcel()
        End If
    End Sub

    ' Sale de la vista vw_oc_detalle_contenedores, no de la grilla: alli estan
    ' los datos -PI, codigo de producto, cajas, ETD/ETA- que en el listado no
    ' existen. Respeta el filtro de fechas.
    Private Sub ExportarDetalleContenedores()
        Try
            ' Backtick aliases are MySQL identifier quoting; they allow spaces, # and accents, and
            ' those aliases become the spreadsheet column titles.
            Dim sql As String =
                "SELECT correlativo AS `# CORRELATIVO`, proveedor AS `PROVEEDOR`, " &
                "       pi AS `PI`, codigo_producto AS `CÓDIGO PRODUCTO`, " &
                "       descripcion AS `DESCRIPCIÓN`, cantidad_por_caja AS `CANTIDAD POR CAJA`, " &
                "       num_cajas AS `# CAJAS`, unidades AS `UNIDADES`, " &
                "       fob_unit AS `FOB UNIT`, fob_caja AS `FOB CAJA`, " &
                "       monto_total AS `MONTO TOTAL`, moneda AS `MONEDA`, " &
                "       etd AS `ETD`, eta AS `ETA`, eta_almacen AS `ETA EN ALMACÉN`, " &
                "       mes_llegada AS `MES DE LLEGADA`, estado_oc AS `ESTADO OC` " &
                "  FROM vw_oc_detalle_contenedores WHERE 1=1 "
            Dim params As New List(Of MySql.Data.MySqlClient.MySqlParameter)()
            If dtpFiltroFechaDesde IsNot Nothing AndAlso dtpFiltroFechaHasta IsNot Nothing Then
                ' Only the date range limits the export; the state, supplier and type filters of
                ' the list are not applied here.
                sql &= " AND id_oc IN (SELECT id_oc FROM tbl_oc_ordenes_compra " &
                       "               WHERE fecha_emision BETWEEN @desde AND @hasta) "
                params.Add(New MySql.Data.MySqlClient.MySqlParameter("@desde", dtpFiltroFechaDesde.Value.Date))
                ' Same end-of-day upper bound as CargarOrdenesCompra, so both cover the same days.
                params.Add(New MySql.Data.MySqlClient.MySqlParameter("@hasta", dtpFiltroFechaHasta.Value.Date.AddDays(1).AddSeconds(-1)))
            End If
            sql &= " ORDER BY correlativo, codigo_producto"

            Dim dt As DataTable = DatabaseHelper.ExecuteQuery(sql, params.ToArray())
            ' An empty result gives a warning and writes no file.
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                    "No hay líneas de orden en el rango seleccionado.", MessageBoxEffects.MessageType.Warning)
                Exit Sub
            End If

            ' A timestamp to the second in the name keeps each export from overwriting the
            ' previous one.
            Dim filePath As String = System.IO.Path.Combine(
                System.IO.Path.GetTempPath(),
                $"DetalleContenedores_{DateTime.Now:yyyyMMdd_HHmmss}.xlsx")
            ExportarDataTableAExcel(dt, filePath, "Detalle Contenedores")
            ' Opens the file with the spreadsheet application after it is written.
            ExcelXmlExporter.OpenWithSpreadsheetApp(filePath)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                $"Consolidado exportado: {dt.Rows.Count} línea(s).", MessageBoxEffects.MessageType.Hability)
        Catch ex As Exception
            EventLogHelper.LogError("Error al exportar detalle de contenedores", ex)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                $"Error al exportar el consolidado: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    Private Sub ExportarAExcel()
        Try
            ' A grid with only the header row has nothing to export.
            If dgvOrdenesCompra.RowsCount <= 1 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No hay datos para exportar.", MessageBoxEffects.MessageType.Warning)
                Exit Sub
            End If

            ' Crear DataTable con los datos visibles del SourceGrid
            Dim dt As New DataTable()

            ' Agregar columnas (header en la fila 0)
            For col As Integer = 0 To dgvOrdenesCompra.ColumnsCount - 1
                ' Headers come from row 0; a missing header falls back to "Col" plus the column
                ' index.
                Dim headerText As String = dgvOrdenesCompra(0, col)?.DisplayText
                Dim colName As String = If(String.IsNullOrEmpty(headerText), $"Col{col}", headerText)
                ' DataTable column names must be unique. Example: a second "Total" at column 6
                ' becomes "Total_6".
                While dt.Columns.Contains(colName)
                    colName = colName & "_" & col
                End While
                dt.Columns.Add(colName, GetType(Object))
            Next

            ' Agregar filas de datos (desde fila 1 hasta fin)
            For fila As Integer = 1 To dgvOrdenesCompra.RowsCount - 1
                Dim dr As DataRow = dt.NewRow()
                For col As Integer = 0 To dgvOrdenesCompra.ColumnsCount - 1
                    ' Copies the cell values as displayed, so states carry their icon prefix and
                    ' dates and totals stay as formatted text. An empty cell becomes DBNull.
                    dr(col) = If(dgvOrdenesCompra(fila, col)?.Value, DBNull.Value)
                Next
                dt.Rows.Add(dr)
            Next

            ' Ruta temporal y exportación mediante utilidad central
            Dim filePath As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), $"OrdenesCompra_{DateTime.Now:yyyyMMdd_HHmmss}.xlsx")
            ExportarDataTableAExcel(dt, filePath)

            ' Abrir archivo
            ExcelXmlExporter.OpenWithSpreadsheetApp(filePath)

        Catch ex As Exception
            EventLogHelper.LogError("Error al exportar órdenes de compra", ex)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error al exportar a Excel: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ' Helper para exportar un DataTable a Excel
    Private Sub ExportarDataTableAExcel(dt As DataTable, ByRef filePath As String,
                      Optional nombreHoja As String = "OrdenesCompra")
        ' All Excel writing goes through OCExportHelper; this wrapper only supplies the default
        ' sheet name.
        OCExportHelper.ExportarDataTableAExcel(dt, filePath, nombreHoja)
    End Sub

    ' Menú contextual del grid: reenvía cada ítem a la acción que ya existe,
    ' para que menú y botón sigan la misma ruta.
    Private Sub EditarToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EditarToolStripMenuItem.Click
        ' Same path as the Editar button.
        EditarOrdenSeleccionada()
    End Sub

    Private Sub EliminarToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EliminarToolStripMenuItem.Click
        ' Same checks and confirmation as the Eliminar button.
        EliminarOrdenSeleccionada()
    End Sub

    Private Sub VerDetalleToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles VerDetalleToolStripMenuItem.Click
        Dim sel = OrdenSeleccionada()
        If Not sel.HasValue Then Exit Sub
        ' Opens the same editor as Editar, but without reloading the list when it closes.
        Dim frm As New frmEditarOrdenCompra(sel.Value.Id)
        frm.Show(DockPanel, DockState.Document)
    End Sub

    Private Sub AprobarToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AprobarToolStripMenuItem.Click
        ' The context-menu item runs the toolbar handler, including its state check.
        btnEnviarAprobacion_Click(sender, e)
    End Sub

    Private Sub btnEnviarAprobacion_Click(sender As Object, e As EventArgs) Handles btnEnviarAprobacion.Click
        ' Solo se pueden enviar a aprobación las órdenes en BORRADOR
        Dim sel = OrdenSeleccionada()
        If Not sel.HasValue Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Por favor seleccione una orden de compra de la lista.", MessageBoxEffects.MessageType.Warning)
            Exit Sub
        End If
        ' Row index read again to get the type and total, which OrdenSeleccionada does not return.
        Dim idx As Integer = SourceGridStyleHelper.FilaSeleccionada(dgvOrdenesCompra)
        Dim idOC As Integer = sel.Value.Id
        Dim numeroOC As String = sel.Value.Numero
        Dim tipoCompra As String = Convert.ToString(dgvOrdenesCompra(idx, 7).Value)   ' columna 7 = Tipo
        ' The total cell holds the N2 text written by CargarGridOrdenes; Convert.ToDecimal reads
        ' it back under the same current culture.
        Dim total As Decimal = Convert.ToDecimal(dgvOrdenesCompra(idx, 6).Value)       ' columna 6 = Total
        Dim estadoActual As String = sel.Value.Estado

        ' Validar estado
        If estadoActual <> "BORRADOR" Then
            ' estadoActual is the state without its icon, so a plain comparison with BORRADOR
            ' works.
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Solo se pueden enviar a aprobación órdenes en estado BORRADOR.", MessageBoxEffects.MessageType.Warning)
            Exit Sub
        End If

        ' Confirmación
        Dim resp As DialogResult = MessageBox.Show($"¿Enviar la orden {numeroOC} a aprobación?", "Confirmar Envío a Aprobación", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        ' Any answer other than Yes ends the method without a reload.
        If resp = DialogResult.Yes Then
            ' Crear las solicitudes de aprobación
            Try
                ' AprobacionHelper creates the approval requests from the type, the total and the
                ' current user; a False result shows no message here.
                Dim ok As Boolean = AprobacionHelper.CrearSolicitudesAprobacion(
                    idOC, numeroOC, tipoCompra, total, BDTools._usuarioLogueado)
                If ok Then
                    MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Orden {numeroOC} enviada a aprobación.", MessageBoxEffects.MessageType.Hability)
                End If
            Catch ex As Exception
                EventLogHelper.LogError("frmGestionOrdenesCompra.btnEnviarAprobacion_Click", ex, numeroOC)
                MessageBox.Show(Me, ex.Message, "No se pudo enviar a aprobación",
                    MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
            ' Reloads after a success and after a failure alike, so the grid shows the state now
            ' stored in the database.
            CargarOrdenesCompra()
        End If
    End Sub

    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        ' Runs the query again with the current filter values.
        CargarOrdenesCompra()
    End Sub

    Private Sub btnClearfilter_Click(sender As Object, e As EventArgs) Handles btnClearfilter.Click
        ' Restablecer filtros por defecto
        cboFiltroEstado.SelectedItem = FILTRO_ACTIVAS
        cboFiltroProveedor.SelectedIndex = 0
        cboFiltroTipoCompra.SelectedItem = "TODOS"
        dtpFiltroFechaDesde.Value = DateTime.Now.AddMonths(-1)
        dtpFiltroFechaHasta.Value = DateTime.Now

        ' Recargar datos
        CargarOrdenesCompra()
    End Sub


End Class
