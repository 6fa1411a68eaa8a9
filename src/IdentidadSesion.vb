Imports MySql.Data.MySqlClient

''' <summary>
''' Identidad de sesión para la auditoría de la BD.
'''
''' El cliente se conecta a la BD con una credencial genérica, distinta del
''' usuario que inicia sesión en el programa.
'''
''' Solución (mínimo costo): en cada conexión se ejecuta
'''   SET @app_user = '<usuario real>'
''' para que la auditoría pueda registrar el usuario real; sin sesión activa
''' se usa CURRENT_USER().
''' </summary>
Public Module IdentidadSesion

    Private _usuarioActual As String = String.Empty

    ''' <summary>Llamarlo al ingresar exitosamente. Lo que reciba se registra.</summary>
    Public Sub Establecer(usuario As String)
        ' A null or blank name leaves the module with no active session.
        _usuarioActual = If(usuario, String.Empty).Trim()
    End Sub

    ''' <summary>Llamarlo al cerrar sesión: deja de forzar la identidad.</summary>
    Public Sub Limpiar()
        _usuarioActual = String.Empty
    End Sub

    Public ReadOnly Property UsuarioActual As String
        Get
            Return _usuarioActual
        End Get
    End Property

    ''' <summary>
    ''' Valor a usar dentro del INSERT de aud_bitacora.usuario.
    ''' Nunca devuelve vacío: sin sesión activa vuelve a CURRENT_USER().
    ''' Escapa comillas y barras para que un usuario con apóstrofe no rompa la consulta.
    ''' </summary>
    Public Function UsuarioParaSql() As String
        ' This is returned unquoted so the server evaluates the function itself rather than
        ' storing the text.
        If _usuarioActual.Length = 0 Then Return "current_user()"
        ' For example, O'Brien becomes 'O''Brien' and a\b becomes 'a\\b'.
        Return "'" & _usuarioActual.Replace("\", "\\").Replace("'", "''") & "'"
    End Function

    ''' <summary>
    ''' Fija @app_user en la conexión recién abierta.
    ''' Un fallo se omite en silencio: la auditoría queda como antes, pero la
    ''' operación nunca se interrumpe.
    ''' </summary>
    Public Sub Aplicar(cn As MySqlConnection)
        If cn Is Nothing OrElse cn.State <> ConnectionState.Open Then Return
        ' Without an active user the variable is reset to NULL on this connection.
        Dim valor As Object = If(_usuarioActual.Length = 0, CObj(DBNull.Value), _usuarioActual)
        Try
            ' A user variable lives only in this connection's session, so it must be applied again
            ' after every Open.
            Using cmd As New MySqlCommand("SET @app_user = @u", cn)
                cmd.Parameters.AddWithValue("@u", valor)
                cmd.ExecuteNonQuery()
            End Using
        Catch
            ' Sin permiso o conexión no disponible: no se aborta nada.
        End Try
    End Sub

End Module
