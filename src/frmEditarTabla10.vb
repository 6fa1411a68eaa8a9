'' =========================================================================
''  frmEditarTabla10  —  Ventana modal de edición
''  Solo permite editar descripcion (corta y SUNAT) y vigente.
''  No elimina ni inserta filas.
'' =========================================================================
Partial Public Class frmEditarTabla10
    Inherits Form

    ''' <summary>
    ''' Owned by this dialog. Cargar reads the row through it, and Guardar writes the row back
    ''' through it.
    ''' </summary>
    Private ReadOnly _repo As New Tabla10Repository()
    ''' <summary>
    ''' Key of the row being edited, fixed when the dialog is built. Guardar sends this value to
    ''' Actualizar, not the text in the code box, so the box is only for display.
    ''' </summary>
    Private ReadOnly _codigo As String

    ''' <summary>
    ''' Inicializar must run before Cargar, because Cargar writes into the text boxes and checkbox
    ''' that Inicializar creates and assigns.
    ''' </summary>
    Public Sub New(codigo As String)
        _codigo = codigo
        Inicializar()
        Cargar()
    End Sub

    Private Sub Inicializar()
        Text = $"Editar código {_codigo} — Tabla 10 SUNAT"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(560, 340)
        Padding = New Padding(20, 16, 20, 16)

        Dim lblTitulo As New Label With {
            .Text = "Editar tipo de comprobante",
            .Dock = DockStyle.Top,
            .Height = 36,
            .Font = New Font("Segoe UI", 13.0!, FontStyle.Bold),
            .ForeColor = Color.FromArgb(30, 41, 59),
            .Padding = New Padding(0, 0, 0, 6)
        }

        Dim tlp As New TableLayoutPanel With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 2,
            .RowCount = 4,
            .Padding = New Padding(0, 12, 0, 12)
        }
        ' The label column is fixed at 150 px and the editor column takes the rest: 560 client
        ' width minus 40 padding leaves 520, so the editors get about 370 px.
        tlp.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 150))
        tlp.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        tlp.RowStyles.Add(New RowStyle(SizeType.Absolute, 44))
        tlp.RowStyles.Add(New RowStyle(SizeType.Absolute, 44))
        ' The third row is twice the usual 44 px height so the multiline SUNAT description has
        ' room to show several lines.
        tlp.RowStyles.Add(New RowStyle(SizeType.Absolute, 88))
        tlp.RowStyles.Add(New RowStyle(SizeType.Absolute, 44))

        ' Fila 0 — Código (solo lectura)
        tlp.Controls.Add(NuevoLabel("Código:"), 0, 0)
        ' This box is read-only and limited to two characters. It only displays the loaded code,
        ' since saving always uses _codigo.
        _txtCodigo = NuevoText(2)
        _txtCodigo.ReadOnly = True
        _txtCodigo.BackColor = Color.FromArgb(245, 245, 245)
        tlp.Controls.Add(_txtCodigo, 1, 0)

        ' Fila 1 — Descripción corta
        tlp.Controls.Add(NuevoLabel("Descripción corta:"), 0, 1)
        _txtDescCorta = NuevoText(50)
        tlp.Controls.Add(_txtDescCorta, 1, 1)

        ' Fila 2 — Descripción SUNAT
        tlp.Controls.Add(NuevoLabel("Descripción SUNAT:"), 0, 2)
        _txtDescripcion = New TextBox With {
            .Dock = DockStyle.Fill,
            .Multiline = True,
            .MaxLength = 255,
            .ScrollBars = ScrollBars.Vertical,
            .Margin = New Padding(0, 10, 0, 10),
            .Font = New Font("Segoe UI", 10.0!)
        }
        tlp.Controls.Add(_txtDescripcion, 1, 2)

        ' Fila 3 — Vigente
        tlp.Controls.Add(NuevoLabel("Vigente:"), 0, 3)
        ' Starts checked, but Cargar overwrites this whenever a row is found. The default only
        ' remains if no row comes back or loading fails first.
        _chkVigente = New CheckBox With {
            .Text = "Vigente",
            .Checked = True,
            .AutoSize = True,
            .Margin = New Padding(0, 13, 0, 0),
            .Font = New Font("Segoe UI", 10.0!)
        }
        tlp.Controls.Add(_chkVigente, 1, 3)

        ' Botones inferiores
        Dim flp As New FlowLayoutPanel With {
            .Dock = DockStyle.Bottom,
            .Height = 56,
            .FlowDirection = FlowDirection.RightToLeft,
            .Padding = New Padding(0, 12, 0, 0)
        }
        ' Its DialogResult closes the modal dialog with Cancel without any handler, and nothing is
        ' saved.
        Dim btnCancelar As New Button With {
            .Text = "Cancelar", .Width = 100, .Height = 34,
            .DialogResult = DialogResult.Cancel,
            .Font = New Font("Segoe UI", 9.5!),
            .Margin = New Padding(8, 0, 0, 0)
        }
        ' Guardar has no DialogResult of its own. The handler sets OK only after a successful
        ' save, so a failed validation or a failed save leaves the dialog open.
        Dim btnGuardar As New Button With {
            .Text = "Guardar", .Width = 110, .Height = 34,
            .BackColor = Color.FromArgb(30, 64, 175),
            .ForeColor = Color.White,
            .FlatStyle = FlatStyle.Flat,
            .Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
        }
        btnGuardar.FlatAppearance.BorderSize = 0
        AddHandler btnGuardar.Click, AddressOf Guardar
        flp.Controls.Add(btnCancelar)
        flp.Controls.Add(btnGuardar)

        ' Docking is laid out from the last control added to the first. The title therefore takes
        ' the top, the button bar takes the bottom, and the table fills what remains.
        Controls.Add(tlp)
        Controls.Add(flp)
        Controls.Add(lblTitulo)
        ' Enter triggers Guardar and Esc triggers Cancelar. The multiline box keeps AcceptsReturn
        ' at false, so Enter there also saves instead of adding a new line.
        AcceptButton = btnGuardar
        CancelButton = btnCancelar
    End Sub

    Private Function NuevoLabel(text As String) As Label
        Return New Label With {
            .Text = text,
            .Dock = DockStyle.Fill,
            .TextAlign = ContentAlignment.MiddleLeft,
            .Font = New Font("Segoe UI", 9.5!, FontStyle.Bold),
            .ForeColor = Color.FromArgb(71, 85, 105)
        }
    End Function

    Private Function NuevoText(maxLen As Integer) As TextBox
        Return New TextBox With {
            .Dock = DockStyle.Fill,
            .MaxLength = maxLen,
            .Margin = New Padding(0, 10, 0, 10),
            .Font = New Font("Segoe UI", 10.0!)
        }
    End Function

    ''' <summary>
    ''' If no row is returned, all fields stay empty. Null text columns become empty strings.
    ''' Vigente is checked only when the value is non-null and equals 1, so 0 or 2 leave it
    ''' unchecked.
    ''' </summary>
    Private Sub Cargar()
        Try
            Dim row As DataRow = _repo.ObtenerPorCodigo(_codigo)
            If row Is Nothing Then Return
            _txtCodigo.Text = row("codigo").ToString()
            _txtDescCorta.Text = If(row.IsNull("descripcion_corta"), "", row("descripcion_corta").ToString())
            _txtDescripcion.Text = If(row.IsNull("descripcion"), "", row("descripcion").ToString())
            _chkVigente.Checked = (Not row.IsNull("vigente") AndAlso Convert.ToInt32(row("vigente")) = 1)
        Catch ex As Exception
            ' The error is logged together with the code and shown to the user. The dialog stays
            ' open with any fields that were filled before the failure.
            EventLogHelper.LogError("frmEditarTabla10.Cargar", ex, _codigo)
            MessageBox.Show(Me, $"No se pudo cargar el registro: {ex.Message}", "Editar",
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Both texts are trimmed before checking, so whitespace-only input such as "   " counts as
    ''' empty and is rejected. The short description is checked first.
    ''' </summary>
    Private Sub Guardar(sender As Object, e As EventArgs)
        Dim descCorta = _txtDescCorta.Text.Trim()
        Dim descripcion = _txtDescripcion.Text.Trim()

        If String.IsNullOrEmpty(descCorta) Then
            MessageBox.Show(Me, "La descripción corta es obligatoria.", "Validación",
                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            _txtDescCorta.Focus()
            Return
        End If
        If String.IsNullOrEmpty(descripcion) Then
            MessageBox.Show(Me, "La descripción SUNAT es obligatoria.", "Validación",
                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            _txtDescripcion.Focus()
            Return
        End If

        Try
            ' The trimmed texts and vigente as 1 or 0 are saved. Setting OK before Close lets
            ' frmTablaSunat10.AbrirEditor know it should reload its list.
            _repo.Actualizar(_codigo, descripcion, descCorta, If(_chkVigente.Checked, 1, 0))
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            ' After a failed save the dialog stays open, so the user can retry without retyping.
            EventLogHelper.LogError("frmEditarTabla10.Guardar", ex, _codigo)
            MessageBox.Show(Me, $"No se pudo guardar: {ex.Message}", "Guardar",
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
