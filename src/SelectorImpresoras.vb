' A modal dialog lets the user pick an installed printer, showing whether each one is online, and
' can also assign that printer to document types of one series and terminal. Elegir builds the
' form through the private constructor, which lays out the controls, fills the printer list and,
' when assignment is allowed, fills the checklist. OnOk takes the selected printer and saves it
' for every checked document type through GuardarImpresoraDocumento. It then closes the form with
' OK. Elegir returns the chosen name only on OK and "" on any other close.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Collections.Generic

''' <summary>
''' Selector modal de impresora (instalada + en línea). Sin BD: pensado para preview/PDF
''' y para usar desde una máquina nueva. Cuando se ofrece asignación, aquí mismo se
''' eligen en un checklist los documentos de una serie + impresora (se guardan en BD).
''' Ver Module "ImpresoraHelper" para el uso desde la app.
''' </summary>
Partial Friend Class SelectorImpresoras

    ''' <summary>
    ''' Holds the plain printer name taken from the selected item's Tag, not its display text, and
    ''' stays "" unless OnOk completes.
    ''' </summary>
    Private _elegida As String = ""
    ''' <summary>
    ''' These fields are fixed at construction; _serie and _terminal are the key used both to load
    ''' the checklist and to save each checked document type.
    ''' </summary>
    Private ReadOnly _td As String
    Private ReadOnly _serie As Integer
    Private ReadOnly _terminal As String
    Private ReadOnly _permitirAsignar As Boolean

    ''' <summary>Muestra el selector y devuelve la impresora elegida ("" si cancela).</summary>
    ''' <param name="impresoraOffline">Impresora que motiva el diálogo (si ya fue descartada).</param>
    ''' <param name="titulo">Título del diálogo.</param>
    ''' <param name="td">TD del documento (para marcarlo en el checklist).</param>
    ''' <param name="serie">Serie del documento (necesaria para guardar).</param>
    ''' <param name="terminal">Terminal a la que aplican las asignaciones.</param>
    ''' <param name="permitirAsignar">True: ofrecer el checklist para guardar asignaciones en BD.</param>
    Public Shared Function Elegir(ByVal impresoraOffline As String, ByVal titulo As String,
                                  ByVal td As String, ByVal serie As Integer,
                                  ByVal terminal As String, ByVal permitirAsignar As Boolean) As String
        ' The Using block disposes the form after ShowDialog returns, so _elegida is read before
        ' disposal; Cancel, Esc or the close box give a result other than OK and fall through to
        ' "".
        Using sel As New SelectorImpresoras(impresoraOffline, titulo, td, serie, terminal, permitirAsignar)
            If sel.ShowDialog() = DialogResult.OK Then Return sel._elegida
        End Using
        Return ""
    End Function

    Private Sub New(ByVal impresoraOffline As String, ByVal titulo As String,
                    ByVal td As String, ByVal serie As Integer,
                    ByVal terminal As String, ByVal permitirAsignar As Boolean)
        _td = td : _serie = serie : _terminal = terminal : _permitirAsignar = permitirAsignar

        Text = If(String.IsNullOrWhiteSpace(titulo), "Seleccionar impresora", titulo)
        StartPosition = FormStartPosition.CenterScreen
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False : MinimizeBox = False : ShowInTaskbar = False
        Font = New Font("Segoe UI", 9.0!)

        Dim aviso As String
        If String.IsNullOrWhiteSpace(impresoraOffline) Then
            aviso = "No hay una impresora configurada. Elija a cuál imprimir:"
        Else
            aviso = "La impresora """ & impresoraOffline & """ no está disponible (fuera de línea o desconectada). Elija otra para imprimir:"
        End If
        Dim lblAviso As New Label With {.Text = aviso, .Location = New Point(14, 12), .Size = New Size(452, 40),
                                        .ForeColor = Color.FromArgb(150, 80, 20)}
        Controls.Add(lblAviso)

        ' --- Lista de impresoras instaladas ---
        _lst.View = View.Details : _lst.FullRowSelect = True : _lst.MultiSelect = False
        _lst.GridLines = True : _lst.HideSelection = False
        _lst.Location = New Point(14, 58) : _lst.Size = New Size(452, 214)
        _lst.Columns.Add("Impresora", 340) : _lst.Columns.Add("Estado", 100)
        Controls.Add(_lst)
        ' Runs after the columns exist because each item adds a second subitem for the Estado
        ' column.
        CargarImpresoras()

        Dim yBtn As Integer = 286
        ' The checklist appears only when assignment is allowed, and yBtn moves the buttons below
        ' it: 286 without it and 492 with it, giving a client height of 330 or 536.
        If _permitirAsignar Then
            Dim lblAsig As New Label With {.Text = "Marca los documentos de esta serie que deben salir por esta impresora:",
                                           .Location = New Point(14, 282), .Size = New Size(452, 20),
                                           .ForeColor = Color.FromArgb(40, 70, 110)}
            Controls.Add(lblAsig)
            _chk.View = View.Details : _chk.CheckBoxes = True : _chk.FullRowSelect = True
            _chk.MultiSelect = False : _chk.GridLines = True : _chk.HideSelection = False
            _chk.Location = New Point(14, 304) : _chk.Size = New Size(452, 176)
            _chk.Columns.Add("Documento", 190) : _chk.Columns.Add("Impresora actual", 258)
            Controls.Add(_chk)
            CargarChecklist()
            yBtn = 492
        End If

        _btnOk.Text = "Imprimir aquí"
        _btnOk.Size = New Size(130, 32) : _btnOk.Location = New Point(228, yBtn)
        _btnOk.FlatStyle = FlatStyle.Flat : _btnOk.FlatAppearance.BorderSize = 0
        _btnOk.BackColor = Color.FromArgb(13, 110, 106) : _btnOk.ForeColor = Color.White
        ' The OK button sets no DialogResult, so the form stays open when OnOk rejects an empty
        ' selection; Cancel closes through its own DialogResult.
        AddHandler _btnOk.Click, AddressOf OnOk
        Controls.Add(_btnOk)

        _btnCancel.Text = "Cancelar"
        _btnCancel.Size = New Size(100, 32) : _btnCancel.Location = New Point(366, yBtn)
        _btnCancel.FlatStyle = FlatStyle.Flat : _btnCancel.DialogResult = DialogResult.Cancel
        Controls.Add(_btnCancel)

        ClientSize = New Size(480, yBtn + 44)
        AcceptButton = _btnOk : CancelButton = _btnCancel
        ' Double-clicking a printer row takes the same path as the OK button.
        AddHandler _lst.DoubleClick, Sub(s, e) OnOk(s, e)
    End Sub

    Private Sub CargarImpresoras()
        Dim pred As String = ImpresoraHelper.ImpresoraPorDefecto()
        ' One WMI query covers all printers; EnLineaSegun counts a printer missing from the map,
        ' or an empty map after a failed query, as online, so in that case every row shows "En
        ' línea".
        Dim mapaOff As Dictionary(Of String, Boolean) = ImpresoraHelper.MapaOffline()
        _lst.Items.Clear()
        Try
            For Each p As String In Drawing.Printing.PrinterSettings.InstalledPrinters
                Dim enLinea As Boolean = ImpresoraHelper.EnLineaSegun(mapaOff, p)
                Dim nombre As String = p
                ' Only the shown text gets the suffix; Tag keeps the plain name that OnOk returns.
                If String.Equals(p, pred, StringComparison.OrdinalIgnoreCase) Then nombre &= "   (predeterminada)"
                Dim it As New ListViewItem(nombre)
                it.SubItems.Add(If(enLinea, "En línea", "Fuera de línea"))
                it.ForeColor = If(enLinea, Color.FromArgb(31, 110, 60), Color.Gray)
                it.Tag = p
                _lst.Items.Add(it)
                If String.Equals(p, pred, StringComparison.OrdinalIgnoreCase) Then it.Selected = True : it.EnsureVisible()
            Next
        Catch ex As Exception
            MessageBox.Show("No se pudo obtener la lista de impresoras instaladas: " & ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
        ' When no row matched the default printer, the first one is preselected, so OK works
        ' without a click whenever at least one printer is listed.
        If _lst.SelectedItems.Count = 0 AndAlso _lst.Items.Count > 0 Then _lst.Items(0).Selected = True
    End Sub

    Private Sub CargarChecklist()
        _chk.Items.Clear()
        ' DocumentosConfigurados returns an empty list on a database error, leaving only the
        ' current document type's row below.
        Dim configurados As List(Of String()) = ImpresoraHelper.DocumentosConfigurados(_serie, _terminal)
        Dim vistos As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each fila As String() In configurados
            Dim td As String = fila(0), imp As String = fila(1)
            ' Keys are trimmed and upper-cased, so a stored "pd " counts as the current "PD" and
            ' is not added twice.
            vistos.Add((If(td, "")).Trim.ToUpperInvariant)
            Dim it As New ListViewItem(ImpresoraHelper.EtiquetaTD(td))
            it.SubItems.Add(If(String.IsNullOrWhiteSpace(imp), "(sin asignar)", imp))
            it.Tag = td
            ' Only the row for the current document type starts checked, so other types keep their
            ' printer unless the user checks them.
            it.Checked = String.Equals((If(td, "")).Trim, (If(_td, "")).Trim, StringComparison.OrdinalIgnoreCase)
            _chk.Items.Add(it)
        Next
        ' Asegurar que el TD actual esté en la lista (no configurado todavía → queda marcado)
        If Not String.IsNullOrWhiteSpace(_td) AndAlso Not vistos.Contains(_td.Trim.ToUpperInvariant) Then
            ' A current type with no row yet is added and checked, so pressing OK inserts its row,
            ' copying the series' format.
            Dim it As New ListViewItem(ImpresoraHelper.EtiquetaTD(_td))
            it.SubItems.Add("(sin configurar)")
            it.Tag = _td
            it.Checked = True
            _chk.Items.Add(it)
        End If
    End Sub

    Private Sub OnOk(ByVal sender As Object, ByVal e As EventArgs)
        If _lst.SelectedItems.Count = 0 Then
            MessageBox.Show(Me, "Seleccione una impresora de la lista.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        ' Reads Tag rather than Text so the "(predeterminada)" suffix never reaches the caller.
        _elegida = Convert.ToString(_lst.SelectedItems(0).Tag)
        ' Guardar las asignaciones marcadas en el checklist (los demás no se tocan).
        If _permitirAsignar Then
            For Each it As ListViewItem In _chk.Items
                If it.Checked Then
                    ' Each checked type is saved separately, updating an existing row or inserting
                    ' a new one.
                    ImpresoraHelper.GuardarImpresoraDocumento(Convert.ToString(it.Tag), _serie, _terminal, _elegida)
                End If
            Next
        End If
        ' Setting OK before Close ends ShowDialog with that result, which is what makes Elegir
        ' return _elegida.
        DialogResult = DialogResult.OK
        Close()
    End Sub

End Class
