''' <summary>
''' Helper compartido para sumar columnas numericas en ListView y mostrar un
''' resumen agregado en ToolStripStatusLabel.
'''
''' Uso tipico (en cada pantalla donde el panel inferior tenia una columna):
'''
'''   Dim total = ResumenHelper.SumarColumnaLst(lst, idxColTotal)
'''   ResumenHelper.MostrarResumen(tToolStripLabel, lst.Items.Count, total)
'''
''' El resumen se muestra junto con el contador (ej. "5 doc(s) — Total S/ 1500.00")
''' mediante MessageBoxEffects.ShowMessageToolsTrip.
'''
''' Tambien soporta montos con separador de miles ("1,234.56") y simbolos de
''' moneda ("S/", "$", "PEN", "USD"). Si ningun item es numerico devuelve 0.
''' </summary>
Public Module ResumenHelper

    ' Constantes de paridad estable: misma moneda y formato para todas las pantallas.
    Private ReadOnly _esPe As Globalization.CultureInfo = New Globalization.CultureInfo("es-PE")
    Private ReadOnly _estiloNumero As Globalization.NumberStyles =
        Globalization.NumberStyles.Currency

    ' ══ Colores del sistema (NANO) ══
    Private ReadOnly _azul As Color = Color.FromArgb(12, 68, 124)
    Private ReadOnly _rojo As Color = Color.FromArgb(192, 57, 43)
    Private ReadOnly _verde As Color = Color.FromArgb(39, 174, 96)
    Private ReadOnly _ambar As Color = Color.FromArgb(191, 122, 0)
    Private ReadOnly _bgPanel As Color = Color.FromArgb(245, 247, 250)
    Private ReadOnly _bgFila As Color = Color.White
    Private ReadOnly _bgSep As Color = Color.FromArgb(200, 210, 220)
    Private ReadOnly _gris As Color = Color.FromArgb(80, 80, 80)

    ' ══ ToolTip reutilizable ══
    Private ReadOnly _tip As New ToolTip With {.AutomaticDelay = 250, .ShowAlways = True}

    ' ══════════════════════════════════════════════════════════════
    '  MODELO DE DATOS PARA CONSTRUIR EL DASHBOARD
    '
    '  El helper define la estructura; cada pantalla define QUÉ data mostrar.
    '  Mismo lenguaje visual en todas las pantallas = paridad estable.
    ' ══════════════════════════════════════════════════════════════

    Public Class KpiItem
        Public Property Etiqueta As String
        Public Property Valor As String
        Public Property Color As Color = Color.Empty      ' Empty = azul defecto
        Public Property Bold As Boolean = False
        Public Property AlHacerClic As Action = Nothing    ' Accion al clicar (drill-down)
    End Class

    Public Class Seccion
        Public Property Titulo As String
        Public Property Icono As String = ""               ' Ej. "📋", "💰"
        Public Property Items As New List(Of KpiItem)      ' KPIs de esta seccion
    End Class

    ''' <summary>
    ''' Pinta un dashboard completo en el Dock=Right, reemplazando cualquier
    ''' contenido previo. Cada seccion es un titulo + KPIs clicables.
    ''' El ancho se calcula segun el ancho actual del panel contenedor.
    ''' </summary>
    ''' <param name="panel">Panel Dock=Right que contendra el dashboard.</param>
    ''' <param name="secciones">Lista de secciones con sus KPIs.</param>
    Public Sub PintarDashboard(panel As Panel, secciones As List(Of Seccion))
        If panel Is Nothing OrElse secciones Is Nothing Then Return
        panel.SuspendLayout()
        ' Everything previously in the panel is removed, so each call replaces the whole
        ' dashboard. The dashboard an earlier call built is released; controls the form put there
        ' are only removed, since forms add them back.
        Dim previo As Control = panel.Controls("_FlowResumenDashboard")
        panel.Controls.Clear()
        If previo IsNot Nothing Then _Liberar(previo)

        ' Ancho util del dashboard segun el panel contenedor
        Dim w As Integer = Math.Max(120, panel.ClientSize.Width - 16 - 18)

        ' FlowLayoutPanel vertical con scroll interno
        Dim flow As New FlowLayoutPanel With {
            .Name = "_FlowResumenDashboard",
            .Dock = System.Windows.Forms.DockStyle.Fill,
            .FlowDirection = FlowDirection.TopDown,
            .WrapContents = False,
            .AutoScroll = True,
            .Padding = New Padding(8, 8, 8, 8),
            .BackColor = _bgPanel
        }

        ' Every title, row and separator gets the same width w. With the default 250-pixel panel
        ' that is 250 - 16 - 18 = 216, and it is never less than 120.
        For Each seccion As Seccion In secciones
            ' Titulo de la seccion
            Dim titulo As String = seccion.Titulo
            ' Icono must not be Nothing. Its default of "" means no icon, and Nothing would throw
            ' here.
            If seccion.Icono.Length > 0 Then titulo = seccion.Icono & " " & titulo
            flow.Controls.Add(_NuevoTitulo(titulo, w))

            ' KPIs
            For Each kpi As KpiItem In seccion.Items
                ' Only a color that was never set (Color.Empty) falls back to the standard blue.
                ' Black or transparent colors are kept as given.
                flow.Controls.Add(_NuevoKpi(
                    kpi.Etiqueta, kpi.Valor,
                    If(kpi.Color = Color.Empty, _azul, kpi.Color),
                    kpi.Bold, w, kpi.AlHacerClic))
            Next

            ' Separador entre secciones
            flow.Controls.Add(_NuevoSeparador(w))
        Next

        ' The flow panel is attached only after it is filled, and layout is suspended, so the
        ' dashboard lays out once instead of once per row.
        panel.Controls.Add(flow)
        panel.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Disposes a dashboard control built here with its children. The shared tooltip first lets go
    ''' of each one, and the Font each label here gets of its own, which Dispose leaves, goes too.
    ''' </summary>
    Private Sub _Liberar(ctrl As Control)
        For Each hijo As Control In ctrl.Controls.Cast(Of Control)().ToArray()
            _Liberar(hijo)
        Next
        _tip.SetToolTip(ctrl, Nothing)
        Dim fuente As Font = If(TypeOf ctrl Is Label, ctrl.Font, Nothing)
        ctrl.Dispose()
        If fuente IsNot Nothing Then fuente.Dispose()
    End Sub

    Private Function _NuevoTitulo(texto As String, ancho As Integer) As Label
        Return New Label With {
            .Text = texto,
            .AutoSize = False,
            .Width = ancho,
            .Height = 26,
            .Font = New Font("Segoe UI Semibold", 10.5F, FontStyle.Bold),
            .ForeColor = _azul,
            .AutoEllipsis = True,
            .Margin = New Padding(0, 6, 0, 2)
        }
    End Function

    Private Function _NuevoKpi(etiqueta As String, valor As String,
                                 color As Color, bold As Boolean,
                                 ancho As Integer,
                                 Optional alHacerClic As Action = Nothing) As TableLayoutPanel
        Dim tlp As New TableLayoutPanel With {
            .Width = ancho,
            .Height = 30,
            .Margin = New Padding(0, 0, 0, 2),
            .BackColor = _bgFila,
            .ColumnCount = 2,
            .RowCount = 1,
            .Padding = New Padding(8, 4, 8, 4)
        }
        ' The label gets 52% of the row and the value 48%. Text that does not fit is cut with an
        ' ellipsis and shown complete in the tooltip.
        tlp.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 52))
        tlp.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 48))

        Dim etiText As New Label With {
            .Text = etiqueta, .Dock = DockStyle.Fill,
            .Font = New Font("Segoe UI", 8.5F),
            .TextAlign = ContentAlignment.MiddleLeft,
            .ForeColor = _gris,
            .AutoEllipsis = True
        }

        Dim valText As New Label With {
            .Text = valor, .Dock = DockStyle.Fill,
            .Font = New Font("Segoe UI Semibold", 9.5F, If(bold, FontStyle.Bold, FontStyle.Regular)),
            .TextAlign = ContentAlignment.MiddleRight,
            .ForeColor = color, .AutoEllipsis = True
        }

        ' Tooltip con el valor completo por si la columna valor se truncó por ancho
        Dim tipTxt As String = $"{etiqueta}: {valor}"
        If alHacerClic IsNot Nothing Then
            tipTxt &= vbCrLf & "Clic para ver el detalle"
        End If
        _tip.SetToolTip(etiText, tipTxt)
        _tip.SetToolTip(valText, tipTxt)
        ' The tooltip is set on all three controls so it appears wherever the cursor is over the
        ' row, including over the labels.
        _tip.SetToolTip(tlp, tipTxt)

        tlp.Controls.Add(etiText, 0, 0)
        tlp.Controls.Add(valText, 1, 0)

        If alHacerClic IsNot Nothing Then
            ' Aspecto "clicable": cursor mano + fondo resaltado al pasar el cursor
            Dim hoverBg As Color = Color.FromArgb(232, 240, 250)
            Dim normalBg As Color = _bgFila
            ' Hover, cursor and click are wired on the row and both labels, because the labels
            ' fill the row and receive the mouse events instead of the row.
            For Each ctrl As Control In New Control() {tlp, etiText, valText}
                ctrl.Cursor = Cursors.Hand
                AddHandler ctrl.MouseEnter, Sub(s, e)
                                               tlp.BackColor = hoverBg
                                           End Sub
                AddHandler ctrl.MouseLeave, Sub(s, e)
                                               tlp.BackColor = normalBg
                                           End Sub
                AddHandler ctrl.Click, Sub(s, e)
                                           Try
                                               ' Any exception from the drill-down action is
                                               ' swallowed, so a failing click leaves the dashboard
                                               ' unchanged and shows nothing.
                                               alHacerClic.Invoke()
                                           Catch
                                           End Try
                                       End Sub
            Next
        End If

        Return tlp
    End Function

    Private Function _NuevoSeparador(ancho As Integer) As Panel
        Return New Panel With {
            .Width = ancho,
            .Height = 1,
            .BackColor = _bgSep,
            .Margin = New Padding(0, 4, 0, 4)
        }
    End Function

    ''' <summary>
    ''' Devuelve el panel derecho existente para el resumen (reutilizando
    ''' el control si ya fue creado antes por otra llamada) o crea uno nuevo
    ''' con Dock=Right del ancho especificado. Nombre estable
    ''' "_PanelResumenDashboard" para búsqueda tolerante en cada formulario.
    ''' </summary>
    Public Function ObtenerOcrearPanelResumen(form As Form,
                                               listView As Control,
                                               Optional anchoSugerido As Integer = 250) As Panel
        ' Si ya existe el panel estandarizado (lo creó el diseñador o una llamada
        ' previa), lo reutilizamos tal cual para no duplicar y mantener el ancho
        ' que el usuario (o el diseñador) haya definido.
        For Each ctrl As Control In form.Controls.Find("_PanelResumenDashboard", True)
            ' Find searches the whole form recursively and returns the first Panel with this name.
            ' A non-Panel control with the same name is skipped. When a panel is reused,
            ' anchoSugerido is not applied and its current width is kept.
            If TypeOf ctrl Is Panel Then Return CType(ctrl, Panel)
        Next
        ' Crear y devolver el panel derecho estandar para el dashboard
        Dim derecho As New Panel With {
            .Name = "_PanelResumenDashboard",
            .Dock = DockStyle.Right,
            .Width = anchoSugerido,
            .BackColor = _bgPanel
        }
        ' The panel goes into the ListView's own container so it docks beside the list. Without a
        ' list or parent it is added to the form itself.
        Dim destino As Control = If(listView IsNot Nothing AndAlso listView.Parent IsNot Nothing,
                                     listView.Parent, form)
        destino.Controls.Add(derecho)
        ' The panel is brought to the front of its container's z-order, which decides where it
        ' sits among the docked siblings. Docking runs from back to front, so the list is then
        ' brought in front of it: the panel docks first and the Fill list shrinks beside it.
        derecho.BringToFront()
        If listView IsNot Nothing AndAlso listView.Parent Is destino Then listView.BringToFront()
        Return derecho
    End Function

    ''' <summary>Color azul estándar NANO (para label/columnas genéricas).</summary>
    Public ReadOnly Property ColorAzul As Color
        Get
            Return _azul
        End Get
    End Property

    ''' <summary>Color rojo (alertas, pendientes).</summary>
    Public ReadOnly Property ColorRojo As Color
        Get
            Return _rojo
        End Get
    End Property

    ''' <summary>Color verde (aceptados, ok).</summary>
    Public ReadOnly Property ColorVerde As Color
        Get
            Return _verde
        End Get
    End Property

    ''' <summary>Color ámbar (en proceso).</summary>
    Public ReadOnly Property ColorAmbar As Color
        Get
            Return _ambar
        End Get
    End Property
    ''' <summary>
    ''' Suma los valores numéricos de una columna del lst. Soporta:
    ''' - formato es-PE e invariante indistintamente.
    ''' - parsing con símbolos de moneda y espacios.
    ''' 
    ''' Retorna 0 si el ListView es nulo, está vacío o la columna es negativa.
    ''' Las filas sin esa columna se cuentan como ignoradas sin romper.
    ''' </summary>
    ''' <param name="lst">ListView cuyas filas se van a sumar.</param>
    ''' <param name="columna">Índice de la columna a sumar (0-based).</param>
    ''' <param name="sumadas">Salida: cuantas celdas se sumaron realmente.</param>
    ''' <param name="ignoradas">Salida: cuantas celdas no son numericas.</param>
    Public Function SumarColumnaLst(lst As ListView, columna As Integer,
                                     Optional ByRef sumadas As Integer = 0,
                                     Optional ByRef ignoradas As Integer = 0) As Double
        Dim total As Double = 0
        ' The out counters are reset before the early return, so callers see 0 and 0 for a null
        ' list, a negative column or an empty list.
        sumadas = 0
        ignoradas = 0
        If lst Is Nothing OrElse columna < 0 OrElse lst.Items.Count = 0 Then Return 0

        For Each item As ListViewItem In lst.Items
            ' Rows with fewer subitems than the requested column are counted as ignored and do not
            ' stop the loop.
            If columna >= item.SubItems.Count Then
                ignoradas += 1 : Continue For
            End If
            Dim raw = item.SubItems(columna).Text
            If String.IsNullOrWhiteSpace(raw) Then
                ' A blank cell is counted in sumadas even though it adds nothing, so sumadas +
                ' ignoradas always equals the number of rows.
                sumadas += 1 : Continue For  ' una celda vacia no rompe el total
            End If
            Dim parse As Double = 0
            ' NumberStyles.Currency also accepts parentheses and a leading or trailing sign, so
            ' "(1,200.00)" adds -1200 to the total rather than being ignored.
            If TryParseImporte(raw, parse) Then
                total += parse
                sumadas += 1
            Else
                ignoradas += 1
            End If
        Next
        Return total
    End Function

    ''' <summary>
    ''' Convierte un string con monto a Double aplicando limpieza:
    ''' - Quita símbolos de moneda comunes ("S/", "$", "PEN", "USD").
    ''' - Convierte NBSP en espacio y recorta los espacios de los extremos.
    ''' - Usa NumberStyles.Currency con la cultura es-PE y, si falla, con la
    '''   cultura invariante.
    ''' </summary>
    ''' <param name="raw">Texto a convertir.</param>
    ''' <param name="valor">Salida: valor Double parseado.</param>
    ''' <returns>True si se pudo parsear. False si el texto no es un número.</returns>
    Public Function TryParseImporte(raw As String, ByRef valor As Double) As Boolean
        valor = 0
        ' Blank or whitespace text counts as a valid amount of 0, so callers treat an empty cell
        ' as parsed rather than ignored. The cleanup that follows removes "S/", "s/", "$", "PEN"
        ' and "USD" anywhere in the text, case-sensitively, so "pen" or "usd" are kept and make
        ' the parse fail.
        If String.IsNullOrWhiteSpace(raw) Then Return True

        ' Limpieza previa: símbolos de moneda, espacios (incluyendo NBSP), prefijos
        Dim limpio = raw.
            Replace("S/", "").
            Replace("s/", "").
            Replace("$", "").
            Replace(Chr(160), " ").
            Replace("PEN", "").
            Replace("USD", "").
            Trim()

        ' String vacio tras limpieza: es un valor numerico de monto 0
        If limpio.Length = 0 Then Return True

        ' 1. Intento con cultura es-PE (","=miles, "."=decimal)
        If Double.TryParse(limpio, _estiloNumero, _esPe, valor) Then Return True
        ' 2. Intento con InvariantCulture (","=miles, "."=decimal)
        If Double.TryParse(limpio, _estiloNumero, Globalization.CultureInfo.InvariantCulture, valor) Then Return True

        ' 3. No es un numero: el llamador lo marca como ignorado
        Return False
    End Function

    ''' <summary>
    ''' Muestra un resumen al usuario con formato agregado mediante
    ''' MessageBoxEffects.ShowMessageToolsTrip en el status item indicado.
    ''' </summary>
    ''' <param name="toolStripLabel">Etiqueta (ToolStripStatusLabel) de destino.</param>
    ''' <param name="cantidad">Total de documentos visibles (Items.Count).</param>
    ''' <param name="total">Total acumulado.</param>
    ''' <param name="ignoradas">Total de filas con valor no numérico.</param>
    ''' <param name="etiquetaTotal">Nombre de la columna. Ej: "Total", "Pagado".</param>
    Public Sub MostrarResumen(toolStripLabel As ToolStripStatusLabel,
                              cantidad As Integer, total As Double,
                              Optional ignoradas As Integer = 0,
                              Optional etiquetaTotal As String = "Total")
        ' Any failure while showing the message is swallowed, so the status bar simply keeps its
        ' previous text.
        Try
            ' "S/" is fixed text, while N0 and N2 use the current thread culture rather than
            ' es-PE. For example, 1500 with "Total" shows "1,500.00" or "1.500,00" depending on
            ' that culture.
            Dim msg As String = String.Format("{0:N0} doc(s) — {1} S/ {2:N2}", cantidad, etiquetaTotal, total)
            If ignoradas > 0 Then
                msg &= $"  ⚠ {ignoradas} fila(s) sin valor numérico"
                MessageBoxEffects.ShowMessageToolsTrip(toolStripLabel, msg, MessageBoxEffects.MessageType.Warning)
            Else
                MessageBoxEffects.ShowMessageToolsTrip(toolStripLabel, msg, MessageBoxEffects.MessageType.Hability)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Variante para pintar el resumen en un Label de la barra inferior.
    ''' Útil cuando la pantalla tiene Label_bar en lugar de ToolStripStatusLabel.
    ''' Sobrecarga simple: simplemente imprime texto sin doble efecto.
    ''' </summary>
    Public Sub PintarTotalEnLabel(lbl As Label, cantidad As Integer, total As Double,
                                   Optional etiqueta As String = "")
        If lbl Is Nothing Then Return
        ' etiqueta must not be Nothing; only the empty default means no prefix.
        Dim prefijo = If(etiqueta.Length > 0, etiqueta & " ", "")
        lbl.Text = $"{prefijo}{cantidad:N0} docs · S/ {total:N2}"
    End Sub

    ''' <summary>
    ''' Encuentra el índice de una columna por sus nombres posibles (búsqueda
    ''' tolerante: trim lower y acepta nombres alternativos). Devuelve -1 si
    ''' ninguno coincide. Pensado para encontrar columnas "Saldo_docs",
    ''' "Saldo de docs.", etc. sin repetir reglas en cada pantalla.
    ''' </summary>
    Public Function IndiceColumnaPorNombre(lst As ListView, ParamArray nombres As String()) As Integer
        If lst Is Nothing OrElse lst.Columns.Count = 0 Then Return -1
        ' Names are tried in the order given, and for each name the first matching column wins. An
        ' earlier name therefore takes priority over a later one.
        For Each nombre In nombres
            Dim objetivo = NormalizaNombre(nombre)
            For i As Integer = 0 To lst.Columns.Count - 1
                If NormalizaNombre(lst.Columns(i).Text) = objetivo Then Return i
            Next
        Next
        Return -1
    End Function

    Private Function NormalizaNombre(s As String) As String
        If String.IsNullOrEmpty(s) Then Return ""
        ' Only spaces and underscores are removed. "Saldo_docs" becomes "saldodocs", but "Saldo de
        ' docs." becomes "saldodedocs." and keeps the dot, so the two do not match.
        Return s.Trim().ToLowerInvariant().Replace(" ", "").Replace("_", "")
    End Function

    ''' <summary>
    ''' Formatea un valor numérico con estándares de la pantalla (misma
    ''' cultura, misma moneda, mismos decimales). Garantiza paridad visual.
    ''' </summary>
    Public Function FormatoCompacto(valor As Double) As String
        Return String.Format("{0:N2}", valor)
    End Function

    ''' <summary>
    ''' Formato abreviado para totales (Total, Saldo): millones con "M",
    ''' cientos de miles con "K" y el resto con dos decimales.
    ''' </summary>
    Public Function FormatoAbreviado(valor As Double) As String
        Dim absVal = Math.Abs(valor)
        ' For example, 1500000 becomes "1.50M". Separators follow the current culture, and the
        ' absolute value is checked so negative amounts are abbreviated too.
        If absVal >= 1000000 Then Return String.Format("{0:N2}M", valor / 1000000)
        ' Values from 100,000 up to just under a million are shown in thousands with one decimal.
        ' For example, 250000 becomes "250.0K", and 999999 becomes "1,000.0K" because of rounding.
        If absVal >= 100000 Then Return String.Format("{0:N1}K", valor / 1000)
        ' Below 100,000 the full value is kept. For example, 99999.5 becomes "99,999.50".
        Return String.Format("{0:N2}", valor)
    End Function

End Module
