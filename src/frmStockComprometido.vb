' Shows every line of tbl_compromisostock with tipdoc 'PD', joined to its order header. It lets
' the user remove all commitments of one order when that order has no document-flow events other
' than 'P'. Cargar rebuilds the list on refresh, on each filter keystroke and when the toggle
' changes, and it stores serie, pedido and flow count in each row's Tag. ActualizarHabilitadoBoton
' reads that Tag to enable the release button. LiberarSeleccionado reads it again, rechecks the
' count in the database, deletes the commitment rows, marks the header 'Sin Reserva' and reloads.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Data

''' <summary>
''' Lista todos los pedidos a los que se les ha reservado stock y permite
''' liberar el compromiso con un click, siempre y cuando el pedido NO tenga
''' flujo de documentos iniciado.
''' </summary>
Public Class frmStockComprometido
    Inherits Form

    ''' <summary>
    ''' Holds one row per commitment line, so an order with several articles appears several times.
    ''' </summary>
    Private _lv As ListView
    Private _txtFiltro As ToolStripTextBox
    ''' <summary>
    ''' A ToolStripButton used as a checkbox. It starts checked, so the first load already hides
    ''' orders with flow.
    ''' </summary>
    Private _chkSoloLiberables As ToolStripButton
    Private _lblTotal As ToolStripStatusLabel
    ''' <summary>
    ''' Stays disabled until the selected row's Tag holds a flow count of zero.
    ''' </summary>
    Private _btnLiberar As ToolStripButton
    Private _ts As ToolStrip
    Private _statusBar As StatusStrip

    ''' <summary>
    ''' InicializarUI must run first because Cargar reads _txtFiltro, _chkSoloLiberables and _lv.
    ''' </summary>
    Public Sub New()
        InicializarUI()
        Cargar()
    End Sub

    Private Sub InicializarUI()
        Me.Text = "Pedidos con stock comprometido"
        Me.Size = New Size(1080, 600)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MinimizeBox = False
        Me.MaximizeBox = True
        Me.Font = New Font("Segoe UI", 9)

        ' ── Toolbar ────────────────────────────────────────────────────────────
        _ts = New ToolStrip() With {
            .Dock = DockStyle.Top,
            .GripStyle = ToolStripGripStyle.Hidden,
            .RenderMode = ToolStripRenderMode.System,
            .AutoSize = False,
            .Height = 32,
            .ImageScalingSize = New Size(16, 16),
            .Padding = New Padding(4, 0, 4, 0)
        }

        Dim btnRefrescar = New ToolStripButton("⟳ Refrescar") With {
            .DisplayStyle = ToolStripItemDisplayStyle.Text,
            .Size = New Size(90, 22),
            .ForeColor = Color.FromArgb(33, 150, 243),
            .ToolTipText = "Recargar la lista"
        }
        ' Refresh, filter and toggle all funnel into the same full reload.
        AddHandler btnRefrescar.Click, Sub() Cargar()

        _btnLiberar = New ToolStripButton("🔓 Liberar (sin flujo)") With {
            .DisplayStyle = ToolStripItemDisplayStyle.Text,
            .Size = New Size(160, 22),
            .ForeColor = Color.FromArgb(220, 53, 69),
            .Enabled = False,
            .ToolTipText = "Liberar compromiso de stock (solo si NO hay flujo iniciado)"
        }
        AddHandler _btnLiberar.Click, AddressOf LiberarSeleccionado

        Dim lblF = New ToolStripLabel("  Buscar: ") With {
            .Font = New Font("Segoe UI", 9, FontStyle.Bold)
        }

        _txtFiltro = New ToolStripTextBox() With {
            .AutoSize = False,
            .Size = New Size(280, 22),
            .ToolTipText = "Buscar por pedido, cliente o artículo"
        }
        ' Reloads on every keystroke, issuing one query per change of text.
        AddHandler _txtFiltro.TextChanged, Sub() Cargar()

        _chkSoloLiberables = New ToolStripButton("Solo liberables") With {
            .DisplayStyle = ToolStripItemDisplayStyle.Text,
            .CheckOnClick = True,
            .Checked = True,
            .Size = New Size(110, 22),
            .ToolTipText = "Mostrar solo pedidos sin flujo iniciado"
        }
        AddHandler _chkSoloLiberables.CheckedChanged, Sub() Cargar()

        _ts.Items.AddRange(New ToolStripItem() {
            btnRefrescar, New ToolStripSeparator(), _btnLiberar,
            New ToolStripSeparator(), lblF, _txtFiltro,
            New ToolStripSeparator(), _chkSoloLiberables
        })

        ' ── Lista ──────────────────────────────────────────────────────────────
        _lv = New ListView() With {
            .Dock = DockStyle.Fill,
            .View = View.Details,
            .FullRowSelect = True,
            .MultiSelect = False,
            .GridLines = True,
            .HideSelection = False,
            .Font = New Font("Segoe UI", 9.5F),
            .BorderStyle = BorderStyle.FixedSingle,
            .BackColor = Color.White
        }
        _lv.Columns.Add("Serie", 50)
        _lv.Columns.Add("Pedido", 70)
        _lv.Columns.Add("Fecha", 90)
        _lv.Columns.Add("Cliente", 220)
        _lv.Columns.Add("Artículo", 200)
        _lv.Columns.Add("Cantidad", 80)
        _lv.Columns.Add("Estado pedido", 110)
        _lv.Columns.Add("Compromisos", 100)
        _lv.Columns.Add("Flujo iniciado", 100)
        ' Any selection change recomputes whether release is allowed.
        AddHandler _lv.SelectedIndexChanged, Sub() ActualizarHabilitadoBoton()

        ' ── StatusBar ─────────────────────────────────────────────────────────
        _statusBar = New StatusStrip() With {
            .Dock = DockStyle.Bottom,
            .SizingGrip = False,
            .BackColor = Color.FromArgb(248, 250, 252)
        }
        _lblTotal = New ToolStripStatusLabel() With {
            .Text = "0 pedidos",
            .Font = New Font("Segoe UI", 9, FontStyle.Italic),
            .ForeColor = Color.FromArgb(71, 85, 105),
            .Spring = True,
            .TextAlign = ContentAlignment.MiddleLeft
        }
        _statusBar.Items.Add(_lblTotal)

        ' Docked controls are laid out in reverse of their order in Controls. Adding the Fill list
        ' first lets the toolbar and status strip take their edges, and the list fills the
        ' remainder.
        Me.Controls.Add(_lv)
        Me.Controls.Add(_ts)
        Me.Controls.Add(_statusBar)
    End Sub

    Private Sub Cargar()
        Try
            ' Trimmed and escaped before being placed inside LIKE literals. For example, O'Brien
            ' becomes O''Brien.
            Dim filtro As String = EscaparLiteral(_txtFiltro.Text.Trim())
            ' Read once so the loop below uses a single consistent value.
            Dim soloLib As Boolean = _chkSoloLiberables.Checked

            ' Traemos los pedidos con compromisos, unidos con pedidoh (datos del
            ' pedido) y subconsultas sobre tbl_flujodocumentos para saber si se inició
            ' algún flujo (Evento <> 'P').
            Dim q As String =
                "SELECT c.id_terminal, c.id_correlativo, p.FechaHora, p.Cliente, " &
                "       c.id_articulo, c.Cantidad, p.Estado, p.Compromisos, " &
                "       (SELECT COUNT(*) FROM tbl_flujodocumentos f " &
                "          WHERE f.SeriePedido = c.id_terminal " &
                "            AND f.NumeroPedido = c.id_correlativo " &
                "            AND f.Evento <> 'P') AS flujo_cnt, " &
                "       (SELECT GROUP_CONCAT(DISTINCT f2.Evento ORDER BY f2.Evento) " &
                "          FROM tbl_flujodocumentos f2 " &
                "         WHERE f2.SeriePedido = c.id_terminal " &
                "           AND f2.NumeroPedido = c.id_correlativo " &
                "           AND f2.Evento <> 'P') AS flujo_evt " &
                "  FROM tbl_compromisostock c " &
                "  LEFT JOIN tbl_pedidoh p ON p.id_terminal = c.id_terminal " &
                "                         AND p.id_venta    = c.id_correlativo " &
                " WHERE c.tipdoc = 'PD' "

            ' An empty filter adds no condition. Otherwise a substring match in pedido, cliente or
            ' artículo keeps the row. Rows without a header can then match only through pedido or
            ' artículo, because p.Cliente is null for them.
            If filtro.Length > 0 Then
                q &= $" AND (c.id_correlativo LIKE '%{filtro}%' " _
                  & $"      OR p.Cliente LIKE '%{filtro}%' " _
                  & $"      OR c.id_articulo LIKE '%{filtro}%') "
            End If

            ' Sorting by serie, pedido and item keeps the lines of one order together.
            q &= " ORDER BY c.id_terminal, c.id_correlativo, c.item"

            ' The LEFT JOIN keeps commitment lines whose header is missing, which is why header
            ' columns are checked with IsDBNull below. flujo_cnt counts non-'P' events per order,
            ' and flujo_evt joins their distinct codes in sorted order.
            Dim ds As DataSet = BDTools.CargaDS(q)

            ' EndUpdate sits in the inner Finally so the list repaints even if a row throws
            ' midway.
            _lv.BeginUpdate()
            Dim nPedidos As Integer = 0
            Try
            _lv.Items.Clear()

            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
                For Each dr As DataRow In ds.Tables(0).Rows
                    ' A null count is read as zero, which makes the row liberable.
                    Dim flujoCnt As Integer = If(IsDBNull(dr("flujo_cnt")), 0, Convert.ToInt32(dr("flujo_cnt")))

                    ' Si está activado "solo liberables" y hay flujo, lo omitimos
                    If soloLib AndAlso flujoCnt > 0 Then Continue For

                    Dim lvi As New ListViewItem(dr("id_terminal").ToString())
                    lvi.SubItems.Add(dr("id_correlativo").ToString())
                    lvi.SubItems.Add(If(IsDBNull(dr("FechaHora")), "",
                                        Format(CDate(dr("FechaHora")), "dd/MM/yyyy")))
                    lvi.SubItems.Add(If(IsDBNull(dr("Cliente")), "", dr("Cliente").ToString()))
                    lvi.SubItems.Add(If(IsDBNull(dr("id_articulo")), "", dr("id_articulo").ToString()))
                    ' Formats with grouping and up to three decimals, using current-culture
                    ' separators. For example, 1234.5 shows as 1,234.5 under en-US.
                    lvi.SubItems.Add(Format(Convert.ToDecimal(dr("Cantidad")), "##,##0.###"))
                    lvi.SubItems.Add(If(IsDBNull(dr("Estado")), "", dr("Estado").ToString()))
                    lvi.SubItems.Add(If(IsDBNull(dr("Compromisos")), "", dr("Compromisos").ToString()))

                    Dim flujoEvt As String = If(IsDBNull(dr("flujo_evt")), "", dr("flujo_evt").ToString())
                    ' With a count of 2, the cell shows the joined event codes followed by "(2)".
                    ' With zero it shows the no-flow mark.
                    Dim flujoTxt As String = If(flujoCnt > 0,
                                                $"🚫 {flujoEvt} ({flujoCnt})",
                                                "✅ No")
                    ' SubItems.Add returns the new subitem, which lets its colour be set directly.
                    Dim subFlujo As ListViewItem.ListViewSubItem = lvi.SubItems.Add(flujoTxt)
                    subFlujo.ForeColor = If(flujoCnt > 0,
                        Color.FromArgb(180, 30, 30),
                        Color.FromArgb(22, 163, 74))

                    ' The whole row is tinted when flow exists, matching the disabled release
                    ' button for it.
                    If flujoCnt > 0 Then
                        lvi.BackColor = Color.FromArgb(255, 245, 245)
                    End If

                    ' Tag: [0]=serie, [1]=pedido, [2]=cntFlujo (liberable sii ==0)
                    lvi.Tag = New Integer() {
                        Convert.ToInt32(dr("id_terminal")),
                        Convert.ToInt32(dr("id_correlativo")),
                        flujoCnt
                    }
                    ' Only rows that pass the liberable filter reach the list and the counter.
                    _lv.Items.Add(lvi)
                    ' Counts list rows, meaning commitment lines, not orders.
                    nPedidos += 1
                Next
            End If

            Finally
                _lv.EndUpdate()
            End Try
            ' Unique orders are counted by the serie-pedido text pair. For example, rows 1-100,
            ' 1-100 and 2-5 give 3 rows and 2 unique orders.
            _lblTotal.Text = $"{nPedidos} fila(s) de compromiso  —  Pedidos únicos: " &
                             _lv.Items.Cast(Of ListViewItem)().[Select](Function(i) i.SubItems(0).Text & "-" & i.SubItems(1).Text).Distinct().Count().ToString()

            ' Items.Clear dropped the selection, so the button is recalculated and ends disabled.
            ActualizarHabilitadoBoton()
        Catch ex As Exception
            ' Logged before the message so the error is kept even if the user just dismisses it.
            EventLogHelper.LogError("frmStockComprometido.Cargar", ex, Nothing)
            MessageBox.Show(Me, "Error al cargar: " & ex.Message, "Stock comprometido",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Doubles backslashes and then single quotes, e.g. a'b becomes a''b and a\b becomes a\\b.
    ''' </summary>
    Private Shared Function EscaparLiteral(valor As String) As String
        Return valor.Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Defaults to disabled. It enables only when one row is selected and its Tag has three entries
    ''' with a flow count of 0.
    ''' </summary>
    Private Sub ActualizarHabilitadoBoton()
        _btnLiberar.Enabled = False
        If _lv.SelectedItems.Count = 0 Then Return
        ' MultiSelect is off, so index 0 is the only possible selection.
        Dim tag = TryCast(_lv.SelectedItems(0).Tag, Integer())
        If tag Is Nothing OrElse tag.Length < 3 Then Return
        _btnLiberar.Enabled = (tag(2) = 0)
    End Sub

    Private Sub LiberarSeleccionado(sender As Object, e As EventArgs)
        If _lv.SelectedItems.Count = 0 Then Return
        Dim tag = TryCast(_lv.SelectedItems(0).Tag, Integer())
        ' Repeats the Tag check so a click on a row with flow, or with a malformed Tag, is refused
        ' with a warning.
        If tag Is Nothing OrElse tag.Length < 3 OrElse tag(2) > 0 Then
            MessageBox.Show(Me,
                "Este pedido tiene flujo de documentos iniciado. No se puede liberar.",
                "Stock comprometido", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' Both values come from the Tag as integers, so they go into the SQL unquoted.
        Dim serie As Integer = tag(0)
        Dim pedido As Integer = tag(1)

        ' Any answer other than Yes cancels without touching the database.
        If MessageBox.Show(Me,
            $"¿Liberar TODO el stock comprometido del pedido {serie}-{pedido}?" & vbCrLf & vbCrLf &
            "Esto borra las filas de tbl_compromisostock y actualiza el pedido a Compromisos='Sin Reserva'.",
            "Confirmar liberación",
            MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then
            Return
        End If

        Try
            ' Reverificar en BD por si el flujo se inició entre el listado y el click
            Dim cntFlujo As String = Conexion.BuscarDato(
                "SELECT COUNT(*) FROM tbl_flujodocumentos " &
                $"WHERE SeriePedido = {serie} AND NumeroPedido = {pedido} " &
                "  AND Evento <> 'P'", 0)
            ' If BuscarDato gives Nothing, "0" is used. Text that does not parse leaves nCnt at 0.
            Dim nCnt As Integer = 0
            Integer.TryParse(If(cntFlujo, "0"), nCnt)
            If nCnt > 0 Then
                MessageBox.Show(Me,
                    "El pedido ahora tiene flujo iniciado. No se puede liberar.",
                    "Stock comprometido", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' Reloads so the row now shows its flow and the button disables.
                Cargar()
                Return
            End If

            ' Removes every item line of this order with tipdoc 'PD', not only the selected row.
            BDTools.UpdateRegistrosS(
                "DELETE FROM tbl_compromisostock " &
                $"WHERE id_terminal = {serie} " &
                $"  AND id_correlativo = {pedido} " &
                "  AND tipdoc = 'PD'")
            ' The header is updated after the commitment rows are gone.
            BDTools.UpdateRegistrosS(
                "UPDATE tbl_pedidoh SET Compromisos = 'Sin Reserva' " &
                $"WHERE id_terminal = {serie} AND id_venta = {pedido}")

            MessageBox.Show(Me,
                $"Compromiso del pedido {serie}-{pedido} liberado.",
                "Stock comprometido", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Reloads so the released order disappears from the list.
            Cargar()
        Catch ex As Exception
            ' The serie-pedido pair is logged with the exception to identify the order.
            EventLogHelper.LogError("frmStockComprometido.LiberarSeleccionado", ex, $"{serie}-{pedido}")
            MessageBox.Show(Me, "Error al liberar: " & ex.Message, "Stock comprometido",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
