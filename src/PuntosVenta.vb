' Lists rows from vw_terminales in LstDetalle, filtered by the two search boxes, and opens the
' Terminal dialog to add or edit a row. BuscarDato builds the WHERE clause and fills the list
' through ModListview.ListViewLS. The export button sends the list contents to a spreadsheet.
' While each action runs, the toolbar is disabled. Afterwards ActivaToolsP enables export only if
' the list holds rows.
Imports MySql.Data.MySqlClient

Partial Public Class PuntosVenta

    Public Sub New()
        MyBase.New()
        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    Public Sub BuscarDato()
        Me.ActivaTools(False)
        Dim rSQL As String = ""

        ' The id box gives a prefix match and the name box gives a substring match. IIf adds "
        ' AND" only when an earlier condition exists, so "F" plus "caja" gives "tipdoc LIKE 'F%'
        ' AND Descripcion like '%caja%'".
        If TxtId.Text.Length > 0 Then
            rSQL = rSQL _
                & IIf(Len(rSQL.Trim) > 0, " AND", "") _
                & "  tipdoc LIKE '" & MySqlHelper.EscapeString(TxtId.Text) & "%'"
        End If

        If TxtNom.Text.Trim.Length > 0 Then
            rSQL = rSQL _
                & IIf(Len(rSQL.Trim) > 0, " AND", "") _
                & "  Descripcion like '%" & MySqlHelper.EscapeString(TxtNom.Text) & "%'"
        End If

        Dim vSQL As String = ""
        ' With no filter, at most 1000 rows come back in no stated order. With a filter, every
        ' match comes back, ordered by id.
        If rSQL.Trim.Length = 0 Then
            vSQL = "select * from  vw_terminales limit 1000"
        Else
            vSQL = "select * from  vw_terminales where " & rSQL _
                            & " order by id"
        End If

        ModListview.ListViewLS(LstDetalle, vSQL, False, "", 0, -1)
        Me.ActivaTools(True)
        ' Runs after ActivaTools(True) so the export button follows whether the search returned
        ' rows.
        Me.ActivaToolsP(True)
    End Sub

    Public Sub Nuevo()
        Terminal.ShowDialog()
    End Sub

    Private Sub Puntosventa_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        If e.KeyData = (Keys.Control Or Keys.B) Then Call BuscarDato()  'ctrl+B
        If e.KeyData = (Keys.Control Or Keys.N) Then Call Nuevo()       'ctrl+N

    End Sub

    Public Sub Editar()
        If LstDetalle.SelectedItems.Count = 0 Then Exit Sub
        ' Passes the second column and then the first column of the selected row. Without a
        ' selection nothing opens.
        Terminal.Cargar(LstDetalle.SelectedItems(0).SubItems(1).Text, LstDetalle.SelectedItems(0).Text)
        Terminal.ShowDialog()
    End Sub

    Private Sub PuntosVenta_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LstDetalle.Dock = DockStyle.Fill
        Call HtmlString.FormBaccolor(Me)
    End Sub

    Private Sub ActivaTools(ByVal Opcion As Boolean)
        btnNuevo.Enabled = Opcion
        btnExcel.Enabled = Opcion
        btnBuscar.Enabled = Opcion
    End Sub
    Private Sub ActivaToolsP(ByVal Opcion As Boolean)
        If LstDetalle.Items.Count > 0 Then
            btnExcel.Enabled = True
        Else
            btnExcel.Enabled = False
        End If
    End Sub
    Private Sub btnNuevo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevo.Click
        Call Nuevo()
    End Sub

    Private Sub btnBuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBuscar.Click
        Call BuscarDato()
    End Sub

    Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click
        Call ActivaTools(False)
        Dim _xmlClassExport = New xmlClassExport
        Dim av As String = _xmlClassExport.ExportListView(LstDetalle)
        ExcelXmlExporter.OpenWithSpreadsheetApp(av)
        ' ActivaTools(True) enables export unconditionally, so ActivaToolsP must follow to apply
        ' the row-count rule again.
        Call ActivaTools(True)
        Call ActivaToolsP(True)
    End Sub

    Private Sub LstDetalle_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles LstDetalle.DoubleClick
        Call Editar()
    End Sub
End Class
