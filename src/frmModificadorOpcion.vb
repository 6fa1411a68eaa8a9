' Provides a dialog that creates or edits one row of tbl_pos_modificadores owned by the group
' given as idGrupo. Armar looks up that group's name for the header while it builds the controls,
' and Cargar then fills them for a positive id. Guardar checks, in order, that the name is not
' empty, that a group is set, that the name is unique within the group, and that switching the
' option off does not leave a mandatory group without active options. The first failure shows in
' the red label. When every check passes, it inserts or updates the row, writing the surcharge in
' invariant format, and closes with DialogResult.OK.
Option Explicit On
Imports System.Windows.Forms

''' <summary>
''' Alta o edición de una opción: «Término medio» o «extra queso», con el
''' recargo si lo hay. Lo que el mozo toca en la comanda.
''' </summary>
Public Class frmModificadorOpcion
    Inherits Form

    Private ReadOnly _id As Integer
    ''' <summary>
    ''' Owning group, written to id_grupo on both insert and update. A value of 0 blocks saving.
    ''' </summary>
    Private ReadOnly _idGrupo As Integer

    Private _txtNombre As TextBox
    Private _numOrden As NumericUpDown
    Private _numExtra As NumericUpDown
    Private _chkActivo As CheckBox
    Private _lblAviso As Label

    Public ReadOnly Property Nombre As String
        Get
            Return If(_txtNombre Is Nothing, "", _txtNombre.Text.Trim())
        End Get
    End Property

    Public Sub New(ByVal id As Integer, ByVal idGrupo As Integer)
        _id = id
        _idGrupo = idGrupo
        Me.Text = If(id = 0, "Nueva opción", "Editar opción")
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.ClientSize = New Drawing.Size(500, 300)
        Me.Font = New Drawing.Font("Segoe UI", 9.0!)
        Me.BackColor = Drawing.Color.White
        Armar()
        If id > 0 Then Cargar()
    End Sub

    Private Sub Armar()
        Dim y As Integer = 16

        ' De qué pregunta es esta opción.
        Dim nomGrupo As String = ""
        ' Any error is swallowed, leaving nomGrupo empty, which the header shows as (pregunta sin
        ' nombre).
        Try
            nomGrupo = Conexion.BuscarDato("SELECT nombre FROM tbl_modificador_grupos WHERE id = " & _idGrupo, 0)
        Catch
        End Try
        Me.Controls.Add(New Label With {.Left = 20, .Top = y, .Width = 460, .Height = 20,
            .Text = "Respuesta de: " & If(nomGrupo = "", "(pregunta sin nombre)", nomGrupo),
            .ForeColor = Drawing.Color.FromArgb(13, 110, 106),
            .Font = New Drawing.Font("Segoe UI", 9.0!, Drawing.FontStyle.Bold)})
        y += 30

        Me.Controls.Add(Rotulo("Opción", 20, y))
        y += 20
        _txtNombre = New TextBox With {.Left = 20, .Top = y, .Width = 460, .MaxLength = 60}
        Me.Controls.Add(_txtNombre)

        y += 34
        Me.Controls.Add(Rotulo("Orden", 20, y))
        y += 20
        _numOrden = New NumericUpDown With {.Left = 20, .Top = y, .Width = 80, .Minimum = 0, .Maximum = 999, .Value = 0}
        Me.Controls.Add(_numOrden)
        ' The label is placed at y - 20 so it shares a row with the Orden label.
        Me.Controls.Add(Rotulo("Cobra adicional (S/)", 130, y - 20))
        ' The surcharge has two decimals, ranges from 0 to 99999, and the arrows step by 0.5. For
        ' example, two clicks from 0 give 1.00.
        _numExtra = New NumericUpDown With {.Left = 130, .Top = y, .Width = 110, .DecimalPlaces = 2,
            .Minimum = 0, .Maximum = 99999, .Increment = 0.5D, .Value = 0}
        Me.Controls.Add(_numExtra)

        y += 30
        Me.Controls.Add(New Label With {.Left = 20, .Top = y, .Width = 460, .Height = 16,
            .Text = "Deje 0 si la opción no se cobra. «Término medio» no cobra; «extra queso» sí.",
            .ForeColor = Drawing.Color.FromArgb(122, 132, 145),
            .Font = New Drawing.Font("Segoe UI", 8.0!)})

        y += 26
        _chkActivo = New CheckBox With {.Left = 20, .Top = y, .Width = 460, .Height = 22,
            .Text = "Activa: se sigue ofreciendo", .Checked = True}
        Me.Controls.Add(_chkActivo)

        y += 26
        _lblAviso = New Label With {.Left = 20, .Top = y, .Width = 460, .Height = 34,
            .ForeColor = Drawing.Color.FromArgb(192, 57, 43),
            .Font = New Drawing.Font("Segoe UI", 8.5!)}
        Me.Controls.Add(_lblAviso)

        Dim franja As New Panel With {.Dock = DockStyle.Bottom, .Height = 52,
            .BackColor = Drawing.Color.FromArgb(247, 248, 250)}
        Dim btnGuardar As New Button With {.Text = "Guardar", .Width = 120, .Height = 32, .Top = 10,
            .Left = 360, .FlatStyle = FlatStyle.Flat,
            .BackColor = Drawing.Color.FromArgb(13, 110, 106), .ForeColor = Drawing.Color.White}
        btnGuardar.FlatAppearance.BorderSize = 0
        AddHandler btnGuardar.Click, AddressOf Guardar
        Dim btnCancel As New Button With {.Text = "Cancelar", .Width = 110, .Height = 32, .Top = 10,
            .Left = 240, .FlatStyle = FlatStyle.Flat, .DialogResult = DialogResult.Cancel}
        btnCancel.FlatAppearance.BorderColor = Drawing.Color.FromArgb(208, 213, 221)
        franja.Controls.Add(btnGuardar)
        franja.Controls.Add(btnCancel)
        Me.Controls.Add(franja)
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
            Dim ds = BDTools.CargaDS("SELECT nombre, orden, precio_extra, activo FROM tbl_pos_modificadores WHERE id = " & _id)
            If ds Is Nothing OrElse ds.Tables.Count = 0 OrElse ds.Tables(0).Rows.Count = 0 Then Return
            Dim r = ds.Tables(0).Rows(0)
            _txtNombre.Text = r("nombre").ToString.Trim
            ' Values outside a control's range throw here. The Catch then logs the error, and the
            ' later fields keep their defaults.
            _numOrden.Value = Val(r("orden").ToString)
            _numExtra.Value = Val(r("precio_extra").ToString)
            ' Only a stored value of 1 checks the box.
            _chkActivo.Checked = (Val(r("activo").ToString) = 1)
        Catch ex As Exception
            EventLogHelper.LogError("frmModificadorOpcion.Cargar", ex, _id.ToString())
        End Try
    End Sub

    Private Sub Guardar(ByVal sender As Object, ByVal e As EventArgs)
        _lblAviso.Text = ""
        Dim nombre As String = _txtNombre.Text.Trim
        If nombre.Length = 0 Then
            _lblAviso.Text = "Escriba la opción."
            _txtNombre.Focus()
            Exit Sub
        End If

        ' Checked after the name, so a dialog opened without a group can never save.
        If _idGrupo = 0 Then
            _lblAviso.Text = "La opción tiene que pertenecer a una pregunta."
            Exit Sub
        End If

        ' Dentro de la misma pregunta, la opción no se repite.
        Try
            ' Uniqueness applies only within one group, so the same name may exist in another
            ' group. For a new option, id <> 0 compares it with all of the group's options.
            Dim rep As String = Conexion.BuscarDato("SELECT COUNT(*) FROM tbl_pos_modificadores " &
                                                    " WHERE id_grupo = " & _idGrupo & " AND nombre = '" & Esc(nombre) & "' AND id <> " & _id, 0)
            If Val(rep) > 0 Then
                _lblAviso.Text = "Esa pregunta ya tiene una opción con ese nombre."
                _txtNombre.Focus()
                Exit Sub
            End If
        Catch ex As Exception
            ' If the lookup throws, the failure is only logged and saving continues.
            EventLogHelper.LogError("frmModificadorOpcion.Repetido", ex, Nothing)
        End Try

        ' Si es la única opción activa de una pregunta obligatoria, no se le
        ' puede apagar: el plato quedaría sin forma de agregarse.
        If Not _chkActivo.Checked AndAlso _id > 0 Then
            ' The count below runs only when the group's obligatorio field equals 1.
            Dim obli As String = Conexion.BuscarDato("SELECT obligatorio FROM tbl_modificador_grupos WHERE id = " & _idGrupo, 0)
            If Val(obli) = 1 Then
                ' Counts the group's other active options, excluding this one. For example, if A
                ' is active and B is being switched off, the count is 1 and the save proceeds. If
                ' B is the only active option, the count is 0 and the save is blocked.
                Dim otras As String = Conexion.BuscarDato("SELECT COUNT(*) FROM tbl_pos_modificadores " &
                                        " WHERE id_grupo = " & _idGrupo & " AND activo = 1 AND id <> " & _id, 0)
                If Val(otras) = 0 Then
                    _lblAviso.Text = "Es la última opción activa de una pregunta obligatoria." & vbCrLf &
                                     "Si la desactiva, el plato no se podrá agregar."
                    Exit Sub
                End If
            End If
        End If

        Dim activo As Integer = If(_chkActivo.Checked, 1, 0)
        ' Invariant culture forces a dot separator, so 12.5 is written as 12.50 even under a
        ' comma-decimal regional setting. This matters because the value goes unquoted into the
        ' SQL as a number.
        Dim extra As String = _numExtra.Value.ToString("0.00", Globalization.CultureInfo.InvariantCulture)
        Try
            If _id = 0 Then
                BDTools.UpdateRegistrosS("INSERT INTO tbl_pos_modificadores (nombre, orden, activo, id_grupo, precio_extra) " &
                        "VALUES ('" & Esc(nombre) & "'," & CInt(_numOrden.Value) & "," & activo & "," & _idGrupo & "," & extra & ")")
            Else
                BDTools.UpdateRegistrosS("UPDATE tbl_pos_modificadores SET nombre='" & Esc(nombre) & "', orden=" & CInt(_numOrden.Value) &
                        ", activo=" & activo & ", id_grupo=" & _idGrupo & ", precio_extra=" & extra & " WHERE id = " & _id)
            End If
            ' OK is set only after the write succeeds. On an exception the dialog stays open with
            ' the message.
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            EventLogHelper.LogError("frmModificadorOpcion.Guardar", ex, nombre)
            _lblAviso.Text = "No se pudo guardar: " & ex.Message
        End Try
    End Sub

    Private Function Esc(ByVal t As String) As String
        If t Is Nothing Then Return ""
        ' Doubles backslashes first and then single quotes, matching the helper in the group
        ' dialog.
        Return t.Replace("\", "\\").Replace("'", "''")
    End Function

End Class
