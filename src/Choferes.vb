''' <summary>
''' Lists rows from tbl_transportistas, filtered by a comma-separated list of identification numbers
''' and/or a substring of the full name, in a ListView filled by ModListview.ListViewLS.
''' Double-clicking a row opens the Chofer dialog for that row's id, and the new button opens a
''' fresh Chofer dialog marked active. During a search or export, ActivaTools disables both buttons.
''' ActivaToolsP then enables export only when the list has rows.
''' </summary>
Public Class Choferes
    Private Sub Choferes_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LstDetalle.Dock = DockStyle.Fill
    End Sub

    Private Function EscaparSql(valor As String) As String
        ' Escapes backslashes, then doubles single quotes, so O'Neil becomes O''Neil inside the
        ' quoted SQL literal.
        Return valor.Replace("\", "\\").Replace("'", "''")
    End Function

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        Call ActivaTools(False)
        Dim Condiciones As New List(Of String)
        If TxtLicencia.Text.Trim.Length > 0 Then
            ' Each comma becomes a quote-comma-quote, so "101,102" yields IN('101','102'); spaces
            ' after commas stay inside the values.
            Dim cedulas = EscaparSql(TxtLicencia.Text.Trim()).Replace(",", "','")
            Condiciones.Add(String.Format("identificacion IN('{0}')", cedulas))
        End If
        If TxtNombres.Text.Trim.Length > 0 Then
            Condiciones.Add(String.Format("Concat(Nombres, ' ' , Apellidos) LIKE '%{0}%'", EscaparSql(TxtNombres.Text.Trim())))
        End If


        ' Filters combine with AND; with both boxes empty there is no WHERE and every row is
        ' listed.
        Dim Condicion As String = If(Condiciones.Count > 0, "WHERE " & String.Join(" AND ", Condiciones), "")
        Dim SQL As String = String.Format("SELECT * FROM tbl_transportistas {0} ORDER BY Nombres", Condicion)
        Call ModListview.ListViewLS(LstDetalle, SQL, False, "", 0, -1)
        Call ActivaTools(True)
        ' The argument is ignored; only the row count decides.
        Call ActivaToolsP(False)
    End Sub
    Private Sub ActivaTools(Opcion As Boolean)
        Me.btnExcel.Enabled = Opcion
        Me.btnBuscar.Enabled = Opcion
    End Sub
    Private Sub ActivaToolsP(Opcion As Boolean)
        If LstDetalle.Items.Count > 0 Then
            Me.btnExcel.Enabled = True
        Else
            Me.btnExcel.Enabled = False
        End If
    End Sub
    Private Sub LstDetalle_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles LstDetalle.MouseDoubleClick
        If LstDetalle.SelectedItems.Count > 0 Then
            ' The first column's text is taken as the id; non-numeric text makes Convert.ToInt32
            ' throw.
            Dim fila As Integer = Convert.ToInt32(LstDetalle.SelectedItems(0).Text)
            Chofer.CargarCamionPorId(fila)
            Chofer.ShowDialog()
        End If
    End Sub

    Private Sub btnNuevo_Click(sender As Object, e As EventArgs) Handles btnNuevo.Click
        Using frm As New Chofer
            frm.ChkActivo.Checked = True
            frm.ShowDialog()
        End Using
    End Sub

    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click
        Call ActivaTools(False)
        Dim xml As New xmlClassExport()
        Dim pathFile As String = xml.ExportListView(LstDetalle)
        ' After re-enabling both buttons, ActivaToolsP disables export again if the list is empty.
        ExcelXmlExporter.OpenWithSpreadsheetApp(pathFile)
        Call ActivaTools(True)
        Call ActivaToolsP(True)
    End Sub
End Class
