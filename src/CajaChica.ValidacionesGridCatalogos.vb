' Validates and audits petty-cash grid rows and loads the catalogs the grid edits against.
' LoadGrid is the entry point: it fills the currency combo and the document-type cache, rebuilds
' the grid columns with event handlers detached and then reattached, and finally loads the
' supplier and cost-centre lists. The validation helpers read cells through ObtenerValorCelda
' using the COL_ column constants. EsFilaValida and EsFilaVacia together decide which rows
' LimpiarFilasInvalidas resets before totals are recalculated. DocumentoDuplicado checks both the
' grid and the database, while BuscarDatosEnSIRE looks a series-number up in
' tbl_sire_propuesta_compras. The shared catalog lists are cleared and refilled on every load.
Imports MySql.Data.MySqlClient
Imports WeifenLuo.WinFormsUI.Docking


Partial Public Class CajaChica
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ' **** OPTIMIZACIÓN: Campos y caché ****

    ' **** OPTIMIZACIÓN: Cache de fuentes para Paint ****

#Region "Auditoría y validaciones"

    ''' <summary>
    ''' Registra una acción en la tabla de auditoría de Caja Chica.
    ''' </summary>
    Private Sub RegistrarAuditoria(idCaja As Integer, accion As String, Optional detalle As String = "")
        ' Audit failures are logged and swallowed, so the action being audited still completes and
        ' the caller gets no signal that the audit row is missing.
        Try
            ' A missing logged user becomes an empty string, NULLIF turns that into NULL, and
            ' IFNULL then falls back to MySQL's USER(). The row therefore records the database
            ' session user when no application user is logged in.
            DatabaseHelper.ExecuteNonQuery(
                "INSERT INTO tbl_cajachica_auditoria (id_caja, usuario, accion, detalle) " &
                "VALUES (@id, IFNULL(NULLIF(@usuario,''), USER()), @accion, @detalle)",
                MySqlParameterHelper.CreateParameter("@id", idCaja),
                MySqlParameterHelper.CreateParameter("@usuario", If(BDTools._usuarioLogueado, "")),
                MySqlParameterHelper.CreateParameter("@accion", accion),
                MySqlParameterHelper.CreateParameter("@detalle", detalle))
        Catch ex As Exception
            EventLogHelper.LogError("CajaChica: error al registrar auditoría", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Verifica si ya existe otro comprobante con el mismo número de documento en el grid.
    ''' </summary>
    Private Function DocumentoDuplicado(documento As String, rowIndexActual As Integer) As Boolean
        ' Blank document numbers are never reported as duplicates, so rows without a number skip
        ' both the grid check and the database check.
        If String.IsNullOrWhiteSpace(documento) Then Return False

        ' Verificar duplicados en otras filas del grid actual
        For Each row As DataGridViewRow In MGrid.Rows
            ' Skips the placeholder new row and the row being edited, so a document never matches
            ' itself.
            If row.IsNewRow OrElse row.Index = rowIndexActual Then Continue For
            ' The grid comparison is ordinal and case-insensitive, so "f001-12" in another row
            ' matches "F001-12". A hit here returns before any database query runs.
            If ObtenerValorCelda(row.Index, COL_DOCUMENTO).Equals(documento, StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next

        ' Verificar duplicados en BD (excluyendo la caja actual)
        If Not String.IsNullOrWhiteSpace(LblNumero.Text) Then
            ' A non-numeric label falls back to 0, and the query then uses 0 as the header id to
            ' exclude.
            Dim numeroCaja = If(IsNumeric(LblNumero.Text), CInt(LblNumero.Text), 0)
            ' Counts detail rows in other petty-cash headers whose estado is 0, 1 or 2 and that
            ' carry the same document. Case handling here follows the column collation rather than
            ' the grid's ignore-case rule.
            Dim count = DatabaseHelper.ExecuteScalar(
                "SELECT COUNT(*) FROM tbl_cajachicad d " &
                "INNER JOIN tbl_cajachicah h ON h.id = d.id " &
                "WHERE d.documento = @doc AND h.estado IN (0,1,2) AND d.id <> @id",
                MySqlParameterHelper.CreateParameter("@doc", documento),
                MySqlParameterHelper.CreateParameter("@id", numeroCaja))
            ' COUNT(*) comes back from MySQL as a 64-bit integer, hence Convert.ToInt64. A Nothing
            ' result is treated as no duplicate.
            If count IsNot Nothing AndAlso Convert.ToInt64(count) > 0 Then Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Busca datos de un documento en tbl_sire_propuesta_compras por serie-número.
    ''' Retorna lista de coincidencias (puede haber más de una).
    ''' </summary>
    Private Function BuscarDatosEnSIRE(documento As String) As List(Of SireDocumentoInfo)
        ' Never returns Nothing. Invalid input yields an empty list, and an error yields whatever
        ' rows were collected before it.
        Dim resultados As New List(Of SireDocumentoInfo)
        If String.IsNullOrWhiteSpace(documento) Then Return resultados

        Dim guionIdx = documento.IndexOf("-"c)
        ' Splits at the first hyphen, which must sit after at least one character and before the
        ' last one. "-123" and "F001-" are both rejected.
        If guionIdx < 1 OrElse guionIdx = documento.Length - 1 Then Return resultados

        ' The series is trimmed and uppercased to match UPPER(TRIM(serie_cdp)) on the database
        ' side.
        Dim serieIn = documento.Substring(0, guionIdx).Trim().ToUpper()
        Dim numeroIn = documento.Substring(guionIdx + 1).Trim()
        Dim numeroLong As Long = 0
        ' The number must parse as a positive Long. "F001-00045" yields 45, which is compared
        ' against CAST(nro_cp_inicial AS UNSIGNED), so leading zeros on either side do not matter.
        If Not Long.TryParse(numeroIn, numeroLong) OrElse numeroLong <= 0 Then Return resultados

        Try
            Using cn As MySqlConnection = DatabaseHelper.GetConnection()
                cn.Open()
                ' Restricts rows to the company id taken from the first tbl_empresa row. Ordering
                ' by newest import first means that when duplicates are dropped below, the most
                ' recent import is the one kept.
                Dim sql = "SELECT razon_social_proveedor, nro_doc_identidad, tipo_cp, total_cp, fecha_emision " &
                          "FROM tbl_sire_propuesta_compras " &
                          "WHERE UPPER(TRIM(serie_cdp)) = @serie " &
                          "  AND CAST(nro_cp_inicial AS UNSIGNED) = @numero " &
                          "  AND ruc_empresa = (SELECT id FROM tbl_empresa LIMIT 1) " &
                          "ORDER BY fecha_importacion DESC"
                Using cmd As New MySqlCommand(sql, cn)
                    cmd.Parameters.AddWithValue("@serie", serieIn)
                    cmd.Parameters.AddWithValue("@numero", numeroLong)
                    Using dr As MySqlDataReader = cmd.ExecuteReader()
                        ' Evita proveedores duplicados
                        Dim vistos As New HashSet(Of String)
                        While dr.Read()
                            Dim razonSocial = If(dr.IsDBNull(0), "", dr.GetString(0).Trim())
                            ' The de-duplication key is the trimmed business name plus the trimmed
                            ' tax id. Two imports of the same document from the same supplier
                            ' produce one entry, while different suppliers sharing a series-number
                            ' each produce an entry.
                            Dim clave = razonSocial & "|" & If(dr.IsDBNull(1), "", dr.GetString(1).Trim())
                            If vistos.Add(clave) Then
                                ' NULL columns become "" or 0D, so consumers never see DBNull.
                                ' FechaEmision is read as a string.
                                resultados.Add(New SireDocumentoInfo With {
                                    .RazonSocial = razonSocial,
                                    .RucProveedor = If(dr.IsDBNull(1), "", dr.GetString(1).Trim()),
                                    .TipoCp = If(dr.IsDBNull(2), "", dr.GetString(2).Trim()),
                                    .MontoTotal = If(dr.IsDBNull(3), 0D, dr.GetDecimal(3)),
                                    .FechaEmision = If(dr.IsDBNull(4), "", dr.GetString(4).Trim())
                                })
                            End If
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' Errors are logged only. The list returned may be empty or hold only the rows read
            ' before the failure.
            EventLogHelper.LogError("CajaChica: error al buscar documento en SIRE", ex)
        End Try
        Return resultados
    End Function

    ''' <summary>
    ''' Valida si una fila tiene datos completos y válidos.
    ''' </summary>
    ''' <returns>True si la fila está bien, False si tiene problemas de datos.</returns>
    Private Function EsFilaValida(rowIndex As Integer) As Boolean
        ' An out-of-range index counts as invalid rather than throwing.
        If rowIndex < 0 Or rowIndex >= MGrid.Rows.Count Then Return False
        Dim row = MGrid.Rows(rowIndex)
        If row.IsNewRow Then Return False

        Dim tipoDoc = ObtenerValorCelda(rowIndex, COL_TIPODOC)
        Dim monto = ObtenerValorCelda(rowIndex, COL_MONTO)
        Dim descripcion = ObtenerValorCelda(rowIndex, COL_DESCRIPCION)

        ' Only the exact text "0.00" counts as a zero amount. "0" or "0,00" therefore counts as an
        ' amount and, with no document type, makes the row invalid.
        If String.IsNullOrWhiteSpace(tipoDoc) AndAlso
           Not String.IsNullOrWhiteSpace(monto) AndAlso monto <> "0.00" Then
            Return False  ' Tiene monto pero sin tipo de documento
        End If

        ' Si tiene tipo de documento, validar campos críticos
        If Not String.IsNullOrWhiteSpace(tipoDoc) Then
            ' Once a document type is present, number, supplier, positive amount, a real
            ' description and a known type id are all required.
            Dim numDoc = ObtenerValorCelda(rowIndex, COL_DOCUMENTO)
            Dim proveedor = ObtenerValorCelda(rowIndex, COL_PROVEEDOR)

            ' Validar que tenga número de documento
            If String.IsNullOrWhiteSpace(numDoc) Then Return False
            ' Validar que tenga proveedor
            If String.IsNullOrWhiteSpace(proveedor) Then Return False
            ' Validar monto positivo
            Dim montoD As Decimal
            ' Commas are stripped before parsing, so "1,250.50" becomes 1250.50. Zero, negative or
            ' unparsable amounts fail.
            If Not Decimal.TryParse(monto.Replace(",", ""), montoD) OrElse montoD <= 0D Then Return False
            ' Validar descripción no vacía y no placeholder
            If String.IsNullOrWhiteSpace(descripcion) OrElse descripcion = "(Vacío - Sin documento)" Then Return False
            ' Trimmed descriptions shorter than three characters, such as "ok", are rejected along
            ' with the empty-row placeholder text.
            If descripcion.Trim().Length < 3 Then Return False  ' descripción corta = posible placeholder
            ' Validar que el tipo de documento exista
            Dim idReal = ObtenerIdTipoDocumento(tipoDoc)
            If String.IsNullOrEmpty(idReal) Then Return False
            ' Validar proveedor
            If String.IsNullOrWhiteSpace(proveedor) Then Return False

            ' Validar Fecha Operación y Referencia (solo si la fecha tiene valor)
            Dim fechaOpStr = ObtenerValorCelda(rowIndex, COL_FECHA_OP)
            ' The operation date is optional. If it is given, it must parse through
            ' TryParseFechaOperacion, and a reference then becomes mandatory.
            If Not String.IsNullOrWhiteSpace(fechaOpStr) Then
                Dim fechaValidar As DateTime = Nothing
                If Not TryParseFechaOperacion(fechaOpStr, fechaValidar) Then Return False
                Dim referencia = ObtenerValorCelda(rowIndex, COL_REFERENCIA)
                If String.IsNullOrWhiteSpace(referencia) Then Return False
            End If
        End If

        ' A row with no document type reaches here as valid whenever its amount is blank or
        ' "0.00", whatever the other cells hold.
        Return True
    End Function

    ''' <summary>
    ''' Indica si una fila está completamente vacía (candidata a eliminar).
    ''' </summary>
    Private Function EsFilaVacia(rowIndex As Integer) As Boolean
        ' Out-of-range indexes are reported as not empty.
        If rowIndex < 0 Or rowIndex >= MGrid.Rows.Count Then Return False
        Dim t = ObtenerValorCelda(rowIndex, COL_TIPODOC)
        Dim n = ObtenerValorCelda(rowIndex, COL_DOCUMENTO)
        Dim p = ObtenerValorCelda(rowIndex, COL_PROVEEDOR)
        Dim m = ObtenerValorCelda(rowIndex, COL_MONTO)
        Dim ce = ObtenerValorCelda(rowIndex, COL_CECO)
        Dim d = ObtenerValorCelda(rowIndex, COL_DESCRIPCION)
        ' Six cells are checked; the operation date and the reference are not. A "0.00" amount and
        ' the "(Vacío - Sin documento)" placeholder both count as blank.
        Return String.IsNullOrWhiteSpace(t) AndAlso
               String.IsNullOrWhiteSpace(n) AndAlso
               String.IsNullOrWhiteSpace(p) AndAlso
               (String.IsNullOrWhiteSpace(m) OrElse m = "0.00") AndAlso
               String.IsNullOrWhiteSpace(ce) AndAlso
               (String.IsNullOrWhiteSpace(d) OrElse d = "(Vacío - Sin documento)")
    End Function

    ''' <summary>
    ''' Limpia filas parcialmente llenas con datos inválidos o inconsistentes.
    ''' Se ejecuta antes de guardar para asegurar integridad de datos.
    ''' </summary>
    Private Sub LimpiarFilasInvalidas()
        ' Skipped while data is loading, so half-filled rows being populated are not reset
        ' mid-load.
        If _isLoadingData Then Return
        Try
            ' Recorrer de abajo hacia arriba para evitar problemas con índices
            For i As Integer = MGrid.Rows.Count - 1 To 0 Step -1
                ' Walks from the last row upward and skips the new-row placeholder.
                If MGrid.Rows(i).IsNewRow Then Continue For
                ' Only rows that are both invalid and not empty are considered. Of those, only the
                ' amount-without-type case below is reset; other invalid rows, such as one missing
                ' a supplier, are left as they are.
                If Not EsFilaValida(i) AndAlso Not EsFilaVacia(i) Then
                    ' Fila con datos inválidos - limpiar
                    Dim tipoDocCell = ObtenerValorCelda(i, COL_TIPODOC)
                    Dim montoCell = ObtenerValorCelda(i, COL_MONTO)
                    If String.IsNullOrWhiteSpace(tipoDocCell) AndAlso
                       Not String.IsNullOrWhiteSpace(montoCell) AndAlso montoCell <> "0.00" Then
                        ' Tiene monto pero sin tipo de documento - limpiar toda la fila
                        EstablecerValorCelda(i, COL_TIPODOC, "")
                        ' The hidden id columns are reset together with their visible text so they
                        ' cannot point at a cleared type or supplier. The supplier id is reset to
                        ' numeric 0, not "".
                        EstablecerValorCelda(i, COL_ID_TIPODOC, "")
                        EstablecerValorCelda(i, COL_DOCUMENTO, "")
                        EstablecerValorCelda(i, COL_PROVEEDOR, "")
                        EstablecerValorCelda(i, COL_ID_PROVEEDOR, 0)
                        EstablecerValorCelda(i, COL_MONTO, "0.00")
                        EstablecerValorCelda(i, COL_CECO, "")
                        ' These exact values are the ones EsFilaVacia treats as blank. After the
                        ' reset the row counts as empty rather than invalid.
                        EstablecerValorCelda(i, COL_DESCRIPCION, "(Vacío - Sin documento)")
                    End If
                End If
            Next
            ' Totals are recalculated on every call, whether or not any row changed. Any exception
            ' is then swallowed without notice.
            CalcularTotalesEnTiempoReal()
        Catch ex As Exception
            ' Silencioso - no interrumpir al usuario
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Order matters here: document types are cached before the grid is built, and the supplier and
    ''' cost-centre lists are loaded afterwards. The helpers catch and log their own errors, so the
    ''' message box mostly reports failures from the currency load or the grid setup.
    ''' </summary>
    Private Sub LoadGrid()
        Try
            Conexion.Cargar_Combo(dtmoneda, "SELECT id, Descripcion FROM tbl_monedas WHERE estado=1")

            ' **** OPTIMIZACIÓN: Cargar tipos de documento de forma SÍNCRONA ****
            CargarTiposDocumentoSincrono(idCajaChica:=0)

            ' **** CLAVE: Configurar grid SIEMPRE con controles funcionales ****
            ConfigurarDataGridViewCompleto()

            ' **** CARGAR PROVEEDORES PARA AUTOCOMPLETAR ****
            CargarProveedores()

            ' **** CARGAR CENTROS DE COSTO ****
            CargarCentrosCosto()

            ' Establecer estado por defecto
            If cbEstado.Items.Count > 0 Then
                ' Selects the first estado entry as the default when the combo has items.
                cbEstado.SelectedIndex = 0
            End If

        Catch ex As Exception
            MessageBox.Show($"Error al cargar configuración: {ex.Message}", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#Region "Carga síncrona de tipos de documento"

    ''' <summary>
    ''' Carga tipos de documento de forma SÍNCRONA - CRÍTICO para evitar timing issues
    ''' </summary>
    Private Sub CargarTiposDocumentoSincrono(Optional idCajaChica As Integer = 0)
        Try
            Dim sql As String

            ' A positive id adds a LEFT JOIN to that petty-cash detail. The rows still come from
            ' tbl_tipcomp filtered by facturacion, and DISTINCT collapses duplicates the join
            ' produces.
            If idCajaChica > 0 Then
                sql = "SELECT DISTINCT t.id, t.Descripcion FROM tbl_tipcomp t " &
                      "LEFT JOIN tbl_cajachicad d ON t.id = d.tipdoc AND d.id = " & idCajaChica & " " &
                      "WHERE t.facturacion IN (0,1) ORDER BY t.Descripcion"
            Else
                sql = "SELECT id, Descripcion FROM tbl_tipcomp WHERE facturacion IN (0,1) ORDER BY Descripcion"
            End If

            ' **** CARGAR AHORA MISMO - SIN DIFERIR ****
            Dim ds As New DataSet
            ds = BDTools.CargaDS(sql)

            ' Both caches are cleared before refilling. An error partway through the loop leaves
            ' them partly filled.
            _tiposDocumentoCache.Clear()
            _autoCompleteTipoDoc.Clear()

            For Each dr As DataRow In ds.Tables(0).Rows
                Dim tipo As New TipoDocumentoCache()
                tipo.Id = dr("id").ToString().Trim()
                ' DataRow column lookup ignores case, so "descripcion" finds the Descripcion
                ' column.
                tipo.Descripcion = dr("descripcion").ToString().Trim()
                tipo.DescripcionUpper = tipo.Descripcion.ToUpper()
                ' Classification is by substring of the uppercased description. For example,
                ' "FACTURA ELECTRONICA" sets EsFactura and gets prefix F.
                tipo.EsFactura = tipo.DescripcionUpper.Contains("FACT")
                tipo.EsBoleta = tipo.DescripcionUpper.Contains("BOL")

                ' Description matches take precedence over the id, and "FACT" wins when both
                ' substrings appear. Types matching neither test, by description or by id, keep
                ' Prefijo at its default value.
                If tipo.EsFactura Then
                    tipo.Prefijo = "F"c
                ElseIf tipo.EsBoleta Then
                    tipo.Prefijo = "B"c
                ElseIf tipo.Id.StartsWith("F") Then
                    tipo.Prefijo = "F"c
                ElseIf tipo.Id.StartsWith("B") Then
                    tipo.Prefijo = "B"c
                End If

                _tiposDocumentoCache.Add(tipo)
                ' The autocomplete list receives the same descriptions in the same order as the
                ' cache.
                _autoCompleteTipoDoc.Add(tipo.Descripcion)
            Next

            ' **** CRITICO: Indexar INMEDIATAMENTE ****
            IndexarTiposDocumento()


        Catch ex As Exception
            ' A load failure is logged only, so the grid may be built with empty or partial type
            ' lists.
            EventLogHelper.LogError("CajaChica: error al cargar tipos de documento", ex)
        End Try
    End Sub

#End Region

#Region "Configuración del grid"

    ''' <summary>
    ''' Handlers are detached while columns are cleared and rebuilt, so no cell event runs against a
    ''' half-built grid. Detaching first also keeps repeated calls from attaching each handler
    ''' twice.
    ''' </summary>
    Private Sub ConfigurarDataGridViewCompleto()
        ' Suspender layout para cambios masivos
        MGrid.SuspendLayout()

        ' **** CLAVE: Remover manejadores de eventos temporalmente ****
        RemoveHandlersGrid()

        ' Limpiar columnas
        MGrid.Columns.Clear()

        ' **** SECCIÓN 1: CONFIGURACIÓN DE INTERACTIVIDAD ****
        MGrid.AllowUserToAddRows = True
        ' Deleting with the keyboard is allowed; reordering columns is disabled so display
        ' positions keep matching the column indexes.
        MGrid.AllowUserToDeleteRows = True
        MGrid.AllowUserToOrderColumns = False
        MGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        MGrid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        MGrid.ColumnHeadersHeight = 35
        MGrid.RowHeadersWidth = 40
        MGrid.RowHeadersVisible = True

        ' **** SECCIÓN 2: MODO DE SELECCIÓN Y EDICIÓN ****
        MGrid.SelectionMode = DataGridViewSelectionMode.CellSelect
        MGrid.MultiSelect = False
        ' EditOnEnter puts a cell into edit mode as soon as it gets focus, which makes
        ' EditingControlShowing fire on every cell entry.
        MGrid.EditMode = DataGridViewEditMode.EditOnEnter
        MGrid.ScrollBars = ScrollBars.Both

        ' **** SECCIÓN 3: ESTILOS VISUALES MEJORADOS ****
        MGrid.DefaultCellStyle.Font = New System.Drawing.Font("Segoe UI", 9)

        ' **** OPTIMIZACIÓN: Cache de fuentes para evitar crear objetos nuevos en Paint ****
        If _fontItalic Is Nothing Then _fontItalic = New System.Drawing.Font(MGrid.DefaultCellStyle.Font, FontStyle.Italic)
        ' The italic and bold fonts are created only once and kept in fields across
        ' reconfigurations.
        If _fontBold Is Nothing Then _fontBold = New System.Drawing.Font(MGrid.DefaultCellStyle.Font, FontStyle.Bold)

        MGrid.DefaultCellStyle.ForeColor = System.Drawing.Color.FromArgb(64, 64, 64)
        MGrid.DefaultCellStyle.BackColor = System.Drawing.Color.White
        MGrid.DefaultCellStyle.SelectionBackColor = System.Drawing.Color.FromArgb(200, 230, 255)
        MGrid.DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black

        ' Encabezados
        MGrid.ColumnHeadersDefaultCellStyle.Font = New System.Drawing.Font("Segoe UI", 9, FontStyle.Bold)
        MGrid.ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.FromArgb(240, 240, 240)
        MGrid.ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.FromArgb(64, 64, 64)
        MGrid.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        ' Header colours only take effect once visual styles are turned off for the headers.
        MGrid.EnableHeadersVisualStyles = False

        ' Bordes y líneas
        MGrid.GridColor = System.Drawing.Color.FromArgb(220, 220, 220)
        MGrid.CellBorderStyle = DataGridViewCellBorderStyle.SingleHorizontal
        MGrid.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
        MGrid.RowHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single

        ' Alto de fila
        MGrid.RowTemplate.Height = 28

        ' **** SECCIÓN 4: DEFINIR COLUMNAS ESPECÍFICAS ****
        ConfigurarColumnasEspecificas()

        ' **** CLAVE ABSOLUTA: Re-agregar manejadores de eventos ****
        AddHandlersGrid()
        ' Reapplies the layout that was suspended at the start, now with the handlers attached.
        MGrid.ResumeLayout(True)

    End Sub

    ''' <summary>
    ''' Detaches the same 14 handlers that AddHandlersGrid attaches. Both lists must stay identical,
    ''' or a handler would be duplicated or left behind on the next rebuild.
    ''' </summary>
    Private Sub RemoveHandlersGrid()
        RemoveHandler MGrid.CellFormatting, AddressOf MGrid_CellFormatting
        RemoveHandler MGrid.CellValidating, AddressOf MGrid_CellValidating
        RemoveHandler MGrid.EditingControlShowing, AddressOf MGrid_EditingControlShowing
        RemoveHandler MGrid.DataError, AddressOf MGrid_DataError
        RemoveHandler MGrid.RowPostPaint, AddressOf MGrid_RowPostPaint
        RemoveHandler MGrid.RowsAdded, AddressOf MGrid_RowsAdded
        RemoveHandler MGrid.RowsRemoved, AddressOf MGrid_RowsRemoved
        RemoveHandler MGrid.CellEndEdit, AddressOf MGrid_CellEndEdit
        RemoveHandler MGrid.KeyDown, AddressOf MGrid_KeyDown
        RemoveHandler MGrid.KeyUp, AddressOf MGrid_KeyUp
        RemoveHandler MGrid.CurrentCellDirtyStateChanged, AddressOf MGrid_CurrentCellDirtyStateChanged
        RemoveHandler MGrid.CellLeave, AddressOf MGrid_CellLeave
        RemoveHandler MGrid.CellEnter, AddressOf MGrid_CellEnter
        RemoveHandler MGrid.CellContentClick, AddressOf MGrid_CellContentClick
    End Sub


    ''' <summary>
    ''' Called only after the columns exist, so handlers never see the empty column collection.
    ''' </summary>
    Private Sub AddHandlersGrid()
        AddHandler MGrid.CellFormatting, AddressOf MGrid_CellFormatting
        AddHandler MGrid.CellValidating, AddressOf MGrid_CellValidating
        AddHandler MGrid.EditingControlShowing, AddressOf MGrid_EditingControlShowing
        AddHandler MGrid.DataError, AddressOf MGrid_DataError
        AddHandler MGrid.RowPostPaint, AddressOf MGrid_RowPostPaint
        AddHandler MGrid.RowsAdded, AddressOf MGrid_RowsAdded
        AddHandler MGrid.RowsRemoved, AddressOf MGrid_RowsRemoved
        AddHandler MGrid.CellEndEdit, AddressOf MGrid_CellEndEdit
        AddHandler MGrid.KeyDown, AddressOf MGrid_KeyDown
        AddHandler MGrid.KeyUp, AddressOf MGrid_KeyUp
        AddHandler MGrid.CurrentCellDirtyStateChanged, AddressOf MGrid_CurrentCellDirtyStateChanged
        AddHandler MGrid.CellLeave, AddressOf MGrid_CellLeave
        AddHandler MGrid.CellEnter, AddressOf MGrid_CellEnter
        AddHandler MGrid.CellContentClick, AddressOf MGrid_CellContentClick
    End Sub

#End Region

#Region "Columnas del grid"

    ''' <summary>
    ''' Columns are added in a fixed order, giving positions 0 to 11. Inserting or moving an Add
    ''' here shifts every later column index.
    ''' </summary>
    Private Sub ConfigurarColumnasEspecificas()
        ' **** ORDEN EXACTO - Índices críticos ****
        ' Índice 0: Secuencia
        Dim colSecuencia As New DataGridViewTextBoxColumn()
        colSecuencia.Name = "Secuencia"
        colSecuencia.HeaderText = "SEC"
        colSecuencia.Width = 40
        ' Sequence, type id and supplier id are hidden, but they still hold values the grid logic
        ' reads and writes.
        colSecuencia.Visible = False
        MGrid.Columns.Add(colSecuencia)

        ' Índice 1: TipoDoc - TextBox (para autocompletar)
        Dim colTipoDoc As New DataGridViewTextBoxColumn()
        colTipoDoc.Name = "TipoDoc"
        colTipoDoc.HeaderText = "TIPO DOCUMENTO"
        colTipoDoc.Width = 200
        colTipoDoc.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        MGrid.Columns.Add(colTipoDoc)

        ' Índice 2: IdTipoDoc (oculta)
        Dim colIdTipoDoc As New DataGridViewTextBoxColumn()
        colIdTipoDoc.Name = "IdTipoDoc"
        colIdTipoDoc.HeaderText = "ID TIPO"
        colIdTipoDoc.Width = 40
        colIdTipoDoc.Visible = False
        MGrid.Columns.Add(colIdTipoDoc)

        ' Índice 3: NumeroDoc
        Dim colNumeroDoc As New DataGridViewTextBoxColumn()
        colNumeroDoc.Name = "NumeroDoc"
        colNumeroDoc.HeaderText = "NÚMERO DOCUMENTO"
        colNumeroDoc.Width = 150
        MGrid.Columns.Add(colNumeroDoc)

        ' Índice 4: IdProveedor (oculta)
        Dim colIdProveedor As New DataGridViewTextBoxColumn()
        colIdProveedor.Name = "IdProveedor"
        colIdProveedor.HeaderText = "ID PROV"
        colIdProveedor.Width = 40
        colIdProveedor.Visible = False
        MGrid.Columns.Add(colIdProveedor)

        ' Índice 5: Proveedor
        Dim colProveedor As New DataGridViewTextBoxColumn()
        colProveedor.Name = "Proveedor"
        colProveedor.HeaderText = "PROVEEDOR"
        colProveedor.Width = 300
        MGrid.Columns.Add(colProveedor)

        ' Índice 6: Monto
        Dim colMonto As New DataGridViewTextBoxColumn()
        colMonto.Name = "Monto"
        colMonto.HeaderText = "MONTO"
        colMonto.Width = 100
        colMonto.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        ' N2 only changes how the amount is displayed; the stored cell value is unchanged.
        colMonto.DefaultCellStyle.Format = "N2"
        colMonto.DefaultCellStyle.Font = New System.Drawing.Font("Segoe UI", 9, FontStyle.Bold)
        colMonto.DefaultCellStyle.ForeColor = System.Drawing.Color.FromArgb(0, 100, 0)
        MGrid.Columns.Add(colMonto)

        ' Índice 7: CECO
        Dim colCECO As New DataGridViewTextBoxColumn()
        colCECO.Name = "CECO"
        colCECO.HeaderText = "CENTRO COSTO"
        colCECO.Width = 260
        colCECO.MinimumWidth = 200
        MGrid.Columns.Add(colCECO)

        ' Índice 8: FechaOperacion (fecha en que se gastó el dinero)
        Dim colFecOp As New DataGridViewTextBoxColumn()
        colFecOp.Name = "FechaOperacion"
        colFecOp.HeaderText = "FEC. OPERACIÓN"
        colFecOp.Width = 130
        colFecOp.MinimumWidth = 110
        ' The dd/MM/yyyy format applies only when the cell holds a DateTime. Text values are shown
        ' as typed.
        colFecOp.DefaultCellStyle.Format = "dd/MM/yyyy"
        colFecOp.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        MGrid.Columns.Add(colFecOp)

        ' Índice 9: Referencia (Observaciones manuales: para qué es el dinero)
        Dim colReferencia As New DataGridViewTextBoxColumn()
        colReferencia.Name = "Referencia"
        colReferencia.HeaderText = "REFERENCIA"
        colReferencia.Width = 180
        colReferencia.MinimumWidth = 140
        MGrid.Columns.Add(colReferencia)

        ' Tab navega entre celdas
        MGrid.StandardTab = False

        ' Índice 10: Descripcion (se expande automáticamente)
        Dim colDescripcion As New DataGridViewTextBoxColumn()
        colDescripcion.Name = "Descripcion"
        colDescripcion.HeaderText = "DESCRIPCIÓN *"
        ' With the grid's AutoSizeColumnsMode set to None, only this column stretches to use
        ' leftover width.
        colDescripcion.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        colDescripcion.MinimumWidth = 200
        MGrid.Columns.Add(colDescripcion)

        ' Índice 11: Acciones
        Dim colAcciones As New DataGridViewButtonColumn()
        colAcciones.Name = "Acciones"
        colAcciones.HeaderText = "ACCIONES"
        colAcciones.Width = 80
        colAcciones.Text = "Eliminar"
        ' Every button shows "Eliminar" whatever the cell value; clicks are handled through
        ' CellContentClick.
        colAcciones.UseColumnTextForButtonValue = True
        colAcciones.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        colAcciones.DefaultCellStyle.BackColor = System.Drawing.Color.FromArgb(220, 53, 69)
        colAcciones.DefaultCellStyle.ForeColor = System.Drawing.Color.White
        ' Button cells show their BackColor only with the flat style.
        colAcciones.FlatStyle = FlatStyle.Flat
        MGrid.Columns.Add(colAcciones)

        ' **** ESTILO PARA FILAS ****
        MGrid.AlternatingRowsDefaultCellStyle.BackColor = System.Drawing.Color.FromArgb(248, 248, 255)

    End Sub

#End Region

#Region "Carga de catálogos"

    ' ******** CARGAR PROVEEDORES *********
    Private Sub CargarProveedores()
        Try
            Dim sql = "SELECT id_proveedor, codigo_proveedor, nombre FROM tbl_oc_proveedores WHERE activo = 1 ORDER BY nombre"

            Dim ds As DataSet = BDTools.CargaDS(sql)

            ' A null or table-less result leaves the existing lists untouched and still loads the
            ' frequent-supplier names.
            If ds Is Nothing OrElse ds.Tables.Count = 0 Then
                CargarProveedoresFrecuentes()
                Return
            End If

            ' All three supplier lists are cleared, including the frequent list that
            ' CargarProveedoresFrecuentes refills at the end.
            _listaProveedores.Clear()
            _autoCompleteProveedores.Clear()
            _proveedoresFrecuentes.Clear()

            For Each dr As DataRow In ds.Tables(0).Rows
                Dim proveedor As New ProveedorCache()
                ' A NULL id throws here, which jumps to the catch and leaves the lists partly
                ' filled.
                proveedor.Id = Convert.ToInt32(dr("id_proveedor"))
                proveedor.Codigo = dr("codigo_proveedor").ToString()
                proveedor.Nombre = dr("nombre").ToString()

                _listaProveedores.Add(proveedor)
                _autoCompleteProveedores.Add(proveedor.Nombre)
            Next

            ' CRÍTICO: Indexar proveedores
            IndexarProveedores()
            CargarProveedoresFrecuentes()

        Catch ex As Exception
            EventLogHelper.LogError("CajaChica: error al cargar proveedores", ex)
            ' On failure the frequent names are still loaded so the grid has some supplier
            ' suggestions.
            CargarProveedoresFrecuentes()
        End Try
    End Sub

    ' ============ FUNCIÓN AUXILIAR: CargarProveedoresFrecuentes ============
    Private Sub CargarProveedoresFrecuentes()
        Try
            ' Pulls up to 50 distinct, non-blank supplier names from past detail rows in
            ' alphabetical order.
            Dim sql = "SELECT DISTINCT proveedor FROM tbl_cajachicad WHERE proveedor IS NOT NULL AND TRIM(proveedor) <> '' ORDER BY proveedor LIMIT 50"

            Dim ds As DataSet = BDTools.CargaDS(sql)

            If ds Is Nothing OrElse ds.Tables.Count = 0 Then Return

            For Each dr As DataRow In ds.Tables(0).Rows
                Dim prov = dr("proveedor").ToString().Trim()
                ' Values are trimmed before the check, so names that differ only by surrounding
                ' spaces collapse into one entry. The check also covers names left from an earlier
                ' call when the list was not cleared.
                If Not _proveedoresFrecuentes.Contains(prov) Then
                    _proveedoresFrecuentes.Add(prov)
                End If
            Next
        Catch ex As Exception
            EventLogHelper.LogError("CajaChica: error al cargar proveedores frecuentes", ex)
        End Try
    End Sub

    ' ============ FUNCIÓN AUXILIAR: CargarCentrosCosto ============
    Private Sub CargarCentrosCosto()
        Try
            Dim sql = "SELECT id, Descripcion FROM tbl_ccosto WHERE Estado=1 ORDER BY id"

            Dim ds As DataSet = BDTools.CargaDS(sql)

            ' A missing result leaves the previous cost-centre list in place.
            If ds Is Nothing OrElse ds.Tables.Count = 0 Then Return

            ' Llenar lista de centros de costo - ID - Descripcion y Descripcion
            _listaCentrosCosto.Clear()

            For Each dr As DataRow In ds.Tables(0).Rows
                Dim idCeco = If(dr.IsNull("id"), "", dr("id").ToString().Trim())
                Dim descripcion = If(dr.IsNull("Descripcion"), "", dr("Descripcion").ToString().Trim())

                ' Rows without an id are skipped, even when they have a description.
                If String.IsNullOrEmpty(idCeco) Then Continue For

                ' Each centre adds two entries. For example, id "101" with description "ADMIN"
                ' adds "101 - ADMIN" and "ADMIN", while a centre with no description adds just
                ' "101".
                Dim cecoFormato = If(String.IsNullOrEmpty(descripcion), idCeco, $"{idCeco} - {descripcion}")
                If Not _listaCentrosCosto.Contains(cecoFormato) Then
                    _listaCentrosCosto.Add(cecoFormato)
                End If
                ' Descriptions shared by several centres are added only once, alongside each
                ' centre's combined entry.
                If Not String.IsNullOrEmpty(descripcion) AndAlso Not _listaCentrosCosto.Contains(descripcion) Then
                    _listaCentrosCosto.Add(descripcion)
                End If
            Next
        Catch ex As Exception
            ' Errors are logged only, and the list may keep the entries added before the failure.
            EventLogHelper.LogError("CargarCentrosCosto", ex)
        End Try
    End Sub

#End Region

End Class
