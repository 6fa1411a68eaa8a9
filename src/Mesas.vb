''' <summary>
''' Lists the rows of vw_mesas in LstDetalle, filtered by the description and id typed into TxtNom
''' and TxtId, and lets the user sort, export to a spreadsheet, and open the Mesa dialog to add or
''' edit an entry. Buscar builds the query and loads the list, then re-enables the buttons.
''' ActivaToolsP runs after each load or export and decides whether Export is available from the
''' item count. A double-click on a row, or the Nuevo button, leads to Mesa.ShowDialog.
''' </summary>
Public Class Mesas
    Public Sub Buscar()
        Dim newsql As String = ""
        ' Each filter adds " AND" only when a condition is already present, so name "ab" with id
        ' "3" gives "descripcion LIKE '%ab%' AND id in( '3')". Backslashes and single quotes are
        ' doubled so the typed text stays inside the quoted literal.
        If TxtNom.Text.Trim.Length > 0 Then
            newsql = newsql & IIf(Len(newsql.Trim) > 0, " AND", "") & "  descripcion LIKE '%" & TxtNom.Text.Replace("\", "\\").Replace("'", "''") & "%'"
        End If
        ' The whole id text becomes one quoted value inside the IN list.
        If TxtId.Text.Trim.Length > 0 Then
            newsql = newsql & IIf(Len(newsql.Trim) > 0, " AND", "") & "  id in( '" & TxtId.Text.Replace("\", "\\").Replace("'", "''") & "')"
        End If
        Dim sSQL As String = ""
        If newsql.Trim.Length = 0 Then
            sSQL = "select * from  vw_mesas order by id"
        Else
            sSQL = "select * from  vw_mesas where " & newsql & " order by id"
        End If
        ModListview.ListViewLS(LstDetalle, sSQL, False, "", 0, -1)
        Call ActivaTools(True)
        Call ActivaToolsP(True)

    End Sub


    Private Sub CmdBuscar_Click(sender As Object, e As EventArgs) Handles CmdBuscar.Click
        Call Buscar()
    End Sub

    Private Sub Mesas_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LstDetalle.Dock = DockStyle.Fill
        HtmlString.FormBaccolor(Me)
    End Sub

    Private Sub CmdSalir_Click(sender As Object, e As EventArgs) Handles CmdSalir.Click
        Me.Close()
    End Sub

    Private Sub CmdExportar_Click(sender As Object, e As EventArgs) Handles CmdExportar.Click
        ' The buttons stay disabled while the export file is written and opened.
        Call ActivaTools(False)
        Dim xmlexport As New xmlClassExport
        Dim xTempfile As String = xmlexport.ExportListView(LstDetalle)
        Call ExcelXmlExporter.OpenWithSpreadsheetApp(xTempfile)
        Call ActivaTools(True)
        Call ActivaToolsP(True)
    End Sub
    Private Sub ActivaTools(Opcion As Boolean)
        CmdNuevo.Enabled = Opcion
        CmdExportar.Enabled = Opcion
        CmdBuscar.Enabled = Opcion
        CmdSalir.Enabled = Opcion
    End Sub
    ''' <summary>
    ''' Export is enabled only when the list has at least one row, whatever Opcion holds.
    ''' </summary>
    Private Sub ActivaToolsP(Opcion As Boolean)
        If LstDetalle.Items.Count > 0 Then
            CmdExportar.Enabled = True
        Else
            CmdExportar.Enabled = False
        End If
    End Sub
    Public Sub Nuevo()
        Mesa.TxtDato1.Text = ""
        ' Nuevo clears TxtDato1 and sets Tag to "Nuevo", while Editar calls Cargar instead.
        Mesa.Tag = "Nuevo"
        Mesa.ShowDialog()
    End Sub


    Private Sub LstDetalle_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles LstDetalle.ColumnClick
        ModListview.SortMyListView(LstDetalle, e.Column, False, True, False)
    End Sub

    Private Sub LstDetalle_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles LstDetalle.MouseDoubleClick
        Me.Editar()
    End Sub
    Public Sub Editar()
        ' The first column's text of the first selected row is the key passed to Cargar.
        Mesa.Cargar(LstDetalle.SelectedItems(0).Text)
        Mesa.ShowDialog()
    End Sub

    Private Sub CmdNuevo_Click(sender As Object, e As EventArgs) Handles CmdNuevo.Click
        Call Nuevo()
    End Sub
End Class
