''' <summary>
''' Dialog that switches on or off, for each action code in TIPOS, whether that action asks for a
''' supervisor's authorization; the setting lives in the Controlar column of tbl_passwords. The
''' constructor builds the checkboxes and then loads their state. Each user click writes the new
''' state at once, records the change through AutorizacionService.Anotar and refreshes the warning.
''' The warning lists every switched-on action that no active user with a PIN and the matching AUT_
''' permission can authorize.
''' </summary>
Public Class frmAccionesControladas
    Inherits Form

    ' Las acciones que hoy pueden ser interceptadas por la autorización
    ' controlada.
    Private Shared ReadOnly TIPOS As String() = {"ANULARDOCUMENTO", "ANULARPEDIDO", "ANULARITEMPEDIDO", "EDITARPEDIDO"}

    ''' <summary>
    ''' Keyed by action code. ArmarInterfaz fills it, and Cargar, Avisar and Alternar (through the
    ''' checkbox Tag) look boxes up by the same codes, so each code in TIPOS needs a box before
    ''' Cargar runs.
    ''' </summary>
    Private _chks As Dictionary(Of String, CheckBox)
    Private _lblAviso As Label

    Public Sub New()
        _chks = New Dictionary(Of String, CheckBox)
        ' The order matters: Cargar indexes _chks, so the boxes must already exist.
        ArmarInterfaz()
        Cargar()
    End Sub

    Private Sub ArmarInterfaz()
        Me.Text = "Acciones controladas"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.BackColor = Color.White
        Me.Font = New Font("Segoe UI", 9)
        Me.KeyPreview = True

        ' y is a running top coordinate, and the final y also sizes the window. With four actions:
        ' 18, +26 = 44, +30 = 74, four rows reach 194, +6 = 200, +50 = 250, so the height is 250 +
        ' 32 + 18 = 300.
        Dim y = 18
        Controls.Add(New Label() With {.Text = "Estas acciones piden autorización", .Left = 20, .Top = y, .Width = 400, .Height = 24, .ForeColor = Color.FromArgb(31, 39, 51), .Font = New Font("Segoe UI Semibold", 12, FontStyle.Regular)})
        y += 26
        Controls.Add(New Label() With {.Text = "Quien la ejecute tendrá que pedirle el PIN a un supervisor autorizado.", .Left = 20, .Top = y, .Width = 400, .Height = 18, .ForeColor = Color.FromArgb(107, 118, 132), .Font = New Font("Segoe UI", 9)})
        y += 30

        For Each tipo In TIPOS
            Dim chk As New CheckBox() With {.Text = AutorizacionService.NombreDeAccion(tipo), .Tag = tipo, .Left = 24, .Top = y, .Width = 392, .Height = 28, .ForeColor = Color.FromArgb(31, 39, 51), .Font = New Font("Segoe UI", 10)}
            ' Click is raised by the user and not by assigning Checked, so loading in Cargar and
            ' the rollback in Alternar do not write to the database again.
            AddHandler chk.Click, AddressOf Alternar
            Controls.Add(chk)
            _chks(tipo) = chk
            y += 30
        Next

        ' Aviso cuando nadie puede autorizar una acción activada.
        y += 6
        _lblAviso = New Label() With {.Text = "", .Left = 20, .Top = y, .Width = 400, .Height = 46, .ForeColor = Color.FromArgb(180, 95, 6), .Font = New Font("Segoe UI", 8.75F)}
        Controls.Add(_lblAviso)

        y += 50
        Dim btn As New Button() With {.Text = "Cerrar", .Left = 330, .Top = y, .Width = 90, .Height = 32, .FlatStyle = FlatStyle.Flat, .DialogResult = DialogResult.OK, .BackColor = Color.FromArgb(240, 242, 245), .ForeColor = Color.FromArgb(90, 100, 112)}
        btn.FlatAppearance.BorderSize = 0
        Controls.Add(btn)
        Me.CancelButton = btn
        Me.ClientSize = New Size(440, y + 32 + 18)
    End Sub

    Private Sub Cargar()
        Try
            For Each tipo In TIPOS
                ' Only a value that Val reads as 1 checks the box; a missing row or any other
                ' value leaves it unchecked.
                Dim dato = Conexion.BuscarDato("SELECT IFNULL(Controlar,0) FROM tbl_passwords WHERE Tipo='" & tipo & "' LIMIT 1", 0)
                _chks(tipo).Checked = (Val(dato) = 1)
            Next
            Avisar()
        Catch ex As Exception
            ' On error the boxes read so far keep their state, the rest stay unchecked, and the
            ' warning is not refreshed.
            EventLogHelper.LogError("frmAccionesControladas.Cargar", ex, Nothing)
        End Try
    End Sub

    Private Sub Alternar(sender As Object, e As EventArgs)
        Dim chk = CType(sender, CheckBox)
        Dim tipo = chk.Tag.ToString()
        Try
            ' By the time Click is raised, Checked already holds the new state, and that is the
            ' value stored.
            BDTools.UpdateRegistrosS($"UPDATE tbl_passwords SET Controlar={If(chk.Checked, 1, 0)} WHERE Tipo='{tipo}'")
            AutorizacionService.Anotar("CONTROL_CAMBIADO", BDTools._usuarioLogueado, "", $"{AutorizacionService.NombreDeAccion(tipo)}: control {If(chk.Checked, "activado", "desactivado")}", True)
            Avisar()
        Catch ex As Exception
            EventLogHelper.LogError("frmAccionesControladas.Alternar", ex, tipo)
            ' Restores the box to its previous state so it matches what is stored. Since only
            ' Click is handled, this assignment does not call Alternar again.
            chk.Checked = Not chk.Checked
        End Try
    End Sub

    Private Sub Avisar()
        Try
            Dim sinAutorizador As New List(Of String)
            For Each tipo In TIPOS
                ' Actions left unchecked need no authorizer and are never listed.
                If Not _chks(tipo).Checked Then Continue For
                ' Counts active users (Estado = 1) with a non-empty PIN who hold the permission
                ' AUT_ plus the code, for example AUT_EDITARPEDIDO, with Permiso = 1.
                Dim n = Conexion.BuscarDato("SELECT COUNT(*) FROM tbl_usuarios u " &
                                            " JOIN tbl_controlaccess c ON c.id_user = u.id AND c.Permiso = 1 " &
                                            "      AND c.id = 'AUT_" & tipo & "' " &
                                            " WHERE u.Estado = 1 AND IFNULL(u.pin,'') <> ''", 0)
                If Val(n) = 0 Then sinAutorizador.Add(AutorizacionService.NombreDeAccion(tipo))
            Next
            If sinAutorizador.Count = 0 Then
                _lblAviso.Text = ""
            Else
                _lblAviso.Text = "Nadie puede autorizar: " & String.Join(", ", sinAutorizador) &
                                 "." & vbCrLf & "Asigne PIN y permiso en Seguridad, o esas acciones quedarán bloqueadas."
            End If
        Catch ex As Exception
            EventLogHelper.LogError("frmAccionesControladas.Avisar", ex, Nothing)
        End Try
    End Sub

    Private Sub frmAccionesControladas_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' KeyPreview, set in ArmarInterfaz, lets the form see Escape even when a checkbox has
        ' focus.
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

End Class
