' A docking window to review and change who may approve controlled actions, plus a modal dialog
' for setting a user's PIN. Cargar is the single refresh path: every change made here ends by
' calling it again, and it rebuilds the user list, restores the selection, recomputes the toolbar
' summary and refills the detail panel. The detail panel and the summary read their data from the
' list's sub-item texts, not from the database, so they depend on the column order and literal
' texts that Cargar writes. Permission checkboxes write rows straight to tbl_controlaccess, while
' PIN changes go through AutorizacionService; frmAsignarPin validates, saves, logs and returns OK
' so the caller reloads.
Imports WeifenLuo.WinFormsUI.Docking

''' <summary>
''' Seguridad y autorizaciones, en una sola pantalla: ver quién puede
''' autorizar qué, asignar o quitar PINs y dar o quitar permisos. Es el
''' lugar donde funciona el "principio de dos cuentas": un permiso sin PIN
''' no sirve, porque la persona no puede identificarse.
''' </summary>
Public Class frmSeguridadAutorizaciones
    Inherits DockContent

    ''' <summary>
    ''' Each item's Tag holds the user id, and sub-items 0 to 4 are id, name, role, PIN state and
    ''' permission list, an order that Resumir and MostrarDetalle index into directly.
    ''' </summary>
    Private _lista As ListView
    Private _panelDet As Panel
    Private _lblUsuario As Label
    Private _lblPin As Label
    ''' <summary>
    ''' Keyed by the action type from TIPOS, which is also the part of the permission id that
    ''' follows the AUT_ prefix.
    ''' </summary>
    Private _chks As New Dictionary(Of String, CheckBox)
    Private _bitacora As PanelActividad
    Private _resumen As ToolStripLabel
    Private _btnPin As ToolStripButton
    Private _btnQuitarPin As ToolStripButton

    ''' <summary>
    ''' Each entry becomes one checkbox in this order, and the stored permission id is "AUT_"
    ''' followed by the entry, e.g. AUT_EDITARPEDIDO.
    ''' </summary>
    Private Shared ReadOnly TIPOS As String() = {"ANULARDOCUMENTO", "ANULARPEDIDO", "ANULARITEMPEDIDO", "EDITARPEDIDO"}

    Public Sub New()
        Text = "Seguridad y autorizaciones"
        Size = New Size(980, 580)
        ArmarInterfaz()
    End Sub

    Private Sub ArmarInterfaz()
        ' ── Lado derecho: el usuario seleccionado y sus permisos ──────────────
        _panelDet = New Panel With {
            .Dock = DockStyle.Right, .Width = 330,
            .BackColor = Color.FromArgb(248, 249, 251),
            .Padding = New Padding(16)
        }
        _lblUsuario = New Label With {
            .Text = "Seleccione un usuario", .Left = 16, .Top = 16, .Width = 296, .Height = 26,
            .ForeColor = Color.FromArgb(31, 39, 51),
            .Font = New Font("Segoe UI Semibold", 12.0F, FontStyle.Regular)
        }
        _panelDet.Controls.Add(_lblUsuario)
        _lblPin = New Label With {
            .Text = "", .Left = 16, .Top = 42, .Width = 296, .Height = 20,
            .ForeColor = Color.FromArgb(107, 118, 132),
            .Font = New Font("Segoe UI", 9.0F)
        }
        _panelDet.Controls.Add(_lblPin)
        _panelDet.Controls.Add(New Label With {
            .Text = "PUEDE AUTORIZAR", .Left = 16, .Top = 78, .Width = 296, .Height = 18,
            .ForeColor = Color.FromArgb(107, 118, 132),
            .Font = New Font("Segoe UI", 8.25F)
        })
        ' Checkboxes sit 28 pixels apart from 100, so the four types land at 100, 128, 156 and
        ' 184, and the note below goes at 212 + 10 = 222.
        Dim y As Integer = 100
        For Each t In TIPOS
            Dim chk As New CheckBox()
            chk.Text = AutorizacionService.NombreDeAccion(t)
            chk.Left = 16 : chk.Top = y : chk.Width = 290 : chk.Height = 26
            chk.Tag = t
            ' Stays disabled until MostrarDetalle finds a selected user.
            chk.Enabled = False
            chk.ForeColor = Color.FromArgb(31, 39, 51)
            chk.Font = New Font("Segoe UI", 9.5F)
            ' Click, not CheckedChanged: MostrarDetalle sets Checked from code, which does not
            ' raise Click, so filling the panel never writes to the database.
            AddHandler chk.Click, AddressOf AlternarPermiso
            _panelDet.Controls.Add(chk)
            _chks(t) = chk
            y += 28
        Next
        _panelDet.Controls.Add(New Label With {
            .Text = "Un permiso sin PIN no sirve: la persona no puede identificarse.",
            .Left = 16, .Top = y + 10, .Width = 296, .Height = 34,
            .ForeColor = Color.FromArgb(150, 158, 170),
            .Font = New Font("Segoe UI", 8.25F)
        })
        Controls.Add(_panelDet)

        ' ── Lado izquierdo: la lista de usuarios ──────────────────────────────
        _lista = New ListView With {
            .Dock = DockStyle.Fill,
            .View = View.Details,
            .FullRowSelect = True,
            .GridLines = False,
            .HideSelection = False,
            .MultiSelect = False,
            .Font = New Font("Segoe UI", 9.0F)
        }
        _lista.Columns.Add("Usuario", 130)
        _lista.Columns.Add("Nombre", 210)
        _lista.Columns.Add("Rol", 110)
        _lista.Columns.Add("PIN", 90)
        _lista.Columns.Add("Puede autorizar", 200)
        ' Selecting a row refills the right panel, and double-clicking opens the PIN dialog for
        ' that row.
        AddHandler _lista.SelectedIndexChanged, AddressOf MostrarDetalle
        AddHandler _lista.DoubleClick, AddressOf AsignarPin
        Controls.Add(_lista)

        ' ── Barra de acciones arriba ──────────────────────────────────────────
        Dim tool As New ToolStrip With {.Dock = DockStyle.Top, .GripStyle = ToolStripGripStyle.Hidden}
        _btnPin = Boton("Asignar / cambiar &PIN", Color.FromArgb(13, 110, 106), AddressOf AsignarPin)
        tool.Items.Add(_btnPin)
        _btnQuitarPin = Boton("&Quitar PIN", Color.FromArgb(180, 95, 6), AddressOf QuitarPin)
        tool.Items.Add(_btnQuitarPin)
        tool.Items.Add(New ToolStripSeparator())
        tool.Items.Add(Boton("&Acciones controladas", Color.FromArgb(30, 64, 175), AddressOf AbrirControles))
        tool.Items.Add(Boton("&Bitácora", Color.FromArgb(30, 64, 175), AddressOf AbrirBitacora))
        tool.Items.Add(New ToolStripSeparator())
        tool.Items.Add(Boton("&Refrescar", Color.FromArgb(30, 64, 175), AddressOf Cargar))
        tool.Items.Add(New ToolStripSeparator())
        tool.Items.Add(Boton("&Cerrar", Color.FromArgb(120, 120, 120), Sub() Me.Close()))

        ' El resumen de riesgo a la derecha de la barra: hay que verlo siempre.
        _resumen = New ToolStripLabel("") With {
            .Alignment = ToolStripItemAlignment.Right,
            .ForeColor = Color.FromArgb(90, 100, 112)
        }
        tool.Items.Add(_resumen)
        Controls.Add(tool)
        OCStandards.AplicarEstandarToolbar(tool)

        ' El enlace a la bitácora abajo: registra lo que esta misma pantalla hace.
        _bitacora = New PanelActividad(Me, 92)
        ' Docked controls are laid out from the back of the z-order, so bringing the Fill list to
        ' the front last lets it take only the space left by the toolbar and the right panel.
        tool.BringToFront()
        _panelDet.BringToFront()
        _lista.BringToFront()
    End Sub

    Private Function Boton(texto As String, color As Color, accion As Action) As ToolStripButton
        Dim btn As New ToolStripButton(texto) With {
            .DisplayStyle = ToolStripItemDisplayStyle.Text,
            .AutoSize = True,
            .ForeColor = color
        }
        ' Wraps the parameterless Action so it can serve as the Click handler.
        AddHandler btn.Click, Sub() accion()
        Return btn
    End Function

    Private Sub frmSeguridadAutorizaciones_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Cargar()
    End Sub

    ''' <summary>Arma la tabla de usuarios con su PIN y sus permisos.</summary>
    Public Sub Cargar()
        Try
            ' Read before the list is cleared, because clearing loses the selection that
            ' Reseleccionar restores at the end.
            Dim seleccionado As String = UsuarioSeleccionado()
            _lista.BeginUpdate()
            _lista.Items.Clear()

            ' Only users with Estado = 1 are listed; tiene_pin comes back as 0 or 1 so the PIN
            ' itself never reaches the screen. permisos joins the user's AUT_ rows with Permiso =
            ' 1, prefix removed and sorted, e.g. AUT_ANULARPEDIDO and AUT_EDITARPEDIDO give
            ' "ANULARPEDIDO, EDITARPEDIDO". The doubled backslash reaches MySQL as an escaped
            ' underscore, so the LIKE matches a literal "AUT_".
            Dim ds = BDTools.CargaDS(
                "SELECT u.id, IFNULL(u.Nombres,'') nombre, IFNULL(u.Rol,'') rol, " &
                "       IF(IFNULL(u.pin,'')='',0,1) tiene_pin, " &
                "       IFNULL((SELECT GROUP_CONCAT(REPLACE(c.id,'AUT_','') ORDER BY c.id SEPARATOR ', ') " &
                "                 FROM tbl_controlaccess c " &
                "                WHERE c.id_user = u.id AND c.id LIKE 'AUT\\_%' AND c.Permiso = 1),'') permisos " &
                "  FROM tbl_usuarios u WHERE u.Estado = 1 ORDER BY u.id")
            ' Leaving here still runs Finally, so EndUpdate is called and the list is left empty.
            If ds Is Nothing OrElse ds.Tables.Count = 0 Then Exit Sub

            For Each r As DataRow In ds.Tables(0).Rows
                Dim it As New ListViewItem(r("id").ToString())
                it.SubItems.Add(r("nombre").ToString().Trim())
                it.SubItems.Add(r("rol").ToString().Trim())
                Dim tienePin As Boolean = Val(r("tiene_pin").ToString()) = 1
                it.SubItems.Add(If(tienePin, "Configurado", "— sin PIN —"))
                Dim permisos As String = r("permisos").ToString()
                it.SubItems.Add(If(permisos.Length = 0, "(ninguno)", permisos))
                ' The id is kept in Tag as well as in the text because selection lookups compare
                ' against Tag.
                it.Tag = r("id").ToString()
                ' Resaltar lo peligroso: tiene permisos pero no puede usarlos.
                If permisos.Length > 0 AndAlso Not tienePin Then
                    it.ForeColor = Color.FromArgb(180, 95, 6)
                ElseIf permisos.Length = 0 Then
                    it.ForeColor = Color.FromArgb(140, 140, 140)
                End If
                _lista.Items.Add(it)
            Next
            ' Selecting the item raises SelectedIndexChanged, but MostrarDetalle is also called
            ' directly to clear the panel when the previous user is no longer in the list.
            Reseleccionar(seleccionado)
            Resumir()
            MostrarDetalle()
        Catch ex As Exception
            EventLogHelper.LogError("frmSeguridadAutorizaciones.Cargar", ex)
            _bitacora.Falla("Seguridad", "No se pudieron leer los usuarios: " & ex.Message)
        Finally
            ' Runs on success, early exit and failure alike, pairing the BeginUpdate above.
            _lista.EndUpdate()
        End Try
    End Sub

    Private Sub Reseleccionar(id As String)
        ' An empty id means nothing was selected before the reload.
        If id.Length = 0 Then Exit Sub
        For Each it As ListViewItem In _lista.Items
            ' If the user is no longer active, no row matches and nothing is selected.
            If it.Tag.ToString() = id Then
                it.Selected = True
                it.EnsureVisible()
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Counts from the displayed texts, so "(ninguno)" and the leading dash of "— sin PIN —" must
    ''' match what Cargar writes. With 3 users holding permissions and 1 of them lacking a PIN, the
    ''' bar reads "3 con permiso · 1 sin PIN (no podrán autorizar)".
    ''' </summary>
    Private Sub Resumir()
        Dim quienes As Integer = 0
        Dim sinPin As Integer = 0
        For Each it As ListViewItem In _lista.Items
            If it.SubItems(4).Text <> "(ninguno)" Then
                quienes += 1
                If it.SubItems(3).Text.StartsWith("—") Then sinPin += 1
            End If
        Next
        If quienes = 0 Then
            _resumen.Text = "Nadie puede autorizar. Ninguna acción controlada podrá aprobarse."
            _resumen.ForeColor = Color.FromArgb(192, 57, 43)
        ElseIf sinPin > 0 Then
            _resumen.Text = $"{quienes} con permiso · {sinPin} sin PIN (no podrán autorizar)"
            _resumen.ForeColor = Color.FromArgb(180, 95, 6)
        Else
            _resumen.Text = $"{quienes} usuario(s) pueden autorizar"
            _resumen.ForeColor = Color.FromArgb(90, 100, 112)
        End If
    End Sub

    Private Function UsuarioSeleccionado() As String
        ' Returns an empty string when nothing is selected; every caller treats that as "no user".
        If _lista Is Nothing OrElse _lista.SelectedItems.Count = 0 Then Return ""
        Return _lista.SelectedItems(0).Tag.ToString()
    End Function

    Private Sub MostrarDetalle()
        Dim id As String = UsuarioSeleccionado()
        Dim hay As Boolean = id.Length > 0
        ' Both PIN buttons follow the selection, so they are disabled whenever the panel is
        ' cleared.
        _btnPin.Enabled = hay
        _btnQuitarPin.Enabled = hay
        If Not hay Then
            _lblUsuario.Text = "Seleccione un usuario"
            _lblPin.Text = ""
            For Each chk In _chks.Values
                chk.Checked = False
                chk.Enabled = False
            Next
            Exit Sub
        End If
        Dim it As ListViewItem = _lista.SelectedItems(0)
        _lblUsuario.Text = it.SubItems(1).Text
        _lblPin.Text = it.SubItems(0).Text & "  ·  PIN: " & it.SubItems(3).Text
        ' Marcar los permisos que este usuario ya tiene.
        Dim permisos As String = it.SubItems(4).Text
        For Each kv In _chks
            kv.Value.Enabled = True
            ' A checkbox is ticked when its type appears as a substring of the displayed
            ' permission list.
            kv.Value.Checked = permisos.Contains(kv.Key)
        Next
    End Sub

    ''' <summary>Da o quita un permiso del usuario seleccionado.</summary>
    Private Sub AlternarPermiso(sender As Object, e As EventArgs)
        ' For a CheckBox, Click is raised after the state has toggled, so Checked here is the
        ' state the user just chose.
        Dim chk As CheckBox = CType(sender, CheckBox)
        Dim id As String = UsuarioSeleccionado()
        If id.Length = 0 Then Exit Sub
        Dim tipo As String = chk.Tag.ToString()
        Dim idPermiso As String = "AUT_" & tipo
        Try
            If chk.Checked Then
                ' Checks for an existing row first so that granting updates it instead of adding a
                ' second row for the same permission and user.
                Dim yaTiene As String = Conexion.BuscarDato("SELECT COUNT(*) FROM tbl_controlaccess " &
                                                            "WHERE id='" & idPermiso & "' AND id_user='" & Esc(id) & "'", 0)
                If Val(yaTiene) = 0 Then
                    BDTools.UpdateRegistrosS("INSERT INTO tbl_controlaccess (id, id_user, Permiso) " &
                                             "VALUES ('" & idPermiso & "','" & Esc(id) & "',1)")
                Else
                    BDTools.UpdateRegistrosS("UPDATE tbl_controlaccess SET Permiso=1 " &
                                             "WHERE id='" & idPermiso & "' AND id_user='" & Esc(id) & "'")
                End If
                _bitacora.Exito("Seguridad", $"{id} ya puede {AutorizacionService.NombreDeAccion(tipo).ToLower()}.")
            Else
                ' Revoking deletes the row rather than setting Permiso to 0.
                BDTools.UpdateRegistrosS("DELETE FROM tbl_controlaccess " &
                                         "WHERE id='" & idPermiso & "' AND id_user='" & Esc(id) & "'")
                _bitacora.Aviso("Seguridad", $"{id} ya no puede {AutorizacionService.NombreDeAccion(tipo).ToLower()}.")
            End If
            ' Reloading makes the checkboxes reflect what was actually stored.
            Cargar()
        Catch ex As Exception
            EventLogHelper.LogError("frmSeguridadAutorizaciones.AlternarPermiso", ex, $"{id} {tipo}")
            _bitacora.Falla("Seguridad", "No se pudo cambiar el permiso: " & ex.Message)
            ' Also reloads on failure, which puts the checkbox back to the stored state instead of
            ' leaving the user's click showing.
            Cargar()
        End Try
    End Sub

    Private Sub AsignarPin()
        Dim id As String = UsuarioSeleccionado()
        If id.Length = 0 Then _bitacora.Aviso("Seguridad", "Seleccione un usuario.") : Exit Sub
        ' Passes the id and the displayed name from sub-item 1 to the dialog.
        Using frm As New frmAsignarPin(id, _lista.SelectedItems(0).SubItems(1).Text)
            If frm.ShowDialog(Me) = DialogResult.OK Then
                ' Reloads only when the dialog returns OK, so a cancelled dialog changes nothing
                ' on screen.
                Cargar()
                _bitacora.Exito("Seguridad", $"PIN asignado a {id}.")
            End If
        End Using
    End Sub

    Private Sub QuitarPin()
        Dim id As String = UsuarioSeleccionado()
        If id.Length = 0 Then _bitacora.Aviso("Seguridad", "Seleccione un usuario.") : Exit Sub
        If MessageBox.Show(Me, $"¿Quitar el PIN de {id}?" & vbCrLf & vbCrLf &
                           "Dejará de poder autorizar aunque conserve sus permisos.",
                           "Seguridad", MessageBoxButtons.YesNo, MessageBoxIcon.Question) _
           <> DialogResult.Yes Then Exit Sub
        ' Clears the PIN by saving an empty string through the service; the list reloads only if
        ' the call reports success.
        If AutorizacionService.GuardarPinUsuario(id, "") Then
            Cargar()
            _bitacora.Aviso("Seguridad", $"{id} quedó sin PIN.")
        Else
            _bitacora.Falla("Seguridad", "No se pudo quitar el PIN.")
        End If
    End Sub

    Private Sub AbrirControles()
        Using frm As New frmAccionesControladas()
            frm.ShowDialog(Me)
        End Using
        ' Reloads after the dialog closes, whatever was done inside it.
        Cargar()
    End Sub

    Private Sub AbrirBitacora()
        Using frm As New frmBitacoraAutorizaciones()
            frm.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Prepares text for a quoted SQL literal by doubling backslashes and single quotes, e.g. ab'c
    ''' becomes ab''c and a\b becomes a\\b; Nothing gives an empty string.
    ''' </summary>
    Private Shared Function Esc(t As String) As String
        If t Is Nothing Then Return ""
        Return t.Replace("\", "\\").Replace("'", "''")
    End Function

    Private Sub frmSeguridadAutorizaciones_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
    End Sub

End Class

''' <summary>
''' Pide un PIN dos veces —la segunda para no equivocarse—. Mientras lo
''' escribe nadie lo ve: una pantalla que repite los dígitos delata el truco.
''' </summary>
Public Class frmAsignarPin
    Inherits Form

    ''' <summary>
    ''' Both limits are 6: Guardar checks the exact length against LARGO_MIN, and MaxLength uses
    ''' LARGO_MAX so neither box accepts a seventh character.
    ''' </summary>
    Private Const LARGO_MIN As Integer = 6
    Private Const LARGO_MAX As Integer = 6

    ''' <summary>
    ''' Fixed at construction; every check and save in this dialog uses this id.
    ''' </summary>
    Private ReadOnly _idUsuario As String
    Private _txt1 As TextBox
    Private _txt2 As TextBox
    Private _lblAviso As Label

    Public Sub New(idUsuario As String, nombre As String)
        _idUsuario = idUsuario
        ArmarInterfaz(nombre)
    End Sub

    Private Sub ArmarInterfaz(nombre As String)
        Text = "Asignar PIN"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False : MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        BackColor = Color.White
        Font = New Font("Segoe UI", 9.0F)
        ' Lets the form's KeyDown see Escape even while a text box has focus.
        KeyPreview = True

        Dim y As Integer = 18
        Controls.Add(New Label With {
            .Text = nombre, .Left = 20, .Top = y, .Width = 360, .Height = 24,
            .ForeColor = Color.FromArgb(31, 39, 51),
            .Font = New Font("Segoe UI Semibold", 12.0F, FontStyle.Regular)
        })
        y += 24
        Controls.Add(New Label With {
            .Text = _idUsuario, .Left = 20, .Top = y, .Width = 360, .Height = 18,
            .ForeColor = Color.FromArgb(107, 118, 132), .Font = New Font("Segoe UI", 9.0F)
        })
        y += 30

        Controls.Add(New Label With {.Text = "PIN:", .Left = 20, .Top = y + 4, .Width = 100, .Height = 22,
                                     .ForeColor = Color.FromArgb(55, 65, 81)})
        _txt1 = New TextBox With {.Left = 126, .Top = y, .Width = 120, .MaxLength = LARGO_MAX,
                                  .Font = New Font("Segoe UI", 13.0F), .PasswordChar = "●"c, .UseSystemPasswordChar = True}
        Controls.Add(_txt1)
        y += 34
        Controls.Add(New Label With {.Text = "Repetir:", .Left = 20, .Top = y + 4, .Width = 100, .Height = 22,
                                     .ForeColor = Color.FromArgb(55, 65, 81)})
        _txt2 = New TextBox With {.Left = 126, .Top = y, .Width = 120, .MaxLength = LARGO_MAX,
                                  .Font = New Font("Segoe UI", 13.0F), .PasswordChar = "●"c, .UseSystemPasswordChar = True}
        Controls.Add(_txt2)
        y += 32
        Controls.Add(New Label With {
            .Text = $"Exactamente {LARGO_MAX} dígitos. Después no se podrá consultar, solo reemplazar.",
            .Left = 20, .Top = y, .Width = 360, .Height = 32,
            .ForeColor = Color.FromArgb(130, 138, 150),
            .Font = New Font("Segoe UI", 8.25F)
        })
        y += 34
        _lblAviso = New Label With {.Text = "", .Left = 20, .Top = y, .Width = 360, .Height = 84,
                                    .ForeColor = Color.FromArgb(192, 57, 43), .Font = New Font("Segoe UI", 9.0F)}
        Controls.Add(_lblAviso)
        y += 88

        Dim btnOk As New Button With {.Text = "Guardar", .Left = 182, .Top = y, .Width = 100, .Height = 32,
                                      .FlatStyle = FlatStyle.Flat, .BackColor = Color.FromArgb(13, 110, 106),
                                      .ForeColor = Color.White}
        btnOk.FlatAppearance.BorderSize = 0
        AddHandler btnOk.Click, AddressOf Guardar
        Controls.Add(btnOk)
        ' Enter runs Guardar, which sets DialogResult itself only after every check passes.
        AcceptButton = btnOk

        Dim btnNo As New Button With {.Text = "Cancelar", .Left = 290, .Top = y, .Width = 90, .Height = 32,
                                      .FlatStyle = FlatStyle.Flat, .DialogResult = DialogResult.Cancel,
                                      .BackColor = Color.FromArgb(240, 242, 245),
                                      .ForeColor = Color.FromArgb(90, 100, 112)}
        btnNo.FlatAppearance.BorderSize = 0
        Controls.Add(btnNo)
        ' Escape or Cancel closes the dialog with DialogResult.Cancel, so the caller does not
        ' reload.
        CancelButton = btnNo
        ' The height follows the final y: 18 + 24 + 30 + 34 + 32 + 34 + 88 = 260, and 260 + 32 +
        ' 18 gives a client height of 310.
        ClientSize = New Size(400, y + 32 + 18)
    End Sub

    Private Sub Guardar()
        Dim p1 As String = _txt1.Text.Trim()
        Dim p2 As String = _txt2.Text.Trim()
        ' Rejects anything that is not exactly LARGO_MIN digits, e.g. "12345" fails on length and
        ' "12a456" on the non-digit.
        If p1.Length <> LARGO_MIN OrElse Not p1.All(AddressOf Char.IsDigit) Then
            _lblAviso.Text = $"El PIN debe tener exactamente {LARGO_MIN} dígitos, solo números." : _txt1.Focus() : Exit Sub
        End If
        ' On a mismatch only the second box is cleared, so the user retypes just the confirmation.
        If p1 <> p2 Then _lblAviso.Text = "Los dos PIN no coinciden." : _txt2.Clear() : _txt2.Focus() : Exit Sub
        ' No dos dueños con el mismo PIN: al pedir el PIN no se sabría a quién.
        Dim dueno As String = AutorizacionService.PinYaUsado(_idUsuario, p1)
        If dueno.Length > 0 Then
            _lblAviso.Text = "Ese PIN no está disponible. Elija otro." : _txt1.Focus() : _txt1.SelectAll() : Exit Sub
        End If
        If Not AutorizacionService.GuardarPinUsuario(_idUsuario, p1) Then
            ' Read only after a failed save, to add the service's reason under the generic
            ' message.
            Dim motivo As String = AutorizacionService.UltimoErrorPin
            _lblAviso.Text = "No se pudo guardar el PIN." & If(motivo.Length > 0, vbCrLf & "Motivo: " & motivo, "")
            Exit Sub
        End If
        ' The log entry records the logged-in user and the target user id, not the PIN.
        AutorizacionService.Anotar("PIN_ASIGNADO", BDTools._usuarioLogueado, "", $"Se asignó PIN a {_idUsuario}", True)
        ' Setting OK is what makes frmSeguridadAutorizaciones reload and log the assignment.
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub frmAsignarPin_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Closing a modal form this way leaves DialogResult as Cancel, so nothing is saved or
        ' reloaded.
        If e.KeyCode = Keys.Escape Then Close()
    End Sub

End Class
