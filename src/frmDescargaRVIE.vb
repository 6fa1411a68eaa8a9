''' <summary>
''' Herramienta desacoplada: descarga la Propuesta RVIE del período (SIRE-API)
''' y concilia cada comprobante de la propuesta contra el registro de ventas
''' local, donde se pueden anotar notas de resolución por comprobante.
''' </summary>
Public Class frmDescargaRVIE

    ''' <summary>Filtro actualmente aplicado con los chips del resumen ("" = todos).</summary>
    Private _filtroResultado As String = ""

    ''' <summary>Botón "Poner el monitor al día" — sincroniza hacia el monitor lo que la conciliación vio en SUNAT. Se crea en runtime y se inserta en tsBarra junto a btnConciliar.</summary>
    Private _btnSincronizar As ToolStripButton = Nothing

    ''' <summary>Fila "TOTALES" pegada bajo el resumen — se crea en runtime y se actualiza con ActualizarTotales() desde PintarResumen y desde el filtro por chip.</summary>
    Private _lblTotales As Label = Nothing

    ''' <summary>Período de la conciliación que se muestra en la grilla (Nothing si no hay ninguna).</summary>
    Private _periodoConciliado As String = Nothing

    'Columnas que se ocultan en la grilla (claves internas).
    Private Shared ReadOnly _ocultas() As String = {"Resultado", "DiasEmision"}

    Public Sub New()
        InitializeComponent()
        ' AddMonths handles the year change, so in January the default is December of the previous
        ' year.
        txtPeriodo.Text = System.DateTime.Today.AddMonths(-1).ToString("yyyyMM")
        cboEstadoNota.Items.AddRange(New Object() {
            "PENDIENTE",
            "REVISADO",
            "AJUSTADO",
            "IGNORADO"})
        ' Index 0 is PENDIENTE, the same value used as the fallback when a row's state is not in
        ' this list.
        cboEstadoNota.SelectedIndex = 0
        RalraLio.JalraLia.ConciliacionRvie.AsegurarTabla()
    End Sub

    Private Sub Log(mensaje As String)
        ' Download progress can be reported from another thread. BeginInvoke queues the append on
        ' the UI thread without blocking the caller.
        If txtLog.InvokeRequired Then
            txtLog.BeginInvoke(Sub() Log(mensaje))
            Return
        End If
        txtLog.AppendText($"{System.DateTime.Now:HH:mm:ss}  {mensaje}{System.Environment.NewLine}")
        txtLog.SelectionStart = txtLog.TextLength
        txtLog.ScrollToCaret()
    End Sub

    Private Function PeriodoValido() As String
        Dim periodo = txtPeriodo.Text.Trim()
        ' Only the length and the digits are checked, so a value such as 202613 passes here.
        If periodo.Length <> 6 OrElse Not periodo.All(AddressOf Char.IsDigit) Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "El período debe tener formato YYYYMM, ej: 202608.", MessageBoxEffects.MessageType.Warning)
            Return Nothing
        End If
        Return periodo
    End Function

    ' ─────────────────── Conciliar (local, sin bajar nada) ───────────────────

    Private Sub btnConciliar_Click(sender As Object, e As EventArgs) Handles btnConciliar.Click
        Dim periodo = PeriodoValido()
        If periodo Is Nothing Then Return
        Conciliar(periodo)
        AsegurarBotonSincronizar()
    End Sub

    ''' <summary>Crea el botón "Poner el monitor al día" en runtime y lo inserta en la tsBarra justo después de btnConciliar.</summary>
    Private Sub AsegurarBotonSincronizar()
        Try
            ' The guard keeps repeated Conciliar clicks from inserting the button more than once.
            ' The button appears only after the first conciliation and stays for the life of the
            ' form.
            If _btnSincronizar IsNot Nothing OrElse btnConciliar Is Nothing OrElse btnConciliar.Owner Is Nothing Then Return
            _btnSincronizar = New ToolStripButton("Poner el monitor al día") With {
                .DisplayStyle = ToolStripItemDisplayStyle.Text,
                .Font = New Font("Segoe UI Semibold", 9.0F),
                .ForeColor = Color.FromArgb(13, 110, 106)
            }
            AddHandler _btnSincronizar.Click, AddressOf SincronizarEstados_Click
            Dim idx = btnConciliar.Owner.Items.IndexOf(btnConciliar)
            ' If btnConciliar is not found, idx + 1 equals Count, so the button is appended at the
            ' end of the strip.
            If idx < 0 Then idx = btnConciliar.Owner.Items.Count - 1
            btnConciliar.Owner.Items.Insert(idx + 1, _btnSincronizar)
        Catch ex As System.Exception
            EventLogHelper.LogError("frmDescargaRVIE: no se pudo crear el botón de sincronización", ex, Nothing)
        End Try
    End Sub

    ''' <summary>Empuja al monitor lo que la conciliación ya vio en SUNAT: primero hace un ensayo, pide confirmación, aplica los cambios y vuelve a conciliar.</summary>
    Private Sub SincronizarEstados_Click(sender As Object, e As EventArgs)
        Dim periodo = PeriodoValido()
        If periodo Is Nothing Then Return

        ' The first call passes True and is used only for its count and message, so the monitor is
        ' written only after the user confirms.
        Dim ensayo = RalraLio.JalraLia.ConciliacionRvie.SincronizarEstados(periodo, True)
        If ensayo.Actualizados = 0 Then
            Log(ensayo.Mensaje)
            MessageBox.Show(Me, ensayo.Mensaje, "Nada que actualizar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' The default button is No, so pressing Enter does not apply the changes.
        If MessageBox.Show(Me, ensayo.Mensaje & vbCrLf & "¿Aplico estos cambios en el monitor?", "Poner el monitor al día", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return

        Dim resultado = RalraLio.JalraLia.ConciliacionRvie.SincronizarEstados(periodo, False)
        Log(resultado.Mensaje)
        MessageBox.Show(Me, resultado.Mensaje, "Monitor actualizado", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' The conciliation runs again so that the grid shows the states after the monitor was
        ' updated.
        Conciliar(periodo)
    End Sub

    Private Sub Conciliar(periodo As String)
        Try
            Dim dt = RalraLio.JalraLia.ConciliacionRvie.Ejecutar(periodo)
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                Log("La conciliación no devolvió datos. ¿Descargó la propuesta de ese período?")
                dgvConciliacion.DataSource = Nothing
                LimpiarResumen()
                ' _lblTotales was removed with the chips, so it is set to Nothing to make
                ' ActualizarTotales return without doing anything.
                _lblTotales = Nothing
                _periodoConciliado = Nothing
                Return
            End If

            dgvConciliacion.DataSource = dt
            _periodoConciliado = periodo
            FormatearGrilla()
            PintarResumen(dt)
            Log($"Conciliación de {periodo} lista: {dt.Rows.Count} comprobantes.")
        Catch ex As System.Exception
            Log($"[ERROR conciliación] {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Formatea la grilla para que sea legible: títulos en español, columnas
    ''' internas ocultas, importes alineados a la derecha con 2 decimales y más
    ''' peso de ancho para las columnas de detalle.
    ''' </summary>
    Private Sub FormatearGrilla()
        ' Nombre de columna → título visible.
        Dim titulos = New Dictionary(Of String, String) From {
            {"Severidad", "Sev."},
            {"Motivo", "Motivo"},
            {"Tipo", "Tipo"},
            {"Serie", "Serie"},
            {"Numero", "Número"},
            {"TotalSUNAT", "Total SUNAT"},
            {"TotalLocal", "Total local"},
            {"DifImporte", "Dif."},
            {"EstadoLocal", "Estado SUNAT"},
            {"EstadoBaja", "Baja"},
            {"EstadoConciliacion", "Resolución"},
            {"Observacion", "Observación"}
        }

        For Each col As DataGridViewColumn In dgvConciliacion.Columns
            ' Resultado is hidden but has to stay in the table, because the chip filter in
            ' Chip_Click filters on it.
            If _ocultas.Contains(col.Name) Then col.Visible = False
            If titulos.ContainsKey(col.Name) Then col.HeaderText = titulos(col.Name)

            If col.Name = "TotalSUNAT" OrElse col.Name = "TotalLocal" OrElse col.Name = "DifImporte" Then
                col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                col.DefaultCellStyle.Format = "N2"
            End If
        Next

        ' Anchos relativos (no fijos en píxeles): Motivo y Observación tienen más
        ' peso que el resto para que sus textos queden legibles y se sigan
        ' repartiendo si el usuario estira las demás columnas.
        If dgvConciliacion.Columns.Contains("Motivo") Then dgvConciliacion.Columns("Motivo").FillWeight = 200
        If dgvConciliacion.Columns.Contains("Observacion") Then dgvConciliacion.Columns("Observacion").FillWeight = 200

        PintarFilasPorSeveridad()
    End Sub

    ''' <summary>Pinta cada fila según la Severidad precalculada en la conciliación.</summary>
    Private Sub PintarFilasPorSeveridad()
        For Each fila As DataGridViewRow In dgvConciliacion.Rows
            fila.DefaultCellStyle.BackColor = ColorPorSeveridad(Convert.ToString(fila.Cells("Severidad").Value))
        Next
    End Sub

    Private Function ColorPorSeveridad(sev As String) As Color
        Select Case sev
            ' Any other value, including an empty Severidad, falls through to green.
            Case "CRITICO" : Return Color.FromArgb(255, 205, 210)
            Case "ALTO" : Return Color.FromArgb(255, 224, 178)
            Case "MEDIO" : Return Color.FromArgb(255, 249, 196)
            Case Else : Return Color.FromArgb(232, 245, 233)
        End Select
    End Function

    ''' <summary>
    ''' Pinta en el panel de chips el resumen ejecutivo de la conciliación
    ''' (conformes / faltan en SUNAT / diferencias de importe / solo local).
    ''' Cada chip es clickeable y filtra la grilla por su resultado — "Todos" la
    ''' vuelve a mostrar completa. La fila "TOTALES" (_lblTotales) se crea junto
    ''' con los chips y se actualiza con ActualizarTotales().
    ''' </summary>
    Private Sub PintarResumen(dt As DataTable)
        LimpiarResumen()
        Dim resumen = RalraLio.JalraLia.ConciliacionRvie.Resumen(dt)
        pnlResumen.Controls.Add(Chip($"Conformes: {resumen("OK")}", Color.FromArgb(46, 125, 50), "OK"))
        pnlResumen.Controls.Add(Chip($"Falta en SUNAT: {resumen("SOLO_SUNAT")}", Color.FromArgb(198, 40, 40), "SOLO_SUNAT"))
        pnlResumen.Controls.Add(Chip($"Diferencia importe: {resumen("DIF_IMPORTE")}", Color.FromArgb(198, 40, 40), "DIF_IMPORTE"))
        pnlResumen.Controls.Add(Chip($"Solo local: {resumen("SOLO_LOCAL")}", Color.FromArgb(230, 145, 0), "SOLO_LOCAL"))
        pnlResumen.Controls.Add(Chip("Todos", Color.FromArgb(70, 70, 70), ""))

        _lblTotales = New Label() With {
            .AutoSize = True,
            .Margin = New Padding(18, 5, 8, 4),
            .Font = New Font("Segoe UI", 9.0F, FontStyle.Bold)
        }
        pnlResumen.Controls.Add(_lblTotales)

        ' New chips start unfiltered, to match the freshly bound table, which has no RowFilter.
        _filtroResultado = ""
        ResaltarChipActivo()
        ActualizarTotales()
    End Sub

    ''' <summary>Quita del panel de resumen los chips y la fila de totales y libera sus controles y fuentes.</summary>
    Private Sub LimpiarResumen()
        Dim viejos = pnlResumen.Controls.Cast(Of Control)().ToList()
        Dim fuentes = viejos.Select(Function(c) c.Font).Where(Function(f) f IsNot pnlResumen.Font).Distinct().ToList()
        pnlResumen.Controls.Clear()
        For Each viejo In viejos
            viejo.Dispose()
        Next
        For Each f In fuentes
            f.Dispose()
        Next
    End Sub

    ''' <summary>Recalcula la fila "TOTALES" (pegada bajo el resumen) sumando TotalSUNAT / TotalLocal / DifImporte sólo de las filas visibles con el filtro actual.</summary>
    Private Sub ActualizarTotales()
        If _lblTotales Is Nothing Then Return
        Dim totSunat As Decimal = 0D, totLocal As Decimal = 0D, totDif As Decimal = 0D
        ' The grid is bound to the table's DefaultView, so these rows are only the ones that pass
        ' the current chip filter.
        For Each fila As DataGridViewRow In dgvConciliacion.Rows
            If fila.IsNewRow Then Continue For
            totSunat += ValorDec(fila, "TotalSUNAT")
            totLocal += ValorDec(fila, "TotalLocal")
            totDif += ValorDec(fila, "DifImporte")
        Next
        _lblTotales.Text = $"Σ SUNAT: {totSunat:N2}     Σ Local: {totLocal:N2}     Dif.: {totDif:N2}"
        ' A difference below half a cent shows as 0.00 under N2, so it is painted green. For
        ' example, 0.004 shows green and 0.005 shows red.
        _lblTotales.ForeColor = If(Math.Abs(totDif) < 0.005D, Color.FromArgb(46, 125, 50), Color.FromArgb(198, 40, 40))
    End Sub

    Private Function ValorDec(fila As DataGridViewRow, col As String) As Decimal
        If Not dgvConciliacion.Columns.Contains(col) Then Return 0D
        Dim v = fila.Cells(col).Value
        ' A missing column, null value or value that cannot be converted counts as 0, so the
        ' totals line still renders.
        If v Is Nothing OrElse v Is DBNull.Value Then Return 0D
        Try
            Return Convert.ToDecimal(v)
        Catch
            Return 0D
        End Try
    End Function

    Private Function Chip(texto As String, colorChip As Color, resultadoKey As String) As Label
        Dim lbl = New Label() With {
            .Text = texto, .AutoSize = True, .Margin = New Padding(4, 4, 8, 4),
            .Font = New Font("Segoe UI", 9.0F, FontStyle.Bold), .ForeColor = colorChip,
            .Tag = resultadoKey, .Cursor = Cursors.Hand
        }
        AddHandler lbl.Click, AddressOf Chip_Click
        Return lbl
    End Function

    ''' <summary>Click en un chip: aplica (o quita, si ya está activo) el filtro de la grilla por su Resultado y re-pinta las filas filtradas, recalcula los totales y resalta el chip activo.</summary>
    Private Sub Chip_Click(sender As Object, e As EventArgs)
        Dim lbl = TryCast(sender, Label)
        If lbl Is Nothing Then Return
        Dim dt = TryCast(dgvConciliacion.DataSource, DataTable)
        If dt Is Nothing Then Return

        Dim resultado = Convert.ToString(lbl.Tag)
        If resultado = "" OrElse resultado = _filtroResultado Then
            _filtroResultado = ""
            dt.DefaultView.RowFilter = ""
        Else
            _filtroResultado = resultado
            ' Single quotes are doubled so that the key stays one string literal inside the
            ' RowFilter expression.
            dt.DefaultView.RowFilter = "Resultado = '" & resultado.Replace("'", "''") & "'"
        End If
        ' Changing RowFilter makes the grid rebuild its rows from the view, which drops the
        ' per-row back colours, so the rows are painted again after every filter change.
        PintarFilasPorSeveridad()
        ActualizarTotales()
        ResaltarChipActivo()
        Log(If(_filtroResultado = "", "Mostrando todos los comprobantes.", $"Filtrando «{lbl.Text}»: {dgvConciliacion.Rows.Count} comprobante(s)."))
    End Sub

    ' ─────────────────── Descargar la propuesta del período ───────────────────

    Private Async Sub btnDescargar_Click(sender As Object, e As EventArgs) Handles btnDescargar.Click
        Dim periodo = PeriodoValido()
        If periodo Is Nothing Then Return

        HabilitarBarra(False)
        Try
            Log($"── Descargando propuesta RVIE del período {periodo} ──")
            Dim api = RalraLio.JalraLia.SunatSireApiClient.ObtenerInstancia()
            Dim resultado = Await api.DescargarPropuestaVentasCompletaAsync(periodo, Nothing, AddressOf Log)

            If Not resultado.Exitoso Then
                Log($"[ERROR] {resultado.MensajeError}")
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No se pudo descargar la propuesta RVIE. Revise el log.", MessageBoxEffects.MessageType.ErrorType)
                Return
            End If

            Log($"[OK] Archivo: {resultado.NombreArchivo} ({resultado.TamanioBytes} bytes)")
            Log("Importando a tbl_sire_propuesta_ventas...")
            ' The Progress is created on the UI thread, so it posts its reports back to that
            ' thread.
            Dim progreso = New Progress(Of String)(AddressOf Log)
            ' The importer is given the downloaded file and the same period that was validated
            ' before the download.
            Dim importacion = Await RalraLio.JalraLia.SireVentasImportador.ImportarAsync(resultado.RutaArchivo, periodo, progreso)

            If Not importacion.Exitoso Then
                Log($"[ERROR import] {importacion.MensajeError}")
                ' A failed import is only logged, and the grid keeps whatever it showed before.
                Return
            End If

            Log($"[OK] {importacion.FilasImportadas} filas importadas. Conciliando...")
            ' The new data is loaded straight into the grid, so the user does not need to press
            ' Conciliar.
            Conciliar(periodo)

        Catch ex As System.Exception
            Log($"[EXCEPCIÓN] {ex.Message}")
        Finally
            ' HabilitarBarra runs in Finally, so the bar is re-enabled on every path, including
            ' the early Returns after a failed download or import.
            HabilitarBarra(True)
        End Try
    End Sub

    Private Sub HabilitarBarra(activo As Boolean)
        btnDescargar.Enabled = activo
        btnConciliar.Enabled = activo
        txtPeriodo.Enabled = activo
    End Sub

    ' ─────────────────── Nota de resolución del comprobante seleccionado ───────────────────

    Private Sub dgvConciliacion_SelectionChanged(sender As Object, e As EventArgs) Handles dgvConciliacion.SelectionChanged
        Dim fila = FilaSeleccionada()
        If fila Is Nothing Then
            lblMotivoSel.Text = "Seleccione un comprobante para anotar su resolución."
            txtObservacion.Clear()
            Return
        End If
        Dim motivo = Convert.ToString(fila.Cells("Motivo").Value)
        Dim cte = $"{fila.Cells("Tipo").Value}-{fila.Cells("Serie").Value}-{fila.Cells("Numero").Value}"
        lblMotivoSel.Text = $"{cte}   ·   {motivo}"
        txtObservacion.Text = Convert.ToString(fila.Cells("Observacion").Value)
        Dim est = Convert.ToString(fila.Cells("EstadoConciliacion").Value)
        ' A stored state that is not one of the four options shows as PENDIENTE.
        cboEstadoNota.SelectedItem = If(cboEstadoNota.Items.Contains(est), est, "PENDIENTE")
    End Sub

    Private Sub btnGuardarNota_Click(sender As Object, e As EventArgs) Handles btnGuardarNota.Click
        Dim fila = FilaSeleccionada()
        If fila Is Nothing Then Return
        Dim periodo = _periodoConciliado
        If periodo Is Nothing Then Return

        Dim tipo = Convert.ToString(fila.Cells("Tipo").Value)
        Dim serie = Convert.ToString(fila.Cells("Serie").Value)
        Dim correlativo = Convert.ToInt32(fila.Cells("Numero").Value)
        Dim motivo = Convert.ToString(fila.Cells("Motivo").Value)
        Dim estado = Convert.ToString(cboEstadoNota.SelectedItem)

        If RalraLio.JalraLia.ConciliacionRvie.GuardarNota(periodo, tipo, serie, correlativo, motivo, txtObservacion.Text.Trim(), estado) Then
            ' The grid is read-only only for the user. Writing the cells from code updates the
            ' bound DataTable, so the note is still there after the next filter change or export.
            fila.Cells("EstadoConciliacion").Value = estado
            fila.Cells("Observacion").Value = txtObservacion.Text.Trim()
            Log($"Nota guardada: {tipo}-{serie}-{correlativo} → {estado}")
        Else
            Log($"[ERROR] No se pudo guardar la nota de {tipo}-{serie}-{correlativo}.")
        End If
    End Sub

    Private Function FilaSeleccionada() As DataGridViewRow
        ' CurrentRow is used first, and SelectedRows is a fallback for when there is no current
        ' row.
        If dgvConciliacion.CurrentRow IsNot Nothing Then Return dgvConciliacion.CurrentRow
        If dgvConciliacion.SelectedRows.Count > 0 Then Return dgvConciliacion.SelectedRows(0)
        Return Nothing
    End Function

    ' ─────────────────── Abrir carpeta de las propuestas ───────────────────

    Private Sub btnAbrirCarpeta_Click(sender As Object, e As EventArgs) Handles btnAbrirCarpeta.Click
        Dim carpeta = System.IO.Path.Combine(Application.StartupPath, "SIRE_Propuestas")
        ' CreateDirectory does nothing if the folder already exists, so explorer is always given a
        ' folder that exists.
        System.IO.Directory.CreateDirectory(carpeta)
        Process.Start("explorer.exe", carpeta)
    End Sub

    ' ─────────────────── Exportar la conciliación a Excel ───────────────────

    ''' <summary>
    ''' Exporta la conciliación actual a un libro de Excel con dos pestañas:
    ''' "Resumen" con los contadores y los totales, y "Detalle &lt;período&gt;"
    ''' con las columnas visibles de la grilla. Usa el xmlClassExport existente.
    ''' </summary>
    Private Sub btnExportarExcel_Click(sender As Object, e As EventArgs) Handles btnExportarExcel.Click
        ' The DataSource is set to Nothing when a conciliation returns no rows, so this check also
        ' covers an empty period.
        If dgvConciliacion.DataSource Is Nothing OrElse dgvConciliacion.Rows.Count = 0 Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No hay conciliación para exportar. Concilia un período primero.", MessageBoxEffects.MessageType.Warning)
            Return
        End If
        Try
            Dim periodo = txtPeriodo.Text.Trim()
            Dim dtDetalle = ConstruirTablaExport()
            If dtDetalle Is Nothing OrElse dtDetalle.Columns.Count = 0 Then
                Log("No se pudo armar la tabla para exportar.")
                Return
            End If
            ' Trim keeps the sheet name as "Detalle" when the period box is empty.
            dtDetalle.TableName = ("Detalle " & periodo).Trim()

            Dim ds As New DataSet()
            ds.Tables.Add(ConstruirTablaResumen(periodo))
            ds.Tables.Add(dtDetalle)

            Dim rutaArchivo = New RalraLio.xmlClassExport().ExportDataSet(ds)
            Log($"Excel generado: {System.IO.Path.GetFileName(rutaArchivo)} (período {periodo}, {dtDetalle.Rows.Count} filas). Abriendo...")
            ExcelXmlExporter.OpenWithSpreadsheetApp(rutaArchivo)
        Catch ex As System.Exception
            Log($"[ERROR exportar] {ex.Message}")
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No se pudo exportar a Excel: " & ex.Message, MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>Arma un DataTable plano con las columnas visibles de la grilla, en su orden visual y con sus títulos en español, y todas las filas de la conciliación.</summary>
    Private Function ConstruirTablaExport() As DataTable
        Dim source = TryCast(dgvConciliacion.DataSource, DataTable)
        If source Is Nothing Then Return Nothing

        Dim visibles = dgvConciliacion.Columns.Cast(Of DataGridViewColumn)().Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).ToList()
        Dim dt As New DataTable("Detalle")
        Dim nombresData As New List(Of String)()
        For Each col In visibles
            ' Bound columns are mapped back to their DataTable column. Columns with no match in
            ' the source are skipped and get no slot in nombresData, so the indexes in nueva(i)
            ' stay aligned.
            Dim nombreData = If(String.IsNullOrEmpty(col.DataPropertyName), col.Name, col.DataPropertyName)
            If Not source.Columns.Contains(nombreData) Then Continue For
            Dim tipo = source.Columns(nombreData).DataType
            Dim titulo = If(String.IsNullOrEmpty(col.HeaderText), nombreData, col.HeaderText)
            Dim tituloFinal = titulo
            ' Two visible columns with the same title would make Columns.Add throw. A repeated
            ' "Total" becomes "Total (2)", then "Total (3)".
            Dim i = 2
            While dt.Columns.Contains(tituloFinal)
                tituloFinal = titulo & " (" & i & ")"
                i += 1
            End While
            dt.Columns.Add(tituloFinal, tipo)
            nombresData.Add(nombreData)
        Next

        ' This walks source.Rows rather than the DefaultView, so the export always holds every row
        ' of the conciliation, even while a chip filter hides some on screen.
        For Each fila As DataRow In source.Rows
            Dim nueva = dt.NewRow()
            For i = 0 To nombresData.Count - 1
                Dim v = fila(nombresData(i))
                nueva(i) = If(v Is Nothing, DBNull.Value, v)
            Next
            dt.Rows.Add(nueva)
        Next
        Return dt
    End Function

    ''' <summary>Pestaña "Resumen": contadores de la conciliación y los totales de la propuesta, pensada para leerse sola sin necesidad de abrir el detalle.</summary>
    Private Function ConstruirTablaResumen(periodo As String) As DataTable
        Dim dt As New DataTable("Resumen")
        dt.Columns.Add("Concepto", GetType(String))
        dt.Columns.Add("Valor", GetType(String))

        dt.Rows.Add("Conciliación RVIE", "")
        dt.Rows.Add("Período", periodo)
        dt.Rows.Add("", "")

        ' The Resumen sheet sums the whole table, while the on-screen TOTALES line sums only the
        ' filtered rows, so the two can differ when a chip is active.
        Dim dtSrc = TryCast(dgvConciliacion.DataSource, DataTable)
        Dim res = RalraLio.JalraLia.ConciliacionRvie.Resumen(dtSrc)
        ' Documentos is the sum of the four result counts. For example, 10 conformes, 2 falta en
        ' SUNAT, 1 diferencia and 3 solo local give 16.
        Dim total = res("OK") + res("SOLO_SUNAT") + res("DIF_IMPORTE") + res("SOLO_LOCAL")
        dt.Rows.Add("Documentos", total.ToString())
        dt.Rows.Add("Conformes", res("OK").ToString())
        dt.Rows.Add("Falta en SUNAT", res("SOLO_SUNAT").ToString())
        dt.Rows.Add("Diferencia importe", res("DIF_IMPORTE").ToString())
        dt.Rows.Add("Solo local", res("SOLO_LOCAL").ToString())

        dt.Rows.Add("", "")
        dt.Rows.Add("Total SUNAT", SumaCol(dtSrc, "TotalSUNAT").ToString("N2"))
        dt.Rows.Add("Total local", SumaCol(dtSrc, "TotalLocal").ToString("N2"))
        dt.Rows.Add("Diferencia", SumaCol(dtSrc, "DifImporte").ToString("N2"))

        Return dt
    End Function

    Private Function SumaCol(src As DataTable, col As String) As Decimal
        If src Is Nothing OrElse Not src.Columns.Contains(col) Then Return 0D
        Dim tot As Decimal = 0D
        For Each fila As DataRow In src.Rows
            Dim v = fila(col)
            If v Is Nothing OrElse IsDBNull(v) Then Continue For
            ' Values that cannot be converted are skipped and add nothing to the sum.
            Try : tot += Convert.ToDecimal(v) : Catch : End Try
        Next
        Return tot
    End Function

    Private Sub ResaltarChipActivo()
        For Each ctrl As Control In pnlResumen.Controls
            Dim lbl = TryCast(ctrl, Label)
            If lbl Is Nothing OrElse lbl Is _lblTotales Then Continue For
            Dim activo = (Convert.ToString(lbl.Tag) = _filtroResultado)
            Dim anterior = lbl.Font
            lbl.Font = New Font("Segoe UI", 9.0F, If(activo, FontStyle.Bold Or FontStyle.Underline, FontStyle.Bold))
            If anterior IsNot pnlResumen.Font Then anterior.Dispose()
        Next
    End Sub

End Class
