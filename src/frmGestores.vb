Imports WeifenLuo.WinFormsUI.Docking

''' <summary>
''' Mantenimiento de los gestores de cobranza (tbl_gestores) a través de GestorRepository.
''' DockContent de lista; el alta/edición va a un diálogo modal.
''' </summary>
Public Class frmGestores
    Inherits DockContent

    ''' <summary>
    ''' This single repository instance handles listing, lookup, the existence check, insert, update
    ''' and delete for the whole form.
    ''' </summary>
    Private ReadOnly _repo As New GestorRepository()
    Private _lv As ListView
    Private _txtFiltro As TextBox
    Private _chkSoloActivos As CheckBox
    Private _lblTotal As ToolStripStatusLabel

    Public Sub New()
        Text = "Gestores"
        Size = New Size(820, 520)
        InicializarUI()
        ' The list is filled in the constructor, before the form is shown. Cargar has no handle
        ' check, so this works.
        Cargar()
    End Sub

    Private Sub InicializarUI()
        Dim ts As New ToolStrip With {.Dock = DockStyle.Top, .GripStyle = ToolStripGripStyle.Hidden, .RenderMode = ToolStripRenderMode.System}
        Dim btnNuevo As New ToolStripButton("➕ &Nuevo") With {.DisplayStyle = ToolStripItemDisplayStyle.Text}
        Dim btnEditar As New ToolStripButton("✏ &Editar") With {.DisplayStyle = ToolStripItemDisplayStyle.Text}
        Dim btnEliminar As New ToolStripButton("🗑 E&liminar") With {.DisplayStyle = ToolStripItemDisplayStyle.Text, .ForeColor = Color.Firebrick}
        Dim btnRefrescar As New ToolStripButton("⟳ &Refrescar") With {.DisplayStyle = ToolStripItemDisplayStyle.Text}
        ' Passing Nothing as the id puts AbrirEditor in create mode.
        AddHandler btnNuevo.Click, Sub() AbrirEditor(Nothing)
        AddHandler btnEditar.Click, Sub() EditarSeleccionado()
        AddHandler btnEliminar.Click, Sub() EliminarSeleccionado()
        AddHandler btnRefrescar.Click, Sub() Cargar()
        ts.Items.AddRange(New ToolStripItem() {btnNuevo, btnEditar, btnEliminar, New ToolStripSeparator(), btnRefrescar})

        Dim flow As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 36, .WrapContents = False, .Padding = New Padding(8, 6, 8, 0)}
        _txtFiltro = New TextBox With {.Width = 300}
        ' The box starts checked, so the first load lists only active collectors.
        _chkSoloActivos = New CheckBox With {.Text = "Solo activos", .Checked = True, .AutoSize = True}
        flow.Controls.AddRange(New Control() {New Label With {.Text = "Buscar:", .AutoSize = True, .Margin = New Padding(0, 5, 6, 0)}, _txtFiltro, _chkSoloActivos})
        ' Attached after the initial values, so setting those values doesn't reload. Each
        ' keystroke in the search box queries the repository again.
        AddHandler _txtFiltro.TextChanged, Sub() Cargar()
        AddHandler _chkSoloActivos.CheckedChanged, Sub() Cargar()

        _lv = New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .MultiSelect = False, .GridLines = True, .HideSelection = False}
        _lv.Columns.Add("Código", 90)
        _lv.Columns.Add("Nombres", 260)
        _lv.Columns.Add("Teléfono", 110)
        _lv.Columns.Add("Email", 200)
        _lv.Columns.Add("Estado", 90)
        AddHandler _lv.DoubleClick, Sub() If _lv.SelectedItems.Count > 0 Then EditarSeleccionado()

        Dim ss As New StatusStrip()
        _lblTotal = New ToolStripStatusLabel("0 gestores")
        ss.Items.Add(_lblTotal)

        ' The last added control docks first. The status strip and toolbar take the edges, the
        ' filter row goes under the toolbar, and the list fills the rest.
        Controls.Add(_lv)
        Controls.Add(flow)
        Controls.Add(ts)
        Controls.Add(ss)
    End Sub

    Private Sub Cargar()
        Try
            ' Listar receives the raw filter text and the active flag. The rows it returns must
            ' carry the id, Nombres, Telefono, Email and Estado columns read below.
            Dim dt = _repo.Listar(_txtFiltro.Text, _chkSoloActivos.Checked)
            _lv.BeginUpdate()
            _lv.Items.Clear()
            For Each r As DataRow In dt.Rows
                ' Only Estado = 1 counts as active; null, 0 or any other number shows INACTIVO. A
                ' non-numeric Estado makes Convert.ToInt32 throw, and the Catch below handles it.
                Dim activo As Boolean = Not r.IsNull("Estado") AndAlso Convert.ToInt32(r("Estado")) = 1
                Dim it As New ListViewItem(Convert.ToString(r("id")))
                it.SubItems.Add(Convert.ToString(r("Nombres")))
                it.SubItems.Add(Convert.ToString(r("Telefono")))
                it.SubItems.Add(Convert.ToString(r("Email")))
                it.SubItems.Add(If(activo, "ACTIVO", "INACTIVO"))
                ' The code is kept as a String in Tag and becomes the id passed to the editor and
                ' to Eliminar.
                it.Tag = Convert.ToString(r("id"))
                _lv.Items.Add(it)
            Next
            _lv.EndUpdate()
            _lblTotal.Text = $"{dt.Rows.Count} gestor(es)"
        Catch ex As Exception
            EventLogHelper.LogError("frmGestores.Cargar", ex, Nothing)
            MessageBox.Show(Me, $"No se pudo cargar la lista: {ex.Message}", "Gestores", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Nothing stands for "no selection", and both callers test for it before acting.
    ''' </summary>
    Private Function IdSeleccionado() As String
        If _lv.SelectedItems.Count = 0 Then Return Nothing
        Return Convert.ToString(_lv.SelectedItems(0).Tag)
    End Function

    Private Sub EditarSeleccionado()
        Dim id = IdSeleccionado()
        If id Is Nothing Then
            MessageBox.Show(Me, "Seleccione un gestor.", "Editar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        AbrirEditor(id)
    End Sub

    Private Sub EliminarSeleccionado()
        Dim id = IdSeleccionado()
        If id Is Nothing Then
            MessageBox.Show(Me, "Seleccione un gestor.", "Eliminar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        ' The confirmation names the code. Any answer other than Yes returns without touching the
        ' database.
        If MessageBox.Show(Me, $"¿Eliminar el gestor {id}?" & vbCrLf & vbCrLf &
                           "Si ya tiene entregas a rendir, mejor desactívelo en vez de borrarlo.",
                           "Confirmar", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then Return
        Try
            ' The list is reloaded only after a successful delete. On failure it stays as it was,
            ' and the code is logged with the error.
            _repo.Eliminar(id)
            Cargar()
        Catch ex As Exception
            EventLogHelper.LogError("frmGestores.Eliminar", ex, id)
            MessageBox.Show(Me, $"No se pudo eliminar: {ex.Message}", "Eliminar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>Alta (id Nothing) o edición del gestor; recarga la lista si se guardó.</summary>
    Private Sub AbrirEditor(id As String)
        ' In edit mode the row is fetched once, before the dialog is built, so the fields show the
        ' database values at this moment rather than the list's.
        Dim fila As DataRow = If(id Is Nothing, Nothing, _repo.ObtenerPorId(id))
        ' The dialog is built in code and disposed by Using after ShowDialog returns.
        Using f As New Form With {.Text = If(id Is Nothing, "Nuevo gestor", "Editar gestor " & id), .FormBorderStyle = FormBorderStyle.FixedDialog,
                                  .StartPosition = FormStartPosition.CenterParent, .MinimizeBox = False, .MaximizeBox = False, .ClientSize = New Size(420, 300)}
            ' Two columns: a fixed 110-pixel label column and a field column taking the rest.
            ' Controls added without a cell position flow left to right, so each label/control
            ' pair below forms one row.
            Dim campos As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .Padding = New Padding(10)}
            campos.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 110))
            campos.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
            ' The code can be edited only when creating. In edit mode it stays as loaded, so
            ' codigo equals id when Actualizar is called.
            Dim txtId As New TextBox With {.Dock = DockStyle.Fill, .Enabled = (id Is Nothing)}
            Dim txtNom As New TextBox With {.Dock = DockStyle.Fill}
            Dim txtTel As New TextBox With {.Dock = DockStyle.Fill}
            Dim txtEmail As New TextBox With {.Dock = DockStyle.Fill}
            Dim txtDir As New TextBox With {.Dock = DockStyle.Fill}
            Dim txtObs As New TextBox With {.Dock = DockStyle.Fill}
            ' New collectors default to active.
            Dim chkActivo As New CheckBox With {.Text = "Activo", .Checked = True}
            ' The checkbox gets an empty label, which places it in the field column like the text
            ' boxes.
            For Each par In {Tuple.Create("Código:", CType(txtId, Control)), Tuple.Create("Nombres:", CType(txtNom, Control)),
                             Tuple.Create("Teléfono:", CType(txtTel, Control)), Tuple.Create("Email:", CType(txtEmail, Control)),
                             Tuple.Create("Dirección:", CType(txtDir, Control)), Tuple.Create("Observaciones:", CType(txtObs, Control)),
                             Tuple.Create("", CType(chkActivo, Control))}
                campos.Controls.Add(New Label With {.Text = par.Item1, .AutoSize = True, .Margin = New Padding(0, 6, 0, 0)})
                campos.Controls.Add(par.Item2)
            Next
            If fila IsNot Nothing Then
                txtId.Text = Convert.ToString(fila("id"))
                txtNom.Text = Convert.ToString(fila("Nombres"))
                txtTel.Text = Convert.ToString(fila("Telefono"))
                txtEmail.Text = Convert.ToString(fila("Email"))
                txtDir.Text = Convert.ToString(fila("Direccion"))
                txtObs.Text = Convert.ToString(fila("Observaciones"))
                ' Same rule as the list: active only when Estado is exactly 1.
                chkActivo.Checked = Not fila.IsNull("Estado") AndAlso Convert.ToInt32(fila("Estado")) = 1
            End If
            ' Added to the form after campos, so it docks first at the bottom and campos, with
            ' Fill, takes the space above.
            Dim btnGuardar As New Button With {.Text = "Guardar", .Dock = DockStyle.Bottom, .Height = 36}
            AddHandler btnGuardar.Click, Sub()
                                             ' Code and name are trimmed before the check and the
                                             ' save. Phone, email, address and notes are passed as
                                             ' typed.
                                             Dim codigo = txtId.Text.Trim()
                                             If codigo.Length = 0 OrElse txtNom.Text.Trim().Length = 0 Then
                                                 MessageBox.Show(f, "Código y nombres son obligatorios.", "Gestores", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                                 Return
                                             End If
                                             Try
                                                 If id Is Nothing Then
                                                     ' The duplicate check runs only on create. A
                                                     ' duplicate leaves the dialog open so the user can
                                                     ' change the code.
                                                     If _repo.Existe(codigo) Then
                                                         MessageBox.Show(f, $"Ya existe un gestor con el código {codigo}.", "Gestores", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                                         Return
                                                     End If
                                                     ' Estado is stored as 1 or 0 from the checkbox, the
                                                     ' same values the list reads back.
                                                     _repo.Insertar(codigo, txtNom.Text.Trim(), txtTel.Text, txtEmail.Text, txtDir.Text, txtObs.Text, If(chkActivo.Checked, 1, 0))
                                                 Else
                                                     _repo.Actualizar(codigo, txtNom.Text.Trim(), txtTel.Text, txtEmail.Text, txtDir.Text, txtObs.Text, If(chkActivo.Checked, 1, 0))
                                                 End If
                                                 ' Setting DialogResult on a modal form closes it and
                                                 ' makes ShowDialog return OK. After an exception the
                                                 ' dialog stays open with the entered data.
                                                 f.DialogResult = DialogResult.OK
                                             Catch ex As Exception
                                                 EventLogHelper.LogError("frmGestores.Guardar", ex, codigo)
                                                 MessageBox.Show(f, $"No se pudo guardar: {ex.Message}", "Gestores", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                             End Try
                                         End Sub
            f.Controls.Add(campos)
            f.Controls.Add(btnGuardar)
            ' Only a successful save reloads the list. Closing with the window's X returns Cancel
            ' and leaves the list untouched.
            If f.ShowDialog(Me) = DialogResult.OK Then Cargar()
        End Using
    End Sub

End Class
