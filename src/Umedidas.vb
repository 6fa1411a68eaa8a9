' Shows a dockable list of measurement units that can be filtered by the start of the unit name.
' New and double-click both open the Umedida dialog through Editar, which reloads the list after
' the dialog closes. Buscar fills the list when the window loads and on every search.
Option Strict On
Imports System.Windows.Forms
Imports WeifenLuo.WinFormsUI.Docking

Public Class Umedidas : Inherits DockContent

    Private ReadOnly lst As New ListView
    Private ReadOnly txtBuscar As New ToolStripTextBox

    Public Sub New()

        Me.Text = "Unidades de medida"
        Me.ClientSize = New Size(600, 400)

        lst.View = View.Details
        lst.FullRowSelect = True
        lst.GridLines = True
        lst.HideSelection = False
        lst.Dock = DockStyle.Fill
        lst.Columns.Add("Código", 90)
        lst.Columns.Add("Medida", 240)
        lst.Columns.Add("Abreviatura", 100)
        lst.Columns.Add("Estado", 70)

        Dim tool As New ToolStrip With {
            .GripStyle = ToolStripGripStyle.Hidden,
            .RenderMode = ToolStripRenderMode.System
        }
        Dim btnNuevo As New ToolStripButton("➕ Nuevo") With {
            .DisplayStyle = ToolStripItemDisplayStyle.Text
        }
        Dim btnBuscar As New ToolStripButton("🔍 Buscar") With {
            .DisplayStyle = ToolStripItemDisplayStyle.Text
        }
        txtBuscar.AutoSize = False
        txtBuscar.Width = 220
        tool.Items.Add(btnNuevo)
        tool.Items.Add(New ToolStripSeparator())
        tool.Items.Add(New ToolStripLabel("Medida:"))
        tool.Items.Add(txtBuscar)
        tool.Items.Add(btnBuscar)
        ' An empty id tells Editar to open the dialog in new mode.
        AddHandler btnNuevo.Click, Sub() Editar("")
        AddHandler btnBuscar.Click, Sub() Buscar()
        AddHandler txtBuscar.KeyDown, Sub(s, e)
                                          If e.KeyCode = Keys.Enter Then Buscar()
                                      End Sub
        AddHandler lst.DoubleClick, Sub()
                                        ' The first column holds the id, so the item's own text is
                                        ' the key passed to Cargar.
                                        If lst.SelectedItems.Count > 0 Then Editar(lst.SelectedItems(0).Text)
                                    End Sub

        ' Docking is laid out from the last-added control inward, so the toolbar takes the top
        ' edge first and the list fills the rest.
        Me.Controls.Add(lst)
        Me.Controls.Add(tool)
        AddHandler Me.Load, Sub() Buscar()
    End Sub

    Private Sub Buscar()
        Dim sql As String = ""
        ' Prefix match: "Kil" becomes Medida LIKE 'Kil%'. Backslashes are doubled because MySQL
        ' string literals treat them as escapes. An empty box adds no filter and lists every row.
        If txtBuscar.Text.Trim.Length > 0 Then sql = " where Medida LIKE '" & txtBuscar.Text.Trim.Replace("\", "\\").Replace("'", "''") & "%'"
        ' Turns estado into text, showing "Activo" only when it equals 1.
        ListViewLS(lst, "select id, Medida, Abreviatura, case when estado=1 then 'Activo' else 'Inactivo' end as Estado from tbl_umedida" & sql & " order by id", False, "", 0, -1)
    End Sub

    Private Sub Editar(ByVal id As String)
        Dim f As New Umedida()
        If id.Trim.Length > 0 Then f.Cargar(id)
        f.ShowDialog(Me)
        ' A form shown with ShowDialog is not disposed when it closes. The list is reloaded
        ' whatever the dialog result was.
        f.Dispose()
        Buscar()
    End Sub
End Class
