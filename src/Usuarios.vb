''' <summary>
''' Lists users in LstDetalle, filtered by the id and name boxes, and lets the user add, edit or
''' export them. Buscar builds a SQL query from the filters and passes it to ModListview.ListViewLS
''' to fill the list. Editar loads the selected row into the Usuario dialog before showing it, while
''' Nuevo shows the dialog directly. Buttons are disabled during a search or export, then
''' re-enabled, and the export button is enabled only when rows exist.
''' </summary>
Public Class Usuarios

    Public Sub Buscar()
        Dim Consulta As String
        ActivaTools(False)

        Dim Filtro As String
        Filtro = ""

        If Me.TxtId.TextLength > 0 Then
            ' IIf adds " AND" only after an earlier condition. Backslashes and quotes are doubled
            ' first, then each comma becomes a quote-comma-quote, so "3,7" yields id in('3','7').
            Filtro = Filtro & IIf(Len(Filtro.Trim) > 0, " AND", "") & "  id in('" & Me.TxtId.Text.Replace("\", "\\").Replace("'", "''").Replace(",", "','") & "')"
        End If
        If Me.TxtNom.TextLength > 0 Then
            ' Spaces become % wildcards, so "ana lo" yields LIKE '%ana%lo%', matching those words
            ' in that order.
            Filtro = Filtro & IIf(Len(Filtro.Trim) > 0, " AND", "") & "  nombres LIKE '%" & Me.TxtNom.Text.Replace("\", "\\").Replace("'", "''").Replace(" ", "%") & "%'"
        End If

        Consulta = ""
        If Filtro.Trim.Length = 0 Then
            ' With no filter every user is listed; Estado 1 shows as Activo, any other value as
            ' Desactivado.
            Consulta = "select id, Nombres, Rol, case when Estado=1 then 'Activo' else 'Desactivado' end Situacion from  tbl_usuarios order by id "
        Else
            Consulta = "select id, Nombres, Rol, case when Estado=1 then 'Activo' else 'Desactivado' end Situacion  from  tbl_usuarios where " & Filtro & " order by id"
        End If

        ModListview.ListViewLS(Me.LstDetalle, Consulta, False, "", 0, -1)

        ActivaTools(True)
        ActivaToolsP(True)
    End Sub
    Public Sub Nuevo()
        Usuario.ShowDialog()
    End Sub
    Private Sub Usuarios_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub
    Private Sub Usuarios_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyData = (Keys.B Or Keys.Control) Then
            Buscar()
        End If
        If e.KeyData = (Keys.N Or Keys.Control) Then
            Nuevo()
        End If
    End Sub

    Public Sub Editar()
        ' Requires a selected row; its first column's text is the key passed to Cargar.
        Usuario.Cargar(Me.LstDetalle.SelectedItems(0).Text)
        Usuario.ShowDialog()
    End Sub
    Private Sub ActivaTools(Opcion As Boolean)
        Me.btnNuevo.Enabled = Opcion
        Me.btnExcel.Enabled = Opcion
        Me.btnBuscar.Enabled = Opcion
    End Sub
    Private Sub ActivaToolsP(Opcion As Boolean)
        ' Runs after ActivaTools(True), so it overrides the export button to follow whether the
        ' list has rows.
        If Me.LstDetalle.Items.Count > 0 Then
            Me.btnExcel.Enabled = True
        Else
            Me.btnExcel.Enabled = False
        End If
    End Sub

    Private Sub LstDetalle_DoubleClick(sender As Object, e As EventArgs) Handles LstDetalle.DoubleClick
        Editar()
    End Sub

    Private Sub Usuarios_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.LstDetalle.Dock = DockStyle.Fill
        HtmlString.FormBaccolor(Me)
    End Sub

    Private Sub CmdSalir_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub

    Private Sub LstDetalle_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LstDetalle.SelectedIndexChanged

    End Sub

    Private Sub btnNuevo_Click(sender As Object, e As EventArgs) Handles btnNuevo.Click
        Nuevo()
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        Buscar()
    End Sub

    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click
        ActivaTools(False)
        Dim sfile As String
        Dim clistview As xmlClassExport = New xmlClassExport
        ' ExportListView returns the file path that is then opened in the spreadsheet application.
        sfile = clistview.ExportListView(Me.LstDetalle)

        ExcelXmlExporter.OpenWithSpreadsheetApp(sfile)
        ActivaTools(True)
        ActivaToolsP(True)

    End Sub
End Class
