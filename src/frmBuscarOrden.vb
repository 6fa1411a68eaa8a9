''' <summary>
''' Modal picker that lists orders from the order header table for one terminal and returns the
''' chosen order's key in OrdenElegida with DialogResult OK. Typing in the search box restarts a 250
''' ms timer whose tick runs Buscar; changing the state combo and loading the form also run Buscar.
''' Buscar rebuilds the ListView from one query and stores in each row's Tag the key that Elegir
''' later copies out. Keyboard handlers on the box and the list send Down, Enter and Escape to focus
''' moves, Elegir or Close.
''' </summary>
Public Class frmBuscarOrden
    ' -----------------------------------------------------------------------
    '  Buscar orden: retomar una orden de esta caja. Solo buscador+lista;
    '  al elegir una orden se devuelve su llave en OrdenElegida.
    '
    '  Busca en la cabecera (tbl_pedidoh) de esta caja: búsqueda incremental
    '  por nombre del cliente, número de pedido, mesa o comprobante, con
    '  las órdenes abiertas marcadas por defecto.
    ' -----------------------------------------------------------------------

    ' La orden que se elige (formato "01 001-000123"); vacío si se cancela.
    Public Property OrdenElegida As String = ""

    ''' <summary>
    ''' Terminal number used in the WHERE clause; it is fixed for the life of the form.
    ''' </summary>
    Private ReadOnly _terminal As String

    Public Sub New(terminal As String)
        ' A blank or Nothing terminal becomes "0", so later code can call Trim and EsNumero on it
        ' without a null check.
        _terminal = If(String.IsNullOrWhiteSpace(terminal), "0", terminal.Trim())
        ArmarInterfaz()
    End Sub

    Private Sub ArmarInterfaz()
        Me.Text = "Buscar orden"
        Me.FormBorderStyle = FormBorderStyle.Sizable
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(880, 520)
        Me.MinimumSize = New Size(700, 400)
        Me.Font = New Font("Segoe UI", 9.0F)
        Me.KeyPreview = True

        ' --- Cabecera: buscador + filtro de estado ---
        Dim pnlCab As New Panel With {.Dock = DockStyle.Top, .Height = 68,
                                      .BackColor = Color.FromArgb(248, 249, 251)}
        pnlCab.Controls.Add(New Label With {.Text = "Buscar:", .Left = 16, .Top = 15,
                                            .AutoSize = True,
                                            .ForeColor = Color.FromArgb(55, 65, 81)})
        _txtBuscar = New TextBox With {.Left = 70, .Top = 12, .Width = 420,
                                       .Font = New Font("Segoe UI", 11.0F)}
        ' Each keystroke only restarts the timer; the query itself runs from the timer's tick.
        AddHandler _txtBuscar.TextChanged, AddressOf AlEscribir
        AddHandler _txtBuscar.KeyDown, AddressOf TeclaEnBusqueda
        pnlCab.Controls.Add(_txtBuscar)
        pnlCab.Controls.Add(New Label With {
            .Text = "Nombre del cliente, número de pedido, mesa o número de comprobante.",
            .Left = 72, .Top = 43, .AutoSize = True,
            .ForeColor = Color.FromArgb(110, 118, 129), .Font = New Font("Segoe UI", 8.25F)})

        pnlCab.Controls.Add(New Label With {.Text = "Mostrar:", .Left = 508, .Top = 15,
                                            .AutoSize = True,
                                            .ForeColor = Color.FromArgb(55, 65, 81)})
        _cboEstado = New ComboBox With {.Left = 566, .Top = 12, .Width = 160,
                                        .DropDownStyle = ComboBoxStyle.DropDownList}
        _cboEstado.Items.AddRange({"Órdenes abiertas", "Todas"})
        _cboEstado.SelectedIndex = 0
        ' Switching between open orders and all orders searches at once, with no debounce.
        AddHandler _cboEstado.SelectedIndexChanged, Sub() Buscar()
        pnlCab.Controls.Add(_cboEstado)
        Me.Controls.Add(pnlCab)

        ' --- Pie: resumen + botones ---
        Dim pnlPie As New Panel With {.Dock = DockStyle.Bottom, .Height = 46,
                                      .Width = Me.ClientSize.Width}
        _lblResumen = New Label With {.Left = 16, .Top = 15, .Width = 480, .AutoSize = False,
                                      .ForeColor = Color.FromArgb(90, 100, 112)}
        pnlPie.Controls.Add(_lblResumen)
        Dim btnElegir As New Button With {.Text = "Abrir orden", .Width = 110, .Height = 30,
                                          .Anchor = AnchorStyles.Top Or AnchorStyles.Right}
        ' With the initial 880 px width this puts the button at 654 to 764 and Cerrar at 774 to
        ' 864, leaving a 16 px right margin; the right anchor keeps those gaps when the form is
        ' resized.
        btnElegir.Left = Me.ClientSize.Width - 226 : btnElegir.Top = 8
        AddHandler btnElegir.Click, Sub() Elegir()
        pnlPie.Controls.Add(btnElegir)
        Dim btnCerrar As New Button With {.Text = "Cerrar", .Width = 90, .Height = 30,
                                          .DialogResult = DialogResult.Cancel,
                                          .Anchor = AnchorStyles.Top Or AnchorStyles.Right}
        btnCerrar.Left = Me.ClientSize.Width - 106 : btnCerrar.Top = 8
        pnlPie.Controls.Add(btnCerrar)
        ' Escape and Cerrar close with DialogResult Cancel and leave OrdenElegida empty.
        Me.CancelButton = btnCerrar
        Me.Controls.Add(pnlPie)

        ' --- Lista de órdenes ---
        _lista = New ListView With {.Dock = DockStyle.Fill, .View = View.Details,
                                    .FullRowSelect = True, .GridLines = False,
                                    .HideSelection = False, .MultiSelect = False,
                                    .Font = New Font("Segoe UI", 9.0F)}
        _lista.Columns.Add("Pedido", 80, HorizontalAlignment.Right)
        _lista.Columns.Add("Tipo", 60)
        _lista.Columns.Add("Mesa", 110)
        _lista.Columns.Add("Cliente", 230)
        _lista.Columns.Add("Fecha y hora", 130)
        _lista.Columns.Add("Ítems", 55, HorizontalAlignment.Right)
        _lista.Columns.Add("Total", 90, HorizontalAlignment.Right)
        _lista.Columns.Add("Estado", 110)
        AddHandler _lista.DoubleClick, Sub() Elegir()
        AddHandler _lista.KeyDown, AddressOf TeclaEnLista
        Me.Controls.Add(_lista)
        ' Docking is laid out in reverse z-order, so the Fill list must be in front to take only
        ' the space left between the top and bottom panels.
        _lista.BringToFront()

        ' Rebote de tecleo.
        _reloj = New Timer With {.Interval = 250}
    End Sub

    Private Sub frmBuscarOrden_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The first search runs with an empty box, so the list opens on the most recent orders
        ' that pass the state filter.
        Buscar()
        _txtBuscar.Focus()
    End Sub

    Private Sub AlEscribir(sender As Object, e As EventArgs)
        ' Stop and then Start resets the countdown, so the search runs 250 ms after the last
        ' keystroke rather than once per key.
        _reloj.Stop()
        _reloj.Start()
    End Sub

    Private Sub Reloj_Tick(sender As Object, e As EventArgs) Handles _reloj.Tick
        ' Stopping first makes each burst of typing produce a single search.
        _reloj.Stop()
        Buscar()
    End Sub

    Private Sub TeclaEnBusqueda(sender As Object, e As KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Down
                If _lista.Items.Count > 0 Then
                    _lista.Focus()
                    _lista.Items(0).Selected = True
                    _lista.Items(0).Focused = True
                End If
                ' SuppressKeyPress keeps the TextBox from also handling the arrow or Enter.
                e.Handled = True : e.SuppressKeyPress = True
            Case Keys.Enter
                ' Enter en el buscador abre la única coincidencia, sin tener
                ' que tocar la flecha hacia abajo de más.
                _reloj.Stop()
                ' The pending timer was stopped just before this, so a late tick cannot clear the
                ' list after a row has been chosen; the search runs now on the current text.
                Buscar()
                ' With exactly one match, Enter opens it directly; with several it only selects
                ' the first row, and with none nothing happens.
                If _lista.Items.Count = 1 Then
                    _lista.Items(0).Selected = True
                    Elegir()
                ElseIf _lista.Items.Count > 1 Then
                    _lista.Focus()
                    _lista.Items(0).Selected = True
                    _lista.Items(0).Focused = True
                End If
                e.Handled = True : e.SuppressKeyPress = True
            Case Keys.Escape
                Close()
        End Select
    End Sub

    Private Sub TeclaEnLista(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            ' The list has MultiSelect off, so Elegir works on the single selected row.
            Elegir()
            e.Handled = True
        ElseIf e.KeyCode = Keys.Escape Then
            Close()
        End If
    End Sub

    Private Sub Buscar()
        Try
            _lista.BeginUpdate()
            _lista.Items.Clear()

            Dim texto As String = _txtBuscar.Text.Trim()
            ' Backslashes and single quotes are doubled before the text is placed inside the
            ' quoted LIKE patterns.
            Dim t As String = texto.Replace("\", "\\").Replace("'", "''") ' escape
            ' "Órdenes abiertas": estados 0, 1, 2 y 7.
            ' "Todas" no filtra por estado.
            Dim filtroEstado = If(_cboEstado.SelectedIndex = 0,
                " AND h.Estado IN (0,1,2,7) ", " ")
            Dim filtroTexto As String = ""
            If texto.Length > 0 Then
                ' Text that parses as a Long is also compared for exact equality with the order
                ' number; otherwise -1 is inserted so the SQL stays well formed. For example,
                ' typing 12 matches order 12 exactly, orders 112 or 1203 through the CAST LIKE,
                ' and any client, table, comment or client id containing 12.
                filtroTexto = " AND (h.Cliente LIKE '%" & t & "%' " &
                              "  OR h.id_venta = " & If(EsNumero(texto), texto, "-1") & " " &
                              "  OR CAST(h.id_venta AS CHAR) LIKE '%" & t & "%' " &
                              "  OR IFNULL(ms.Descripcion,'') LIKE '%" & t & "%' " &
                              "  OR IFNULL(h.Comentarios,'') LIKE '%" & t & "%' " &
                              "  OR IFNULL(h.id_cliente,'') LIKE '%" & t & "%') "
            End If

            ' The LEFT JOINs keep orders that have no table, with mesa as an empty string. The
            ' subquery counts detail lines per order, and the rows come newest order number first,
            ' capped at 300.
            Dim ds = BDTools.CargaDS(
                "SELECT h.id_terminal, h.id_venta, h.TipDoc, h.Cliente, h.FechaHora, " &
                "       h.Total, h.Estado, IFNULL(h.Comentarios,'') comentarios, " &
                "       IFNULL(ms.Descripcion,'') mesa, " &
                "       (SELECT COUNT(*) FROM tbl_pedidod d " &
                "         WHERE d.id_terminal=h.id_terminal AND d.id_venta=h.id_venta) items " &
                "  FROM tbl_pedidoh h " &
                "  LEFT JOIN tbl_pedidomesa pm ON pm.id_terminal=h.id_terminal AND pm.id_venta=h.id_venta " &
                "  LEFT JOIN tbl_mesas ms ON ms.id = pm.id_mesa " &
                " WHERE h.id_terminal = " & If(EsNumero(_terminal), _terminal, "-1") & filtroEstado & filtroTexto &
                " ORDER BY h.id_venta DESC LIMIT 300")
            ' Exit Sub inside Try still runs the Finally block, so EndUpdate is called on this
            ' path too.
            If ds Is Nothing OrElse ds.Tables.Count = 0 Then
                Resumir(0, texto)
                Exit Sub
            End If

            For Each r As DataRow In ds.Tables(0).Rows
                ' Val returns 0 for text that is not numeric, so a strange Estado value becomes 0
                ' rather than throwing.
                Dim estado As Integer = CInt(Val(r("Estado").ToString()))
                Dim tdoc As String = r("TipDoc").ToString().Trim()

                ' The order number is the first column and also part of the Tag key. For example,
                ' TipDoc 01, terminal 1 and order 123 give 01 001-000123.
                Dim item As New ListViewItem(r("id_venta").ToString())
                item.SubItems.Add(NombreTipo(tdoc))
                item.SubItems.Add(r("mesa").ToString().Trim())
                item.SubItems.Add(r("Cliente").ToString().Trim())
                Dim fecha As String = ""
                If Not IsDBNull(r("FechaHora")) Then _
                    fecha = Convert.ToDateTime(r("FechaHora")).ToString("dd/MM/yyyy HH:mm")
                item.SubItems.Add(fecha)
                item.SubItems.Add(r("items").ToString())
                ' The total is turned into invariant text so Val reads the dot as the decimal
                ' point, then formatted with two decimals; 1234.5 shows as 1,234.50 with the
                ' current culture's separators.
                item.SubItems.Add(Format(Val(Convert.ToString(r("Total"), Globalization.CultureInfo.InvariantCulture)), "#,##0.00"))
                item.SubItems.Add(NombreEstado(estado))

                ' Tag = llave completa "TD PPP-NNNNNN"
                item.Tag = tdoc & " " & r("id_terminal").ToString().PadLeft(3, "0"c) &
                           "-" & r("id_venta").ToString().PadLeft(6, "0"c)

                ' States not listed here keep the default text colour.
                Select Case estado
                    Case Enu_EstadoPedido.Facturado, Enu_EstadoPedido.Cobrado
                        item.ForeColor = Color.FromArgb(120, 120, 120)  ' ya cobrada
                    Case Enu_EstadoPedido.ListoParaRecoger
                        item.ForeColor = Color.FromArgb(13, 110, 106)   ' lista para cobrar
                    Case Enu_EstadoPedido.Anulado
                        item.ForeColor = Color.FromArgb(192, 57, 43)    ' anulada
                End Select

                _lista.Items.Add(item)
            Next

            Resumir(_lista.Items.Count, texto)
        Catch ex As Exception
            EventLogHelper.LogError("frmBuscarOrden.Buscar", ex, _txtBuscar.Text)
            _lblResumen.Text = "No se pudo buscar: " & ex.Message
            _lblResumen.ForeColor = Color.FromArgb(192, 57, 43)
        Finally
            ' BeginUpdate and EndUpdate stay paired even when the query or a row throws.
            _lista.EndUpdate()
        End Try
    End Sub

    Private Sub Resumir(cuantas As Integer, texto As String)
        _lblResumen.ForeColor = Color.FromArgb(90, 100, 112)
        ' With no rows, the message depends on whether any text was typed.
        If cuantas = 0 Then
            _lblResumen.Text = If(texto.Length = 0,
                "No hay órdenes abiertas en esta caja.",
                $"Nada coincide con «{texto}».")
            _lblResumen.ForeColor = Color.FromArgb(180, 95, 6)
        ElseIf cuantas = 300 Then
            _lblResumen.Text = "300 órdenes (es el máximo que se muestra) · afine la búsqueda"
            _lblResumen.ForeColor = Color.FromArgb(180, 95, 6)
        Else
            _lblResumen.Text = $"{cuantas} orden(es) · Enter o doble clic para abrir"
        End If
    End Sub

    Private Shared Function EsNumero(s As String) As Boolean
        Dim n As Long
        ' Accepts only whole numbers within Long range; decimals, blanks and text return False.
        Return Long.TryParse(s, n)
    End Function

    Private Shared Function NombreTipo(tdoc As String) As String
        Select Case tdoc
            ' Both 01 and 19 show as Factura; unknown codes are shown as they are.
            Case "01", "19" : Return "Factura"
            Case "03"       : Return "Boleta"
            Case "PD"       : Return "Pedido"
            Case Else       : Return tdoc
        End Select
    End Function

    ' Nombres de los estados de tbl_pedidoh; los demás se muestran por número.
    Private Shared Function NombreEstado(e As Integer) As String
        Select Case e
            ' Three separate states share the label Abierta.
            Case Enu_EstadoPedido.Pendiente, Enu_EstadoPedido.Nuevo, Enu_EstadoPedido.Impreso : Return "Abierta"
            Case Enu_EstadoPedido.Guiado : Return "Guiada"
            Case Enu_EstadoPedido.Facturado : Return "Cobrada"
            Case Enu_EstadoPedido.Cobrado : Return "Cobrada s/comp."
            Case Enu_EstadoPedido.ListoParaRecoger : Return "Lista"
            Case Enu_EstadoPedido.Anulado : Return "Anulada"
            Case Else    : Return "Estado " & CStr(e)
        End Select
    End Function

    Private Sub Elegir()
        ' With no selection the form stays open and shows a hint instead of returning.
        If _lista.SelectedItems.Count = 0 Then
            _lblResumen.Text = "Elija una orden de la lista."
            _lblResumen.ForeColor = Color.FromArgb(180, 95, 6)
            Exit Sub
        End If
        OrdenElegida = _lista.SelectedItems(0).Tag.ToString()
        ' On a modal form, setting DialogResult already ends ShowDialog; the key is set first so
        ' the caller can read it.
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub frmBuscarOrden_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Stopping the timer keeps a pending tick from running a search after the form has closed.
        If _reloj IsNot Nothing Then _reloj.Stop()
    End Sub

End Class
