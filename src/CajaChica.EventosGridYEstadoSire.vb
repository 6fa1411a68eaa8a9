Imports MetroFramework
Imports MySql.Data.MySqlClient
Imports System.Windows.Forms

Partial Public Class CajaChica
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

#Region "===== TIPOS DE DOCUMENTO - CACHÉ ====="

#End Region

#Region "=========== Varibles ======================"
#End Region

#Region "===== MetroGrid  ======"

    Private Sub MGrid_CellEnter(sender As Object, e As DataGridViewCellEventArgs)
        If (e.RowIndex >= 0 And e.ColumnIndex >= 0) Then

            ' Saltar columna ACCIONES (botón de eliminar)
            If e.ColumnIndex = COL_ACCIONES Then Return

            Dim cell As DataGridViewCell = MGrid.Rows(e.RowIndex).Cells(e.ColumnIndex)

            ' Verificar que la celda no sea null y que no sea ReadOnly
            If cell IsNot Nothing AndAlso Not cell.ReadOnly Then



                ' Solo entrar en modo edición si no está ya en modo edición
                If Not cell.IsInEditMode AndAlso _navegacionAutomatica Then

                    ' Entrar en modo edición
                    MGrid.BeginEdit(False)

                    ' Seleccionar todo automáticamente
                    If e.ColumnIndex = COL_MONTO Then
                        Dim ctl = MGrid.EditingControl
                        If ctl IsNot Nothing AndAlso TypeOf ctl Is TextBox Then
                            DirectCast(ctl, TextBox).SelectAll()
                        End If
                    End If

                    ' ✅ Limpiar texto placeholder al entrar en Descripcion
                    If e.ColumnIndex = COL_DESCRIPCION Then ' COL_DESCRIPCION
                        Dim ctl = MGrid.EditingControl
                        If ctl IsNot Nothing AndAlso TypeOf ctl Is TextBox Then
                            Dim txtBox = DirectCast(ctl, TextBox)
                            ' The placeholder must match the literal used in validation, insertion
                            ' and RowsAdded, or it will not be cleared.
                            If txtBox.Text = "(Vacío - Sin documento)" Then
                                txtBox.Text = ""
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub MGrid_CellLeave(sender As Object, e As DataGridViewCellEventArgs)
        ' Evitar procesamiento durante carga o en headers
        If _isLoadingData Or e.ColumnIndex < 0 Or e.RowIndex < 0 Then Return

        '=====Manejo tipo de documento
        If e.ColumnIndex = COL_TIPODOC Then
            Dim tipoDocumentoIngresado As String = ObtenerValorCelda(e.RowIndex, COL_TIPODOC)

            If Not String.IsNullOrWhiteSpace(tipoDocumentoIngresado) Then
                ' Buscar ID en caché
                Dim tdId = ObtenerIdTipoDocumento(tipoDocumentoIngresado)

                ' An empty id means no exact match. The first cache entry whose description
                ' contains the typed text, in cache order, is then used. With no match at all,
                ' column 2 keeps its previous value.
                If String.IsNullOrEmpty(tdId) Then
                    ' No encontrado, buscar coincidencia parcial
                    Dim tdBuscado = tipoDocumentoIngresado.ToUpper()

                    For Each td In _tiposDocumentoCache
                        If td.DescripcionUpper.Contains(tdBuscado) Then
                            EstablecerValorCelda(e.RowIndex, COL_TIPODOC, td.Descripcion)
                            EstablecerValorCelda(e.RowIndex, COL_ID_TIPODOC, td.Id)
                            Exit For
                        End If
                    Next
                Else
                    ' Encontrado, establecer ID
                    EstablecerValorCelda(e.RowIndex, COL_ID_TIPODOC, tdId)
                End If
            Else
                ' Vacío, limpiar ID
                EstablecerValorCelda(e.RowIndex, COL_ID_TIPODOC, "")
            End If
        End If

        ' ===== Manejo Proveedor =====
        If e.ColumnIndex = COL_PROVEEDOR Then
            Dim proveedorIngresado As String = ObtenerValorCelda(e.RowIndex, COL_PROVEEDOR)
            If Not String.IsNullOrWhiteSpace(proveedorIngresado) Then
                ' Buscar ID en caché
                Dim provId = ObtenerIdProveedor(proveedorIngresado)
                ' An id of 0 means no exact match, and the first provider whose name contains the
                ' text wins. With no match at all, column 4 is left unchanged.
                If provId = 0 Then
                    ' No encontrado, buscar coincidencia parcial
                    Dim provBuscado = proveedorIngresado.ToUpper()
                    For Each prov In _listaProveedores
                        If prov.Nombre.ToUpper().Contains(provBuscado) Then
                            EstablecerValorCelda(e.RowIndex, COL_PROVEEDOR, prov.Nombre)
                            EstablecerValorCelda(e.RowIndex, COL_ID_PROVEEDOR, prov.Id)
                            Exit For
                        End If
                    Next
                Else
                    ' Encontrado, establecer ID
                    EstablecerValorCelda(e.RowIndex, COL_ID_PROVEEDOR, provId)
                End If
            Else
                ' Vacío, limpiar ID
                EstablecerValorCelda(e.RowIndex, COL_ID_PROVEEDOR, 0)

            End If
        End If
    End Sub

    Private Sub ValidarLineaCompleta(rowIndex As Integer)
        ' Validación de rango
        If rowIndex < 0 Or rowIndex >= MGrid.Rows.Count Then Return

        Dim row As DataGridViewRow = MGrid.Rows(rowIndex)
        If row.IsNewRow Then Return

        Dim tieneTipoDocumento As String = ObtenerValorCelda(rowIndex, COL_TIPODOC)
        ' A line counts as active only when column 1 has text.
        Dim lineaActivada As Boolean = Not String.IsNullOrWhiteSpace(tieneTipoDocumento)

        ' Solo validar si la línea tiene tipo de documento (fue activada)
        If lineaActivada Then
            ' Línea ACTIVADA: validar campos obligatorios
            Dim numeroDoc As String = ObtenerValorCelda(rowIndex, COL_DOCUMENTO)
            Dim proveedor As String = ObtenerValorCelda(rowIndex, COL_PROVEEDOR)
            Dim monto As String = ObtenerValorCelda(rowIndex, COL_MONTO)
            Dim descripcion As String = ObtenerValorCelda(rowIndex, COL_DESCRIPCION)

            ' Validar campos y establecer mensaje específico
            If String.IsNullOrWhiteSpace(numeroDoc) Then
                MGrid.Rows(rowIndex).ErrorText = "Número de documento es requerido"
                Return
            End If

            If String.IsNullOrWhiteSpace(proveedor) Then
                MGrid.Rows(rowIndex).ErrorText = "Proveedor es requerido"
                Return
            End If

            Dim montoDecimal As Decimal
            ' Commas are treated as thousands separators, so "1,250.50" is read as 1250.50. Zero
            ' and negative amounts are rejected.
            If Not Decimal.TryParse(monto.Replace(",", ""), montoDecimal) OrElse montoDecimal <= 0 Then
                MGrid.Rows(rowIndex).ErrorText = "Monto debe ser mayor a cero"
                Return
            End If

            If String.IsNullOrWhiteSpace(descripcion) OrElse descripcion = "(Vacío - Sin documento)" Then
                MGrid.Rows(rowIndex).ErrorText = "Descripción es requerida"
                Return
            End If

            ' Length is counted after trimming, so "ab " fails.
            If descripcion.Trim().Length < 3 Then
                MGrid.Rows(rowIndex).ErrorText = "Descripción debe tener al menos 3 caracteres"
                Return
            End If

            ' Todos los campos válidos
            MGrid.Rows(rowIndex).ErrorText = String.Empty
        Else
            ' Línea DESACTIVADA: NO validar como obligatorio
            ' Solo prevenir contradicciones

            ' Obtener valores actuales de la fila
            Dim monto As String = ObtenerValorCelda(rowIndex, COL_MONTO)
            Dim descripcion As String = ObtenerValorCelda(rowIndex, COL_DESCRIPCION)

            ' Prevenir monto ingresado sin tipo de documento
            If Not String.IsNullOrWhiteSpace(monto) AndAlso monto <> "0.00" Then
                MGrid.Rows(rowIndex).ErrorText = "No se puede ingresar monto sin tipo de documento"
                Return
            End If

            ' Auto-corrección: descripción personalizada con fila vacía
            If descripcion <> "(Vacío - Sin documento)" Then
                EstablecerValorCelda(rowIndex, COL_DESCRIPCION, "(Vacío - Sin documento)")
                ' Aplicar estilo al placeholder
                MGrid.Rows(rowIndex).Cells(COL_DESCRIPCION).Style.ForeColor = Color.Gray
                MGrid.Rows(rowIndex).Cells(COL_DESCRIPCION).Style.Font = _fontItalic
            End If

            ' Si llegamos aquí, la fila está en estado permitido
            MGrid.Rows(rowIndex).ErrorText = String.Empty
        End If
    End Sub


    Private Sub MGrid_KeyDown(sender As Object, e As KeyEventArgs)

        Select Case e.KeyCode

            Case Keys.Enter
                ' Enter is swallowed so the grid does not move to the next row.
                e.Handled = True
                e.SuppressKeyPress = True


            Case Keys.Insert
                ' INSERT Insertar nueva fila en posición actual
                If MGrid.CurrentRow IsNot Nothing Then
                    InsertarNuevaFila(MGrid.CurrentRow.Index)
                    e.Handled = True
                End If

            Case Keys.F3
                ' F3 Copiar fila anterior
                If MGrid.CurrentRow IsNot Nothing Then
                    CopiarFilaAnterior(MGrid.CurrentRow.Index)
                    e.Handled = True
                End If

            Case Keys.Delete
                ' Solo eliminar si hay filas seleccionadas
                If MGrid.SelectedRows.Count > 0 Then
                    Dim currentRow As DataGridViewRow = MGrid.CurrentRow
                    If currentRow IsNot Nothing AndAlso Not currentRow.IsNewRow Then
                        EliminarFila(currentRow.Index)
                        e.Handled = True
                    End If
                End If

        End Select
    End Sub

    Private Sub MGrid_KeyUp(sender As Object, e As KeyEventArgs)

    End Sub


    Private Sub InsertarNuevaFila(currentRow As Integer)
        ' Clamps an index past the end to the last row.
        If currentRow >= MGrid.Rows.Count Then currentRow = MGrid.Rows.Count - 1

        ' With no current row, or when it is the new-row line, inserting at Count - 1 puts the row
        ' just above the last line. Otherwise the row goes directly below the current one.
        Dim posInsert = If(currentRow < 0 OrElse MGrid.Rows(currentRow).IsNewRow,
                          MGrid.Rows.Count - 1,
                          currentRow + 1)

        ' Inserting fires RowsAdded, which already fills the sequence and placeholder for this
        ' empty row. Below, the sequence is raised past every other grid row and the
        ' placeholder is written again.
        MGrid.Rows.Insert(posInsert, 1)



        If LblNumero.Text <> "" Then
            ' IFNULL makes the first line of a caja get 1. The query reads only saved lines, so
            ' the grid's unsaved rows are checked too.
            Dim seqMax As String = Conexion.BuscarDato("select IFNULL((SELECT max(seq) FROM tbl_cajachicad WHERE id=" & CLng(Val(LblNumero.Text)) & "),0) +1", 0)
            Dim seqSig As Integer = SafeInteger(seqMax)
            For Each r As DataGridViewRow In MGrid.Rows
                If Not r.IsNewRow AndAlso r.Index <> posInsert Then
                    seqSig = Math.Max(seqSig, SafeInteger(ObtenerValorCelda(r.Index, COL_SECUENCIA)) + 1)
                End If
            Next
            EstablecerValorCelda(posInsert, COL_SECUENCIA, seqSig) ' Columna de Secuencia
        End If

        ' Establecer Descripción por defecto
        EstablecerValorCelda(posInsert, COL_DESCRIPCION, "(Vacío - Sin documento)") ' Columna de Descripción

        ' ✅ MEJORA: Navegar a la segunda celda y entrar en modo edición
        If CeldaExiste(posInsert, COL_TIPODOC) Then
            MGrid.CurrentCell = MGrid.Rows(posInsert).Cells(COL_TIPODOC)
            MGrid.BeginEdit(True) ' ← Entra en modo edición automáticamente
        End If


    End Sub

    Private Sub CopiarFilaAnterior(currentRow As Integer)
        ' Row 0 has no previous row to copy.
        If currentRow <= 0 Or currentRow >= MGrid.Rows.Count Then Exit Sub

        Dim prevRow = currentRow - 1

        ' Copiar valores celda por celda
        For col = COL_TIPODOC To COL_DESCRIPCION
            ' Column 4 (provider id) is skipped here and derived again from the provider name.
            If col <> COL_ID_PROVEEDOR Then
                If CeldaExiste(prevRow, col) AndAlso CeldaExiste(currentRow, col) Then
                    Dim val = ObtenerValorCelda(prevRow, col)
                    EstablecerValorCelda(currentRow, col, val)
                End If
            End If
        Next

        If CeldaExiste(prevRow, COL_ID_TIPODOC) AndAlso CeldaExiste(currentRow, COL_ID_TIPODOC) Then
            Dim val = ObtenerValorCelda(prevRow, COL_ID_TIPODOC)
            EstablecerValorCelda(currentRow, COL_ID_TIPODOC, val)
        End If

        ' Tratamiento especial del proveedor
        If CeldaExiste(prevRow, COL_PROVEEDOR) AndAlso CeldaExiste(currentRow, COL_PROVEEDOR) Then
            Dim proveedorNombre = ObtenerValorCelda(prevRow, COL_PROVEEDOR)
            If Not String.IsNullOrWhiteSpace(proveedorNombre) Then
                Dim provId = ObtenerIdProveedor(proveedorNombre)
                ' When the name is not found, column 4 keeps the value the current row already
                ' had.
                If provId > 0 Then
                    EstablecerValorCelda(currentRow, COL_ID_PROVEEDOR, provId)
                End If
            End If
        End If

        If LblNumero.Text <> "" Then
            Dim seqMax As String = Conexion.BuscarDato("select IFNULL((SELECT max(seq) FROM tbl_cajachicad WHERE id=" & CLng(Val(LblNumero.Text)) & "),0) +1", 0)
            EstablecerValorCelda(currentRow, COL_SECUENCIA, seqMax) ' Columna de Secuencia
        End If


        ' ✅ MEJORA: Navegar a la segunda celda y entrar en modo edición
        If CeldaExiste(currentRow, COL_TIPODOC) Then
            MGrid.CurrentCell = MGrid.Rows(currentRow).Cells(COL_TIPODOC)
            MGrid.BeginEdit(True) ' ← Entra en modo edición automáticamente
        End If

    End Sub

    Private Sub MGrid_RowPostPaint(sender As Object, e As DataGridViewRowPostPaintEventArgs)
        ' Dibujar indicadores de orden secuencial
        Using brush As New SolidBrush(Color.FromArgb(100, 100, 100))
            Dim numText = (e.RowIndex + 1).ToString()
            Dim stringSize = e.Graphics.MeasureString(numText, MGrid.RowHeadersDefaultCellStyle.Font)
            ' The header number is the display position, independent of the sequence in column 0.
            ' It is centred in the header width.
            Dim posX = e.RowBounds.Left + (MGrid.RowHeadersWidth - stringSize.Width) / 2
            Dim posY = e.RowBounds.Top + (e.RowBounds.Height - stringSize.Height) / 2

            e.Graphics.DrawString(numText, MGrid.RowHeadersDefaultCellStyle.Font, brush, posX, posY)
        End Using
    End Sub
    Private Sub MGrid_RowsAdded(sender As Object, e As DataGridViewRowsAddedEventArgs)
        If _isLoadingData Or LblNumero.Text = "" Then Return

        For rowIndex = e.RowIndex To e.RowIndex + e.RowCount - 1
            ' ✅ Evitar procesar la fila "New Row" (input row)
            If rowIndex >= MGrid.Rows.Count Then Continue For
            If MGrid.Rows(rowIndex).IsNewRow Then Continue For

            Dim existingSeq As String = ObtenerValorCelda(rowIndex, COL_SECUENCIA)
            ' The sequence is filled only when empty, so rows that already carry one keep it.
            If String.IsNullOrEmpty(existingSeq) Then
                Dim nextSeq As Integer = SafeInteger(Conexion.BuscarDato("select IFNULL((SELECT max(seq) FROM tbl_cajachicad WHERE id=" & CLng(Val(LblNumero.Text)) & "),0) +1", 0))
                ' The count query reads only saved lines, so it returns the same value for every
                ' row in one batch. Adding the row offset keeps them distinct: with a saved
                ' maximum of 7, three rows added together get 8, 9 and 10.
                EstablecerValorCelda(rowIndex, COL_SECUENCIA, nextSeq + (rowIndex - e.RowIndex))

                ' ========== AGREGAR: PLACEHOLDER AUTOMÁTICO ==========
                EstablecerValorCelda(rowIndex, COL_DESCRIPCION, "(Vacío - Sin documento)")


            End If

        Next

    End Sub
    Private Sub MGrid_DataError(sender As Object, e As DataGridViewDataErrorEventArgs)
        ' Suprimir cualquier mensaje de error visual
        e.ThrowException = False
        e.Cancel = False
    End Sub
    Private Sub MGrid_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs)
        ' Solo procesar si no estamos cargando datos
        If MGrid.IsCurrentCellDirty AndAlso Not _isLoadingData Then
            Try
                ' Committing on every change pushes the value at once instead of waiting for the
                ' cell to be left.
                MGrid.CommitEdit(DataGridViewDataErrorContexts.Commit)
            Catch ex As Exception
                ' Ignorar errores silenciosamente
            End Try
        End If
    End Sub

    Private Sub MGrid_RowsRemoved(sender As Object, e As DataGridViewRowsRemovedEventArgs)
        ' Cuando se eliminan filas: recalcular totales
        CalcularTotalesEnTiempoReal()
    End Sub

    Private Sub CalcularTotalesEnTiempoReal()
        If _isLoadingData Then Return

        Try
            ' CALCULAR TODOS LOS TOTALES SIMULTÁNEAMENTE

            ' TOTAL GASTO (suma de FILAS VÁLIDAS)
            Dim totalGasto As Decimal = 0
            Dim filasConMonto As Integer = 0

            For Each row As DataGridViewRow In MGrid.Rows
                If Not row.IsNewRow Then
                    ' ✅ Usar función consolidada en lugar de condiciones duplicadas
                    If EsFilaValida(row.Index) Then
                        Dim montoStr As String = ObtenerValorCelda(row.Index, COL_MONTO)
                        ' The same "0.00" text that marks an inactive line is skipped here.
                        If Not String.IsNullOrWhiteSpace(montoStr) AndAlso montoStr <> "0.00" Then
                            Dim monto As Decimal
                            If Decimal.TryParse(montoStr.Replace(",", ""), monto) Then
                                totalGasto += monto
                                filasConMonto += 1
                            End If
                        End If
                    End If
                End If
            Next

            ' Actualizar LblGasto
            LblGasto.Text = Format(totalGasto, "##,##0.00")

            ' DEVOLVER = Entregado - Gasto
            Dim entregado As Decimal
            ' If the delivered amount doesn't parse, LblDevolver keeps its previous text and
            ' colour. For example, 500 delivered and 520.50 spent gives -20.50, shown in red.
            If Decimal.TryParse(TxtEntregado.Text.Replace(",", ""), entregado) Then
                Dim devolver = entregado - totalGasto
                LblDevolver.Text = Format(devolver, "##,##0.00")

                ' COLOREAR DEVOLVER SEGÚN VALOR
                If devolver < 0 Then
                    LblDevolver.ForeColor = Color.Red
                ElseIf devolver = 0 Then
                    LblDevolver.ForeColor = Color.Green
                Else
                    LblDevolver.ForeColor = Color.Blue
                End If
            End If


        Catch ex As Exception
            ' Ignorar errores
        End Try

        ' ACTUALIZAR ESTADO DE LÍMITE MONETARIO
        ActualizarIndicadorLimite()
    End Sub
