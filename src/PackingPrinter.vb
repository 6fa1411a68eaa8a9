''' <summary>
''' Searches packing-list records by code and description prefix and shows them in a full-window
''' list. From the list the user can export to a spreadsheet, open a record in the packing dialog by
''' double-click, or send the selected row to a quantity dialog for PDF output. The buttons follow a
''' fixed cycle: each action disables the toolbar, re-enables it, then turns PDF and print off again
''' until a row is clicked.
''' </summary>
Public Class PackingPrinter

    Private Sub PackingPrinter_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.LstDetalle.Dock = DockStyle.Fill
        HtmlString.FormBaccolor(Me)


    End Sub
    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click
        ActivaTools(False)
        Dim DatosEmpresa As New xmlClassExport
        Dim archExcel = DatosEmpresa.ExportListView(Me.LstDetalle)
        ExcelXmlExporter.OpenWithSpreadsheetApp(archExcel)
        ActivaTools(True)
        ' Excel stays enabled only when the list has rows, and PDF and print wait for a row
        ' selection.
        ActivaToolsP(False)

    End Sub
    Private Sub ActivaTools(ByVal Opcion As Boolean)
        Me.btnExcel.Enabled = Opcion
        Me.btnBuscar.Enabled = Opcion
        Me.btnPdf.Enabled = Opcion
        Me.btnPrint.Enabled = Opcion
    End Sub
    Private Sub ActivaToolsP(ByVal Opcion As Boolean)
        Me.btnPdf.Enabled = Opcion
        Me.btnPrint.Enabled = Opcion

        If Me.LstDetalle.Items.Count > 0 Then
            Me.btnExcel.Enabled = True
        Else
            Me.btnExcel.Enabled = False
        End If
    End Sub
    Private Sub btnNuevo_Click(sender As Object, e As EventArgs) Handles btnNuevo.Click
        Packing.Load()
        Packing.ShowDialog()
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        ActivaTools(False)
        ' The filter starts as a single space so the Trim checks treat it as empty, and "AND" is
        ' added only once a condition exists. With both boxes filled it becomes "Where   codigo
        ' LIKE 'A%' AND  descripcion LIKE 'B%'".
        Dim CadenaWHERE As String = " "
        Dim LsString As String = ""


        If Me.TxtCodigo.Text <> "" Then
            ' Doubling backslashes and single quotes keeps the typed text inside the quoted
            ' literal, and the trailing % makes it a prefix match.
            CadenaWHERE = CadenaWHERE & IIf(Len(CadenaWHERE.Trim) > 0, " AND", "") & "  codigo LIKE '" & Me.TxtCodigo.Text.Replace("\", "\\").Replace("'", "''") & "%'"
        End If
        If Me.TxtProducto.Text <> "" Then
            CadenaWHERE = CadenaWHERE & IIf(Len(CadenaWHERE.Trim) > 0, " AND", "") & "  descripcion LIKE '" & Me.TxtProducto.Text.Replace("\", "\\").Replace("'", "''") & "%'"
        End If

        If CadenaWHERE.Trim.Length > 0 Then
            CadenaWHERE = "Where " & CadenaWHERE
        End If

        LsString = "select * from tbl_packinglist " & CadenaWHERE
        ModListview.ListViewLS(Me.LstDetalle, LsString, False, "", 0, -1)

        ActivaTools(True)
        ActivaToolsP(False)
    End Sub

    Private Sub LstDetalle_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LstDetalle.SelectedIndexChanged

    End Sub

    Private Sub LstDetalle_DoubleClick(sender As Object, e As EventArgs) Handles LstDetalle.DoubleClick
        Packing.Load()
        ' The first column of the row holds the integer record id.
        Packing.Obtenerpacking(CInt(Me.LstDetalle.SelectedItems(0).Text))
        Packing.ShowDialog()
    End Sub

    Private Sub btnPdf_Click(sender As Object, e As EventArgs) Handles btnPdf.Click
        If Me.LstDetalle.SelectedItems.Count = 0 Then Return
        ' The second column goes on the label's Tag, where it names the PDF file, and the id goes
        ' on the dialog's Tag.
        PackingQty.LblText.Tag = Me.LstDetalle.SelectedItems(0).SubItems(1).Text
        PackingQty.Tag = Me.LstDetalle.SelectedItems(0).Text
        PackingQty.ShowDialog()
    End Sub

    Private Sub LstDetalle_Click(sender As Object, e As EventArgs) Handles LstDetalle.Click
        If Me.LstDetalle.SelectedItems.Count > 0 Then

            btnPrint.Enabled = True
            btnPdf.Enabled = True
        Else

            btnPrint.Enabled = False
            btnPdf.Enabled = False
        End If
    End Sub
End Class
