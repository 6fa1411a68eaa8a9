' Shows the dollar exchange-rate history stored in tbl_tc for a chosen date range and lets the
' user fill its gaps, either by pulling missing months from SUNAT through TipoCambioService or by
' entering a rate by hand. Cargar is the central refresh: it runs on Load and on Buscar, and runs
' again after every sync and every successful manual save. Each time, it rebuilds the grid from
' scratch and recomputes the summary label. The two date pickers are the shared state that every
' action reads, so the grid, the gap count, the sync and the export all work on the same range.
' Results and errors are reported through the PanelActividad log.
Imports System.IO
Imports SourceGrid
Imports ContentAlignment = DevAge.Drawing.ContentAlignment
Imports SourceGrid.Cells
Imports WeifenLuo.WinFormsUI.Docking

Public Class frmTipoCambio
    Inherits DockContent

    Private _grid As Grid
    Private _bitacora As PanelActividad
    Private _desde As DateTimePicker
    Private _hasta As DateTimePicker
    Private _lblResumen As ToolStripLabel
    ''' <summary>
    ''' The length of this array sets the grid's column count in Cargar. RegistrarManual reads
    ''' columns 0, 2 and 3 back by index, so reordering these titles means updating those indexes
    ''' too.
    ''' </summary>
    Private ReadOnly _headers() As String = {"Fecha", "Día", "Compra", "Venta", "Origen", "Registró", "Registrado"}

    Public Sub New()
        Me.Text = "Tipo de cambio"
        Me.Size = New Size(900, 560)
        ' Builds every control in the constructor, so the grid and pickers already exist when Load
        ' calls Cargar.
        ArmarInterfaz()
    End Sub

    Private Sub ArmarInterfaz()
        _grid = New Grid() With {.Dock = DockStyle.Fill}
        _grid.SelectionMode = GridSelectionMode.Row
        SourceGridStyleHelper.AplicarEstiloListado(_grid)
        _grid.AutoStretchColumnsToFitWidth = False

        AddHandler _grid.MouseDoubleClick, AddressOf Grid_DobleClic
        Me.Controls.Add(_grid)

        ' Filtros: el rango en el que se mira el historial.
        Dim grpFiltros As New GroupBox() With {.Text = "Filtros", .Dock = DockStyle.Top, .Height = 68}
        Dim fila As New FlowLayoutPanel() With {
            .Dock = DockStyle.Fill, .FlowDirection = FlowDirection.LeftToRight,
            .WrapContents = False, .Padding = New Padding(8, 4, 8, 4)
        }

        ' Desde starts on the first day of the current month and hasta on today, so the first load
        ' shows month-to-date.
        _desde = New DateTimePicker() With {.Width = 120, .Format = DateTimePickerFormat.Short,
            .Value = New Date(Date.Today.Year, Date.Today.Month, 1), .Margin = New Padding(0, 4, 12, 0)}
        _hasta = New DateTimePicker() With {.Width = 120, .Format = DateTimePickerFormat.Short,
            .Value = Date.Today, .Margin = New Padding(0, 4, 12, 0)}

        fila.Controls.Add(Etiqueta("Desde:"))
        fila.Controls.Add(_desde)
        fila.Controls.Add(Etiqueta("Hasta:"))
        fila.Controls.Add(_hasta)

        grpFiltros.Controls.Add(fila)
        Me.Controls.Add(grpFiltros)

        ' Toolbar: Buscar, sincronizar contra SUNAT, registrar a mano, y exportar.
        Dim toolbar As New ToolStrip() With {.Dock = DockStyle.Top, .GripStyle = ToolStripGripStyle.Hidden}
        toolbar.Items.Add(Boton("🔍 &Buscar", Color.FromArgb(30, 64, 175), AddressOf Cargar))
        toolbar.Items.Add(New ToolStripSeparator())
        toolbar.Items.Add(Boton("⬇ Traer de &SUNAT", Color.FromArgb(13, 110, 106), AddressOf SincronizarSunat))
        toolbar.Items.Add(Boton("✎ Registrar a &mano", Color.FromArgb(180, 95, 6), AddressOf RegistrarManual))
        toolbar.Items.Add(New ToolStripSeparator())
        toolbar.Items.Add(Boton("📤 E&xportar", Color.FromArgb(30, 64, 175), AddressOf Exportar))
        toolbar.Items.Add(New ToolStripSeparator())
        toolbar.Items.Add(Boton("🚪 &Cerrar", Color.FromArgb(120, 120, 120), Sub() Me.Close()))

        _lblResumen = New ToolStripLabel("") With {
            .Alignment = ToolStripItemAlignment.Right,
            .ForeColor = Color.FromArgb(90, 100, 112)
        }
        toolbar.Items.Add(_lblResumen)

        Me.Controls.Add(toolbar)

        ' Docked controls are laid out from the back of the z-order forward. This order puts the
        ' toolbar above the filter box, and bringing the Fill grid to the front last gives it the
        ' space that remains.
        toolbar.BringToFront()
        grpFiltros.BringToFront()
        OCStandards.AplicarEstandarToolbar(toolbar)
        OCStandards.AplicarEstandarGroupBox(grpFiltros)

        _bitacora = New PanelActividad(Me, 96)
        _grid.BringToFront()
    End Sub

    Private Function Etiqueta(t As String) As Label
        Return New Label() With {.Text = t, .AutoSize = True, .Margin = New Padding(0, 9, 4, 0), .ForeColor = Color.FromArgb(55, 65, 81)}
    End Function

    Private Function Boton(texto As String, color As Color, accion As Action) As ToolStripButton
        Dim b As New ToolStripButton(texto) With {.DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True, .ForeColor = color}
        ' Wrapping the Action in a lambda lets any parameterless routine, including the Close
        ' lambda, act as a click handler.
        AddHandler b.Click, Sub() accion()
        Return b
    End Function

    Private Sub frmTipoCambio_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Cargar()
    End Sub

    Private Sub Cargar()
        Try
            Dim dt = DatabaseHelper.ExecuteQuery(
                "SELECT Fecha, Compra, Venta, origen, IFNULL(usuario_registro,'') usuario, fecha_registro " &
                "  FROM tbl_tc WHERE id_moneda=@m AND Fecha BETWEEN @d AND @h ORDER BY Fecha DESC",
                New MySql.Data.MySqlClient.MySqlParameter("@m", TipoCambioService.MONEDA_DOLAR),
                New MySql.Data.MySqlClient.MySqlParameter("@d", _desde.Value.Date),
                New MySql.Data.MySqlClient.MySqlParameter("@h", _hasta.Value.Date))

            ' One extra row holds the fixed header: 20 rates give 21 grid rows. An empty result
            ' leaves only the header row.
            _grid.Redim(dt.Rows.Count + 1, _headers.Length)
            _grid.FixedRows = 1

            Dim estiloHeader = SourceGridStyleHelper.ObtenerHeaderView()
            For i = 0 To _headers.Length - 1
                _grid(0, i) = New ColumnHeader(_headers(i)) With {.View = estiloHeader}
            Next

            ' The array is indexed by DayOfWeek, whose values start at Sunday = 0, so the list has
            ' to begin with domingo.
            Dim dias() As String = {"domingo", "lunes", "martes", "miércoles", "jueves", "viernes", "sábado"}

            For f = 0 To dt.Rows.Count - 1
                Dim fila = dt.Rows(f)
                Dim fecha = Convert.ToDateTime(fila("Fecha"))
                Dim origen = Convert.ToString(fila("origen"))

                ' RegistrarManual parses this text back into a date, and it parses the N4 texts in
                ' columns 2 and 3 back into prices.
                Celda(f + 1, 0, fecha.ToString("dd/MM/yyyy"), ContentAlignment.MiddleCenter)
                Celda(f + 1, 1, dias(fecha.DayOfWeek), ContentAlignment.MiddleLeft)
                Celda(f + 1, 2, Convert.ToDecimal(fila("Compra")).ToString("N4"), ContentAlignment.MiddleRight)

                Dim vistaTotal = SourceGridStyleHelper.ObtenerVistaTotal()
                ' Venta gets the total view so the sale price stands out from the other columns.
                Dim celdaV As New Cell(Convert.ToDecimal(fila("Venta")).ToString("N4"), GetType(String)) With {.View = vistaTotal}
                If celdaV.Editor IsNot Nothing Then celdaV.Editor.EnableEdit = False
                _grid(f + 1, 3) = celdaV

                ' Origen, con su color y marca para identificarlo de un vistazo.
                Dim estilo = EstiloOrigen(origen)
                Dim celdaO As New Cell(estilo.marca & "  " & origen, GetType(String))
                Dim vistaO = SourceGridStyleHelper.ObtenerVistaSoloLectura(ContentAlignment.MiddleCenter)
                ' The colour from EstiloOrigen is applied to the view obtained for this cell, with
                ' white bold text on top.
                vistaO.BackColor = estilo.color
                vistaO.ForeColor = Color.White
                vistaO.Font = New Font("Segoe UI", 8.25!, FontStyle.Bold)
                celdaO.View = vistaO
                If celdaO.Editor IsNot Nothing Then celdaO.Editor.EnableEdit = False
                _grid(f + 1, 4) = celdaO

                Celda(f + 1, 5, Convert.ToString(fila("usuario")), ContentAlignment.MiddleLeft)
                ' fecha_registro can be NULL, in which case the cell is left blank instead of
                ' failing the conversion.
                Celda(f + 1, 6, If(IsDBNull(fila("fecha_registro")), "", Convert.ToDateTime(fila("fecha_registro")).ToString("dd/MM/yy HH:mm")), ContentAlignment.MiddleCenter)
            Next

            SourceGridStyleHelper.AplicarBanding(_grid)
            ' Column widths are measured after every cell, including the header, has been filled.
            AjustarAnchoAlTexto()
            _grid.Refresh()

            ' Resumen de lo que falta: los dias habiles del rango sin registro.
            Dim sinRegistro = DiasHabilesSinRegistro()
            _lblResumen.Text = $"{dt.Rows.Count} registros" &
                If(sinRegistro > 0, $"  ·  faltan {sinRegistro} día(s) hábil(es)", "  ·  sin huecos")
            ' The label turns amber when gaps remain and teal when the range is complete.
            _lblResumen.ForeColor = If(sinRegistro > 0, Color.FromArgb(180, 95, 6), Color.FromArgb(13, 110, 106))
            _bitacora.Info("Consulta", $"{dt.Rows.Count} registros entre {_desde.Value:dd/MM/yyyy} y {_hasta.Value:dd/MM/yyyy}.")
        Catch ex As Exception
            ' Any failure in the query or in filling the grid is logged and shown in the activity
            ' panel instead of propagating.
            EventLogHelper.LogError("frmTipoCambio.Cargar", ex, Nothing)
            _bitacora.Falla("Consulta", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sets each column to its widest non-empty text plus 20 pixels, with a floor of 60. A widest
    ''' text of 35 px gives 60, and one of 100 px gives 120.
    ''' </summary>
    Private Sub AjustarAnchoAlTexto()
        Try
            ' Uses the grid's font when it has one and falls back to the form's font otherwise.
            Dim f As Font = If(_grid.Font, Me.Font)
            For c = 0 To _grid.ColumnsCount - 1
                Dim ancho = 0
                For r = 0 To _grid.RowsCount - 1
                    Dim celda = _grid(r, c)
                    If celda Is Nothing Then Continue For
                    Dim txt = Convert.ToString(celda.Value)
                    If String.IsNullOrEmpty(txt) Then Continue For
                    ancho = Math.Max(ancho, TextRenderer.MeasureText(txt, f).Width)
                Next
                _grid.Columns(c).Width = Math.Max(60, ancho + 20)
            Next
        Catch
        End Try
    End Sub

    Private Sub Celda(fila As Integer, col As Integer, texto As String, alineacion As ContentAlignment)
        Dim c As Cell = New Cell(texto, GetType(String)) With {
            .View = SourceGridStyleHelper.ObtenerVistaSoloLectura(alineacion)
        }
        If c.Editor IsNot Nothing Then c.Editor.EnableEdit = False
        _grid(fila, col) = c
    End Sub

    ' Color de fondo y marca para cada origen, así se identifican de un vistazo.
    Private Function EstiloOrigen(origen As String) As (color As Color, marca As String)
        ' Matching trims the text and ignores case, so " sunat" counts as SUNAT. Nothing is
        ' treated as empty and falls to the grey "?" style.
        Select Case (If(origen, "")).Trim.ToUpperInvariant
            Case "SUNAT" : Return (Color.FromArgb(46, 139, 87), "✔")
            Case "MANUAL" : Return (Color.FromArgb(180, 95, 6), "✎")
            Case "ARRASTRADO" : Return (Color.FromArgb(192, 57, 43), "⚠")
            Case Else : Return (Color.FromArgb(120, 134, 150), "?")
        End Select
    End Function

    ' Cuenta los dias habiles (lun-vie) del rango que aun no tienen tipo de cambio:
    ' son los huecos que todavia hay que rellenar.
    Private Function DiasHabilesSinRegistro() As Integer
        Try
            Dim dt = DatabaseHelper.ExecuteQuery(
                "SELECT Fecha FROM tbl_tc WHERE id_moneda=@m AND Fecha BETWEEN @d AND @h",
                New MySql.Data.MySqlClient.MySqlParameter("@m", TipoCambioService.MONEDA_DOLAR),
                New MySql.Data.MySqlClient.MySqlParameter("@d", _desde.Value.Date),
                New MySql.Data.MySqlClient.MySqlParameter("@h", _hasta.Value.Date))
            ' Stores dates with the time stripped, so lookups against midnight-based loop days
            ' match.
            Dim registrados As New HashSet(Of Date)
            For Each r As DataRow In dt.Rows
                registrados.Add(Convert.ToDateTime(r("Fecha")).Date)
            Next
            Dim faltan As Integer = 0
            Dim d As Date = _desde.Value.Date
            ' Only Saturdays and Sundays are excluded, so a weekday holiday with no row counts as
            ' missing. For a Monday-to-Sunday range with rows only on Monday and Tuesday, the
            ' count is 3. Days after today inside the range are counted too.
            Do While d <= _hasta.Value.Date
                If d.DayOfWeek <> DayOfWeek.Saturday AndAlso d.DayOfWeek <> DayOfWeek.Sunday AndAlso Not registrados.Contains(d) Then faltan += 1
                d = d.AddDays(1)
            Loop
            Return faltan
        Catch
            ' On error the count is 0, which Cargar displays as "sin huecos".
            Return 0
        End Try
    End Function

    ' Trae de SUNAT todo lo que falta del rango, no solo el tipo de cambio de hoy, asi
    ' un rango pedido a mano se completa de un solo toque.
    Private Sub SincronizarSunat()
        Dim rangoDesde = _desde.Value.Date
        Dim rangoHasta = _hasta.Value.Date
        ' Caps the range at today, since rates for future days cannot be fetched.
        If rangoHasta > Date.Today Then rangoHasta = Date.Today

        If rangoDesde > rangoHasta Then
            _bitacora.Aviso("SUNAT", "El rango no incluye ningún día pasado.")
            Return
        End If

        ' Counts calendar months inclusively. November of one year through February of the next
        ' gives 12 + 2 − 11 + 1 = 4. Requests are refused above 24 months.
        Dim meses As Integer = (rangoHasta.Year - rangoDesde.Year) * 12 + rangoHasta.Month - rangoDesde.Month + 1
        If meses > 24 Then
            _bitacora.Aviso("SUNAT", $"El rango abarca {meses} meses. Acotelo a dos anos o menos.")
            Return
        End If

        Try
            Me.Cursor = Cursors.WaitCursor
            _bitacora.Info("SUNAT", $"Consultando {meses} mes(es) a SUNAT...")
            ' Lets the wait cursor and the log message paint before the blocking service call
            ' starts.
            Application.DoEvents()

            Dim resumen = TipoCambioService.SincronizarMeses(rangoDesde, rangoHasta, TipoCambioService.MONEDA_DOLAR)
            ' Item1 is the number of rates saved and Item2 flags that the API stopped for too many
            ' requests. Partial results are still reported and shown.
            If resumen.Item2 Then
                _bitacora.Aviso("SUNAT", $"La API corto por exceso de consultas. Se alcanzaron a registrar {resumen.Item1}. " &
                    "Espere un minuto y vuelva a intentarlo.")
            ElseIf resumen.Item1 > 0 Then
                _bitacora.Exito("SUNAT", $"Se registraron {resumen.Item1} tipo(s) de cambio.")
            Else
                _bitacora.Info("SUNAT", "No habia ninguno pendiente: el rango ya estaba completo.")
            End If
            ' Reloads after all three outcomes, so saved rows and the new gap count appear
            ' immediately.
            Cargar()
        Catch ex As Exception
            EventLogHelper.LogError("frmTipoCambio.SincronizarSunat", ex, Nothing)
            _bitacora.Falla("SUNAT", ex.Message)
        Finally
            ' Restores the cursor whether the sync succeeded, failed or threw.
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ' Abre el cuadro de carga a mano. Prellena el dia de la fila seleccionada (o el de
    ' "hasta" si no hay ninguna) y sus precios, para corregir a partir de lo que ya hay.
    Private Sub RegistrarManual()
        Dim fechaInicial = _hasta.Value.Date
        Dim compraInicial As Decimal = 0
        Dim ventaInicial As Decimal = 0

        Dim filaSel = SourceGridStyleHelper.FilaSeleccionada(_grid)
        ' A row index above 0 excludes the header row. Values are read from the displayed texts,
        ' not from the database.
        If filaSel > 0 Then
            Date.TryParse(Convert.ToString(_grid(filaSel, 0).Value), fechaInicial)
            Decimal.TryParse(Convert.ToString(_grid(filaSel, 2).Value), compraInicial)
            Decimal.TryParse(Convert.ToString(_grid(filaSel, 3).Value), ventaInicial)
        End If

        Using frm As New frmTipoCambioEdicion(fechaInicial, compraInicial, ventaInicial)
            If frm.ShowDialog(Me) = DialogResult.OK Then
                ' Hand-entered rates are saved with origin MANUAL, which EstiloOrigen shows in
                ' amber with a pencil mark.
                If TipoCambioService.Guardar(frm.Fecha, TipoCambioService.MONEDA_DOLAR, frm.Compra, frm.Venta, "MANUAL") Then
                    _bitacora.Exito("Manual", $"{frm.Fecha:dd/MM/yyyy}: compra {frm.Compra:N4}, venta {frm.Venta:N4}.")
                    ' Moves hasta forward when the saved date is later, so the new row falls
                    ' inside the reloaded range. An earlier date does not change desde.
                    _hasta.Value = If(frm.Fecha > _hasta.Value.Date, frm.Fecha, _hasta.Value)
                    Cargar()
                Else
                    _bitacora.Falla("Manual", "No se pudo guardar. Revise el registro de eventos.")
                End If
            End If
        End Using
    End Sub

    Private Sub Grid_DobleClic(sender As Object, e As MouseEventArgs)
        ' Double-clicking anywhere on the grid opens the same dialog, prefilled from the selected
        ' row.
        RegistrarManual()
    End Sub

    Private Sub Exportar()
        Try
            ' The file name carries the current timestamp to the second, so repeated exports do
            ' not overwrite each other.
            Dim archivo = System.IO.Path.Combine(Declaraciones.Ruta, $"tipocambio_{Date.Now:yyyyMMdd_HHmmss}.xlsx")
            Dim sql As String =
                "SELECT Fecha, Compra, Venta, origen, usuario_registro, fecha_registro " &
                $"  FROM tbl_tc WHERE id_moneda={TipoCambioService.MONEDA_DOLAR} " &
                $"   AND Fecha BETWEEN '{_desde.Value:yyyy-MM-dd}' AND '{_hasta.Value:yyyy-MM-dd}' " &
                " ORDER BY Fecha DESC"
            ' Exports the same dollar rows and range that the grid shows, with the user column
            ' taken raw instead of blank-filled.
            ExportarXML.ExportarDataSet(sql, archivo, True)

            ' Success is judged by whether the file exists after the export, since ExportarDataSet
            ' returns nothing to check.
            If File.Exists(archivo) Then
                _bitacora.Exito("Exportar", archivo)
            Else
                _bitacora.Falla("Exportar", "No se generó el archivo de Excel.")
            End If
        Catch ex As Exception
            EventLogHelper.LogError("frmTipoCambio.Exportar", ex, Nothing)
            _bitacora.Falla("Exportar", ex.Message)
        End Try
    End Sub

End Class
