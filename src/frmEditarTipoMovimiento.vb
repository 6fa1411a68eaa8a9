''' <summary>
''' Diálogo modal de alta / edición de un tipo de movimiento de almacén.
''' En edición (<c>idEdicion</c> indicado) los campos de clave (CODIGO / CLASE) quedan
''' bloqueados porque forman la clave primaria de los movimientos.
''' </summary>
Public Class frmEditarTipoMovimiento
    Inherits Form

    ''' <summary>
    ''' One repository instance serves the single read in Cargar and the existence check and write
    ''' in Guardar.
    ''' </summary>
    Private ReadOnly _repo As New TipoMovimientoRepository()
    ''' <summary>
    ''' Key of the record being edited, or Nothing for a new record. In edit mode Guardar writes
    ''' against this value and _claseOriginal, not against the text box.
    ''' </summary>
    Private ReadOnly _idOriginal As Integer?
    Private ReadOnly _claseOriginal As String
    ''' <summary>
    ''' Derived once from idEdicion.HasValue. It drives the title, the locking of the key fields,
    ''' and whether Guardar updates or inserts.
    ''' </summary>
    Private ReadOnly _esEdicion As Boolean

    ''' <summary>
    ''' Inicializar must run before Cargar, because Cargar fills the controls it creates and, on
    ''' failure, disables the AcceptButton it assigns. Passing Nothing for idEdicion opens an empty
    ''' form for a new record.
    ''' </summary>
    Public Sub New(idEdicion As Integer?, claseEdicion As String)
        _idOriginal = idEdicion
        _claseOriginal = claseEdicion
        _esEdicion = idEdicion.HasValue
        Inicializar()
        If _esEdicion Then Cargar()
    End Sub

    Private Sub Inicializar()
        ' Example: idEdicion 12 with class "Salida" gives the caption "Editar tipo — 12 (Salida)".
        Text = If(_esEdicion, $"Editar tipo — {_idOriginal} ({_claseOriginal})",
                               "Nuevo tipo de movimiento")
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(560, 560)
        Padding = New Padding(20, 16, 20, 16)

        ' Cabecera
        Dim lblTitulo As New Label With {
            .Text = If(_esEdicion, "Editar tipo de movimiento", "Nuevo tipo de movimiento"),
            .Dock = DockStyle.Top,
            .Height = 36,
            .Font = New Font("Segoe UI", 13, FontStyle.Bold),
            .ForeColor = Color.FromArgb(30, 41, 59),
            .Padding = New Padding(0, 0, 0, 6)
        }

        ' Formulario (etiquetas + entradas editables)
        Dim tlp As New TableLayoutPanel With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 2, .RowCount = 10,
            .Padding = New Padding(0, 12, 0, 12)
        }
        ' The first column is a fixed 150 px for the labels; the second takes all the remaining
        ' width for the inputs.
        tlp.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 150))
        tlp.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        ' Ten fixed 40 px rows, one per field, use 400 px of the 560 px client height, leaving
        ' room for the title and the button bar.
        For i = 0 To 9
            tlp.RowStyles.Add(New RowStyle(SizeType.Absolute, 40))
        Next

        ' Código (no editable al editar por ser clave primaria)
        tlp.Controls.Add(NuevoLabel("Código (id):"), 0, 0)
        ' Nine characters always fit the Integer range (999999999 is below 2147483647), so
        ' TryParse in Guardar can fail only on text that is not a plain number, never on overflow.
        _txtId = NuevoText(maxLen:=9)
        If _esEdicion Then
            ' The box is shown but locked. Guardar still validates this text, so it must hold the
            ' loaded numeric id for an edit to save.
            _txtId.ReadOnly = True
            _txtId.BackColor = Color.FromArgb(245, 245, 245)
        End If
        tlp.Controls.Add(_txtId, 1, 0)

        tlp.Controls.Add(NuevoLabel("Descripción:"), 0, 1)
        _txtDescripcion = NuevoText(maxLen:=50)
        tlp.Controls.Add(_txtDescripcion, 1, 1)

        tlp.Controls.Add(NuevoLabel("Clase:"), 0, 2)
        _cboClase = New ComboBox With {
            .Dock = DockStyle.Fill,
            .DropDownStyle = ComboBoxStyle.DropDownList,
            .Margin = New Padding(0, 8, 0, 8),
            .Font = New Font("Segoe UI", 10)
        }
        ' Cargar selects by these exact strings, so a stored class spelled any other way leaves
        ' the list with no selection.
        _cboClase.Items.AddRange(New Object() {"Ingreso", "Salida"})
        ' Because the list is disabled, in edit mode Guardar's class check depends entirely on
        ' what Cargar managed to select.
        If _esEdicion Then _cboClase.Enabled = False   ' clave primaria: no editable al editar
        tlp.Controls.Add(_cboClase, 1, 2)

        tlp.Controls.Add(NuevoLabel("Código SUNAT:"), 0, 3)
        _txtSunat = NuevoText(maxLen:=2)
        _txtSunat.Width = 60
        tlp.Controls.Add(_txtSunat, 1, 3)

        _chkTransferencia = NuevoCheck("Es transferencia entre almacenes/locales")
        tlp.Controls.Add(NuevoLabel("Transferencia:"), 0, 4)
        tlp.Controls.Add(_chkTransferencia, 1, 4)

        _chkReservado = NuevoCheck("Afecta stock reservado / comprometido")
        tlp.Controls.Add(NuevoLabel("Reservado:"), 0, 5)
        tlp.Controls.Add(_chkReservado, 1, 5)

        _chkGuia = NuevoCheck("Genera guía de remisión")
        tlp.Controls.Add(NuevoLabel("Guía:"), 0, 6)
        tlp.Controls.Add(_chkGuia, 1, 6)

        _chkExigeCosto = NuevoCheck("Obliga a ingresar el costo (compra)")
        tlp.Controls.Add(NuevoLabel("Exige costo:"), 0, 7)
        tlp.Controls.Add(_chkExigeCosto, 1, 7)

        _chkAfectaPromedio = NuevoCheck("Recalcula el costo promedio ponderado")
        tlp.Controls.Add(NuevoLabel("Afecta promedio:"), 0, 8)
        tlp.Controls.Add(_chkAfectaPromedio, 1, 8)

        _chkActivo = NuevoCheck("Activo (disponible para usar)")
        ' New records start active; Cargar overwrites this value in edit mode.
        _chkActivo.Checked = True
        tlp.Controls.Add(NuevoLabel("Estado:"), 0, 9)
        tlp.Controls.Add(_chkActivo, 1, 9)

        ' Botonera inferior
        Dim pnlBotones As New FlowLayoutPanel With {
            .Dock = DockStyle.Bottom,
            .Height = 56,
            .FlowDirection = FlowDirection.RightToLeft,
            .Padding = New Padding(0, 12, 0, 0)
        }
        ' Its DialogResult closes the dialog with Cancel without any handler, and the caller then
        ' skips reloading.
        Dim btnCancelar As New Button With {
            .Text = "Cancelar", .Width = 100, .Height = 34, .DialogResult = DialogResult.Cancel,
            .Font = New Font("Segoe UI", 9.5F), .Margin = New Padding(8, 0, 0, 0)}
        ' This button has no DialogResult of its own, so a failed validation in Guardar leaves the
        ' dialog open; Guardar sets OK itself only after a successful write.
        Dim btnGuardar As New Button With {
            .Text = "Guardar", .Width = 110, .Height = 34,
            .BackColor = Color.FromArgb(30, 64, 175), .ForeColor = Color.White,
            .FlatStyle = FlatStyle.Flat, .Font = New Font("Segoe UI", 9.5F, FontStyle.Bold)}
        btnGuardar.FlatAppearance.BorderSize = 0
        AddHandler btnGuardar.Click, Sub() Guardar()
        ' With RightToLeft flow the first button added sits at the right edge, so Cancelar ends up
        ' to the right of Guardar.
        pnlBotones.Controls.Add(btnCancelar)
        pnlBotones.Controls.Add(btnGuardar)

        ' The Fill table is added before the Bottom and Top docked controls, so those claim their
        ' edges first and the table takes only the space left between them.
        Controls.Add(tlp)
        Controls.Add(pnlBotones)
        Controls.Add(lblTitulo)

        ' Enter triggers Guardar and Esc triggers Cancelar. Cargar also reads AcceptButton back to
        ' disable saving when loading fails.
        AcceptButton = btnGuardar
        CancelButton = btnCancelar
    End Sub

    ''' <summary>
    ''' These helpers give every label, text box and check box the same font and margins, so the
    ''' rows line up in the 40 px grid.
    ''' </summary>
    Private Function NuevoLabel(text As String) As Label
        Return New Label With {
            .Text = text, .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft,
            .Font = New Font("Segoe UI", 9.5F, FontStyle.Bold), .ForeColor = Color.FromArgb(71, 85, 105)}
    End Function

    Private Function NuevoText(maxLen As Integer) As TextBox
        Return New TextBox With {
            .Dock = DockStyle.Fill, .MaxLength = maxLen, .Margin = New Padding(0, 8, 0, 8),
            .Font = New Font("Segoe UI", 10)}
    End Function

    Private Function NuevoCheck(text As String) As CheckBox
        Return New CheckBox With {
            .Text = text, .AutoSize = True, .Margin = New Padding(0, 11, 0, 0),
            .Font = New Font("Segoe UI", 9.5F)}
    End Function

    ' ---------------- Carga / Guardado ----------------
    Private Sub Cargar()
        ' Errors here are logged and reported; the dialog still opens, showing whatever fields
        ' were filled before the failure, but saving is disabled.
        Try
            ' The key is the id plus the class, so both values from the constructor are needed to
            ' find the row.
            Dim r = _repo.ObtenerPorId(CType(_idOriginal, Integer), _claseOriginal)
            ' With no matching row the fields stay empty, and Guardar then stops at the
            ' numeric-code check, so nothing can be saved.
            If r Is Nothing Then Return
            _txtId.Text = If(r.IsNull("id"), "", r("id").ToString())
            _txtDescripcion.Text = If(r.IsNull("Descripcion"), "", r("Descripcion").ToString())
            ' A null class falls back to "Ingreso".
            _cboClase.SelectedItem = If(r.IsNull("Clase"), "Ingreso", r("Clase").ToString())
            _txtSunat.Text = If(r.IsNull("Sunat"), "", r("Sunat").ToString())
            ' Flags are stored as integers and only exactly 1 checks the box; null, 0 or, for
            ' example, 2 leave it clear.
            _chkTransferencia.Checked = Not r.IsNull("Transferencia") AndAlso Convert.ToInt32(r("Transferencia")) = 1
            _chkReservado.Checked = Not r.IsNull("Reservado") AndAlso Convert.ToInt32(r("Reservado")) = 1
            _chkGuia.Checked = Not r.IsNull("Guia") AndAlso Convert.ToInt32(r("Guia")) = 1
            _chkExigeCosto.Checked = Not r.IsNull("ExigeCosto") AndAlso Convert.ToInt32(r("ExigeCosto")) = 1
            _chkAfectaPromedio.Checked = Not r.IsNull("AfectaPromedio") AndAlso Convert.ToInt32(r("AfectaPromedio")) = 1
            ' Unlike the other flags, a null Estado counts as active: null gives True, 1 gives
            ' True and 0 gives False.
            _chkActivo.Checked = r.IsNull("Estado") OrElse Convert.ToInt32(r("Estado")) = 1
        Catch ex As Exception
            EventLogHelper.LogError("frmEditarTipoMovimiento.Cargar", ex, $"{_idOriginal}|{_claseOriginal}")
            DirectCast(AcceptButton, Button).Enabled = False
            MessageBox.Show($"No se pudo cargar el tipo de movimiento: {ex.Message}", "Cargar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Validates the code, then the description, then the class. The first failure warns, focuses
    ''' that field and returns with the dialog still open. Any exception is logged and shown, which
    ''' also leaves the dialog open.
    ''' </summary>
    Private Sub Guardar()
        Try
            Dim idTxt As String = _txtId.Text.Trim()
            Dim desc As String = _txtDescripcion.Text.Trim()
            ' Convert.ToString turns no selection (Nothing) into an empty string, which the class
            ' check below rejects.
            Dim clase As String = Convert.ToString(_cboClase.SelectedItem)

            Dim id As Integer
            If String.IsNullOrEmpty(idTxt) OrElse Not Integer.TryParse(idTxt, id) Then
                MessageBox.Show(Me, "Ingrese un código numérico.", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                _txtId.Focus()
                Return
            End If
            If String.IsNullOrEmpty(desc) Then
                MessageBox.Show(Me, "Ingrese la descripción.", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                _txtDescripcion.Focus()
                Return
            End If
            If String.IsNullOrEmpty(clase) Then
                MessageBox.Show(Me, "Seleccione la clase (Ingreso o Salida).", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                _cboClase.Focus()
                Return
            End If

            ' Each check box becomes 1 or 0 for storage, the same encoding Cargar reads back.
            Dim tr = If(_chkTransferencia.Checked, 1, 0)
            Dim rs = If(_chkReservado.Checked, 1, 0)
            Dim gu = If(_chkGuia.Checked, 1, 0)
            Dim ec = If(_chkExigeCosto.Checked, 1, 0)
            Dim ap = If(_chkAfectaPromedio.Checked, 1, 0)
            Dim est = If(_chkActivo.Checked, 1, 0)
            Dim sunat As String = _txtSunat.Text.Trim()

            ' Edit mode writes to the original key, so the id and class read from the form are not
            ' used here and an update never changes the class.
            If _esEdicion Then
                _repo.Actualizar(CType(_idOriginal, Integer), _claseOriginal, desc, sunat, tr, rs, gu, ec, ap, est)
            Else
                ' The duplicate check is needed only for inserts, since edits cannot change the
                ' key. Example: an existing 5/Ingreso blocks a new 5/Ingreso but not 5/Salida.
                If _repo.Existe(id, clase) Then
                    MessageBox.Show(Me, $"Ya existe un tipo de movimiento {id} con clase '{clase}'.",
                                    "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    _txtId.Focus()
                    Return
                End If
                _repo.Insertar(id, desc, clase, sunat, tr, rs, gu, ec, ap, est)
            End If
            ' Returning OK signals a saved record to whoever opened the dialog.
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            EventLogHelper.LogError("frmEditarTipoMovimiento.Guardar", ex, Nothing)
            MessageBox.Show(Me, $"No se pudo guardar: {ex.Message}", "Guardar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
