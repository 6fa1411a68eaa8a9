' Builds and fills the purchase-order editor's import-related views: the receptions and tracking
' tabs, the documents and import-expense grids, and an approval button inside the existing
' approvals group. The Inicializar methods create the tabs, toolbars and SourceGrid grids and wire
' their events, and the Cargar methods read DataTables from the repositories. Those tables are
' cached in form fields (_dtRecepciones, _dtDocumentos, _dtGastos) and passed to
' CargarGridGenerico. For users with the JEFE_COMPRAS or COMPRAS role, each status column is then
' replaced by a ComboBox cell whose handler maps the grid row back to the cached table row and
' saves the new state. Grid row n matches table row n - 1 throughout, because grid row 0 is the
' header.
Imports MySql.Data.MySqlClient

Partial Public Class frmEditarOrdenCompra
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    '─────────────────────────────────────────────────────────
    '  CAMPOS — documentos / gastos de importación
    '─────────────────────────────────────────────────────────

    ' ── Recepciones / Tracking ───────────────────────────────

    ' Botón de aprobación embebido en la pestaña Aprobaciones existente

    ' Cache de la última consulta de recepciones para poder
    ' abrir el detalle sin reabrir la BD.

    Private Sub InicializarRecepcionesUI()
        ' Creates the receptions tab and appends it after the tabs already in TabControl, so it
        ' shows up as an extra tab in the form's tab strip.
        _tabRecepciones = New TabPage With {
            .Text = "📦 Recepciones",
            .Padding = New Padding(8)
        }
        TabControl.TabPages.Add(_tabRecepciones)

        ' The three buttons share one toolbar from CrearToolbarBase; the separator keeps Refrescar
        ' apart from the two row actions.
        Dim toolbar As System.Windows.Forms.ToolStrip = CrearToolbarBase()
        _btnNuevaRecepcion = New ToolStripButton("➕ &Nueva recepción") With {
            .DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True
        }
        _btnVerRecepcion = New ToolStripButton("🔍 &Ver detalle") With {
            .DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True
        }
        _btnRefrescarRecepciones = New ToolStripButton("⟳ &Refrescar") With {
            .DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True
        }
        AddHandler _btnNuevaRecepcion.Click, AddressOf BtnNuevaRecepcion_Click
        AddHandler _btnVerRecepcion.Click, AddressOf BtnVerRecepcion_Click
        AddHandler _btnRefrescarRecepciones.Click, AddressOf BtnRefrescarRecepciones_Click
        toolbar.Items.AddRange(New ToolStripItem() {
            _btnNuevaRecepcion, _btnVerRecepcion, New ToolStripSeparator(), _btnRefrescarRecepciones
        })

        ' Row selection matters here: the detail and double-click handlers work on whole rows, and
        ' a row is mapped to a _dtRecepciones index.
        _gridRecepciones = New SourceGrid.Grid With {.Dock = DockStyle.Fill}
        SourceGridStyleHelper.AplicarEstiloListado(_gridRecepciones)
        _gridRecepciones.AutoStretchColumnsToFitWidth = False
        _gridRecepciones.SelectionMode = SourceGrid.GridSelectionMode.Row
        _gridRecepciones.EnableSort = True
        _gridRecepciones.BorderStyle = BorderStyle.FixedSingle
        AddHandler _gridRecepciones.MouseDoubleClick, AddressOf GridRecepciones_MouseDoubleClick

        ' The Fill grid is added before the toolbar; WinForms docks the last-added control first,
        ' so the grid only takes the space the toolbar leaves.
        _tabRecepciones.Controls.Add(_gridRecepciones)
        _tabRecepciones.Controls.Add(toolbar)
    End Sub

    ''' <summary>
    ''' Builds the tracking tab with the same layout as receptions: a toolbar for new, edit and
    ''' refresh, and a sortable row-selection grid below it.
    ''' </summary>
    Private Sub InicializarTrackingUI()
        _tabTracking = New TabPage With {
            .Text = "🚢 Tracking",
            .Padding = New Padding(8)
        }
        TabControl.TabPages.Add(_tabTracking)

        Dim toolbar As System.Windows.Forms.ToolStrip = CrearToolbarBase()
        _btnNuevoTracking = New ToolStripButton("➕ &Nuevo evento") With {
            .DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True
        }
        _btnEditarTracking = New ToolStripButton("✏ &Editar evento") With {
            .DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True
        }
        _btnRefrescarTracking = New ToolStripButton("⟳ &Refrescar") With {
            .DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True
        }
        AddHandler _btnNuevoTracking.Click, AddressOf BtnNuevoTracking_Click
        AddHandler _btnEditarTracking.Click, AddressOf BtnEditarTracking_Click
        AddHandler _btnRefrescarTracking.Click, AddressOf BtnRefrescarTracking_Click
        toolbar.Items.AddRange(New ToolStripItem() {
            _btnNuevoTracking, _btnEditarTracking, New ToolStripSeparator(), _btnRefrescarTracking
        })

        _gridTracking = New SourceGrid.Grid With {.Dock = DockStyle.Fill}
        SourceGridStyleHelper.AplicarEstiloListado(_gridTracking)
        _gridTracking.AutoStretchColumnsToFitWidth = False
        _gridTracking.SelectionMode = SourceGrid.GridSelectionMode.Row
        _gridTracking.EnableSort = True
        _gridTracking.BorderStyle = BorderStyle.FixedSingle
        ' A double click goes straight to the edit handler, so it behaves exactly like the Editar
        ' evento button.
        AddHandler _gridTracking.MouseDoubleClick, Sub(s, e) BtnEditarTracking_Click(s, e)

        _tabTracking.Controls.Add(_gridTracking)
        _tabTracking.Controls.Add(toolbar)
        _tabTracking.Visible = False
    End Sub

    ''' <summary>
    ''' Adds the Procesar Aprobación button to the approvals group box, hidden at first. If the
    ''' group box does not exist, the method does nothing and _btnProcesarAprobacion stays Nothing,
    ''' which ActualizarVisibilidadBotonAprobacion then treats as nothing to show.
    ''' </summary>
    Private Sub InicializarAprobacionesUI()
        If GroupBoxAprobaciones Is Nothing Then Return

        ' Se muestra sólo si el usuario actual es aprobador pendiente
        _btnProcesarAprobacion = New Button With {
            .Text = "🔐 Procesar Aprobación",
            .Width = 180, .Height = 28,
            .Dock = DockStyle.Top,
            .Margin = New Padding(4),
            .Visible = False
        }
        ' Docked to the top of the group box, so it sits above the group's other docked controls.
        AddHandler _btnProcesarAprobacion.Click, AddressOf BtnProcesarAprobacion_Click
        GroupBoxAprobaciones.Controls.Add(_btnProcesarAprobacion)

    End Sub

    ' Obtiene el id_aprobacion pendiente del usuario actual sobre esta OC.
    Private Function ObtenerIdAprobacionPendienteUsuario() As Integer
        ' Returns 0, meaning no pending approval, when there is no saved order, no logged-in user,
        ' no matching row, or an exception; callers test only for a value greater than 0.
        If _ordenCompra Is Nothing OrElse _ordenCompra.IdOC <= 0 Then Return 0
        If String.IsNullOrWhiteSpace(BDTools._usuarioLogueado) Then Return 0
        Try
            ' If the user holds several pending levels on the same order, ORDER BY
            ' nivel_aprobacion with LIMIT 1 returns the lowest one. For example, pending levels 2
            ' and 3 give the id of level 2.
            Dim sql As String = "SELECT id_aprobacion FROM tbl_oc_aprobaciones " &
                                " WHERE id_oc = @idOC  " &
                                "  AND estado_aprobacion = 'PENDIENTE'  " &
                                "  AND usuario_aprobador = @usuario " &
                                " ORDER BY nivel_aprobacion LIMIT 1"
            Dim db As New DatabaseHelper
            Dim dt As DataTable = DatabaseHelper.ExecuteQuery(sql, New MySqlParameter() {
                New MySqlParameter("@idOC", _ordenCompra.IdOC),
                New MySqlParameter("@usuario", BDTools._usuarioLogueado)})
            If dt.Rows.Count > 0 Then
                Return Convert.ToInt32(dt.Rows(0)("id_aprobacion"))
            End If
        Catch ex As Exception
            EventLogHelper.LogError("ObtenerIdAprobacionPendienteUsuario", ex, _ordenCompra?.NumeroOC)
        End Try
        Return 0
    End Function

    ' Muestra el botón Procesar solo si el usuario tiene una aprobación
    ' pendiente sobre esta OC.
    Private Sub ActualizarVisibilidadBotonAprobacion()
        ' Exits quietly if InicializarAprobacionesUI has not built the button, so it can be called
        ' in any order without failing. The query runs again on every call, so the button reflects
        ' the database at that moment.
        If _btnProcesarAprobacion Is Nothing Then Return
        _btnProcesarAprobacion.Visible = (ObtenerIdAprobacionPendienteUsuario() > 0)
    End Sub

    ''' <summary>
    ''' Redim(1, 1) shrinks the grid to one row and one column, clearing earlier content before a
    ''' grid is filled again.
    ''' </summary>
    Private Sub ConfigurarGridImportaciones(grid As SourceGrid.Grid)
        grid.Redim(1, 1)
        grid.SelectionMode = SourceGrid.GridSelectionMode.Row
        grid.EnableSort = True
        grid.BorderStyle = BorderStyle.FixedSingle
    End Sub

    '─────────────────────────────────────────────────────────
    '  CARGA Y GUARDADO DE DOCUMENTOS / GASTOS DE IMPORTACIÓN
    '─────────────────────────────────────────────────────────
    Private Sub CargarDocumentosYGastos()
        ' Loads documents and expenses together, one after the other. No Try is used here, so
        ' repository errors reach the caller; AbrirEditorGasto catches them after a save.
        If _ordenCompra Is Nothing OrElse _ordenCompra.IdOC <= 0 Then Return
        Dim dtDocs As DataTable = _docGastoRepo.ObtenerDocumentosOC(_ordenCompra.IdOC)
        Dim dtGastos As DataTable = _docGastoRepo.ObtenerGastosImportacion(_ordenCompra.IdOC)
        CargarGridDocumentos(dtDocs)
        CargarGridGastos(dtGastos)
    End Sub

    Private Sub CargarRecepciones()
        If _ordenCompra Is Nothing OrElse _ordenCompra.IdOC <= 0 Then Return
        Try
            ' The table is cached in _dtRecepciones before the grid is filled. The inline state
            ' combo and the detail view then read ids from this exact table, so its row order must
            ' match the grid's.
            Dim dt As DataTable = _repositorio.ObtenerRecepcionesPorIdOC(_ordenCompra.IdOC)
            _dtRecepciones = dt
            ' Headers and field names are matched by position. The last argument passes column 7,
            ' which is Total Recibido in this list.
            Dim hdr() As String = {"ID", "Número", "Fecha", "Tipo", "Estado", "Almacén", "Usuario", "Total Recibido", "Observaciones"}
            Dim fld() As String = {"id_recepcion", "numero_recepcion", "fecha_recepcion", "tipo_recepcion", "estado_recepcion", "almacen_destino", "usuario_recepcion", "total_recibido", "observaciones"}
            CargarGridGenerico(_gridRecepciones, dt, hdr, fld, {7})
            ' ComboBox inline de estado para cambiar el estado sin
            ' abrir el detalle. Solo los roles de compras lo ven editable.
            If UsuarioPuedeRevisarDocumentos() Then HabilitarEdicionEstadoRecepcionInline()
        Catch ex As Exception
            ' Failures are only logged, and the grid keeps whatever it showed before.
            EventLogHelper.LogError("Error al cargar recepciones", ex, _ordenCompra?.NumeroOC)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces each reception's state cell with a read-only drop-down of the five fixed states.
    ''' Table row r goes into grid row r + 1, for example table row 0 into grid row 1, under the
    ''' header. With no cached rows there is nothing to replace.
    ''' </summary>
    Private Sub HabilitarEdicionEstadoRecepcionInline()
        If _dtRecepciones Is Nothing OrElse _dtRecepciones.Rows.Count = 0 Then Return
        Dim estados() As String = {"BORRADOR", "REGISTRADA", "VERIFICADA", "CONTABILIZADA", "RECHAZADA"}
        For r As Integer = 0 To _dtRecepciones.Rows.Count - 1
            Dim gridRow As Integer = r + 1
            Dim valorEstado As String = _dtRecepciones.Rows(r)("estado_recepcion").ToString()
            ' The cell starts with the stored state, and its background comes from
            ' ColorEstadoRecepcion, so the color shows the state before anything is edited.
            Dim cdtEstado = New SourceGrid.Cells.Cell(valorEstado, GetType(String))
            Dim cboEstado = New SourceGrid.Cells.Editors.ComboBox(GetType(String), estados, True)
            ' DropDownList stops free typing, so combo.Text can only be one of the listed states.
            CType(cboEstado.Control, ComboBox).DropDownStyle = ComboBoxStyle.DropDownList
            cdtEstado.Editor = cboEstado
            Dim viewEstado = New SourceGrid.Cells.Views.Cell() With {
                .Font = New Font("Segoe UI", 9.0!, FontStyle.Bold),
                .Border = New DevAge.Drawing.RectangleBorder(
                    New DevAge.Drawing.BorderLine(Color.FromArgb(230, 230, 230))),
                .BackColor = ColorEstadoRecepcion(valorEstado)
            }
            cdtEstado.View = viewEstado

            ' Capturas locales para el lambda
            Dim capturedRowIndex As Integer = r

            ' The handler reads the id from _dtRecepciones when the selection changes, not when it
            ' is wired, using the row index captured for this iteration. Each combo therefore
            ' updates only its own reception.
            AddHandler CType(cboEstado.Control, ComboBox).SelectedIndexChanged,
                Sub(s As Object, e As EventArgs)
                    Dim combo As ComboBox = CType(s, ComboBox)
                    Dim nuevo As String = combo.Text
                    Dim idRecep As Integer = Convert.ToInt32(_dtRecepciones.Rows(capturedRowIndex)("id_recepcion"))
                    CambiarEstadoRecepcion(idRecep, nuevo, cdtEstado, viewEstado)
                End Sub
            _gridRecepciones(gridRow, COL_REC_ESTADO) = cdtEstado
        Next
    End Sub

    ''' <summary>
    ''' Validates and saves one reception's state change, then updates the cell. The old state is
    ''' taken from cell.Value, which still holds the last saved state. If OCEstadosHelper rejects
    ''' the pair, a warning is shown and nothing is written. The cell value and color change only
    ''' after the UPDATE returns, so a database error leaves the cell showing the old state, and the
    ''' error text is shown in the main status label.
    ''' </summary>
    Private Sub CambiarEstadoRecepcion(idRecepcion As Integer, nuevoEstado As String,
                                       cell As SourceGrid.Cells.Cell,
                                       view As SourceGrid.Cells.Views.Cell)
        Try
            Dim estadoActual As String = If(cell.Value, "").ToString()
            If Not OCEstadosHelper.PuedeTransicionarRecepcion(estadoActual, nuevoEstado) Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                    OCEstadosHelper.MensajeTransicionInvalida(estadoActual, nuevoEstado),
                    MessageBoxEffects.MessageType.Warning)
                Return
            End If
            ' Single quotes in the state are doubled inside the SQL literal, so a value like A'B
            ' would be written as 'A''B'; the id is an Integer and is inserted as digits.
            BDTools.UpdateRegistrosS(
                $"UPDATE tbl_oc_recepciones SET estado_recepcion = '{nuevoEstado.Replace("'", "''")}' " &
                $"WHERE id_recepcion = {idRecepcion}")
            cell.Value = nuevoEstado
            view.BackColor = ColorEstadoRecepcion(nuevoEstado)
            ' VERIFICADA gets its own status message; every other state shows the generic
            ' "actualizado a" text with the state name.
            Dim mensaje As String = If(nuevoEstado = "VERIFICADA",
                "Recepción verificada — ingreso al almacén disparado con landed cost.",
                $"Estado de recepción actualizado a {nuevoEstado}.")
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, mensaje,
                MessageBoxEffects.MessageType.Hability)
        Catch ex As Exception
            EventLogHelper.LogError("CambiarEstadoRecepcion", ex, $"id={idRecepcion} estado={nuevoEstado}")
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                $"No se pudo cambiar estado: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' Upper-cases the state before matching, so "verificada" and "VERIFICADA" get the same color.
    ''' BORRADOR, PENDIENTE and any unknown value fall to the white default.
    ''' </summary>
    Private Function ColorEstadoRecepcion(estado As String) As Color
        Select Case estado.ToUpperInvariant()
            Case "CONTABILIZADA" : Return Color.FromArgb(200, 235, 200)
            Case "VERIFICADA" : Return Color.FromArgb(220, 235, 255)
            Case "REGISTRADA" : Return Color.FromArgb(245, 245, 220)
            Case "RECHAZADA" : Return Color.FromArgb(255, 220, 220)
            Case Else : Return Color.White
        End Select
    End Function

    ''' <summary>
    ''' Unlike receptions, the tracking table is not cached in a field, and there is no inline state
    ''' editor; the empty last argument passes no column positions.
    ''' </summary>
    Private Sub CargarTracking()
        If _ordenCompra Is Nothing OrElse _ordenCompra.IdOC <= 0 Then Return
        Try
            Dim repoTracking As New TrackingImportacionRepository()
            Dim dt As DataTable = repoTracking.ObtenerTrackingPorIdOC(_ordenCompra.IdOC)
            Dim hdr() As String = {"ID", "Evento", "Fecha Evento", "Fecha Estimada", "Fecha Real",
                                    "Ubicación", "Estado", "Doc. Referencia", "Usuario", "Observaciones"}
            Dim fld() As String = {"id_tracking", "evento", "fecha_evento", "fecha_estimada", "fecha_real",
                                    "ubicacion", "estado_evento", "documento_referencia", "usuario_registro", "observaciones"}
            CargarGridGenerico(_gridTracking, dt, hdr, fld, {})
        Catch ex As Exception
            EventLogHelper.LogError("Error al cargar tracking", ex, _ordenCompra?.NumeroOC)
        End Try
    End Sub

    ''' <summary>
    ''' Caches the documents table before filling the grid, because the double-click, selection and
    ''' inline-state code all index _dtDocumentos by grid row minus one.
    ''' </summary>
    Private Sub CargarGridDocumentos(dt As DataTable)
        _dtDocumentos = dt
        Dim hdr() As String = {"Tipo", "Número", "Fecha", "Recepción", "Adjunto", "Estado", "Usuario"}
        Dim fld() As String = {"tipo_documento", "numero_documento", "fecha_documento", "fecha_recepcion",
                                "adjunto_online", "estado_documento", "usuario_carga"}
        ' The last argument lists the two date columns, Fecha and Recepción, by their constants.
        CargarGridGenerico(_gridDocumentos, dt, hdr, fld, {COL_FECHA, COL_RECEPCION})
        ' ComboBox inline para cambiar el estado del documento sin abrir el
        ' diálogo de edición. Sólo está disponible para roles de compras.
        If UsuarioPuedeRevisarDocumentos() Then HabilitarEdicionEstadoInline()
    End Sub

    ''' <summary>
    ''' One role check gates the inline state editors of receptions, documents and expenses. Any
    ''' exception from the security helper counts as no permission, so the grids stay read-only.
    ''' </summary>
    Private Function UsuarioPuedeRevisarDocumentos() As Boolean
        Try
            Return MenuSecurityHelper.UsuarioActualTieneRol("JEFE_COMPRAS", "COMPRAS")
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as the reception combos, using the document states. Here the handler calls
    ''' CambiarEstadoDocumentoInline with the document id taken from the captured table row.
    ''' </summary>
    Private Sub HabilitarEdicionEstadoInline()
        If _dtDocumentos Is Nothing OrElse _dtDocumentos.Rows.Count = 0 Then Return
        Dim estados() As String = {"PENDIENTE", "RECIBIDO", "REVISADO", "APROBADO", "RECHAZADO"}
        For r As Integer = 0 To _dtDocumentos.Rows.Count - 1
            Dim gridRow As Integer = r + 1
            Dim valorEstado As String = _dtDocumentos.Rows(r)("estado_documento").ToString()
            Dim cdtEstado = New SourceGrid.Cells.Cell(valorEstado, GetType(String))
            Dim cboEstado = New SourceGrid.Cells.Editors.ComboBox(GetType(String), estados, True)
            CType(cboEstado.Control, ComboBox).DropDownStyle = ComboBoxStyle.DropDownList
            cdtEstado.Editor = cboEstado
            Dim viewEstado = New SourceGrid.Cells.Views.Cell() With {
                .Font = New Font("Segoe UI", 9.0!, FontStyle.Bold),
                .Border = New DevAge.Drawing.RectangleBorder(
                    New DevAge.Drawing.BorderLine(Color.FromArgb(230, 230, 230))),
                .BackColor = ColorEstadoDocumento(valorEstado)
            }
            cdtEstado.View = viewEstado

            Dim capturedRowIndex As Integer = r

            AddHandler CType(cboEstado.Control, ComboBox).SelectedIndexChanged,
                Sub(s As Object, e As EventArgs)
                    Dim combo As ComboBox = CType(s, ComboBox)
                    Dim nuevo As String = combo.Text
                    ' The id is taken from id_documento, which is not among the displayed fields,
                    ' so the cached table has to keep that column.
                    Dim idDoc As Integer = Convert.ToInt32(_dtDocumentos.Rows(capturedRowIndex)("id_documento"))
                    CambiarEstadoDocumentoInline(idDoc, nuevo, cdtEstado, viewEstado)
                End Sub
            _gridDocumentos(gridRow, COL_ESTADO_DOC) = cdtEstado
        Next
    End Sub

    ''' <summary>
    ''' Upper-cases the state, so matching ignores case; PENDIENTE and unknown states stay white.
    ''' </summary>
    Private Function ColorEstadoDocumento(estado As String) As Color
        Select Case estado.ToUpperInvariant()
            Case "APROBADO" : Return Color.FromArgb(220, 245, 220)
            Case "RECHAZADO" : Return Color.FromArgb(255, 220, 220)
            Case "REVISADO" : Return Color.FromArgb(220, 235, 255)
            Case "RECIBIDO" : Return Color.FromArgb(245, 245, 220)
            Case Else : Return Color.White
        End Select
    End Function

    ''' <summary>
    ''' Turns the grid selection into a _dtDocumentos row index, or returns -1. The first row of the
    ''' selection region wins; without a region, the active cell's row is used. Header row 0 and
    ''' rows past the table give -1. For example, grid row 3 gives index 2, but only if the table
    ''' has at least three rows.
    ''' </summary>
    Private Function ObtenerFilaSeleccionadaDocumento() As Integer
        If _dtDocumentos Is Nothing OrElse _gridDocumentos.Selection Is Nothing Then Return -1
        Dim sel = _gridDocumentos.Selection.GetSelectionRegion()
        Dim rows = sel.GetRowsIndex()
        Dim gridRow As Integer = -1
        If rows IsNot Nothing AndAlso rows.Length > 0 Then
            gridRow = rows(0)
        ElseIf _gridDocumentos.Selection.ActivePosition.Row > 0 Then
            gridRow = _gridDocumentos.Selection.ActivePosition.Row
        End If
        If gridRow <= 0 Then Return -1
        Dim idx As Integer = gridRow - 1
        If idx >= _dtDocumentos.Rows.Count Then Return -1
        Return idx
    End Function

    ''' <summary>
    ''' Only the left button counts, and the header row or any point outside a cell is ignored. The
    ''' row index is checked against the cached table before use.
    ''' </summary>
    Private Sub GridDocumentos_MouseDoubleClick(sender As Object, e As MouseEventArgs)
        Try
            If e.Button <> MouseButtons.Left Then Return
            Dim pos As SourceGrid.Position = _gridDocumentos.PositionAtPoint(e.Location)
            If pos.IsEmpty() OrElse pos.Row <= 0 Then Return
            Dim rowIdx As Integer = pos.Row - 1
            If _dtDocumentos Is Nothing OrElse rowIdx >= _dtDocumentos.Rows.Count Then Return
            ' Columna Estado (5) tiene ComboBox inline propio, no necesita
            ' su propio handler de doble clic.
            Select Case pos.Column
                ' Clicks on any column from Tipo to Recepción open the document editor, and the
                ' Adjunto column opens the file. Other columns fall through with no action.
                Case COL_TIPO To COL_RECEPCION : AbrirEditorDocumento(rowIdx)
                Case COL_ADJUNTO : AbrirAdjuntoDocumento(rowIdx)
            End Select
        Catch ex As Exception
            EventLogHelper.LogError("GridDocumentos_MouseDoubleClick", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens a document's stored file. It goes on only when adjunto_online is exactly "Sí"; any
    ''' other text, including "si" without the accent, shows the warning.
    ''' </summary>
    Private Sub AbrirAdjuntoDocumento(rowIndex As Integer)
        Try
            Dim idDoc As Integer = Convert.ToInt32(_dtDocumentos.Rows(rowIndex)("id_documento"))
            Dim nombreArchivo As String = _dtDocumentos.Rows(rowIndex)("nombre_archivo").ToString()
            Dim adjuntoMarca As String = _dtDocumentos.Rows(rowIndex)("adjunto_online").ToString()
            If adjuntoMarca <> "Sí" Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                    "Este documento no tiene un adjunto persistido en línea. " &
                    "Solo se guardó la ruta local cuando se cargó.",
                    MessageBoxEffects.MessageType.Warning)
                Return
            End If
            ' The file bytes are read from the database by document id. A null or empty result is
            ' reported and the method stops before writing anything to disk.
            Dim archivoBytes() As Byte = _docGastoRepo.LeerArchivoDeBD(idDoc)
            If archivoBytes Is Nothing OrElse archivoBytes.Length = 0 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                    "No se pudo recuperar el archivo de la base de datos.",
                    MessageBoxEffects.MessageType.ErrorType)
                Return
            End If
            ' GetFileName drops any folder from the stored name, so for id 42 and
            ' "C:\docs\factura.pdf" the file becomes oc_doc_42_factura.pdf under
            ' Declaraciones.Ruta. WriteAllBytes replaces a file of the same name left by an
            ' earlier open.
            Dim rutaTemp As String = IO.Path.Combine(Declaraciones.Ruta, $"oc_doc_{idDoc}_{IO.Path.GetFileName(nombreArchivo)}")
            IO.File.WriteAllBytes(rutaTemp, archivoBytes)
            ' PDFs open in the form's own viewer inside this DockPanel; other extensions are
            ' handed to the shell, which opens them with the program Windows has for that
            ' extension.
            If IO.Path.GetExtension(rutaTemp).ToLowerInvariant() = ".pdf" Then
                FormReportPDFViewer.MostrarPDF(rutaTemp, $"Documento OC — {nombreArchivo}", MyBase.DockPanel)
            Else
                Process.Start(New ProcessStartInfo(rutaTemp) With {.UseShellExecute = True})
            End If
        Catch ex As Exception
            EventLogHelper.LogError("GridDocumentos_MouseDoubleClick", ex)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                $"No se pudo abrir el documento: {ex.Message}",
                MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' Caches _dtGastos before filling the grid; the last argument lists columns 2, 4 and 5, which
    ''' are Monto, Tipo Cambio and Monto Local.
    ''' </summary>
    Private Sub CargarGridGastos(dt As DataTable)
        _dtGastos = dt
        Dim hdr() As String = {"Concepto", "Tipo", "Monto", "Moneda", "Tipo Cambio", "Monto Local", "Fecha", "Estado"}
        Dim fld() As String = {"concepto", "tipo_gasto", "monto", "moneda", "tipo_cambio", "monto_mxn",
                                "fecha_gasto", "estado_gasto"}
        CargarGridGenerico(_gridGastos, dt, hdr, fld, {2, 4, 5})
        ' ComboBox inline para cambiar el estado del gasto sin abrir el diálogo.
        If UsuarioPuedeRevisarDocumentos() Then HabilitarEdicionEstadoGastoInline()
    End Sub

    ''' <summary>
    ''' Builds the expense state drop-downs the same way as for documents, with three states, and
    ''' sends changes to CambiarEstadoGastoInline with the id from the captured table row.
    ''' </summary>
    Private Sub HabilitarEdicionEstadoGastoInline()
        If _dtGastos Is Nothing OrElse _dtGastos.Rows.Count = 0 Then Return
        Dim estados() As String = {"PENDIENTE", "PAGADO", "CANCELADO"}
        For r As Integer = 0 To _dtGastos.Rows.Count - 1
            Dim gridRow As Integer = r + 1
            Dim valorEstado As String = _dtGastos.Rows(r)("estado_gasto").ToString()
            Dim cdtEstado = New SourceGrid.Cells.Cell(valorEstado, GetType(String))
            Dim cboEstado = New SourceGrid.Cells.Editors.ComboBox(GetType(String), estados, True)
            CType(cboEstado.Control, ComboBox).DropDownStyle = ComboBoxStyle.DropDownList
            cdtEstado.Editor = cboEstado
            Dim viewEstado = New SourceGrid.Cells.Views.Cell() With {
                .Font = New Font("Segoe UI", 9.0!, FontStyle.Bold),
                .Border = New DevAge.Drawing.RectangleBorder(
                    New DevAge.Drawing.BorderLine(Color.FromArgb(230, 230, 230))),
                .BackColor = ColorEstadoGasto(valorEstado)
            }
            cdtEstado.View = viewEstado

            Dim capturedRowIndex As Integer = r

            AddHandler CType(cboEstado.Control, ComboBox).SelectedIndexChanged,
                Sub(s As Object, e As EventArgs)
                    Dim combo As ComboBox = CType(s, ComboBox)
                    Dim nuevo As String = combo.Text
                    Dim idGasto As Integer = Convert.ToInt32(_dtGastos.Rows(capturedRowIndex)("id_gasto"))
                    CambiarEstadoGastoInline(idGasto, nuevo, cdtEstado, viewEstado)
                End Sub
            _gridGastos(gridRow, COL_GASTO_ESTADO) = cdtEstado
        Next
    End Sub

    ''' <summary>
    ''' PAGADO and CANCELADO get their own colors; PENDIENTE and any other value stay white. Case is
    ''' ignored.
    ''' </summary>
    Private Function ColorEstadoGasto(estado As String) As Color
        Select Case estado.ToUpperInvariant()
            Case "PAGADO" : Return Color.FromArgb(220, 245, 220)
            Case "CANCELADO" : Return Color.FromArgb(255, 220, 220)
            Case Else : Return Color.White
        End Select
    End Function

    ''' <summary>
    ''' Same selection-to-index mapping as ObtenerFilaSeleccionadaDocumento, applied to the expenses
    ''' grid and _dtGastos.
    ''' </summary>
    Private Function ObtenerFilaSeleccionadaGasto() As Integer
        If _dtGastos Is Nothing OrElse _gridGastos.Selection Is Nothing Then Return -1
        Dim rows = _gridGastos.Selection.GetSelectionRegion().GetRowsIndex()
        Dim gridRow As Integer = -1
        If rows IsNot Nothing AndAlso rows.Length > 0 Then
            gridRow = rows(0)
        ElseIf _gridGastos.Selection.ActivePosition.Row > 0 Then
            gridRow = _gridGastos.Selection.ActivePosition.Row
        End If
        If gridRow <= 0 Then Return -1
        Dim idx As Integer = gridRow - 1
        If idx >= _dtGastos.Rows.Count Then Return -1
        Return idx
    End Function

    ''' <summary>
    ''' The row is checked against _dtGastos before use, so a click below the loaded rows or on the
    ''' header does nothing.
    ''' </summary>
    Private Sub GridGastos_MouseDoubleClick(sender As Object, e As MouseEventArgs)
        Try
            If e.Button <> MouseButtons.Left Then Return
            Dim pos As SourceGrid.Position = _gridGastos.PositionAtPoint(e.Location)
            If pos.IsEmpty() OrElse pos.Row <= 0 Then Return
            Dim rowIdx As Integer = pos.Row - 1
            If _dtGastos Is Nothing OrElse rowIdx >= _dtGastos.Rows.Count Then Return
            ' Columna 7 (Estado) abre ComboBox inline propio; el resto del row
            ' se edita vía diálogo desde doble clic.
            If pos.Column <> COL_GASTO_ESTADO Then AbrirEditorGasto(rowIdx)
        Catch ex As Exception
            EventLogHelper.LogError("GridGastos_MouseDoubleClick", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the expense dialog on the selected row's id and lets the dialog load its own data.
    ''' Cancel leaves everything as it was. On OK, every dialog field is written back in one update,
    ''' and then both grids are reloaded, which rebuilds _dtGastos so the row indices match the new
    ''' data. The Using block disposes the dialog on every path, including the early Return.
    ''' </summary>
    Private Sub AbrirEditorGasto(rowIndex As Integer)
        Try
            Dim idGasto As Integer = Convert.ToInt32(_dtGastos.Rows(rowIndex)("id_gasto"))
            Using dlg As New frmAgregarGastoImportacion()
                dlg.IdGastoEditar = idGasto
                dlg.CargarDatosParaEdicion()
                If dlg.ShowDialog(Me) <> System.Windows.Forms.DialogResult.OK Then Return
                _docGastoRepo.ActualizarGastoImportacion(idGasto, dlg.Concepto, dlg.TipoGasto,
                    dlg.Monto, dlg.Moneda, dlg.TipoCambio, dlg.MontoLocal,
                    dlg.FechaGasto, dlg.ProveedorGasto, dlg.NumeroFacturaGasto,
                    dlg.EstadoGasto, dlg.Observaciones)
                ' Reloading also re-runs the inline state setup, so the new rows get fresh combos
                ' that point at the reloaded table.
                CargarDocumentosYGastos()
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("AbrirEditorGasto", ex)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                $"No se pudo editar el gasto: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' Toolbar path to the same editor as the double click; it uses the current selection instead
    ''' of the clicked cell, and warns when no data row is selected.
    ''' </summary>
    Private Sub BtnEditarGasto_Click(sender As Object, e As EventArgs)
        Dim fila As Integer = ObtenerFilaSeleccionadaGasto()
        If fila < 0 Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Seleccione un gasto en la grilla antes de editar.", MessageBoxEffects.MessageType.Warning)
            Return
        End If
        AbrirEditorGasto(fila)
    End Sub

End Class
