' Shows a modal dialog that loads up to 500 purchase headers from tbl_compras_cabecera and returns
' the id of the row the user picks. The list can be limited to one supplier. The constructor
' builds the controls before it loads the data, because the load binds the result to a grid that
' must already exist. Typing in the text box filters the loaded table in memory through its
' DefaultView and runs no new query. Double-click, Enter or Seleccionar saves the hidden id and
' closes with OK, while Cancelar leaves IdCompraSeleccionada at 0.
Imports MySql.Data.MySqlClient

''' <summary>
''' Busca una compra de proveedor en cuentas por pagar para vincularla a un
''' ingreso de mercadería. Permite filtrar por número de documento, RUC o
''' razón social.
''' </summary>
Public Class SelectorCompraCxP
    Inherits Form

    ''' <summary>
    ''' Only a value above 0 turns on the supplier condition; 0 or a negative value lists every
    ''' supplier.
    ''' </summary>
    Private ReadOnly _idProveedor As Integer
    Private _grid As DataGridView
    Private _txtFiltro As TextBox
    Private _btnAceptar As Button
    Private _btnCancelar As Button
    ''' <summary>
    ''' Holds the last query result used by both the grid binding and the text filter; it stays
    ''' Nothing if the first query throws.
    ''' </summary>
    Private _dt As DataTable

    ''' <summary>Id de compra seleccionado (0 = cancelado).</summary>
    Public Property IdCompraSeleccionada As Integer = 0

    ''' <param name="idProveedor">Id del proveedor del ingreso (0 = todos).</param>
    Public Sub New(idProveedor As Integer)
        _idProveedor = idProveedor
        InicializarControles()
        CargarCompras()
    End Sub

    Private Sub InicializarControles()
        Me.Text = "Buscar factura en Cuentas por Pagar"
        Me.Size = New Size(820, 480)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MinimizeBox = False
        Me.MaximizeBox = False

        Dim lblF As New Label With {
            .Text = "Filtrar por número/RUC/razón social:",
            .Location = New Point(15, 15), .AutoSize = True
        }
        Me.Controls.Add(lblF)

        _txtFiltro = New TextBox With {
            .Location = New Point(15, 36), .Size = New Size(780, 24), .TabIndex = 0, .TabStop = True
        }
        AddHandler _txtFiltro.TextChanged, AddressOf TxtFiltro_TextChanged
        Me.Controls.Add(_txtFiltro)

        _grid = New DataGridView With {
            .Location = New Point(15, 70), .Size = New Size(780, 320),
            .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
            .ReadOnly = True, .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
            .MultiSelect = False, .RowHeadersVisible = False,
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill,
            .TabIndex = 1, .TabStop = True
        }
        AddHandler _grid.DoubleClick, AddressOf Grid_DoubleClick
        Me.Controls.Add(_grid)

        _btnAceptar = New Button With {.Text = "Seleccionar", .Location = New Point(615, 405), .Size = New Size(90, 28), .TabIndex = 2}
        AddHandler _btnAceptar.Click, AddressOf BtnAceptar_Click
        Me.Controls.Add(_btnAceptar)

        ' The Cancel DialogResult closes the dialog with no handler, so IdCompraSeleccionada keeps
        ' its 0.
        _btnCancelar = New Button With {.Text = "Cancelar", .Location = New Point(710, 405), .Size = New Size(85, 28), .DialogResult = DialogResult.Cancel, .TabIndex = 3}
        Me.Controls.Add(_btnCancelar)

        ' Enter runs the same acceptance path as the button, even while the cursor is in the
        ' filter box.
        Me.AcceptButton = _btnAceptar
        Me.CancelButton = _btnCancelar

        AddHandler Me.Shown, Sub(s, ev) _txtFiltro.Focus()
    End Sub

    Private Sub CargarCompras()
        Try
            Dim filtrarProv = _idProveedor > 0
            Dim sql = ConstruirSqlCompras(filtrarProv)
            Dim parms As New List(Of MySqlParameter)
            If filtrarProv Then parms.Add(MySqlParameterHelper.CreateIntParameter("@idProv", New Integer?(_idProveedor)))
            _dt = DatabaseHelper.ExecuteQuery(sql, parms.ToArray())

            ' Auto-fallback: si se filtró por proveedor y no hay resultados,
            ' reintentar sin filtro (evita "no aparece en el listado" cuando
            ' la OC y la factura tienen razones sociales distintas en BD).
            If filtrarProv AndAlso (_dt Is Nothing OrElse _dt.Rows.Count = 0) Then
                ' The retry has no parameters and no supplier condition, so rows from any supplier
                ' can appear.
                _dt = DatabaseHelper.ExecuteQuery(ConstruirSqlCompras(False), Nothing)
                Me.Text = "Buscar factura en Cuentas por Pagar — mostrando TODAS (no hubo coincidencia por proveedor de la OC)"
            End If

            _grid.DataSource = _dt
            ' Column 0 is the id from the SELECT; it is hidden but AceptarSeleccion still reads
            ' it.
            If _grid.Columns.Count > 0 Then _grid.Columns(0).Visible = False ' id
            ' This is reached when both queries return no rows, or when the only query returns
            ' none because no supplier filter was used.
            If _dt Is Nothing OrElse _dt.Rows.Count = 0 Then
                Dim nombreBd = ""
                Try
                    ' Errors from this lookup are swallowed, so the title still changes and shows
                    ' empty quotes.
                    nombreBd = DatabaseHelper.ExecuteScalar("SELECT DATABASE()", CType(Nothing, MySqlParameter()))?.ToString()
                Catch
                End Try
                Me.Text = String.Format("Buscar factura en Cuentas por Pagar — sin resultados en BD '{0}'", nombreBd)
            End If
        Catch ex As Exception
            ' After a failure _dt may still be Nothing, so the grid stays empty and AplicarFiltro
            ' returns at once.
            EventLogHelper.LogError("SelectorCompraCxP.CargarCompras", ex, Nothing)
            MessageBox.Show("No se pudo cargar la lista de facturas:" & Environment.NewLine & ex.Message,
                       "Cuentas por Pagar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Function ConstruirSqlCompras(filtrarPorProveedor As Boolean) As String
        ' COALESCE makes a null estado count as not cancelled, and the aliases RUC, Documento and
        ' Proveedor are the names the RowFilter uses.
        Dim sql = "SELECT id, " &
                  "       ruc_proveedor AS RUC, " &
                  "       CONCAT(tipo_doc,'-',serie,'-',numero) AS Documento, " &
                  "       fecha_emision AS Fecha, " &
                  "       razon_social AS Proveedor, " &
                  "       moneda AS Mon, " &
                  "       total AS Total, " &
                  "       estado AS Estado " &
                  "  FROM tbl_compras_cabecera " &
                  " WHERE COALESCE(estado,'') <> 'ANULADO' "
        If filtrarPorProveedor Then
            sql &= " AND id_proveedor = @idProv "
        End If
        ' Rows come newest first and are capped at 500, and the text filter only searches these
        ' rows.
        sql &= " ORDER BY fecha_emision DESC LIMIT 500"
        Return sql
    End Function

    Private Sub AplicarFiltro()
        If _dt Is Nothing Then Return
        ' Doubling single quotes keeps a quote typed by the user from ending the string
        ' literal inside the RowFilter expression.
        ' Brackets, asterisks and percent signs are wrapped in brackets so LIKE treats them as literals.
        Dim f = String.Concat(_txtFiltro.Text.Replace("'", "''").Trim().Select(Function(c) If("[]*%".IndexOf(c) >= 0, "[" & c & "]", c.ToString())))
        ' An empty or all-space entry clears the filter and shows every loaded row again.
        If f.Length = 0 Then
            _dt.DefaultView.RowFilter = ""
        Else
            ' The same escaped text is checked against three columns with % on both sides, so 001
            ' matches any Documento, RUC or Proveedor that contains 001 anywhere.
            _dt.DefaultView.RowFilter = String.Format(
                "Documento LIKE '%{0}%' OR RUC LIKE '%{1}%' OR Proveedor LIKE '%{2}%'",
                f, f, f)
        End If
    End Sub

    Private Sub TxtFiltro_TextChanged(sender As Object, e As EventArgs)
        AplicarFiltro()
    End Sub

    Private Sub AceptarSeleccion()
        ' With no current row, such as an empty grid, nothing happens and the dialog stays open.
        If _grid.CurrentRow Is Nothing Then Return
        Dim v = _grid.CurrentRow.Cells(0).Value
        If v Is Nothing OrElse IsDBNull(v) Then Return
        ' With full-row single selection, the current row is the highlighted row.
        Me.IdCompraSeleccionada = Convert.ToInt32(v)
        ' Setting DialogResult before Close makes ShowDialog return OK to the caller.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Grid_DoubleClick(sender As Object, e As EventArgs)
        AceptarSeleccion()
    End Sub

    Private Sub BtnAceptar_Click(sender As Object, e As EventArgs)
        AceptarSeleccion()
    End Sub
End Class
