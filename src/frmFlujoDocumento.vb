' A docking window that shows the event history of a document chain (an order and the invoices,
' guides, credit notes and inventory moves that follow it) as a tree, with a details pane and a
' button that runs a missing inventory step. The constructor builds the controls and then calls
' Cargar, which gets the events from FlujoDocumentoRepository and nests each event under the node
' of the document it came from. Cargar also records the root order's series and number, which
' CompletarFlujo uses later. Selecting a node fills the details pane, adding one extra database
' row per event type. Double-clicking a node opens the matching document form.
Imports System.Data
Imports System.Linq
Imports WeifenLuo.WinFormsUI.Docking

Public Class frmFlujoDocumento
    Inherits DockContent

    ''' <summary>
    ''' Identify the document the window was opened for, and are reused on every reload. The type
    ''' decides whether Cargar queries by root order or by single document.
    ''' </summary>
    Private ReadOnly _tipDoc As String
    Private ReadOnly _serieDoc As Integer
    Private ReadOnly _numeroDoc As Integer
    Private ReadOnly _repo As New FlujoDocumentoRepository()
    ''' <summary>
    ''' Copied from the first event on each load that returns events, and read by CompletarFlujo.
    ''' Both start at zero, and CompletarFlujo does nothing while the number is zero.
    ''' </summary>
    Private _seriePedido As Integer
    Private _numeroPedido As Integer

    Private _tree As TreeView
    Private _txtDetalles As RichTextBox
    Private _lblTitulo As Label
    Private _tsTop As ToolStrip
    ''' <summary>
    ''' Kept as a field because Cargar recomputes its Enabled state after every load.
    ''' </summary>
    Private _btnCompletar As ToolStripButton

    Public Sub New(tipDoc As String, serie As Integer, numero As Integer)
        _tipDoc = tipDoc
        _serieDoc = serie
        _numeroDoc = numero
        ' With tipDoc "01", serie 5 and numero 123, the caption reads "🔗 Flujo: 01 005-000123". A
        ' series of zero or less drops the series part, giving "01 000123".
        Me.Text = $"🔗 Flujo: {tipDoc} {If(serie > 0, $"{serie:000}-", "")}{numero:000000}"
        Me.Size = New Size(900, 600)
        ' InicializarUI must run first, because Cargar writes into the tree, label and button it
        ' creates.
        InicializarUI()
        Cargar()
    End Sub

    Private Sub InicializarUI()
        _tsTop = New ToolStrip() With {
            .Dock = DockStyle.Top, .GripStyle = ToolStripGripStyle.Hidden,
            .RenderMode = ToolStripRenderMode.System, .AutoSize = False,
            .Height = 32, .ImageScalingSize = New Size(16, 16),
            .Padding = New Padding(4, 0, 4, 0)
        }
        Dim oRefrescar As New ToolStripButton("⟳ Refrescar") With {
            .DisplayStyle = ToolStripItemDisplayStyle.Text, .Size = New Size(90, 22),
            .ForeColor = Color.FromArgb(33, 150, 243),
            .ToolTipText = "Recargar el flujo desde la base"
        }
        ' Refresh reruns Cargar, which clears and rebuilds the whole tree.
        AddHandler oRefrescar.Click, Sub() Cargar()
        Dim oExpandir As New ToolStripButton("⊞ Expandir todo") With {
            .DisplayStyle = ToolStripItemDisplayStyle.Text, .Size = New Size(110, 22),
            .ToolTipText = "Desplegar todos los nodos del árbol"
        }
        AddHandler oExpandir.Click, Sub() _tree.ExpandAll()

        Dim sep = New ToolStripSeparator()

        ' Starts disabled, and only Cargar's alert rule turns it on.
        _btnCompletar = New ToolStripButton("⚙ Completar flujo") With {
            .DisplayStyle = ToolStripItemDisplayStyle.Text,
            .Size = New Size(140, 22),
            .ForeColor = Color.FromArgb(0, 121, 91),
            .Enabled = False,
            .ToolTipText = "Ejecutar el paso faltante de inventario (huérfanos del orquestador)"
        }
        AddHandler _btnCompletar.Click, AddressOf Me.CompletarFlujo

        _tsTop.Items.AddRange(New ToolStripItem() {oRefrescar, oExpandir, sep, _btnCompletar})
        _lblTitulo = New Label() With {
            .Dock = DockStyle.Top, .Height = 36,
            .Font = New Font("Segoe UI", 11, FontStyle.Bold),
            .Padding = New Padding(12, 8, 8, 4),
            .BackColor = Color.FromArgb(245, 247, 250),
            .ForeColor = Color.FromArgb(30, 41, 59),
            .Text = "Cargando flujo..."
        }
        Dim oSplit As New SplitContainer() With {
            .Dock = DockStyle.Fill, .Orientation = Orientation.Vertical, .SplitterDistance = 480
        }
        _tree = New TreeView() With {
            .Dock = DockStyle.Fill, .Font = New Font("Segoe UI", 10),
            .ShowLines = True, .ShowPlusMinus = True, .ShowRootLines = True,
            .HideSelection = False, .FullRowSelect = True, .ItemHeight = 22
        }
        AddHandler _tree.AfterSelect, AddressOf Me.Tree_AfterSelect
        AddHandler _tree.NodeMouseDoubleClick, AddressOf Me.Tree_NodeDoubleClick

        _txtDetalles = New RichTextBox() With {
            .Dock = DockStyle.Fill, .ReadOnly = True,
            .BackColor = Color.White, .Font = New Font("Segoe UI", 9.5F),
            .BorderStyle = BorderStyle.None
        }

        oSplit.Panel1.Controls.Add(_tree)
        oSplit.Panel2.Controls.Add(_txtDetalles)

        ' The Fill split container is added first and the toolbar last. Docking then places the
        ' toolbar at the very top, puts the title label under it, and lets the split take only the
        ' space that remains.
        Me.Controls.Add(oSplit)
        Me.Controls.Add(_lblTitulo)
        Me.Controls.Add(_tsTop)
    End Sub

    Private Sub Cargar()
        Try
            ' Clearing first lets Refresh and the post-completion reload rebuild the tree from
            ' scratch.
            _tree.Nodes.Clear()
            _txtDetalles.Clear()

            Dim oEventos As List(Of FlujoDocumentoRepository.EventoFlujo)
            ' Only OC and PD are treated as roots. Any other type is looked up as a single
            ' document in the chain.
            If EsTipoRaiz(_tipDoc) Then
                oEventos = _repo.ObtenerPorRaiz(_tipDoc, _serieDoc, _numeroDoc)
            Else
                oEventos = _repo.ObtenerPorDocumento(_tipDoc, _serieDoc, _numeroDoc)
            End If

            ' The placeholder node has no Tag, so selecting or double-clicking it does nothing.
            If oEventos.Count = 0 Then
                _lblTitulo.Text = "Sin eventos registrados para este documento"
                _tree.Nodes.Add(New TreeNode("(no hay flujo registrado todavía)"))
                Return
            End If

            ' The first event supplies the root order's type, series and number for the title, the
            ' root node and CompletarFlujo.
            Dim oRaiz = oEventos.First()
            _seriePedido = oRaiz.SeriePedido
            _numeroPedido = oRaiz.NumeroPedido
            _lblTitulo.Text = $"Flujo de {oRaiz.TDPedido} #{oRaiz.NumeroPedido} — {oEventos.Count} eventos"

            ' A Nothing Tag marks the root node, so selecting it clears the details and
            ' double-clicking it opens nothing.
            Dim nRaiz As New TreeNode($"📄 {oRaiz.TDPedido} {oRaiz.NumeroPedido:000000}") With
            {.Tag = Nothing, .NodeFont = New Font("Segoe UI", 11, FontStyle.Bold)}
            _tree.Nodes.Add(nRaiz)

            ' Maps a document key to the first tree node created for that document, so later
            ' events can nest under it. The comparison ignores case.
            Dim porClave As New Dictionary(Of String, TreeNode)(StringComparer.OrdinalIgnoreCase)

            For Each ev In oEventos
                Dim prefijo As String = IconoEvento(ev.Evento)
                Dim texto As String =
                $"{prefijo} {ev.Fecha:dd/MM HH:mm}  {ev.Evento} {ev.EventoDescripcion}"
                ' The arrow label is added only when the event's document type or number differs
                ' from the root order. The series is not compared.
                If ev.TipDoc <> oRaiz.TDPedido OrElse ev.NumeroDoc <> oRaiz.NumeroPedido Then
                    texto &= $"  →  {ev.DocActualLabel}"
                End If

                Dim nEvento As New TreeNode(texto)
                nEvento.Tag = ev
                ' If ev.Color cannot be parsed as an HTML color, the node keeps its default color
                ' and loading continues.
                Try
                    nEvento.ForeColor = ColorTranslator.FromHtml(ev.Color)
                Catch
                End Try

                ' Choosing the parent works like this. An F event for 01|1|50 with previous
                ' document PD|1|10 looks up "PD|1|10". If an earlier event already registered that
                ' key, the node goes under it. Otherwise, or when the previous and current keys
                ' match, it stays under the root. A predecessor therefore has to appear earlier in
                ' the list.
                Dim nPadre As TreeNode = nRaiz
                If Not String.IsNullOrEmpty(ev.TDAnterior) Then
                    Dim claveAnt As String = ClaveDoc(ev.TDAnterior, ev.SerieAnterior, ev.NumeroAnterior)
                    Dim claveAct As String = ClaveDoc(ev.TipDoc, ev.SerieDoc, ev.NumeroDoc)
                    If Not String.Equals(claveAnt, claveAct, StringComparison.OrdinalIgnoreCase) Then
                        Dim nAnt As TreeNode = Nothing
                        If porClave.TryGetValue(claveAnt, nAnt) Then nPadre = nAnt
                    End If
                End If

                nPadre.Nodes.Add(nEvento)

                ' Only the first node of each document is registered. Later events of the same
                ' document still nest under it, but never replace it as a parent.
                Dim k = ClaveDoc(ev.TipDoc, ev.SerieDoc, ev.NumeroDoc)
                If Not porClave.ContainsKey(k) Then
                    porClave(k) = nEvento
                End If
            Next

            ' Selecting the first child raises AfterSelect, so the details pane opens already
            ' filled.
            _tree.ExpandAll()
            If nRaiz.Nodes.Count > 0 Then
                _tree.SelectedNode = nRaiz.Nodes(0)
            End If

            ' The button is enabled only when all three hold: there is an F or G event, there is
            ' no S event, and the root type is PD. For example, P and F under a PD root enable it.
            ' Adding an S event disables it, and an OC root disables it.
            If _btnCompletar IsNot Nothing Then
                Dim tieneAlerta = oEventos.Any(
                Function(x)
                    Return {"F", "G"}.Contains(If(x.Evento, "").ToUpperInvariant())
                End Function)
                Dim tieneSalida = oEventos.Any(Function(x) String.Equals(x.Evento, "S", StringComparison.OrdinalIgnoreCase))
                _btnCompletar.Enabled =
                tieneAlerta AndAlso
                Not tieneSalida AndAlso
                String.Equals(oRaiz.TDPedido, "PD", StringComparison.OrdinalIgnoreCase)
            End If

        Catch ex As Exception
            ' The error is logged with the document key and shown in the title. Nodes added before
            ' the failure stay in the tree.
            EventLogHelper.LogError("frmFlujoDocumento.Cargar", ex,
                                    $"{_tipDoc}-{_serieDoc}-{_numeroDoc}")
            _lblTitulo.Text = $"Error al cargar flujo: {ex.Message}"
        End Try
    End Sub

    Private Sub Tree_AfterSelect(sender As Object, e As TreeViewEventArgs)
        ' Root and placeholder nodes have no event attached, so they just empty the pane.
        If e.Node Is Nothing OrElse e.Node.Tag Is Nothing Then
            _txtDetalles.Clear() : Return
        End If
        Dim ev = CType(e.Node.Tag, FlujoDocumentoRepository.EventoFlujo)
        _txtDetalles.Clear()

        ' SelectionFont is set before each AppendText, so the appended text takes that font.
        _txtDetalles.SelectionFont = New Font("Segoe UI", 11, FontStyle.Bold)
        _txtDetalles.AppendText($"{ev.EventoDescripcion}{Environment.NewLine}")

        _txtDetalles.SelectionFont = New Font("Segoe UI", 9, FontStyle.Italic)
        _txtDetalles.AppendText(
        $"({ev.Evento})  {ev.Fecha:dd/MM/yyyy HH:mm}{Environment.NewLine}{Environment.NewLine}")

        _txtDetalles.SelectionFont = New Font("Segoe UI", 9.5F)
        _txtDetalles.AppendText($"Documento:     {ev.DocActualLabel}{Environment.NewLine}")
        _txtDetalles.AppendText(
        $"Tipo:          {ev.TipDocDescripcion}  ({ev.TipDocCategoria}){Environment.NewLine}")
        ' "Proviene de" is written only for events that carry a previous document.
        If Not String.IsNullOrEmpty(ev.TDAnterior) Then
            _txtDetalles.AppendText($"Proviene de:   {ev.DocAnteriorLabel}{Environment.NewLine}")
        End If
        _txtDetalles.AppendText(
        $"Pedido raíz:   {ev.TDPedido} {ev.NumeroPedido:000000}{Environment.NewLine}")

        ' The database block goes between the fixed fields and the closing hint line.
        AppendDetalleExtra(ev)

        _txtDetalles.SelectionFont = New Font("Segoe UI", 8.5F, FontStyle.Italic)
        _txtDetalles.SelectionColor = Color.Gray
        _txtDetalles.AppendText($"{Environment.NewLine}— Doble click para abrir el documento —")
        ' Restores black so later appends are not gray.
        _txtDetalles.SelectionColor = Color.Black
    End Sub

    Private Sub AppendDetalleExtra(ev As FlujoDocumentoRepository.EventoFlujo)
        Try
            Dim sql As String = Nothing
            Dim tipoBloque As String = Nothing

            ' The event code chooses the query and the label set. Codes without a case, such as O,
            ' R, V, K, Y or A, leave sql as Nothing and return early.
            Select Case If(ev.Evento, "").ToUpperInvariant()
                ' Order events look up the order by SeriePedido and NumeroPedido, not by the
                ' event's own document.
                Case "P", "B"
                    tipoBloque = "pedido"
                    sql = $"SELECT c.nombre, IFNULL(v.Nombres,'') AS vendedor, " &
                        $"       p.SubTotal, p.Impuestos, p.Venta AS total, " &
                        $"       (SELECT COUNT(*) FROM tbl_pedidod d WHERE d.id_terminal=p.id_terminal AND d.id_venta=p.id_venta) AS items, " &
                        $"       p.Comentarios " &
                        $"  FROM tbl_pedidoh p " &
                        $"  LEFT JOIN tbl_clientes c ON c.ruc=p.id_cliente " &
                        $"  LEFT JOIN tbl_vendedores v ON v.id=p.id_vendedor " &
                        $" WHERE p.id_terminal={ev.SeriePedido} AND p.id_venta={ev.NumeroPedido}"
                ' Abonado sums the payments against the invoice, and saldo is the total minus that
                ' sum. For example, Venta 118.00 with payments of 50.00 gives a saldo of 68.00.
                Case "F"
                    tipoBloque = "venta"
                    sql = $"SELECT c.nombre, IFNULL(cp.Descripcion,'') AS condpago, " &
                        $"       v.SubTotal, v.Impuestos, v.Venta AS total, " &
                        $"       (SELECT IFNULL(SUM(Monto),0) FROM tbl_pagos p WHERE p.id_terminal=v.id_terminal AND p.Id_venta=v.id_venta AND p.TipDoc=v.tipdoc) AS abonado, " &
                        $"       v.Venta - (SELECT IFNULL(SUM(Monto),0) FROM tbl_pagos p WHERE p.id_terminal=v.id_terminal AND p.Id_venta=v.id_venta AND p.TipDoc=v.tipdoc) AS saldo, " &
                        $"       (SELECT COUNT(*) FROM tbl_ventad d WHERE d.id_terminal=v.id_terminal AND d.id_venta=v.id_venta AND d.tipdoc=v.tipdoc) AS items " &
                        $"  FROM tbl_ventah v " &
                        $"  LEFT JOIN tbl_clientes c ON c.ruc=v.id_cliente " &
                        $"  LEFT JOIN tbl_condpago cp ON cp.id=v.id_condpago " &
                        $" WHERE v.id_terminal={ev.SerieDoc} AND v.id_venta={ev.NumeroDoc} AND v.tipdoc='{If(ev.TipDoc, "").Replace("'", "''")}'"
                Case "G"
                    tipoBloque = "guia"
                    sql = $"SELECT c.nombre, IFNULL(t.Nombres,'') AS transportista, IFNULL(m.Placa,'') AS placa, " &
                        $"       g.Tramo2 AS destino, " &
                        $"       (SELECT COUNT(*) FROM tbl_guiasd d WHERE d.id_terminal=g.id_terminal AND d.id_venta=g.id_venta) AS items " &
                        $"  FROM tbl_guiash g " &
                        $"  LEFT JOIN tbl_clientes c ON c.ruc=g.id_cliente " &
                        $"  LEFT JOIN tbl_transportistas t ON t.id=g.id_chofer " &
                        $"  LEFT JOIN tbl_movilidades m ON m.id=g.id_camion " &
                        $" WHERE g.id_terminal={ev.SerieDoc} AND g.id_venta={ev.NumeroDoc}"
                Case "S", "I"
                    tipoBloque = "inventario"
                    sql = $"SELECT a.Descripcion AS almacen, h.Usuario, h.Comentarios, " &
                        $"       (SELECT COUNT(*) FROM tbl_inventad d WHERE d.id_almacen=h.id_almacen AND d.ClaseMov=h.ClaseMov AND d.Voucher=h.Voucher) AS items " &
                        $"  FROM tbl_inventah h " &
                        $"  LEFT JOIN tbl_almacenes a ON a.id=h.id_almacen " &
                        $" WHERE h.id_almacen={ev.SerieDoc} AND h.Voucher={ev.NumeroDoc} AND h.ClaseMov={If(If(ev.Evento, "").ToUpperInvariant() = "S", "'Salida'", "'Ingreso'")}"
                ' Credit and debit notes are read from the same sales header as invoices, with
                ' Comentarios shown as the reason.
                Case "C", "D"
                    tipoBloque = "credito"
                    sql = $"SELECT v.Comentarios AS motivo, c.nombre, v.Venta AS total " &
                        $"  FROM tbl_ventah v " &
                        $"  LEFT JOIN tbl_clientes c ON c.ruc=v.id_cliente " &
                        $" WHERE v.id_terminal={ev.SerieDoc} AND v.id_venta={ev.NumeroDoc} AND v.tipdoc='{If(ev.TipDoc, "").Replace("'", "''")}'"
            End Select

            If String.IsNullOrEmpty(sql) Then Return

            Dim ds = BDTools.CargaDS(sql)

            ' Each array pairs a result column with its label, and the pairs are printed in array
            ' order.
            Select Case tipoBloque
                Case "pedido"
                    AppendBloque(ds, {
                {"nombre", "Cliente:"},
                {"vendedor", "Vendedor:"},
                {"total", "Total:"},
                {"items", "Ítems:"},
                {"Comentarios", "Coment.:"}
            })
                Case "venta"
                    AppendBloque(ds, {
                {"nombre", "Cliente:"},
                {"condpago", "Cond. pago:"},
                {"SubTotal", "Subtotal:"},
                {"Impuestos", "IGV:"},
                {"total", "Total:"},
                {"abonado", "Abonado:"},
                {"saldo", "Saldo:"},
                {"items", "Ítems:"}
            })
                Case "guia"
                    AppendBloque(ds, {
                {"nombre", "Cliente:"},
                {"destino", "Destino:"},
                {"transportista", "Chofer:"},
                {"placa", "Placa:"},
                {"items", "Ítems:"}
            })
                Case "inventario"
                    AppendBloque(ds, {
                {"almacen", "Almacén:"},
                {"items", "Ítems:"},
                {"Usuario", "Usuario:"},
                {"Comentarios", "Coment.:"}
            })
                Case "credito"
                    AppendBloque(ds, {
                {"nombre", "Cliente:"},
                {"total", "Total:"},
                {"motivo", "Motivo:"}
            })
            End Select

        Catch ex As Exception
            ' On failure the error is logged with the event code, and the text already written
            ' stays in the pane.
            EventLogHelper.LogError("frmFlujoDocumento.AppendDetalleExtra", ex, ev.Evento)
        End Try
    End Sub

    Private Sub AppendBloque(ds As DataSet, campos As String(,))
        ' When no row is found, nothing is appended, not even the heading.
        If ds Is Nothing OrElse ds.Tables.Count = 0 OrElse ds.Tables(0).Rows.Count = 0 Then Return
        ' Only the first row of the first table is shown.
        Dim r = ds.Tables(0).Rows(0)

        _txtDetalles.AppendText(Environment.NewLine)
        _txtDetalles.SelectionFont = New Font("Segoe UI", 9.5F, FontStyle.Bold)
        _txtDetalles.AppendText($"— Detalles del documento —{Environment.NewLine}")
        _txtDetalles.SelectionFont = New Font("Segoe UI", 9.5F)

        ' campos is an n×2 array: column 0 holds the field name and column 1 the label.
        For i As Integer = 0 To campos.GetLength(0) - 1
            Dim col As String = campos(i, 0)
            Dim lbl As String = campos(i, 1)
            ' Columns that are missing, null or empty strings are skipped, so the block lists only
            ' the fields that have values.
            If ds.Tables(0).Columns.Contains(col) AndAlso Not IsDBNull(r(col)) Then
                Dim val = r(col).ToString()
                If val.Length > 0 Then
                    Dim txt = val
                    ' Only total, SubTotal and Impuestos are reformatted, so abonado and saldo
                    ' print as returned. A value of 1234.5 becomes 1,234.50 in the current
                    ' culture's separators.
                    If {"total", "SubTotal", "Impuestos"}.Contains(col) Then
                        Dim dec As Decimal
                        If Decimal.TryParse(val, dec) Then txt = dec.ToString("##,##0.00")
                    End If
                    ' Padding labels to 13 characters aligns the values. "Cliente:" gets five
                    ' trailing spaces.
                    _txtDetalles.AppendText($"{lbl.PadRight(13)}{txt}{Environment.NewLine}")
                End If
            End If
        Next
    End Sub

    Private Sub Tree_NodeDoubleClick(sender As Object, e As TreeNodeMouseClickEventArgs)
        ' Root and placeholder nodes cannot be opened.
        If e.Node Is Nothing OrElse e.Node.Tag Is Nothing Then Return
        AbrirDocumento(DirectCast(e.Node.Tag, FlujoDocumentoRepository.EventoFlujo))
    End Sub

    Private Sub AbrirDocumento(ev As FlujoDocumentoRepository.EventoFlujo)
        Try
            Dim tipDoc As String = If(ev.TipDoc, "").ToUpperInvariant()
            ' P and B events always open the order form, whatever TipDoc says.
            If {"P", "B"}.Contains(If(ev.Evento, "").ToUpperInvariant()) Then tipDoc = "PD"

            Select Case tipDoc
                Case "PD"
                    ' Orders, guides and inventory reuse the single My.Forms instance of each
                    ' form. Sales documents create a new Venta each time, so several can be open
                    ' at once.
                    My.Forms.Pedido.CargaDocumento(ev.SeriePedido, ev.NumeroPedido)
                    My.Forms.Pedido.Show(Me.DockPanel, DockState.Document)
                Case "09"
                    My.Forms.Guiadoc.CargaDocumento(ev.SerieDoc, ev.NumeroDoc)
                    My.Forms.Guiadoc.Show(Me.DockPanel, DockState.Document)
                Case "01", "03", "07", "08"
                    Dim f As New Venta()
                    f.CargaDocumento(ev.SerieDoc, ev.NumeroDoc, ev.TipDoc)
                    f.Show(Me.DockPanel, DockState.Document)
                Case "SA"
                    ' The series is passed as the warehouse, together with the movement class.
                    My.Forms.Inventario.CargaDocumento(ev.SerieDoc, "Salida", ev.NumeroDoc)
                    My.Forms.Inventario.Show(Me.DockPanel, DockState.Document)
                Case "EN", "IN"
                    My.Forms.Inventario.CargaDocumento(ev.SerieDoc, "Ingreso", ev.NumeroDoc)
                    My.Forms.Inventario.Show(Me.DockPanel, DockState.Document)
                ' Any other type only shows a message.
                Case Else
                    MessageBox.Show(Me,
                                $"No hay visor configurado para el tipo de documento '{ev.TipDoc}'.",
                                "Flujo", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Select
        Catch ex As Exception
            EventLogHelper.LogError("frmFlujoDocumento.AbrirDocumento", ex,
                                $"{ev.TipDoc}-{ev.SerieDoc}-{ev.NumeroDoc}")
            MessageBox.Show(Me, $"Error al abrir el documento: {ex.Message}",
                        "Flujo", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Maps a one-letter event code to a tree icon. Upper-casing makes lower-case codes match, and
    ''' unknown codes get a bullet.
    ''' </summary>
    Private Function IconoEvento(ev As String) As String
        Select Case ev.ToUpperInvariant()
            Case "B" : Return "📝"
            Case "P" : Return "🛒"
            Case "O" : Return "📋"
            Case "R" : Return "🔒"
            Case "V" : Return "✅"
            Case "F" : Return "💵"
            Case "G" : Return "🚚"
            Case "C" : Return "🔄"
            Case "K" : Return "📦"
            Case "I" : Return "⬆"
            Case "S" : Return "⬇"
            Case "Y" : Return "💰"
            Case "D" : Return "➕"
            Case "A" : Return "❌"
            Case Else : Return "•"
        End Select
    End Function

    ''' <summary>
    ''' Decides whether Cargar loads the whole chain from a root order or starts from a single
    ''' document.
    ''' </summary>
    Private Function EsTipoRaiz(tipo As String) As Boolean
        Return {"OC", "PD"}.Contains(tipo.ToUpperInvariant())
    End Function

    ''' <summary>
    ''' ClaveDoc("pd", 1, 10) gives "PD|1|10", and a Nothing type gives "|1|10". Cargar uses this
    ''' key for parent lookup.
    ''' </summary>
    Private Shared Function ClaveDoc(tipDoc As String, serie As Integer, numero As Integer) As String
        Return $"{If(tipDoc, "").ToUpperInvariant()}|{serie}|{numero}"
    End Function

    Private Sub CompletarFlujo(sender As Object, e As EventArgs)
        ' The root order's series and number from the last load are used as the order's terminal
        ' and number in every query below.
        Dim serie As Integer = _seriePedido
        Dim numero As Integer = _numeroPedido
        ' Nothing has been loaded yet, so there is no order to complete.
        If numero = 0 Then Return

        Try
            ' Takes the most recent F or G event of the order as the document whose stock exit is
            ' checked.
            Dim sqlAlerta As String =
            "SELECT TipDoc, SerieDoc, NumeroDoc, Evento " &
            "FROM tbl_flujodocumentos " &
            $" WHERE SeriePedido = {serie} AND NumeroPedido = {numero} " &
            "   AND Evento IN ('F','G') ORDER BY Fecha DESC LIMIT 1"
            Dim dsAlerta As DataSet = BDTools.CargaDS(sqlAlerta)
            If dsAlerta Is Nothing OrElse dsAlerta.Tables.Count = 0 OrElse
           dsAlerta.Tables(0).Rows.Count = 0 Then
                MessageBox.Show(Me, "No encuentro evento 'F' ni 'G' para este pedido.",
                            "Completar flujo", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            Dim rowAlerta = dsAlerta.Tables(0).Rows(0)
            Dim tipDoc As String = rowAlerta("TipDoc").ToString().Trim()
            Dim serDoc As Integer = Convert.ToInt32(rowAlerta("SerieDoc"))
            Dim numDoc As Integer = Convert.ToInt32(rowAlerta("NumeroDoc"))
            Dim evento As String = rowAlerta("Evento").ToString().Trim().ToUpperInvariant()

            ' A G event with series 1 and number 45 gives "09 001-000045". An F event with type
            ' "01", series 2 and number 300 gives "01 002-000300". This string is matched against
            ' Referencia1.
            Dim ref1 As String =
            $"{If(evento = "G", "09", tipDoc)} {serDoc.ToString().PadLeft(3, "0"c)}-{numDoc.ToString().PadLeft(6, "0"c)}"

            Dim checkSalida As String =
            "SELECT COUNT(*) FROM tbl_inventah  " &
            "WHERE ClaseMov = 'Salida' " &
            $"   AND Referencia1 = '{ref1.Replace("'", "''")}'"
            Dim existeSalida As Integer = 0
            ' If BuscarDato returns Nothing or a non-numeric value, existeSalida stays 0, which
            ' leads to the procedure branch.
            Integer.TryParse(If(Conexion.BuscarDato(checkSalida, 0), "0"), existeSalida)

            ' Missing header values default to warehouse 0, payment condition 0 and currency 1.
            ' These values feed the procedure call.
            Dim sqlPed As String =
            "SELECT IFNULL(id_almacen,0)  AS alm, " &
            "       IFNULL(id_condpago,0) AS cpa, " &
            "       IFNULL(id_moneda,1)   AS mon " &
            "  FROM tbl_pedidoh " &
            $" WHERE id_terminal = {serie} AND id_venta = {numero} LIMIT 1"
            Dim dsPed As DataSet = BDTools.CargaDS(sqlPed)
            If dsPed Is Nothing OrElse dsPed.Tables.Count = 0 OrElse
           dsPed.Tables(0).Rows.Count = 0 Then
                MessageBox.Show(Me, "No encuentro la cabecera del pedido.",
                            "Completar flujo", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
            Dim almacen = Convert.ToInt32(dsPed.Tables(0).Rows(0)("alm"))
            Dim condPago = Convert.ToInt32(dsPed.Tables(0).Rows(0)("cpa"))
            Dim moneda = Convert.ToInt32(dsPed.Tables(0).Rows(0)("mon"))

            ' Tells the procedure whether the exit comes from a guide or from a sale.
            Dim origen As String = If(evento = "G", "GUIA", "VENTA")

            ' The confirmation text describes which of the two branches will run.
            Dim mensaje As String = If(existeSalida > 0,
            "Ya existe movimiento de salida para este comprobante." & vbCrLf &
            "Solo limpiaré el compromiso y marcaré el pedido como 'Finalizado'.",
            $"Falta el movimiento de inventario. Ejecutaré sp_inventario_salida_pedido ({origen}) " &
            "para descargar el stock y liberar el compromiso.")

            ' Any answer other than Yes cancels before anything is written.
            If MessageBox.Show(Me,
            $"Pedido {serie}-{numero}  →  {ref1}" & vbCrLf & vbCrLf &
            mensaje & vbCrLf & vbCrLf &
            "¿Continuar?",
            "Completar flujo", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> System.Windows.Forms.DialogResult.Yes Then
                Return
            End If

            ' When a stock exit already exists, two separate statements run: one removes the
            ' order's PD stock commitments, and one marks the order Finalizado with Estado 5.
            ' Otherwise the stored procedure is called with the order, the header values, the
            ' origin and the alert document.
            If existeSalida > 0 Then
                BDTools.UpdateRegistrosS(
                "DELETE FROM tbl_compromisostock " &
                $" WHERE id_terminal = {serie} " &
                $"   AND id_correlativo = {numero} " &
                "   AND tipdoc = 'PD'")
                BDTools.UpdateRegistrosS(
                "UPDATE tbl_pedidoh    SET Compromisos = 'Finalizado', Estado = 5 " &
                $" WHERE id_terminal = {serie} AND id_venta = {numero}")
            Else
                BDTools.UpdateRegistrosS(
                $"CALL sp_inventario_salida_pedido({serie}, {numero}, {almacen}, {condPago}, {moneda}, " &
                $"     '{origen}', {serDoc}, {numDoc}, '{tipDoc.Replace("'", "''")}');")
            End If

            MessageBox.Show(Me, $"✅ Pedido {serie}-{numero} completado.",
                        "Completar flujo", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Reloading refreshes the tree and recomputes the button's state from the new events.
            Cargar()

        Catch ex As Exception
            ' The error is logged with the order key and shown to the user, and the tree is not
            ' reloaded.
            EventLogHelper.LogError("frmFlujoDocumento.CompletarFlujo", ex,
                                $"{serie}-{numero}")
            MessageBox.Show(Me, "Error al completar: " & ex.Message,
                        "Completar flujo", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
