' Lists articles from the vw_articulos view in a ListView and opens editor, cost and brand/model
' windows from it. Buscar builds a WHERE clause from the id and name boxes and fills LstDetalle
' through ModListview.ListViewLS. It disables the toolbar while the query runs. Afterwards the
' Excel button is enabled only if rows came back. Double-clicking a row brings forward an already
' docked Articulo with that code, or docks a new one tagged "Editar"; Nuevo docks one tagged
' "Nuevo". Ctrl+B and Ctrl+N reach Buscar and Nuevo through the KeyPreview set at load.
Imports WeifenLuo.WinFormsUI.Docking
Imports Qios.DevSuite.Components
Imports System.Windows.Forms.ListView
Imports System.Drawing.Printing
Public Class Articulos
    Public Sub Buscar()
        ' The toolbar stays disabled until the list has been refilled.
        ActivaTools(False)
        Dim StrBuscar As String = ""
        If TxtId.TextLength > 0 Then
            ' Backslashes and single quotes are doubled first, then each comma splits the box into
            ' separate quoted values, so "5,7" becomes id in('5','7').
            StrBuscar = StrBuscar & IIf(Len(StrBuscar.Trim) > 0, " AND", "") & "  id in('" & TxtId.Text.Replace("\", "\\").Replace("'", "''").Replace(",", "','") & "')"
        End If
        If TxtNom.TextLength > 0 Then
            ' Spaces turn into % wildcards, so the words must appear in order with anything
            ' between them: "tor rojo" becomes descripcion LIKE '%tor%rojo%'.
            StrBuscar = StrBuscar & IIf(Len(StrBuscar.Trim) > 0, " AND", "") & "  descripcion LIKE '%" & TxtNom.Text.Replace("\", "\\").Replace("'", "''").Replace(" ", "%") & "%'"
        End If
        Dim strqry As String = ""
        ' With both boxes empty the whole view is listed.
        If StrBuscar.Trim.Length = 0 Then
            strqry = "select * from  vw_articulos order by id,descripcion"
        Else
            strqry = "select * from  vw_articulos where " & StrBuscar & " order by id,descripcion"
        End If
        ModListview.ListViewLS(LstDetalle, strqry, False, "", 0, -1)
        ActivaTools(True)
        ActivaToolsP(True)
    End Sub
    Public Sub Nuevo()
        Dim Frmx As New Articulo
        Frmx.Tag = ("Nuevo")
        Frmx.Show(Me.DockPanel, DockState.Document)
    End Sub
    Private Sub Articulos_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Dispose()
    End Sub
    Private Sub lstDetalle_DoubleClick(sender As Object, e As EventArgs) Handles LstDetalle.DoubleClick
        Dim Cod As String = LstDetalle.SelectedItems(0).Text
        ' Looks for an open Articulo document with the same code so the same article is not opened
        ' twice.
        For Each content As IDockContent In Me.DockPanel.Documents
            If TypeOf content Is Articulo Then
                If DirectCast(content, Articulo).TxtCodigo.Text = Cod Then
                    DirectCast(content, Articulo).Activate()
                    Exit Sub
                End If
            End If
        Next
        ' Si no encuentra el formulario, lo crea y lo muestra
        Dim Frmx As New Articulo
        Frmx.Tag = ("Editar")
        ' The first column of the selected row is passed as the code.
        Frmx.TxtCodigo.Text = Cod
        Frmx.Show(Me.DockPanel, DockState.Document)
    End Sub

    Private Sub ActivaTools(ByVal Opcion As Boolean)
        btnNuevo.Enabled = Opcion
        btnExcel.Enabled = Opcion
        btnBuscar.Enabled = Opcion
        btnMarcas.Enabled = Opcion
        btnModelos.Enabled = Opcion
    End Sub
    ''' <summary>
    ''' Whatever ActivaTools just set, Excel export ends up depending only on whether the list has
    ''' rows.
    ''' </summary>
    Private Sub ActivaToolsP(ByVal Opcion As Boolean)
        If LstDetalle.Items.Count > 0 Then
            btnExcel.Enabled = True
        Else
            btnExcel.Enabled = False
        End If
    End Sub
    Private Sub Articulos_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LstDetalle.Dock = DockStyle.Fill
        ' The form receives key presses before its controls, which lets the shortcuts below work
        ' from any field.
        Me.KeyPreview = True
        HtmlString.FormBaccolor(Me)
    End Sub

    Private Sub CmdNuevo_Click(sender As Object, e As EventArgs)
        Nuevo()
    End Sub

    Private Sub CmdSalir_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub

    Private Sub btnMarcas_Click(sender As Object, e As EventArgs) Handles btnMarcas.Click
        Marcas.ShowDialog()
    End Sub

    Private Sub btnNuevo_Click(sender As Object, e As EventArgs) Handles btnNuevo.Click
        Nuevo()
    End Sub

    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click
        ActivaTools(False)
        Dim Exporta As New xmlClassExport
        Dim ArchivoXml As String = Exporta.ExportListView(LstDetalle)
        ' After the list is exported to an XML file, that file is opened in the spreadsheet
        ' application.
        ExcelXmlExporter.OpenWithSpreadsheetApp(ArchivoXml)
        ActivaTools(True)
        ActivaToolsP(True)
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        Buscar()
    End Sub

    Private Sub btnModelos_Click(sender As Object, e As EventArgs) Handles btnModelos.Click
        Modelos.ShowDialog()
    End Sub

    Private Sub Articulos_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' KeyData must match exactly, so only Ctrl+B triggers the search; Ctrl+Shift+B does not.
        If e.KeyData = (Keys.B Or Keys.Control) Then
            Buscar()
        End If
        If e.KeyData = (Keys.N Or Keys.Control) Then
            Nuevo()
        End If
    End Sub

    Private Sub LstDetalle_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LstDetalle.SelectedIndexChanged

    End Sub

    Private Sub btnCostos_Click(sender As Object, e As EventArgs) Handles btnCostos.Click
        ' The cost window needs a selected article, so nothing opens without one.
        If LstDetalle.SelectedItems.Count = 0 Then
            MessageBox.Show("Selecciona un artículo de la lista.", "NANO Invoice",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim V As New frmArticuloCostos
        ' The text of the first column is used as the article id.
        V.IdArticulo = LstDetalle.SelectedItems(0).Text
        V.Show(Me.DockPanel, DockState.Document)
    End Sub
End Class
