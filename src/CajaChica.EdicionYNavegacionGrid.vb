' Handles in-grid editing of petty-cash detail rows: checking each cell, setting up the editing
' TextBox, moving on with Enter, deleting rows and tidying values after an edit. CellValidating
' only writes the row's ErrorText and never sets e.Cancel to True, so its messages never keep the
' user inside a cell. CellEndEdit then turns typed text into the hidden id columns, formats
' amounts, looks electronic document numbers up in SIRE and recalculates totals. ProcessCmdKey
' catches Enter while a cell is in edit mode, commits the edit and passes the row and column to
' NavigarSiguienteCampoRequerido. That method jumps to the first missing required field, the next
' column in a fixed chain, or an empty row. While _isLoadingData is set, the validation,
' editing-control and end-edit handlers return at once.
Imports System.Globalization

Partial Public Class CajaChica
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent


    ''' <summary>
    ''' Checks the value about to be committed (e.FormattedValue) against the row's other cells as
    ''' they stand. Problems are shown only as row ErrorText; every error branch leaves e.Cancel
    ''' False.
    ''' </summary>
    Private Sub MGrid_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs)
        ' _cellValidatingActive lets other code switch this handler off completely; _isLoadingData
        ' skips it during bulk loads. Header cells (index -1) are also ignored.
        If Not _cellValidatingActive Then Exit Sub
        If _isLoadingData Or e.RowIndex < 0 Or e.ColumnIndex < 0 Then Exit Sub

        Dim fila As DataGridViewRow = ObtenerFilaSegura(e.RowIndex)
        If fila Is Nothing OrElse fila.IsNewRow Then Exit Sub
        If e.ColumnIndex = COL_ACCIONES Then Exit Sub

        ' The document type is read from the committed cell, not the pending edit, so the checks
        ' on other columns use the type as it was last saved in the row.
        Dim tipoActual As String = ObtenerValorCelda(e.RowIndex, COL_TIPODOC)

        Select Case e.ColumnIndex
            Case COL_TIPODOC
                Dim nuevoTipo As String = e.FormattedValue?.ToString()
                ' A blank or unchanged type clears the error, so the type itself is optional here.
                If String.IsNullOrWhiteSpace(nuevoTipo) OrElse nuevoTipo = tipoActual Then
                    fila.ErrorText = String.Empty
                Else
                    ' Only an exact match that resolves to an id passes. Partial text is flagged
                    ' here, although CellEndEdit may later complete it by substring search.
                    Dim idValido As String = ObtenerIdTipoDocumento(nuevoTipo.Trim())
                    If String.IsNullOrEmpty(idValido) Then
                        fila.ErrorText = "Tipo de documento no válido. Use autocompletar."
                        e.Cancel = False
                    Else
                        fila.ErrorText = String.Empty
                    End If
                End If
            Case COL_PROVEEDOR ' proveedor
                ' Provider is required only when the row already has a document type.
                If Not String.IsNullOrWhiteSpace(tipoActual) Then
                    Dim nuevoProveedor As String = e.FormattedValue?.ToString()
                    If String.IsNullOrWhiteSpace(nuevoProveedor) Then
                        fila.ErrorText = "Proveedor es requerido cuando hay tipo de documento"
                        e.Cancel = False
                    Else
                        Dim idProveedor As Integer = ObtenerIdProveedor(nuevoProveedor.Trim())
                        ' An id of 0 is taken as "not found".
                        If idProveedor = 0 Then
                            fila.ErrorText = "Proveedor no válido. Use autocompletar."
                            e.Cancel = False
                        Else
                            fila.ErrorText = String.Empty
                        End If
                    End If
                End If

            Case COL_DOCUMENTO
                If Not String.IsNullOrWhiteSpace(tipoActual) Then
                    Dim nuevoNumeroDoc As String = e.FormattedValue?.ToString()
                    If String.IsNullOrWhiteSpace(nuevoNumeroDoc) Then
                        fila.ErrorText = "Número de documento es requerido cuando hay tipo de documento"
                        e.Cancel = False
                    Else
                        ' The prefix is checked only when the current type resolves to an id and
                        ' has a prefix. ChrW(0) means the type has no prefix rule, and in that
                        ' case ErrorText is left as it was.
                        Dim idTipoDoc As String = ObtenerIdTipoDocumento(tipoActual)
                        If Not String.IsNullOrEmpty(idTipoDoc) Then
                            Dim prefijoEsperado As Char = ObtenerPrefijoTipoDocumento(idTipoDoc)
                            If prefijoEsperado <> ChrW(0) Then
                                Dim mensajeError As String = ValidarPrefijoDocumentoPorPrefijo(prefijoEsperado, nuevoNumeroDoc)
                                If Not String.IsNullOrEmpty(mensajeError) Then
                                    fila.ErrorText = mensajeError
                                    e.Cancel = False
                                Else
                                    fila.ErrorText = String.Empty
                                End If
                            End If
                        End If
                    End If
                End If


            Case COL_MONTO
                Dim nuevoMontoTexto As String = e.FormattedValue?.ToString()
                ' The exact text "0.00", which CellEndEdit writes when it clears an amount, counts
                ' as empty. Text such as "0" goes on to the parse below and gets the numeric error
                ' instead.
                If String.IsNullOrWhiteSpace(nuevoMontoTexto) OrElse nuevoMontoTexto = "0.00" Then
                    If Not String.IsNullOrWhiteSpace(tipoActual) Then
                        fila.ErrorText = "Monto es requerido cuando hay tipo de documento"
                        e.Cancel = False
                    End If
                    Exit Select
                End If

                Dim montoDecimal As Decimal
                ' Commas are removed before parsing with the current culture. In a culture with
                ' '.' as the decimal sign, "1,250.50" becomes 1250.50; where ',' is the decimal
                ' sign, "12,50" becomes 1250.
                If Decimal.TryParse(nuevoMontoTexto.Replace(",", ""), montoDecimal) AndAlso montoDecimal > 0 Then
                    ' solo validamos si tiene documento asociado
                    If String.IsNullOrWhiteSpace(tipoActual) Then
                        fila.ErrorText = "Tipo de documento es requerido cuando hay monto"
                        e.Cancel = False
                    ElseIf montoDecimal <= 0 Then
                        fila.ErrorText = "Monto debe ser mayor a cero"
                        e.Cancel = False
                    Else
                        fila.ErrorText = String.Empty
                    End If
                Else
                    fila.ErrorText = "Monto debe ser numérico y mayor a cero"
                    e.Cancel = False
                End If

            Case COL_FECHA_OP
                Dim nuevaFechaOperacion As String = e.FormattedValue?.ToString()
                ' The operation date is optional; a blank value clears the error.
                If Not String.IsNullOrWhiteSpace(nuevaFechaOperacion) Then
                    Dim fechaParseada As Date
                    If Not TryParseFechaOperacion(nuevaFechaOperacion, fechaParseada) Then
                        fila.ErrorText = "Fecha de operación no válida. Use dd/MM/yyyy."
                        e.Cancel = False
                    Else
                        fila.ErrorText = String.Empty
                    End If
                Else
                    fila.ErrorText = String.Empty
                End If

            Case COL_REFERENCIA
                ' Reference is required only when the committed operation date parses, using the
                ' same parser as the date column.
                Dim fechaOperacionActual As String = ObtenerValorCelda(e.RowIndex, COL_FECHA_OP)
                If Not String.IsNullOrWhiteSpace(fechaOperacionActual) Then
                    Dim fechaOp As Date
                    If TryParseFechaOperacion(fechaOperacionActual, fechaOp) Then
                        Dim nuevaReferencia As String = e.FormattedValue?.ToString()
                        If String.IsNullOrWhiteSpace(nuevaReferencia) Then
                            fila.ErrorText = "Referencia es requerida cuando hay fecha de operación"
                            e.Cancel = False
                        Else
                            fila.ErrorText = String.Empty
                        End If
                    End If
                End If
            Case COL_DESCRIPCION
                If Not String.IsNullOrWhiteSpace(tipoActual) Then
                    Dim nuevaDescripcion As String = e.FormattedValue?.ToString()
                    ' The placeholder text put into new rows counts as an empty description.
                    If String.IsNullOrWhiteSpace(nuevaDescripcion) OrElse nuevaDescripcion = "(Vacío - Sin documento)" Then
                        fila.ErrorText = "Descripción es requerida"
                        e.Cancel = False
                    ElseIf nuevaDescripcion.Trim().Length < 3 Then
                        fila.ErrorText = "Descripción debe tener al menos 3 caracteres"
                        e.Cancel = False
                    Else
                        fila.ErrorText = String.Empty
                    End If
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Tries the exact formats in the listed order with invariant culture, then falls back to a
    ''' general parse with the current culture. The result comes back through ByRef fecha.
    ''' </summary>
    Private Function TryParseFechaOperacion(texto As String, ByRef fecha As Date) As Boolean
        If String.IsNullOrWhiteSpace(texto) Then Return False
        Dim textoFecha As String = texto.Trim()
        ' Eight digits without separators match ddMMyyyy and six match ddMMyy; "d/M/yyyy" lets the
        ' day and month have one digit.
        Dim formatos As String() = {"dd/MM/yyyy", "d/M/yyyy", "dd-MM-yyyy", "ddMMyyyy", "ddMMyy"}
        ' Because of the current-culture fallback, any date text the user's culture understands is
        ' accepted, not only the formats listed here.
        Return Date.TryParseExact(textoFecha, formatos, CultureInfo.InvariantCulture, DateTimeStyles.None, fecha) OrElse
               Date.TryParse(textoFecha, CultureInfo.CurrentCulture, DateTimeStyles.None, fecha)
    End Function

    ''' <summary>
    ''' Returns an error message, or an empty string when the number is blank or the prefix fits.
    ''' </summary>
    Private Function ValidarPrefijoDocumentoPorPrefijo(prefijo As Char, numeroDoc As String) As String
        If String.IsNullOrWhiteSpace(numeroDoc) Then Return String.Empty

        ' Upper-casing lets a lowercase first letter pass the check.
        Dim numeroDocCompleto As String = numeroDoc.Trim().ToUpper()

        If numeroDocCompleto.Length = 0 Then Return String.Empty

        ' Solo validamos que el documento comience con la letra correcta
        Dim primerCaracter As Char = numeroDocCompleto(0)

        ' Validamos solo para facturas y boletas
        If prefijo = "F"c AndAlso primerCaracter <> "F"c Then
            ' Only an expected prefix of 'F' or 'B' can give a message; any other prefix returns
            ' empty. Example: prefix 'F' with "b001-5" becomes "B001-5", its first character 'B'
            ' is not 'F', so the factura message is returned.
            Return $"Las facturas deben comenzar con '{PREFIJO_FACTURA}'. Ejemplo: F001-123456"
        ElseIf prefijo = "B"c AndAlso primerCaracter <> "B"c Then
            Return $"Las boletas deben comenzar con '{PREFIJO_BOLETA}'. Ejemplo: B001-789012"
        End If

        Return String.Empty
    End Function


    ''' <summary>
    ''' A click on the actions column is the only way this file deletes a row. CellValidating skips
    ''' that column for the same reason.
    ''' </summary>
    Private Sub MGrid_CellContentClick(sender As Object, e As DataGridViewCellEventArgs)
        If e.RowIndex < 0 Or e.ColumnIndex < 0 Then Exit Sub

        ' Verificar si se hizo clic en la columna de acciones
        If e.ColumnIndex = COL_ACCIONES Then
            EliminarFila(e.RowIndex)
            Return
        End If
    End Sub

    Private Sub EliminarFila(rowIndex As Integer)
        ' Guards against a stale index, e.g. a row already removed before the click was handled.
        If rowIndex < 0 Or rowIndex >= MGrid.Rows.Count Then Exit Sub

        Dim fila As DataGridViewRow = MGrid.Rows(rowIndex)
        ' The grid's uncommitted new-row placeholder cannot be removed with RemoveAt.
        If fila.IsNewRow Then Exit Sub

        ' Confirmar eliminación
        Dim resultado As MsgBoxResult = MsgBox("¿Desea eliminar el registro seleccionado?", MsgBoxStyle.YesNo, "Confirmar")

        ' The grid row is removed whenever the user confirms, even if the database delete is
        ' skipped. A failed database delete keeps the row.
        If resultado = MsgBoxResult.Yes Then
            ' Si el registro existe en la base de datos, eliminarlo
            If LblNumero.Text <> "" Then
                ' The row's sequence cell, together with the header number in LblNumero,
                ' identifies the detail record in tbl_cajachicad.
                Dim idRegistro As String = ObtenerValorCelda(rowIndex, COL_SECUENCIA)
                If Not String.IsNullOrEmpty(idRegistro) Then
                    Try
                        ' Both CLng conversions are inside the Try, so non-numeric header or
                        ' sequence text ends in the Catch and keeps the row, like a failed delete.
                        ' Calculos then recalculates totals for that header.
                        DatabaseHelper.ExecuteNonQuery("DELETE FROM tbl_cajachicad WHERE id=" & CLng(LblNumero.Text) & " AND seq=" & CLng(idRegistro))
                        ' Recalcular totales después de la eliminación
                        Calculos(CInt(LblNumero.Text))
                    Catch ex As Exception
                        MessageBox.Show("Error al eliminar de la base de datos: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End Try
                End If
            End If

            ' Eliminar la fila del grid
            MGrid.Rows.RemoveAt(rowIndex)

            ' Recalcular totales visuales
            CalcularTotalesEnTiempoReal()

            ' The grid totals are recalculated before this message, whether or not a database
            ' delete took place.
            MessageBox.Show("Fila eliminada correctamente", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Sets up the editing TextBox for the column being edited: which autocomplete list it uses,
    ''' whether it is multiline, and which key handlers it gets.
    ''' </summary>
    Private Sub MGrid_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs)
        Try
            If _isLoadingData Then Exit Sub
            If MGrid.CurrentCell Is Nothing Then Exit Sub
            If Not CeldaExiste(MGrid.CurrentCell.RowIndex, MGrid.CurrentCell.ColumnIndex) Then Exit Sub

            Dim txtEdicion As TextBox = TryCast(e.Control, TextBox)
            If txtEdicion Is Nothing Then Exit Sub

            ' Keeps a reference to the active editor for use outside this handler.
            _editingTextBox = txtEdicion

            ' --- evitar acumulación de eventos ---
            RemoveHandler txtEdicion.KeyPress, AddressOf MontoTextBox_KeyPress
            ' The grid can hand back the same TextBox instance for later cells, so every handler
            ' is removed first. Removing a handler that is not attached does nothing, and each
            ' handler ends up attached at most once.
            RemoveHandler txtEdicion.KeyPress, AddressOf TextBox_KeyPress_SoloNumeros
            RemoveHandler txtEdicion.Enter, AddressOf MontoTextBox_Enter
            RemoveHandler txtEdicion.KeyDown, AddressOf TextBoxAutocomplete_KeyDown
            RemoveHandler txtEdicion.KeyUp, AddressOf TextBoxAutocomplete_KeyUp

            ' --- resetear configuración ---
            txtEdicion.AutoCompleteMode = AutoCompleteMode.None
            txtEdicion.AutoCompleteSource = AutoCompleteSource.None
            ' Cleared so that a list set for a previous column does not carry over to a column
            ' without autocomplete.
            txtEdicion.AutoCompleteCustomSource = Nothing
            ' Reset because the description column turns Multiline on for the shared editor.
            txtEdicion.Multiline = False

            Select Case MGrid.CurrentCell.ColumnIndex
                Case COL_TIPODOC ' Tipo Documento
                    ConfigurarAutocomplete(txtEdicion, _autoCompleteTipoDoc)
                    AddHandler txtEdicion.KeyDown, AddressOf TextBoxAutocomplete_KeyDown
                    AddHandler txtEdicion.KeyUp, AddressOf TextBoxAutocomplete_KeyUp

                Case COL_PROVEEDOR ' Proveedor
                    ConfigurarAutocomplete(txtEdicion, _autoCompleteProveedores)
                    AddHandler txtEdicion.KeyDown, AddressOf TextBoxAutocomplete_KeyDown
                    AddHandler txtEdicion.KeyUp, AddressOf TextBoxAutocomplete_KeyUp

                Case COL_MONTO ' Monto
                    ' Amount cells get key filtering and select-all on entry, so a new value
                    ' replaces the old one.
                    AddHandler txtEdicion.KeyPress, AddressOf MontoTextBox_KeyPress
                    AddHandler txtEdicion.Enter, AddressOf MontoTextBox_Enter
                    AddHandler txtEdicion.KeyDown, AddressOf TextBoxAutocomplete_KeyDown
                    AddHandler txtEdicion.KeyUp, AddressOf TextBoxAutocomplete_KeyUp

                Case COL_CECO ' CentroCosto
                    ' A new collection is built on every edit, so the suggestions match
                    ' _listaCentrosCosto at that moment.
                    Dim acCentroCosto As New AutoCompleteStringCollection()
                    For Each cc In _listaCentrosCosto
                        acCentroCosto.Add(cc)
                    Next
                    ConfigurarAutocomplete(txtEdicion, acCentroCosto)
                    AddHandler txtEdicion.KeyDown, AddressOf TextBoxAutocomplete_KeyDown
                    AddHandler txtEdicion.KeyUp, AddressOf TextBoxAutocomplete_KeyUp

                Case COL_DESCRIPCION ' Descripción
                    ' The KeyDown handler added below swallows Enter, so Enter does not insert a
                    ' line break in this multiline editor.
                    txtEdicion.Multiline = True
                    txtEdicion.ScrollBars = ScrollBars.Vertical
                    AddHandler txtEdicion.KeyDown, AddressOf TextBoxAutocomplete_KeyDown
                    AddHandler txtEdicion.KeyUp, AddressOf TextBoxAutocomplete_KeyUp

                Case Else
                    ' Every column gets the Enter-suppressing KeyDown handler.
                    AddHandler txtEdicion.KeyDown, AddressOf TextBoxAutocomplete_KeyDown
                    AddHandler txtEdicion.KeyUp, AddressOf TextBoxAutocomplete_KeyUp
            End Select

        Catch ex As Exception
            ' Ignorar silenciosamente errores de acceso a celdas
        End Try
    End Sub

    ''' <summary>
    ''' Assigns the given collection directly as the suggestion source and turns on
    ''' suggest-and-append.
    ''' </summary>
    Private Sub ConfigurarAutocomplete(textBox As TextBox, source As AutoCompleteStringCollection)
        textBox.AutoCompleteMode = AutoCompleteMode.SuggestAppend
        textBox.AutoCompleteSource = AutoCompleteSource.CustomSource
        textBox.AutoCompleteCustomSource = source
    End Sub

    ''' <summary>
    ''' ProcessCmdKey runs before the focused control gets the key, so Enter is caught here before
    ''' the grid applies its own move-down behaviour.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' &H100 = WM_KEYDOWN
        If msg.Msg = &H100 AndAlso keyData = Keys.Enter Then
            If MGrid IsNot Nothing AndAlso MGrid.IsCurrentCellInEditMode AndAlso Not _isLoadingData Then
                ' Row and column are taken before EndEdit, so navigation starts from the edited
                ' cell even if the commit's handlers change the grid.
                Dim filaActual As Integer = MGrid.CurrentCell.RowIndex
                Dim columnaActual As Integer = MGrid.CurrentCell.ColumnIndex
                ' _suprimirNavegacionGrid is True only while EndEdit raises the validating and
                ' end-edit events.
                _suprimirNavegacionGrid = True
                MGrid.EndEdit()
                _suprimirNavegacionGrid = False
                NavigarSiguienteCampoRequerido(filaActual, columnaActual)
                ' Returning True uses up the key, so neither the grid nor the base form acts on
                ' this Enter.
                Return True
            End If
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' Cancels Enter at the editing TextBox so it does not reach the control; ProcessCmdKey has
    ''' already handled navigation.
    ''' </summary>
    Private Sub TextBoxAutocomplete_KeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            e.Handled = True
            e.SuppressKeyPress = True
        End If
    End Sub

    Private Sub TextBoxAutocomplete_KeyUp(sender As Object, e As KeyEventArgs)
    End Sub

    ''' <summary>
    ''' Picks the next target in this order: a missing required field in the row, then the next
    ''' column in the chain, then an empty row below, and finally a newly added row.
    ''' </summary>
    Private Sub NavigarSiguienteCampoRequerido(rowIdx As Integer, colIdx As Integer)
        If rowIdx < 0 OrElse rowIdx >= MGrid.Rows.Count Then Exit Sub
        If MGrid.Rows(rowIdx).IsNewRow Then Exit Sub

        Dim colFaltante As Integer = ObtenerPrimerCampoFaltante(rowIdx, colIdx)
        If colFaltante >= 0 Then
            IrACelda(colFaltante, rowIdx)
        Else
            Dim siguienteCol As Integer = ObtenerSiguienteColumna(colIdx)
            If siguienteCol >= 0 Then
                IrACelda(siguienteCol, rowIdx)
            Else
                ' The row is left only when EsFilaValida accepts it; otherwise the cursor stays
                ' where it is.
                If Not EsFilaValida(rowIdx) Then Exit Sub

                ' Buscar una fila vacía debajo de la actual
                For i As Integer = rowIdx + 1 To MGrid.Rows.Count - 1
                    ' The search stops at the grid's new-row placeholder, which cannot be edited
                    ' through IrACelda.
                    If MGrid.Rows(i).IsNewRow Then Exit For
                    If EsFilaVacia(i) Then
                        IrACelda(COL_TIPODOC, i)
                        Exit Sub
                    End If
                Next

                ' Checks the whole grid. If an empty row exists only above the current row, no row
                ' is added and the cursor does not move.
                Dim hayFilaVacia As Boolean = MGrid.Rows.Cast(Of DataGridViewRow)().Any(Function(r) Not r.IsNewRow AndAlso EsFilaVacia(r.Index))
                If Not hayFilaVacia Then
                    ' Rows.Add puts the row before the new-row placeholder and returns its index.
                    Dim nuevaFila As Integer = MGrid.Rows.Add()
                    ' The new row gets the placeholder description, which validation treats as
                    ' empty, so it counts as blank until the user fills it in.
                    EstablecerValorCelda(nuevaFila, COL_DESCRIPCION, "(Vacío - Sin documento)")
                    IrACelda(COL_TIPODOC, nuevaFila)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Takes the column first and then the row, the reverse of the other helpers here. Errors are
    ''' ignored, so a failed move leaves the current cell as it was.
    ''' </summary>
    Private Sub IrACelda(colIdx As Integer, rowIdx As Integer)
        Try
            If Not CeldaExiste(rowIdx, colIdx) Then Exit Sub
            If MGrid.Rows(rowIdx).IsNewRow Then Exit Sub
            MGrid.CurrentCell = MGrid(colIdx, rowIdx)
            ' BeginEdit(True) selects the cell's text. For amounts, SelectAll is called again on
            ' the editor so that typing replaces the old value.
            MGrid.BeginEdit(True)
            If colIdx = COL_MONTO Then
                Dim txtMonto As TextBox = TryCast(MGrid.EditingControl, TextBox)
                If txtMonto IsNot Nothing Then txtMonto.SelectAll()
            End If
        Catch ex As Exception
            ' Ignorar silenciosamente errores de acceso a celdas
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same Enter navigation from whatever cell is current.
    ''' </summary>
    Private Sub MoverASiguienteColumna()
        If MGrid.CurrentCell Is Nothing Then Exit Sub
        NavigarSiguienteCampoRequerido(MGrid.CurrentCell.RowIndex, MGrid.CurrentCell.ColumnIndex)
    End Sub

    ''' <summary>
    ''' Returns the column that should be filled next in the row, or -1 when none is missing. A row
    ''' with no document type has no required fields.
    ''' </summary>
    Private Function ObtenerPrimerCampoFaltante(rowIndex As Integer, columnaActual As Integer) As Integer
        If rowIndex < 0 OrElse rowIndex >= MGrid.Rows.Count Then Return -1
        If MGrid.Rows(rowIndex).IsNewRow Then Return -1

        Dim tipoDoc As String = ObtenerValorCelda(rowIndex, COL_TIPODOC)
        If String.IsNullOrWhiteSpace(tipoDoc) Then Return -1

        ' Si hay fecha de operación, la referencia es requerida
        Dim fechaOperacion As String = ObtenerValorCelda(rowIndex, COL_FECHA_OP)
        Dim fechaOp As Date
        ' The reference check comes before all other columns and does not look at column position.
        ' It is skipped while the reference itself is being edited, so the cursor is not sent back
        ' to it.
        If columnaActual <> COL_REFERENCIA AndAlso Not String.IsNullOrWhiteSpace(fechaOperacion) Then
            If TryParseFechaOperacion(fechaOperacion, fechaOp) Then
                Dim referencia As String = ObtenerValorCelda(rowIndex, COL_REFERENCIA)
                If String.IsNullOrWhiteSpace(referencia) Then Return COL_REFERENCIA
            End If
        End If

        ' The array order sets the priority: document, provider, amount, description.
        Dim columnasRequeridas As Integer() = {COL_DOCUMENTO, COL_PROVEEDOR, COL_MONTO, COL_DESCRIPCION}
        For Each col As Integer In columnasRequeridas
            If col = columnaActual Then Continue For
            ' Only required columns whose index is lower than the current column's are checked.
            ' Fields further along are reached through the normal next-column chain.
            If col > columnaActual Then Continue For

            Select Case col
                Case COL_DOCUMENTO
                    If String.IsNullOrWhiteSpace(ObtenerValorCelda(rowIndex, COL_DOCUMENTO)) Then Return col
                Case COL_PROVEEDOR
                    If String.IsNullOrWhiteSpace(ObtenerValorCelda(rowIndex, COL_PROVEEDOR)) Then Return col
                Case COL_MONTO
                    Dim montoTexto As String = ObtenerValorCelda(rowIndex, COL_MONTO)
                    Dim monto As Decimal
                    ' "1,250.00" becomes 1250 and passes; "0.00", empty or non-numeric text
                    ' returns the amount column.
                    If Not Decimal.TryParse(montoTexto.Replace(",", ""), monto) OrElse monto <= 0 Then Return col
                Case COL_DESCRIPCION
                    Dim descripcionTexto As String = ObtenerValorCelda(rowIndex, COL_DESCRIPCION)
                    ' Same rule as validation: the placeholder text or fewer than three trimmed
                    ' characters counts as missing.
                    If String.IsNullOrWhiteSpace(descripcionTexto) OrElse descripcionTexto = "(Vacío - Sin documento)" OrElse descripcionTexto.Trim().Length < 3 Then Return col
            End Select
        Next

        Return -1
    End Function

    ''' <summary>
    ''' Fixed chain from type to description. Description returns -1 to mark the end of the row.
    ''' </summary>
    Private Function ObtenerSiguienteColumna(currentCol As Integer) As Integer
        Select Case currentCol
            Case COL_TIPODOC
                Return COL_DOCUMENTO
            Case COL_DOCUMENTO
                Return COL_PROVEEDOR
            Case COL_PROVEEDOR
                Return COL_MONTO
            Case COL_MONTO
                Return COL_CECO
            Case COL_CECO
                Return COL_FECHA_OP
            Case COL_FECHA_OP
                Return COL_REFERENCIA
            Case COL_REFERENCIA
                Return COL_DESCRIPCION
            Case COL_DESCRIPCION
                Return -1
            Case Else
                ' Any column outside the chain, e.g. actions or a hidden id, starts again at the
                ' document type.
                Return COL_TIPODOC
        End Select
    End Function

    ''' <summary>
    ''' Selects the whole amount when the editor gets focus, so typing replaces the value.
    ''' </summary>
    Private Sub MontoTextBox_Enter(sender As Object, e As EventArgs)
        Dim txt As TextBox = TryCast(sender, TextBox)
        If txt IsNot Nothing Then txt.SelectAll()
    End Sub


    'Sub que comprueba si los datos en la grilla son todos correctos para procesar la informacion en la base de datos
    Private Sub MGrid_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs)
        ' Runs after every cell edit, fills the hidden id columns, applies SIRE data and
        ' recalculates. Any exception is logged and not shown.
        If _isLoadingData Or e.RowIndex < 0 Or e.ColumnIndex < 0 Then Exit Sub
        If Not CeldaExiste(e.RowIndex, e.ColumnIndex) Then Exit Sub

        Try
            ' Forzar el commit de la edición actual ANTES de procesar
            If Not _isLoadingData Then
                MGrid.CommitEdit(DataGridViewDataErrorContexts.Commit)
            End If

            ' Agregar validación para monto sin tipo de documento
            Dim montoTexto As String = ObtenerValorCelda(e.RowIndex, COL_MONTO)
            Dim tipoDocumento As String = ObtenerValorCelda(e.RowIndex, COL_TIPODOC)

            ' This check runs whichever column was edited. An amount above zero with no document
            ' type is reset to "0.00".
            If Not String.IsNullOrWhiteSpace(montoTexto) AndAlso montoTexto <> "0.00" Then
                Dim montoDecimal As Decimal
                If Decimal.TryParse(montoTexto.Replace(",", ""), montoDecimal) AndAlso montoDecimal > 0 Then
                    If String.IsNullOrWhiteSpace(tipoDocumento) Then
                        EstablecerValorCelda(e.RowIndex, COL_MONTO, "0.00")  ' Restablecer el valor a 0.00
                        MessageBox.Show("No se puede ingresar monto sin tipo de documento. El monto ha sido limpiado.", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                End If
            End If

            ' Validar tipo de documento individualmente
            If e.ColumnIndex = COL_TIPODOC Then ' TIPO DOCUMENTO
                Dim tipoTexto As String = ObtenerValorCelda(e.RowIndex, COL_TIPODOC)
                If Not String.IsNullOrWhiteSpace(tipoTexto) Then
                    ' An exact match writes the id to the hidden column. Otherwise the first
                    ' cached type whose upper-cased description contains the typed text replaces
                    ' the text and the id. If nothing matches, both columns are left unchanged.
                    Dim idTipo As String = ObtenerIdTipoDocumento(tipoTexto)
                    If Not String.IsNullOrEmpty(idTipo) Then
                        EstablecerValorCelda(e.RowIndex, COL_ID_TIPODOC, idTipo) ' Actualizar columna oculta
                    Else
                        Dim textoBuscado As String = tipoTexto.ToUpper()
                        For Each tipo In _tiposDocumentoCache
                            If tipo.DescripcionUpper.Contains(textoBuscado) Then
                                EstablecerValorCelda(e.RowIndex, COL_TIPODOC, tipo.Descripcion)
                                EstablecerValorCelda(e.RowIndex, COL_ID_TIPODOC, tipo.Id)
                                Exit For
                            End If
                        Next
                    End If
                Else
                    ' Clearing the type also clears its hidden id.
                    EstablecerValorCelda(e.RowIndex, COL_ID_TIPODOC, "") ' Limpiar columna oculta
                End If
            End If

            ' Validar duplicidad del número de documento y buscar datos en SIRE si aplica
            If e.ColumnIndex = COL_DOCUMENTO Then ' NUMERO DE DOCUMENTO
                Dim numeroDoc As String = ObtenerValorCelda(e.RowIndex, COL_DOCUMENTO)
                If Not String.IsNullOrWhiteSpace(numeroDoc) Then
                    ' A duplicate number is cleared after the warning, so the SIRE lookup below
                    ' never runs for it.
                    If DocumentoDuplicado(numeroDoc, e.RowIndex) Then
                        MessageBox.Show($"El documento '{numeroDoc}' ya está registrado en esta caja o en otra caja activa.", "Documento duplicado", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        EstablecerValorCelda(e.RowIndex, COL_DOCUMENTO, "")
                    Else
                        ' Solo para tipos electrónicos: consultar la tabla SIRE
                        If EsTipoElectronico(e.RowIndex) Then
                            ' One SIRE result is used directly, several open a selection dialog,
                            ' and none shows a status-bar note.
                            Dim resultadosSIRE As List(Of SireDocumentoInfo) = BuscarDatosEnSIRE(numeroDoc)

                            Dim sireInfo As SireDocumentoInfo = Nothing

                            If resultadosSIRE.Count = 1 Then
                                ' Un solo proveedor asociado: autocompletar sin preguntar
                                sireInfo = resultadosSIRE(0)
                            ElseIf resultadosSIRE.Count > 1 Then
                                ' Múltiples proveedores (emisor + receptor): preguntar cuál es
                                Using frm As New Form() With {
                                    .Text = "SIRE: Seleccionar proveedor",
                                    .Size = New Size(560, 320),
                                    .StartPosition = FormStartPosition.CenterParent,
                                    .FormBorderStyle = FormBorderStyle.FixedDialog,
                                    .MaximizeBox = False,
                                    .MinimizeBox = False
                                }
                                    Dim lblInfo As New Label() With {
                                        .Text = $"Se encontraron {resultadosSIRE.Count} registros para '{numeroDoc}'. Seleccione:",
                                        .Dock = DockStyle.Top,
                                        .Height = 40,
                                        .Padding = New Padding(8, 8, 8, 0)
                                    }
                                    Dim lbOpciones As New ListBox() With {
                                        .Dock = DockStyle.Fill,
                                        .Font = New Font("Segoe UI", 10)
                                    }
                                    For Each op In resultadosSIRE
                                        ' Items are added in the same order as resultadosSIRE, so
                                        ' SelectedIndex maps straight back to the chosen record.
                                        lbOpciones.Items.Add($"{op.RazonSocial}  |  RUC: {op.RucProveedor}  |  S/ {Format(op.MontoTotal, "##,##0.00")}")
                                    Next

                                    Dim panelBtn As New Panel() With {.Dock = DockStyle.Bottom, .Height = 45}
                                    Dim btnAceptar As New Button() With {.Text = "✅ Aceptar", .DialogResult = DialogResult.OK, .Size = New Size(100, 30), .Left = 340, .Top = 8}
                                    Dim btnCancelar As New Button() With {.Text = "✖ Cancelar", .DialogResult = DialogResult.Cancel, .Size = New Size(100, 30), .Left = 445, .Top = 8}
                                    panelBtn.Controls.AddRange({btnAceptar, btnCancelar})
                                    ' The list is added first so it docks last and fills the space
                                    ' left between the top label and the bottom button panel.
                                    frm.Controls.AddRange({lbOpciones, lblInfo, panelBtn})
                                    frm.AcceptButton = btnAceptar
                                    frm.CancelButton = btnCancelar

                                    ' A double-click closes the modal dialog with OK, the same as
                                    ' Aceptar.
                                    AddHandler lbOpciones.DoubleClick, Sub() frm.DialogResult = DialogResult.OK

                                    ' OK with nothing selected is treated as a cancel, and nothing
                                    ' is filled in.
                                    If frm.ShowDialog(Me) = DialogResult.OK AndAlso lbOpciones.SelectedIndex >= 0 Then
                                        sireInfo = resultadosSIRE(lbOpciones.SelectedIndex)
                                    End If
                                End Using
                            Else
                                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"El documento '{numeroDoc}' no figura en SIRE. Complete los datos a mano.", MessageBoxEffects.MessageType.Warning)
                            End If

                            If sireInfo IsNot Nothing Then
                                ' Autocompletar Proveedor (si viene en el SIRE)
                                If Not String.IsNullOrWhiteSpace(sireInfo.RazonSocial) Then
                                    EstablecerValorCelda(e.RowIndex, COL_PROVEEDOR, sireInfo.RazonSocial)
                                    ' Buscar el id del proveedor en la lista
                                    Dim idProv As Integer = ObtenerIdProveedor(sireInfo.RazonSocial)
                                    ' The provider text is set even when no local id matches; in
                                    ' that case the hidden id becomes 0.
                                    EstablecerValorCelda(e.RowIndex, COL_ID_PROVEEDOR, If(idProv > 0, idProv, 0))
                                End If

                                ' Autocompletar Tipo de Documento (si viene en el SIRE)
                                If Not String.IsNullOrWhiteSpace(sireInfo.TipoCp) Then
                                    ' The SIRE document-type code is used as the hidden id only
                                    ' when it maps to a known description.
                                    Dim descTipo As String = ObtenerDescripcionTipoDocumento(sireInfo.TipoCp)
                                    If Not String.IsNullOrWhiteSpace(descTipo) Then
                                        EstablecerValorCelda(e.RowIndex, COL_TIPODOC, descTipo)
                                        EstablecerValorCelda(e.RowIndex, COL_ID_TIPODOC, sireInfo.TipoCp)
                                    End If
                                End If

                                ' Autocompletar Monto (si el monto en grilla es 0.00 o vacío)
                                If sireInfo.MontoTotal > 0 Then
                                    Dim montoActual As String = ObtenerValorCelda(e.RowIndex, COL_MONTO)
                                    Dim montoActualDecimal As Decimal
                                    ' The SIRE amount is used only when the grid amount is zero or
                                    ' does not parse, so an amount the user typed is kept.
                                    If Not Decimal.TryParse(montoActual.Replace(",", ""), montoActualDecimal) OrElse montoActualDecimal = 0 Then
                                        EstablecerValorCelda(e.RowIndex, COL_MONTO, Format(sireInfo.MontoTotal, "0.00"))
                                    End If
                                End If

                                ' Autocompletar Fecha de Operación (si la fecha en grilla está vacía)
                                If Not String.IsNullOrWhiteSpace(sireInfo.FechaEmision) Then
                                    Dim fechaActual As String = ObtenerValorCelda(e.RowIndex, COL_FECHA_OP)
                                    If String.IsNullOrWhiteSpace(fechaActual) Then
                                        Dim fechaParseada As Date
                                        If TryParseFechaOperacion(sireInfo.FechaEmision, fechaParseada) Then
                                            ' The parsed Date value is stored, not the SIRE text,
                                            ' and only when the operation date is empty.
                                            EstablecerValorCelda(e.RowIndex, COL_FECHA_OP, fechaParseada)
                                        End If
                                    End If
                                End If

                                ' Detalle (columna 10): auto-rellenar desde SIRE si está vacío
                                Dim descActual As String = ObtenerValorCelda(e.RowIndex, COL_DESCRIPCION)
                                If String.IsNullOrWhiteSpace(descActual) OrElse
                               descActual = "(Vacío - Sin documento)" Then
                                    ' The description is built from the company name, with " - "
                                    ' and the issue date added when there is one.
                                    Dim detalleSIRE As String = sireInfo.RazonSocial
                                    If Not String.IsNullOrWhiteSpace(sireInfo.FechaEmision) Then
                                        detalleSIRE &= " - " & sireInfo.FechaEmision
                                    End If
                                    EstablecerValorCelda(e.RowIndex, COL_DESCRIPCION, detalleSIRE)
                                End If

                                ' Actualizar indicador del límite 30% con el nuevo monto auto-completado
                                ActualizarIndicadorLimite()
                            End If
                        End If
                    End If
                End If
            End If

            ' Validar proveedor individualmente
            If e.ColumnIndex = COL_PROVEEDOR Then ' PROVEEDOR
                Dim proveedorTexto As String = ObtenerValorCelda(e.RowIndex, COL_PROVEEDOR)
                If Not String.IsNullOrWhiteSpace(proveedorTexto) Then
                    Dim idProveedor As Integer = ObtenerIdProveedor(proveedorTexto)
                    If idProveedor > 0 Then
                        EstablecerValorCelda(e.RowIndex, COL_ID_PROVEEDOR, idProveedor) ' Actualizar columna oculta
                    Else
                        ' Same fallback as document types: the first provider whose upper-cased
                        ' name contains the typed text replaces the text and the id.
                        Dim textoBuscado As String = proveedorTexto.ToUpper()
                        For Each proveedorItem In _listaProveedores
                            If proveedorItem.Nombre.ToUpper().Contains(textoBuscado) Then
                                EstablecerValorCelda(e.RowIndex, COL_PROVEEDOR, proveedorItem.Nombre)
                                EstablecerValorCelda(e.RowIndex, COL_ID_PROVEEDOR, proveedorItem.Id)
                                Exit For
                            End If
                        Next
                    End If
                Else
                    ' An empty provider resets the hidden id to 0.
                    EstablecerValorCelda(e.RowIndex, COL_ID_PROVEEDOR, 0)
                End If
            End If

            ' Forzar el formato del monto después de editar la celda
            If e.ColumnIndex = COL_MONTO Then
                ' Dar formato al monto después de editar
                Dim montoActual As String = ObtenerValorCelda(e.RowIndex, COL_MONTO)
                If Not String.IsNullOrWhiteSpace(montoActual) Then
                    Dim montoDecimal As Decimal
                    If Decimal.TryParse(montoActual.Replace(",", ""), montoDecimal) Then
                        ' N2 uses current-culture grouping, so "1250.5" shows as "1,250.50" in a
                        ' culture with comma grouping. That is why the parses in this file strip
                        ' commas first.
                        EstablecerValorCelda(e.RowIndex, COL_MONTO, montoDecimal.ToString("N2"))
                    Else
                        ' Text that does not parse is replaced with "0.00", which validation
                        ' treats as empty.
                        EstablecerValorCelda(e.RowIndex, COL_MONTO, "0.00")
                    End If
                End If
            End If

            ' Whole-row validation, totals and invalid-row cleanup run after every edit, in that
            ' order.
            ValidarLineaCompleta(e.RowIndex)
            CalcularTotalesEnTiempoReal()
            LimpiarFilasInvalidas()

        Catch ex As Exception
            EventLogHelper.LogError("CajaChica: error en edición de celda del grid", ex, Nothing)
        End Try
    End Sub

End Class
