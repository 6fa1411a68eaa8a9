Imports System.Text

Public Module ComandasService

    ' ═══════════════════════════════════════════════════════════════════════
    '  El servicio de comandas (cocina / barras).
    '
    '    1. DERIVACIÓN y EMISIÓN — el pedido se parte en una comanda por
    '       estación de preparación (tbl_areas tipo 2) y se envía a la
    '       impresora de cada una.
    '
    '    2. MONITOR — las comandas recorren su ciclo de vida: enviada →
    '       en preparación → lista → entregada.
    '
    '    3. PIN de cada estación — se guarda su resumen SHA-256, nunca el PIN
    '       en claro.
    ' ═══════════════════════════════════════════════════════════════════════


    ' ── Derivación — qué pedido va a qué estación de preparación ─────────

    ''' <summary>
    ''' Una línea del pedido que corresponde imprimir a una estación: lo que
    ''' quedó pendiente de esa estación y su cantidad.
    ''' </summary>
    Public Class LineaPendiente
        Public Property Secuencia As Integer
        Public Property Articulo As String = ""
        ''' <summary>Texto base: la parte asignada al área si hay, si no la descripción del plato.</summary>
        Public Property Descripcion As String = ""
        ''' <summary>Descripción pura del plato.</summary>
        Public Property Plato As String = ""
        ''' <summary>True si Descripcion es una parte del plato y no el plato completo.</summary>
        Public Property EsParte As Boolean = False
        Public Property Cantidad As Decimal
        Public Property Nota As String = ""
    End Class

    ''' <summary>
    ''' Una estación de preparación con algo que imprimir.
    ''' </summary>
    Public Class AreaConPendientes
        Public Property IdArea As Integer
        Public Property Nombre As String = ""
        Public Property Destino As String = "IMPRESORA"
        Public Property Impresora As String = ""
        Public Property MinutosAlerta As Integer = 10
        Public Property Lineas As New List(Of LineaPendiente)

        ''' <summary>Si la comanda de esta área debe salir imprimiéndose.</summary>
        ReadOnly Property VaAImpresora As Boolean
            Get
                ' Destino is compared in upper case, which PendientesPorArea ensures. Any other
                ' value makes the comanda go to neither the printer nor the Monitor, yet it is
                ' still created.
                Return Destino = "IMPRESORA" OrElse Destino = "AMBAS"
            End Get
        End Property

        ''' <summary>Si la comanda de esta área debe aparecer en el Monitor.</summary>
        ReadOnly Property VaAMonitor As Boolean
            Get
                Return Destino = "MONITOR" OrElse Destino = "AMBAS"
            End Get
        End Property
    End Class

    ' ───────────────────────────────────────────────────────────────────────
    '  Soporte — el servicio usa tablas y columnas opcionales. Si aún no
    '  existen, el servicio se calla en vez de tirar excepciones más abajo.
    ' ───────────────────────────────────────────────────────────────────────
    Private _tieneModificadores As Integer = -1
    Private _colsEnvio As Integer = -1

    ''' <summary>
    ''' Reinicia las cachés de presencia de columnas y tablas opcionales. Hay
    ''' que llamarlo cuando se corre una migración que añade o quita esquema
    ''' mientras la app sigue viva, para que el emisor de comandas reevalúe
    ''' desde cero.
    ''' </summary>
    Public Sub InvalidarCacheEsquema()
        ' After a reset, the next call checks again and reruns the ALTER.
        _colsEnvio = -1
        _tieneModificadores = -1
    End Sub

    Private Function HayTablaModificadores() As Boolean
        ' Cache states are -1 (not checked yet), 1 (present) and 0 (absent). An error counts as
        ' absent and stays cached until InvalidarCacheEsquema is called.
        If _tieneModificadores >= 0 Then Return _tieneModificadores = 1
        Try
            Dim n As String =
                Conexion.BuscarDato("SELECT COUNT(*) FROM information_schema.tables WHERE table_schema = DATABASE() AND table_name = 'tbl_pedidod_modificadores'", 0)
            _tieneModificadores = If(CInt(Val(n)) > 0, 1, 0)
        Catch
            _tieneModificadores = 0
        End Try
        Return _tieneModificadores = 1
    End Function

    ''' <summary>
    ''' Comprueba y añade a tbl_comandas las columnas de emisor/terminal.
    ''' Idempotente (ADD COLUMN IF NOT EXISTS).
    ''' </summary>
    Private Function TieneColumnasEnvio() As Boolean
        ' The ALTER is tried once per cache cycle and its failure is ignored. Only the later
        ' information_schema check decides whether the columns are used.
        If _colsEnvio >= 0 Then Return _colsEnvio = 1
        Try
            BDTools.UpdateRegistrosS(
                "ALTER TABLE tbl_comandas " &
                " ADD COLUMN IF NOT EXISTS enviada_por    VARCHAR(60) DEFAULT NULL AFTER mozo, " &
                " ADD COLUMN IF NOT EXISTS terminal_envio VARCHAR(60) DEFAULT NULL AFTER enviada_por")
        Catch
        End Try
        Try
            Dim n As String =
                Conexion.BuscarDato("SELECT COUNT(*) FROM information_schema.columns WHERE table_schema = DATABASE() AND table_name = 'tbl_comandas' AND column_name = 'enviada_por'", 0)
            _colsEnvio = If(CInt(Val(n)) > 0, 1, 0)
        Catch
            _colsEnvio = 0
        End Try
        Return _colsEnvio = 1
    End Function

    ''' <summary>Usuario logueado que emite la comanda.</summary>
    Private Function EmisorActual() As String
        Try
            Return (BDTools._usuarioLogueado & "").Trim()
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>Nombre del equipo que está emitiendo (ej. PC-MOSTRADOR).</summary>
    Private Function TerminalActual() As String
        Try
            Return Environment.MachineName.Trim()
        Catch
            Return ""
        End Try
    End Function

    ' ───────────────────────────────────────────────────────────────────────
    '  Derivación — lectura (qué debe salir del pedido)
    ' ───────────────────────────────────────────────────────────────────────

    ''' <summary>
    ''' Qué hay pendiente de cada estación de preparación en un pedido: lo que
    ''' la estación todavía no sacó. Si ya todo salió, la lista vuelve vacía.
    ''' </summary>
    Public Function PendientesPorArea(serie As Integer, pedido As Integer) As List(Of AreaConPendientes)
        Dim res As New List(Of AreaConPendientes)
        ' La nota de cada producto: la observación del cliente
        ' (tbl_pedidod.Comentarios) más los modificadores elegidos.
        Dim extraNota As String = If(HayTablaModificadores(),
            "       TRIM(CONCAT_WS(' · ', " &
            "NULLIF(TRIM(IFNULL(d.Comentarios,'')),''), " &
            "            (SELECT GROUP_CONCAT(CONCAT_WS(': ', NULLIF(TRIM(g.nombre),''), pm.nombre) " &
            "                       ORDER BY IFNULL(g.orden, pm.id), pm.id SEPARATOR ' · ') " &
            "               FROM tbl_pedidod_modificadores pm " &
            "               LEFT JOIN tbl_pos_modificadores o ON o.id = pm.id_opcion " &
            "               LEFT JOIN tbl_modificador_grupos g ON g.id = o.id_grupo " &
            "              WHERE pm.id_terminal = d.id_terminal AND pm.id_venta = d.id_venta " &
            "                AND pm.secuencia = d.Secuencia))) AS nota, ",
            "       IFNULL(d.Comentarios,'') AS nota, ")
        Dim sql As String =
            "SELECT a.id AS id_area, a.Descripcion AS area, a.destino, IFNULL(a.impresora,'') AS impresora, " &
            "       a.minutos_alerta, " &
            "       d.Secuencia, d.id_articulo, " &
            "       LEFT(COALESCE(NULLIF(TRIM(aa.parte),''), ar.Descripcion, d.id_articulo), 120) AS descripcion, " &
            "       IFNULL(NULLIF(TRIM(aa.parte),''),'') AS parte, " &
            "       LEFT(IFNULL(ar.Descripcion, d.id_articulo), 120) AS plato, " & extraNota &
            "       d.Cantidad - IFNULL(( " &
            "           SELECT SUM(ci.cantidad) FROM tbl_comanda_items ci " &
            "             JOIN tbl_comandas c ON c.id = ci.id_comanda " &
            "            WHERE c.id_terminal = d.id_terminal AND c.id_venta = d.id_venta " &
            "              AND c.id_area = a.id AND c.estado <> 'ANULADA' " &
            "              AND ci.secuencia = d.Secuencia), 0) AS pendiente " &
            "  FROM tbl_pedidod d " &
            "  JOIN tbl_articulo_areas_atencion aa ON aa.id_articulo = d.id_articulo " &
            "  JOIN tbl_areas a ON a.id = aa.id_area AND a.tipo = 2 AND a.activo = 1 " &
            "  LEFT JOIN tbl_articulos ar ON ar.id = d.id_articulo " &
            " WHERE d.id_terminal = " & serie & " AND d.id_venta = " & pedido & " AND d.flag = 'P' " &
            "HAVING pendiente > 0 " &
            " ORDER BY IFNULL(a.orden, a.id), d.Secuencia"

        Try
            Dim ds = BDTools.CargaDS(sql)
            If ds Is Nothing OrElse ds.Tables.Count = 0 Then Return res
            For Each r As DataRow In ds.Tables(0).Rows
                Dim idArea As Integer = CInt(Val(r("id_area").ToString()))
                ' Rows for one area arrive together, so each area gets a single AreaConPendientes,
                ' which is appended in query order.
                Dim estacion As AreaConPendientes = res.FirstOrDefault(Function(x) x.IdArea = idArea)
                If estacion Is Nothing Then
                    estacion = New AreaConPendientes() With {
                        .IdArea = idArea,
                        .Nombre = r("area").ToString().Trim(),
                        .Destino = r("destino").ToString().ToUpperInvariant(),
                        .Impresora = r("impresora").ToString().Trim(),
                        .MinutosAlerta = CInt(Val(r("minutos_alerta").ToString()))
                    }
                    res.Add(estacion)
                End If
                estacion.Lineas.Add(New LineaPendiente() With {
                    .Secuencia = CInt(Val(r("Secuencia").ToString())),
                    .Articulo = r("id_articulo").ToString().Trim(),
                    .Descripcion = r("descripcion").ToString().Trim(),
                    .Cantidad = CDec(Val(r("pendiente").ToString().Replace(",", ""))),
                    .Nota = r("nota").ToString().Trim()
                })
            Next
            ds.Dispose()
        Catch ex As Exception
            EventLogHelper.LogError("ComandasService.PendientesPorArea", ex, $"{serie}-{pedido}")
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Las líneas del pedido que no tienen ninguna estación de preparación
    ''' activa asignada. Son fallos de configuración y se avisan al usuario
    ''' en vez de desaparecer del pedido en silencio.
    ''' </summary>
    Public Function LineasSinArea(serie As Integer, pedido As Integer) As List(Of String)
        ' This uses the same line filter and the same active type-2 area rule as
        ' PendientesPorArea, so together they cover every line of the pedido. Entries look like
        ' "Línea 3: description".
        Dim res As New List(Of String)
        Dim sql As String =
            "SELECT d.Secuencia, d.id_articulo, LEFT(IFNULL(ar.Descripcion, d.id_articulo),60) AS descripcion " &
            "  FROM tbl_pedidod d " &
            "  LEFT JOIN tbl_articulos ar ON ar.id = d.id_articulo " &
            " WHERE d.id_terminal = " & serie & " AND d.id_venta = " & pedido & " AND d.flag = 'P' " &
            "   AND NOT EXISTS (SELECT 1 FROM tbl_articulo_areas_atencion aa " &
            "                     JOIN tbl_areas a ON a.id = aa.id_area AND a.tipo = 2 AND a.activo = 1 " &
            "                    WHERE aa.id_articulo = d.id_articulo) " &
            " ORDER BY d.Secuencia"
        Try
            Dim ds = BDTools.CargaDS(sql)
            If ds Is Nothing OrElse ds.Tables.Count = 0 Then Return res
            For Each r As DataRow In ds.Tables(0).Rows
                res.Add($"Línea {r("Secuencia")}: {r("descripcion").ToString().Trim()}")
            Next
            ds.Dispose()
        Catch ex As Exception
            EventLogHelper.LogError("ComandasService.LineasSinArea", ex, $"{serie}-{pedido}")
        End Try
        Return res
    End Function

    ' ───────────────────────────────────────────────────────────────────────
    '  Derivación — escritura (crear comandas)
    ' ───────────────────────────────────────────────────────────────────────

    ''' <summary>Resultado de emitir las comandas de un pedido.</summary>
    Public Class Resultado
        Public Property Emitidas As Integer = 0
        Public Property Impresas As Integer = 0
        ''' <summary>Comandas cuyo destino incluye Monitor (su ciclo de vida vive allí).</summary>
        Public Property AMonitor As Integer = 0
        Public Property Problemas As New List(Of String)
        ''' <summary>True si el pedido no tenía nada pendiente que mandar.</summary>
        Public Property NadaPendiente As Boolean = False
    End Class

    ''' <summary>
    ''' Crea las comandas que el pedido aún no tiene, una por estación con
    ''' algo pendiente, y las imprime donde corresponda. Cada estación va por
    ''' separado: que una falle no bloquea a las demás.
    ''' </summary>
    Public Function Emitir(serie As Integer, pedido As Integer, mesa As String, mozo As String) As Resultado
        Dim r As New Resultado()
        ' Unassigned lines are reported first. They never reach PendientesPorArea, which joins on
        ' the area.
        For Each problema In LineasSinArea(serie, pedido)
            r.Problemas.Add(problema & " — sin área de preparación asignada")
        Next
        Dim areas = PendientesPorArea(serie, pedido)
        ' Even when nothing is pending, Problemas still carries any lines without an area.
        If areas.Count = 0 Then
            r.NadaPendiente = True
            Return r
        End If
        For Each area In areas
            Try
                Dim idComanda As Integer = CrearComanda(serie, pedido, area, mesa, mozo)
                ' A zero id is reported and the loop moves on, so other areas still get their
                ' comandas.
                If idComanda = 0 Then
                    r.Problemas.Add($"{area.Nombre}: no se pudo registrar la comanda")
                    Continue For
                End If
                r.Emitidas += 1
                If area.VaAMonitor Then r.AMonitor += 1
                If area.VaAImpresora Then
                    ' A comanda without a configured printer stays registered and counted as
                    ' emitted. It is only reported.
                    If area.Impresora.Length = 0 Then
                        r.Problemas.Add($"{area.Nombre}: sale por impresora y no tiene ninguna configurada")
                    ElseIf ImprimirComanda(idComanda, area) Then
                        r.Impresas += 1
                        ' The impresa flag is set only after the print call reports success.
                        BDTools.UpdateRegistrosS($"UPDATE tbl_comandas SET impresa=1 WHERE id={idComanda}")
                    Else
                        r.Problemas.Add($"{area.Nombre}: la comanda quedó registrada pero no se pudo imprimir")
                    End If
                End If
            Catch ex As Exception
                EventLogHelper.LogError("ComandasService.Emitir", ex, $"{serie}-{pedido} area={area.IdArea}")
                ' The exception text goes to the user per area, and the remaining areas still run.
                r.Problemas.Add($"{area.Nombre}: {ex.Message}")
            End Try
        Next
        Return r
    End Function

    ''' <summary>
    ''' Crea la cabecera y sus líneas de una comanda, con hasta 5 intentos.
    ''' Los datos de la línea (descripción, nota) viajan ya resueltos.
    ''' Devuelve el Id, o 0 si no llegó a crearse.
    ''' </summary>
    Private Function CrearComanda(serie As Integer, pedido As Integer, area As AreaConPendientes, mesa As String, mozo As String) As Integer
        For intento = 1 To 5
            Try
                ' Las comandas se numeran por terminal y día.
                Dim num As String = Conexion.BuscarDato(
                    "SELECT IFNULL(MAX(numero),0)+1 FROM tbl_comandas " &
                    " WHERE id_terminal = " & serie & " AND fecha = CURDATE()", 0)
                Dim numero As Integer = CInt(Val(num))
                ' This guards against an empty or unreadable MAX result, so the first comanda of
                ' the day is 1.
                If numero <= 0 Then numero = 1

                Dim cabCols As String = "(id_terminal, id_venta, id_area, numero, fecha, destino, estado, minutos_alerta, mesa, mozo"
                Dim cabVals As String =
                    $"({serie}, {pedido}, {area.IdArea}, {numero}, CURDATE(), " &
                    $"'{area.Destino}', 'ENVIADA', {area.MinutosAlerta}, '{Escapar(mesa)}', '{Escapar(mozo)}'"
                ' The sender columns are added to the INSERT only when they exist. This check is
                ' also what first attempts to create them.
                If TieneColumnasEnvio() Then
                    cabCols &= ", enviada_por, terminal_envio"
                    cabVals &= $", '{Escapar(EmisorActual())}', '{Escapar(TerminalActual())}'"
                End If
                BDTools.UpdateRegistrosS("INSERT INTO tbl_comandas " & cabCols & ") VALUES " & cabVals & ")")

                ' The id is looked up by terminal, day and number. MAX picks the newest row if
                ' more than one shares that number.
                Dim idComanda As Integer = CInt(Val(Conexion.BuscarDato(
                    "SELECT IFNULL(MAX(id),0) FROM tbl_comandas " &
                    $" WHERE id_terminal={serie} AND fecha=CURDATE() AND numero={numero}", 0)))
                ' A zero id moves on to the next attempt, which recomputes the number.
                If idComanda = 0 Then Continue For

                Dim sb As New StringBuilder()
                For Each lin In area.Lineas
                    sb.Append("INSERT INTO tbl_comanda_items (id_comanda, secuencia, id_articulo, descripcion, cantidad, nota) VALUES (")
                    sb.Append($"{idComanda}, {lin.Secuencia}, '{Escapar(lin.Articulo)}', '{Escapar(lin.Descripcion)}', ")
                    ' The invariant culture writes 1.5 and never 1,5, which would break the VALUES
                    ' list.
                    sb.Append($"{lin.Cantidad.ToString(Globalization.CultureInfo.InvariantCulture)}, '{Escapar(lin.Nota)}');")
                    BDTools.UpdateRegistrosS(sb.ToString())
                    sb.Clear()
                Next
                Return idComanda
            Catch ex As Exception
                ' Only the fifth failure is logged. Earlier exceptions are swallowed, and the loop
                ' retries.
                If intento = 5 Then
                    EventLogHelper.LogError("ComandasService.CrearComanda", ex, $"{serie}-{pedido} area={area.IdArea} tras 5 intentos")
                    Return 0
                End If
            End Try
        Next
        Return 0
    End Function

    Private Function Escapar(t As String) As String
        If t Is Nothing Then Return ""
        ' MySQL treats a backslash as an escape inside string literals by default, so backslashes
        ' are doubled, and single quotes are doubled too. Nothing becomes an empty string.
        Return t.Replace("\", "\\").Replace("'", "''")
    End Function

    ' ─── Impresión del cupón ───────────────────────────────────────────────
    ' En una impresora térmica de 80 mm son 48 columnas en Font A.
    ' ───────────────────────────────────────────────────────────────────────
    Private Const ANCHO_COM As Integer = 48
    Private Const COL_CANT_COM As Integer = 5

    ' ESC @ — reinicia la impresora al comenzar el job.
    Private ReadOnly RESET As String = Chr(27) & "@"

    ' ESC t n — tabla de caracteres 2 (CP850), para los acentos españoles.
    Private ReadOnly CODIGO_PAGINA As String = Chr(27) & "t" & Chr(2)

    ' ESC 2 — interlineado por defecto.
    Private ReadOnly INTERLINEA_NORMAL As String = Chr(27) & "2"

    ' ESC ! n — modo de impresión (tamaño y negrita).
    Private ReadOnly NORMAL_COM As String = Chr(27) & "!" & Chr(0)
    Private ReadOnly NEGRITA_COM As String = Chr(27) & "!" & Chr(8)
    Private ReadOnly DOBLE_ALTO As String = Chr(27) & "!" & Chr(16)
    Private ReadOnly DOBLE_TODO As String = Chr(27) & "!" & Chr(56)

    Private Function ParEnLinea(izquierda As String, derecha As String) As String
        ' For example, "MESA: 12" (8 characters) and "PED. 001-000123" (15 characters) leave 25
        ' spaces. When they do not fit, only the left text is cut, so at least one space remains.
        ' The right text is never cut.
        Dim spaces As Integer = ANCHO_COM - izquierda.Length - derecha.Length
        If spaces < 1 Then
            izquierda = Left(izquierda, Math.Max(0, ANCHO_COM - derecha.Length - 1))
            spaces = ANCHO_COM - izquierda.Length - derecha.Length
        End If
        Return izquierda & Space(Math.Max(1, spaces)) & derecha
    End Function

    Private Sub ReglaCom()
        ' The printer goes back to normal mode first, so 48 dashes span exactly one line.
        Eprint.Print(NORMAL_COM & New String("-"c, ANCHO_COM))
    End Sub

    ' Cantidad sin decimales si es entera; si no, con dos como mucho.
    Private Function CantidadCorta(valor As Double) As String
        ' Values within 0.001 of a whole number print without decimals, so 2.0004 gives "2".
        ' Otherwise at most two decimals are shown, using the current culture's separator.
        If Math.Abs(valor - Math.Round(valor)) < 0.001 Then Return CInt(valor).ToString()
        Return valor.ToString("0.##")
    End Function

    ' Parte el texto en líneas del ancho dado sin cortar palabras: si una
    ' palabra no cabe entera, pasa completa a la línea siguiente.
    Private Function PartirComanda(texto As String, ancho As Integer) As List(Of String)
        Dim lineas As New List(Of String)
        ' Blank text or a width below 1 yields no lines, so that item prints no description at
        ' all.
        If String.IsNullOrWhiteSpace(texto) OrElse ancho < 1 Then Return lineas

        Dim actual As New StringBuilder()
        Dim palabras = texto.Split(" "c)
        For Each palabra In palabras
            ' Consecutive spaces produce empty pieces, and those are skipped.
            If palabra.Length = 0 Then Continue For
            If actual.Length = 0 Then
                actual.Append(palabra)
            ElseIf actual.Length + 1 + palabra.Length <= ancho Then
                actual.Append(" "c).Append(palabra)
            Else
                lineas.Add(actual.ToString())
                actual.Clear().Append(palabra)
            End If
            ' Si la palabra no cabe ni en una línea, se corta.
            Do While actual.Length > ancho
                lineas.Add(actual.ToString().Substring(0, ancho))
                Dim resto = actual.ToString().Substring(ancho)
                actual.Clear().Append(resto)
            Loop
        Next
        If actual.Length > 0 Then lineas.Add(actual.ToString())
        Return lineas
    End Function

    Private Function ImprimirComanda(idComanda As Integer, area As AreaConPendientes) As Boolean
        Dim abierta As Boolean = False
        Try
            Dim dt = BDTools.CargaDS(
                "SELECT c.numero, c.mesa, c.mozo, " &
                If(TieneColumnasEnvio(), "IFNULL(c.enviada_por,'') AS enviada_por, IFNULL(c.terminal_envio,'') AS terminal_envio, ", "'' AS enviada_por, '' AS terminal_envio, ") &
                "c.id_terminal, c.id_venta, " &
                "       ci.cantidad, ci.descripcion, IFNULL(ci.nota,'') AS nota " &
                "  FROM tbl_comandas c JOIN tbl_comanda_items ci ON ci.id_comanda = c.id " &
                $" WHERE c.id = {idComanda} ORDER BY ci.secuencia")
            ' With no rows the printer is never opened, and the comanda counts as not printed.
            If dt Is Nothing OrElse dt.Tables.Count = 0 OrElse dt.Tables(0).Rows.Count = 0 Then Return False
            ' The join repeats the header on every item row, so the header is read from the first
            ' row.
            Dim c As DataRow = dt.Tables(0).Rows(0)

            Eprint.PrinterName = area.Impresora
            Eprint.StartPrint()
            ' From here on, Finally closes the job if anything throws.
            abierta = True

            ' Job nuevo: reinicio, código de página e interlineado normal.
            Eprint.PrintA(RESET)
            Eprint.PrintA(CODIGO_PAGINA)
            Eprint.PrintA(INTERLINEA_NORMAL)

            ' Cabecera centrada.
            Eprint.Print(Chr(27) & "a1" & DOBLE_TODO & "COMANDA " & c("numero").ToString())
            Eprint.Print(DOBLE_ALTO & area.Nombre.ToUpper())
            ' Alignment returns to left before the two-column lines, which otherwise would print
            ' centered.
            Eprint.Print(NORMAL_COM & Chr(27) & "a" & Chr(0) & "")
            ' Right keeps the last digits, so terminal 1 and venta 123 print "PED. 001-000123".
            ' Longer values lose their leading digits.
            Eprint.Print(ParEnLinea("MESA: " & c("mesa").ToString(), _
                "PED. " & Right("000" & c("id_terminal").ToString(), 3) & _
                "-" & Right("000000" & c("id_venta").ToString(), 6)))
            ' This is the time of printing, not the time the comanda was created.
            Eprint.Print(ParEnLinea("MOZO: " & c("mozo").ToString(), _
                Now.ToString("dd/MM HH:mm")))

            ' Quién envió la comanda y desde qué equipo.
            Dim remitente As String = c("enviada_por").ToString().Trim()
            Dim equipo As String = c("terminal_envio").ToString().Trim()
            ' The line is omitted when both values are empty, for example when the sender columns
            ' do not exist.
            If remitente.Length > 0 OrElse equipo.Length > 0 Then
                Dim envio As String
                If remitente.Length > 0 AndAlso equipo.Length > 0 Then
                    envio = "ENVIO: " & remitente & " @ " & equipo
                ElseIf remitente.Length > 0 Then
                    envio = "ENVIO: " & remitente
                Else
                    envio = "ENVIO: " & equipo
                End If
                Eprint.Print(NORMAL_COM & envio)
            End If

            ReglaCom()
            For Each lin As DataRow In dt.Tables(0).Rows
                ' Four characters of quantity plus a space fill the 5-character column.
                ' Continuation lines are indented 5 spaces so the text stays aligned.
                Dim cant As String = CantidadCorta(CDbl(lin("cantidad"))).PadLeft(COL_CANT_COM - 1)
                ' Descripción en doble alto, partida tras la columna de cantidad.
                Dim parteDescripcion As List(Of String) = PartirComanda(lin("descripcion").ToString().Trim(), ANCHO_COM - COL_CANT_COM)
                For i As Integer = 0 To parteDescripcion.Count - 1
                    Dim prefijo As String = If(i = 0, cant & " ", Space(COL_CANT_COM))
                    Eprint.Print(DOBLE_ALTO & prefijo & parteDescripcion(i))
                Next
                ' Nota en negrita, sangrada bajo la descripción.
                Dim nota As String = lin("nota").ToString().Trim()
                If nota.Length > 0 Then
                    ' The width is 2 less than the description to make room for the "> " marker.
                    For Each parteNota In PartirComanda(nota, ANCHO_COM - COL_CANT_COM - 2)
                        Eprint.Print(NEGRITA_COM & Space(COL_CANT_COM) & "> " & parteNota)
                    Next
                End If
            Next
            Eprint.Print(NORMAL_COM & "")
            ReglaCom()
            Eprint.EndPrint(True)
            ' This is cleared so that Finally does not close the job a second time.
            abierta = False
            dt.Dispose()
            Return True
        Catch ex As Exception
            EventLogHelper.LogError("ComandasService.ImprimirComanda", ex, $"comanda={idComanda} impresora={area.Impresora}")
            Return False
        Finally
            If abierta Then
                Try : Eprint.EndPrint(True) : Catch : End Try
            End If
        End Try
    End Function

    ' ───────────────────────────────────────────────────────────────────────
    '  Color de una estación
    ' ───────────────────────────────────────────────────────────────────────

    ' Paleta de reserva para las estaciones sin color propio.
    Private ReadOnly PALETA_AREAS As Color() = {
        Color.FromArgb(41, 128, 185),
        Color.FromArgb(142, 68, 173),
        Color.FromArgb(22, 160, 133),
        Color.FromArgb(211, 84, 0),
        Color.FromArgb(52, 73, 94),
        Color.FromArgb(192, 57, 43)
    }

    ''' <summary>
    ''' El color con que se pinta la estación: el que esté guardado, o el
    ''' que le toque de la paleta por su número si no tiene ninguno (o tiene
    ''' el de por defecto).
    ''' </summary>
    Public Function ColorDeArea(idArea As Integer, colorGuardado As String) As Color
        Dim txt As String = (colorGuardado & "").Trim()
        ' "#2980B9" is the same color as the ColorArea default (41, 128, 185), so it is treated as
        ' unset. That lets such areas take distinct palette colors.
        If txt.Length > 0 AndAlso Not txt.Equals("#2980B9", StringComparison.OrdinalIgnoreCase) Then
            Try
                ' An unparseable stored color falls through to the palette.
                Return ColorTranslator.FromHtml(txt)
            Catch
            End Try
        End If
        ' For example, area 8 gives 8 Mod 6 = 2, the third color. Abs keeps negative ids inside
        ' the array.
        Return PALETA_AREAS(Math.Abs(idArea) Mod PALETA_AREAS.Length)
    End Function

    ' ───────────────────────────────────────────────────────────────────────
    '  El monitor — ciclo de vida de las comandas de un día
    ' ───────────────────────────────────────────────────────────────────────

    ''' <summary>
    ''' Una línea de la comanda tal como la muestra el monitor.
    ''' </summary>
    Public Class LineaComanda
        Public Property Cantidad As Decimal
        Public Property Descripcion As String = ""
        ''' <summary>Observación y modificadores de la línea.</summary>
        Public Property Nota As String = ""
    End Class

    ''' <summary>
    ''' Una comanda para pintar en el monitor, con el color de su estación.
    ''' </summary>
    Public Class ComandaEnMonitor
        Public Property Id As Integer
        Public Property Numero As Integer
        Public Property IdArea As Integer
        Public Property Area As String = ""
        Public Property ColorArea As Color = Color.FromArgb(41, 128, 185)
        Public Property Estado As String = "ENVIADA"
        Public Property Mesa As String = ""
        Public Property Mozo As String = ""
        Public Property Serie As Integer
        Public Property Pedido As Integer
        Public Property Creada As DateTime
        Public Property MinutosAlerta As Integer = 10
        Public Property Lineas As New List(Of LineaComanda)

        ''' <summary>Minutos que lleva la comanda esperando.</summary>
        ReadOnly Property Minutos As Integer
            Get
                ' A creation time in the future counts as 0 minutes, and the result is rounded to
                ' whole minutes.
                Return CInt(Math.Max(0R, DateTime.Now.Subtract(Creada).TotalMinutes))
            End Get
        End Property

        ''' <summary>
        ''' La huella de lo visible de la comanda (estado, mesa y líneas):
        ''' si cambia, hay que volver a pintarla.
        ''' </summary>
        ReadOnly Property Huella As String
            Get
                Dim texto As New StringBuilder()
                ' Elapsed time, Mozo and MinutosAlerta are left out, so the passing minutes alone
                ' do not change the fingerprint.
                texto.Append(Id).Append("|").Append(Estado).Append("|").Append(Mesa).Append("|")
                For Each lin In Lineas
                    texto.Append(lin.Cantidad).Append("x").Append(lin.Descripcion).Append(";").Append(lin.Nota).Append("|")
                Next
                Return texto.ToString()
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Las comandas del día con destino Monitor que siguen activas (enviadas,
    ''' en preparación o listas), de un área o de todas, las más antiguas
    ''' primero.
    ''' </summary>
    Public Function ComandasDelMonitor(idArea As Integer) As List(Of ComandaEnMonitor)
        Dim res As New List(Of ComandaEnMonitor)
        Try
            Dim dt = BDTools.CargaDS(
                "SELECT c.id, c.numero, c.id_area, IFNULL(a.Descripcion,'') area, " &
                "       IFNULL(a.color,'') color, c.estado, " &
                "       IFNULL(c.mesa,'') mesa, IFNULL(c.mozo,'') mozo, c.id_terminal, c.id_venta, " &
                "       c.creada_en, c.minutos_alerta, " &
                "       ci.cantidad, ci.descripcion, IFNULL(ci.nota,'') nota " &
                "  FROM tbl_comandas c " &
                "  LEFT JOIN tbl_areas a ON a.id = c.id_area " &
                "  LEFT JOIN tbl_comanda_items ci ON ci.id_comanda = c.id " &
                " WHERE c.fecha = CURDATE() " &
                "   AND c.destino IN ('MONITOR','AMBAS') " &
                "   AND c.estado IN ('ENVIADA','EN_PREPARACION','LISTA') " &
                If(idArea > 0, " AND c.id_area = " & idArea & " ", " ") &
                " ORDER BY c.creada_en, c.id, ci.secuencia")
            If dt Is Nothing OrElse dt.Tables.Count = 0 Then Return res

            ' There is one row per item, so the dictionary folds them into one ComandaEnMonitor
            ' each, keeping the query order.
            Dim existentes As New Dictionary(Of Integer, ComandaEnMonitor)
            For Each row As DataRow In dt.Tables(0).Rows
                Dim id As Integer = CInt(Val(row("id").ToString()))
                Dim cab As ComandaEnMonitor = Nothing
                If Not existentes.TryGetValue(id, cab) Then
                    ' Primera fila de la comanda: se crea la cabecera.
                    cab = New ComandaEnMonitor() With {
                        .Id = id,
                        .Numero = CInt(Val(row("numero").ToString())),
                        .IdArea = CInt(Val(row("id_area").ToString())),
                        .Area = row("area").ToString().Trim(),
                        .ColorArea = ColorDeArea(CInt(Val(row("id_area").ToString())), row("color").ToString()),
                        .Estado = row("estado").ToString().Trim().ToUpperInvariant(),
                        .Mesa = row("mesa").ToString().Trim(),
                        .Mozo = row("mozo").ToString().Trim(),
                        .Serie = CInt(Val(row("id_terminal").ToString())),
                        .Pedido = CInt(Val(row("id_venta").ToString())),
                        .MinutosAlerta = Math.Max(1, CInt(Val(row("minutos_alerta").ToString())))
                    }
                    ' A missing creation time counts as now, so the comanda shows 0 minutes.
                    cab.Creada = If(IsDBNull(row("creada_en")), DateTime.Now, Convert.ToDateTime(row("creada_en")))
                    existentes(id) = cab
                    res.Add(cab)
                End If
                ' DBNull here is the single item-less row produced by the LEFT JOIN.
                If Not IsDBNull(row("descripcion")) Then
                    cab.Lineas.Add(New LineaComanda() With {
                        .Cantidad = CDec(Val(row("cantidad").ToString())),
                        .Descripcion = row("descripcion").ToString().Trim(),
                        .Nota = row("nota").ToString().Trim()
                    })
                End If
            Next
        Catch ex As Exception
            EventLogHelper.LogError("ComandasService.ComandasDelMonitor", ex, $"area={idArea}")
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Estaciones con destino Monitor, con su color y el número de comandas
    ''' pendientes del día (enviadas, en preparación o listas).
    ''' </summary>
    Public Function AreasDelMonitor() As DataTable
        Try
            Dim dt = BDTools.CargaDS(
                "SELECT a.id, a.Descripcion, IFNULL(a.color,'') color, " &
                "       (SELECT COUNT(*) FROM tbl_comandas c " &
                "         WHERE c.id_area = a.id AND c.fecha = CURDATE() " &
                "           AND c.destino IN ('MONITOR','AMBAS') " &
                "           AND c.estado IN ('ENVIADA','EN_PREPARACION','LISTA')) pendientes " &
                "  FROM tbl_areas a " &
                " WHERE a.tipo = 2 AND a.activo = 1 AND a.destino IN ('MONITOR','AMBAS') " &
                " ORDER BY IFNULL(a.orden, a.id)")
            ' This returns Nothing, not an empty table, both when there is no result and on error.
            If dt Is Nothing OrElse dt.Tables.Count = 0 Then Return Nothing
            Return dt.Tables(0)
        Catch ex As Exception
            EventLogHelper.LogError("ComandasService.AreasDelMonitor", ex, Nothing)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Cambia el estado de una comanda. Solo avanza en el ciclo
    ''' ENVIADA → EN_PREPARACION → LISTA → ENTREGADA; una comanda anulada no
    ''' cambia.
    ''' </summary>
    Public Function CambiarEstado(idComanda As Integer, nuevo As String, usuario As String) As Boolean
        Dim validos() As String = {"ENVIADA", "EN_PREPARACION", "LISTA", "ENTREGADA", "ANULADA"}
        ' Contains uses the default case-sensitive comparison, so "lista" is rejected. This check
        ' also keeps nuevo to one of these five literals before it is written into the SQL.
        If Not validos.Contains(nuevo) Then Return False

        Try
            Dim rank As String = "FIELD(estado,'ENVIADA','EN_PREPARACION','LISTA','ENTREGADA')"
            Dim sql As String =
                $"UPDATE tbl_comandas SET estado='{nuevo}', actualizada_en=NOW(), " &
                $" actualizada_por='{Escapar(usuario)}' " &
                $" WHERE id={idComanda} AND estado <> 'ANULADA' " &
                $"   AND {rank} < FIELD('{nuevo}','ENVIADA','EN_PREPARACION','LISTA','ENTREGADA')"
            Return BDTools.UpdateRegistrosS(sql)
        Catch ex As Exception
            EventLogHelper.LogError("ComandasService.CambiarEstado", ex, $"id={idComanda} -> {nuevo}")
            Return False
        End Try
    End Function

    ' ───────────────────────────────────────────────────────────────────────
    '  PIN de las estaciones
    ' ───────────────────────────────────────────────────────────────────────

    ''' <summary>
    ''' El resumen SHA-256 (hexadecimal) de un PIN: el PIN no se guarda en
    ''' claro; se compara el resumen de lo que se teclea.
    ''' </summary>
    Public Function ResumenPin(pin As String) As String
        If pin Is Nothing Then pin = ""
        Using sha As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
            ' The PIN is trimmed before hashing, so " 1234 " and "1234" match. Nothing is treated
            ' as an empty string. The hex output is lowercase, 64 characters long.
            Dim hash As Byte() = sha.ComputeHash(Encoding.UTF8.GetBytes(pin.Trim()))
            Dim sb As New StringBuilder(64)
            For Each b As Byte In hash
                sb.Append(b.ToString("x2"))
            Next
            Return sb.ToString()
        End Using
    End Function

    ''' <summary>Una estación de preparación, con el resumen de su PIN (si tiene).</summary>
    Public Class Estacion
        Public Property IdArea As Integer
        Public Property Nombre As String = ""
        ''' <summary>Resumen del PIN; vacío si la estación no tiene PIN.</summary>
        Public Property ResumenGuardado As String = ""

        ReadOnly Property TienePin As Boolean
            Get
                Return ResumenGuardado.Trim().Length > 0
            End Get
        End Property

        ''' <summary>Si el PIN tecleado es el de la estación; False si la estación no tiene PIN.</summary>
        Public Function PinCoincide(pin As String) As Boolean
            ' A blank PIN never matches. The comparison ignores case because the hex may be stored
            ' in either case.
            If Not TienePin OrElse String.IsNullOrWhiteSpace(pin) Then Return False
            Return String.Equals(ResumenGuardado.Trim(), ResumenPin(pin), StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

    ''' <summary>
    ''' Las estaciones de preparación activas, con el resumen de su PIN.
    ''' </summary>
    Public Function Estaciones() As List(Of Estacion)
        ' Only active preparation areas (type 2) are listed, in their configured order.
        Dim res As New List(Of Estacion)()
        Try
            Dim dt = BDTools.CargaDS(
                "SELECT id, Descripcion, IFNULL(pin,'') pin FROM tbl_areas " &
                " WHERE tipo = 2 AND activo = 1 ORDER BY IFNULL(orden, id)")
            If dt Is Nothing OrElse dt.Tables.Count = 0 Then Return res
            For Each r As DataRow In dt.Tables(0).Rows
                res.Add(New Estacion() With {
                    .IdArea = CInt(Val(r("id").ToString())),
                    .Nombre = r("Descripcion").ToString().Trim(),
                    .ResumenGuardado = r("pin").ToString().Trim()
                })
            Next
        Catch ex As Exception
            EventLogHelper.LogError("ComandasService.Estaciones", ex, Nothing)
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Si el PIN tecleado es el de la estación. False si la estación no
    ''' tiene PIN o no se tecleó ninguno.
    ''' </summary>
    Public Function PinCorrecto(idArea As Integer, pin As String) As Boolean
        Try
            If String.IsNullOrWhiteSpace(pin) Then Return False
            Dim guardado As String = Conexion.BuscarDato(
                "SELECT IFNULL(pin,'') FROM tbl_areas WHERE id = " & idArea & " AND tipo = 2", 0)
            ' An area without a stored PIN always rejects.
            If String.IsNullOrWhiteSpace(guardado) Then Return False
            Return String.Equals(guardado.Trim(), ResumenPin(pin), StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            EventLogHelper.LogError("ComandasService.PinCorrecto", ex, $"area={idArea}")
            Return False
        End Try
    End Function

    ''' <summary>Guarda el PIN de una estación (vacío o Nothing = sin PIN).</summary>
    Public Function GuardarPin(idArea As Integer, pin As String) As Boolean
        Try
            ' A blank PIN is stored as NULL. That reads back as an empty string, so TienePin
            ' becomes False.
            If String.IsNullOrWhiteSpace(pin) Then
                Return BDTools.UpdateRegistrosS(
                    $"UPDATE tbl_areas SET pin = NULL WHERE id = {idArea} AND tipo = 2")
            End If
            Return BDTools.UpdateRegistrosS(
                $"UPDATE tbl_areas SET pin = '{ResumenPin(pin)}' WHERE id = {idArea} AND tipo = 2")
        Catch ex As Exception
            EventLogHelper.LogError("ComandasService.GuardarPin", ex, $"area={idArea}")
            Return False
        End Try
    End Function

    ''' <summary>El nombre de una estación; vacío si no existe.</summary>
    Public Function NombreArea(idArea As Integer) As String
        Try
            ' No type filter is applied here, so any area id returns its name.
            Return Conexion.BuscarDato(
                $"SELECT IFNULL(Descripcion,'') FROM tbl_areas WHERE id = {idArea}", 0).Trim()
        Catch
            Return ""
        End Try
    End Function

End Module
