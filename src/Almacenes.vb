''' <summary>
''' Searches warehouse records and lists them in LstDetalle. Buscar builds an optional WHERE clause
''' from the id and description boxes, loads the query into the list, then re-enables the toolbar,
''' with Excel export enabled only when rows came back. New and double-clicked rows both open the
''' Almacen dialog, the latter after loading the selected row's id. Toolbar buttons and the Ctrl+B
''' and Ctrl+N shortcuts call the same methods.
''' </summary>
Public Class Almacenes
    Public Sub Buscar()
        Call ActivaTools(False)
        Dim Wh As String = ""
        ' Each comma in TxtId becomes a separate quoted value, so "3,7" yields id in('3','7'),
        ' after backslashes and single quotes are doubled.
        If TxtId.TextLength > 0 Then Wh = Wh & IIf(Len(Wh.Trim) > 0, " AND", "") & "  id in('" & TxtId.Text.Replace("\", "\\").Replace("'", "''").Replace(",", "','") & "')"
        ' Spaces become % wildcards, so "caja azul" matches '%caja%azul%': both words in that
        ' order with anything between.
        If TxtNom.TextLength > 0 Then Wh = Wh & IIf(Len(Wh.Trim) > 0, " AND", "") & "  descripcion LIKE '%" & TxtNom.Text.Replace("\", "\\").Replace("'", "''").Replace(" ", "%") & "%'"
        Dim Sq As String = ""
        If Wh.Trim.Length = 0 Then
            Sq = ("select * from  tbl_almacenes order by id,descripcion")
        Else
            Sq = ("select * from  tbl_almacenes where " & Wh & " order by id,descripcion")
        End If
        Call ModListview.ListViewLS(LstDetalle, Sq, False, "", 0, -1)
        Call ActivaTools(True)
        Call ActivaToolsP(True)
    End Sub
    Public Sub Nuevo()
        Almacen.Tag = "Nuevo"
        Almacen.ShowDialog()
    End Sub

    Private Sub Almacenes_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub

    Private Sub Almacenes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyData = (Keys.Control Or Keys.B) Then Buscar()
        If e.KeyData = (Keys.Control Or Keys.N) Then Nuevo()
    End Sub

    Private Sub lstDetalle_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles LstDetalle.ColumnClick
        Call SortMyListView(LstDetalle, e.Column, False, True, False)
    End Sub

    Private Sub lstDetalle_DoubleClick(sender As Object, e As EventArgs) Handles LstDetalle.DoubleClick
        ' The first selected row's text is taken as the id, and CInt throws if that text is not
        ' numeric.
        Almacen.Cargar(CInt(LstDetalle.SelectedItems.Item(0).Text))
        Almacen.ShowDialog()
    End Sub

    Private Sub CmdSalir_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub
    Private Sub ActivaTools(Opcion As Boolean)
        btnNuevo.Enabled = Opcion
        btnExcel.Enabled = Opcion
        btnBuscar.Enabled = Opcion
    End Sub
    Private Sub ActivaToolsP(Opcion As Boolean)
        ' Opcion is ignored here, so export depends only on whether the list has rows.
        If LstDetalle.Items.Count > 0 Then
            btnExcel.Enabled = True
        Else
            btnExcel.Enabled = False
        End If
    End Sub
    Private Sub Almacenes_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Keeps the current toolbar colour when the dock panel has no active pane.
        ToolStrip.BackColor = If(Main.DockPanel.ActivePane?.BackColor, ToolStrip.BackColor)
        LstDetalle.Dock = Windows.Forms.DockStyle.Fill
        HtmlString.FormBaccolor(Me)
    End Sub

    Private Sub btnNuevo_Click(sender As Object, e As EventArgs) Handles btnNuevo.Click
        Call Nuevo()
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        Call Buscar()
    End Sub

    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click
        ActivaTools(False)
        Dim Exp As New xmlClassExport
        Dim Res = Exp.ExportListView(LstDetalle)
        Call ExcelXmlExporter.OpenWithSpreadsheetApp(Res)
        ActivaTools(True)
        ActivaToolsP(True)
    End Sub
End Class
