''' <summary>
''' Shows one import record, identified by the Id passed to Carga, and saves its edits straight back
''' to the database as the user works. Carga fills the header controls from tbl_impoitemsh, the item
''' grid grdDetalle from tbl_impoitemsd, and the expense grid grgrid from tbl_impoitemsg, with
''' LblNro holding the record id that every later query reads. The header controls call Guardar
''' whenever they lose focus. Expense rows are upserted by sec in grgrid_CellEndEdit, which saves
''' the header first. Column positions in grgrid (0 sec, 1 concept, 2 date, 3/4 flags, 5 currency, 6
''' rate, 10 amount, 11 gross, 12 comments) are shared by the loading, editing and saving code, so
''' all of them must change together.
''' </summary>
Public Class Importaciones
    ''' <summary>
    ''' One date picker reused for every date cell in grgrid: CellClick places it over the clicked
    ''' cell, its Leave handler copies the date back, and CellLeave hides it.
    ''' </summary>
    Dim FechaGrid As New DateTimePicker
    Public Function Carga(ByVal Id As Integer)
        ' LblNro is set before the header query because every query below, and every later save,
        ' builds its WHERE clause from LblNro.Text.
        LblNro.Text = Id
        Conexion.Cargar_Combo(DtPais, "select id, descripcion from tbl_paises order by descripcion")
        'Cargar la cabecera
        Dim dtall As DataSet = New DataSet
        dtall = BDTools.CargaDS("SELECT * FROM tbl_impoitemsh WHERE id=" & LblNro.Text & "")
        If dtall.Tables(0).Rows.Count > 0 Then
            With dtall.Tables(0)
                ' When no header row exists, the labels keep whatever they held and LblNro stays
                ' at the Id given.
                LblNro.Text = .Rows(0).Item(0)
                LblProvee.Tag = .Rows(0).Item(1).ToString
                LblProvee.Text = Conexion.BuscarDato("select nombre from tbl_clientes where ruc='" & LblProvee.Tag & "'", 0)
                DtPais.SelectedValue = .Rows(0).Item(2)
                Txtbl.Text = .Rows(0).Item(3).ToString
                TxtRef1.Text = .Rows(0).Item(4).ToString
                TxtRef2.Text = .Rows(0).Item(5).ToString
                TxtTc.Text = .Rows(0).Item(6)
                ' The "#,##00.00" pattern forces at least two integer digits, so 5 shows as
                ' "05.00" and 1234.5 shows as "1,234.50".
                Lblfobme.Text = Format(.Rows(0).Item(7), "#,##00.00")
                LblGasme.Text = Format(.Rows(0).Item(8), "#,##00.00")
                LblGasmn.Text = Format(.Rows(0).Item(9), "#,##00.00")
                LblCosto.Text = Format(.Rows(0).Item(10), "#,##00.00")
                LblSunat.Text = Format(.Rows(0).Item(11), "#,##00.00")
            End With
        End If
        dtall.Dispose()

        Dim dt As DataSet = New DataSet
        dt = BDTools.CargaDS("SELECT Sec,id_articulo,Descripcion,Cantidad,FOB_ME,TOT_ME,Factor,Reparto,COSTO_N,Costo FROM (tbl_impoitemsd a INNER JOIN tbl_articulos b ON id_articulo=b.id) where a.id=" & LblNro.Text & " ORDER BY sec")
        Dim dt_c As DataSet = New DataSet
        dt_c = BDTools.CargaDS("Select * From tbl_conimportacion")
        Concepto.DataSource = dt_c.Tables(0)
        Concepto.ValueMember = "id"
        Concepto.DisplayMember = "descripcion"
        Dim dt_m As DataSet = New DataSet
        dt_m = BDTools.CargaDS("select id, descripcion from tbl_monedas")
        Moneda.DataSource = dt_m.Tables(0)
        Moneda.ValueMember = "id"
        Moneda.DisplayMember = "descripcion"
        If dt.Tables(0).Rows.Count > 0 Then
            grdDetalle.Rows.Clear()
            For Each newRow As DataRow In dt.Tables(0).Rows
                ' Each value is added as formatted text, with ten decimals kept for the unit and
                ' cost columns so the figures from the database are not rounded in the grid.
                grdDetalle.Rows.Add(newRow(0), newRow(1), newRow(2), Format(newRow(3), "#,##00.00"), Format(newRow(4), "#,##00.0000000000"), Format(newRow(5), "#,##00.0000000000"), Format(newRow(6), "#,##00.0000000000"), Format(newRow(7), "#,##00.0000000000"), Format(newRow(8), "#,##00.0000000000"), Format(newRow(9), "#,##00.0000000000"))
            Next
        End If
        dt.Dispose()
        grdDetalle.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        grdDetalle.Columns(3).DefaultCellStyle.Format = "N2"
        grdDetalle.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        grdDetalle.Columns(4).DefaultCellStyle.Format = "N2"
        grdDetalle.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

        grdDetalle.Columns(5).DefaultCellStyle.Format = "N2"
        grdDetalle.Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

        grdDetalle.Columns(6).DefaultCellStyle.Format = "N2"
        grdDetalle.Columns(6).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

        grdDetalle.Columns(7).DefaultCellStyle.Format = "N2"
        grdDetalle.Columns(7).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

        grdDetalle.Columns(8).DefaultCellStyle.Format = "N2"
        grdDetalle.Columns(8).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

        Dim dt_g As DataSet = New DataSet
        ' The SQL turns the Gasto and Inc columns into the strings 'True'/'False';
        ' grgrid_CellEndEdit compares cells 3 and 4 against "True" when saving, so both places
        ' must use the same text.
        dt_g = BDTools.CargaDS("SELECT Sec Id, id_concepto,Fecha,case when Gasto=1 then 'True' else 'False' end Gasto,case when Inc=1 then 'True' else 'False' end inc, id_moneda,tc, tipo, documento,referencia,monto,Bruto,comentarios FROM tbl_impoitemsg where id=" & LblNro.Text & " order by sec")
        If dt_g.Tables(0).Rows.Count > 0 Then
            grgrid.Rows.Clear()
            For Each newRow As DataRow In dt_g.Tables(0).Rows
                grgrid.Rows.Add(newRow(0), newRow(1), Format(newRow(2), "dd/MM/yyyy"), newRow(3), newRow(4), CInt(newRow(5)), Format(newRow(6), "#,##00.000"), newRow(7), newRow(8), newRow(9), Format(newRow(10), "#,##00.00"), Format(newRow(11), "#,##00.00"), newRow(12))
            Next
        End If
        dt_g.Dispose()

        grgrid.Columns(6).DefaultCellStyle.Format = "N2"
        grgrid.Columns(6).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        grgrid.Columns(10).DefaultCellStyle.Format = "N2"
        grgrid.Columns(10).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        grgrid.Columns(11).DefaultCellStyle.Format = "N2"
        grgrid.Columns(11).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
    End Function
    Private Function SqlTexto(ByVal valor As Object) As String
        ' Converts any value to text, then doubles backslashes and single quotes so the text can
        ' sit inside a single-quoted SQL literal without ending it early; e.g. O'Neil becomes
        ' O''Neil.
        Return Convert.ToString(valor).Replace("\", "\\").Replace("'", "''")
    End Function
    Private Sub grgrid_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles grgrid.CellClick
        Dim col = e.ColumnIndex
        ' Only the date column (index 2) opens the picker; clicks on other columns do nothing
        ' here.
        Select Case col
            Case 2
                grgrid.Controls.Add(FechaGrid)
                FechaGrid.Format = DateTimePickerFormat.Short
                Dim oRectangle As Rectangle = grgrid.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, True)
                FechaGrid.Size = New Size(oRectangle.Width, oRectangle.Height)
                FechaGrid.Location = New Point(oRectangle.X, oRectangle.Y)
                ' The picker keeps its previous value when the cell holds no valid date.
                If IsDate(grgrid.CurrentCell.Value) Then
                    FechaGrid.Value = grgrid.CurrentCell.Value
                End If
                FechaGrid.Visible = True
                ' The handler is removed before it is added so repeated clicks leave exactly one
                ' Leave subscription; otherwise each click would add another copy of the handler.
                RemoveHandler FechaGrid.Leave, AddressOf FechaGrid_Leave
                AddHandler FechaGrid.Leave, AddressOf FechaGrid_Leave
        End Select
    End Sub
    Private Sub FechaGrid_Leave(sender As Object, e As System.EventArgs)
        ' Writes to the current row rather than to the row that was clicked, so it relies on the
        ' current cell still being in the row where the picker was opened.
        grgrid.Rows(grgrid.CurrentRow.Index).Cells(2).Value = Format(FechaGrid.Value, "dd/MM/yyyy")
    End Sub
    Private Sub grgrid_CellEndEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grgrid.CellEndEdit
        ' Editing the amount (column 10) recomputes column 11 as rate (column 6) times amount;
        ' e.g. rate 3.5 and amount 100 give "350.00".
        If e.ColumnIndex = 10 Then
            grgrid.Rows(e.RowIndex).Cells(e.ColumnIndex + 1).Value = Format(grgrid.Rows(e.RowIndex).Cells(6).Value * grgrid.Rows(e.RowIndex).Cells(e.ColumnIndex).Value, "###,##00.00")
        End If
        Dim sec As Integer = 0
        ' A new row gets its sec from the larger of two sources: the database maximum for this
        ' record plus one (1 when none exists), and any sec already shown in the grid plus one.
        ' For example, a database maximum of 4 with a grid row holding 6 gives 7.
        If grgrid.Rows(e.RowIndex).Cells(0).Value Is Nothing Then
            sec = Conexion.BuscarDato("select IFNULL((SELECT max(sec) FROM tbl_impoitemsg WHERE id=" & LblNro.Text & "),0) +1 Sec", 0)
            For Each r As DataGridViewRow In grgrid.Rows
                If r.Cells(0).Value IsNot Nothing AndAlso CInt(r.Cells(0).Value) >= sec Then sec = CInt(r.Cells(0).Value) + 1
            Next
            grgrid.Rows(e.RowIndex).Cells(0).Value = sec
        Else
            sec = CInt(grgrid.Rows(e.RowIndex).Cells(0).Value)
        End If

        ' The header is upserted before the expense row. Guardar skips this when TxtTc is blank,
        ' but the expense save below still runs.
        Guardar()

        ' The row is written only once sec, concept, date and currency are all filled; until then
        ' edits stay in the grid alone.
        If grgrid.Rows(e.RowIndex).Cells(0).Value IsNot Nothing Then
            If grgrid.Rows(e.RowIndex).Cells(1).Value IsNot Nothing Then
                If grgrid.Rows(e.RowIndex).Cells(2).Value IsNot Nothing Then
                    If grgrid.Rows(e.RowIndex).Cells(5).Value IsNot Nothing Then
                        Dim mtoN As Double = 0
                        mtoN = CDbl(grgrid.Rows(e.RowIndex).Cells(10).Value)
                        ' Upsert keyed on id and sec: a new sec inserts, an existing one updates
                        ' every field except the keys. The Bruto value in column 11 is not written
                        ' here.
                        BDTools.UpdateRegistrosS("INSERT INTO tbl_impoitemsg (id, sec, id_concepto, Fecha,Gasto, Inc,id_moneda, Tc,tipo,documento,referencia, Monto, comentarios) VALUES (" & LblNro.Text & ", " & sec & ", " & CInt(grgrid.Rows(e.RowIndex).Cells(1).Value) & ", '" & Format(CDate(grgrid.Rows(e.RowIndex).Cells(2).Value.ToString()), "yyyy-MM-dd") & "', " & IIf(grgrid.Rows(e.RowIndex).Cells(3).Value = "True", 1, 0) & "," & IIf(grgrid.Rows(e.RowIndex).Cells(4).Value = "True", 1, 0) & ", " & CInt(grgrid.Rows(e.RowIndex).Cells(5).Value) & ", " & CDbl(grgrid.Rows(e.RowIndex).Cells(6).Value) & ", '" & SqlTexto(grgrid.Rows(e.RowIndex).Cells(7).Value) & "', '" & SqlTexto(grgrid.Rows(e.RowIndex).Cells(8).Value) & "','" & SqlTexto(grgrid.Rows(e.RowIndex).Cells(9).Value) & "'," & CDbl(grgrid.Rows(e.RowIndex).Cells(10).Value) & ",'" & SqlTexto(grgrid.Rows(e.RowIndex).Cells(12).Value) & "') ON DUPLICATE KEY UPDATE id_concepto=" & CInt(grgrid.Rows(e.RowIndex).Cells(1).Value) & ", Fecha='" & Format(CDate(grgrid.Rows(e.RowIndex).Cells(2).Value.ToString()), "yyyy-MM-dd") & "',Gasto=" & IIf(grgrid.Rows(e.RowIndex).Cells(3).Value = "True", 1, 0) & ", Inc=" & IIf(grgrid.Rows(e.RowIndex).Cells(4).Value = "True", 1, 0) & ",id_moneda=" & CInt(grgrid.Rows(e.RowIndex).Cells(5).Value) & ", Tc=" & CDbl(grgrid.Rows(e.RowIndex).Cells(6).Value) & ",tipo='" & SqlTexto(grgrid.Rows(e.RowIndex).Cells(7).Value) & "',documento='" & SqlTexto(grgrid.Rows(e.RowIndex).Cells(8).Value) & "',referencia='" & SqlTexto(grgrid.Rows(e.RowIndex).Cells(9).Value) & "', Monto=" & mtoN & ", comentarios='" & SqlTexto(grgrid.Rows(e.RowIndex).Cells(12).Value) & "'")
                    End If
                End If
            End If
        End If
    End Sub
    Private Sub Guardar()
        ' A blank TxtTc means no header write at all, because CDbl below needs a number.
        If TxtTc.Text.Trim = "" Then Exit Sub
        ' When no country is selected, 604 is stored. On update the text fields are uppercased and
        ' id_proveedor is left unchanged, so only an insert sets the supplier from LblProvee.Tag.
        BDTools.UpdateRegistrosS("INSERT INTO tbl_impoitemsh (id,id_proveedor,id_pais, BL,Referencia1,Referencia2, Tc) VALUES (" & LblNro.Text & ",'" & LblProvee.Tag & "', " & IIf(DtPais.SelectedValue Is Nothing, 604, DtPais.SelectedValue) & ", '" & SqlTexto(Txtbl.Text) & "', '" & SqlTexto(TxtRef1.Text) & "', '" & SqlTexto(TxtRef2.Text) & "', " & CDbl(TxtTc.Text) & ") ON DUPLICATE KEY UPDATE id_pais=  " & IIf(DtPais.SelectedValue Is Nothing, 604, DtPais.SelectedValue) & ", tc='" & CDbl(TxtTc.Text) & "', bl='" & SqlTexto(Txtbl.Text.ToUpper) & "', Referencia1='" & SqlTexto(TxtRef1.Text.ToUpper) & "',Referencia2='" & SqlTexto(TxtRef2.Text.ToUpper) & "'")
    End Sub
    Private Sub Importaciones_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Matches the toolbar colour to Main.DockPanel.
        ToolStrip.BackColor = Main.DockPanel.BackColor
    End Sub
    Private Sub Importaciones_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        Me.Dispose()
    End Sub
    Private Sub CmdGuardar_Click(sender As Object, e As EventArgs) Handles CmdGuardar.Click
        ' Runs the stored procedure for this record, then reloads every control so the results it
        ' wrote are shown, and finally displays the text it returned in the first column.
        Dim Result As String = BuscarDato("CALL sp_impoitems('" & LblNro.Text & "')", 0)
        Carga(CInt(LblNro.Text))
        MsgBox(Result)
    End Sub
    Private Sub grdDetalle_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles grdDetalle.CellEndEdit
        ' Whatever cell was edited, only FOB_ME (column 4) is written back, matched by record id
        ' and the row's sec in column 0.
        BDTools.UpdateRegistrosS("update tbl_impoitemsd set fob_me=" & CDbl(grdDetalle.Rows(e.RowIndex).Cells(4).Value) & " where id=" & LblNro.Text & " and sec=" & CInt(grdDetalle.Rows(e.RowIndex).Cells(0).Value) & "")
    End Sub
    ''' <summary>
    ''' Each header control saves the header when it loses focus; the next five handlers all route
    ''' through Guardar.
    ''' </summary>
    Private Sub TxtTc_LostFocus(sender As Object, e As EventArgs) Handles TxtTc.LostFocus
        Guardar()
    End Sub
    Private Sub DtPais_LostFocus(sender As Object, e As EventArgs) Handles DtPais.LostFocus
        Guardar()
    End Sub
    Private Sub Txtbl_LostFocus(sender As Object, e As EventArgs) Handles Txtbl.LostFocus
        Guardar()
    End Sub
    Private Sub TxtRef1_LostFocus(sender As Object, e As EventArgs) Handles TxtRef1.LostFocus
        Guardar()
    End Sub
    Private Sub TxtRef2_LostFocus(sender As Object, e As EventArgs) Handles TxtRef2.LostFocus
        Guardar()
    End Sub
    Private Sub grgrid_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles grgrid.CurrentCellDirtyStateChanged
        ' Commits the edit as soon as the cell becomes dirty, so checkbox and combo choices reach
        ' the cell value right away instead of waiting for the user to leave the cell.
        Me.grgrid.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub
    Private Sub grgrid_KeyDown(sender As Object, e As KeyEventArgs) Handles grgrid.KeyDown
        ' Delete asks for confirmation, removes the database row matched by id and the current
        ' row's sec, then drops the grid row unless it is the placeholder new row.
        If e.KeyCode = Keys.Delete Then
            Dim OPer As String
            OPer = MsgBox("Desea eliminar el registro seleccionado?", MsgBoxStyle.YesNo, "Mensaje")
            If OPer = vbYes Then
                BDTools.UpdateRegistrosC("DELETE FROM tbl_impoitemsg WHERE  id=" & LblNro.Text & " AND sec=" & CInt(grgrid.Rows(grgrid.CurrentCell.RowIndex).Cells(0).Value) & " ;")
                If Not grgrid.CurrentRow.IsNewRow Then grgrid.Rows.Remove(grgrid.CurrentRow)
            End If
        End If
    End Sub
    Private Sub grgrid_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles grgrid.CellEnter
        ' The current cell is highlighted yellow while it is active; the CellLeave handlers
        ' restore the blue selection colours.
        grgrid.CurrentCell.Style.SelectionBackColor = Color.Yellow
        grgrid.CurrentCell.Style.SelectionForeColor = Color.Black
    End Sub
    Private Sub grdDetalle_CellLeave(sender As Object, e As DataGridViewCellEventArgs) Handles grdDetalle.CellLeave
        grdDetalle.CurrentCell.Style.SelectionBackColor = Color.FromArgb(0, 122, 204)
        grdDetalle.CurrentCell.Style.SelectionForeColor = Color.White
    End Sub
    Private Sub grdDetalle_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles grdDetalle.CellEnter
        grdDetalle.CurrentCell.Style.SelectionBackColor = Color.Yellow
        grdDetalle.CurrentCell.Style.SelectionForeColor = Color.Black
    End Sub
    Private Sub grgrid_CellLeave(sender As Object, e As DataGridViewCellEventArgs) Handles grgrid.CellLeave
        grgrid.CurrentCell.Style.SelectionBackColor = Color.FromArgb(0, 122, 204)
        grgrid.CurrentCell.Style.SelectionForeColor = Color.White
        ' Hides the date picker whenever any cell is left, which pairs with CellClick showing it
        ' only over column 2.
        FechaGrid.Visible = False
        Dim Col = e.ColumnIndex
        Select Case Col
            Case 2  'formato fecha
            Case 5
                ' The chosen currency is stored in the cell's Tag, and the rate lookup below reads
                ' it back from there.
                grgrid.CurrentCell.Tag = grgrid.Rows(grgrid.CurrentCell.RowIndex).Cells(5).Value
                Select Case grgrid.Rows(grgrid.CurrentCell.RowIndex).Cells(5).Value
                    ' Currency id 1 always gets rate 1.
                    Case 1
                        grgrid.Rows(grgrid.CurrentCell.RowIndex).Cells(6).Value = 1
                    ' For TipoCambioService.MONEDA_DOLAR the rate is the compra value in tbl_tc
                    ' for that currency on the row's date (column 2), or 0 when no rate exists for
                    ' that date. Any other currency leaves column 6 as it was.
                    Case TipoCambioService.MONEDA_DOLAR
                        grgrid.Rows(grgrid.CurrentCell.RowIndex).Cells(6).Value = BuscarDato("select ifnull((select compra from tbl_tc where id_moneda =" & CInt(grgrid.CurrentCell.Tag) & " and fecha='" & Format(CDate(grgrid.Rows(grgrid.CurrentCell.RowIndex).Cells(2).Value), "yyyy-MM-dd") & "'),0)", 0)
                End Select
        End Select
    End Sub
End Class
