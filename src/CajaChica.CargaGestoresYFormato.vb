Imports System.ComponentModel

Imports System.Drawing.Printing
Imports Microsoft.Web.WebView2.WinForms
Imports Microsoft.VisualBasic.ApplicationServices

Imports WeifenLuo.WinFormsUI.Docking
Imports System.Data.SqlClient
Imports Microsoft.Web.WebView2.Core

Imports MaterialSkin

Partial Public Class CajaChica
    Inherits DockContent
    ' Fuentes pre-cargadas

    ' === CONSTANTES GLOBALES DE COLUMNAS ===

    ' ===================== USUARIOS/GESTORES HELPERS (AHORA DINAMICOS) =====================

    Private Sub AsignarGestorVisible(valorPersistido As String)

        ' Empty input clears both the text and the Tag, so nothing stale is saved.
        If String.IsNullOrEmpty(valorPersistido) Then
            TxtUsuario.Text = ""
            TxtUsuario.Tag = Nothing
            Return
        End If

        ' ====================================================
        ' Construimos la query en pasos
        ' ====================================================

        Dim safeValue As String = valorPersistido.Replace("\", "\\").Replace("'", "''")
        ' The query ranks candidates and LIMIT 1 keeps only the best one: an exact id match comes
        ' first (0), then an exact name match ignoring case (1), then any name that starts with
        ' the value (2). A partial value such as "JU" can therefore resolve to the first gestor
        ' whose name starts with JU. Backslashes and apostrophes are doubled before the value is
        ' placed inside the quoted literals.
        Dim SQL_FINAL As String = "SELECT id, Nombres " &
                              "FROM tbl_gestores " &
                              "WHERE id = '" & safeValue & "' " &
                              "   OR UPPER(Nombres) = UPPER('" & safeValue & "') " &
                              "   OR UPPER(Nombres) LIKE UPPER('" & safeValue & "%') " &
                              "ORDER BY CASE " &
                              "   WHEN id = '" & safeValue & "' THEN 0 " &
                              "   WHEN UPPER(Nombres) = UPPER('" & safeValue & "') THEN 1 " &
                              "   ELSE 2 END " &
                              "LIMIT 1"
        Try
            Dim ds As DataSet = BDTools.CargaDS(SQL_FINAL)
            ' With LIMIT 1, a result has 0 or 1 rows. Zero rows falls through to showing the raw
            ' value.
            If ds IsNot Nothing AndAlso ds.Tables(0).Rows.Count = 1 Then
                Dim row = ds.Tables(0).Rows(0)
                TxtUsuario.Text = row("Nombres").ToString()
                TxtUsuario.Tag = row("id").ToString()
                Return
            End If
        Catch ex As Exception
            EventLogHelper.LogError("AsignarGestorVisible", ex, valorPersistido)
        End Try

        ' --------------------------------------------------------------
        ' Fallback seguro: mostrar lo que haya en la columna gestor
        ' --------------------------------------------------------------
        TxtUsuario.Text = valorPersistido
        ' The Tag is cleared so that ObtenerGestorParaGuardar cannot reuse an id from a previous
        ' match. The visible text is then saved as typed, unless it resolves at save time.
        TxtUsuario.Tag = Nothing

    End Sub

    ''' <summary>
    ''' Resolution order: a non-blank Tag, then an exact id or name match in tbl_gestores, then the
    ''' visible text itself. Blank text returns "". Unlike AsignarGestorVisible, this lookup has no
    ''' prefix match.
    ''' </summary>
    Private Function ObtenerGestorParaGuardar() As String
        ' 1) Si hay código en Tag (autocompletado automáticamente), usarlo
        If TxtUsuario.Tag IsNot Nothing Then
            ' A Tag that is only whitespace falls through to resolution by the visible text.
            Dim codigo As String = TxtUsuario.Tag.ToString().Trim()
            If Not String.IsNullOrEmpty(codigo) Then Return codigo
        End If

        ' 2) Si no hay Tag, intentar resolver el texto visible por nombre
        Dim texto As String = TxtUsuario.Text.Trim()
        If String.IsNullOrEmpty(texto) Then Return ""

        ' 3) Fallback: resolver por nombre exacto por si escribieron manual
        Try
            Dim ds As DataSet = BDTools.CargaDS("SELECT id FROM tbl_gestores " &
                                            "WHERE id = '" & texto.Replace("\", "\\").Replace("'", "''") & "' " &
                                            "   OR Nombres = '" & texto.Replace("\", "\\").Replace("'", "''") & "' LIMIT 1")
            If ds IsNot Nothing AndAlso ds.Tables(0).Rows.Count = 1 Then
                Return ds.Tables(0).Rows(0)("id").ToString()
            End If
        Catch
            ' ignorar; abajo guardamos el texto como último recurso
        End Try

        ' 4) Último recurso: guardar lo que está visible (por compatibilidad)
        Return texto
    End Function
    Private Sub CargarGestores()
        Try
            ' Verificar que TxtUsuario no sea Nothing
            If TxtUsuario Is Nothing Then
                Return
            End If

            ' CONFIGURACIÓN NUEVA (Optimizada con Cache/Virtual)
            TxtUsuario.AutoCompleteMode = AutoCompleteMode.None
            TxtUsuario.AutoCompleteSource = AutoCompleteSource.None
            If TxtUsuario.AutoCompleteCustomSource IsNot Nothing Then
                TxtUsuario.AutoCompleteCustomSource.Clear()
            End If

            ' Usar la Tabla Real tbl_gestores (Nothing activa modo DB; solo gestores activos)
            AutoCompleteModule.ConfigurarAutoComplete(TxtUsuario, Nothing, "tbl_gestores", "Nombres", {"id", "Nombres"}, Nothing, Nothing, "Estado=1", 1, False, True)

            ' Suscribirse al evento (si no se ha suscrito ya)
            RemoveHandler AutoCompleteModule.ItemSeleccionado, AddressOf AutoComplete_ItemSeleccionado
            AddHandler AutoCompleteModule.ItemSeleccionado, AddressOf AutoComplete_ItemSeleccionado

            ' Configurar comportamiento al salir para gestores:
            ' Solo validamos, no buscamos nuevos
            RemoveHandler TxtUsuario.Leave, AddressOf TxtUsuario_Leave
            AddHandler TxtUsuario.Leave, AddressOf TxtUsuario_Leave

        Catch ex As Exception
            EventLogHelper.LogError("CargarGestores", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' This only runs when no id is in the Tag. A prefix match in AsignarGestorVisible can replace
    ''' the typed text with a full name and set the Tag.
    ''' </summary>
    Private Sub TxtUsuario_Leave(sender As Object, e As EventArgs)
        ' Si ya resolvió con código, no hay nada que validar
        If TxtUsuario.Tag IsNot Nothing AndAlso Not String.IsNullOrEmpty(TxtUsuario.Tag.ToString()) Then Return

        Dim texto As String = TxtUsuario.Text.Trim()
        If String.IsNullOrEmpty(texto) Then Return

        ' Llamamos a la lógica de resolución visible
        ' Esto intentará buscar coincidencia exacta por nombre o mostrar texto
        AsignarGestorVisible(texto)
    End Sub

    Private Sub AutoComplete_ItemSeleccionado(sender As TextBox, e As AutoCompleteModule.AutoCompleteEventArgs)
        ' The module event can fire for any textbox it manages, so only a selection made in
        ' TxtUsuario moves the focus.
        If sender Is TxtUsuario Then
            ' HEMOS SELECCIONADO UN USUARIO -> SALTO INMEDIATO AL GRID (FECHA)
            Try
                ' Movemos el foco inmediatamente
                Me.SelectNextControl(TxtUsuario, True, True, True, True)
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Loads the header and receipt lines of record Id. While loading, _isLoadingData is True and
    ''' cell validation is off. RowsAdded and RowsRemoved are detached until the Finally block. The
    ''' early Return for a missing record still runs the Finally block, so handlers are reattached
    ''' and totals are recalculated on the cleared grid.
    ''' </summary>
    Public Sub Cargar(ByVal Id As Integer)
        ' Activar modo carga para ignorar validaciones de fila vacia
        _isLoadingData = True
        _cellValidatingActive = False ' Apagar validaciones visuales durante carga inicial
        Try
            ' 1. Configurar Grid (Solo una vez)
            If Not GridConfigurado() Then
                ConfigurarDataGridViewCompleto()
            End If

            MGrid.SuspendLayout() ' Suspender diseño para optimizar carga (evita parpadeos y recálculos)
            RemoveHandler MGrid.RowsAdded, AddressOf MGrid_RowsAdded
            RemoveHandler MGrid.RowsRemoved, AddressOf MGrid_RowsRemoved
            ' The rows are cleared while RowsRemoved is detached, so removing the previous
            ' record's rows fires no handler.
            MGrid.Rows.Clear()

            ' Mostrar ID en etiqueta de número
            LblNumero.Text = Id.ToString()

            ' ===================== CARGAR CABECERA =====================
            Dim ds As New DataSet
            ds = BDTools.CargaDS("SELECT Fecha, Gestor, Motivo, MontoEntregado, MontoGastado, SaldoaDevolver, estado, " & "id_moneda, fecha_limite, monto_limite FROM tbl_cajachicah WHERE id=" & Id)

            ' Validar que se haya encontrado
            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count = 1 Then
                Dim dr As DataRow = ds.Tables(0).Rows(0)

                ' Cargar fecha
                If Not IsDBNull(dr("Fecha")) Then
                    TxtDesde.Value = Convert.ToDateTime(dr("Fecha"))
                End If

                ' Cargar gestor
                If Not IsDBNull(dr("Gestor")) Then
                    ' 1) Limpiar espacios en blanco (Trim) por si la BD trajo espacios extras.
                    ' 2) Pasamos el valor crudo (ID o Nombre) al método inteligente.
                    ' La función AsignarGestorVisible se encarga de validar si existe y poner el Tag o el texto plano.
                    Dim valorGestor As String = dr("Gestor").ToString().Trim()

                    AsignarGestorVisible(valorGestor)
                End If

                ' Cargar motivo
                If Not IsDBNull(dr("Motivo")) Then
                    TxtComent.Text = dr("Motivo").ToString()
                End If

                ' Cargar monto entregado
                If Not IsDBNull(dr("MontoEntregado")) Then
                    Dim montoEntregado As Decimal = Convert.ToDecimal(dr("MontoEntregado"))
                    ' Example: 1500 shows as "1,500.00", using the current culture's separators.
                    TxtEntregado.Text = Format(montoEntregado, "##,##0.00")
                End If

                ' Cargar monto gastado
                If Not IsDBNull(dr("MontoGastado")) Then
                    Dim montoGastado As Decimal = Convert.ToDecimal(dr("MontoGastado"))
                    LblGasto.Text = Format(montoGastado, "##,##0.00")
                End If

                ' Cargar saldo a devolver
                If Not IsDBNull(dr("SaldoaDevolver")) Then
                    Dim saldoDevolver As Decimal = Convert.ToDecimal(dr("SaldoaDevolver"))
                    LblDevolver.Text = Format(saldoDevolver, "##,##0.00")
                End If

                ' Cargar el estado
                If Not IsDBNull(dr("estado")) Then
                    Dim estado As Integer = Convert.ToInt32(dr("estado"))
                    ' The state is kept so that it can be reapplied after the form is shown.
                    _estadoCargado = estado ' Guardar para aplicarlo después de Shown
                    SeleccionarEstado(estado)
                End If

                ' Cargar fecha_limite
                If Not IsDBNull(dr("fecha_limite")) AndAlso Not String.IsNullOrEmpty(dr("fecha_limite").ToString()) Then
                    dtpFechaLimite.Checked = True
                    dtpFechaLimite.Value = Convert.ToDateTime(dr("fecha_limite"))
                Else
                    dtpFechaLimite.Checked = False
                End If

                ' Cargar monto_limite
                If Not IsDBNull(dr("monto_limite")) Then
                    txtMontoLimite.Text = Format(Convert.ToDecimal(dr("monto_limite")), "##,##0.00")
                Else
                    txtMontoLimite.Text = "0.00"
                End If

                ' Aplicar bloqueo de campos según estado (LIQUIDADO)
                AplicarBloqueoEstado()

                ' Cargar moneda
                If Not IsDBNull(dr("id_moneda")) Then
                    Dim idMoneda As Integer = Convert.ToInt32(dr("id_moneda"))
                    If dtmoneda.Items.Count > 0 Then
                        Try
                            ' Assigning SelectedValue can throw. The fallback selects the item
                            ' whose display text equals the id as text.
                            dtmoneda.SelectedValue = idMoneda
                        Catch ex As Exception
                            ' Alternativa para seleccionar por texto si el valor es el ID
                            For i = 0 To dtmoneda.Items.Count - 1
                                If dtmoneda.GetItemText(dtmoneda.Items(i)) = idMoneda.ToString Then
                                    dtmoneda.SelectedIndex = i
                                    Exit For
                                End If
                            Next
                        End Try
                    End If
                End If

                ' Print and export are enabled only when the header row was found.
                btnimprimir.Enabled = True
                btnPrint.Enabled = True
                btnExcel.Enabled = True
            Else
                MessageBox.Show("No se encontró el registro con ID: " & Id, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                btnimprimir.Enabled = False
                btnPrint.Enabled = False
                btnExcel.Enabled = False
                ' The DataSet is disposed here because the Return skips the dispose that follows.
                If ds IsNot Nothing Then ds.Dispose()
                Return ' Salir tempranamente
            End If

            If ds IsNot Nothing Then ds.Dispose()

            ' Cargar tipos de documento (Síncrono en Cargar para asegurar popup correcto)
            CargarTiposDocumentoSincrono(Id)

            ' ===================== CARGAR DETALLE (FILAS) =====================
            Dim dsRow As New DataSet
            ' Document states from a previously loaded record must not linger. The dictionary is
            ' keyed by the trimmed document number, so a later row with the same number overwrites
            ' the earlier state.
            _estadoSunat.Clear() ' Limpiar caché al cargar
            dsRow = BDTools.CargaDS("SELECT seq, tipdoc, documento, id_proveedor, proveedor, descripcion, monto, ceco, fecha_operacion, referencia, id_compra, estado_sunat " &
                                "FROM tbl_cajachicad WHERE id=" & Id & " ORDER BY seq")

            Dim rowsLoaded As Integer = 0
            If dsRow IsNot Nothing AndAlso dsRow.Tables.Count > 0 AndAlso dsRow.Tables(0).Rows.Count > 0 Then
                For Each drRow As DataRow In dsRow.Tables(0).Rows
                    Dim tieneTipo = Not IsDBNull(drRow("tipdoc"))
                    Dim tieneDoc = Not IsDBNull(drRow("documento"))
                    Dim tieneProv = Not IsDBNull(drRow("proveedor"))
                    Dim tieneMonto = False
                    Dim tieneDesc = Not IsDBNull(drRow("descripcion"))

                    If Not IsDBNull(drRow("monto")) Then
                        Dim montoTest As Decimal
                        If Decimal.TryParse(drRow("monto").ToString(), montoTest) AndAlso montoTest > 0 Then
                            tieneMonto = True
                        End If
                    End If

                    If tieneMonto AndAlso (Not tieneTipo Or Not tieneDoc Or Not tieneProv Or Not tieneDesc) Then
                        Continue For
                    End If

                    ' A detail row is shown only when tipdoc, documento, proveedor and descripcion
                    ' are all non-null and monto parses to a value greater than 0. Rows with a
                    ' zero, negative or unparseable monto are never shown. They are also not
                    ' counted in rowsLoaded.
                    If Not (tieneTipo AndAlso tieneDoc AndAlso tieneProv AndAlso tieneMonto AndAlso tieneDesc) Then
                        Continue For
                    End If

                    ' rowsLoaded counts only the rows that passed the filter. When it is 0, a
                    ' placeholder row is added.
                    Dim iFila As Integer = MGrid.Rows.Add()
                    rowsLoaded += 1

                    If Not IsDBNull(drRow("seq")) Then
                        EstablecerValorCelda(iFila, COL_SECUENCIA, Convert.ToInt32(drRow("seq")))
                    End If

                    Dim tipoDoc As String = drRow("tipdoc").ToString().Trim()
                    EstablecerValorCelda(iFila, COL_ID_TIPODOC, tipoDoc)

                    ' On a cache miss the description is read from tbl_tipcomp and added to the
                    ' cache, the autocomplete list and the index. The prefix comes from the
                    ' description first: FACT gives F, BOL gives B, and FACT is checked before
                    ' BOL. Only then does the code's first letter decide. Example: "Boleta de
                    ' venta" gives EsBoleta and prefix B.
                    Dim descTipo As String = ObtenerDescripcionTipoDocumento(tipoDoc)
                    If String.IsNullOrEmpty(descTipo) Then
                        ' Backup: buscar en BD para cachés secundarias
                        Try
                            Dim dsT As New DataSet
                            dsT = BDTools.CargaDS("SELECT Descripcion FROM tbl_tipcomp WHERE id='" & tipoDoc.Replace("'", "''") & "' AND facturacion IN (0,1) LIMIT 1")
                            If dsT IsNot Nothing AndAlso dsT.Tables.Count > 0 AndAlso dsT.Tables(0).Rows.Count > 0 Then
                                descTipo = dsT.Tables(0).Rows(0)("Descripcion").ToString().Trim()
                                ' ExisteEnCache keeps the same type from being added twice to the
                                ' cache and the autocomplete list.
                                If Not String.IsNullOrEmpty(descTipo) AndAlso Not ExisteEnCache(tipoDoc) Then
                                    Dim nuevoTipo As New TipoDocumentoCache
                                    nuevoTipo.Id = tipoDoc
                                    nuevoTipo.Descripcion = descTipo
                                    nuevoTipo.DescripcionUpper = descTipo.ToUpper()
                                    nuevoTipo.EsFactura = descTipo.ToUpper().Contains("FACT")
                                    nuevoTipo.EsBoleta = descTipo.ToUpper().Contains("BOL")
                                    If nuevoTipo.EsFactura Then
                                        nuevoTipo.Prefijo = "F"c
                                    ElseIf nuevoTipo.EsBoleta Then
                                        nuevoTipo.Prefijo = "B"c
                                    ElseIf tipoDoc.StartsWith("F") Then
                                        nuevoTipo.Prefijo = "F"c
                                    ElseIf tipoDoc.StartsWith("B") Then
                                        nuevoTipo.Prefijo = "B"c
                                    End If
                                    _tiposDocumentoCache.Add(nuevoTipo)
                                    _autoCompleteTipoDoc.Add(descTipo)
                                    IndexarTipo(nuevoTipo)
                                End If
                            End If
                            If dsT IsNot Nothing Then dsT.Dispose()
                        Catch ex As Exception
                            ' If the lookup fails, the raw code is shown as the type description.
                            descTipo = tipoDoc
                        End Try
                    End If

                    If Not String.IsNullOrEmpty(descTipo) Then
                        EstablecerValorCelda(iFila, COL_TIPODOC, descTipo)
                    Else
                        EstablecerValorCelda(iFila, COL_TIPODOC, tipoDoc)
                    End If

                    If Not IsDBNull(drRow("documento")) Then
                        EstablecerValorCelda(iFila, COL_DOCUMENTO, drRow("documento").ToString().Trim())
                    End If

                    If dsRow.Tables(0).Columns.Contains("estado_sunat") AndAlso
                        Not IsDBNull(drRow("estado_sunat")) AndAlso
                        Not IsDBNull(drRow("documento")) Then
                        Dim EstadoV = drRow("estado_sunat").ToString().Trim()
                        Dim DocV = drRow("documento").ToString().Trim()
                        If EstadoV.Length > 0 AndAlso DocV.Length > 0 Then
                            _estadoSunat(DocV) = EstadoV
                        End If
                    End If

                    If Not IsDBNull(drRow("id_proveedor")) Then
                        Dim idProv = drRow("id_proveedor").ToString().Trim()
                        EstablecerValorCelda(iFila, COL_ID_PROVEEDOR, idProv)
                    End If

                    If Not IsDBNull(drRow("proveedor")) Then
                        EstablecerValorCelda(iFila, COL_PROVEEDOR, drRow("proveedor").ToString().Trim())
                    End If

                    If Not IsDBNull(drRow("monto")) Then
                        Dim montoValor As Decimal = Convert.ToDecimal(drRow("monto"))
                        ' A zero amount is written as "0.00". Other amounts use the grouped
                        ' format, for example 2500.5 becomes "2,500.50".
                        If montoValor = 0 Then
                            EstablecerValorCelda(iFila, COL_MONTO, "0.00")
                        Else
                            EstablecerValorCelda(iFila, COL_MONTO, Format(montoValor, "##,##0.00"))
                        End If
                    Else
                        EstablecerValorCelda(iFila, COL_MONTO, "0.00")
                    End If

                    If Not IsDBNull(drRow("ceco")) Then
                        EstablecerValorCelda(iFila, COL_CECO, drRow("ceco").ToString().Trim())
                    End If

                    If dsRow.Tables(0).Columns.Contains("fecha_operacion") Then
                        If Not IsDBNull(drRow("fecha_operacion")) Then
                            EstablecerValorCelda(iFila, COL_FECHA_OP, Convert.ToDateTime(drRow("fecha_operacion")))
                        End If
                    End If

                    If dsRow.Tables(0).Columns.Contains("referencia") Then
                        If Not IsDBNull(drRow("referencia")) Then
                            EstablecerValorCelda(iFila, COL_REFERENCIA, drRow("referencia").ToString())
                        End If
                    End If


                    ' The purchase id is kept in the row's Tag only when it is greater than 0.
                    ' Otherwise the Tag stays empty.
                    If Not IsDBNull(drRow("id_compra")) Then
                        Dim idCompra As Integer = Convert.ToInt32(drRow("id_compra"))
                        If idCompra > 0 Then
                            Dim meta As New Dictionary(Of String, Object)
                            meta("id_compra") = idCompra
                            MGrid.Rows(iFila).Tag = meta
                        End If
                    End If

                    ' --- Cargar Descripcion ---
                    If Not IsDBNull(drRow("descripcion")) Then
                        Dim valDesc = drRow("descripcion").ToString().Trim()
                        If String.IsNullOrWhiteSpace(valDesc) Then valDesc = "Sin descripción"
                        EstablecerValorCelda(iFila, CajaChica.COL_DESCRIPCION, valDesc)
                    Else
                        EstablecerValorCelda(iFila, CajaChica.COL_DESCRIPCION, "Sin descripción")
                    End If

                Next
            End If


            If dsRow IsNot Nothing Then dsRow.Dispose()

            ' Si no hay filas después de cargar, agregar una fila vacía
            If rowsLoaded = 0 Then
                ' This placeholder text must match the literal compared in
                ' ForzarVisualizacionInmediata, or it loses its grey italic style.
                MGrid.Rows.Add()
                EstablecerValorCelda(MGrid.Rows.Count - 1, CajaChica.COL_DESCRIPCION, "(Vacío - Sin documento)")
            End If

        Catch ex As Exception
            MessageBox.Show($"Error al cargar: {ex.Message}",
                       "Error",
                       MessageBoxButtons.OK,
                       MessageBoxIcon.Error)

            ' En caso de error, asegurar que haya al menos una fila
            If MGrid.Columns.Count >= TOTAL_COLUMNAS AndAlso
           MGrid.Rows.Count = 0 Then
                MGrid.Rows.Add()
                ' EstablecerValorCelda asegura que las formateadoras se activen.
                EstablecerValorCelda(0, CajaChica.COL_DESCRIPCION, "(Vacío - Sin documento)")
            End If
        Finally
            ' =================================================================
            ' REACTIVAR EVENTOS CRÍTICOS
            ' =================================================================

            AddHandler MGrid.RowsAdded, AddressOf MGrid_RowsAdded
            AddHandler MGrid.RowsRemoved, AddressOf MGrid_RowsRemoved
            MGrid.ResumeLayout(True)

            ' --- FORZAR VISUALIZACIÓN INMEDIATA ---
            ForzarVisualizacionInmediata()

            ' Desactivar modo carga
            _isLoadingData = False
            _cellValidatingActive = True ' Encender validaciones después de carga inicial

            ' Calcular gastos y saldos de todas las filas (forzar actualización)
            CalcularTotalesEnTiempoReal()

            If MGrid.Rows.Count > 0 Then
                ' Determinar índice de fila válida
                Dim indexFilaReal As Integer = 0
                ' Both branches leave focus on row 0.
                If MGrid.AllowUserToAddRows AndAlso MGrid.Rows.Count > 1 Then
                    indexFilaReal = 0
                End If

                ' Mover foco a la primera celda visible del grid
                For Each col As DataGridViewColumn In MGrid.Columns
                    If col.Visible Then
                        MGrid.CurrentCell = MGrid.Rows(indexFilaReal).Cells(col.Index)
                        Exit For
                    End If
                Next

                ' Forzar refresco visual completo
                MGrid.EndEdit()
                MGrid.Refresh()
                MGrid.Invalidate()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Reapplies default styles and the amount and placeholder formats to every filled cell,
    ''' skipping the new-row placeholder. The grid is then painted at once.
    ''' </summary>
    Private Sub ForzarVisualizacionInmediata()
        If MGrid Is Nothing OrElse MGrid.Rows.Count = 0 Then Return
        ' Suspender layout
        MGrid.SuspendLayout()

        ' Recorrer TODAS las filas
        For Each row As DataGridViewRow In MGrid.Rows
            If Not row.IsNewRow Then
                For Each cell As DataGridViewCell In row.Cells
                    If cell.Value IsNot Nothing Then
                        ' Aplicar color y estilo por defecto explícitamente
                        cell.Style.ForeColor = MGrid.DefaultCellStyle.ForeColor
                        cell.Style.Font = MGrid.DefaultCellStyle.Font

                        ' Repetir formateadores específicos para ganar tiempo
                        ' Formateo rápido para Monto (6)
                        If cell.ColumnIndex = COL_MONTO Then
                            Dim sMonto As String = cell.Value.ToString()
                            If Not String.IsNullOrWhiteSpace(sMonto) Then
                                Dim dMonto As Decimal
                                ' Commas are stripped before parsing. Example: "1,234.5" parses to
                                ' 1234.5 and shows "1,234.50". Amounts above 0 are dark green and
                                ' everything else is grey.
                                If Decimal.TryParse(sMonto.Replace(",", ""), dMonto) Then
                                    cell.Value = dMonto.ToString("N2") ' Formato con separadores
                                    cell.Style.ForeColor = If(dMonto > 0, Color.FromArgb(0, 100, 0), Color.Gray)
                                End If
                            End If
                        End If
                        ' Formateo rápido para Descripcion (10)
                        If cell.ColumnIndex = COL_DESCRIPCION Then
                            If cell.Value.ToString() = "(Vacío - Sin documento)" Then
                                cell.Style.ForeColor = Color.Gray
                                cell.Style.Font = _fontItalic
                            End If
                        End If
                    End If
                Next
            End If
        Next

        ' Reanudar y forzar repintado con Refresh()
        MGrid.ResumeLayout(True)
        MGrid.Refresh()
        ' DoEvents processes pending window messages so that the repaint happens before the code
        ' continues.
        Application.DoEvents()

        ' Posicionar foco en la primera celda editable para evitar parpadeo de foco
        If MGrid.Rows.Count > 0 AndAlso Not MGrid.Rows(0).IsNewRow Then
            ' Cargar later moves the current cell again to the first visible column.
            MGrid.CurrentCell = MGrid(COL_TIPODOC, 0)
        End If
    End Sub

    ''' <summary>
    ''' Order matters here. Null cells get their placeholder and return before any row background is
    ''' set. Next comes the row background, then the actions column, which overrides it with red and
    ''' returns. The type and amount columns are formatted last.
    ''' </summary>
    Private Sub MGrid_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs)
        Try
            ' Validar índices antes de cualquier operación
            If e.RowIndex < 0 Or e.ColumnIndex < 0 Then Return

            ' Validación adicional de seguridad
            If Not CeldaExiste(e.RowIndex, e.ColumnIndex) Then Return

            ' Obtener la fila de forma SEGURA usando la función ObtenerFilaSegura
            Dim row = ObtenerFilaSegura(e.RowIndex)
            If row Is Nothing Then Return

            Dim esNuevaFila As Boolean = row.IsNewRow

            ' Si hay valor real, asegurar estilo normal
            If e.Value IsNot Nothing AndAlso Not IsDBNull(e.Value) Then
                ' FormattingApplied is reset so that later steps decide whether the grid's default
                ' formatting runs.
                e.FormattingApplied = False
                e.CellStyle.ForeColor = MGrid.DefaultCellStyle.ForeColor
                e.CellStyle.Font = MGrid.DefaultCellStyle.Font
            End If

            ' Si el valor es NULL o está vacío, mostrar contenido según tipo de columna
            If e.Value Is Nothing OrElse IsDBNull(e.Value) Then
                If e.ColumnIndex = COL_MONTO Then
                    ' Forzar 0.00 para Monto
                    e.Value = "0.00"
                    e.CellStyle.ForeColor = Color.Gray
                ElseIf e.ColumnIndex = CajaChica.COL_DESCRIPCION AndAlso esNuevaFila Then
                    ' Para la columna descripción en la fila nueva, mostrar texto predeterminado
                    e.Value = "(Vacío - Sin documento)"
                    e.CellStyle.ForeColor = Color.Gray
                    e.CellStyle.Font = _fontItalic
                ElseIf e.ColumnIndex = COL_TIPODOC Then
                    ' Tipo: Blanco si no hay nada
                    e.Value = ""
                ElseIf e.ColumnIndex = COL_PROVEEDOR Then
                    ' Proveedor: Blanco si no hay nada
                    e.Value = ""
                End If
                ' Null cells return here, so they keep the default background rather than the row
                ' tint or the SIRE colour.
                e.FormattingApplied = True
                Return
            End If

            ' A row that is neither valid nor empty is tinted light red. Otherwise rows alternate
            ' white and light lavender, and a document number found in _colorSire replaces that
            ' colour for the whole row.
            If Not EsFilaValida(e.RowIndex) AndAlso Not EsFilaVacia(e.RowIndex) Then
                ' Fila incompleta: resaltar en rojo claro
                e.CellStyle.BackColor = Color.FromArgb(255, 240, 240)
            Else
                ' Aplicar color de fila base alternado
                e.CellStyle.BackColor = If(e.RowIndex Mod 2 = 0, Color.White, Color.FromArgb(248, 248, 255))

                ' Resaltar SIRE por color (fila)
                ' Buscar inmediatamente por el valor de Documento
                If _colorSire.Count > 0 Then
                    Dim docActual As String = ObtenerValorCelda(e.RowIndex, COL_DOCUMENTO).Trim()
                    If docActual.Length > 0 Then
                        Dim colorAsignado As Color
                        If _colorSire.TryGetValue(docActual, colorAsignado) Then
                            e.CellStyle.BackColor = colorAsignado
                        End If
                    End If
                End If
            End If


            ' Formateo de la columna de acciones
            If e.ColumnIndex = CajaChica.COL_ACCIONES Then
                ' Botón acción (X) - PINTAR FONDO ROJO SIEMPRE
                e.CellStyle.BackColor = Color.FromArgb(220, 53, 69) ' Rojo
                e.CellStyle.ForeColor = Color.White
                e.CellStyle.Font = _fontBold
                e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                e.FormattingApplied = True ' Evitar pintado por defecto
                Return
            End If

            ' Formatear tipos de documento
            If e.ColumnIndex = COL_TIPODOC Then
                Dim valor As String = e.Value.ToString()

                ' Si es un valor vacío, mostrar como en blanco
                If String.IsNullOrWhiteSpace(valor) Then
                    e.Value = ""
                    e.FormattingApplied = True
                    Return
                End If

                ' Solo convertir códigos cortos (1-5 caracteres) que empiezan por F/B
                ' NO tocar si ya es una descripción larga como "Factura Electrónica"
                If (valor.StartsWith("F") OrElse valor.StartsWith("B")) AndAlso valor.Length <= 5 Then
                    Dim textoTipo As String = ObtenerDescripcionTipoDocumento(valor)
                    If Not String.IsNullOrEmpty(textoTipo) Then
                        e.Value = textoTipo
                    End If
                End If

                e.FormattingApplied = True
            End If

            ' Formatear números en columna de monto (6)
            If e.ColumnIndex = COL_MONTO Then
                Dim valor As String = e.Value.ToString()

                ' Si no hay valor o es vacío, mostrar 0.00
                If String.IsNullOrWhiteSpace(valor) OrElse valor = "0.00" OrElse valor = "0" Then
                    e.Value = "0.00"
                    e.CellStyle.ForeColor = Color.Gray
                    e.FormattingApplied = True
                    Return
                End If

                ' Formatear como números con separadores de miles y 2 decimales
                Dim monto As Decimal
                ' If the text does not parse, the value is shown unchanged but still marked as
                ' formatted.
                If Decimal.TryParse(valor.Replace(",", ""), monto) Then
                    e.Value = monto.ToString("N2") ' Formato con separadores
                    ' Gris si es 0, verde oscuro si hay valor
                    e.CellStyle.ForeColor = If(monto > 0, Color.FromArgb(0, 100, 0), Color.Gray)
                End If

                e.FormattingApplied = True
            End If
        Catch ex As Exception
            ' Ignorar errores de formato
        End Try

    End Sub


End Class