#End Region
    Private Sub MontoTextBox_KeyPress(sender As Object, e As KeyPressEventArgs)
        Dim tb As TextBox = CType(sender, TextBox)

        ' La coma se escribe como punto decimal
        If e.KeyChar = ","c Then e.KeyChar = "."c

        ' Permitir solo números, punto decimal y teclas de control
        If Not Char.IsControl(e.KeyChar) AndAlso
           Not Char.IsDigit(e.KeyChar) AndAlso
           e.KeyChar <> "."c AndAlso
           e.KeyChar <> ","c Then
            e.Handled = True
        End If

        ' Solo permitir un punto decimal
        If (e.KeyChar = "."c OrElse e.KeyChar = ","c) AndAlso
           (tb.Text.Contains(".") OrElse tb.Text.Contains(",")) Then
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox_KeyPress_SoloNumeros(sender As Object, e As KeyPressEventArgs)
        ' Control characters pass so Backspace still works.
        If Not Char.IsControl(e.KeyChar) AndAlso Not Char.IsDigit(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

#Region "===== ESTADO SIRE / SUNAT DE LOS COMPROBANTES ====="


    ''' <summary>
    ''' Pinta el estado SIRE de cada comprobante del grid comparándolo con la
    ''' propuesta registrada en <c>tbl_sire_propuesta_compras</c> (llave: tipo +
    ''' <c>serie_cdp</c> + <c>nro_cp_inicial</c>):
    '''   - Está en la propuesta: verde.
    '''   - Por su tipo (01, 03, 07, 08) debería estar y no está: rojo claro.
    '''   - Por su tipo no tiene por qué estar: color claro neutro.
    ''' Si hay estado SUNAT para el comprobante, éste prevalece (ANULADO: morado).
    ''' </summary>
    Private Sub PintarEstadoSire()
        Try
            ' An empty grid returns before the clear below, so colours from the previous run stay
            ' in _colorSire.
            If MGrid Is Nothing OrElse MGrid.Rows.Count = 0 Then Return

            ' Cleared before the query so that colours of removed or edited documents do not
            ' survive. If the query then fails, the dictionary stays empty.
            _colorSire.Clear()

            ' 1) Comprobantes registrados en la propuesta SIRE
            Dim sirePropia As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

            Try
                Dim tb As DataTable = DatabaseHelper.ExecuteQuery(
                    "SELECT tipo_cp, UPPER(TRIM(serie_cdp)) serie, CAST(nro_cp_inicial AS UNSIGNED) num " &
                    "  FROM tbl_sire_propuesta_compras " &
                    " WHERE ruc_empresa = (SELECT id FROM tbl_empresa LIMIT 1)")

                If tb IsNot Nothing Then
                    For Each rowx As DataRow In tb.Rows
                        ' The key format is "tipo|serie|num". The query upper-cases and trims the
                        ' serie and casts the number, so this side matches how the grid side is
                        ' built.
                        sirePropia.Add(String.Format("{0}|{1}|{2}",
                            Convert.ToString(rowx("tipo_cp")).Trim(),
                            Convert.ToString(rowx("serie")), Convert.ToInt64(rowx("num"))))
                    Next
                End If
            Catch ex As Exception
                EventLogHelper.LogError("CajaChica: no se pudo leer la propuesta SIRE", ex, Nothing)
                Return
            End Try

            Dim verdeClaro As Color = Color.FromArgb(&HE8, &HF5, &HE9)
            Dim naranjaClaro As Color = Color.FromArgb(&HFF, &HF3, &HE0)
            Dim rojoClaro As Color = Color.FromArgb(&HFD, &HE7, &HE7)
            Dim moradoClaro As Color = Color.FromArgb(&HED, &HDD, &HF6)

            ' 2) Recorrer TODAS las filas del grid (1 fila = 1 comprobante).

            For Each gr As DataGridViewRow In MGrid.Rows
                If gr.IsNewRow Then Continue For

                ' Column 2 holds the type id set from the cache, not the description shown in
                ' column 1.
                Dim tipo As String = ObtenerValorCelda(gr.Index, COL_ID_TIPODOC).Trim()
                Dim nroCp As String = ObtenerValorCelda(gr.Index, COL_DOCUMENTO).Trim()

                ' Fila vacia: donde no hay tipo ni numero no pintamos aun
                If tipo.Length = 0 AndAlso nroCp.Length = 0 Then Continue For

                ' Parse serie y número para compararlos con la propuesta (que los
                ' guarda separados en serie_cdp y nro_cp_inicial).
                ' Con  guion: la serie es todo lo de antes y el número es después del último guion.
                Dim serieSola As String = ""
                Dim numSolo As Long = 0
                ' Only the last dash splits serie from number. With li > 0, a leading dash or no
                ' dash leaves the serie empty, and the whole text is parsed as the number.
                Dim li As Integer = nroCp.LastIndexOf("-"c)
                If li > 0 Then
                    serieSola = nroCp.Substring(0, li).Trim().ToUpperInvariant()
                    Long.TryParse(nroCp.Substring(li + 1).Trim(), numSolo)
                Else
                    Long.TryParse(nroCp, numSolo)
                End If

                ' This key must match the propuesta keys exactly: trimmed type, upper-case serie,
                ' and the number as a Long so leading zeros drop out. For example, type 01 with
                ' "f001-00000123" becomes "01|F001|123". A number of 0 or one that won't parse
                ' never counts as present.
                Dim estaEnProp As Boolean = (numSolo > 0) AndAlso
                                            sirePropia.Contains(String.Format("{0}|{1}|{2}",
                                                                               tipo, serieSola, numSolo))
                ' Los tipos que deben estar registrados en SIRE para generar crédito
                ' deducible.
                Dim tipoConCredito As Boolean = (tipo = "01") OrElse (tipo = "03") OrElse (tipo = "07")
                ' Four types are expected in the propuesta: the three above plus 08.
                Dim deberiaEstar As Boolean = tipoConCredito OrElse (tipo = "08")

                ' Comprobante que debería figurar en SIRE y tiene serie y número
                Dim comprobaenValido As Boolean = deberiaEstar AndAlso serieSola.Length > 0 AndAlso numSolo > 0
                ' Color del resultado visual
                Dim estadoSire As Color
                ' Presence in the propuesta takes precedence over the type rule.
                If estaEnProp Then
                    estadoSire = verdeClaro
                Else
                    If comprobaenValido Then
                        estadoSire = rojoClaro
                    Else
                        estadoSire = naranjaClaro
                    End If


                End If

                Dim tooltip As String
                If estaEnProp Then
                    tooltip = "Está en la propuesta SIRE de SUNAT."
                ElseIf comprobaenValido Then
                    tooltip = "NO está en la propuesta SIRE. Sin eso no hay crédito fiscal: verifique el número o reclame al proveedor."
                Else
                    tooltip = "No figura en SIRE, pero por su tipo de documento no tiene por qué figurar."
                End If

                ' Superposición del estado SUNAT (por validación masiva) sobre el color SIRE
                Dim estadoS As String = Nothing
                ' The SUNAT state overrides the SIRE colour and tooltip. It is looked up by the
                ' full document text as typed, not by the split key. Codes outside these cases
                ' keep the SIRE result.
                If Not String.IsNullOrWhiteSpace(nroCp) AndAlso _estadoSunat.TryGetValue(nroCp, estadoS) AndAlso Not String.IsNullOrEmpty(estadoS) Then
                    Select Case estadoS
                        Case "1", "3" ' ACEPTADO por SUNAT: sí es crédito válido
                            estadoSire = verdeClaro
                            tooltip = "SUNAT: ACEPTADO (validado en línea)."
                        Case "2" ' ANULADO: no sirve ni de gasto
                            estadoSire = moradoClaro
                            tooltip = "SUNAT: ANULADO (comunicado en una baja). No usar para gasto ni crédito."
                        Case "0", "4" ' NO EXISTE / NO AUTORIZADO
                            estadoSire = rojoClaro
                            tooltip = "SUNAT: NO EXISTE / NO AUTORIZADO. Revise que la fecha de emisión y el monto total sean exactos, o reclame al proveedor."
                    End Select
                End If

                ' Guardar el color para el comprobante
                If Not String.IsNullOrWhiteSpace(nroCp) Then
                    ' Rows with the same document text share one entry, and the last row processed
                    ' wins.
                    _colorSire(nroCp) = estadoSire
                End If

                ' The tooltip goes on the document number column.
                gr.Cells(COL_DOCUMENTO).ToolTipText = tooltip
            Next

            ' One repaint after all rows are processed.
            MGrid.Invalidate()
        Catch ex As Exception
            EventLogHelper.LogError("CajaChica: no se pudo pintar el estado SIRE", ex, Nothing)
        End Try
    End Sub


    ''' <summary>
    ''' RUC (11 dígitos) del proveedor con ese nombre, desde el maestro de
    ''' proveedores. Cadena vacía si no hay RUC o no se encuentra.
    ''' </summary>
    Private Function ObtenerRucProveedorDesdeBD(nombre As String) As String
        Try
            If String.IsNullOrWhiteSpace(nombre) Then Return ""
            Dim tb As DataTable = DatabaseHelper.ExecuteQuery(
                "SELECT rfc FROM tbl_oc_proveedores " &
                "WHERE activo = 1 AND rfc IS NOT NULL AND CHAR_LENGTH(TRIM(rfc)) = 11 " &
                "  AND UPPER(TRIM(nombre)) = UPPER(TRIM(@n)) LIMIT 1",
                New MySqlParameter("@n", nombre))
            If tb IsNot Nothing AndAlso tb.Rows.Count > 0 Then
                Return Convert.ToString(tb.Rows(0)("rfc")).Trim()
            End If
        Catch ex As Exception
            EventLogHelper.LogError("CajaChica: error obteniendo RUC del proveedor", ex, Nothing)
        End Try
        ' An empty string is also returned after a query error.
        Return ""
    End Function

    ''' <summary>
    ''' Guarda el estado SUNAT del documento en el detalle de la caja visible.
    ''' </summary>
    Private Sub PersistirEstadoSunat(documento As String, estado As String)
        Try
            Dim idCaja As Integer = IdCajaActual()
            ' Without a positive caja id and a document, nothing is written. Otherwise every line
            ' of that caja with this document is updated.
            If idCaja <= 0 OrElse String.IsNullOrWhiteSpace(documento) Then Return
            DatabaseHelper.ExecuteNonQuery(
                "UPDATE tbl_cajachicad SET estado_sunat=@e, estado_sunat_fecha=NOW() " &
                "WHERE id=@id AND documento=@doc",
                New MySqlParameter("@e", estado),
                New MySqlParameter("@id", idCaja),
                New MySqlParameter("@doc", documento))
        Catch ex As Exception
            EventLogHelper.LogError("CajaChica: no se pudo persistir estado_sunat", ex, Nothing)
        End Try
    End Sub

#End Region

End Class
