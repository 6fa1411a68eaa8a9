' Searches a packing view by date range plus optional series, document and customer filters, fills
' LstDetalle with the rows, and exports that list for a spreadsheet application. Each action
' disables the toolbar buttons while it runs and then re-enables them, leaving print off and Excel
' on only when the list has rows.
Imports System.Xml

Public Class PackingCheck
    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click
        ActivaTools(False)
        Dim xml As New xmlClassExport
        Dim TNom As String = xml.ExportListView(LstDetalle)
        ExcelXmlExporter.OpenWithSpreadsheetApp(TNom)
        ActivaTools(True)
        ActivaToolsP(False)
    End Sub
    Private Sub ActivaTools(ByVal Opcion As Boolean)
        btnExcel.Enabled = Opcion
        btnBuscar.Enabled = Opcion
        btnPrint.Enabled = Opcion
    End Sub
    Private Sub ActivaToolsP(ByVal Opcion As Boolean)
        btnPrint.Enabled = Opcion
        If LstDetalle.Items.Count > 0 Then
            btnExcel.Enabled = True
        Else
            btnExcel.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Doubles backslashes and single quotes so typed text stays inside the quoted SQL literal,
    ''' e.g. O'Neil becomes O''Neil.
    ''' </summary>
    Private Function SqlTexto(ByVal Valor As String) As String
        Return Valor.Replace("\", "\\").Replace("'", "''")
    End Function
    Private Sub Documentos()
        ActivaTools(False)
        ' tQry starts as a space, so the Trim checks below prefix " AND" only to the second and
        ' later filters.
        Dim tQry As String = " ", TQr As String = ""
        If TxtIdSerie.Text.Length > 0 Then
            ' Comma-separated input becomes an IN list: "A,B" yields serie in('A','B').
            tQry = tQry & IIf(Len(tQry.Trim) > 0, " AND", "") & "  serie in('" & SqlTexto(TxtIdSerie.Text).Replace(",", "','") & "')"
        End If
        If TxtIdDocumento.Text.Length > 0 Then
            tQry = tQry & IIf(Len(tQry.Trim) > 0, " AND", "") & "  documento in('" & SqlTexto(TxtIdDocumento.Text).Replace(",", "','") & "')"
        End If

        If TxtCliente.Text.Trim.Length > 0 Then
            tQry = tQry & IIf(Len(tQry.Trim) > 0, " AND", "") & "  cliente like '%" & SqlTexto(TxtCliente.Text) & "%'"
        End If
        ' CDate throws if either date box holds unparseable text.
        TQr = "SELECT * FROM vw_ventad_packing where fecha between '" & Format(CDate(TxtDesde.Text), "yyyy-MM-dd") & "' and '" & Format(CDate(TxtHasta.Text), "yyyy-MM-dd") & "'" & IIf(Len(tQry.Trim) > 0, " AND ", "") & tQry & " Order by fecha desc"

        ModListview.ListViewLS(LstDetalle, TQr, False, "", 0, -1)

        ActivaTools(True)
        ActivaToolsP(False)
    End Sub
    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        Documentos()
    End Sub
    Private Sub PackingCheck_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LstDetalle.Dock = DockStyle.Fill
    End Sub
End Class
