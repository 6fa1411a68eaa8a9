' Lets the user move part of an order's lines into a new account and optionally assign it to
' another customer. When the form is shown, Cargar fills the grid with the order's lines and
' stores each row's original quantity and price in its Tag. Edits to the "lleva" column are
' clamped by ValidarCantidad and priced by CantidadCambiada, and Resumir recomputes both footer
' totals after each change. BuscarCliente fills the name from the customer table and can open
' ClienteAdd to register a missing document. Dividir sends the chosen lines as "sec:qty" pairs to
' DividirCuentaService and closes with OK only when it returns a non-zero order number.
Imports System.Globalization
Imports RalraLio.BDTools

''' <summary>
''' Divide una cuenta: escoge qué se va en una cuenta nueva y, opcionalmente,
''' la pone a nombre de otra persona.
''' </summary>
Public Class frmDividirCuenta
    Inherits Form

    ''' <summary>Número de la cuenta nueva, asignado al cerrar con éxito.</summary>
    Public Property PedidoNuevo As Integer = 0

    Private ReadOnly _terminal As Integer
    Private ReadOnly _pedido As Integer

    Private _grid As DataGridView
    Private _txtNombre As TextBox
    Private _txtDoc As TextBox
    Private _lblOrigen As Label
    Private _lblNueva As Label
    Private _lblAviso As Label

    Public Sub New(terminal As Integer, pedido As Integer)
        _terminal = terminal
        _pedido = pedido
        ArmarInterfaz()
    End Sub

    Private Sub ArmarInterfaz()
        ' The order number is zero-padded to six digits, so order 42 shows as "000042".
        Text = String.Format("Dividir cuenta — pedido {0:000000}", _pedido)
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(720, 540)
        MinimumSize = New Size(640, 470)
        BackColor = Color.White
        Font = New Font("Segoe UI", 9.0F)

        '--- Encabezado: nueva cuenta a nombre de ---
        Dim pnlHead As New Panel With {.Dock = DockStyle.Top, .Height = 92,
            .BackColor = Color.FromArgb(248, 249, 251)}

        ' Header, footer and grid controls are all built in code and placed by absolute
        ' coordinates inside docked panels.
        pnlHead.Controls.Add(New Label With {.Text = "Nueva cuenta a nombre de",
            .Left = 16, .Top = 12, .AutoSize = True,
            .ForeColor = Color.FromArgb(31, 39, 51),
            .Font = New Font("Segoe UI Semibold", 10.5F, FontStyle.Regular)})

        pnlHead.Controls.Add(New Label With {.Text = "Nombre:",
            .Left = 16, .Top = 44, .Width = 60, .Height = 22,
            .ForeColor = Color.FromArgb(55, 65, 81)})
        _txtNombre = New TextBox With {.Left = 80, .Top = 41, .Width = 260, .MaxLength = 120,
            .CharacterCasing = CharacterCasing.Upper, .Font = New Font("Segoe UI", 10.0F)}
        pnlHead.Controls.Add(_txtNombre)

        pnlHead.Controls.Add(New Label With {.Text = "RUC / DNI:",
            .Left = 356, .Top = 44, .Width = 70, .Height = 22,
            .ForeColor = Color.FromArgb(55, 65, 81)})
        _txtDoc = New TextBox With {.Left = 430, .Top = 41, .Width = 130, .MaxLength = 15,
            .Font = New Font("Segoe UI", 10.0F)}
        pnlHead.Controls.Add(_txtDoc)

        Dim btnBuscar As New Button With {.Text = "Buscar / registrar", .Left = 568, .Top = 40, .Width = 130,
            .Height = 26, .FlatStyle = FlatStyle.Flat, .BackColor = Color.FromArgb(238, 241, 245),
            .ForeColor = Color.FromArgb(30, 64, 175),
            .Font = New Font("Segoe UI", 8.75F)}
        btnBuscar.FlatAppearance.BorderSize = 0
        AddHandler btnBuscar.Click, AddressOf BuscarCliente
        pnlHead.Controls.Add(btnBuscar)
        ' Pressing Enter in the document box runs the same search as the button; SuppressKeyPress
        ' keeps the key from going on to the text box.
        AddHandler _txtDoc.KeyDown,
            Sub(s As Object, ev As KeyEventArgs)
                If ev.KeyCode = Keys.Enter Then
                    BuscarCliente(Nothing, Nothing)
                    ev.Handled = True
                    ev.SuppressKeyPress = True
                End If
            End Sub

        pnlHead.Controls.Add(New Label With {.Text = "Opcional. Sin documento se emite boleta a ese nombre.",
            .Left = 430, .Top = 68, .AutoSize = True,
            .ForeColor = Color.FromArgb(130, 138, 150),
            .Font = New Font("Segoe UI", 8.0F)})
        Controls.Add(pnlHead)

        '--- Pie: resumen y botones ---
        Dim pnlFoot As New Panel With {.Dock = DockStyle.Bottom, .Height = 76,
            .BackColor = Color.FromArgb(248, 249, 251)}

        _lblOrigen = New Label With {.Left = 16, .Top = 12, .Width = 320, .Height = 20,
            .ForeColor = Color.FromArgb(90, 100, 112),
            .Font = New Font("Segoe UI", 9.5F)}
        pnlFoot.Controls.Add(_lblOrigen)
        _lblNueva = New Label With {.Left = 16, .Top = 32, .Width = 320, .Height = 22,
            .ForeColor = Color.FromArgb(13, 110, 106),
            .Font = New Font("Segoe UI Semibold", 11.0F, FontStyle.Regular)}
        pnlFoot.Controls.Add(_lblNueva)
        _lblAviso = New Label With {.Left = 16, .Top = 54, .Width = 460, .Height = 18,
            .ForeColor = Color.FromArgb(192, 57, 43),
            .Font = New Font("Segoe UI", 8.5F)}
        pnlFoot.Controls.Add(_lblAviso)

        Dim pnlBtn As New Panel With {.Dock = DockStyle.Right, .Width = 236,
            .BackColor = Color.FromArgb(248, 249, 251)}
        Dim btnDividir As New Button With {.Text = "Dividir", .Left = 14, .Top = 20, .Width = 116, .Height = 36,
            .FlatStyle = FlatStyle.Flat, .BackColor = Color.FromArgb(13, 110, 106),
            .ForeColor = Color.White,
            .Font = New Font("Segoe UI Semibold", 10.5F, FontStyle.Regular)}
        btnDividir.FlatAppearance.BorderSize = 0
        AddHandler btnDividir.Click, Sub(a0 As Object, a1 As EventArgs) Dividir()
        pnlBtn.Controls.Add(btnDividir)
        Dim btnCancelar As New Button With {.Text = "Cancelar", .Left = 138, .Top = 20, .Width = 88, .Height = 36,
            .FlatStyle = FlatStyle.Flat, .DialogResult = DialogResult.Cancel,
            .BackColor = Color.FromArgb(238, 241, 245),
            .ForeColor = Color.FromArgb(90, 100, 112)}
        btnCancelar.FlatAppearance.BorderSize = 0
        pnlBtn.Controls.Add(btnCancelar)
        ' Esc closes the form with Cancel through the button's DialogResult, and PedidoNuevo stays
        ' 0.
        CancelButton = btnCancelar
        pnlFoot.Controls.Add(pnlBtn)
        ' At the 640-pixel minimum width the right-docked button panel starts at 404, left of
        ' where _lblAviso ends (16 + 460 = 476), so the panel must sit in front to keep the
        ' buttons visible.
        pnlBtn.BringToFront()
        Controls.Add(pnlFoot)

        '--- Grilla de líneas ---
        _grid = New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False,
            .AllowUserToDeleteRows = False, .AllowUserToResizeRows = False,
            .RowHeadersVisible = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
            .MultiSelect = False, .BackgroundColor = Color.White,
            .BorderStyle = BorderStyle.None, .Font = New Font("Segoe UI", 10.0F),
            .EditMode = DataGridViewEditMode.EditOnEnter}
        ' The column names "sec", "lleva" and "imp" are looked up by name in the handlers below
        ' and must stay in step with them. Only "lleva" is editable.
        _grid.Columns.Add(NuevaColumna("sec", "#", 44, True, DataGridViewContentAlignment.MiddleRight))
        _grid.Columns.Add(NuevaColumna("art", "Artículo", 250, True, DataGridViewContentAlignment.MiddleLeft))
        _grid.Columns.Add(NuevaColumna("hay", "En la cuenta", 100, True, DataGridViewContentAlignment.MiddleRight))
        _grid.Columns.Add(NuevaColumna("lleva", "Se lleva", 90, False, DataGridViewContentAlignment.MiddleRight))
        _grid.Columns.Add(NuevaColumna("imp", "Importe", 130, True, DataGridViewContentAlignment.MiddleRight))
        _grid.Columns("lleva").DefaultCellStyle.BackColor = Color.FromArgb(255, 249, 230)
        _grid.Columns("lleva").DefaultCellStyle.Font = New Font("Segoe UI Semibold", 10.5F, FontStyle.Regular)
        _grid.ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(0, 122, 204)
        _grid.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
        _grid.ColumnHeadersDefaultCellStyle.Font = New Font("Segoe UI Semibold", 9.0F, FontStyle.Regular)
        _grid.EnableHeadersVisualStyles = False
        _grid.RowTemplate.Height = 30
        ' The "lleva" column relies on three handlers: validation clamps the value, the
        ' value-changed handler reprices the row, and the dirty-state handler commits each edit so
        ' repricing happens while the user types instead of when the cell is left.
        AddHandler _grid.CellValidating, AddressOf ValidarCantidad
        AddHandler _grid.CellValueChanged, AddressOf CantidadCambiada
        AddHandler _grid.CurrentCellDirtyStateChanged, Sub() If _grid.IsCurrentCellDirty Then _grid.CommitEdit(DataGridViewDataErrorContexts.Commit)
        Controls.Add(_grid)
        ' Docking is laid out from back to front, so the header and footer go first and the Fill
        ' grid, brought to the front last, takes only the space left between them.
        pnlHead.BringToFront()
        pnlFoot.BringToFront()
        _grid.BringToFront()

        ' Loading waits for Shown, so any read error appears in _lblAviso on a visible form rather
        ' than failing in the constructor.
        AddHandler Shown, Sub()
                              Cargar()
                              _txtNombre.Focus()
                          End Sub
    End Sub

    ''' <summary>
    ''' Carga las líneas activas del pedido.
    ''' </summary>
    Private Sub Cargar()
        Try
            ' Clearing first lets a reload start from an empty grid with no leftover rows or Tags.
            _grid.Rows.Clear()
            Dim ds As DataSet = CargaDS("SELECT d.Secuencia, d.id_articulo, " &
                       "       LEFT(IFNULL(a.Descripcion, d.id_articulo),60) AS descripcion, " &
                       "       d.Cantidad, d.Precio " &
                       "  FROM tbl_pedidod d " &
                       "  LEFT JOIN tbl_articulos a ON a.id = d.id_articulo " &
                       " WHERE d.id_terminal = " & _terminal & " AND d.id_venta = " & _pedido &
                       "   AND d.Flag <> 'S' ORDER BY d.Secuencia")
            If ds Is Nothing OrElse ds.Tables.Count = 0 Then Return
            For Each dr As DataRow In ds.Tables(0).Rows
                ' Val reads a leading number with '.' as the decimal point and yields 0 for text
                ' it cannot read, so a bad value loads as 0 instead of throwing.
                Dim cantidad As Decimal = CDec(Val(dr("Cantidad").ToString()))
                Dim precio As Decimal = CDec(Val(dr("Precio").ToString()))
                ' Every row starts with nothing taken ("0") and an amount of "0.00". Line breaks
                ' in descriptions are replaced with spaces so each row stays on one line.
                Dim fila As Integer = _grid.Rows.Add(New Object() {dr("Secuencia").ToString(),
                    dr("descripcion").ToString().Replace(vbCrLf, " ").Replace(vbLf, " "),
                    cantidad.ToString("0.###"), "0", "0.00"})
                ' Every row's Tag holds {available quantity, unit price}. The validation, pricing
                ' and summary code all index into this array.
                _grid.Rows(fila).Tag = New Decimal() {cantidad, precio}
            Next
            Resumir()
        Catch ex As Exception
            EventLogHelper.LogError("frmDividirCuenta.Cargar", ex, String.Format("{0}-{1}", _terminal, _pedido))
            _lblAviso.Text = "No se pudo leer la cuenta: " & ex.Message
        End Try
    End Sub

    Private Function NuevaColumna(nombre As String, titulo As String, ancho As Integer,
                                  soloLectura As Boolean,
                                  alineacion As DataGridViewContentAlignment) As DataGridViewTextBoxColumn
        Dim c As New DataGridViewTextBoxColumn With {.Name = nombre, .HeaderText = titulo,
            .Width = ancho, .ReadOnly = soloLectura, .SortMode = DataGridViewColumnSortMode.NotSortable}
        c.DefaultCellStyle.Alignment = alineacion
        If nombre = "art" Then c.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        Return c
    End Function

    ''' <summary>
    ''' Solo se puede escribir una cantidad válida y nunca más de lo que hay.
    ''' </summary>
    Private Sub ValidarCantidad(sender As Object, e As DataGridViewCellValidatingEventArgs)
        ' Only the "lleva" column is checked, and a comma is accepted as the decimal separator, so
        ' "2,5" is read as 2.5.
        If Me._grid.Columns(e.ColumnIndex).Name <> "lleva" Then Return
        Dim texto As String = Convert.ToString(e.FormattedValue).Trim().Replace(",", ".")
        If texto.Length = 0 Then texto = "0"
        Dim ponemos As Decimal
        If Not Decimal.TryParse(texto, NumberStyles.Any, CultureInfo.InvariantCulture, ponemos) Then
            _lblAviso.Text = "Escriba una cantidad válida."
            e.Cancel = True
            Return
        End If
        Dim env As Decimal() = CType(_grid.Rows(e.RowIndex).Tag, Decimal())
        ' A negative entry is quietly set to 0. For example, on a line with 3 available, typing 5
        ' is cut down to 3 with the notice "Esa línea solo tiene 3.", while typing 2 clears the
        ' notice.
        If ponemos < 0 Then ponemos = 0
        If ponemos > env(0) Then
            _lblAviso.Text = String.Format("Esa línea solo tiene {0:0.###}.", env(0))
            ponemos = env(0)
        Else
            _lblAviso.Text = ""
        End If
        ' The clamped value is written back to the cell, so the grid never holds more than the
        ' line has. Unreadable text cancels the edit and keeps the cell in edit mode.
        _grid.Rows(e.RowIndex).Cells("lleva").Value = ponemos.ToString("0.###")
        e.Cancel = False
    End Sub

    Private Sub CantidadCambiada(sender As Object, e As DataGridViewCellEventArgs)
        ' Header events arrive with row -1 and are ignored.
        If e.RowIndex < 0 Then Return
        If Me._grid.Columns(e.ColumnIndex).Name <> "lleva" Then Return
        Dim env As Decimal() = CType(_grid.Rows(e.RowIndex).Tag, Decimal())
        Dim lleva As Decimal = LeerLleva(e.RowIndex)
        ' The row amount is the quantity taken times the unit price, for example 2 × 12.50 =
        ' "25.00".
        _grid.Rows(e.RowIndex).Cells("imp").Value = (lleva * env(1)).ToString("N2")
        Resumir()
    End Sub

    ''' <summary>
    ''' Returns 0 for any text it cannot read, so totals and line selection treat a half-typed or
    ''' bad value as nothing taken.
    ''' </summary>
    Private Function LeerLleva(fila As Integer) As Decimal
        Dim texto As String = Convert.ToString(_grid.Rows(fila).Cells("lleva").Value).Trim().Replace(",", ".")
        Dim valor As Decimal
        If Decimal.TryParse(texto, NumberStyles.Any, CultureInfo.InvariantCulture, valor) Then Return valor
        Return 0
    End Function

    ''' <summary>
    ''' Footer totals use the Tag values: for a line of 3 at 10.00 with 1 taken, 10.00 goes to the
    ''' new account and 20.00 stays on the original.
    ''' </summary>
    Private Sub Resumir()
        Dim quedan As Decimal = 0
        Dim lleva As Decimal = 0
        Dim quedaAlguna As Boolean = False
        For Each fila As DataGridViewRow In _grid.Rows
            Dim env As Decimal() = TryCast(fila.Tag, Decimal())
            If env Is Nothing Then Continue For
            Dim seLleva As Decimal = LeerLleva(fila.Index)
            lleva += seLleva * env(1)
            quedan += (env(0) - seLleva) * env(1)
            If env(0) - seLleva > 0 Then quedaAlguna = True
        Next
        _lblOrigen.Text = String.Format("Queda en la cuenta original:  S/ {0:N2}", quedan)
        _lblNueva.Text = String.Format("Se lleva la cuenta nueva:  S/ {0:N2}", lleva)
        ' The warning appears only when something is taken and no line keeps any remainder, which
        ' means the whole account would move.
        If lleva > 0 AndAlso Not quedaAlguna Then
            _lblAviso.Text = "Se está llevando todo: eso no divide la cuenta, la traslada."
        End If
    End Sub

    ''' <summary>
    ''' Builds a value like "3:2,5:1.5" from each line's "sec" value and quantity taken, using
    ''' invariant formatting so the decimal point is always '.'. Lines with nothing taken are left
    ''' out.
    ''' </summary>
    Private Function LineasElegidas() As String
        Dim partes As New List(Of String)()
        For Each fila As DataGridViewRow In _grid.Rows
            Dim seLleva As Decimal = LeerLleva(fila.Index)
            If seLleva > 0 Then
                partes.Add(Convert.ToString(fila.Cells("sec").Value) & ":" & seLleva.ToString(CultureInfo.InvariantCulture))
            End If
        Next
        Return String.Join(",", partes)
    End Function

    ''' <summary>
    ''' Busca el documento en los clientes ya registrados; si no está, ofrece
    ''' registrarlo enseguida en la misma pantalla.
    ''' </summary>
    Private Sub BuscarCliente(sender As Object, e As EventArgs)
        Dim doc As String = _txtDoc.Text.Trim()
        ' An empty document stops the search and returns focus to the box.
        If doc.Length = 0 Then
            _lblAviso.Text = "Escriba el RUC o DNI para buscarlo."
            _txtDoc.Focus()
            Return
        End If
        Try
            Dim nombre As String = NombreDeCliente(doc)
            If nombre.Length > 0 Then
                _txtNombre.Text = nombre
                _lblAviso.Text = ""
                Return
            End If
            ' When the document has no name on file, ClienteAdd is prepared with the
            ' "SoloRegistro" tag, the document and a type chosen from its length (11 characters
            ' gives 6, 8 gives 1, anything else 0), then shown modally.
            ClienteAdd.Tag = "SoloRegistro"
            ClienteAdd.TxtRuc.Text = doc
            ClienteAdd.CboTipo.SelectedValue = If(doc.Length = 11, 6, If(doc.Length = 8, 1, 0))
            ClienteAdd.ShowDialog(Me)
            ' The customer table is queried again after the dialog closes, because whether a row
            ' now exists is the only sign that registration went through.
            nombre = NombreDeCliente(doc)
            If nombre.Length > 0 Then
                _txtNombre.Text = nombre
                _lblAviso.Text = ""
            Else
                _lblAviso.Text = "No se registró el cliente. Puede escribir solo el nombre y emitir boleta."
            End If
        Catch ex As Exception
            EventLogHelper.LogError("frmDividirCuenta.BuscarCliente", ex, doc)
            _lblAviso.Text = "No se pudo buscar el cliente: " & ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Backslashes and single quotes are doubled before the document is put into the string
    ''' literal. Callers treat an empty result as not found.
    ''' </summary>
    Private Function NombreDeCliente(doc As String) As String
        Return Conexion.BuscarDato("SELECT IFNULL(Nombre,'') FROM tbl_clientes WHERE ruc='" &
                                   doc.Replace("\", "\\").Replace("'", "''") & "' LIMIT 1", 0).Trim()
    End Function

    Private Sub Dividir()
        Dim nombre As String = _txtNombre.Text.Trim()
        Dim doc As String = _txtDoc.Text.Trim()
        ' Lines are gathered before the checks, but the name is validated first, so the user fixes
        ' an empty name before being asked to choose lines.
        Dim lineas As String = LineasElegidas()
        If nombre.Length = 0 Then
            _lblAviso.Text = "Escriba a nombre de quién queda la cuenta nueva."
            _txtNombre.Focus()
            Return
        End If
        ' An empty string means no row has a quantity above 0.
        If lineas.Length = 0 Then
            _lblAviso.Text = "Elija qué se lleva la cuenta nueva: doble clic o flecha derecha."
            _grid.Focus()
            Return
        End If
        Try
            ' A result of 0 counts as failure and leaves the form open; any other value is the new
            ' order number.
            Dim nuevo As Integer = DividirCuentaService.Dividir(_terminal, _pedido, lineas, doc, nombre,
                                                                _usuarioLogueado)
            If nuevo = 0 Then
                _lblAviso.Text = "No se pudo dividir la cuenta."
                Return
            End If
            PedidoNuevo = nuevo
            ' Setting DialogResult before Close lets the caller tell a successful split from a
            ' cancel.
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            ' Exceptions from the service are shown and logged with terminal, order and the line
            ' list, and the form stays open so the user can retry.
            _lblAviso.Text = ex.Message
            EventLogHelper.LogError("frmDividirCuenta.Dividir", ex,
                                    String.Format("{0}-{1} [{2}]", _terminal, _pedido, lineas))
        End Try
    End Sub
End Class
