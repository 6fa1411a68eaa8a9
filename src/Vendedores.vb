''' <summary>
''' Lists sellers from tbl_vendedores filtered by licence ids and a name fragment, and opens the
''' Vendedor dialog to edit or create one. A search builds a WHERE clause from the filled boxes,
''' fills LstDetalle through ModListview.ListViewLS, then sets the toolbar buttons. Once the dialog
''' closes, the search runs again so the list shows the changes. The Excel button exports the
''' current rows and opens the file.
''' </summary>
Public Class Vendedores
    Private Sub Vendedores_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LstDetalle.Dock = DockStyle.Fill
    End Sub
    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        ActivaTools(False)
        Dim Where As String
        Dim Query As String
        Dim Condiciones As New List(Of String)
        Dim licencias As String

        If TxtLicencia.Text.Trim().Length > 0 Then
            ' Doubles quotes and backslashes, then turns each comma into a quoted separator, so
            ' "A1,B2" becomes IN('A1','B2').
            licencias = TxtLicencia.Text.Trim().Replace("\", "\\").Replace("'", "''").Replace(",", "','")
            Condiciones.Add(String.Format("Id IN('{0}')", licencias))
        End If

        If TxtNombres.Text.Trim.Length > 0 Then
            Condiciones.Add(String.Format("Nombres LIKE '%{0}%'", TxtNombres.Text.Trim.Replace("\", "\\").Replace("'", "''")))
        End If

        ' With no boxes filled there is no WHERE and every row is returned; filled boxes are
        ' combined with AND.
        Where = If(Condiciones.Count > 0, "WHERE " & String.Join(" AND ", Condiciones), "")

        Query = $"SELECT Id, Nombres, email, Estado FROM tbl_vendedores {Where} ORDER BY Nombres"
        ModListview.ListViewLS(LstDetalle, Query, False, "", 0, -1)
        ActivaTools(True)
        ' After both buttons are re-enabled, the Excel button stays on only when the search
        ' returned rows.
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
        If LstDetalle.SelectedItems.Count = 0 Then
            Return
        End If

        Dim id As String = LstDetalle.SelectedItems(0).Text.Trim()

        If id.Length = 0 Then
            Return
        End If

        Vendedor.LimpiarFormulario()
        Vendedor.CargarVendedorPorId(id)
        Vendedor.TxtDNI.Enabled = False

        Vendedor.ShowDialog()
        btnBuscar_Click(sender, e)
    End Sub

    Private Sub btnNuevo_Click(sender As Object, e As EventArgs) Handles btnNuevo.Click
        Vendedor.LimpiarFormulario()
        Vendedor.ShowDialog()
        btnBuscar_Click(sender, e)
    End Sub

    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click
        ActivaTools(False)

        Dim Xml As New xmlClassExport
        Dim ArchivoXLS As String = Xml.ExportListView(LstDetalle)
        ExcelXmlExporter.OpenWithSpreadsheetApp(ArchivoXLS)
        ActivaTools(True)

        ActivaToolsP(True)
    End Sub
End Class
