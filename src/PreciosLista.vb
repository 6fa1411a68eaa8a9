''' <summary>
''' Lists and edits the detail rows of a price list in the DgList grid. Buscar and exportar build
''' the same filter from the list combo and the code and description boxes, then read
''' vw_listapreciosd: Buscar fills the grid and exportar writes an .xlsx file. Typing a code in
''' column 1 inserts a row into tbl_listadepreciosdn after checking the article master and
''' duplicates. Editing price, discount or column 10 recomputes the net and discounted values with
''' FactorIGV and writes an update. The grid's column order (0 list id, 1 code, 2 description, 3
''' unit, 4 valv, 5 igv, 6 price, 7 discount, 8 valvd, 9 preciod, 10 c_promedio, 11 margen) is
''' shared by every method here.
''' </summary>
Public Class PreciosLista
    ''' <summary>
    ''' Doubles each backslash and single quote so the value can sit inside a quoted SQL literal, so
    ''' O'NEIL becomes O''NEIL; Nothing gives an empty string.
    ''' </summary>
    Private Function TextoSQL(Valor As Object) As String
        Return Convert.ToString(Valor).Replace("\", "\\").Replace("'", "''")
    End Function

    Sub exportar()
        Dim sSQL As String
        Dim Filtrar As String = ""
        Dim FiltroArray() As String = Nothing
        'Opcion Id_Lista
        If Len(Trim(DtLp.Text)) > 0 Then
            ' Every fragment starts and ends with a space, so the "AND" joins them cleanly, as in
            ' " Id in('3') AND Id_Articulo like '%AB%' ". The test reads the combo's Text, but the
            ' condition uses its SelectedValue.
            Filtrar = Filtrar & IIf(Len(Filtrar.Trim) > 0, "AND", "") & " Id in('" & DtLp.SelectedValue & "') "
        End If
        If Len(Trim(TxtId.Text)) > 0 Then
            ' The typed text is uppercased and wrapped in % so any code containing it matches.
            Filtrar = Filtrar & IIf(Len(Filtrar.Trim) > 0, "AND", "") & " Id_Articulo like '%" & TextoSQL(TxtId.Text.ToUpper) & "%' "
        End If
        If Len(Trim(TxtArticulo.Text)) > 0 Then
            Filtrar = Filtrar & IIf(Len(Filtrar.Trim) > 0, "AND", "") & " Descripcion like '%" & TextoSQL(TxtArticulo.Text.ToUpper) & "%' "
        End If
        ' With no filter the where clause is dropped and the whole view is read.
        sSQL = "select * from vw_listapreciosd" & IIf(Len(Filtrar.Trim) > 0, " where " & Filtrar, "")
        ' A new GUID in the file name keeps repeated exports in the temporary folder from
        ' overwriting each other.
        ExportarXML.ExportarDataSet(sSQL, RutaSunatTempo & "\ListaPrecios-" & GenerateGUID() & ".xlsx", True)
    End Sub
    ''' <summary>
    ''' Builds the same filter as exportar, so a change to one should be mirrored in the other.
    ''' </summary>
    Sub Buscar()
        Dim sSQL As String
        Dim Filtrar As String = ""
        Dim FiltroArray() As String = Nothing
        'Opcion Id_Lista
        If Len(Trim(DtLp.Text)) > 0 Then
            Filtrar = Filtrar & IIf(Len(Filtrar.Trim) > 0, "AND", "") & " Id in('" & DtLp.SelectedValue & "') "
        End If
        If Len(Trim(TxtId.Text)) > 0 Then
            Filtrar = Filtrar & IIf(Len(Filtrar.Trim) > 0, "AND", "") & " Id_Articulo like '%" & TextoSQL(TxtId.Text.ToUpper) & "%' "
        End If
        If Len(Trim(TxtArticulo.Text)) > 0 Then
            Filtrar = Filtrar & IIf(Len(Filtrar.Trim) > 0, "AND", "") & " Descripcion like '%" & TextoSQL(TxtArticulo.Text.ToUpper) & "%' "
        End If
        sSQL = "select * from vw_listapreciosd" & IIf(Len(Filtrar.Trim) > 0, " where " & Filtrar, "")
        Dim dsa As New DataSet
        dsa = CargaDS(sSQL)
        ' The grid is cleared first so repeated searches replace the rows instead of adding to
        ' them.
        DgList.Rows.Clear()
        For i As Integer = 0 To dsa.Tables(0).Rows.Count - 1
            ' Values are added as formatted text in grid column order; "##,#00.00000" keeps five
            ' decimals and at least two integer digits, so 2.36 shows as "02.36000".
            DgList.Rows.Add(dsa.Tables(0).Rows(i)("Id"),
                         dsa.Tables(0).Rows(i)("Id_Articulo").ToString, dsa.Tables(0).Rows(i)("Descripcion").ToString, dsa.Tables(0).Rows(i)("UMedida").ToString, Format(CDbl(dsa.Tables(0).Rows(i)("Valv")), "##,#00.00000"), Format(CDbl(dsa.Tables(0).Rows(i)("Igv")), "##,#00.00000"), Format(CDbl(dsa.Tables(0).Rows(i)("Precio")), "##,#00.00000"), Format(CDbl(dsa.Tables(0).Rows(i)("dscto")), "##,#00.00000"), Format(CDbl(dsa.Tables(0).Rows(i)("Valvd")), "##,#00.00000"), Format(CDbl(dsa.Tables(0).Rows(i)("preciod")), "##,#00.00000"), Format(CDbl(dsa.Tables(0).Rows(i)("c_promedio")), "##,#00.00000"), Format(CDbl(dsa.Tables(0).Rows(i)("margen")), "percent"))
        Next
        ' "N2" only affects numeric cell values, so it shows on the Doubles that
        ' DgList_CellEndEdit writes, not on the text loaded above.
        DgList.Columns(4).DefaultCellStyle.Format = "N2"
        DgList.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        DgList.Columns(5).DefaultCellStyle.Format = "N2"
        DgList.Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        DgList.Columns(6).DefaultCellStyle.Format = "N2"
        DgList.Columns(6).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        DgList.Columns(7).DefaultCellStyle.Format = "N2"
        DgList.Columns(7).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        DgList.Columns(8).DefaultCellStyle.Format = "N2"
        DgList.Columns(8).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        DgList.Columns(9).DefaultCellStyle.Format = "N2"
        DgList.Columns(9).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        ' Colours the price and discount columns, the two that DgList_CellEndEdit reads as typed
        ' input.
        DgList.Columns(6).DefaultCellStyle.BackColor = Color.Yellow
        DgList.Columns(7).DefaultCellStyle.BackColor = Color.SteelBlue
        DgList.Columns(10).DefaultCellStyle.Format = "N2"
        DgList.Columns(10).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        DgList.Columns(11).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight


    End Sub

    Private Sub PreciosLista_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub

    Private Sub PreciosLista_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Only active list headers are offered, newest first, each shown as "id - description from
        ' to". DgList_CellEndEdit relies on that leading id.
        Cargar_Combo(DtLp, "select id, concat(id,' - ',descripcion,' ', Desde, ' al ' , hasta) Descripcion from tbl_listapreciosh where estado=1 order by id desc")
        DgList.Dock = DockStyle.Fill
        FormBaccolor(Me)
        ' A positive ListaPrecios preselects that list; otherwise the active list marked
        ' id_master=1 is chosen, with 0 when none is found.
        If ListaPrecios > 0 Then
            DtLp.SelectedValue = ListaPrecios
        Else
            DtLp.SelectedValue = BuscarDato("select id from tbl_listapreciosh where id_master=1 and estado=1", 0)
        End If
    End Sub

    ''' <summary>
    ''' Buttons are disabled while the edit is handled and restored in Finally even if a query or
    ''' conversion throws.
    ''' </summary>
    Private Sub DgList_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles DgList.CellEndEdit
        Try
            ActivaTools(False)
            Dim sSQL As String
            Dim Factor As Double = 0
            If e.ColumnIndex = 1 Then
                ' A code typed in the grid's new row: under Mono that row is committed only after
                ' this event, and until then its cells read empty, so the code is taken once it is.
                If DgList.Rows(e.RowIndex).IsNewRow Then BeginInvoke(Sub() DgList_CellEndEdit(sender, e)) : Exit Sub
                Dim partesLista() As String
                ' The list id is the text before the first "-" of the combo entry, so "12 -
                ' GENERAL ..." gives "12 ".
                partesLista = Split(DtLp.Text, "-")
                ' A code already present in this list is rejected before the article master is
                ' consulted.
                If VerificarRegistro("select id from tbl_listadepreciosdn where id_articulo='" & TextoSQL(DgList.Rows(e.RowIndex).Cells(1).Value) & "' and id=" & partesLista(0) & "") = False Then

                    Dim dsa As New DataSet
                    ' Description and unit come from the article master; an empty result means the
                    ' code is unknown.
                    dsa = CargaDS("select descripcion,umedida from vw_articulos where id='" & TextoSQL(DgList.Rows(e.RowIndex).Cells(1).Value) & "'")
                    If dsa.Tables(0).Rows.Count > 0 Then
                        ' A new row starts at zero values with the current IGV rate. Column 10 is
                        ' set to 1.
                        DgList.Rows(e.RowIndex).Cells(0).Value = partesLista(0)
                        DgList.Rows(e.RowIndex).Cells(2).Value = dsa.Tables(0).Rows(0)(0).ToString.Trim
                        DgList.Rows(e.RowIndex).Cells(3).Value = dsa.Tables(0).Rows(0)(1).ToString.Trim
                        DgList.Rows(e.RowIndex).Cells(4).Value = 0
                        DgList.Rows(e.RowIndex).Cells(5).Value = FactorIGV
                        ' Price and discount are typed into; they hold text like the rows Buscar
                        ' loads, because Mono parses a typed value by the type of the cell's current
                        ' value, and an Integer 0 would refuse a price such as 2.36.
                        DgList.Rows(e.RowIndex).Cells(6).Value = "0"
                        DgList.Rows(e.RowIndex).Cells(7).Value = "0"
                        DgList.Rows(e.RowIndex).Cells(8).Value = 0
                        DgList.Rows(e.RowIndex).Cells(9).Value = 0
                        DgList.Rows(e.RowIndex).Cells(10).Value = 1
                        ' The insert is positional: list id, code, valv, precio, igv, dscto,
                        ' valvd, preciod, then 1 and 0, so it must follow the table's column
                        ' order. Because column 1 was edited, the recompute block below is
                        ' skipped.
                        BDTools.UpdateRegistrosS("insert into tbl_listadepreciosdn values(" & CInt(DgList.Rows(e.RowIndex).Cells(0).Value) & ",'" & TextoSQL(DgList.Rows(e.RowIndex).Cells(1).Value) & "'," & CDbl(DgList.Rows(e.RowIndex).Cells(4).Value) & "," & CDbl(DgList.Rows(e.RowIndex).Cells(6).Value) & "," & CDbl(DgList.Rows(e.RowIndex).Cells(5).Value) & "," & CDbl(DgList.Rows(e.RowIndex).Cells(7).Value) & "," & CDbl(DgList.Rows(e.RowIndex).Cells(8).Value) & "," & CDbl(DgList.Rows(e.RowIndex).Cells(9).Value) & ",1,0)")
                    Else
                        ' The row the user typed is removed so no unknown code stays in the grid.
                        DgList.Rows.RemoveAt(e.RowIndex)
                        MsgBox("Este código no existe en la maestra", vbInformation + vbOKOnly, "COMERCIAL ANDES")
                        Exit Sub
                    End If
                    dsa.Dispose()
                Else
                    DgList.Rows.RemoveAt(e.RowIndex)
                    MsgBox("Este código ya esta ingresado en la lista", vbInformation + vbOKOnly, "COMERCIAL ANDES")
                    Exit Sub
                End If
            End If
            ' The IGV rate is a percentage, so 18 gives a factor of 1.18.
            Factor = 1 + FactorIGV / 100

            DgList.Rows(e.RowIndex).Cells(5).Value = FactorIGV
            ' An edit in column 10 skips both price branches and only recomputes the discount and
            ' saves.
            If e.ColumnIndex = 6 Or e.ColumnIndex = 7 Or e.ColumnIndex = 10 Then
                ' The sale value is recomputed only when the price column itself is edited, so a
                ' price of 0 gives a sale value of 0. A negative price is reset to 0, and its sale
                ' value with it.
                If CDbl(DgList.Rows(e.RowIndex).Cells(6).Value) >= 0 And e.ColumnIndex = 6 Then
                    ' Sale value is price without tax: 2.36 / 1.18 = 2.00.
                    DgList.Rows(e.RowIndex).Cells(4).Value = CDbl(DgList.Rows(e.RowIndex).Cells(6).Value) / Factor
                ElseIf (CDbl(DgList.Rows(e.RowIndex).Cells(6).Value) < 0 And e.ColumnIndex = 6) Then
                    DgList.Rows(e.RowIndex).Cells(6).Value = "0"
                    DgList.Rows(e.RowIndex).Cells(4).Value = 0
                    MsgBox("Ingrese un número correcto", vbInformation, "Nano Invoice")
                End If
                Dim Descuento As Double = CDbl(DgList.Rows(e.RowIndex).Cells(7).Value)
                ' Only a discount above 0 and up to 100 is applied: price 2.36 with 10 gives
                ' preciod 2.124 and valvd 1.80. Any other value, including 0, resets the discount
                ' and zeroes both discounted values.
                If Descuento > 0 And Descuento <= 100 Then
                    DgList.Rows(e.RowIndex).Cells(9).Value = CDbl(DgList.Rows(e.RowIndex).Cells(6).Value) - (CDbl(DgList.Rows(e.RowIndex).Cells(6).Value) * (Descuento / 100))
                    DgList.Rows(e.RowIndex).Cells(8).Value = CDbl(DgList.Rows(e.RowIndex).Cells(9).Value) / Factor
                Else
                    DgList.Rows(e.RowIndex).Cells(7).Value = "0"
                    DgList.Rows(e.RowIndex).Cells(9).Value = 0
                    DgList.Rows(e.RowIndex).Cells(8).Value = 0
                End If
                ' Invariant culture keeps the decimal separator a dot whatever the machine locale,
                ' and "###00.00000" writes 1.8 as "01.80000". The row is found by list id and
                ' code.
                sSQL = "update tbl_listadepreciosdn set igv=" & CDbl(DgList.Rows(e.RowIndex).Cells(5).Value).ToString(Globalization.CultureInfo.InvariantCulture) & ",valv=" & CDbl(DgList.Rows(e.RowIndex).Cells(4).Value).ToString("###00.00000", Globalization.CultureInfo.InvariantCulture) & ",precio=" & CDbl(DgList.Rows(e.RowIndex).Cells(6).Value).ToString("###00.00000", Globalization.CultureInfo.InvariantCulture) & ",dscto=" & CDbl(DgList.Rows(e.RowIndex).Cells(7).Value).ToString(Globalization.CultureInfo.InvariantCulture) & ",valvd=" & CDbl(DgList.Rows(e.RowIndex).Cells(8).Value).ToString("###00.00000", Globalization.CultureInfo.InvariantCulture) & ",preciod=" & CDbl(DgList.Rows(e.RowIndex).Cells(9).Value).ToString("###00.00000", Globalization.CultureInfo.InvariantCulture) & " where id=" & DgList.Rows(e.RowIndex).Cells(0).Value & " and id_articulo='" & TextoSQL(DgList.Rows(e.RowIndex).Cells(1).Value) & "'"
                BDTools.UpdateRegistrosS(sSQL)
            End If
        Catch ex As Exception
            ' Any failure, such as a non-numeric price that CDbl rejects, is only shown to the
            ' user; nothing is rolled back.
            MsgBox(ex.Message)
        Finally
            ' Both buttons are enabled first, then Excel is set again by whether the grid has
            ' rows.
            ActivaTools(True)
            ActivaToolsP(True)
        End Try
    End Sub

    Private Sub ActivaTools(Opcion As Boolean)
        btnExcel.Enabled = Opcion
        btnBuscar.Enabled = Opcion
    End Sub
    ''' <summary>
    ''' Enables Excel exactly when the grid has at least one row.
    ''' </summary>
    Private Sub ActivaToolsP(Opcion As Boolean)
        If DgList.RowCount > 0 Then
            btnExcel.Enabled = True
        Else
            btnExcel.Enabled = False
        End If
    End Sub

    Private Sub btnNuevo_Click(sender As Object, e As EventArgs) Handles btnNuevo.Click
        Precios.ShowDialog()
    End Sub

    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click
        ' Disables the buttons while the export runs, then re-enables Excel only if the grid has
        ' rows.
        ActivaTools(False)
        exportar()
        ActivaTools(True)
        ActivaToolsP(True)
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        ' Disables the buttons while the search runs, then re-enables Excel only if the grid has
        ' rows.
        ActivaTools(False)
        Buscar()
        ActivaTools(True)
        ActivaToolsP(True)
    End Sub

    Private Sub DgList_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DgList.CellContentClick

    End Sub
End Class
