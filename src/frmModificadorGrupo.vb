' Provides a dialog that creates or edits one row of tbl_modificador_grupos. The constructor
' builds the controls with Armar and, for a positive id, fills them from the database with Cargar.
' Guardar runs from the save button and checks, in order, that the name is not empty, that the
' name is unique and that the mandatory rule holds. The first failure shows in the red label and
' the dialog stays open. When every check passes, Guardar inserts (id 0) or updates the row,
' closes with DialogResult.OK, and the caller can read the trimmed name through Nombre.
Option Explicit On
Imports System.Windows.Forms

''' <summary>
''' Alta o edición de un grupo de modificadores: la pregunta (ej. «Término de
''' la carne») y cómo se responde (una sola opción, o varias).
''' </summary>
Public Class frmModificadorGrupo
    Inherits Form

    ''' <summary>
    ''' Id of the row being edited, where 0 means a new group. The duplicate-name query uses it as
    ''' id &lt;&gt; _id, so a new group is compared against every existing row.
    ''' </summary>
    Private ReadOnly _id As Integer

    Private _txtNombre As TextBox
    Private _cboSeleccion As ComboBox
    Private _chkObligatorio As CheckBox
    Private _numOrden As NumericUpDown
    Private _chkActivo As CheckBox
    Private _lblAviso As Label

    Public ReadOnly Property Nombre As String
        Get
            ' Returns "" if read before Armar has created the textbox.
            Return If(_txtNombre Is Nothing, "", _txtNombre.Text.Trim())
        End Get
    End Property

    Public Sub New(ByVal id As Integer)
        _id = id
        Me.Text = If(id = 0, "Nueva pregunta", "Editar pregunta")
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.ClientSize = New Drawing.Size(520, 310)
        Me.Font = New Drawing.Font("Segoe UI", 9.0!)
        Me.BackColor = Drawing.Color.White
        ' Armar must run before Cargar, because Cargar writes into the controls that Armar
        ' creates.
        Armar()
        If id > 0 Then Cargar()
    End Sub

    Private Sub Armar()
        ' y is a running top coordinate that each block advances by the height it used, so
        ' inserting a row means shifting every increment below it.
        Dim y As Integer = 18

        Me.Controls.Add(Rotulo("Pregunta", 20, y))
        y += 20
        _txtNombre = New TextBox With {.Left = 20, .Top = y, .Width = 480, .MaxLength = 60}
        Me.Controls.Add(_txtNombre)
        y += 34
        Me.Controls.Add(New Label With {.Left = 20, .Top = y, .Width = 480, .Height = 16,
            .Text = "Es lo que el sistema le muestra al mozo. Ej.: «Término de la carne».",
            .ForeColor = Drawing.Color.FromArgb(122, 132, 145),
            .Font = New Drawing.Font("Segoe UI", 8.0!)})

        y += 28
        Me.Controls.Add(Rotulo("Respuesta", 20, y))
        y += 20
        _cboSeleccion = New ComboBox With {.Left = 20, .Top = y, .Width = 230,
            .DropDownStyle = ComboBoxStyle.DropDownList}
        ' The item order matters: Cargar and Guardar map index 1 to VARIAS and index 0 to UNA.
        _cboSeleccion.Items.Add("Elige una")
        _cboSeleccion.Items.Add("Elige varias")
        _cboSeleccion.SelectedIndex = 0
        Me.Controls.Add(_cboSeleccion)

        ' The label is placed at y - 20 so it sits on the same row as the Respuesta label, beside
        ' the combo.
        Me.Controls.Add(Rotulo("Orden", 270, y - 20))
        _numOrden = New NumericUpDown With {.Left = 270, .Top = y, .Width = 80,
            .Minimum = 0, .Maximum = 999, .Value = 0}
        Me.Controls.Add(_numOrden)

        y += 34
        _chkObligatorio = New CheckBox With {.Left = 20, .Top = y, .Width = 480, .Height = 22,
            .Text = "Obligatorio: no se puede agregar el plato sin responder"}
        Me.Controls.Add(_chkObligatorio)

        y += 26
        _chkActivo = New CheckBox With {.Left = 20, .Top = y, .Width = 480, .Height = 22,
            .Text = "Activa: se sigue preguntando al tomar el pedido", .Checked = True}
        Me.Controls.Add(_chkActivo)

        y += 30
        _lblAviso = New Label With {.Left = 20, .Top = y, .Width = 480, .Height = 34,
            .ForeColor = Drawing.Color.FromArgb(192, 57, 43),
            .Font = New Drawing.Font("Segoe UI", 8.5!)}
        Me.Controls.Add(_lblAviso)

        Dim franja As New Panel With {.Dock = DockStyle.Bottom, .Height = 52,
            .BackColor = Drawing.Color.FromArgb(247, 248, 250)}
        Dim btnGuardar As New Button With {.Text = "Guardar", .Width = 120, .Height = 32, .Top = 10,
            .Left = 380, .FlatStyle = FlatStyle.Flat,
            .BackColor = Drawing.Color.FromArgb(13, 110, 106), .ForeColor = Drawing.Color.White}
        btnGuardar.FlatAppearance.BorderSize = 0
        AddHandler btnGuardar.Click, AddressOf Guardar
        ' Cancelar closes the form through its DialogResult alone; Guardar has none, so the form
        ' stays open until Guardar sets OK itself.
        Dim btnCancel As New Button With {.Text = "Cancelar", .Width = 110, .Height = 32, .Top = 10,
            .Left = 260, .FlatStyle = FlatStyle.Flat, .DialogResult = DialogResult.Cancel}
        btnCancel.FlatAppearance.BorderColor = Drawing.Color.FromArgb(208, 213, 221)
        franja.Controls.Add(btnGuardar)
        franja.Controls.Add(btnCancel)
        Me.Controls.Add(franja)
        ' Enter triggers Guardar and Escape triggers Cancelar.
        Me.AcceptButton = btnGuardar
        Me.CancelButton = btnCancel
    End Sub

    Private Function Rotulo(ByVal t As String, ByVal x As Integer, ByVal y As Integer) As Label
        Return New Label With {.Left = x, .Top = y, .Width = 200, .Height = 16, .Text = t,
            .ForeColor = Drawing.Color.FromArgb(107, 118, 132),
            .Font = New Drawing.Font("Segoe UI", 8.5!)}
    End Function

    Private Sub Cargar()
        Try
            Dim ds = BDTools.CargaDS("SELECT nombre, seleccion, obligatorio, orden, activo " &
                                     "  FROM tbl_modificador_grupos WHERE id = " & _id)
            ' Returns quietly when no row matches, leaving the defaults from Armar.
            If ds Is Nothing OrElse ds.Tables.Count = 0 OrElse ds.Tables(0).Rows.Count = 0 Then Return
            Dim r = ds.Tables(0).Rows(0)
            _txtNombre.Text = r("nombre").ToString.Trim
            ' Any value other than VARIAS, including an empty one, shows as Elige una.
            _cboSeleccion.SelectedIndex = If(r("seleccion").ToString = "VARIAS", 1, 0)
            ' Val reads the text as a number, so only a value of 1 checks the box; for example "0"
            ' or "" unchecks it.
            _chkObligatorio.Checked = (Val(r("obligatorio").ToString) = 1)
            ' Assigning a value outside 0..999 (for example 1200) makes NumericUpDown throw. The
            ' Catch then logs it, and activo keeps its default.
            _numOrden.Value = Val(r("orden").ToString)
            _chkActivo.Checked = (Val(r("activo").ToString) = 1)
        Catch ex As Exception
            ' The error is only logged with the id, and the dialog still opens.
            EventLogHelper.LogError("frmModificadorGrupo.Cargar", ex, _id.ToString())
        End Try
    End Sub

    Private Sub Guardar(ByVal sender As Object, ByVal e As EventArgs)
        ' Cleared first so a warning from an earlier attempt does not linger after that check
        ' passes.
        _lblAviso.Text = ""
        Dim nombre As String = _txtNombre.Text.Trim
        If nombre.Length = 0 Then
            _lblAviso.Text = "Escriba la pregunta."
            _txtNombre.Focus()
            Exit Sub
        End If

        ' La «pregunta» no se repite.
        Try
            ' Esc doubles quotes inside the literal, so it's becomes it''s.
            Dim rep As String = Conexion.BuscarDato("SELECT COUNT(*) FROM tbl_modificador_grupos " &
                                                    " WHERE nombre = '" & Esc(nombre) & "' AND id <> " & _id, 0)
            If Val(rep) > 0 Then
                _lblAviso.Text = "Ya existe una pregunta con ese nombre."
                _txtNombre.Focus()
                Exit Sub
            End If
        Catch ex As Exception
            ' If the lookup throws, the failure is only logged and saving continues.
            EventLogHelper.LogError("frmModificadorGrupo.Repetido", ex, Nothing)
        End Try

        ' Regla de negocio para «obligatorio»:
        '  - no se puede marcar obligatoria sin opciones activas que elegir;
        '  - una pregunta nueva aún no tiene opciones, así que no nace obligatoria.
        If _chkObligatorio.Checked AndAlso _id > 0 Then
            ' Only an existing group can already have options, so the count runs only for _id > 0.
            ' A count of 0 blocks the save and leaves the box checked for the user to change.
            Dim totOpc As String = Conexion.BuscarDato(
                    "SELECT COUNT(*) FROM tbl_pos_modificadores WHERE id_grupo = " & _id & " AND activo = 1", 0)
            If Val(totOpc) = 0 Then
                _lblAviso.Text = "No puede ser obligatoria: todavía no tiene opciones activas." & vbCrLf &
                                 "Agregue las opciones primero, o déjela no obligatoria."
                Exit Sub
            End If
        ElseIf _chkObligatorio.Checked AndAlso _id = 0 Then
            _lblAviso.Text = "Una pregunta nueva no puede nacer obligatoria: aún no tiene opciones." & vbCrLf &
                             "Guárdela, cárguele las opciones y luego márquela."
            ' The box is unchecked for the user, but Exit Sub still stops this save, so Guardar
            ' must be pressed again.
            _chkObligatorio.Checked = False
            Exit Sub
        End If

        ' These are the strings Cargar reads back.
        Dim seleccion As String = If(_cboSeleccion.SelectedIndex = 1, "VARIAS", "UNA")
        Dim obligatorio As Integer = If(_chkObligatorio.Checked, 1, 0)
        Dim activo As Integer = If(_chkActivo.Checked, 1, 0)
        Try
            If _id = 0 Then
                BDTools.UpdateRegistrosS("INSERT INTO tbl_modificador_grupos (nombre, seleccion, obligatorio, orden, activo) " &
                        "VALUES ('" & Esc(nombre) & "','" & seleccion & "'," & obligatorio & "," & CInt(_numOrden.Value) & "," & activo & ")")
            Else
                BDTools.UpdateRegistrosS("UPDATE tbl_modificador_grupos SET nombre='" & Esc(nombre) & "', " &
                        "seleccion='" & seleccion & "', obligatorio=" & obligatorio & ", orden=" & CInt(_numOrden.Value) &
                        ", activo=" & activo & " WHERE id = " & _id)
            End If
            ' OK is set only after the write succeeds. On an exception the dialog stays open and
            ' shows the message.
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            EventLogHelper.LogError("frmModificadorGrupo.Guardar", ex, nombre)
            _lblAviso.Text = "No se pudo guardar: " & ex.Message
        End Try
    End Sub

    Private Function Esc(ByVal t As String) As String
        If t Is Nothing Then Return ""
        ' Backslashes are doubled before quotes, so a\b's becomes a\\b''s. Nothing becomes "".
        Return t.Replace("\", "\\").Replace("'", "''")
    End Function

End Class
