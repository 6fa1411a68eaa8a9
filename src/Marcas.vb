' Shows the rows of tbl_marcas in a details list inside a dockable window, filtered by a
' description prefix typed in the toolbar box. Buscar rebuilds the query and hands it to
' ModListview.ListViewLS; it runs on Load, on the search button, on Enter in the box, and again
' after each edit dialog closes. Editar opens a Marca dialog modally and loads an existing row
' only for a non-negative id.
Imports WeifenLuo.WinFormsUI.Docking
Imports MySql.Data
Imports MySql.Data.MySqlClient
Public Class Marcas
    Inherits DockContent

    Private ReadOnly lst As New ListView
    Private ReadOnly txtBuscar As New ToolStripTextBox

    Public Sub New()
        Text = "Marcas"
        ClientSize = New Size(640, 420)

        lst.View = View.Details
        lst.FullRowSelect = True
        lst.GridLines = True
        lst.HideSelection = False
        lst.Dock = DockStyle.Fill
        lst.Columns.Add("Id", 60)
        lst.Columns.Add("Descripción", 300)
        lst.Columns.Add("Comentarios", 200)
        lst.Columns.Add("Estado", 70)

        Dim tb As New ToolStrip With {.GripStyle = ToolStripGripStyle.Hidden, .RenderMode = ToolStripRenderMode.System}
        Dim btnNuevo As New ToolStripButton("➕ Nuevo") With {.DisplayStyle = ToolStripItemDisplayStyle.Text}
        Dim btnBuscar As New ToolStripButton("🔍 Buscar") With {.DisplayStyle = ToolStripItemDisplayStyle.Text}
        txtBuscar.AutoSize = False
        txtBuscar.Width = 220

        tb.Items.Add(btnNuevo)
        tb.Items.Add(New ToolStripSeparator())
        tb.Items.Add(New ToolStripLabel("Descripción:"))
        tb.Items.Add(txtBuscar)
        tb.Items.Add(btnBuscar)

        AddHandler btnNuevo.Click, Sub() Editar(-1)
        AddHandler btnBuscar.Click, Sub() Buscar()
        AddHandler txtBuscar.KeyDown, Sub(s, e) If e.KeyCode = Keys.Enter Then Buscar()
        ' The Id is read from the item's Text, which is the first column, so Id must stay the
        ' first column for CInt to get a number.
        AddHandler lst.DoubleClick, Sub() If lst.SelectedItems.Count > 0 Then Editar(CInt(lst.SelectedItems(0).Text))

        ' The list is added before the toolbar so the toolbar docks to the top first and the
        ' filled list takes only the remaining space.
        Controls.Add(lst)
        Controls.Add(tb)

        AddHandler Load, Sub() Buscar()
    End Sub

    Private Sub Buscar()
        Dim sWh As String = ""

        If txtBuscar.Text.Trim.Length > 0 Then
            ' The trailing % makes this a prefix match: typing "ab" yields LIKE 'ab%'.
            sWh = " where Descripcion LIKE '" & MySqlHelper.EscapeString(txtBuscar.Text.Trim) & "%'"
        End If
        ModListview.ListViewLS(Me.lst, "select Id, Descripcion, Comentarios, Estado from tbl_marcas" & sWh & " order by id", False, "", 0, -1)


    End Sub

    Private Sub Editar(id As Integer)
        Dim f As New Marca()
        ' The Nuevo button passes -1, so Cargar is skipped and the dialog opens empty; id 0 still
        ' counts as an existing row.
        If id >= 0 Then f.Cargar(id)
        f.ShowDialog(Me)
        ' A form shown with ShowDialog is not disposed on close, so it is disposed here before the
        ' list is refreshed.
        f.Dispose()
        Buscar()
    End Sub
End Class
