Option Strict On
Option Explicit On

''' <summary>
''' Monitor de comandas a preparar: la pantalla de cocina.
''' Muestra por área las comandas pendientes en tarjetas de alto contraste, coloreadas
''' según el tiempo de espera, y permite avanzar su estado
''' (ENVIADA → EN_PREPARACION → LISTA → ENTREGADA).
''' Con una estación de cocina fija solo se actúa sobre las comandas de su área.
''' Se arma por código, sin diseñador. Los datos los da ComandasService.
''' </summary>
Public Class frmMonitorComandas

    ' 0 = todas las áreas; si no, el id del área que se está viendo.
    Private _areaActual As Integer = 0

    ' Control por tarjeta para el refresco INCREMENTAL: la huella distinta obliga a
    ' reconstruir la tarjeta; si no cambió, solo se actualizan los minutos.
    Private ReadOnly _tarjetas As New Dictionary(Of Integer, Panel)
    Private ReadOnly _huellas As New Dictionary(Of Integer, String)
    Private ReadOnly _minutosLbl As New Dictionary(Of Integer, Label)

    Private Const SEGUNDOS_REFRESCO As Integer = 8

    ''' <summary>
    ''' The whole interface is built in code, so the constructor sets the size and builds the
    ''' controls itself.
    ''' </summary>
    Public Sub New()
        Text = "Monitor de cocina"
        Size = New Size(1100, 700)
        ArmarInterfaz()
    End Sub

    Private Sub ArmarInterfaz()
        BackColor = Color.FromArgb(24, 28, 34)

        _tablero = New TableroPanel With {
            .Dock = DockStyle.Fill, .AutoScroll = True, .WrapContents = True,
            .FlowDirection = FlowDirection.LeftToRight,
            .Padding = New Padding(12), .BackColor = Color.FromArgb(24, 28, 34)}
        Controls.Add(_tablero)

        _lblVacio = New Label With {
            .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter,
            .ForeColor = Color.FromArgb(120, 130, 145), .Font = New Font("Segoe UI", 13.0F),
            .Visible = False, .BackColor = Color.FromArgb(24, 28, 34)}
        Controls.Add(_lblVacio)

        ' Barra de áreas (Dock Top, fondo oscuro, botones planos), debajo del ToolStrip.
        _barraAreas = New FlowLayoutPanel With {
            .Dock = DockStyle.Top, .Height = 56, .Padding = New Padding(10, 8, 10, 8),
            .BackColor = Color.FromArgb(17, 21, 26), .WrapContents = False, .AutoScroll = False}
        Controls.Add(_barraAreas)

        ' Acciones: refrescar, y cerrar — o, con estación de cocina fija, salir de la
        ' estación (cierra la aplicación).
        Dim ts As New ToolStrip With {.Dock = DockStyle.Top, .GripStyle = ToolStripGripStyle.Hidden}
        ts.Items.Add(Boton("&Refrescar", Color.FromArgb(30, 64, 175), AddressOf Refrescar))
        ts.Items.Add(New ToolStripSeparator())
        ' Only a fixed station (id > 0) gets the exit button and the station label. Without one,
        ' the form just closes.
        If BDTools.EstacionCocina > 0 Then
            ts.Items.Add(Boton("&Salir de la estación", Color.FromArgb(180, 95, 6), AddressOf SalirEstacion))
            ts.Items.Add(New ToolStripSeparator())
            ts.Items.Add(New ToolStripLabel($"Estación: {ComandasService.NombreArea(BDTools.EstacionCocina)}") With {
                .ForeColor = Color.FromArgb(217, 143, 20), .Font = New Font("Segoe UI", 9.0F, FontStyle.Bold)})
        Else
            ts.Items.Add(Boton("&Cerrar", Color.FromArgb(120, 120, 120), Sub() Close()))
        End If
        _lblPie = New ToolStripLabel("") With {.Alignment = ToolStripItemAlignment.Right,
                                               .ForeColor = Color.FromArgb(90, 100, 112)}
        ts.Items.Add(_lblPie)
        Controls.Add(ts)
        OCStandards.AplicarEstandarToolbar(ts)
        ts.BringToFront()
        ' The z-order sets the docking order. The ToolStrip docks first at the very top, the area
        ' bar docks under it, and the two Fill controls share what is left, with the board in
        ' front of the empty-state label.
        _barraAreas.BringToFront()
        _lblVacio.BringToFront()
        _tablero.BringToFront()

        ' The interval is 8 · 1000 = 8000 ms.
        _reloj = New Timer With {.Interval = SEGUNDOS_REFRESCO * 1000}
    End Sub

    ' Botón de texto para la barra, con el color indicado.
    Private Function Boton(texto As String, color As Color, accion As Action) As ToolStripButton
        Dim b As New ToolStripButton(texto) With {
            .DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True, .ForeColor = color}
        ' This wraps the Action to fit the Click event signature.
        AddHandler b.Click, Sub() accion()
        Return b
    End Function

    Private Sub frmMonitorComandas_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CargarAreas()
        Refrescar()
        ' The timer starts only after the areas and the first refresh are loaded.
        _reloj.Start()
    End Sub

    ' ===========================================================================
    '  BARRA DE ÁREAS (multi-área con modo "todas")
    ' ===========================================================================

    Private Sub CargarAreas()
        ' The old buttons are disposed after the click that rebuilds the bar has finished.
        Dim viejos = _barraAreas.Controls.Cast(Of Control)().ToArray()
        _barraAreas.Controls.Clear()
        If viejos.Length > 0 Then BeginInvoke(New Action(Sub()
                                                                For Each v In viejos : v.Dispose() : Next
                                                            End Sub))

        Dim areas = ComandasService.AreasDelMonitor()
        If areas Is Nothing OrElse areas.Rows.Count = 0 Then
            _barraAreas.Controls.Add(New Label With {
                .Text = "Ninguna área de preparación está configurada con destino Monitor.  ·  Maestras → Restaurante → Áreas de preparación",
                .AutoSize = True, .Top = 10, .ForeColor = Color.FromArgb(217, 143, 20),
                .Font = New Font("Segoe UI", 9.5F)})
            Exit Sub
        End If

        ' Id 0 is the TODAS button, and -1 hides its count.
        _barraAreas.Controls.Add(BotonArea(0, "TODAS", -1))
        For Each fila As DataRow In areas.Rows
            _barraAreas.Controls.Add(BotonArea(CInt(Val(fila("id").ToString())),
                                               fila("Descripcion").ToString().Trim().ToUpperInvariant(),
                                               CInt(Val(fila("pendientes").ToString()))))
        Next
    End Sub

    ' Pendientes < 0 = no mostrar cuenta (el botón TODAS).
    Private Function BotonArea(id As Integer, nombre As String, pendientes As Integer) As Button
        Dim txt As String = If(pendientes >= 0, $"{nombre}   {pendientes}", nombre)
        Dim activo As Boolean = (id = _areaActual)
        ' The width grows with the name and is at least 120. "COCINA" (6 chars) gives 6·11 + 54 =
        ' 120, and "PARRILLA" gives 142.
        Dim b As New Button With {
            .Text = txt, .Width = Math.Max(120, nombre.Length * 11 + 54), .Height = 38,
            .FlatStyle = FlatStyle.Flat, .Tag = id, .Margin = New Padding(0, 0, 8, 0),
            .Font = New Font("Segoe UI", 10.0F, If(activo, FontStyle.Bold, FontStyle.Regular)),
            .ForeColor = If(activo, Color.White, Color.FromArgb(150, 160, 175)),
            .BackColor = If(activo, Color.FromArgb(30, 64, 175), Color.FromArgb(32, 38, 46))
        }
        b.FlatAppearance.BorderSize = 0
        AddHandler b.Click, Sub(s, e)
                                ' Switching area clears the board because the cards of the
                                ' previous area do not apply. The bar is rebuilt so the active
                                ' button is highlighted.
                                _areaActual = CInt(CType(s, Button).Tag)
                                LimpiarTablero()
                                CargarAreas()
                                Refrescar()
                            End Sub
        Return b
    End Function

    ''' <summary>Cambio de área: se reconstruye todo el tablero desde cero.</summary>
    Private Sub LimpiarTablero()
        _tablero.Controls.Clear()
        For Each t In _tarjetas.Values : t.Dispose() : Next
        _tarjetas.Clear()
        _huellas.Clear()
        _minutosLbl.Clear()
    End Sub

    ' ===========================================================================
    '  REFRESCO PERIÓDICO (incremental: reconstruye solo lo que cambió)
    ' ===========================================================================

    Private Sub Reloj_Tick(sender As Object, e As EventArgs) Handles _reloj.Tick
        Refrescar()
    End Sub

    Private Sub Refrescar()
        Try
            Dim comandas = ComandasService.ComandasDelMonitor(_areaActual)

            ' 1) Retirar las que ya no están.
            _tablero.SuspendLayout()
            ' The ids of the current orders are collected so that stale cards can be found.
            Dim idsActuales As New HashSet(Of Integer)(comandas.Select(Function(c) c.Id))
            ' The keys are copied because entries are removed from the dictionaries inside the
            ' loop.
            For Each idRetirar In _tarjetas.Keys.ToList()
                If Not idsActuales.Contains(idRetirar) Then
                    _tablero.Controls.Remove(_tarjetas(idRetirar))
                    ' Removing a control from Controls does not dispose it, so removed cards are
                    ' disposed here to release their handles and fonts.
                    _tarjetas(idRetirar).Dispose()
                    _tarjetas.Remove(idRetirar)
                    _huellas.Remove(idRetirar)
                    _minutosLbl.Remove(idRetirar)
                End If
            Next

            ' 2) Crear/reconstruir solo las nuevas o las que cambiaron, y mantener el orden.
            For i As Integer = 0 To comandas.Count - 1
                Dim c = comandas(i)
                Dim huella = c.Huella
                ' A card with an unchanged fingerprint is kept as is, and only its minutes and
                ' time colour change. Any other difference rebuilds the whole card.
                If _tarjetas.ContainsKey(c.Id) AndAlso _huellas(c.Id) = huella Then
                    ActualizarMinutos(c)
                Else
                    If _tarjetas.ContainsKey(c.Id) Then
                        ' A changed card is removed and disposed before its replacement is built.
                        ' ConstruirTarjeta overwrites its entry in _minutosLbl.
                        _tablero.Controls.Remove(_tarjetas(c.Id))
                        _tarjetas(c.Id).Dispose()
                    End If
                    Dim tarjeta = ConstruirTarjeta(c)
                    _tarjetas(c.Id) = tarjeta
                    _huellas(c.Id) = huella
                    _tablero.Controls.Add(tarjeta)
                End If
                ' FlowLayoutPanel lays cards out by child index, and reused cards keep their old
                ' index, so each card is moved to its position in the service's list to keep the
                ' board in that order.
                _tablero.Controls.SetChildIndex(_tarjetas(c.Id), i)
            Next
            ' Layout is suspended for all card changes and performed once here.
            _tablero.ResumeLayout()

            Dim hayDatos As Boolean = (comandas.Count > 0)
            _lblVacio.Visible = Not hayDatos
            ' The board is hidden when empty so that the empty-state label can show through.
            _tablero.Visible = hayDatos
            If Not hayDatos Then
                _lblVacio.Text = If(_areaActual = 0,
                                    "No hay comandas pendientes.",
                                    "Esta área no tiene comandas pendientes.")
                ' The label is brought to the front so that it covers the area left by the hidden
                ' board.
                _lblVacio.BringToFront()
            End If

            _lblPie.Text = $"{comandas.Count} comanda(s) · actualiza cada {SEGUNDOS_REFRESCO}s · " &
                           DateTime.Now.ToString("HH:mm:ss")

            ' Only the counts on the existing buttons are rewritten, so the bar is not rebuilt on
            ' every tick.
            ActualizarCuentasDeAreas()
        Catch ex As Exception
            ' Errors are logged and shown in the footer without stopping the timer, so the next
            ' tick tries again.
            EventLogHelper.LogError("frmMonitorComandas.Refrescar", ex, $"area={_areaActual}")
            _lblPie.Text = "Error al refrescar: " & ex.Message
        End Try
    End Sub

    Private Sub ActualizarCuentasDeAreas()
        Dim areas = ComandasService.AreasDelMonitor()
        If areas Is Nothing Then Exit Sub
        For Each ctl As Control In _barraAreas.Controls
            Dim b = TryCast(ctl, Button)
            ' This skips the warning label shown when no area is configured, and any control
            ' without an area id.
            If b Is Nothing OrElse b.Tag Is Nothing Then Continue For
            Dim idArea As Integer = CInt(b.Tag)
            ' The TODAS button has no count.
            If idArea = 0 Then Continue For
            For Each fila As DataRow In areas.Rows
                If CInt(Val(fila("id").ToString())) = idArea Then
                    b.Text = $"{fila("Descripcion").ToString().Trim().ToUpperInvariant()}   {fila("pendientes")}"
                    Exit For
                End If
            Next
        Next
    End Sub

    ' ===========================================================================
    '  TARJETAS
    ' ===========================================================================

    ''' <summary>Actualiza los minutos y el color de una tarjeta que no cambió.</summary>
    Private Sub ActualizarMinutos(c As ComandasService.ComandaEnMonitor)
        Dim lblMin As Label = Nothing
        ' Nothing is updated when the label is missing or already disposed.
        If Not _minutosLbl.TryGetValue(c.Id, lblMin) OrElse lblMin Is Nothing OrElse lblMin.IsDisposed Then Exit Sub
        lblMin.Text = TextoMinutos(c.Minutos)
        Dim tono = ColorPorTiempo(c)
        lblMin.ForeColor = tono
        Dim cuadro As Panel = Nothing
        If _tarjetas.TryGetValue(c.Id, cuadro) AndAlso cuadro IsNot Nothing AndAlso Not cuadro.IsDisposed Then
            cuadro.BackColor = tono
        End If
    End Sub

    Private Shared Function UnaLinea(t As String) As String
        If String.IsNullOrEmpty(t) Then Return ""
        ' CRLF is replaced first so that one Windows line break becomes one separator, not two.
        ' Then runs of spaces are collapsed.
        Dim r = t.Replace(vbCrLf, " · ").Replace(vbCr, " · ").Replace(vbLf, " · ")
        While r.Contains("  ")
            r = r.Replace("  ", " ")
        End While
        ' This strips separators left at the ends by leading or trailing line breaks. For example,
        ' "Milanesa\r\nsin sal\r\n" becomes "Milanesa · sin sal".
        Return r.Trim(" "c, "·"c).Trim()
    End Function

    ''' <summary>Sin estación fija se puede actuar sobre cualquier área; con estación, solo sobre la propia.</summary>
    Private Shared Function Puedo(idArea As Integer) As Boolean
        ' EstacionCocina 0 means no fixed station, and any area can be acted on.
        If BDTools.EstacionCocina = 0 Then Return True
        Return idArea = BDTools.EstacionCocina
    End Function

    Private Shared Function EstadoLegible(e As String) As String
        Select Case e
            Case "ENVIADA" : Return "Enviada"
            Case "EN_PREPARACION" : Return "En preparación"
            Case "LISTA" : Return "Lista"
            Case "ENTREGADA" : Return "Entregada"
            Case Else : Return e
        End Select
    End Function

    Private Shared Function TextoMinutos(m As Integer) As String
        ' Integer division and Mod split the minutes. For example, 135 becomes "2 h 15 min".
        If m < 60 Then Return m & " min"
        Return (m \ 60) & " h " & (m Mod 60) & " min"
    End Function

    ''' <summary>
    ''' El color de una comanda en el monitor es por TIEMPO de espera: las ya listas
    ''' van en verde; desde el doble de los minutos de alerta, en rojo; desde la
    ''' alerta, en ámbar; antes, en verde.
    ''' </summary>
    Private Shared Function ColorPorTiempo(c As ComandasService.ComandaEnMonitor) As Color
        ' An order in LISTA is green whatever its age.
        If c.Estado = "LISTA" Then Return Color.FromArgb(39, 174, 96)
        ' With MinutosAlerta = 10, an order is green under 10 min, amber from 10 to 19 and red
        ' from 20. An order in LISTA stays green at any age.
        If c.Minutos >= c.MinutosAlerta * 2 Then Return Color.FromArgb(192, 57, 43)
        If c.Minutos >= c.MinutosAlerta Then Return Color.FromArgb(217, 143, 20)
        Return Color.FromArgb(39, 174, 96)
    End Function

    Private Function ConstruirTarjeta(c As ComandasService.ComandaEnMonitor) As Panel
        Dim tono As Color = ColorPorTiempo(c)

        ' La tarjeta asoma como borde del color por tiempo alrededor del cuadro.
        ' El alto crece con los renglones de plato (acotado para que una comanda
        ' gigante no desacomode el tablero).
        Dim tarjeta As New Panel With {
            .Width = 306, .Height = 106 + Math.Min(c.Lineas.Count, 8) * 26, .BackColor = tono,
            .Padding = New Padding(3), .Margin = New Padding(0, 0, 12, 12)}

        Dim cuadro As New Panel With {
            .Dock = DockStyle.Fill, .BackColor = Color.FromArgb(38, 44, 52)}
        tarjeta.Controls.Add(cuadro)

        ' CINTA — con el color del área.
        Dim cinta As New Panel With {.Dock = DockStyle.Left, .Width = 7, .BackColor = c.ColorArea}
        cuadro.Controls.Add(cinta)

        Dim cabeza As New Panel With {.Dock = DockStyle.Top, .Height = 46, .BackColor = Color.FromArgb(30, 35, 42)}
        ' When there is no table name, the order number is shown instead.
        cabeza.Controls.Add(New Label With {
            .Text = If(c.Mesa.Length > 0, c.Mesa, $"Pedido {c.Pedido}"), .Left = 10, .Top = 6,
            .Width = 190, .Height = 20, .ForeColor = Color.White,
            .Font = New Font("Segoe UI", 11.0F, FontStyle.Bold)})
        ' TAG DE ÁREA — el PreferredSize da el ancho real del texto para ubicar
        ' el # y el mozo al lado.
        Dim lblTag As New Label With {
            .Text = " " & c.Area.ToUpperInvariant() & " ", .Left = 10, .Top = 25, .Height = 18,
            .AutoSize = True, .BackColor = c.ColorArea,
            .ForeColor = Color.White, .TextAlign = ContentAlignment.MiddleCenter,
            .Font = New Font("Segoe UI Semibold", 8.0F), .Padding = New Padding(4, 1, 4, 1)}
        cabeza.Controls.Add(lblTag)
        cabeza.Controls.Add(New Label With {
            .Text = $"#{c.Numero}  ·  {c.Mozo}", .Left = 10 + lblTag.PreferredSize.Width + 8, .Top = 27,
            .Height = 16, .AutoSize = True,
            .ForeColor = Color.FromArgb(140, 150, 165), .Font = New Font("Segoe UI", 8.0F)})
        Dim lblMin As New Label With {
            .Text = TextoMinutos(c.Minutos), .Left = 196, .Top = 12, .Width = 100, .Height = 24,
            .TextAlign = ContentAlignment.MiddleRight, .ForeColor = tono,
            .Font = New Font("Segoe UI", 12.0F, FontStyle.Bold)}
        cabeza.Controls.Add(lblMin)
        ' The label is registered so that ActualizarMinutos can update an unchanged card without
        ' rebuilding it.
        _minutosLbl(c.Id) = lblMin
        cuadro.Controls.Add(cabeza)

        ' ACCIÓN — una sola acción por estado: el avance
        ' ENVIADA → EN_PREPARACION → LISTA → ENTREGADA lo hace el servicio.
        Dim pie As New Panel With {.Dock = DockStyle.Bottom, .Height = 46, .BackColor = Color.FromArgb(30, 35, 42)}
        Dim siguiente As String = ""
        Dim txtBtn As String = ""
        Select Case c.Estado
            Case "ENVIADA"
                siguiente = "EN_PREPARACION" : txtBtn = "Empezar"
            Case "EN_PREPARACION"
                siguiente = "LISTA" : txtBtn = "Marcar lista"
            Case "LISTA"
                siguiente = "ENTREGADA" : txtBtn = "Entregada"
        End Select
        ' A button appears only when this station may act on the area and a next state exists.
        ' Otherwise a label shows the state name (ENTREGADA or an unknown state) or a lock with
        ' the area of another station.
        If Puedo(c.IdArea) AndAlso siguiente.Length > 0 Then
            Dim btn As New Button With {
                .Text = txtBtn, .Dock = DockStyle.Fill, .FlatStyle = FlatStyle.Flat,
                .Font = New Font("Segoe UI", 10.5F, FontStyle.Bold),
                .ForeColor = Color.White, .BackColor = Color.FromArgb(30, 64, 175),
                .Margin = New Padding(6)}
            btn.FlatAppearance.BorderSize = 0
            ' The target state is fixed when the card is built. A later state change reaches the
            ' card only when it is rebuilt.
            AddHandler btn.Click, Sub() Avanzar(c.Id, siguiente)
            pie.Controls.Add(btn)
        Else
            pie.Controls.Add(New Label With {
                .Text = If(siguiente.Length = 0, EstadoLegible(c.Estado), "🔒  " & c.Area),
                .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter,
                .ForeColor = Color.FromArgb(120, 130, 145), .Font = New Font("Segoe UI", 10.0F)})
        End If
        cuadro.Controls.Add(pie)

        ' DETALLE DE PLATOS — cantidad, descripción en una línea y nota debajo.
        Dim cuerpo As New Panel With {.Dock = DockStyle.Fill, .AutoScroll = True, .BackColor = Color.FromArgb(38, 44, 52)}
        Dim y As Integer = 6
        For Each lin In c.Lineas
            cuerpo.Controls.Add(New Label With {
                .Text = $"{lin.Cantidad:0.##}", .Left = 10, .Top = y, .Width = 34, .Height = 20,
                .TextAlign = ContentAlignment.MiddleRight, .ForeColor = Color.FromArgb(120, 200, 255),
                .Font = New Font("Segoe UI", 10.5F, FontStyle.Bold)})
            cuerpo.Controls.Add(New Label With {
                .Text = UnaLinea(lin.Descripcion), .Left = 50, .Top = y, .Width = 240, .Height = 20,
                .ForeColor = Color.White, .Font = New Font("Segoe UI", 10.0F)})
            y += 22
            If lin.Nota.Length > 0 Then
                cuerpo.Controls.Add(New Label With {
                    .Text = "» " & lin.Nota, .Left = 50, .Top = y, .Width = 240, .Height = 18,
                    .ForeColor = Color.FromArgb(240, 190, 90), .Font = New Font("Segoe UI", 8.5F)})
                y += 18
                ' Each note adds 18 px on top of the base height and is not limited by the 8-line
                ' cap. For example, 3 lines and 1 note give 106 + 3·26 + 18 = 202 px.
                tarjeta.Height += 18
            End If
        Next
        ' An order with no lines shows a placeholder instead of an empty body.
        If c.Lineas.Count = 0 Then
            cuerpo.Controls.Add(New Label With {
                .Text = "(comanda sin ítems)", .Left = 10, .Top = 6, .Width = 260, .Height = 20,
                .ForeColor = Color.FromArgb(217, 143, 20), .Font = New Font("Segoe UI", 9.0F)})
        End If
        cuadro.Controls.Add(cuerpo)
        ' The body must be frontmost so its Fill gets only the space left after the area strip
        ' (full height on the left), the footer and the header.
        pie.BringToFront() : cabeza.BringToFront() : cuerpo.BringToFront()

        Return tarjeta
    End Function

    Private Sub Avanzar(idComanda As Integer, nuevo As String)
        Try
            If ComandasService.CambiarEstado(idComanda, nuevo, BDTools._usuarioLogueado) Then
                Refrescar()
            Else
                Refrescar()
            End If
        Catch ex As Exception
            EventLogHelper.LogError("frmMonitorComandas.Avanzar", ex, $"id={idComanda} -> {nuevo}")
        End Try
    End Sub

    ' ===========================================================================
    '  ESTACIÓN FIJA y cierre
    ' ===========================================================================

    ''' <summary>Sale de la estación de cocina y cierra la aplicación.</summary>
    Private Sub SalirEstacion()
        If MessageBox.Show(Me, "¿Salir de la estación y cerrar el sistema?", "Estación de cocina",
                           MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
        ' The station is cleared before the application exits.
        BDTools.EstacionCocina = 0
        Application.Exit()
    End Sub

    Private Sub frmMonitorComandas_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Stops the timer so that no tick runs against the closed form.
        If _reloj IsNot Nothing Then _reloj.Stop()
    End Sub

    ''' <summary>FlowLayoutPanel con doble búfer: sin parpadeo al refrescar.</summary>
    Private Class TableroPanel
        Inherits FlowLayoutPanel
        Public Sub New()
            DoubleBuffered = True
            ' Painting in WM_PAINT with an off-screen buffer avoids flicker while cards are added
            ' and removed.
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
        End Sub
    End Class

End Class
