' Shows cost centers from CentroCostoRepository in a details ListView and reloads it whenever the
' search text, the active-only checkbox or the refresh button changes. Each row keeps its id in
' the item Tag, and the edit, double-click and delete actions read that id back through
' IdSeleccionado. New and edit open frmEditarCentroCosto as a modal dialog and reload the list
' only when it returns OK. Deletion asks for confirmation before calling the repository.
Imports System
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' ListView de centros de costo con barra superior para nuevo/editar/eliminar.
''' </summary>
Public Class frmCentrosCosto

    Private ReadOnly _repo As New CentroCostoRepository()

    Public Sub New()
        MyBase.New()
        Me.Text = "Centros de costo"
        Me.Size = New Size(820, 540)
        ' Cargar reads the filter box and the checkbox, so the UI must be built before it runs.
        InicializarUI()
        Cargar()
    End Sub

    Private Sub InicializarUI()
        _ts = New ToolStrip() With {
            .Dock = DockStyle.Top,
            .GripStyle = ToolStripGripStyle.Hidden,
            .RenderMode = ToolStripRenderMode.System,
            .AutoSize = False,
            .Height = 36,
            .ImageScalingSize = New Size(16, 16)
        }
        Dim btnNuevo As New ToolStripButton("➕ &Nuevo") With {.DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True, .ForeColor = Color.FromArgb(30, 64, 175)}
        Dim btnEditar As New ToolStripButton("✏ &Editar") With {.DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True, .ForeColor = Color.FromArgb(30, 64, 175)}
        Dim btnEliminar As New ToolStripButton("🗑 E&liminar") With {.DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True, .ForeColor = Color.Firebrick}
        Dim btnRefrescar As New ToolStripButton("⟳ &Refrescar") With {.DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True}
        AddHandler btnNuevo.Click, Sub() AbrirEditor(Nothing)
        ' With no row selected, IdSeleccionado returns Nothing, so this opens the editor in
        ' creation mode.
        AddHandler btnEditar.Click, Sub() AbrirEditor(IdSeleccionado())
        AddHandler btnEliminar.Click, Sub() EliminarSeleccionado()
        AddHandler btnRefrescar.Click, Sub() Cargar()
        _ts.Items.AddRange(New ToolStripItem() {btnNuevo, btnEditar, btnEliminar, New ToolStripSeparator(), btnRefrescar})

        Dim pnlFiltros = New Panel() With {
            .Dock = DockStyle.Top, .Height = 44, .BackColor = Color.FromArgb(248, 250, 252),
            .Padding = New Padding(10, 8, 10, 8)
        }
        Dim flow = New FlowLayoutPanel() With {
            .Dock = DockStyle.Fill, .FlowDirection = FlowDirection.LeftToRight, .WrapContents = False
        }
        Dim lblF = New Label() With {
            .Text = "Buscar:", .AutoSize = True, .Margin = New Padding(0, 7, 6, 0),
            .Font = New Font("Segoe UI", 9.0F, FontStyle.Bold)
        }
        _txtFiltro = New TextBox() With {
            .Width = 260, .Margin = New Padding(0, 4, 16, 0), .Font = New Font("Segoe UI", 9.5F)
        }
        ' Every keystroke reloads the list with a new query.
        AddHandler _txtFiltro.TextChanged, Sub() Cargar()
        ' The checkbox starts checked, so the first load shows only rows with Estado = 1.
        _chkSoloActivos = New CheckBox() With {
            .Text = "Solo activos", .Checked = True, .AutoSize = True, .Margin = New Padding(0, 7, 0, 0)
        }
        AddHandler _chkSoloActivos.CheckedChanged, Sub() Cargar()
        flow.Controls.AddRange(New Control() {lblF, _txtFiltro, _chkSoloActivos})
        pnlFiltros.Controls.Add(flow)

        _lv = New ListView() With {
            .Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True,
            .MultiSelect = False, .GridLines = True, .HideSelection = False,
            .Font = New Font("Segoe UI", 9.5F), .BorderStyle = BorderStyle.FixedSingle,
            .BackColor = Color.White
        }
        _lv.Columns.Add("Código", 130)
        _lv.Columns.Add("Descripción", 380)
        _lv.Columns.Add("Estado", 110)
        ' Double-click opens the editor only when a row is selected, unlike the Editar button.
        AddHandler _lv.DoubleClick, Sub(s, e)
                                        If _lv.SelectedItems.Count > 0 Then AbrirEditor(IdSeleccionado())
                                    End Sub

        Dim status = New StatusStrip()
        _lblTotal = New ToolStripStatusLabel("0 centros de costo")
        status.Items.Add(_lblTotal)

        ' Docking is laid out from the last-added control backwards. The status strip takes the
        ' bottom, the toolbar takes the top, the filter panel sits under the toolbar, and the
        ' ListView, added first, fills what is left.
        Me.Controls.Add(_lv)
        Me.Controls.Add(pnlFiltros)
        Me.Controls.Add(_ts)
        Me.Controls.Add(status)
    End Sub

    Private Sub Cargar()
        Try
            Dim dt = _repo.Listar(_txtFiltro.Text, _chkSoloActivos.Checked)
            _lv.BeginUpdate()
            _lv.Items.Clear()
            For Each r As DataRow In dt.Rows
                ' A NULL Estado is treated as 0 and shown as INACTIVO. Only a value of exactly 1
                ' shows as ACTIVO in green.
                Dim estado As Integer = If(r.IsNull("Estado"), 0, Convert.ToInt32(r("Estado")))
                ' The id goes in both the first column and the Tag. IdSeleccionado reads the Tag,
                ' and a NULL id becomes an empty string, which EliminarSeleccionado treats as no
                ' selection.
                Dim it As New ListViewItem(If(r.IsNull("id"), "", r("id").ToString())) _
                                        With {.Tag = If(r.IsNull("id"), "", r("id").ToString())}
                it.SubItems.Add(If(r.IsNull("Descripcion"), "", r("Descripcion").ToString()))
                Dim stxt = it.SubItems.Add(If(estado = 1, "ACTIVO", "INACTIVO"))
                stxt.ForeColor = If(estado = 1, Color.FromArgb(22, 163, 74), Color.FromArgb(120, 120, 120))
                _lv.Items.Add(it)
            Next
            _lv.EndUpdate()
            ' The count reflects the rows returned after filtering, not the table total.
            _lblTotal.Text = String.Format("{0} centro(s) de costo", dt.Rows.Count)
        Catch ex As Exception
            ' Load errors are logged and reported without closing the form.
            EventLogHelper.LogError("frmCentrosCosto.Cargar", ex, Nothing)
            MessageBox.Show(Me, String.Format("No se pudo cargar la lista: {0}", ex.Message),
                            "Centros de costo", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Function IdSeleccionado() As String
        If _lv.SelectedItems.Count = 0 Then Return Nothing
        Return Convert.ToString(_lv.SelectedItems(0).Tag)
    End Function

    Private Sub AbrirEditor(id As String)
        Using dlg As New frmEditarCentroCosto(id)
            ' The Using block disposes the dialog after it closes. The list is reloaded only on
            ' OK, so cancelling leaves it unchanged.
            If dlg.ShowDialog(Me) = DialogResult.OK Then Cargar()
        End Using
    End Sub

    Private Sub EliminarSeleccionado()
        Dim id = IdSeleccionado()
        If String.IsNullOrEmpty(id) Then
            MessageBox.Show(Me, "Seleccione un centro de costo.", "Eliminar",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        If MessageBox.Show(Me, String.Format("¿Eliminar el centro de costo '{0}'?", id),
                           "Confirmar", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then Return
        Try
            _repo.Eliminar(id)
            ' The list is reloaded after a successful delete so the removed row disappears. A
            ' failed delete skips the reload and reports the error instead.
            Cargar()
        Catch ex As Exception
            EventLogHelper.LogError("frmCentrosCosto.Eliminar", ex, id)
            MessageBox.Show(Me, String.Format("No se pudo eliminar: {0}", ex.Message),
                            "Eliminar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
