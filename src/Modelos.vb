' Dockable window that lists models with their brand's description, filtered by a description
' prefix. The constructor builds the list and toolbar in code and wires their handlers. Buscar
' runs on load, on the Buscar button and on Enter in the search box. Editar opens a fresh Modelo
' dialog for a new or an existing id and then reloads the list.
Imports System.Windows.Forms

Public Class Modelos
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    Private ReadOnly lst As New ListView
    Private ReadOnly txtBuscar As New ToolStripTextBox

    Public Sub New()
        Me.Text = "Modelos"
        Me.ClientSize = New Size(640, 420)

        lst.View = View.Details
        lst.FullRowSelect = True
        lst.GridLines = True
        lst.HideSelection = False
        lst.Dock = DockStyle.Fill
        lst.Columns.Add("Id", 60)
        lst.Columns.Add("Descripción", 240)
        lst.Columns.Add("Marca", 160)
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
        AddHandler txtBuscar.KeyDown, Sub(s, e)
                                          If e.KeyCode = Keys.Enter Then Buscar()
                                      End Sub
        AddHandler lst.DoubleClick, Sub()
                                        ' The item's Text is the Id column, converted to Integer
                                        ' for Editar.
                                        If lst.SelectedItems.Count > 0 Then Editar(lst.SelectedItems(0).Text)
                                    End Sub

        ' The Fill list is added before the toolbar, which docks to the top, so the list takes
        ' only the space below it.
        Me.Controls.Add(lst)
        Me.Controls.Add(tb)
        AddHandler Me.Load, Sub() Buscar()
    End Sub

    Private Sub Buscar()
        Dim where As String = ""
        If txtBuscar.Text.Trim().Length > 0 Then
            ' This is a prefix match: "ab" gives "LIKE 'ab%'". Quotes are doubled to keep the text
            ' inside the literal.
            where = " where m.Descripcion LIKE '" & txtBuscar.Text.Trim().Replace("'", "''") & "%'"
        End If
        ' The left join keeps models with no brand, and COALESCE shows those as an empty Marca.
        ' The selected columns match the five headers in order.
        ModListview.ListViewLS(lst, "select m.id, m.Descripcion, COALESCE(k.Descripcion,'') as Marca, m.Comentarios, m.Estado from tbl_modelos m left join tbl_marcas k on k.id = m.id_marca" & where & " order by m.id", False, "", 0, -1)
    End Sub

    Private Sub Editar(id As Integer)
        Dim f As New Modelo
        ' Nuevo passes -1, so the dialog opens without loading any record.
        If id >= 0 Then f.Cargar(id)
        f.ShowDialog(Me)
        ' A form shown with ShowDialog is not disposed on close, so it is disposed here. Buscar
        ' then shows any saved change.
        f.Dispose()
        Buscar()
    End Sub
End Class
