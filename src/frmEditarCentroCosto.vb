' Modal dialog that creates or edits one cost center through CentroCostoRepository. The
' constructor chooses the mode from whether an id was passed, builds the layout, and in edit mode
' fills the fields from the stored row. Guardar validates the input, inserts or updates, and sets
' DialogResult to OK so the calling list reloads. Validation or database failures keep the dialog
' open.
Imports System
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Diálogo alta/edición de un centro de costo (id, descripción y estado).
''' </summary>
Public Class frmEditarCentroCosto

    Private ReadOnly _repo As New CentroCostoRepository()
    ''' <summary>
    ''' This is the key used for loading and updating in edit mode. The id text box is read-only in
    ''' that mode, so the code cannot be changed.
    ''' </summary>
    Private ReadOnly _idOriginal As String
    Private ReadOnly _esEdicion As Boolean

    Public Sub New(idEdicion As String)
        MyBase.New()
        _idOriginal = idEdicion
        ' Nothing or an empty string both mean creation mode. The flag must be set before
        ' Inicializar, which uses it for the title and the read-only id field.
        _esEdicion = Not String.IsNullOrEmpty(idEdicion)
        Inicializar()
        ' Cargar runs after Inicializar because it writes into the controls created there.
        If _esEdicion Then Cargar()
    End Sub

    Private Sub Inicializar()
        Me.Text = If(_esEdicion, String.Format("Editar centro de costo — {0}", _idOriginal), "Nuevo centro de costo")
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(520, 330)
        Me.Padding = New Padding(20, 16, 20, 16)

        Dim lblTitulo = New Label() With {
            .Text = If(_esEdicion, "Editar centro de costo", "Nuevo centro de costo"),
            .Dock = DockStyle.Top, .Height = 36,
            .Font = New Font("Segoe UI", 13.0F, FontStyle.Bold),
            .ForeColor = Color.FromArgb(30, 41, 59),
            .Padding = New Padding(0, 0, 0, 6)
        }

        Dim tbl As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill, .ColumnCount = 2, .RowCount = 3,
            .Padding = New Padding(0, 12, 0, 12)
        }
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 130.0F))
        tbl.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0F))
        tbl.RowStyles.Add(New RowStyle(SizeType.Absolute, 44.0F))
        tbl.RowStyles.Add(New RowStyle(SizeType.Absolute, 44.0F))
        tbl.RowStyles.Add(New RowStyle(SizeType.Absolute, 44.0F))

        tbl.Controls.Add(NuevoLabel("Código:"), 0, 0)
        ' MaxLength caps the code at 10 characters, and the description box below caps it at 50.
        _txtId = New TextBox() With {
            .Dock = DockStyle.Fill, .MaxLength = 10,
            .Margin = New Padding(0, 10, 0, 10),
            .Font = New Font("Segoe UI", 10.0F)
        }
        If _esEdicion Then
            _txtId.ReadOnly = True
            _txtId.BackColor = Color.FromArgb(245, 245, 245)
        End If
        tbl.Controls.Add(_txtId, 1, 0)

        tbl.Controls.Add(NuevoLabel("Descripción:"), 0, 1)
        _txtDesc = New TextBox() With {
            .Dock = DockStyle.Fill, .MaxLength = 50,
            .Margin = New Padding(0, 10, 0, 10),
            .Font = New Font("Segoe UI", 10.0F)
        }
        tbl.Controls.Add(_txtDesc, 1, 1)

        tbl.Controls.Add(NuevoLabel("Estado:"), 0, 2)
        _chkActivo = New CheckBox() With {
            .Text = "Activo", .Checked = True, .AutoSize = True,
            .Margin = New Padding(0, 13, 0, 0),
            .Font = New Font("Segoe UI", 10.0F)
        }
        tbl.Controls.Add(_chkActivo, 1, 2)

        Dim flBot = New FlowLayoutPanel() With {
            .Dock = DockStyle.Bottom, .Height = 56, .FlowDirection = FlowDirection.RightToLeft,
            .Padding = New Padding(0, 12, 0, 0)
        }
        ' Setting DialogResult to Cancel makes this button close the dialog without any handler.
        Dim btnCancel = New Button() With {
            .Text = "Cancelar", .Width = 100, .Height = 34,
            .DialogResult = DialogResult.Cancel,
            .Font = New Font("Segoe UI", 9.5F), .Margin = New Padding(8, 0, 0, 0)
        }
        ' This button has no DialogResult of its own, so the dialog stays open until Guardar sets
        ' OK after a successful save.
        Dim btnGuardar = New Button() With {
            .Text = "Guardar", .Width = 110, .Height = 34,
            .BackColor = Color.FromArgb(30, 64, 175), .ForeColor = Color.White,
            .FlatStyle = FlatStyle.Flat,
            .Font = New Font("Segoe UI", 9.5F, FontStyle.Bold)
        }
        btnGuardar.FlatAppearance.BorderSize = 0
        AddHandler btnGuardar.Click, Sub() Guardar()
        flBot.Controls.Add(btnCancel)
        flBot.Controls.Add(btnGuardar)

        ' The Fill table is added first, so the bottom button panel and the top title, added
        ' later, take their edges before the table fills the middle.
        Me.Controls.Add(tbl)
        Me.Controls.Add(flBot)
        Me.Controls.Add(lblTitulo)

        ' Enter runs Guardar and Escape cancels.
        Me.AcceptButton = btnGuardar
        Me.CancelButton = btnCancel
    End Sub

    Private Function NuevoLabel(text As String) As Label
        Return New Label() With {
            .Text = text, .Dock = DockStyle.Fill,
            .TextAlign = ContentAlignment.MiddleLeft,
            .Font = New Font("Segoe UI", 9.5F, FontStyle.Bold),
            .ForeColor = Color.FromArgb(71, 85, 105)
        }
    End Function

    Private Sub Cargar()
        Try
            Dim row = _repo.ObtenerPorId(_idOriginal)
            ' If the row no longer exists, the fields stay empty.
            If row Is Nothing Then Return
            _txtId.Text = If(row.IsNull("id"), "", row("id").ToString())
            _txtDesc.Text = If(row.IsNull("Descripcion"), "", row("Descripcion").ToString())
            ' A NULL Estado counts as active here, so the checkbox starts checked.
            _chkActivo.Checked = (row.IsNull("Estado") OrElse Convert.ToInt32(row("Estado")) = 1)
        Catch ex As Exception
            ' Load errors are only logged, and the dialog still opens with whatever fields were
            ' filled.
            EventLogHelper.LogError("frmEditarCentroCosto.Cargar", ex, _idOriginal)
        End Try
    End Sub

    Private Sub Guardar()
        Try
            ' Codes are trimmed and upper-cased, so " cc01 " is checked and saved as "CC01".
            Dim id = _txtId.Text.Trim().ToUpperInvariant()
            Dim desc = _txtDesc.Text.Trim()
            Dim estado As Integer = If(_chkActivo.Checked, 1, 0)

            If String.IsNullOrEmpty(id) Then
                MessageBox.Show(Me, "Ingrese el código.", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                _txtId.Focus() : Return
            End If
            If String.IsNullOrEmpty(desc) Then
                MessageBox.Show(Me, "Ingrese la descripción.", "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                _txtDesc.Focus() : Return
            End If

            If _esEdicion Then
                ' Edit mode updates by the original id and ignores the text box, so only the
                ' description and status change.
                _repo.Actualizar(_idOriginal, desc, estado)
            Else
                ' In creation mode, a duplicate code is reported and focus returns to the id field
                ' instead of attempting the insert.
                If _repo.Existe(id) Then
                    MessageBox.Show(Me, String.Format("Ya existe un centro de costo con código '{0}'.", id),
                                    "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    _txtId.Focus() : Return
                End If
                _repo.Insertar(id, desc, estado)
            End If

            ' Setting DialogResult to OK is what makes frmCentrosCosto reload its list.
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            EventLogHelper.LogError("frmEditarCentroCosto.Guardar", ex, Nothing)
            MessageBox.Show(Me, String.Format("No se pudo guardar: {0}", ex.Message),
                            "Guardar", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
