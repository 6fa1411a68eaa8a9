' Shows the rows of SUNAT table 10 in a dockable tab. The whole list is rebuilt from
' Tabla10Repository.Listar on each filter keystroke, on each "Solo vigentes" toggle, on Refrescar,
' and after a successful edit. Each list item keeps its code in Tag. CodigoSeleccionado reads that
' Tag, and AbrirEditor passes the code to frmEditarTabla10 opened modally. The list is reloaded
' only when that dialog returns OK. The constructor builds the controls before the first Cargar,
' because Cargar reads the filter controls and fills the list.
Imports WeifenLuo.WinFormsUI.Docking

'' =========================================================================
''  frmTablaSunat10  —  Catálogo 10 de SUNAT (Tipos de Comprobante)
''  Pestaña (DockContent) con un ListView (lista) y un TextBox (filtro).
''  La edición se hace en una ventana modal frmEditarTabla10.
'' =========================================================================
Partial Public Class frmTablaSunat10
    Inherits DockContent

    ''' <summary>
    ''' Shared by every reload of this tab.
    ''' </summary>
    Private ReadOnly _repo As New Tabla10Repository()

    Public Sub New()
        Text = "SUNAT — Tabla 10 (Tipos de Comprobante)"
        Size = New Size(940, 540)
        InicializarUI()
        Cargar()
    End Sub

    Private Sub InicializarUI()
        '── ToolStrip superior
        _ts = New ToolStrip With {
            .Dock = DockStyle.Top,
            .GripStyle = ToolStripGripStyle.Hidden,
            .RenderMode = ToolStripRenderMode.System,
            .AutoSize = False,
            .Height = 36,
            .ImageScalingSize = New Size(16, 16)
        }
        Dim btnEditar As New ToolStripButton("✏ &Editar") With {
            .DisplayStyle = ToolStripItemDisplayStyle.Text,
            .AutoSize = True,
            .ForeColor = Color.FromArgb(30, 64, 175)
        }
        Dim btnRefrescar As New ToolStripButton("⟳ &Refrescar") With {
            .DisplayStyle = ToolStripItemDisplayStyle.Text,
            .AutoSize = True
        }
        ' With no selection, CodigoSeleccionado returns Nothing, and AbrirEditor answers that with
        ' a "Seleccione un código" message.
        AddHandler btnEditar.Click, Sub() AbrirEditor(CodigoSeleccionado())
        AddHandler btnRefrescar.Click, Sub() Cargar()
        _ts.Items.AddRange(New ToolStripItem() {btnEditar, New ToolStripSeparator(), btnRefrescar})

        '── Panel superior de filtro
        Dim pnlFiltro As New Panel With {
            .Dock = DockStyle.Top,
            .Height = 44,
            .BackColor = Color.FromArgb(248, 250, 252),
            .Padding = New Padding(10, 8, 10, 8)
        }

        Dim flp As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.LeftToRight, .WrapContents = False}

        flp.Controls.Add(New Label With {
            .Text = "Buscar:",
            .AutoSize = True,
            .Margin = New Padding(0, 7, 6, 0),
            .Font = New Font("Segoe UI", 9.0!, FontStyle.Bold)
        })

        _txtFiltro = New TextBox With {.Width = 360, .Margin = New Padding(0, 4, 16, 0), .Font = New Font("Segoe UI", 9.5!)}
        ' Every text change runs a full Listar query and rebuilds the list.
        AddHandler _txtFiltro.TextChanged, Sub() Cargar()
        flp.Controls.Add(_txtFiltro)

        ' Checked is set in the initializer before the handler is attached, so this default does
        ' not trigger an extra Cargar during setup.
        _chkSoloVigentes = New CheckBox With {.Text = "Solo vigentes", .Checked = True, .AutoSize = True, .Margin = New Padding(0, 7, 0, 0)}
        AddHandler _chkSoloVigentes.CheckedChanged, Sub() Cargar()
        flp.Controls.Add(_chkSoloVigentes)

        pnlFiltro.Controls.Add(flp)

        '── ListView central
        _lv = New ListView With {
            .Dock = DockStyle.Fill,
            .View = View.Details,
            .FullRowSelect = True,
            .MultiSelect = False,
            .GridLines = True,
            .HideSelection = False,
            .Font = New Font("Segoe UI", 9.5!),
            .BorderStyle = BorderStyle.FixedSingle,
            .BackColor = Color.White
        }
        _lv.Columns.Add("Código", 70)
        _lv.Columns.Add("Descripción corta", 170)
        _lv.Columns.Add("Descripción SUNAT", 540)
        _lv.Columns.Add("Vigente", 90)
        ' Opens the editor only when a row is selected. Double-clicking empty space does nothing
        ' and shows no message.
        AddHandler _lv.DoubleClick, Sub(s, e)
                                        If _lv.SelectedItems.Count > 0 Then AbrirEditor(CodigoSeleccionado())
                                    End Sub

        '── StatusStrip inferior
        Dim ss As New StatusStrip()
        _lblTotal = New ToolStripStatusLabel("0 registros")
        ss.Items.Add(_lblTotal)

        '── Ensamblar (orden inverso al Dock para que Fill vaya al final)
        Controls.Add(_lv)
        Controls.Add(pnlFiltro)
        Controls.Add(_ts)
        Controls.Add(ss)
    End Sub

    ''' <summary>
    ''' Clears the items and refills them from the current filter text and the vigente flag.
    ''' BeginUpdate and EndUpdate keep the list from repainting once per added row.
    ''' </summary>
    Private Sub Cargar()
        Try
            Dim dt = _repo.Listar(_txtFiltro.Text, _chkSoloVigentes.Checked)
            _lv.BeginUpdate()
            _lv.Items.Clear()
            For Each row As DataRow In dt.Rows
                ' A null vigente counts as 0. Only exactly 1 displays "SÍ", so a value such as 2
                ' displays "NO".
                Dim vigente As Integer = If(row.IsNull("vigente"), 0, Convert.ToInt32(row("vigente")))
                Dim item As New ListViewItem(If(row.IsNull("codigo"), "", row("codigo").ToString()))
                item.SubItems.Add(If(row.IsNull("descripcion_corta"), "", row("descripcion_corta").ToString()))
                item.SubItems.Add(If(row.IsNull("descripcion"), "", row("descripcion").ToString()))
                Dim sub4 = item.SubItems.Add(If(vigente = 1, "SÍ", "NO"))
                sub4.ForeColor = If(vigente = 1, Color.FromArgb(22, 163, 74), Color.FromArgb(180, 30, 30))
                ' Tag stores the code apart from the displayed text. A null code becomes an empty
                ' string, which AbrirEditor rejects.
                item.Tag = If(row.IsNull("codigo"), "", row("codigo").ToString())
                _lv.Items.Add(item)
            Next
            _lv.EndUpdate()
            ' The count comes from the returned rows, one item per row.
            _lblTotal.Text = $"{dt.Rows.Count} registro(s)"
        Catch ex As Exception
            EventLogHelper.LogError("frmTablaSunat10.Cargar", ex, Nothing)
            MessageBox.Show(Me, $"No se pudo cargar la lista: {ex.Message}", "Tabla 10 SUNAT",
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>Devuelve el código de la fila seleccionada, o Nothing.</summary>
    Private Function CodigoSeleccionado() As String
        ' Returns Nothing when there is no selection. Otherwise it returns the stored Tag text of
        ' the single selected row.
        If _lv.SelectedItems.Count = 0 Then Return Nothing
        Return Convert.ToString(_lv.SelectedItems(0).Tag)
    End Function

    ''' <summary>Abre la ventana modal de edición.</summary>
    Private Sub AbrirEditor(codigo As String)
        ' Rejects both Nothing and an empty code.
        If String.IsNullOrEmpty(codigo) Then
            MessageBox.Show(Me, "Seleccione un código.", "Editar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        ' Using disposes the dialog after ShowDialog. On OK the list reloads with the same filter,
        ' but the selection is lost because the items are cleared. On Cancel the list is left
        ' untouched.
        Using frm As New frmEditarTabla10(codigo)
            If frm.ShowDialog(Me) = DialogResult.OK Then
                Cargar()
            End If
        End Using
    End Sub
End Class
