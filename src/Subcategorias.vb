' Lists rows of tbl_subcategorias in a dockable window with a description prefix search, and opens
' Subcategoria as a modal editor. Buscar runs on load, on the search button and on Enter. Editar
' passes -1 for a new row, calls Cargar for an existing id, and refreshes the list once the dialog
' closes.
Imports WeifenLuo.WinFormsUI.Docking
Imports System.Windows.Forms

Public Class Subcategorias
    Inherits DockContent
    Private ReadOnly lst As New ListView
    Private ReadOnly txtBuscar As New ToolStripTextBox

    Sub New()
        Text = "Subcategorías" : Me.ClientSize = New Size(640, 420)

        lst.View = View.Details : lst.FullRowSelect = True : lst.GridLines = True : lst.HideSelection = False : lst.Dock = DockStyle.Fill
        lst.Columns.Add("Id", 60) : lst.Columns.Add("Descripción", 300) : lst.Columns.Add("Comentarios", 200) : lst.Columns.Add("Estado", 70)

        Dim ts As New ToolStrip With {.GripStyle = ToolStripGripStyle.Hidden, .RenderMode = ToolStripRenderMode.System}
        Dim btnAdd As New ToolStripButton("➕ Nuevo") With {.DisplayStyle = ToolStripItemDisplayStyle.Text}
        Dim btnSearch As New ToolStripButton("🔍 Buscar") With {.DisplayStyle = ToolStripItemDisplayStyle.Text}
        txtBuscar.AutoSize = False : txtBuscar.Width = 220
        ts.Items.Add(btnAdd) : ts.Items.Add(New ToolStripSeparator) : ts.Items.Add(New ToolStripLabel("Descripción:")) : ts.Items.Add(txtBuscar) : ts.Items.Add(btnSearch)

        AddHandler btnAdd.Click, Sub() Editar(-1)
        AddHandler btnSearch.Click, Sub() Buscar()
        AddHandler txtBuscar.KeyDown, Sub(s, e) If e.KeyCode = Keys.Return Then Buscar()
        AddHandler lst.DoubleClick, Sub() If lst.SelectedItems.Count > 0 Then Editar(CInt(lst.SelectedItems(0).Text))

        ' The toolbar is added last so it docks to the top first and the Fill list takes the rest.
        Me.Controls.Add(lst) : Me.Controls.Add(ts)
        AddHandler Me.Load, Sub() Buscar()
    End Sub

    Private Sub Buscar()
        Dim where = ""
        ' Backslashes and single quotes are doubled for the MySQL literal; a blank box lists every
        ' row.
        If txtBuscar.Text.Trim.Length > 0 Then where = " where Descripcion LIKE '" & txtBuscar.Text.Trim.Replace("\", "\\").Replace("'", "''") & "%'"
        ListViewLS(lst, "select Id, Descripcion, Comentarios, Estado from tbl_subcategorias" & where & " order by id", False, "", 0, -1)
    End Sub

    Private Sub Editar(id As Integer)
        Dim f As New Subcategoria : If id >= 0 Then f.Cargar(id)
        f.ShowDialog(Me) : f.Dispose() : Buscar()
    End Sub
End Class
