''' <summary>
''' Lists stock per warehouse and article from VW_STOCK in LstDetalle, then runs actions on the
''' selected row: Excel export, kardex PDF, movement annulment and valuation procedures. BuscarStock
''' builds an optional WHERE clause from the three filter controls and enables the Excel button only
''' when rows come back. btnExcel_Click reapplies that rule through ActivaToolsP. The row handlers
''' read cells by subitem index (0, 2, 5), so they depend on the column order of whatever query
''' filled the list.
''' </summary>
Public Class Stock

    ''' <summary>
    ''' A filter is added only when its control has text. IIf puts " AND" in front only when wherei
    ''' already holds a condition, so a warehouse plus a description gives "id_almacen in(3) AND
    ''' descripcion LIKE '%...%'".
    ''' </summary>
    Sub BuscarStock()
        Dim wherei As String = ""

        If DtAlm.Text.Trim.Length > 0 Then
            wherei = wherei & IIf(Len(wherei.Trim) > 0, " AND", "") & "  id_almacen in(" & DtAlm.SelectedValue & ")"
        End If
        If TxtId.TextLength > 0 Then
            ' Backslashes and single quotes are doubled before the article id goes inside the
            ' quoted literal.
            wherei = wherei & IIf(Len(wherei.Trim) > 0, " AND", "") & "  id_articulo in('" & TxtId.Text.Replace("\", "\\").Replace("'", "''") & "')"
        End If
        If TxtDesc.TextLength > 0 Then
            ' Spaces become % wildcards, so "tubo acero" matches descriptions with "tubo" followed
            ' anywhere later by "acero".
            wherei = wherei & IIf(Len(wherei.Trim) > 0, " AND", "") & "  descripcion LIKE '%" & TxtDesc.Text.Replace("\", "\\").Replace("'", "''").Replace(" ", "%") & "%'"
        End If

        Dim sqlgen As String
        Dim wheregen As String = ""

        wheregen = wherei
        ' The WHERE keyword is added only when at least one filter was set; with none, every row
        ' of the view is listed.
        If wheregen.Trim.Length > 0 Then wheregen = " where " & wheregen


        sqlgen = "SELECT id_almacen, Almacen,id_articulo,Descripcion,umedida,Stock_real, Stock_Comp,Stock_Dispo,c_Promedio,c_Total,'' x FROM VW_STOCK " & wheregen & " order by descripcion"
        ModListview.ListViewLS(LstDetalle, sqlgen, False, "", 0, -1)

        ' Export is offered only when the query returned rows.
        If LstDetalle.Items.Count > 0 Then
            btnExcel.Enabled = True
        Else
            btnExcel.Enabled = False
        End If

    End Sub

    Private Sub lstDetalle_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles LstDetalle.ColumnClick
        ModListview.SortMyListView(LstDetalle, e.Column, False, True, False)
    End Sub

    Private Sub ActivaTools(ByVal Opcion As Boolean)

        btnExcel.Enabled = Opcion
        btnBuscar.Enabled = Opcion

    End Sub
    ''' <summary>
    ''' Opcion is ignored; the Excel button follows the list's item count, the same rule BuscarStock
    ''' uses.
    ''' </summary>
    Private Sub ActivaToolsP(ByVal Opcion As Boolean)
        If LstDetalle.Items.Count > 0 Then
            btnExcel.Enabled = True
        Else
            btnExcel.Enabled = False
        End If
    End Sub

    Private Sub Stock_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.ToolStrip.BackColor = My.Forms.Main.DockPanel.BackColor
        ' Only warehouses with estado=1 are loaded; their id values become the SelectedValue used
        ' in BuscarStock.
        Conexion.Cargar_Combo(DtAlm, "select id,descripcion from tbl_almacenes where estado=1")
        LstDetalle.Dock = DockStyle.Fill
        HtmlString.FormBaccolor(Me)
    End Sub
    Private Sub CmdSalir_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub
    Private Sub Stock_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub

    Private Sub mnuEliminarVale_MenuItemActivated(ByVal sender As Object, ByVal e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnuEliminarVale.MenuItemActivated

        ' Only "Ingreso" rows are checked first by sp_anulavale. Any row it returns blocks
        ' annulment and is exported to an .xlsx with a GUID name under Ruta, so repeated attempts
        ' never overwrite. Values other than "Ingreso" and "Salida" do nothing.
        If LstDetalle.SelectedItems(0).SubItems(2).Text = "Ingreso" Then
            Dim dsV As New DataSet
            Dim sql As String = ""
            sql = "CALL sp_anulavale(" & LstDetalle.SelectedItems(0).Text & ", '" & LstDetalle.SelectedItems(0).SubItems(2).Text & "', " & LstDetalle.SelectedItems(0).SubItems(5).Text & ",'')"

            dsV = BDTools.CargaDS(sql)
            If dsV.Tables(0).Rows.Count > 0 Then
                MsgBox("No se puede anular el movimiento de inventario porque genera negativos en el stock")
                ExportarXML.ExportarDataSet(sql, IO.Path.Combine(Ruta, "anulacion_" &
                                  System.Guid.NewGuid.ToString & ".xlsx"), True)
            Else
                If dsV.Tables(0).Rows.Count = 0 Then
                    Dim msg = Conexion.BuscarDato("CALL Sp_AnularVoucher(" & LstDetalle.SelectedItems(0).Text & ", '" & LstDetalle.SelectedItems(0).SubItems(2).Text & "', " & LstDetalle.SelectedItems(0).SubItems(5).Text & ")", 0)
                    MsgBox(msg)
                End If
                dsV.Dispose()
            End If
        ElseIf LstDetalle.SelectedItems(0).SubItems(2).Text = "Salida" Then
            Dim msg = Conexion.BuscarDato("CALL Sp_AnularVoucher(" & LstDetalle.SelectedItems(0).Text & ", '" & LstDetalle.SelectedItems(0).SubItems(2).Text & "', " & LstDetalle.SelectedItems(0).SubItems(5).Text & ")", 0)
            MsgBox(msg)

        End If

    End Sub

    Private Sub mnuValorizarInventario_MenuItemActivated(ByVal sender As Object, ByVal e As Qios.DevSuite.Components.QMenuEventArgs) Handles mnuValorizarInventario.MenuItemActivated
        Dim sqlin As String = ""

        ' The first value returned by the procedure is shown to the user as the result message.
        sqlin = Conexion.BuscarDato("CALL sp_inventaval()", 0)
        MsgBox(sqlin)

    End Sub

    Private Sub PDF()
        Try
            Dim Ruta As String = String.Empty
            ' CInt throws on a non-numeric first cell; that error and any other are caught and
            ' shown. The viewer opens only if a file exists at the returned path.
            Ruta = PDFInvocador.PdfKardex(CInt(LstDetalle.SelectedItems(0).Text), LstDetalle.SelectedItems(0).SubItems(2).Text, Declaraciones.Ruta)
            If IO.File.Exists(Ruta) = True Then
                FormReportPDFViewer.MostrarPDF(Ruta, $"Kardex {LstDetalle.SelectedItems(0).Text} · {LstDetalle.SelectedItems(0).SubItems(2).Text}", Me.DockPanel)
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        BuscarStock()
    End Sub

    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click
        ' Both buttons stay disabled during export. Finally re-enables them even if the export
        ' throws, and ActivaToolsP then sets Excel back to match the list contents.
        ActivaTools(False)
        Try
            Dim xClassExport As New xmlClassExport
            Dim nomfile As String = xClassExport.ExportListView(LstDetalle)
            ExcelXmlExporter.OpenWithSpreadsheetApp(nomfile)
        Finally
            ActivaTools(True)
            ActivaToolsP(True)
        End Try
    End Sub

    Private Sub btnkardex_Click(sender As Object, e As EventArgs) Handles btnkardex.Click
        PDF()
    End Sub

    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        ' Without a selection nothing runs; the column 2 value is escaped the same way as the
        ' search filters.
        If LstDetalle.SelectedItems.Count = 0 Then Exit Sub
        BDTools.UpdateRegistrosC("Call sp_valorizaItem('" & LstDetalle.SelectedItems(0).SubItems(2).Text.Replace("\", "\\").Replace("'", "''") & "')")
    End Sub
End Class
