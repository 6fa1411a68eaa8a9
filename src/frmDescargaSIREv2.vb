' Lets the user pick one of the last twelve monthly periods, download that period's purchase
' proposal through SunatSireApiClient, import it, and show the stored rows from
' tbl_sire_propuesta_compras in a SourceGrid. After a successful import, suppliers found in the
' period are created or updated from RUC lookups. The grid can then be exported to an .xlsx file,
' or walked row by row to build DocumentoCompraModel records that are enriched from the SUNAT CPE
' query, its XML/CDR downloads or local XML files, and saved through DocumentoCompraRepository.
' _headers and _columns are parallel arrays that drive the grid layout, the SELECT list and the
' export, and the XML/CDR handler reads grid cells by their fixed column index. The download runs
' on a worker thread and reaches the UI through Invoke, AgregarLog marshals itself, and the
' download, export and XML/CDR handlers bracket their work with SetUiBusy(True/False).
Imports SourceGrid

Partial Public Class frmDescargaSIREv2

    ''' <summary>
    ''' Grid header captions; entry i labels grid column i, which shows database column _columns(i).
    ''' </summary>
    Private ReadOnly _headers() As String

    ''' <summary>
    ''' Database column names in the same order as _headers (both hold 41 entries). They are joined
    ''' to form the SELECT list, and their positions are the grid column indices read by
    ''' btnDescargarXmlCdr_Click and ConstruirHojaPropuesta, so reordering either array shifts those
    ''' indices.
    ''' </summary>
    Private ReadOnly _columns() As String

    ''' <summary>
    ''' Path of the last downloaded file, set by the download worker. btnAbrirCarpeta_Click opens
    ''' its folder, and while this is empty it falls back to the Temp folder under the startup path.
    ''' </summary>
    Private _ultimaRuta As String = ""

    Public Sub New()

        _headers = {"RUC Empresa", "Razón Social Empresa", "Período",
                    "CAR SUNAT", "Fec. Emisión", "Fec. Vcto.", "Tipo CP",
                    "Serie CDP", "Año", "Nro CP Inicial", "Nro CP Final",
                    "Tipo Doc.", "Nro Doc.", "Razón Social Proveedor",
                    "BI Grav. DG", "IGV DG", "BI Grav. DGNG", "IGV DGNG",
                    "BI Grav. DNG", "IGV DNG", "Valor Adq. NG", "ISC",
                    "ICBPER", "Otros Trib.", "Total CP", "Moneda", "T.C.",
                    "Fec. Em. Doc. Mod.", "Tipo CP Mod.", "Serie CP Mod.",
                    "Cód. DAM/DSI", "Nro CP Mod.", "Clasif.", "Id Proy.",
                    "% Part.", "IMB", "Car. Orig.", "Detracción", "Tipo Nota",
                    "Est. Comp.", "INCAL"}

        _columns = {"ruc_empresa", "razon_social_empresa", "periodo",
                    "car_sunat", "fecha_emision", "fecha_vcto_pago", "tipo_cp",
                    "serie_cdp", "anio", "nro_cp_inicial", "nro_cp_final",
                    "tipo_doc_identidad", "nro_doc_identidad",
                    "razon_social_proveedor",
                    "bi_gravado_dg", "igv_ipm_dg", "bi_gravado_dgng",
                    "igv_ipm_dgng", "bi_gravado_dng", "igv_ipm_dng",
                    "valor_adq_ng", "isc", "icbper", "otros_trib_cargos",
                    "total_cp", "moneda", "tipo_cambio",
                    "fec_emision_doc_mod", "tipo_cp_modificado",
                    "serie_cp_modificado", "cod_dam_dsi", "nro_cp_modificado",
                    "clasif_bss_sss", "id_proyecto_operadores", "porc_part",
                    "imb", "car_orig_ind_e_i", "detraccion", "tipo_nota",
                    "est_comp", "incal"}

        InitializeComponent()
        ' Periods must be loaded and the grid sized after InitializeComponent has created
        ' cmbPeriodo and sgPropuesta.
        CargarPeriodos()
        ConfigurarSourceGrid()
        FormIconHelper.AplicarEmojiComoIcono(Me, "📋", 32)
    End Sub

    ''' <summary>
    ''' Fills the period combo with the current month and the eleven before it, newest first, each
    ''' as the year followed by a two-digit month, and preselects the current one.
    ''' </summary>
    Private Sub CargarPeriodos()
        cmbPeriodo.Items.Clear()
        Dim anioActual As Integer = DateTime.Today.Year
        Dim mes As Integer = DateTime.Today.Month
        For i As Integer = 0 To 11
            Dim m As Integer = mes - i
            Dim a As Integer = anioActual
            ' Months that fall at or below zero wrap into the previous year: with the current
            ' month 3, i = 4 gives m = -1, which becomes 11 with the year reduced by one.
            If m <= 0 Then
                m += 12
                a -= 1
            End If
            cmbPeriodo.Items.Add($"{a}{m:D2}")
        Next
        If cmbPeriodo.Items.Count > 0 Then cmbPeriodo.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Sizes the grid to a single header row with one column per header, and builds the cell views
    ''' that CargarGrilla applies to data rows.
    ''' </summary>
    Private Sub ConfigurarSourceGrid()
        sgPropuesta.Redim(1, _headers.Length)
        ' Marking row 0 as fixed keeps the header visible, and is why row 0 is treated as the
        ' header everywhere else.
        sgPropuesta.FixedRows = 1

        sgPropuesta.BorderStyle = BorderStyle.FixedSingle
        ' This keeps the Row selection mode set in the designer.
        sgPropuesta.SelectionMode = SourceGrid.GridSelectionMode.Row

        Dim cellNormal As New SourceGrid.Cells.Views.Cell With {
            .BackColor = Color.White,
            .ForeColor = Color.Black,
            .Font = New Font("Segoe UI", 8.25F)
        }

        Dim cellAlternate As New SourceGrid.Cells.Views.Cell With {
            .BackColor = Color.FromArgb(240, 240, 240),
            .ForeColor = Color.Black,
            .Font = New Font("Segoe UI", 8.25F)
        }

        Dim headerView As New SourceGrid.Cells.Views.ColumnHeader With {
            .BackColor = Me.BackColor,
            .ForeColor = Color.Black,
            .Font = New Font("Segoe UI", 9.0F, FontStyle.Bold),
            .TextAlignment = DevAge.Drawing.ContentAlignment.MiddleCenter
        }

        For i As Integer = 0 To _headers.Length - 1
            Dim col As New SourceGrid.Cells.ColumnHeader(_headers(i)) With {
                .View = headerView
            }
            sgPropuesta(0, i) = col
        Next

        ' The two data-row views are parked in the grid's Tag as an anonymous object. CargarGrilla
        ' reads them back through late binding, so renaming ViewNormal or ViewAlternate here
        ' requires the same change there.
        sgPropuesta.Tag = New With {.ViewNormal = cellNormal, .ViewAlternate = cellAlternate}
    End Sub

    ''' <summary>
    ''' Reads every row of the period from tbl_sire_propuesta_compras, ordered by emission date, and
    ''' converts each value to text. It then rebuilds the grid with one header row plus one row per
    ''' record.
    ''' </summary>
    Private Sub CargarGrilla(periodo As String)
        AgregarLog($"Cargando grilla para período: {periodo}")

        Try
            Using conn As MySql.Data.MySqlClient.MySqlConnection = DatabaseHelper.GetConnection()
                conn.Open()

                ' The column list is built from _columns, so grid column c holds reader ordinal c;
                ' the period itself goes in as the @p parameter.
                Dim sql As String = $"SELECT {String.Join(",", _columns)} " &
                    "FROM tbl_sire_propuesta_compras WHERE periodo = @p ORDER BY fecha_emision"
                AgregarLog($"SQL: {sql}")

                Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sql, conn)
                    cmd.Parameters.AddWithValue("@p", periodo)

                    Using reader As MySql.Data.MySqlClient.MySqlDataReader = cmd.ExecuteReader()
                        ' All rows are buffered first so the grid is resized only once, to the
                        ' exact row count.
                        Dim filas As New List(Of String())()

                        While reader.Read()
                            Dim valores(_columns.Length - 1) As String

                            For i As Integer = 0 To _columns.Length - 1
                                ' Database NULLs become empty strings and other values use their
                                ' ToString text, which is what the export and the XML/CDR handler
                                ' later parse back.
                                valores(i) = If(reader.IsDBNull(i), "", reader.GetValue(i).ToString())
                            Next

                            filas.Add(valores)
                        End While

                        ' If the Tag lacks the views, cells are created with their default view
                        ' instead.
                        Dim cellTagData As Object = sgPropuesta.Tag
                        Dim cellNormal As SourceGrid.Cells.Views.Cell = Nothing
                        Dim cellAlternate As SourceGrid.Cells.Views.Cell = Nothing

                        If cellTagData IsNot Nothing Then
                            cellNormal = cellTagData.ViewNormal
                            cellAlternate = cellTagData.ViewAlternate
                        End If

                        ' The extra row is for the header. With zero records the grid keeps only
                        ' the header row, which the export and XML/CDR handlers detect through
                        ' RowsCount <= 1.
                        sgPropuesta.Redim(filas.Count + 1, _headers.Length)
                        sgPropuesta.FixedRows = 1

                        ' The header cells are written again after the Redim, in the same style as
                        ' ConfigurarSourceGrid.
                        Dim headerView As New SourceGrid.Cells.Views.ColumnHeader With {
                            .BackColor = Me.BackColor,
                            .ForeColor = Color.Black,
                            .Font = New Font("Segoe UI", 9.0F, FontStyle.Bold),
                            .TextAlignment = DevAge.Drawing.ContentAlignment.MiddleCenter
                        }

                        For i As Integer = 0 To _headers.Length - 1
                            Dim col As New SourceGrid.Cells.ColumnHeader(_headers(i)) With {
                                .View = headerView
                            }
                            sgPropuesta(0, i) = col
                        Next

                        For r As Integer = 0 To filas.Count - 1
                            ' r counts data rows from zero, so grid rows 2, 4, 6… (r = 1, 3, 5…)
                            ' get the shaded view and the rest get the white one.
                            Dim esAlternativa As Boolean = (r Mod 2 = 1)

                            For c As Integer = 0 To _columns.Length - 1
                                Dim cell As New SourceGrid.Cells.Cell(filas(r)(c))

                                If cellNormal IsNot Nothing AndAlso cellAlternate IsNot Nothing Then
                                    cell.View = If(esAlternativa, cellAlternate, cellNormal)
                                End If

                                sgPropuesta(r + 1, c) = cell
                            Next
                        Next

                        sgPropuesta.AutoSizeCells()

                        MostrarMensaje($"{filas.Count} registros cargados.", True)
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' Any failure, including a connection error, is logged and shown; if it happens before
            ' the Redim, the grid keeps its previous content.
            AgregarLog("Error al cargar grilla: " & ex.Message)
            MostrarMensaje("Error al cargar grilla: " & ex.Message, False)
        End Try
    End Sub


    ''' <summary>
    ''' Loads the grid for the selected period from data already imported and switches to the grid
    ''' tab; no download takes place.
    ''' </summary>
    Private Sub btnVerGrilla_Click(sender As Object, e As EventArgs) Handles btnVerGrilla.Click
        If cmbPeriodo.SelectedItem Is Nothing Then
            MostrarMensaje("Seleccione un período.", False)
            Return
        End If

        CargarGrilla(cmbPeriodo.SelectedItem.ToString())
        tabMain.SelectedTab = tabGrilla
    End Sub


    ''' <summary>
    ''' Starts the whole pipeline on a worker thread: download the period file, import it, enrich
    ''' suppliers, then reload the grid. The click returns at once, and the UI stays busy until one
    ''' of the exit paths below calls SetUiBusy(False) through Invoke.
    ''' </summary>
    Private Sub btnDescargar_Click(sender As Object, e As EventArgs) Handles btnDescargar.Click
        If cmbPeriodo.SelectedItem Is Nothing Then
            MostrarMensaje("Seleccione un período.", False)
            Return
        End If

        Dim periodo As String = cmbPeriodo.SelectedItem.ToString()
        SetUiBusy(True)
        AgregarLog($"Iniciando descarga para período {periodo}...")

        ' This progress callback runs on the worker thread, which works because AgregarLog
        ' marshals itself to the UI thread.
        Dim progreso As Action(Of String) = Sub(msg) AgregarLog(msg)

        ' The returned task is not awaited and exceptions are handled inside the lambda. Because
        ' the lambda runs on a thread-pool thread, every control it touches apart from the log
        ' goes through Invoke.
        Task.Run(Async Function()
                     Try
                         Dim descargaResult = Await Global.RalraLio.JalraLia _
                             .SunatSireApiClient.ObtenerInstancia() _
                             .DescargarPropuestaCompletaAsync(periodo, progreso, Nothing)

                         ' A failed download stops the pipeline before import. The busy state is
                         ' cleared inside this Invoke because the Return skips the final block.
                         If Not descargaResult.Exitoso Then
                             Invoke(Sub()
                                        AgregarLog("ERROR descarga: " & descargaResult.MensajeError)
                                        MostrarMensaje("Error en descarga: " & descargaResult.MensajeError, False)
                                        SetUiBusy(False)
                                    End Sub)
                             Return
                         End If

                         ' Assigned on the worker thread and read later by btnAbrirCarpeta_Click
                         ' on the UI thread.
                         _ultimaRuta = descargaResult.RutaArchivo
                         Invoke(Sub()
                                    AgregarLog($"Archivo descargado: {descargaResult.NombreArchivo} ({FormatBytes(descargaResult.TamanioBytes)})")
                                End Sub)

                         ' Created on the worker thread, so progress messages are posted without
                         ' the UI context; AgregarLog's own marshalling delivers them to the log.
                         Dim progresoImportacion As New Progress(Of String)(Sub(msg) AgregarLog(msg))
                         Dim importResult = Await Global.RalraLio.JalraLia.SirePropuestaImportador.ImportarAsync(
                             descargaResult.RutaArchivo, periodo, progresoImportacion)

                         ' Supplier enrichment runs only after a successful import. Its errors are
                         ' caught separately, so a failure there still lets the grid load below.
                         If importResult.Exitoso Then
                             Try
                                 Dim enr = Await EnriquecerProveedoresDesdeSireAsync(periodo, progreso)
                                 Invoke(Sub()
                                            ' Item1, Item2 and Item3 are the new, SUNAT-updated
                                            ' and unanswered supplier counts returned by
                                            ' EnriquecerProveedoresDesdeSireAsync.
                                            AgregarLog($"Proveedores: {enr.Item1} creado(s), {enr.Item2} enriquecido(s) con SUNAT, {enr.Item3} sin respuesta.")
                                        End Sub)
                             Catch exEnr As Exception
                                 Invoke(Sub()
                                            AgregarLog("ERROR proveedores: " & exEnr.Message)
                                        End Sub)
                             End Try
                         End If

                         ' Invoke is synchronous, so CargarGrilla runs on the UI thread and the
                         ' worker waits until the grid is rebuilt and the busy state is cleared.
                         Invoke(Sub()
                                    If importResult.Exitoso Then
                                        MostrarMensaje($"Completado: {importResult.FilasImportadas} filas importadas.", True)
                                        CargarGrilla(periodo)
                                        tabMain.SelectedTab = tabGrilla
                                    Else
                                        AgregarLog("ERROR importación: " & importResult.MensajeError)
                                        MostrarMensaje("Error en importación: " & importResult.MensajeError, False)
                                    End If
                                    SetUiBusy(False)
                                End Sub)

                     Catch ex As Exception
                         ' Catches anything thrown by the API client or importer calls and still
                         ' releases the busy state.
                         Invoke(Sub()
                                    AgregarLog("ERROR: " & ex.Message)
                                    MostrarMensaje("Error: " & ex.Message, False)
                                    SetUiBusy(False)
                                End Sub)
                     End Try
                 End Function)
    End Sub


    ''' <summary>
    ''' Opens the folder of the last downloaded file in Explorer, or the Temp folder under the
    ''' application path when nothing has been downloaded since the form was created.
    ''' </summary>
    Private Sub btnAbrirCarpeta_Click(sender As Object, e As EventArgs) Handles btnAbrirCarpeta.Click
        Dim carpeta As String = If(String.IsNullOrEmpty(_ultimaRuta),
            IO.Path.Combine(Application.StartupPath, "Temp"),
            IO.Path.GetDirectoryName(_ultimaRuta))

        If IO.Directory.Exists(carpeta) Then
            Process.Start("explorer.exe", carpeta)
        Else
            MostrarMensaje("La carpeta no existe: " & carpeta, False)
        End If
    End Sub


    ''' <summary>
    ''' Toggles the download and grid buttons and shows a marquee bar while busy. It touches
    ''' controls directly, so callers on a worker thread wrap it in Invoke.
    ''' </summary>
    Private Sub SetUiBusy(busy As Boolean)
        btnDescargar.Enabled = Not busy
        btnVerGrilla.Enabled = Not busy
        progressBar.Visible = busy
        progressBar.Style = If(busy, ProgressBarStyle.Marquee, ProgressBarStyle.Blocks)
    End Sub

    ''' <summary>
    ''' Appends a timestamped line to the log, coloured by keywords in the message. Calls from other
    ''' threads are re-posted to the UI thread with Invoke, so it can be called from anywhere.
    ''' </summary>
    Private Sub AgregarLog(mensaje As String)
        If txtLog.InvokeRequired Then
            txtLog.Invoke(Sub() AgregarLog(mensaje))
        Else
            Dim linea As String = $"[{DateTime.Now:HH:mm:ss}] {mensaje}{Environment.NewLine}"

            Dim colorLinea As Color
            Dim s As String = mensaje.ToLowerInvariant()

            ' The first matching rule wins, so order matters. "Error en descarga: …" contains both
            ' "error" and "descarga" and is shown in crimson, while "Archivo descargado: …"
            ' matches "descarga" and is shown in dark blue.
            If s.Contains("error") OrElse s.Contains("fallo") OrElse s.Contains("fallido") Then
                colorLinea = Color.Crimson
            ElseIf s.Contains("completad") OrElse s.Contains("importación completada") OrElse s.Contains("terminado") Then
                colorLinea = Color.DarkGreen
            ElseIf s.Contains("descargando") OrElse s.Contains("descarga") OrElse s.Contains("archivo descargado") Then
                colorLinea = Color.DarkBlue
            ElseIf s.Contains("ticket") OrElse s.Contains("5.3") Then
                colorLinea = Color.DarkSlateGray
            ElseIf s.Contains("intento") OrElse s.Contains("en proceso") Then
                colorLinea = Color.DarkOrange
            Else
                colorLinea = Color.FromArgb(30, 30, 30)
            End If

            ' Placing a zero-length selection at the end and setting its colour makes the appended
            ' text take that colour. Restoring ForeColor afterwards keeps later appends from
            ' inheriting it.
            txtLog.SelectionStart = txtLog.TextLength
            txtLog.SelectionLength = 0
            txtLog.SelectionColor = colorLinea

            txtLog.AppendText(linea)

            txtLog.SelectionColor = txtLog.ForeColor

            txtLog.ScrollToCaret()
        End If
    End Sub

    ''' <summary>
    ''' Sets the status label in green or red. It touches the label directly, so it must run on the
    ''' UI thread.
    ''' </summary>
    Private Sub MostrarMensaje(mensaje As String, exitoso As Boolean)
        lblResultado.Text = mensaje
        lblResultado.ForeColor = If(exitoso, Color.Green, Color.Red)
    End Sub

    ''' <summary>
    ''' Uses integer division, so values are truncated: 1536 bytes gives "1 KB" and 1048575 bytes
    ''' gives "1023 KB".
    ''' </summary>
    Private Shared Function FormatBytes(bytes As Long) As String
        If bytes < 1024 Then Return $"{bytes} B"
        If bytes < 1024 * 1024 Then Return $"{bytes \ 1024} KB"
        Return $"{bytes \ (1024 * 1024)} MB"
    End Function

    ''' <summary>
    ''' Database columns whose cells ConstruirHojaPropuesta passes to XlsxHoja.InterpretarTexto
    ''' instead of writing them as plain text; names are compared case-insensitively.
    ''' </summary>
    Private Shared ReadOnly _columnasNumFecha As New HashSet(Of String)(
        StringComparer.OrdinalIgnoreCase) From {
        "fecha_emision", "fecha_vcto_pago", "fec_emision_doc_mod",
        "bi_gravado_dg", "igv_ipm_dg", "bi_gravado_dgng", "igv_ipm_dgng",
        "bi_gravado_dng", "igv_ipm_dng", "valor_adq_ng", "isc", "icbper",
        "otros_trib_cargos", "total_cp", "tipo_cambio", "porc_part", "imb"}

    ''' <summary>
    ''' Looks for an XML file named ruc-type-series-number and a matching CDR file with an "R-"
    ''' prefix, searching each folder and its subfolders in list order. The first folder with a hit
    ''' wins, and the XML and CDR searches are independent of each other.
    ''' </summary>
    Private Sub BuscarYAsignarXmlLocal(modelo As JalraLia.DocumentoCompraModel)
        ' The number is left-padded with zeros to eight digits: series F001 with number 123
        ' produces "...-F001-00000123". PadLeft does not truncate longer numbers.
        Dim identificador As String = $"{modelo.RucEmisor}-{modelo.TipoDocumento}-{modelo.Serie}-{modelo.Numero.PadLeft(8, "0"c)}"
        Dim carpetasBusqueda As String() = {
            IO.Path.Combine(Application.StartupPath, "XML"),
            IO.Path.Combine(Application.StartupPath, "XML_Sunat"),
            IO.Path.Combine(Application.StartupPath, "Comprobantes"),
            IO.Path.Combine(Application.StartupPath, "Temp", "Comprobantes"),
            "C:\SunatXML",
            "C:\Comprobantes"
        }

        For Each carpeta As String In carpetasBusqueda
            If Not IO.Directory.Exists(carpeta) Then Continue For

            Dim archivos As String() = IO.Directory.GetFiles(carpeta, $"{identificador}.xml", IO.SearchOption.AllDirectories)
            If archivos.Length > 0 Then
                ' The path, content and hash are set before parsing, so they remain even if
                ' parsing fails and the exception is swallowed.
                modelo.XmlFilePath = archivos(0)
                modelo.XmlContent = JalraLia.ComprobanteXmlParser.LeerXml(archivos(0))
                modelo.XmlHash = JalraLia.DocumentoCompraModel.CalcularHash(modelo.XmlContent)
                modelo.Origen = "LOCAL"
                Try
                    Dim parseado As JalraLia.DocumentoCompraModel = JalraLia.ComprobanteXmlParser.ParsearXmlDesdeTexto(modelo.XmlContent)
                    ' Parsed values replace the SIRE ones only when meaningful: a date later than
                    ' MinValue, a non-empty currency or a positive total. Detalles is replaced
                    ' unconditionally.
                    If parseado.FechaEmision > Date.MinValue Then modelo.FechaEmision = parseado.FechaEmision
                    If Not String.IsNullOrEmpty(parseado.Moneda) Then modelo.Moneda = parseado.Moneda
                    If parseado.Total > 0 Then modelo.Total = parseado.Total
                    modelo.Detalles = parseado.Detalles

                Catch
                End Try

                Exit For
            End If
        Next

        For Each carpeta As String In carpetasBusqueda
            If Not IO.Directory.Exists(carpeta) Then Continue For

            Dim archivos As String() = IO.Directory.GetFiles(carpeta, $"R-{identificador}.xml", IO.SearchOption.AllDirectories)
            If archivos.Length > 0 Then
                modelo.CdrFilePath = archivos(0)
                ' The CDR is read as raw text rather than through LeerXml.
                modelo.CdrContent = IO.File.ReadAllText(archivos(0))
                modelo.CdrHash = JalraLia.DocumentoCompraModel.CalcularHash(modelo.CdrContent)
                Try
                    ' The whole model is handed to ParsearCdr. Its exceptions are swallowed, so
                    ' the CDR path, content and hash set above remain.
                    JalraLia.ComprobanteXmlParser.ParsearCdr(modelo.CdrFilePath, modelo)
                Catch
                End Try
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes the rows currently shown in the grid to a timestamped .xlsx in the temp folder and
    ''' opens it with the spreadsheet application. It exports grid text, not a fresh database read.
    ''' </summary>
    Private Sub btnExportarExcel_Click(sender As Object, e As EventArgs) Handles btnExportarExcel.Click

        ' RowsCount <= 1 means only the header row exists.
        If sgPropuesta.RowsCount <= 1 Then
            MostrarMensaje("No hay datos para exportar. Por favor, cargue la grilla primero.", False)
            MessageBox.Show(
                "No hay datos para exportar." & vbCrLf &
                "Descargue y cargue un período primero.",
                "SIRE Exportar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Try
            SetUiBusy(True)
            AgregarLog("Iniciando exportación a Excel...")

            ' "SinPeriodo" appears in the file and sheet name when no period is selected.
            Dim periodo As String =
                If(cmbPeriodo.SelectedItem IsNot Nothing,
                   cmbPeriodo.SelectedItem.ToString(), "SinPeriodo")
            Dim nombre As String = $"SIRE_PropuestaCompras_{periodo}_{DateTime.Now:yyyyMMdd_HHmmss}.xlsx"
            Dim tempPath As String = IO.Path.Combine(IO.Path.GetTempPath(), nombre)

            Dim hoja As XlsxHoja = ConstruirHojaPropuesta(periodo)
            ' The path returned by GuardarXlsx replaces the one passed in, and is the one opened
            ' and logged.
            tempPath = XlsxWriter.GuardarXlsx(tempPath, New List(Of XlsxHoja) From {hoja})

            ExcelXmlExporter.OpenWithSpreadsheetApp(tempPath)

            AgregarLog($"Archivo generado: {IO.Path.GetFileName(tempPath)}")
            AgregarLog("Abriendo Excel...")
            ' RowsCount minus the header row gives the number of data rows.
            MostrarMensaje($"Excel exportado: {sgPropuesta.RowsCount - 1} filas", True)
            AgregarLog("✓ Exportación completada exitosamente")

        Catch ex As Exception
            AgregarLog($"ERROR al exportar: {ex.Message}")
            MostrarMensaje($"Error al exportar: {ex.Message}", False)
            MessageBox.Show(
                "Error al exportar a Excel:" & vbCrLf & ex.Message,
                "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            SetUiBusy(False)
        End Try
    End Sub


    ''' <summary>
    ''' Builds one sheet from the grid. Header captions become Encabezados, and each data row
    ''' becomes an object array in Filas, with number and date columns converted through
    ''' XlsxHoja.InterpretarTexto.
    ''' </summary>
    Private Function ConstruirHojaPropuesta(periodo As String) As XlsxHoja
        Dim hoja As New XlsxHoja("Propuesta " & periodo)

        Dim totalCols As Integer = sgPropuesta.ColumnsCount

        Dim esNumOFecha(totalCols - 1) As Boolean
        For c As Integer = 0 To totalCols - 1

            Dim celdaCab As SourceGrid.Cells.ICell = sgPropuesta(0, c)

            hoja.Encabezados.Add(If(celdaCab Is Nothing, "", celdaCab.DisplayText))
            ' Columns are classified by the _columns name at the same index; any column past the
            ' end of _columns is treated as text.
            esNumOFecha(c) = (c < _columns.Length AndAlso
                              _columnasNumFecha.Contains(_columns(c)))
        Next

        For fila As Integer = 1 To sgPropuesta.RowsCount - 1

            Dim valores(totalCols - 1) As Object

            For col As Integer = 0 To totalCols - 1

                Dim celda As SourceGrid.Cells.ICell = sgPropuesta(fila, col)
                ' A missing cell leaves Nothing at that position in the row array.
                If celda Is Nothing Then Continue For

                Dim txt As String = celda.DisplayText
                If esNumOFecha(col) Then
                    valores(col) = XlsxHoja.InterpretarTexto(txt)

                ElseIf Not String.IsNullOrEmpty(txt) Then
                    valores(col) = txt
                End If
            Next
            hoja.Filas.Add(valores)
        Next

        Return hoja
    End Function

    ''' <summary>
    ''' Splits the allowed-types text on commas, semicolons and spaces, skips empty pieces, and
    ''' left-pads each code to two characters: "1, 3;7" gives {"01", "03", "07"}. Longer codes are
    ''' kept as typed, and blank input gives an empty set.
    ''' </summary>
    Private Function ParsearTiposPermitidos(texto As String) As HashSet(Of String)
        Dim resultado As New HashSet(Of String)()
        If String.IsNullOrWhiteSpace(texto) Then Return resultado

        Dim partes As String() = texto.Split(","c, ";"c, " "c)
        For Each p As String In partes
            Dim t2 As String = p.Trim()
            If t2.Length > 0 Then resultado.Add(t2.PadLeft(2, "0"c))
        Next
        Return resultado
    End Function

    ''' <summary>
    ''' Handles each selected data row, or every row after confirmation, whose type passes the
    ''' filter. For each one it builds a DocumentoCompraModel from the grid cells and enriches it
    ''' from the SUNAT CPE query and its XML/CDR downloads, or from local files. It then saves the
    ''' model through DocumentoCompraRepository and counts the outcome for a final summary.
    ''' </summary>
    Private Async Sub btnDescargarXmlCdr_Click(sender As Object, e As EventArgs) Handles btnDescargarXmlCdr.Click
        If sgPropuesta.RowsCount <= 1 Then
            MostrarMensaje("No hay datos en la grilla. Descargue un período primero.", False)
            Return
        End If

        Dim rowsSeleccionadas As Integer() = sgPropuesta.Selection.GetSelectionRegion().GetRowsIndex()
        ' With no data row selected (row 0 is the header), the user is offered every row of the
        ' period.
        Dim sinSeleccion As Boolean = Not rowsSeleccionadas.Any(Function(r) r > 0)

        If sinSeleccion Then
            Dim respuesta As DialogResult = MessageBox.Show(
                $"No hay filas seleccionadas.{vbCrLf}" &
                $"¿Desea descargar los XML/CDR de los {sgPropuesta.RowsCount - 1} comprobantes del período?",
                "Descargar todos", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

            If respuesta <> DialogResult.Yes Then Return

            ' Enumerable.Range(1, n) yields grid rows 1 through RowsCount - 1, skipping the
            ' header.
            rowsSeleccionadas = Enumerable.Range(1, sgPropuesta.RowsCount - 1).ToArray()
        Else

            ' Row 0 is the header. The selection can include it, so it is dropped here.
            rowsSeleccionadas = rowsSeleccionadas.Where(Function(r) r > 0).ToArray()
        End If
        ' An empty or blank filter falls back to the fixed set of four type codes below.
        Dim tiposPermitidos As HashSet(Of String) = ParsearTiposPermitidos(txtTiposPermitidos.Text)
        If tiposPermitidos.Count = 0 Then
            tiposPermitidos = New HashSet(Of String) From {"01", "03", "07", "08"}
        End If
        Try
            SetUiBusy(True)
            AgregarLog($"Iniciando procesamiento de {rowsSeleccionadas.Length} comprobantes (filtro tipos: {String.Join(",", tiposPermitidos)})...")

            ' Each document is saved with the period shown in the combo at click time.
            Dim periodo As String = If(cmbPeriodo.SelectedItem?.ToString(), "")
            Dim registrados As Integer = 0
            Dim conXmlLocal As Integer = 0
            Dim errores As Integer = 0
            Dim omitidosPorTipo As Integer = 0
            Dim progreso As New Progress(Of String)(Sub(msg) AgregarLog(msg))

            For Each fila As Integer In rowsSeleccionadas

                ' Indices refer to _columns positions: 3 car_sunat, 6 tipo_cp, 7 serie_cdp and 9
                ' nro_cp_inicial. The indices below follow the same mapping: 0 and 1 are the
                ' company RUC and name, 4 the emission date, 13 the supplier name, 14, 15 and
                ' 21–24 amounts, 25 the currency and 26 the exchange rate.
                Dim carSunat As String = If(sgPropuesta(fila, 3)?.Value?.ToString(), "")
                Dim tipoDocSIRE As String = If(sgPropuesta(fila, 6)?.Value?.ToString(), "")
                Dim serieSIRE As String = If(sgPropuesta(fila, 7)?.Value?.ToString(), "")
                Dim nroSIRE As String = If(sgPropuesta(fila, 9)?.Value?.ToString(), "")

                Dim rucEmisor As String = ""
                ' The issuer RUC is taken as the first 11 characters of CAR SUNAT and must be all
                ' digits; otherwise the row is logged and skipped without changing any counter.
                If carSunat.Length >= 11 Then rucEmisor = carSunat.Substring(0, 11)
                If rucEmisor.Length <> 11 OrElse Not rucEmisor.All(Function(c) Char.IsDigit(c)) Then
                    AgregarLog($"⚠ Fila {fila}: CAR SUNAT '{carSunat}' sin RUC válido, se omite")
                    Continue For
                End If

                ' Rows lacking a type, series or number are skipped silently and are not counted.
                If String.IsNullOrEmpty(tipoDocSIRE) OrElse
                   String.IsNullOrEmpty(serieSIRE) OrElse
                   String.IsNullOrEmpty(nroSIRE) Then
                    Continue For
                End If

                ' The comparison is exact against the padded filter codes, so a grid type of "1"
                ' would not match "01".
                If Not tiposPermitidos.Contains(tipoDocSIRE) Then
                    omitidosPorTipo += 1
                    Continue For
                End If

                Try
                    Dim Docmodelo = New JalraLia.DocumentoCompraModel()
                    Docmodelo.RucEmisor = rucEmisor
                    Docmodelo.RazonSocialEmisor = If(sgPropuesta(fila, 13)?.Value?.ToString(), "")
                    Docmodelo.TipoDocumento = tipoDocSIRE
                    Docmodelo.Serie = serieSIRE
                    Docmodelo.Numero = nroSIRE
                    Docmodelo.RucReceptor = If(sgPropuesta(fila, 0)?.Value?.ToString(), "")
                    Docmodelo.RazonSocialReceptor = If(sgPropuesta(fila, 1)?.Value?.ToString(), "")
                    Docmodelo.Moneda = If(sgPropuesta(fila, 25)?.Value?.ToString(), "PEN")
                    Docmodelo.PeriodoSire = periodo
                    Docmodelo.UsuarioDescarga = Environment.UserName
                    Docmodelo.EstadoSunat = "SIRE"
                    Docmodelo.Origen = "SIRE"
                    Docmodelo.Observaciones = "Registrado desde propuesta SIRE"

                    Dim fechaStr As String = If(sgPropuesta(fila, 4)?.Value?.ToString(), "")
                    If Not String.IsNullOrEmpty(fechaStr) Then
                        Dim fecha As Date
                        ' Date.TryParse uses the current culture; an unparseable date leaves
                        ' FechaEmision at the model's default.
                        If Date.TryParse(fechaStr, fecha) Then Docmodelo.FechaEmision = fecha
                    End If

                    ' Parses a grid cell as Decimal with any number style under the invariant
                    ' culture, for example "1,234.50" gives 1234.50. A missing, empty or
                    ' unparseable cell returns 0.
                    Dim num = Function(col As Integer) As Decimal
                                  Dim valor As Decimal
                                  Return If(Decimal.TryParse(
                                                If(sgPropuesta(fila, col)?.Value?.ToString(), ""),
                                                Globalization.NumberStyles.Any,
                                                Globalization.CultureInfo.InvariantCulture,
                                                valor), valor, 0D)
                              End Function

                    Docmodelo.BaseImponibleGravada = num(14)
                    Docmodelo.Igv = num(15)
                    Docmodelo.Total = num(24)
                    Docmodelo.Isc = num(21)
                    Docmodelo.Icbper = num(22)
                    Docmodelo.OtrosCargos = num(23)

                    Dim tcStr As String = If(sgPropuesta(fila, 26)?.Value?.ToString(), "")
                    Dim tipoCambio As Decimal
                    ' The exchange rate is set only when it parses and is positive.
                    If Decimal.TryParse(tcStr,
                        Globalization.NumberStyles.Any,
                        Globalization.CultureInfo.InvariantCulture, tipoCambio) AndAlso tipoCambio > 0 Then
                        Docmodelo.TipoCambio = tipoCambio
                    End If
                    AgregarLog($"  → {Docmodelo.IdentificadorCompleto} | S/ {Docmodelo.Total:N2}")
                    ' 1. Consultar API SUNAT (enriquece razón social, estado, montos, detalles, etc.)
                    Dim resultadoCpe = Await JalraLia.JalraLiaApiClient.ObtenerInstancia() _
                        .ConsultarCpeAsync(rucEmisor, tipoDocSIRE, serieSIRE, nroSIRE)
                    ' SUNAT values override the grid ones only when present: non-empty strings, a
                    ' parseable date, positive amounts and a non-empty item list.
                    If resultadoCpe.Exitoso Then
                        If Not String.IsNullOrEmpty(resultadoCpe.RazonSocialEmisor) Then
                            Docmodelo.RazonSocialEmisor = resultadoCpe.RazonSocialEmisor
                        End If
                        Dim fechaParsed As Date
                        If Date.TryParse(resultadoCpe.FechaEmision, fechaParsed) Then
                            Docmodelo.FechaEmision = fechaParsed
                        End If
                        If Not String.IsNullOrEmpty(resultadoCpe.Moneda) Then
                            Docmodelo.Moneda = resultadoCpe.Moneda
                        End If
                        If resultadoCpe.TipoCambio > 0 Then
                            Docmodelo.TipoCambio = resultadoCpe.TipoCambio
                        End If
                        If resultadoCpe.MtoOperGravadas > 0 Then Docmodelo.BaseImponibleGravada = resultadoCpe.MtoOperGravadas
                        If resultadoCpe.MtoIGV > 0 Then Docmodelo.Igv = resultadoCpe.MtoIGV
                        If resultadoCpe.MtoImpVenta > 0 Then Docmodelo.Total = resultadoCpe.MtoImpVenta
                        If resultadoCpe.Items IsNot Nothing AndAlso resultadoCpe.Items.Count > 0 Then
                            Docmodelo.Detalles = resultadoCpe.Items.Select(
                                Function(itm) New JalraLia.DocumentoCompraDetalleModel With {
                                    .Descripcion = itm.desItem,
                                    .Cantidad = itm.cntItems,
                                    .ValorUnitario = itm.mtoValorUnitario,
                                    .Subtotal = itm.sumTotValorVenta,
                                    .IgvItem = itm.mtoIgvItem,
                                    .TotalItem = itm.sumImpItem
                                }).ToList()
                        End If
                        Dim estadoCpe As String = resultadoCpe.IndEstadoCpe
                        ' IndEstadoCpe values "1", "2" and "0" map to ACEPTADO, ANULADO and NO
                        ' EXISTE; any other value keeps EstadoSunat as "SIRE".
                        Select Case estadoCpe
                            Case "1" : Docmodelo.EstadoSunat = "ACEPTADO"
                            Case "2" : Docmodelo.EstadoSunat = "ANULADO"
                            Case "0" : Docmodelo.EstadoSunat = "NO EXISTE"
                            Case Else : Docmodelo.EstadoSunat = "SIRE"
                        End Select
                        Docmodelo.Origen = "API_SUNAT"
                        Docmodelo.Observaciones = "Datos obtenidos de API consultacpe SUNAT"
                        AgregarLog($"    ✓ Datos enriquecidos desde SUNAT (estado: {Docmodelo.EstadoSunat})")
                        ' XML and CDR downloads are skipped for documents SUNAT reports as not
                        ' existing. A failed download is only logged, and the document is still
                        ' saved.
                        If Docmodelo.EstadoSunat <> "NO EXISTE" Then
                            Dim resultadoXml = Await JalraLia.JalraLiaApiClient.ObtenerInstancia() _
                                .DescargarXmlCpeAsync(rucEmisor, tipoDocSIRE, serieSIRE, nroSIRE)
                            If resultadoXml.Exitoso Then
                                Docmodelo.XmlContent = resultadoXml.XmlContenido
                                AgregarLog($"    ✓ XML descargado desde SUNAT ({resultadoXml.NombreArchivo})")
                            Else
                                AgregarLog($"    ℹ XML no disponible: {resultadoXml.MensajeError}")
                            End If

                            Dim resultadoCdr = Await JalraLia.JalraLiaApiClient.ObtenerInstancia() _
                                .DescargarCdrCpeAsync(rucEmisor, tipoDocSIRE, serieSIRE, nroSIRE)
                            If resultadoCdr.Exitoso Then
                                Docmodelo.CdrContent = resultadoCdr.XmlContenido
                                AgregarLog($"    ✓ CDR descargado desde SUNAT ({resultadoCdr.NombreArchivo})")
                            Else
                                AgregarLog($"    ℹ CDR no disponible: {resultadoCdr.MensajeError}")
                            End If
                        End If
                    Else
                        AgregarLog($"    ℹ API consultacpe: {resultadoCpe.MensajeError}")
                        ' Diagnostics run only while every counter is zero. Each row that reaches
                        ' this point ends with registrados or errores incremented, so diagnostics
                        ' run at most once per click, and only when no earlier row got this far.
                        If registrados = 0 AndAlso conXmlLocal = 0 AndAlso errores = 0 Then
                            Await DiagnosticarSunatApiAsync(rucEmisor, tipoDocSIRE, serieSIRE, nroSIRE)
                        End If
                        ' After a failed API query, the local folders are searched for the XML and
                        ' CDR instead.
                        BuscarYAsignarXmlLocal(Docmodelo)
                    End If
                    ' The document is saved whether or not any XML or CDR was found. A save
                    ' exception counts as an error for this row only, and the loop continues.
                    JalraLia.DocumentoCompraRepository.GuardarDocumento(Docmodelo)
                    registrados += 1
                    If Not String.IsNullOrEmpty(Docmodelo.XmlContent) Then
                        AgregarLog("    ✓ Guardado con XML/CDR")
                    Else
                        conXmlLocal += 1
                    End If
                Catch exFila As Exception
                    errores += 1
                    AgregarLog($"✗ Error en fila {fila}: {exFila.Message}")
                End Try
            Next

            ' conXmlLocal counts saved documents whose XmlContent is still empty, so
            ' sinXmlDescargado is the number saved with XML content: 10 saved with 3 empty gives
            ' 7.
            Dim sinXmlDescargado As Integer = registrados - conXmlLocal
            Dim resumen As String = $"✓ Registrados: {registrados}"
            If sinXmlDescargado > 0 Then resumen &= $" ({sinXmlDescargado} con XML local)"
            If omitidosPorTipo > 0 Then resumen &= $"{vbCrLf}⤵ Omitidos por filtro de tipos: {omitidosPorTipo}"
            If errores > 0 Then resumen &= $"{vbCrLf}✗ Errores: {errores}"
            ' The status shows green only when at least one document was saved.
            MostrarMensaje($"Completado: {registrados} registros guardados", registrados > 0)
            AgregarLog($"═══ {resumen} ═══")

            MessageBox.Show(
                $"Proceso completado:{vbCrLf}{vbCrLf}{resumen}{vbCrLf}{vbCrLf}" &
                "Los documentos se guardaron en 'tbl_documentos_compra_monitor'",
                "Procesar XML/CDR", MessageBoxButtons.OK,
                If(registrados > 0, MessageBoxIcon.Information, MessageBoxIcon.Warning))

        Catch ex As Exception
            AgregarLog($"ERROR: {ex.Message}")
            MostrarMensaje($"Error: {ex.Message}", False)
            MessageBox.Show(
                "Error al descargar XML/CDR:" & vbCrLf & ex.Message,
                "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            SetUiBusy(False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a diagnostic block to the log: whether the configuration row with id 1 is complete,
    ''' whether a token can be obtained, and the four URL shapes to try by hand with that token.
    ''' Exceptions are logged, not rethrown.
    ''' </summary>
    Private Async Function DiagnosticarSunatApiAsync(
            rucEmisor As String, tipoCP As String,
            serie As String, numero As String) As Task
        AgregarLog("══════════════════════════════════════════")
        AgregarLog("DIAGNÓSTICO API SUNAT - consultacpe")
        AgregarLog("══════════════════════════════════════════")

        Try
            Dim config = JalraLia.JalraLiaConfig.CargarDesdeDb(1)
            ' With a missing or invalid configuration, each credential is reported only as
            ' "(vacío)" or "OK", and the method ends without requesting a token.
            If config Is Nothing OrElse Not config.EsValida Then
                AgregarLog("✗ No hay configuración válida en tbl_monitor_sunat_api_gre (id=1)")
                AgregarLog($"  ClientId  : {If(String.IsNullOrEmpty(config?.ClientId), "(vacío)", "OK")}")
                AgregarLog($"  ClientSecret: {If(String.IsNullOrEmpty(config?.ClientSecret), "(vacío)", "OK")}")
                AgregarLog($"  UserSunat : {If(String.IsNullOrEmpty(config?.UserSunat), "(vacío)", "OK")}")
                AgregarLog($"  PassSunat : {If(String.IsNullOrEmpty(config?.PassSunat), "(vacío)", "OK")}")
                AgregarLog($"  UrlBase   : {If(String.IsNullOrEmpty(config?.UrlBase), "(vacío)", config.UrlBase)}")
                Exit Function
            End If

            AgregarLog($"  UrlBase      : {config.UrlBase}")
            AgregarLog($"  ClientId     : {config.ClientId?.Substring(0, Math.Min(8, config.ClientId.Length))}...")
            AgregarLog($"  RUC Empresa  : {Declaraciones.RucdeEmpresa}")

            Dim tokenService As New JalraLia.JalraLiaTokenService()
            Dim token As String = Nothing
            Try
                token = Await tokenService.ObtenerTokenAsync(config, "https://api-cpe.sunat.gob.pe/v1/contribuyente/consultacpe")
                AgregarLog($"  Token        : {If(String.IsNullOrEmpty(token), "✗ NO OBTENIDO", "✓ OK (" & token.Substring(0, Math.Min(20, token.Length)) & "...)")}")
            Catch exTok As Exception
                AgregarLog($"  Token        : ✗ ERROR: {exTok.Message}")
                AgregarLog("  → Verifique ClientId/ClientSecret/Usuario/Contraseña en tbl_monitor_sunat_api_gre")
                Exit Function
            End Try
            ' Numbers are zero-padded to eight digits, as in BuscarYAsignarXmlLocal.
            Dim numeroPad As String = numero.PadLeft(8, "0"c)
            Dim rucEmpresa As String = If(String.IsNullOrWhiteSpace(Declaraciones.RucdeEmpresa), "(SIN RUC)", Declaraciones.RucdeEmpresa)
            Dim baseUrl As String = "https://api-cpe.sunat.gob.pe/v1/contribuyente/consultacpe/comprobantes/"
            AgregarLog("──────────────────────────────────────────")
            AgregarLog("  URLs que se intentan (curl con el token):")
            AgregarLog($"  1: {baseUrl}{rucEmisor}-{tipoCP}-{serie}-{numeroPad}")
            ' The doubled braces in the interpolated string print a literal "{dv}" placeholder.
            AgregarLog($"  2: {baseUrl}{rucEmisor}-{tipoCP}-{serie}-{numeroPad}-{{dv}}")
            AgregarLog($"  3: {baseUrl}{rucEmpresa}/{rucEmisor}-{tipoCP}-{serie}-{numeroPad}")
            AgregarLog($"  4: {baseUrl}{rucEmpresa}/{rucEmisor}-{tipoCP}-{serie}-{numeroPad}-{{dv}}")
            AgregarLog("──────────────────────────────────────────")
            AgregarLog("  Prueba en Postman:")
            AgregarLog("  GET <url>")
            ' Only a prefix of the token, at most 40 characters, is printed.
            AgregarLog($"  Header → Authorization: Bearer {token?.Substring(0, Math.Min(40, token.Length))}...")
            AgregarLog("  Si las 4 dan 404 → el servicio 'consultacpe' NO está")
            AgregarLog("  habilitado para estas credenciales en el portal SOL.")
            AgregarLog("  Ir a: https://e-menu.sunat.gob.pe → Mis aplicaciones")
            AgregarLog("  → Verificar acceso a 'Consulta de comprobantes'")

        Catch exDiag As Exception
            AgregarLog($"✗ Error en diagnóstico: {exDiag.Message}")
        End Try

        AgregarLog("══════════════════════════════════════════")
    End Function

    ' =========================================================================
    ' Auto-enriquecimiento de proveedores tras importar SIRE
    ' =========================================================================
    ' Tras importar la propuesta:
    '   1) Saca los RUC (11 dígitos, doc tipo 6) presentes en el período.
    '   2) Por cada RUC: si el proveedor no existe → lo crea con sólo
    '      RUC + RS desde SIRE.
    '   3) Consulta SUNAT por RUC y, si el proveedor está en
    '      tbl_oc_proveedores, actualiza su razón social y dirección.
    ' Informa el avance mediante el callback de progreso.
    Private Async Function EnriquecerProveedoresDesdeSireAsync(
            periodo As String, progreso As Action(Of String)) As Task(Of Tuple(Of Integer, Integer, Integer))

        ' These counters are returned as Item1, Item2 and Item3.
        Dim totalNuevos As Integer = 0
        Dim totalEnriquecidos As Integer = 0
        Dim totalSinRespuesta As Integer = 0

        Dim repo As New ProveedorRepository()

        ' Only a non-empty, all-digit period reaches the query, where it is embedded as a quoted
        ' literal; anything else returns three zeros without querying.
        If String.IsNullOrEmpty(periodo) OrElse Not periodo.All(Function(ch) Char.IsDigit(ch)) Then Return Tuple.Create(0, 0, 0)

        ' RUC + razón social (de SIRE) por proveedor del período.
        Dim ds = BDTools.CargaDS(
            "SELECT DISTINCT nro_doc_identidad AS ruc, " &
            "       MAX(razon_social_proveedor) AS razon " &
            "  FROM tbl_sire_propuesta_compras " &
            " WHERE periodo = '" & periodo.Replace("'", "''") & "' " &
            "   AND CHAR_LENGTH(nro_doc_identidad) = 11 " &
            "   AND tipo_doc_identidad = '6' " &
            " GROUP BY nro_doc_identidad")

        ' A null dataset, or one without tables, also yields zero counts.
        If ds Is Nothing OrElse ds.Tables.Count = 0 Then Return Tuple.Create(0, 0, 0)

        Dim total As Integer = ds.Tables(0).Rows.Count
        Dim i As Integer = 0

        For Each r As DataRow In ds.Tables(0).Rows
            ' i increases before the RUC check, so skipped rows still count toward the i/total
            ' progress figure.
            i += 1
            Dim ruc As String = r("ruc").ToString().Trim()
            Dim razon As String = If(r.IsNull("razon"), "", r("razon").ToString().Trim())

            If String.IsNullOrWhiteSpace(ruc) OrElse ruc.Length <> 11 Then Continue For

            ' 1) Persistencia mínima (sólo si no existe).
            If Not repo.ExistePorRuc(ruc) Then
                Try
                    ' A blank SIRE name falls back to the RUC itself; creation errors are
                    ' swallowed and not counted.
                    repo.CrearMinimo(ruc, If(String.IsNullOrEmpty(razon), ruc, razon))
                    totalNuevos += 1
                Catch
                End Try
            End If

            ' 2) Consultar SUNAT y actualizar tbl_oc_proveedores (si hay fila).
            Try
                ' Every RUC in the period is looked up, whether it was just created or already
                ' existed.
                Dim info = Await RucApiClient.ConsultarAsync(ruc)
                If info IsNot Nothing AndAlso info.Exitoso Then
                    Dim idObj = DatabaseHelper.ExecuteScalar(
                        "SELECT id_proveedor FROM tbl_oc_proveedores WHERE rfc = @ruc LIMIT 1",
                        New MySql.Data.MySqlClient.MySqlParameter("@ruc", ruc))
                    ' The update happens only when tbl_oc_proveedores has a row whose rfc equals
                    ' the RUC; a successful lookup without such a row counts in none of the three
                    ' totals.
                    If idObj IsNot Nothing AndAlso Not IsDBNull(idObj) Then
                        ' The address passed prefers DireccionCompleta and falls back to
                        ' DireccionFiscal when that is empty.
                        Dim idProv As Integer = Convert.ToInt32(idObj)
                        ' Actualiza razón social y dirección
                        repo.ActualizarDesdeSunat(idProv, info.RazonSocial,
                                                  If(String.IsNullOrEmpty(info.DireccionCompleta),
                                                     info.DireccionFiscal, info.DireccionCompleta))
                        totalEnriquecidos += 1
                    End If
                Else
                    ' Both an unsuccessful lookup and an exception count as no answer.
                    totalSinRespuesta += 1
                End If
            Catch
                totalSinRespuesta += 1
            End Try

            ' Progreso cada 5 proveedores y al final.
            If progreso IsNot Nothing AndAlso (i Mod 5 = 0 OrElse i = total) Then
                ' With 12 suppliers, progress is reported at 5, 10 and 12.
                progreso($"Proveedores: {i}/{total} procesados ({totalNuevos} nuevos, {totalEnriquecidos} SUNAT ok)")
            End If
        Next

        Return Tuple.Create(totalNuevos, totalEnriquecidos, totalSinRespuesta)
    End Function

End Class
