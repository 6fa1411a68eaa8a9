''' <summary>
''' Lists transport companies from tbl_transp_empresas in a ListView, filtered by a RUC list and a
''' fragment of the company name, and drives creating, editing, deactivating and spreadsheet export.
''' The search in btnBuscar_Click runs on load and again after each dialog closes or a deactivation
''' succeeds, so the grid reflects the latest change. Creating and editing go through the modal
''' TranspEmp form. The selected row's first column, the id, identifies the record. Buttons are
''' disabled while a search or export runs, and export is re-enabled only when the list has rows.
''' </summary>
Public Class TranspEmpresas

    Private Sub TranspEmpresas_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LstDetalle.Dock = DockStyle.Fill
        btnBuscar_Click(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Doubles backslashes and single quotes so the value can sit inside a quoted MySQL literal,
    ''' for example O'Brien becomes O''Brien.
    ''' </summary>
    Private Shared Function EscaparSql(valor As String) As String
        Return valor.Replace("\", "\\").Replace("'", "''")
    End Function

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        ActivaTools(False)

        Dim Filtro As New List(Of String)
        If TxtRUC.Text.Trim().Length > 0 Then
            ' Escaping runs before the comma replacement, so the quotes added here stay unescaped;
            ' input 201,202 yields RUC IN('201','202').
            Dim vRUC As String = EscaparSql(TxtRUC.Text.Trim()).Replace(",", "','")
            Filtro.Add(String.Format("RUC IN('{0}')", vRUC))
        End If
        If TxtRazonSocial.Text.Trim().Length > 0 Then
            Filtro.Add(String.Format("RazonSocial LIKE '%{0}%'", EscaparSql(TxtRazonSocial.Text.Trim())))
        End If

        ' Filters are joined with AND; when both boxes are empty the query has no WHERE clause and
        ' returns every company, inactive ones included.
        Dim Where As String = If(Filtro.Count > 0, "WHERE " & String.Join(" AND ", Filtro), "")
        ' id is selected first so that each ListView item's Text holds the id, which
        ' EditarSeleccionado and btnEliminar_Click parse. Razón Social comes third, at
        ' SubItems(2).
        Dim Query As String = "SELECT id, RUC, RazonSocial AS `Razón Social`, RegistroMTC AS `Registro MTC`," &
            " CASE WHEN Estado = 1 THEN 'Activo' ELSE 'Inactivo' END AS Estado " &
            String.Format("FROM tbl_transp_empresas {0} ORDER BY RazonSocial", Where)
        ModListview.ListViewLS(LstDetalle, Query, False)

        ActivaTools(True)
        ' Whatever argument is passed, btnExcel is enabled only when the search returned at least
        ' one row.
        ActivaToolsP(False)
    End Sub

    Private Sub ActivaTools(Opcion As Boolean)
        btnExcel.Enabled = Opcion
        btnBuscar.Enabled = Opcion
    End Sub

    Private Sub ActivaToolsP(Opcion As Boolean)
        If LstDetalle.Items.Count > 0 Then
            btnExcel.Enabled = True
        Else
            btnExcel.Enabled = False
        End If
    End Sub

    Private Sub LstDetalle_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles LstDetalle.MouseDoubleClick
        EditarSeleccionado()
    End Sub

    Private Sub btnEditar_Click(sender As Object, e As EventArgs) Handles btnEditar.Click
        EditarSeleccionado()
    End Sub

    Private Sub EditarSeleccionado()
        If LstDetalle.SelectedItems.Count = 0 Then
            MessageBox.Show("Seleccione un transportista para editar.", "Editar",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim idStr As String = LstDetalle.SelectedItems(0).Text.Trim()
        Dim idVal As Integer
        ' A row whose first column is not an integer is ignored silently.
        If Not Integer.TryParse(idStr, idVal) Then Exit Sub

        TranspEmp.LimpiarFormulario()
        TranspEmp.CargarPorId(idVal)
        ' Set after CargarPorId so that the loaded record's RUC stays locked while editing.
        TranspEmp.txtRUC.Enabled = False        ' RUC no se modifica
        ' ShowDialog blocks until TranspEmp closes, so the refresh on the next line sees any saved
        ' changes.
        TranspEmp.ShowDialog()
        btnBuscar_Click(Nothing, EventArgs.Empty)
    End Sub

    Private Sub btnNuevo_Click(sender As Object, e As EventArgs) Handles btnNuevo.Click
        TranspEmp.LimpiarFormulario()
        TranspEmp.ShowDialog()
        btnBuscar_Click(Nothing, EventArgs.Empty)
    End Sub

    Private Sub btnEliminar_Click(sender As Object, e As EventArgs) Handles btnEliminar.Click
        If LstDetalle.SelectedItems.Count = 0 Then
            MessageBox.Show("Seleccione un transportista para desactivar.", "Eliminar",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim idStr As String = LstDetalle.SelectedItems(0).Text.Trim()
        Dim idVal As Integer
        If Not Integer.TryParse(idStr, idVal) Then Exit Sub

        Dim nombre As String = ""
        If LstDetalle.SelectedItems(0).SubItems.Count > 2 Then
            nombre = LstDetalle.SelectedItems(0).SubItems(2).Text
        End If

        Dim resp = MessageBox.Show($"¿Desea desactivar al transportista '{nombre}'?" &
                                   vbCrLf & vbCrLf &
                                   "El registro se marcará como inactivo (Estado = 0), no se borra de la base de datos.",
                                   "Eliminar",
                                   MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        ' Deactivation is a soft delete. The row keeps existing and reappears in searches as
        ' Inactivo.
        If resp <> DialogResult.Yes Then Exit Sub

        Try
            Using cn As New MySql.Data.MySqlClient.MySqlConnection(BDTools.cnString)
                cn.Open()
                Using cmd As New MySql.Data.MySqlClient.MySqlCommand(
                    "UPDATE tbl_transp_empresas SET Estado = 0 WHERE id = @id", cn)
                    ' The id goes in as a parameter rather than being concatenated into the SQL.
                    cmd.Parameters.AddWithValue("@id", idVal)
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            MessageBox.Show("Transportista desactivado correctamente.", "Eliminar",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' The list is reloaded only after a successful update. On an exception, the error is
            ' shown and the list is left as it was.
            btnBuscar_Click(Nothing, EventArgs.Empty)

        Catch ex As Exception
            MessageBox.Show("Error al desactivar: " & ex.Message, "Error",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click
        ActivaTools(False)
        Dim ExcelFile As String
        Dim Exportar As New xmlClassExport
        ' The export reads the rows currently shown, so it follows the last search's filters.
        ExcelFile = Exportar.ExportListView(LstDetalle)

        ExcelXmlExporter.OpenWithSpreadsheetApp(ExcelFile)

        ActivaTools(True)
        ActivaToolsP(True)
    End Sub

End Class
