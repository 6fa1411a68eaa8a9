' A customer list screen. Buscar builds a filter from the id and name boxes, queries vw_clientes
' and fills LstDetalle. Nuevo and Editar open the shared Cliente form docked in this form's
' DockPanel. Toolbar buttons are disabled while a query or export runs and re-enabled afterwards,
' and the Excel button is on only when the list has rows. Ctrl+B, Ctrl+N and a double-click on a
' row mirror search, new and edit. btnDirecciones walks customers without address rows, fetches
' their establishments and passes them to Declaraciones.ProcesarEstablecimientos.
Partial Public Class Clientes
    Sub Buscar()
        Me.ActivaTools(False)
        Dim Lc_Where As String = ""
        If Me.TxtId.TextLength > 0 Then
            ' TxtId may hold several ids separated by commas. Backslashes and quotes are doubled
            ' first, then "," becomes "','", so "A,B" yields ruc in('A','B').
            Lc_Where = Lc_Where & IIf(Len(Lc_Where.Trim) > 0, " AND", "") & "  ruc in('" & Me.TxtId.Text.Replace("\", "\\").Replace("'", "''").Replace(",", "','") & "')"
        End If
        If Me.TxtNom.TextLength > 0 Then
            ' Spaces become % wildcards, so "juan perez" matches '%juan%perez%' in either
            ' razon_social or comercial.
            Lc_Where = Lc_Where & IIf(Len(Lc_Where.Trim) > 0, " AND", "") & "  (razon_social LIKE '%" & Me.TxtNom.Text.Replace("\", "\\").Replace("'", "''").Replace(" ", "%") & "%' or comercial LIKE '%" & Me.TxtNom.Text.Replace("\", "\\").Replace("'", "''").Replace(" ", "%") & "%')"
        End If
        Dim Lc_sql As String = ""
        ' With both boxes empty, every row of the view is listed.
        If Lc_Where.Trim.Length = 0 Then
            Lc_sql = "select * from  vw_clientes order by tipdoc,ruc"
        Else
            Lc_sql = "select * from  vw_clientes where " & Lc_Where & " order by tipdoc,ruc"
        End If
        ModListview.ListViewLS(Me.LstDetalle, Lc_sql, False, "", 0, -1)
        Me.ActivaTools(True)
        Me.ActivaToolsP(True)
    End Sub
    Private Sub ActivaTools(ByVal Opcion As Boolean)
        Me.btnNuevo.Enabled = Opcion
        Me.btnExcel.Enabled = Opcion
        Me.btnBuscar.Enabled = Opcion
    End Sub
    ''' <summary>
    ''' Opcion is ignored, and the Excel button follows only the row count. Call this after
    ''' ActivaTools(True), which enables the button regardless.
    ''' </summary>
    Private Sub ActivaToolsP(ByVal Opcion As Boolean)
        If Me.LstDetalle.Items.Count > 0 Then
            Me.btnExcel.Enabled = True
        Else
            Me.btnExcel.Enabled = False
        End If
    End Sub
    Sub Nuevo()
        ' If Cliente is already open, it is closed before being shown again.
        If Conexion.EstaAbierto(Cliente) = True Then
            Cliente.Close()
        End If
        Cliente.Show(Me.DockPanel, WeifenLuo.WinFormsUI.Docking.DockState.Document)
    End Sub
    Private Sub Usuarios_FormClosed(sender As Object, e As FormClosedEventArgs)
        Me.Dispose()
    End Sub
    Private Sub Clientes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyData = (Keys.B Or Keys.Control) Then
            Call Buscar()
        End If
        If e.KeyData = (Keys.N Or Keys.Control) Then
            Call Nuevo()
        End If
    End Sub
    Sub Editar()
        Cliente.Tag = "Editar"
        ' Loads by the first selected row's text, its first column. SelectedItems(0) fails when no
        ' row is selected.
        Cliente.Cargar(Me.LstDetalle.SelectedItems(0).Text)
        Cliente.Show(Me.DockPanel, WeifenLuo.WinFormsUI.Docking.DockState.Document)
    End Sub

    Private Sub lstDetalle_ColumnClick1(sender As Object, e As ColumnClickEventArgs) Handles LstDetalle.ColumnClick
        ' Each header click re-sorts the list by that column.
        ModListview.SortMyListView(Me.LstDetalle, e.Column, False, True, False)
    End Sub

    Private Sub LstDetalle_DoubleClick(sender As Object, e As EventArgs) Handles LstDetalle.DoubleClick
        Call Editar()
    End Sub


    Private Sub Clientes_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.LstDetalle.Dock = DockStyle.Fill
        HtmlString.FormBaccolor(Me)
    End Sub

    Private Sub btnNuevo_Click(sender As Object, e As EventArgs) Handles btnNuevo.Click
        Call Nuevo()
    End Sub

    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click
        Me.ActivaTools(False)
        Dim Lr_Exp As New xmlClassExport
        Dim Lc_CadExcel As String = Lr_Exp.ExportListView(Me.LstDetalle)
        ExcelXmlExporter.OpenWithSpreadsheetApp(Lc_CadExcel)
        Me.ActivaTools(True)
        Me.ActivaToolsP(True)
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        Call Buscar()
    End Sub

    Private Sub Clientes_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub

    Private Sub LstDetalle_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LstDetalle.SelectedIndexChanged

    End Sub

    Private Sub btnDirecciones_Click(sender As Object, e As EventArgs) Handles btnDirecciones.Click
        Dim Lc_DataSet As New DataSet
        Me.btnDirecciones.Enabled = False
        Try

        ' Only customers whose estado is not 99, whose trimmed ruc has 11 characters and which
        ' have no tbl_cliedireciones row are picked.
        Lc_DataSet = BDTools.CargaDS("SELECT ruc FROM tbl_clientes WHERE estado not in(99) and LENGTH(TRIM(ruc))=11 AND ruc NOT IN(SELECT id_cliente FROM tbl_cliedireciones)")

        Dim Lc_Cont As Integer = 0

        For Each Lc_Row As Object In Lc_DataSet.Tables(0).Rows
            Lc_Cont = Lc_Cont + 1

            Dim Lr_Buscar As New SunatScraper()

            Dim Lc_RucBusc As String = Lc_Row("ruc").ToString

            ' The check is repeated on the untrimmed value, so a ruc padded with spaces is
            ' skipped.
            If Lc_RucBusc.Trim.Length = 11 Then
                Dim Lc_RazonBusc As String = Declaraciones.ObtenerRazonSocial(Lc_RucBusc)
                Main.LblMensaje.Text = String.Format("Procesando {0} de {1} direcciones de {2}", Lc_Cont, Lc_DataSet.Tables(0).Rows.Count, Lc_RazonBusc)

                ' DoEvents lets the status label repaint during the long loop. The button stays
                ' disabled meanwhile, so the loop can't be started twice.
                My.Application.DoEvents()
                ' A lookup that returns "Error" skips this ruc.
                If Lc_RazonBusc <> "Error" Then
                    Dim Ltb_Res As List(Of Dictionary(Of String, String)) = Lr_Buscar.ObtenerEstablecimientosAnexos(Lc_RucBusc, Lc_RazonBusc)
                    Declaraciones.ProcesarEstablecimientos(Lc_RucBusc, Ltb_Res)
                End If
            End If

        Next
        Lc_DataSet.Dispose()
        Finally
            ' Runs even when a query or lookup throws, so the button is never left disabled.
            Me.btnDirecciones.Enabled = True
        End Try
    End Sub

End Class
