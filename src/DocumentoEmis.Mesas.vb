' Builds the table map (mesas) shown in the FLPOrdenes panel and keeps it current. A 9-second
' timer, active only in ModoTrabajo 1, calls RefrescarMesasSilencioso when the Mesas tab is
' showing and the cursor is off the map; that method swaps in a fresh DsMesas DataSet and rebuilds
' the cards through MostrarMesasPorArea, with painting frozen so the panel redraws once.
' AgruparMesasUnidas tags a table DataSet with group columns by running union-find over tables
' that share open documents. MostrarMesasPorArea hides rows flagged EsSecundaria, and
' CrearTarjetaMesa shows the group label on the primary card. The shared state between these calls
' is _mesasDataSet, _idAreaActiva, _enVistaMesas and _refrescandoMesas.
Partial Public Class DocumentoEmis
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on _tmrMesas_Tick binds to whichever Timer
    ''' instance IniciarAutoRefrescoMesas creates on its first call.
    ''' </summary>
    Private WithEvents _tmrMesas As Timer

    ' ── ESTRATEGIAS DE FLICKER-FREE ──────────────────────────────────────────

    ''' ========================================================================
    ''' AGRUPACIÓN VISUAL DE MESAS UNIDAS (regla no destructiva)
    ''' ========================================================================
    Private Sub AgruparMesasUnidas(ds As DataSet)
        ' Without a first table there are no rows to tag, so the method returns at once.
        If ds Is Nothing OrElse ds.Tables.Count = 0 Then Exit Sub
        Dim t = ds.Tables(0)
        ' Columns are added only when missing, so a second call on the same DataSet reuses them
        ' instead of failing on a duplicate column name.
        If Not t.Columns.Contains("EtiquetaGrupo") Then t.Columns.Add("EtiquetaGrupo", GetType(String))
        If Not t.Columns.Contains("EsSecundaria") Then t.Columns.Add("EsSecundaria", GetType(Integer))
        If Not t.Columns.Contains("DocsGrupo") Then t.Columns.Add("DocsGrupo", GetType(Integer))
        ' Every row is reset first so a table that has left a group loses its old label, secondary
        ' flag and document count.
        For Each r As DataRow In t.Rows
            r("EtiquetaGrupo") = ""
            r("EsSecundaria") = 0
            r("DocsGrupo") = 0
        Next

        ' Maps each open document, keyed "terminal-venta", to the distinct real table ids its
        ' order lines sit on.
        Dim links As New Dictionary(Of String, List(Of Integer))
        Try
            ' elegir docs con al menos una línea en mesa REAL (id_mesa>0)
            Dim dsLinks = BDTools.CargaDS("SELECT DISTINCT pm.id_mesa, pm.id_terminal, pm.id_venta " &
                                          "  FROM tbl_pedidomesa pm " &
                                          "JOIN tbl_pedidoh h ON h.id_terminal=pm.id_terminal AND h.id_venta=pm.id_venta " &
                                          " WHERE pm.estado=1 AND h.Estado IN (1,2) AND pm.id_mesa>0")
            If dsLinks IsNot Nothing Then
                For Each rl As DataRow In dsLinks.Tables(0).Rows
                    Dim idM As Integer = CInt(Val(Convert.ToString(rl("id_mesa"))))
                    ' Terminal and sale id together identify one document, so the same sale number
                    ' on two terminals stays two separate documents.
                    Dim llave As String = Convert.ToString(rl("id_terminal")) & "-" & Convert.ToString(rl("id_venta"))
                    If Not links.ContainsKey(llave) Then links(llave) = New List(Of Integer)
                    ' A document with many lines on one table adds that table only once, which
                    ' keeps single-table documents at list length 1.
                    If Not links(llave).Contains(idM) Then links(llave).Add(idM)
                Next
            End If
        Catch ex As Exception
            ' If the link query fails, the rows keep the reset values from above, so every card is
            ' drawn ungrouped.
            EventLogHelper.LogError("DocumentoEmis.AgruparMesasUnidas.links", ex, Nothing)
            Exit Sub
        End Try
        ' With no open documents on real tables there is nothing to join.
        If links.Count = 0 Then Exit Sub

        ' union-find sobre mesas
        Dim parent As New Dictionary(Of Integer, Integer)
        ' Every table seen in any document starts as its own root.
        For Each grupo In links
            For Each mesa In grupo.Value
                If Not parent.ContainsKey(mesa) Then parent(mesa) = mesa
            Next
        Next
        ' Each document's first table is joined with each of its other tables. Example: document A
        ' on tables 3 and 5 and document B on tables 5 and 8 chain 3, 5 and 8 into one component.
        For Each grupo In links
            Dim lst = grupo.Value
            For j As Integer = 1 To lst.Count - 1
                UnionMesas(parent, lst(0), lst(j))
            Next
        Next

        ' Groups every table under the root that FindMesa returns for it.
        Dim comp As New Dictionary(Of Integer, List(Of Integer))
        Dim mesasKeys As New List(Of Integer)
        ' The keys are copied first because FindMesa writes compressed paths back into parent
        ' while the tables are walked.
        For Each k In parent.Keys : mesasKeys.Add(k) : Next
        For Each mesa In mesasKeys
            Dim rootM As Integer = FindMesa(parent, mesa)
            If Not comp.ContainsKey(rootM) Then comp(rootM) = New List(Of Integer)
            comp(rootM).Add(mesa)
        Next

        ' documentos únicos por componente
        Dim docsPorComp As New Dictionary(Of Integer, HashSet(Of String))
        ' Any table of a document leads to the same root, so the first one is enough; the HashSet
        ' counts each document once per component. In the example above the component of 3, 5 and
        ' 8 gets a count of 2.
        For Each grupo In links
            Dim rootC As Integer = FindMesa(parent, grupo.Value(0))
            If Not docsPorComp.ContainsKey(rootC) Then docsPorComp(rootC) = New HashSet(Of String)
            docsPorComp(rootC).Add(grupo.Key)
        Next

        ' índice id→DataRow
        Dim rowsPorId As New Dictionary(Of Integer, DataRow)
        For Each r As DataRow In t.Rows
            ' This index relies on the row's id column holding the same number as id_mesa in the
            ' link query.
            rowsPorId(CInt(Val(Convert.ToString(r("id"))))) = r
        Next

        Dim sb As System.Text.StringBuilder
        Dim numDocs As Integer
        Dim lst2 As List(Of Integer)
        For Each par In comp
            lst2 = par.Value
            ' A component with one table is a plain table, even if several documents sit on it, so
            ' it gets no label.
            If lst2.Count <= 1 Then Continue For
            ' Sorting makes the lowest table id the primary card that carries the label.
            lst2.Sort()
            sb = New System.Text.StringBuilder("M-")
            For i As Integer = 0 To lst2.Count - 1
                If i > 0 Then sb.Append(",")
                ' Ids are padded to two digits. Example: tables 3, 5 and 12 give "M-03,05,12".
                sb.Append(lst2(i).ToString().PadLeft(2, "0"c))
            Next
            numDocs = If(docsPorComp.ContainsKey(par.Key), docsPorComp(par.Key).Count, 1)
            For i As Integer = 0 To lst2.Count - 1
                Dim row As DataRow = Nothing
                ' Tables in the component that have no row in this DataSet are skipped. Index 0
                ' gets the label and count, and the rest are flagged secondary so
                ' MostrarMesasPorArea leaves them out.
                If rowsPorId.TryGetValue(lst2(i), row) AndAlso row IsNot Nothing Then
                    If i = 0 Then
                        row("EtiquetaGrupo") = sb.ToString()
                        row("DocsGrupo") = numDocs
                    Else
                        row("EsSecundaria") = 1
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Follows parent links to the root, then walks the same path again and points each visited
    ''' node straight at the root. Example: 8→5→3 becomes 8→3. x must already be a key in parent.
    ''' </summary>
    Private Function FindMesa(parent As Dictionary(Of Integer, Integer), x As Integer) As Integer
        Dim r As Integer = x
        Do While parent(r) <> r : r = parent(r) : Loop
        Dim nid As Integer = x
        Do While parent(nid) <> r : Dim nx = parent(nid) : parent(nid) = r : nid = nx : Loop
        Return r
    End Function
    ''' <summary>
    ''' Both ids are registered first so FindMesa never meets an unknown key. Then b's root is
    ''' attached under a's root, with no ranking.
    ''' </summary>
    Private Sub UnionMesas(parent As Dictionary(Of Integer, Integer), a As Integer, b As Integer)
        If Not parent.ContainsKey(a) Then parent(a) = a
        If Not parent.ContainsKey(b) Then parent(b) = b
        Dim ra As Integer = FindMesa(parent, a), rb As Integer = FindMesa(parent, b)
        If ra <> rb Then parent(rb) = ra
    End Sub


    ''' ========================================================================
    ''' CARGA DINÁMICA DE AMBIENTES Y MESAS
    ''' ========================================================================
    ''' ========================================================================
    ''' AUTO-REFRESCO SILENCIOSO DE MESAS
    ''' Recarga el estado de TODAS las mesas en segundo plano (cada 9s) para
    ''' que, al cambiar a la pestaña "Mesas", se vean ya actualizadas. Solo se
    ''' activa en modo mesas y NO refresca mientras el cursor esté sobre el área
    ''' de trabajo para no mover nada al mandar pedido o entrar a una mesa.
    ''' ========================================================================
    Public Sub IniciarAutoRefrescoMesas()
        ' The auto-refresh exists only in ModoTrabajo 1; in other modes the timer is never created
        ' or started.
        If BDTools.ModoTrabajo <> 1 Then Exit Sub
        ' The timer is created lazily on the first call, with a 9000 ms interval, and later calls
        ' only restart it.
        If _tmrMesas Is Nothing Then _tmrMesas = New Timer With {.Interval = 9000}
        _tmrMesas.Start()
    End Sub

    Public Sub DetenerAutoRefrescoMesas()
        ' Only stops ticking; the timer instance is kept for a later IniciarAutoRefrescoMesas.
        If _tmrMesas IsNot Nothing Then _tmrMesas.Stop()
    End Sub

    Private Sub RefrescarMesasSilencioso()
        ' Stops a second refresh from starting while one is still running; Finally clears the flag
        ' even when loading fails.
        If _refrescandoMesas Then Exit Sub
        _refrescandoMesas = True
        Try
            ' The new DataSet is loaded before the old one is disposed, so if DsMesas throws,
            ' _mesasDataSet still holds the previous data.
            Dim nuevoDs As DataSet = DsMesas()
            If _mesasDataSet IsNot Nothing Then _mesasDataSet.Dispose()
            _mesasDataSet = nuevoDs
            MostrarMesasPorArea(_idAreaActiva)
        Catch ex As Exception
            ' Failures are only logged as info, and the map keeps showing the previous state until
            ' the next tick.
            EventLogHelper.LogInfo("DocumentoEmis.RefrescarMesasSilencioso", ex.Message)
        Finally
            _refrescandoMesas = False
        End Try
    End Sub

    Private Sub _tmrMesas_Tick(sender As Object, e As EventArgs) Handles _tmrMesas.Tick
        ' Solo aplica en modo mesas (modo tradicional, ModoTrabajo = 1).
        If BDTools.ModoTrabajo <> 1 Then Exit Sub
        ' Solo refrescamos si estamos EN LA PESTAÑA DE MESAS (no si ve una cuenta,
        ' el chat/IA, una impresión, etc.). _enVistaMesas lo marca
        ' MostrarMesasPorArea al ENTRAR a la pestaña Mesas.
        If Not _enVistaMesas OrElse _idAreaActiva <= 0 Then Exit Sub
        ' A hidden or minimized form skips the reload entirely.
        If Not Me.Visible OrElse Me.WindowState = FormWindowState.Minimized Then Exit Sub
        ' The map panel must exist and be visible, since the rebuild draws into it.
        If FLPOrdenes Is Nothing OrElse Not FLPOrdenes.Visible Then Exit Sub
        Try
            ' No refrescar si el cursor está encima del mapa de mesas. Es el
            ' único caso en que el usuario está posicionando el puntero sobre
            ' las mesas justo cuando van a entrar a una, y un redibujo
            ' podría interferir con el click.
            If FLPOrdenes.ClientRectangle.Contains(
                    FLPOrdenes.PointToClient(Cursor.Position)) Then Exit Sub
        Catch
            ' Si la lectura del cursor falla por cualquier motivo, seguimos
            ' adelante y el usuario verá el mapa de mesas actualizado.
        End Try
        ' Reached only when every condition above passes and the cursor is outside the map, or
        ' when reading the cursor failed.
        RefrescarMesasSilencioso()
    End Sub

    ' Congela/descongela el pintado de un control (sin flicker).
    Private Shared Sub CongelarPintado(c As Control)
        ' WM_SETREDRAW with wParam 0 stops the control from repainting. The handle must already
        ' exist, and any exception is swallowed so a failure here never blocks the rebuild.
        Try
            If c IsNot Nothing AndAlso c.IsHandleCreated Then
                SendMessageRedraw(c.Handle, WM_SETREDRAW, IntPtr.Zero, IntPtr.Zero)
            End If
        Catch
        End Try
    End Sub
    Private Shared Sub DescongelarPintado(c As Control)
        Try
            If c IsNot Nothing AndAlso c.IsHandleCreated Then
                ' wParam 1 turns repainting back on. Paint requests were dropped while frozen, so
                ' Invalidate(True) marks the control and its children dirty and Update paints them
                ' right away.
                SendMessageRedraw(c.Handle, WM_SETREDRAW, New IntPtr(1), IntPtr.Zero)
                c.Invalidate(True)
                c.Update()
            End If
        Catch
        End Try
    End Sub

    ' ── Habilitación del Double-Buffering del FlowLayoutPanel ────────────────
    Private Shared Sub HabilitarDobleBuffer(c As Control)
        Try
            If c Is Nothing Then Exit Sub
            ' DoubleBuffered is a protected property, so it is reached by reflection with the
            ' NonPublic flag. If that fails, the panel simply stays single-buffered.
            Dim prop = GetType(Control).GetProperty("DoubleBuffered", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            If prop IsNot Nothing Then prop.SetValue(c, True, Nothing)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Records the area and the tab state that the timer checks. An idArea of 0 or less shows
    ''' tables from every area, but the timer only refreshes when an area above 0 is active.
    ''' </summary>
    Private Sub MostrarMesasPorArea(idArea As Integer)
        _idAreaActiva = idArea
        ' Marca que estamos en la pestaña "Mesas": desde aquí el auto-refresco
        ' puede actualizar el mapa en segundo plano (cada 9s).
        _enVistaMesas = True

        ' Highlights the area button whose integer Tag equals idArea; every other button goes back
        ' to the unselected colors.
        For Each ctrl As Control In panAmbientes.Controls
            If TypeOf ctrl Is Button Then
                Dim b As Button = CType(ctrl, Button)
                If CInt(b.Tag) = idArea Then
                    b.BackColor = POS_TABNAVY
                    b.ForeColor = Color.White
                Else
                    b.BackColor = Color.White
                    b.ForeColor = POS_SLATE
                End If
            End If
        Next

        ' ── FIX FLICKER: activa doble buffer y congela el redibujo del FLP mientras se construyen las tarjetas ──
        If Not _dobleBufferFLP Then HabilitarDobleBuffer(FLPOrdenes) : _dobleBufferFLP = True
        ' Painting is frozen before the layout is suspended, and the Finally block undoes both in
        ' reverse order, so the old cards are cleared and the new ones added without visible
        ' redraws.
        CongelarPintado(FLPOrdenes)
        FLPOrdenes.SuspendLayout()

        Try
            LimpiarFLPOrdenes()
            FLPOrdenes.Padding = New Padding(12)
            FLPOrdenes.BackColor = POS_SAND

            ' An empty or missing DataSet adds no cards; only the hidden button below is added.
            If _mesasDataSet Is Nothing OrElse _mesasDataSet.Tables(0).Rows.Count = 0 Then
            Else
                For Each row As DataRow In _mesasDataSet.Tables(0).Rows
                    Dim areaMesa As Integer = CInt(row("area"))
                    If idArea > 0 AndAlso areaMesa <> idArea Then Continue For
                    ' No pintamos las mesas unidas secundarias: su contenido es de la
                    ' mesa principal.
                    If row.Table.Columns.Contains("EsSecundaria") AndAlso CInt(Val(Convert.ToString(row("EsSecundaria")))) = 1 Then Continue For
                    FLPOrdenes.Controls.Add(CrearTarjetaMesa(row))
                Next
            End If

            ' A new hidden button named "Cmdz" is assigned to m and appended after the cards on
            ' every rebuild.
            m = New Button
            m.Name = "Cmdz"
            m.Visible = False
            FLPOrdenes.Controls.Add(m)
        Finally
            ' Reanudamos el layout y pintamos UNA sola vez, sin flicker
            FLPOrdenes.ResumeLayout(True)
            DescongelarPintado(FLPOrdenes)
        End Try
    End Sub

    ''' <summary>
    ''' Draws a faint icon in a 54-pixel box in the card's bottom-right corner, 14 px from the right
    ''' edge and 12 px from the bottom. Its shapes are laid out on a 24-unit grid, and 24 × 2.25 =
    ''' 54. It is a central circle, outline alpha 46 and fill alpha 20, ringed by four half-arcs.
    ''' </summary>
    Private Shared Sub DibujarMarcaDeAguaMesa(g As Graphics, tinta As Color, anchoTarjeta As Integer, altoTarjeta As Integer)
        Try
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            Dim dx As Single = anchoTarjeta - 54.0F - 14
            Dim dy As Single = altoTarjeta - 54.0F - 12
            Dim s As Single = 2.25F

            Using pen As New Pen(Color.FromArgb(46, tinta), 2.0F * s * 0.8F)
                pen.StartCap = Drawing2D.LineCap.Round
                pen.EndCap = Drawing2D.LineCap.Round
                g.DrawEllipse(pen, dx + 7 * s, dy + 7 * s, 10 * s, 10 * s)
                g.DrawArc(pen, dx + 2.2F * s, dy + 9.4F * s, 4 * s, 5.2F * s, 90, 180)
                g.DrawArc(pen, dx + 17.8F * s, dy + 9.4F * s, 4 * s, 5.2F * s, 270, 180)
                g.DrawArc(pen, dx + 9.4F * s, dy + 2.2F * s, 5.2F * s, 4 * s, 180, 180)
                g.DrawArc(pen, dx + 9.4F * s, dy + 17.8F * s, 5.2F * s, 4 * s, 0, 180)
            End Using
            Using fill As New SolidBrush(Color.FromArgb(20, tinta))
                g.FillEllipse(fill, dx + 7 * s, dy + 7 * s, 10 * s, 10 * s)
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same 54-pixel corner box as the table watermark and draws two overlapping tickets.
    ''' The back ticket is fainter (alpha 30) and the front one stronger (alpha 52).
    ''' </summary>
    Private Shared Sub DibujarMarcaDeAguaCuentas(g As Graphics, tinta As Color, anchoTarjeta As Integer, altoTarjeta As Integer)
        Try
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            Dim dx As Single = anchoTarjeta - 54.0F - 14
            Dim dy As Single = altoTarjeta - 54.0F - 12
            DibujarUnTicket(g, tinta, dx + 12, dy + 4, 26, 34, 30)
            DibujarUnTicket(g, tinta, dx + 2, dy + 12, 30, 38, 52)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Builds the outline clockwise: the top edge, then down the right side to 6 px above the
    ''' bottom, then a zigzag of 4 teeth leftward, then up the left side. Example: w = 30 gives a
    ''' step of 7.5, with tooth tips at x+26.25, x+18.75 and so on.
    ''' </summary>
    Private Shared Sub DibujarUnTicket(g As Graphics, tinta As Color, x As Single, y As Single, w As Single, h As Single, alfa As Integer)
        Dim pts As New List(Of PointF) From {
        New PointF(x, y),
        New PointF(x + w, y),
        New PointF(x + w, y + h - 6)
    }
        Const DIENTES As Integer = 4
        Dim paso = w / DIENTES
        For i As Integer = 0 To DIENTES - 1
            pts.Add(New PointF(x + w - i * paso - paso / 2, y + h))
            pts.Add(New PointF(x + w - (i + 1) * paso, y + h - 6))
        Next
        pts.Add(New PointF(x, y + h - 6))

        Using br As New SolidBrush(Color.FromArgb(CInt(alfa * 0.45), tinta))
            g.FillPolygon(br, pts.ToArray())
        End Using
        Using pen As New Pen(Color.FromArgb(alfa, tinta), 1.6F)
            pen.LineJoin = Drawing2D.LineJoin.Round
            g.DrawPolygon(pen, pts.ToArray())
        End Using
        Using line As New Pen(Color.FromArgb(CInt(alfa * 0.8), tinta), 1.3F)
            line.StartCap = Drawing2D.LineCap.Round
            line.EndCap = Drawing2D.LineCap.Round
            g.DrawLine(line, x + 5, y + 9, x + w - 5, y + 9)
            g.DrawLine(line, x + 5, y + 15, x + w - 5, y + 15)
            g.DrawLine(line, x + 5, y + 21, x + w - 10, y + 21)
        End Using
    End Sub

    ''' <summary>
    ''' Formats minutes into the coarsest fitting unit, counting a month as 30 days. Examples: 0 →
    ''' "0 min", 90 → "1h 30m", 120 → "2 h", 1500 → "1d 1h", 43200 → "1 mes", 44640 → "1m 1d".
    ''' </summary>
    Private Function FormatoTiempoOcupada(minutos As Integer) As String
        If minutos < 1 Then
            Return "0 min"
        ElseIf minutos < 60 Then
            Return minutos & " min"
        ElseIf minutos < 1440 Then   ' < 24 horas
            Dim h = minutos \ 60
            Dim m = minutos Mod 60
            Return If(m > 0, h & "h " & m & "m", h & " h")
        ElseIf minutos < 43200 Then  ' < 30 días
            Dim d = minutos \ 1440
            Dim h = (minutos \ 60) Mod 24
            Return If(h > 0, d & "d " & h & "h", d & " d")
        Else                         ' ≥ 30 días
            Dim meses = minutos \ 43200
            Dim d = (minutos \ 1440) Mod 30
            Return If(d > 0, meses & "m " & d & "d", meses & " mes")
        End If
    End Function
    ''' <summary>
    ''' Builds one 200×110 card from a table row. The id, description, state, user, minutes,
    ''' partitions, amount and seller columns are read directly.
    ''' </summary>
    Private Function CrearTarjetaMesa(row As DataRow) As Panel
        Dim idMesa = row("id").ToString()
        Dim nombre = row("Descripcion").ToString()
        Dim estado = CInt(row("estado"))
        Dim mesero = row("UserPedido").ToString()
        Dim minutosOcupada = CInt(row("MinutosOcupada"))
        Dim particiones = CInt(row("Particiones"))
        Dim monto = CDec(row("MontoPedido"))
        Dim vendedor = row("Vendedor").ToString()

        Dim colorFondo As Color, colorTexto As Color, colorBadge As Color, textoBadge As String
        ' State 0 is a free table in green, 1 is occupied in red with an elapsed-time badge, 2 is
        ' reserved in dark blue, and any other value is drawn grey.
        Select Case estado
            Case 0
                colorFondo = Color.FromArgb(39, 174, 96)
                colorTexto = Color.White
                textoBadge = ""
                colorBadge = Color.FromArgb(40, 200, 110)
            Case 1
                colorFondo = Color.FromArgb(231, 76, 60)
                colorTexto = Color.White
                textoBadge = FormatoTiempoOcupada(minutosOcupada)
                colorBadge = Color.FromArgb(245, 110, 90)
            Case 2
                colorFondo = Color.FromArgb(44, 62, 80)
                colorTexto = Color.White
                textoBadge = "RESERVADA"
                colorBadge = Color.FromArgb(50, 80, 120)
            Case Else
                colorFondo = Color.FromArgb(150, 150, 150)
                colorTexto = Color.White
                textoBadge = ""
                colorBadge = Color.FromArgb(150, 150, 150)
        End Select

        Dim textoEstadoHeader As String = If(estado = 1,
        If(particiones > 1, particiones & " cuentas",
           If(monto > 0 AndAlso mesero.Length > 0, mesero & " · S/ " & monto.ToString("N2"),
              If(mesero.Length > 0, mesero, "#" & idMesa))),
        If(nombre.Length > 0, nombre, "Mesa " & idMesa))

        ' ── Unión / multi-cuenta (regla no destructiva) ──────────────────
        Dim etiquetaGrupo As String = "" : Dim docsGrupo As Integer = 0
        ' The group columns exist only after AgruparMesasUnidas has run on this DataSet, so each
        ' one is read only if present, and read errors leave the defaults.
        Try
            If row.Table.Columns.Contains("EtiquetaGrupo") Then etiquetaGrupo = Convert.ToString(row("EtiquetaGrupo")).Trim()
            If row.Table.Columns.Contains("DocsGrupo") Then docsGrupo = CInt(Val(Convert.ToString(row("DocsGrupo"))))
        Catch : End Try
        ' A card is treated as joined only when it carries a group label, which means it is the
        ' primary table of a group.
        Dim unida As Boolean = etiquetaGrupo.Length > 0

        ' The Tag holds "id|estado". It is copied to every child below so that a click on any part
        ' of the card reaches m1_click with the same value.
        Dim tarjeta = New Panel With {
            .Name = "Cmd" & idMesa,
            .Tag = idMesa & "|" & estado.ToString(),
            .Width = 200, .Height = 110,
            .BackColor = colorTexto,
            .Margin = New Padding(8),
            .Cursor = Cursors.Hand,
            .BorderStyle = BorderStyle.FixedSingle,
            .ForeColor = Color.FromArgb(200, 200, 200)
        }

        ' A 4-px strip on the left edge carries the state color, while the card body itself stays
        ' white.
        Dim barra As New Panel With {
            .Size = New Size(4, 110), .Location = New Point(0, 0),
            .BackColor = colorFondo, .Cursor = Cursors.Hand
        }
        tarjeta.Controls.Add(barra)

        ' ── Texto grande del encabezado: tamaño distinto si hay grupo ──
        Dim lblHeader As New Label With {
            .Text = If(unida, etiquetaGrupo, "M-" & idMesa.PadLeft(2, "0"c)),
            .Font = New Font("Segoe UI Semibold", If(unida, 15.0F, 26.0F), FontStyle.Bold),
            .ForeColor = Color.FromArgb(44, 62, 80),
            .AutoSize = False,
            .Size = New Size(If(unida, 104, 110), 38), .Location = New Point(10, 6),
            .BackColor = Color.Transparent, .Cursor = Cursors.Hand,
            .TextAlign = ContentAlignment.MiddleLeft
        }
        ' Joined cards show the full group label in a smaller 15-pt font in a slightly narrower
        ' label, so a list such as "M-03,05,12" fits beside the badge.
        tarjeta.Controls.Add(lblHeader)

        Dim lblBadge As New Label With {
            .Text = textoBadge,
            .Font = New Font("Segoe UI Semibold", 8, FontStyle.Bold),
            .ForeColor = Color.White, .BackColor = colorBadge,
            .TextAlign = ContentAlignment.MiddleCenter,
            .AutoSize = False, .Size = New Size(76, 24), .Location = New Point(114, 8),
            .Cursor = Cursors.Hand
        }
        tarjeta.Controls.Add(lblBadge)
        ' Kept on top so the badge is not covered by the header label next to it.
        lblBadge.BringToFront()

        ' ── Texto descriptivo (fondo de la tarjeta) ──────────────────────
        Dim multicuenta As Boolean = (estado = 1 AndAlso particiones > 1)

        Dim textoInferior As String, fontInferior As Font, colorInferior As Color
        ' A joined group takes priority over multiple accounts on one table; a plain table shows
        ' its name only when it is free.
        If unida Then
            textoInferior = If(docsGrupo > 1, "🔗 Unidas · " & docsGrupo & " cuentas", "🔗 Unidas")
            fontInferior = New Font("Segoe UI Emoji", 9, FontStyle.Bold)
            colorInferior = Color.FromArgb(41, 128, 185)
        ElseIf multicuenta Then
            textoInferior = "🧾 " & particiones & " cuentas"
            fontInferior = New Font("Segoe UI Emoji", 9, FontStyle.Bold)
            colorInferior = Color.FromArgb(211, 84, 0)
        Else
            textoInferior = If(estado = 0,
        If(nombre.Length > 0, nombre, "Mesa " & idMesa), "")
            fontInferior = New Font("Segoe UI", 8.5F, FontStyle.Regular)
            colorInferior = Color.FromArgb(100, 100, 100)
        End If

        Dim lblInferior As New Label With {
            .Text = textoInferior, .Font = fontInferior, .ForeColor = colorInferior,
            .AutoSize = False, .Size = New Size(180, 16), .Location = New Point(12, 46),
            .BackColor = Color.Transparent, .Cursor = Cursors.Hand
        }
        tarjeta.Controls.Add(lblInferior)

        ' An occupied table with no amount shows "Sin consumo" in red; a free table shows
        ' "Disponible".
        Dim sinConsumo As Boolean = estado = 1 AndAlso Not monto > 0
        Dim lblMonto As New Label With {
            .Text = If(estado = 1 AndAlso monto > 0, "S/ " & monto.ToString("N2"),
                  If(estado = 0, "Disponible", "Sin consumo")),
            .Font = New Font("Segoe UI Semibold", 12, FontStyle.Bold),
            .ForeColor = If(sinConsumo, Color.FromArgb(192, 57, 43), Color.FromArgb(44, 62, 80)),
            .AutoSize = False, .Size = New Size(180, 24), .Location = New Point(12, 62),
            .BackColor = Color.Transparent, .Cursor = Cursors.Hand
        }
        tarjeta.Controls.Add(lblMonto)
        ' The seller line appears only on occupied tables that have a seller value.
        If estado = 1 AndAlso vendedor.Length > 0 Then
            Dim lblMesero As New Label With {
                .Text = "Mesero: " & vendedor, .Font = New Font("Segoe UI", 8),
                .ForeColor = Color.FromArgb(120, 120, 120),
                .AutoSize = False, .Size = New Size(180, 13), .Location = New Point(12, 90),
                .BackColor = Color.Transparent, .Cursor = Cursors.Hand
            }
            tarjeta.Controls.Add(lblMesero)
        End If

        ' The card and each child added above share one click handler.
        AddHandler tarjeta.Click, AddressOf m1_click
        For Each ctrl As Control In tarjeta.Controls
            ctrl.Cursor = Cursors.Hand : ctrl.Tag = tarjeta.Tag : AddHandler ctrl.Click, AddressOf m1_click
        Next

        Dim fX As Single = 1.0F, fY As Single = 1.0F
        ' Compares the form's current scale dimensions with its design-time ones. Example: 96 at
        ' design time and 144 now gives 1.5. Scaling runs only above 1.02, so a near-equal ratio
        ' leaves the card at its fixed pixel layout.
        If Me.AutoScaleDimensions.Width > 0 AndAlso Me.AutoScaleDimensions.Height > 0 Then
            fX = Me.CurrentAutoScaleDimensions.Width / Me.AutoScaleDimensions.Width
            fY = Me.CurrentAutoScaleDimensions.Height / Me.AutoScaleDimensions.Height
        End If
        If fX > 1.02F OrElse fY > 1.02F Then EscalarTarjetaLayout(tarjeta, fX, fY)

        Return tarjeta
    End Function

End Class
