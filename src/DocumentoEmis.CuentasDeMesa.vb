Imports MySql.Data.MySqlClient

Partial Public Class DocumentoEmis
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ' ¿La pantalla está mostrando las mesas (no un pedido abierto)?

    ' Color de acento del POS (azul navy).

    ' Escala Size/Location/Margin de un control y de todos sus anidados.
    Private Sub EscalarTarjetaLayout(ctrl As Control, fX As Single, fY As Single)
        ' CInt rounds to the nearest integer: a width of 240 at fX 1.25 becomes 300. Children's
        ' locations are scaled too, since they are relative to their parent.
        ctrl.Size = New Size(CInt(ctrl.Width * fX), CInt(ctrl.Height * fY))
        ctrl.Location = New Point(CInt(ctrl.Left * fX), CInt(ctrl.Top * fY))
        ctrl.Margin = New Padding(CInt(ctrl.Margin.Left * fX), CInt(ctrl.Margin.Top * fY), CInt(ctrl.Margin.Right * fX), CInt(ctrl.Margin.Bottom * fY))
        ' The recursion reaches every nested level, so the scale factor must be applied to the
        ' outermost control only once.
        For Each c As Control In ctrl.Controls
            EscalarTarjetaLayout(c, fX, fY)
        Next
    End Sub

    ' ──────────────────────────── Vista de mesas ────────────────────────────

    ' Un botón-ambiente (tab de la izquierda): muestra sus mesas agrupadas.
    Private Sub AmbienteClick(ByVal sender As Object, ByVal e As EventArgs)
        ' The area button's Tag must convert to Integer, or CInt throws.
        MostrarMesasPorArea(CInt(DirectCast(sender, Button).Tag))
    End Sub

    ' Toque en una mesa (botón del grid de mesas). Comportamiento clásico:
    '   - mesa LIBRE  → pedido nuevo directo en la mesa.
    '   - mesa OCUPADA con UNA cuenta → abre esa cuenta directo.
    '   - mesa OCUPADA con VARIAS cuentas → muestra las cuentas agrupadas
    '     (cada uno toca para abrir la suya).
    Private Sub m1_click(ByVal sender As Object, ByVal e As EventArgs) Handles m.Click
        ' The flag is cleared before the lookup, so it stays False even when the touch ends in a
        ' warning or a refused lock.
        _enVistaMesas = False ' se pulsó para abrir/ver, no por navegación

        '---------- NUM DE MESA
        Dim s As String() = sender.tag.ToString.Split(New Char() {"|"c})
        Dim m As String = s(0).Trim()
        LblMesa.Text = m

        ' Cuántas cuentas abiertas tiene la mesa (estado 1 = en pedido)
        Dim cuentas As Integer = 0
        Try
            ' If the query fails, the touch stops with a warning and nothing is opened. A
            ' non-numeric table text also becomes id 0 through Val.
            ' BuscarDato answers "" when the query fails; count(*) always gives a row.
            Dim n As String = Convert.ToString(Conexion.BuscarDato("select count(*) from tbl_particiones where id_mesa=" & CInt(Val(m)) & " and estado=1", 0))
            If n = "" Then Throw New InvalidOperationException("El conteo de cuentas de la mesa " & m & " no respondió.")
            cuentas = CInt(Val(n))
        Catch ex As Exception
            EventLogHelper.LogError("Mesas: no se pudo leer el estado de la mesa", ex, Nothing)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No se pudo leer el estado de la mesa. Vuelva a cargar las mesas.", MessageBoxEffects.MessageType.Warning)
            Return
        End Try

        ' The count comes from tbl_particiones, but the account is resolved through
        ' tbl_pedidomesa. When the two disagree, the user gets the warning below and nothing is
        ' opened.
        If cuentas = 1 Then
            ' Mesa con una cuenta: entra directo a ella (siempre que no esté
            ' abierta en otra terminal).
            Dim dt As DataTable = Nothing
            Try
                ' LIMIT 1 takes a single row even if several match. For terminal 3 and sale 42, ss
                ' reads "<tipdoc> 3-000042", the key that cargadetallepedido expects.
                dt = DatabaseHelper.ExecuteQuery("SELECT a.id_terminal, a.id_venta, " &
                    "       CONCAT(a.tipdoc,' ', a.id_terminal,'-',LPAD(a.id_venta,6,'0')) AS ss " &
                    "  FROM tbl_pedidoh a " &
                    " INNER JOIN tbl_pedidomesa b ON a.id_terminal = b.id_terminal " &
                    "        AND a.id_venta = b.id_venta AND b.estado = 1 " &
                    " WHERE b.id_mesa = @m LIMIT 1",
                    New MySqlParameter() {MySqlParameterHelper.CreateParameter("@m", CInt(Val(m)), Nothing)})
            Catch ex As Exception
                EventLogHelper.LogError("Mesas: no se pudo resolver el pedido de la mesa", ex, Nothing)
            End Try

            If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "La mesa figura ocupada pero no se encontró su pedido. Vuelva a cargar las mesas.", MessageBoxEffects.MessageType.Warning)
            Else
                Dim idTerminal As Integer = Convert.ToInt32(dt.Rows(0)("id_terminal"))
                Dim idVenta As Integer = Convert.ToInt32(dt.Rows(0)("id_venta"))
                ' BLOQUEO: si esa cuenta ya la está editando otra terminal, no se
                ' abre (para no pisar cambios).
                Dim bloqueo = BloqueoPedido.Tomar(idTerminal, idVenta)
                If Not bloqueo.Concedido Then
                    MessageBox.Show(Main, String.Format("Esta cuenta la está atendiendo {0}.", bloqueo.Detalle) & vbCrLf & vbCrLf & _
                        "Si esa terminal ya terminó, en unos minutos podrá abrirla.", _
                        "La cuenta está abierta en otra terminal", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    BDTools.cargadetallepedido(Convert.ToString(dt.Rows(0)("ss")))
                    '---------- CARGAR MENU DE EDICION
                    MenuEdicion.CargaEdiciones()
                End If
            End If
        ElseIf cuentas > 1 Then
            ' Mesa con varias cuentas: muestra las cuentas agrupadas para
            ' elegir a cuál entrar.
            PedidosLoad(sender)
        Else
            ' Mesa libre (o sin registro): pedido nuevo directo en la mesa
            optBol.Checked = True
            Ticket(Conexion.TipDoc)
            TxtIdVen.Text = BDTools._usuarioLogueado
            LblMesa.Text = m
            ' The table number is also placed in TxtRuc for the new order.
            TxtRuc.Text = m
            FLPOrdenes.Controls.Clear()
            '---------- CARGAR TABS DE CATEGORIAS
            CategoriasLoad()
            TextBox1.Focus()
            ' Refresca el destinatario del documento
            Try : RefrescarDestinatario() : Catch : End Try
        End If
    End Sub

    ''' <summary>
    ''' Desde la vista de mesas muestra las cuentas abiertas de una mesa agrupadas,
    ''' para elegir a cuál entrar.
    ''' </summary>
    Public Sub MostrarCuentasDeMesa(idMesa As Integer)
        ' PedidosLoad lee una "sender" genérica con tag (idMesa | estado)
        PedidosLoad(New Button() With {.Tag = idMesa.ToString & "|1"})
    End Sub

    ' Pinta las cuentas abiertas de una mesa como TARJETAS agrupadas.
    ' Una tarjeta por cada cuenta (pedido en edición, estado 1); tocar la
    ' tarjeta abre ESA cuenta.
    Public Sub PedidosLoad(ByVal sender As Object)
        Dim s As String() = sender.tag.ToString.Split(New Char() {"|"c})
        Dim m As String = s(0).Trim()

        Dim ds As New DataSet()
        ' The inner join drops partitions that have no order header. Items exclude lines with Flag
        ' 'S', and a missing FechaHora shows as 0 minutes.
        ds = BDTools.CargaDS("SELECT p.id_terminal, p.id_venta, IFNULL(ph.Cliente,'') Cliente, " & _
                "       IFNULL(ph.Total,0) Total, " & _
                "       IFNULL(TIMESTAMPDIFF(MINUTE, ph.FechaHora, NOW()),0) minutos, " & _
                "       (SELECT COUNT(*) FROM tbl_pedidod d " & _
                "         WHERE d.id_terminal=p.id_terminal AND d.id_venta=p.id_venta AND d.Flag<>'S') items " & _
                "  FROM tbl_particiones p " & _
                "  INNER JOIN tbl_pedidoh ph ON p.id_terminal=ph.id_terminal AND p.id_venta=ph.id_venta " & _
                " WHERE p.id_mesa=" & CInt(Val(m)) & " AND p.estado=1 ORDER BY p.id_venta")

        ' The panel is cleared even when no rows come back, so a table with no open accounts shows
        ' an empty area.
        For i As Integer = FLPOrdenes.Controls.Count - 1 To 0 Step -1
            If TypeOf FLPOrdenes.Controls(i) Is Panel Then FLPOrdenes.Controls(i).Dispose()
        Next
        FLPOrdenes.Controls.Clear()

        If ds.Tables(0).Rows.Count > 0 Then
            ' Paleta del POS: fondo de tarjeta blanco; barra lateral azul NAVY;
            ' importe azul de marca.
            For Each fila As DataRow In ds.Tables(0).Rows
                FLPOrdenes.Controls.Add(CrearTarjetaCuenta(fila))
            Next
        End If
        '---------- CIERRE DE MANIPULACION
        ds.Dispose()
    End Sub

    ' Tarjeta rectangular de una cuenta (pedido en edición): #cuenta, cliente,
    ' total, ítems y minutos.
    Private Function CrearTarjetaCuenta(fila As DataRow) As Panel
        Dim idTerm As String = fila("id_terminal").ToString()
        Dim idVent As String = fila("id_venta").ToString()
        Dim cliente As String = fila("Cliente").ToString().Trim()
        Dim total As Decimal = CDec(Val(fila("Total").ToString()))
        Dim items As Integer = CInt(Val(fila("items").ToString()))
        Dim minutos As Integer = CInt(Val(fila("minutos").ToString()))

        Dim tarjeta As New Panel()
        tarjeta.Name = "Cmd" & idVent
        ' Cuenta_Click requires exactly "terminal|sale" here. p1_click instead reads the sale from
        ' Name and the terminal from Tag alone, so these cards are handled only by Cuenta_Click.
        tarjeta.Tag = idTerm & "|" & idVent
        tarjeta.Width = 240
        tarjeta.Height = 116
        tarjeta.BackColor = Color.White
        tarjeta.Margin = New Padding(8)
        tarjeta.Cursor = Cursors.Hand
        tarjeta.BorderStyle = BorderStyle.FixedSingle

        ' Barra lateral izquierda de acento (color de acento del POS: navy)
        tarjeta.Controls.Add(New Panel() With {
            .Size = New Size(5, 116),
            .Location = New Point(0, 0),
            .BackColor = POS_TABNAVY,
            .Cursor = Cursors.Hand
        })

        ' Etiqueta de la cuenta (#) en gris pequeño
        tarjeta.Controls.Add(New Label() With {
            .Text = "CUENTA " & idVent.PadLeft(6, "0"c),
            .Font = New Font("Segoe UI", 8.25F, FontStyle.Regular),
            .ForeColor = Color.FromArgb(120, 130, 145),
            .Location = New Point(14, 10),
            .Size = New Size(210, 16),
            .BackColor = Color.Transparent,
            .Cursor = Cursors.Hand
        })

        ' Nombre del cliente (segunda fila); si no hay, "(sin nombre)"
        tarjeta.Controls.Add(New Label() With {
            .Text = If(cliente.Length > 0, cliente, "(sin nombre)"),
            .Font = New Font("Segoe UI Semibold", 11.0F, FontStyle.Regular),
            .ForeColor = Color.FromArgb(31, 39, 51),
            .Location = New Point(14, 28),
            .Size = New Size(214, 38),
            .BackColor = Color.Transparent,
            .Cursor = Cursors.Hand
        })

        tarjeta.Controls.Add(New Label() With {
            .Text = "S/ " & total.ToString("N2"),
            .Font = New Font("Segoe UI", 15.0F, FontStyle.Bold),
            .ForeColor = Color.FromArgb(0, 122, 204),
            .Location = New Point(14, 68),
            .Size = New Size(150, 28),
            .BackColor = Color.Transparent,
            .Cursor = Cursors.Hand
        })

        ' Gives, for example, "1 ítem  ·  5 min" or "3 ítems  ·  12 min".
        tarjeta.Controls.Add(New Label() With {
            .Text = items & If(items = 1, " ítem", " ítems") & "  ·  " & minutos & " min",
            .Font = New Font("Segoe UI", 8.0F, FontStyle.Regular),
            .ForeColor = Color.FromArgb(140, 150, 165),
            .Location = New Point(14, 96),
            .Size = New Size(210, 14),
            .BackColor = Color.Transparent,
            .Cursor = Cursors.Hand
        })

        ' Marca de agua: ticket en azul muy tenue, detrás de los textos
        AddHandler tarjeta.Paint, Sub(s, ev) DibujarTicket(ev.Graphics, 240, 116)

        ' Click en la tarjeta y en sus hijos abre esa cuenta.
        AddHandler tarjeta.Click, AddressOf Cuenta_Click
        ' Child labels receive their own clicks rather than the card's, so each child is hooked
        ' too. Cuenta_Click climbs back to the card.
        For Each ctl As Control In tarjeta.Controls
            AddHandler ctl.Click, AddressOf Cuenta_Click
            If TypeOf ctl Is Label Then
                Dim f As Font = ctl.Font
                AddHandler tarjeta.Disposed, Sub(o, ev) f.Dispose()
            End If
        Next

        Return tarjeta
    End Function

    Private Shared Sub DibujarTicket(g As Graphics, ancho As Integer, alto As Integer)
        Try
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            Dim ink As Color = Color.FromArgb(0, 122, 204)
            ' Ticket clásico: cuerpo rectangular con un rasgado en zigzag abajo.
            ' Ocupa la esquina superior derecha, detrás de los textos.
            Dim r As Single = ancho - 40   ' parte derecha (cuerpo)
            Dim t1 As Single = 12          ' tope del cuerpo
            Dim tz As Single = 24          ' ancho del zigzag
            Dim tk As Single = 30          ' alto total (rectángulo + zigzag)
            Dim pts As New List(Of PointF) From {
                New PointF(r, t1),
                New PointF(r + tz, t1),
                New PointF(r + tz, t1 + tk - 6)
            }
            ' With 4 teeth of width 6, the first tip is at (221, 42) and the return point is (218,
            ' 36). The last tooth ends at (200, 36), where the outline closes.
            Dim n As Integer = 4, w As Single = tz / n
            For idx As Integer = 0 To n - 1
                pts.Add(New PointF(r + tz - idx * w - w / 2, t1 + tk))
                pts.Add(New PointF(r + tz - (idx + 1) * w, t1 + tk - 6))
            Next
            pts.Add(New PointF(r, t1 + tk - 6))
            ' Relleno casi imperceptible + contorno claro (más definido)
            Using sb = New SolidBrush(Color.FromArgb(28, ink))
                g.FillPolygon(sb, pts.ToArray())
            End Using
            Using pn = New Pen(Color.FromArgb(150, ink), 1.4F)
                pn.LineJoin = Drawing2D.LineJoin.Round
                g.DrawPolygon(pn, pts.ToArray())
            End Using
            ' Líneas internas (renglones del ticket)
            Using pl = New Pen(Color.FromArgb(120, ink), 1.2F)
                pl.StartCap = Drawing2D.LineCap.Round
                pl.EndCap = Drawing2D.LineCap.Round
                g.DrawLine(pl, r + 5, t1 + 8, r + tz - 5, t1 + 8)
                g.DrawLine(pl, r + 5, t1 + 13, r + tz - 5, t1 + 13)
                g.DrawLine(pl, r + 5, t1 + 18, r + tz - 9, t1 + 18)
            End Using
        Catch
            ' Pintado de marca de agua no disponible: no hay nada que mostrar.
        End Try
    End Sub

    ' Toque en la tarjeta o en cualquiera de sus elementos internos: sube hasta
    ' la tarjeta y abre esa cuenta. Se detiene en la tarjeta que cuelga del
    ' contenedor de órdenes.
    Private Sub Cuenta_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim ctrl = TryCast(sender, Control)
            ' The walk stops only at a Panel whose parent is FLPOrdenes. The accent bar is also a
            ' Panel, but its parent is the card, so a click on the bar keeps climbing to the card.
            While ctrl IsNot Nothing AndAlso (Not TypeOf ctrl Is Panel OrElse ctrl.Parent IsNot FLPOrdenes)
                ctrl = ctrl.Parent
            End While
            If ctrl Is Nothing OrElse ctrl.Tag Is Nothing Then Return
            Dim s As String() = ctrl.Tag.ToString().Split("|"c)
            If s.Length <> 2 Then Return
            Dim idTerm As String = s(0), idVent As String = s(1)
            ' Solo abrir cuentas activas; las cobradas/anuladas no son accesibles
            Dim ss As String = Conexion.BuscarDato("SELECT CONCAT(tipdoc,' ', id_terminal,'-',LPAD(id_venta,6,'0')) " & _
                "  FROM tbl_pedidoh WHERE id_terminal=" & CInt(Val(idTerm)) & _
                "   AND id_venta=" & CInt(Val(idVent)) & " AND estado IN (0,1,2,7)", 0)
            ' An empty result means the account left the allowed states after its card was drawn.
            ' The click is then ignored without a message.
            If ss.Trim.Length = 0 Then Return
            ' BLOQUEO: si esta cuenta ya la está editando otra terminal no se abre.
            Dim bloqueo = BloqueoPedido.Tomar(CInt(Val(idTerm)), CInt(Val(idVent)))
            If Not bloqueo.Concedido Then
                MessageBox.Show(Main, String.Format("Esta cuenta la está atendiendo {0}.", bloqueo.Detalle) & vbCrLf & vbCrLf & _
                    "Si esa terminal ya terminó, en unos minutos podrá abrirla.", _
                    "La cuenta está abierta en otra terminal", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            BDTools.cargadetallepedido(ss)
            MenuEdicion.CargaEdiciones()
        Catch ex As Exception
            EventLogHelper.LogError("DocumentoEmis.Cuenta_Click", ex, Nothing)
        End Try
    End Sub


    '------------- CARGA EL PEDIDO SELECCIONADO -----------
    Private Sub p1_click(ByVal sender As Object, ByVal e As EventArgs) Handles p.Click
        ' The Name "Cmd42" gives sale 42, and the Tag gives the terminal. If no row is in an
        ' allowed state, nothing is loaded.
        Dim vta As String = CStr(sender.Name.Replace("Cmd", "").Trim())
        Dim ter As String = sender.Tag.ToString().Trim()
        Dim ss As String = "select concat(tipdoc,' ', id_terminal,'-',lpad(id_venta,6,'0')) ss from tbl_pedidoh where id_terminal=" & CInt(Val(ter)) & " and id_venta=" & CInt(Val(vta)) & " and estado IN (0,1,2,7)"
        ss = Conexion.BuscarDato(ss, 0)
        If ss.Length > 0 Then
            BDTools.cargadetallepedido(ss)
            '---------- CARGAR MENU DE EDICION
            MenuEdicion.CargaEdiciones()
        End If
    End Sub

    ' Vuelve a cargar la vista de pedidos pendientes según el modo de trabajo:
    ' modo mesas (1) → vista de mesas; modo normal (0) → tarjetas de pedidos.
    Public Sub CargaPedidosPendientes()
        FLPOrdenes.Controls.Clear()
        ' Only mode 1 shows tables. Any other value shows shop orders with an empty filter.
        If BDTools.ModoTrabajo = 1 Then '--MODO MESAS
            MesasLoad()
        Else '--MODO TIENDA
            BDTools.OrdenesLoad("")
        End If
    End Sub

    Private Sub btnkey_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnkey.Click
        BtnPrintPendientes_Click(sender, e)
    End Sub

    ' Al salir de los campos de cabecera se actualiza la cabecera del documento.
    Private Sub TxtIdVen_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles TxtIdVen.LostFocus
        Cabecera()
    End Sub

    Private Sub TxtDir_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles TxtDir.LostFocus
        Cabecera()
    End Sub

    Private Sub TxtDis_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles TxtDis.LostFocus
        Cabecera()
    End Sub

    Private Sub btntopencashier_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btntopencashier.Click
        ' Apertura MANUAL de la gaveta (independiente del cobro).
        Try
            ' The terminal text goes through Val, so non-numeric text becomes terminal 0.
            Eprint.AbrirGavetaDeCaja(CInt(Val(Conexion.Lblterminal.ToString)), "MANUAL", "")
        Catch ex As Exception
            EventLogHelper.LogError("DocumentoEmis.AbrirGaveta", ex, Nothing)
            ' The failure is logged and also shown, so the cashier knows the drawer did not open.
            MessageBox.Show(Me, "No se pudo abrir la gaveta:" & vbCrLf & vbCrLf & ex.Message, _
                "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
    Private Sub Sc_man_SplitterMoved(ByVal sender As Object, ByVal e As SplitterEventArgs) Handles Sc_man.SplitterMoved
    End Sub


    ' Buscar orden: abre el buscador de pedidos y carga el pedido elegido
    ' (solo lo carga, no lo cobra).
    Private Sub btnSearch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSearch.Click
        Try
            Using dlg As New frmBuscarOrden(Conexion.Lblterminal.ToString)
                ' Cancelling or choosing nothing leaves the current order untouched.
                If dlg.ShowDialog(Me) = DialogResult.OK AndAlso dlg.OrdenElegida.Trim.Length > 0 Then
                    BDTools.cargadetallepedido(dlg.OrdenElegida)
                End If
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("DocumentoEmis.btnSearch_Click", ex, Nothing)
            MessageBox.Show(Me, "No se pudo abrir el buscador:" & vbCrLf & vbCrLf & ex.Message, _
                "Buscar orden", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
