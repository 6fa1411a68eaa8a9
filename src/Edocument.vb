Imports MaterialSkin
Imports MaterialSkin.Controls
Imports System.Drawing.Text
Imports System.Drawing.Drawing2D
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Drawing.Printing
Imports MySql.Data.MySqlClient


''' <summary>
''' Decides whether the logged-in user counts as a manager by trying, in turn, a built-in account
''' name, session roles, the local user table, the central login database and a margin-view
''' permission. The first check that matches returns True. Failures in the session-role and
''' permission checks are ignored, and a central-check failure is logged; in each case the next
''' check is tried.
''' </summary>
Module Edocument

    ''' <summary>
    ''' A blank user returns False before any lookup, while admin and root pass without touching the
    ''' database.
    ''' </summary>
    Public Function AcesoGerente() As Boolean
        Dim _usr As String = (If(BDTools._usuarioLogueado, "")).Trim()
        If _usr.Length = 0 Then Return False
        If _usr.Equals("admin", StringComparison.OrdinalIgnoreCase) OrElse _usr.Equals("root", StringComparison.OrdinalIgnoreCase) Then Return True
        Try
            If MenuSecurityHelper.TieneRol(MenuSecurityHelper.ObtenerRolesUsuario(Nothing), "ADMIN", "GERENCIA", "ADMINISTRADOR") Then Return True
        Catch
        End Try
        Dim rol As String = Conexion.BuscarDato("SELECT IFNULL(Rol,'') FROM tbl_usuarios WHERE id='" & _usr.Replace("\", "\\").Replace("'", "''") & "'", 0)
        If rol.Equals("Administrador", StringComparison.OrdinalIgnoreCase) OrElse rol.Equals("Gerencia", StringComparison.OrdinalIgnoreCase) OrElse rol.Equals("admin", StringComparison.OrdinalIgnoreCase) Then Return True
        Try
            If UsarLoginCentral AndAlso EsAdministradorGlobal(_usr) Then Return True
        Catch ex As Exception
            EventLogHelper.LogError("Edocument.AcesoGerente(global)", ex, _usr)
        End Try
        Try
            If PermisosHelper.PuedeVer("ventas.margenes") Then Return True
        Catch
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Counts active global administrators linked to this local user id through tbl_accesos, using
    ''' the central connection. Any match returns True, and connection errors propagate to
    ''' AcesoGerente's catch.
    ''' </summary>
    Private Function EsAdministradorGlobal(usuarioLocal As String) As Boolean
        Using conn As New MySqlConnection(LoginCentral.CadenaSociedades())
            conn.Open()
            Using cmd As New MySqlCommand("SELECT COUNT(*) FROM tbl_usuarios_globales g " & _
                                            " JOIN tbl_accesos a ON a.id_usuario_global = g.id " & _
                                            " WHERE a.id_usuario_local = @u AND g.is_admin = 1 AND g.estado = 1", conn)
                cmd.Parameters.AddWithValue("@u", usuarioLocal)
                Return Convert.ToInt32(cmd.ExecuteScalar()) > 0
            End Using
        End Using
    End Function

End Module
