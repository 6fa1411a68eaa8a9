''' <summary>
''' Windows form that searches the vw_camiones view by plate and description, lists the results,
''' opens the Camion dialog to edit a double-clicked row or create a new one, and exports the list
''' to a spreadsheet. Search and export disable the buttons while running, then re-enable them, and
''' export stays enabled only when the list has rows.
''' </summary>
Public Class Camiones

    Private Sub Camiones_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LstDetalle.Dock = DockStyle.Fill

    End Sub

    ''' <summary>
    ''' Doubles backslashes and single quotes so typed text stays inside a SQL literal, e.g. O'Hara
    ''' becomes O''Hara.
    ''' </summary>
    Private Shared Function EscaparSql(ByVal valor As String) As String
        Return valor.Replace("\", "\\").Replace("'", "''")
    End Function

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        ActivaTools(False)

        Dim sWhere As String
        Dim lstWhere As New List(Of String)

        If TxtPlaca.Text.Trim.Length > 0 Then
            ' Escaping runs first so the quotes added here aren't doubled: "AB1,CD2" becomes placa
            ' IN('AB1','CD2').
            Dim placaCadena As String = EscaparSql(TxtPlaca.Text.Trim()).Replace(",", "','")
            lstWhere.Add(String.Format("placa IN('{0}')", placaCadena))
        End If

        'Descripcion
        If TxtDescripcion.Text.Trim.Length > 0 Then
            lstWhere.Add(String.Format("Descripcion LIKE '%{0}%'", EscaparSql(TxtDescripcion.Text.Trim)))
        End If

        ' With no filter the clause is empty and every row is listed.
        sWhere = If(lstWhere.Count > 0, "WHERE " & String.Join(" AND ", lstWhere), "")

        Dim sQuery As String = String.Format("SELECT * FROM vw_camiones {0} ORDER BY Movilidad_id", sWhere)
        ModListview.ListViewLS(LstDetalle, sQuery, False, "", 0, -1)

        ActivaTools(True)
        ActivaToolsP(False)
    End Sub

    Private Sub ActivaTools(ByVal Opcion As Boolean)
        btnExcel.Enabled = Opcion
        btnBuscar.Enabled = Opcion
    End Sub

    Private Sub ActivaToolsP(ByVal Opcion As Boolean)

        ' The Opcion argument is ignored; only the row count decides.
        If LstDetalle.Items.Count > 0 Then btnExcel.Enabled = True Else btnExcel.Enabled = False

    End Sub

    Private Sub LstDetalle_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles LstDetalle.MouseDoubleClick
        If LstDetalle.SelectedItems.Count > 0 Then
            ' The first column must hold a numeric id; other text throws here.
            Dim id As Integer = Convert.ToInt32(LstDetalle.SelectedItems(0).Text)
            ' Uses the default Camion instance, while btnNuevo builds and disposes its own.
            Camion.CargarCamionPorId(id)
            Camion.ShowDialog()
        End If
    End Sub

    Private Sub btnNuevo_Click(sender As Object, e As EventArgs) Handles btnNuevo.Click
        Using frm As New Camion
            frm.ChkActivo.Checked = True
            frm.ShowDialog()
        End Using
    End Sub

    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click
        ActivaTools(False)

        Dim objXmlExport As New xmlClassExport
        Dim sFile As String

        '//Creamos el fichero excel
        sFile = objXmlExport.ExportListView(LstDetalle)

        '//Abrimos el fichero
        ExcelXmlExporter.OpenWithSpreadsheetApp(sFile)

        ActivaTools(True)
        ActivaToolsP(True)
    End Sub

End Class
