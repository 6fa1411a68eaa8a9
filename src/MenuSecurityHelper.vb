Imports MySql.Data.MySqlClient

''' <summary>
''' Decides which menu entries a user may use. Roles are merged from several database tables into a
''' role set, and the results are cached per user name for the life of the process.
''' </summary>
Public Class MenuSecurityHelper

    ''' <summary>
    ''' Maps a user name, compared case-insensitively, to a copy of that user's merged role list.
    ''' Entries are written only when every role query succeeded.
    ''' </summary>
    Private Shared _cacheRoles As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Maps a user name, compared case-insensitively, to whether any access rows exist for that
    ''' user. Neither cache expires by itself.
    ''' </summary>
    Private Shared _cacheConfig As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)

    Public Shared ReadOnly Property UsuarioActual As String
        Get
            Return BDTools._usuarioLogueado
        End Get
    End Property

    ''' <summary>
    ''' Empties both caches. Until this runs, changes to the role, profile or module tables are not
    ''' seen for users already cached.
    ''' </summary>
    Public Shared Sub LimpiarCache()
        _cacheRoles.Clear()
        _cacheConfig.Clear()
    End Sub

    ''' <summary>
    ''' Sums the row counts from three access sources for the user. The result is True when the
    ''' total is above zero, so a user with, say, 0 roles, 0 active profiles and 2 module rows
    ''' (total 2) counts as configured.
    ''' </summary>
    Public Shared Function TieneAccesosConfigurados(Optional usuario As String = Nothing) As Boolean
        If String.IsNullOrWhiteSpace(usuario) Then usuario = BDTools._usuarioLogueado
        If String.IsNullOrWhiteSpace(usuario) Then Return False
        Dim cached As Boolean
        If _cacheConfig.TryGetValue(usuario, cached) Then Return cached
        ' With no open connection it returns False without caching, so a later call made while
        ' connected still runs the query.
        Dim ok = BDTools.cnMySQL IsNot Nothing AndAlso BDTools.cnMySQL.State = ConnectionState.Open
        If Not ok Then Return False
        Try
            Dim sql As String =
                "SELECT " &
                "(SELECT COUNT(*) FROM tbl_usuarios_roles WHERE activo = 1 AND id_usuario = @u)      " &
                "+ (SELECT COUNT(*) FROM tbl_usuarios_perfil up           " &
                "INNER JOIN tbl_perfiles_acceso pa ON pa.id_perfil = up.id_perfil                  " &
                "AND IFNULL(pa.activo,1) = 1          " &
                "WHERE up.id_usuario = @u)      " &
                "+ (SELECT COUNT(*) FROM tbl_permisos_modulo WHERE id_usuario = @u)"
            Dim res = DatabaseHelper.ExecuteScalar(sql, New MySqlParameter("@u", usuario))
            ' A missing or DBNull result counts as not configured. The scalar is read through its
            ' string form with Val.
            Dim hay As Boolean =
                res IsNot Nothing AndAlso
                Not Convert.IsDBNull(res) AndAlso
                CInt(Val(Convert.ToString(res))) > 0
            _cacheConfig(usuario) = hay
            Return hay
        Catch ex As Exception
            EventLogHelper.LogError("MenuSecurityHelper.TieneAccesosConfigurados", ex, usuario)
            ' On a query failure it returns True and caches nothing, so the next call tries the
            ' query again.
            Return True
        End Try
    End Function


    ''' <summary>
    ''' Builds the role set from active rows in the roles table plus the roles derived from profiles
    ''' and module permissions. Names are trimmed and upper-cased, and the HashSet removes
    ''' duplicates whatever their case.
    ''' </summary>
    Public Shared Function ObtenerRolesUsuario(Optional usuario As String = Nothing) As List(Of String)
        Dim roles As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        If String.IsNullOrWhiteSpace(usuario) Then usuario = BDTools._usuarioLogueado

        ' Cache - considerar solo si usuario no es nothing o vacio
        Dim cached As List(Of String) = Nothing
        If Not String.IsNullOrWhiteSpace(usuario) AndAlso _cacheRoles.TryGetValue(usuario, cached) Then
            ' Returns a copy so callers that change the list cannot change the cached one.
            Return New List(Of String)(cached)
        End If

        Dim OK As Boolean = BDTools.cnMySQL IsNot Nothing AndAlso BDTools.cnMySQL.State = ConnectionState.Open
        ' Set ByRef by RolesDesdeAccesos as well as by the query below. Any failure in any source
        ' blocks caching.
        Dim consultaFallida As Boolean = False

        ' -- fuente 1: tbl_usuarios_roles
        If OK AndAlso Not String.IsNullOrWhiteSpace(usuario) Then
            Try
                Dim sqlRoles As String = "SELECT rol FROM tbl_usuarios_roles WHERE activo = 1 AND id_usuario = @usuario"
                Dim parRoles() As MySqlParameter = {
                    New MySqlParameter("@usuario", usuario)
                }
                Dim dtRoles = DatabaseHelper.ExecuteQuery(sqlRoles, parRoles)
                For Each row As DataRow In dtRoles.Rows
                    Dim rolNombre As String = row("rol").ToString().Trim().ToUpperInvariant()
                    If Not String.IsNullOrEmpty(rolNombre) Then
                        roles.Add(rolNombre)
                    End If
                Next
            Catch ex As Exception
                EventLogHelper.LogError("Error al obtener roles del usuario", ex, usuario)
                consultaFallida = True
            End Try
        End If

        ' --inyectar roles derivados del sistema de accesos
        If OK AndAlso Not String.IsNullOrWhiteSpace(usuario) Then
            For Each rolDerivado As String In RolesDesdeAccesos(usuario, consultaFallida)
                roles.Add(rolDerivado)
            Next
        End If

        'final: siempre ADMIN root o admin
        If Not String.IsNullOrWhiteSpace(usuario) Then
            ' The user names admin and root get ADMIN even without a connection or any rows.
            If usuario.Equals("admin", StringComparison.OrdinalIgnoreCase) OrElse
               usuario.Equals("root", StringComparison.OrdinalIgnoreCase) Then
                roles.Add("ADMIN")
            End If
        End If

        ' cache solo roles reales de DB (no vacio/local nothing)
        If OK AndAlso Not consultaFallida AndAlso Not String.IsNullOrWhiteSpace(usuario) Then
            _cacheRoles(usuario) = New List(Of String)(roles)
        End If

        Return roles.ToList()
    End Function

    ''' Deriva los roles efectivos del sistema nuevo de PERFILES Y ACCESOS
    Private Shared Function RolesDesdeAccesos(usuario As String, ByRef consultaFallida As Boolean) As List(Of String)
        Dim derivados As New List(Of String)

        Try
            'A) consultar perfiles
            Dim dtP = DatabaseHelper.ExecuteQuery(
                "SELECT p.nombre FROM tbl_usuarios_perfil up " &
                " INNER JOIN tbl_perfiles_acceso p ON p.id_perfil = up.id_perfil AND p.activo = 1 " &
                " WHERE up.id_usuario = @u", New MySqlParameter("@u", usuario))

            If dtP IsNot Nothing Then
                For Each row As DataRow In dtP.Rows
                    Dim perfilNombre As String = row("nombre").ToString().Trim().ToUpperInvariant()
                    If perfilNombre.Length = 0 Then Continue For

                    derivados.Add(perfilNombre)

                    'mapeos de equivalencia
                    If perfilNombre = "ADMINISTRADOR" OrElse perfilNombre = "SUPERADMIN" Then
                        derivados.Add("ADMIN")
                    ElseIf perfilNombre = "GERENTE" Then
                        derivados.Add("GERENCIA")
                    End If
                Next
            End If
        Catch ex As Exception
            EventLogHelper.LogError("MenuSecurityHelper.RolesDesdeAccesos(perfil)", ex, usuario)
            consultaFallida = True
        End Try

        ' B) consultar permisos granulares de módulos
        Try
            ' Combines the user's direct module permissions with those of the user's profiles,
            ' grouped by module. A negative value in any row forces 0. Otherwise the highest value
            ' wins: direct puede_ver 0 plus profile 1 gives 1, but direct -1 plus profile 1 gives
            ' 0.
            Dim dtM = DatabaseHelper.ExecuteQuery(
                "SELECT t.modulo, " &
                "IF(MIN(t.v)<0,0,MAX(t.v)) v, " &
                "IF(MIN(t.e)<0,0,MAX(t.e)) e " &
                "FROM (  " &
                "SELECT modulo, IFNULL(puede_ver,0) v, IFNULL(puede_editar,0) e" &
                "    FROM tbl_permisos_modulo WHERE id_usuario=@u" &
                "   UNION ALL   " &
                "SELECT pm.modulo, IFNULL(pm.puede_ver,0), IFNULL(pm.puede_editar,0)    " &
                "FROM tbl_usuarios_perfil up    " &
                "INNER JOIN tbl_perfiles_modulo pm ON pm.id_perfil = up.id_perfil" &
                "   WHERE up.id_usuario=@u" &
                ") t GROUP BY t.modulo", New MySqlParameter("@u", usuario))

            If dtM IsNot Nothing Then
                For Each row As DataRow In dtM.Rows
                    Dim mod_name As String = row("modulo").ToString().Trim().ToUpperInvariant()
                    ' Only a value of exactly 1 counts as granted. Modules without view rights add
                    ' no role at all.
                    Dim ver As Boolean = Convert.ToInt32(row("v")) = 1
                    Dim editar As Boolean = Convert.ToInt32(row("e")) = 1
                    If Not ver Then Continue For

                    ' Each module-code group maps to one role. Most need edit rights, but the
                    ' approval modules grant APROBADOR_OC with view rights alone.
                    Select Case mod_name
                        Case "OC", "MNUOCOMPRA", "OC_PROV", "MNUPROVEEDORESOC"
                            If editar Then derivados.Add("COMPRAS")
                        Case "RECEP", "EXPLORADORDERECEPCIONES", "MNUINGRESOOC"
                            If editar Then derivados.Add("ABASTECIMIENTO")
                        Case "OC_APROBAR", "MNUAPROBACIONESOC"
                            derivados.Add("APROBADOR_OC")
                        Case "OC_ROLES", "OC_CONFIG", "MNUCONFIGAPROBACIONESOC"
                            If editar Then derivados.Add("JEFE_COMPRAS")
                    End Select
                Next
            End If
        Catch ex As Exception
            EventLogHelper.LogError("MenuSecurityHelper.RolesDesdeAccesos(modulos)", ex, usuario)
            consultaFallida = True
        End Try

        Return derivados
    End Function

    ''' <summary>
    ''' Returns True when ADMIN or GERENCIA is present, whatever is required. Otherwise it returns
    ''' True if any one required role is present. With no required roles it returns False for
    ''' everyone else.
    ''' </summary>
    Public Shared Function TieneRol(roles As IEnumerable(Of String), ParamArray requeridos() As String) As Boolean
        If roles Is Nothing Then Return False
        Dim conjunto As New HashSet(Of String)(roles, StringComparer.OrdinalIgnoreCase)
        If conjunto.Contains("ADMIN") OrElse conjunto.Contains("GERENCIA") Then Return True
        For Each requerido As String In requeridos
            If conjunto.Contains(requerido) Then Return True
        Next
        Return False
    End Function

    ''' Retorna True para usuarios logueados con conexion activa.  Un usuario puede cambiar
    ''' acceso y el boton cambiar password debe estar visible en menu.
    Public Shared Function PuedeModificarPassword(Optional usuario As String = Nothing) As Boolean
        ' Needs only a non-blank user and an open connection. Roles are not checked.
        If String.IsNullOrWhiteSpace(usuario) Then usuario = BDTools._usuarioLogueado
        Return Not String.IsNullOrWhiteSpace(usuario) AndAlso
               BDTools.cnMySQL IsNot Nothing AndAlso
               BDTools.cnMySQL.State = ConnectionState.Open
    End Function

    ''' <summary>
    ''' With no user or no connection, it checks whatever ObtenerRolesUsuario can give offline: a
    ''' cached list, or ADMIN for admin and root.
    ''' </summary>
    Public Shared Function UsuarioActualTieneRol(ParamArray requeridos() As String) As Boolean
        If String.IsNullOrWhiteSpace(UsuarioActual) OrElse BDTools.cnMySQL Is Nothing OrElse
           BDTools.cnMySQL.State <> ConnectionState.Open Then
            Return TieneRol(ObtenerRolesUsuario(), requeridos)
        End If
        ' A connected user with no access rows at all passes every check. If the configuration
        ' query fails it reports True, and the normal role check applies.
        If Not TieneAccesosConfigurados() Then Return True
        Return TieneRol(ObtenerRolesUsuario(), requeridos)
    End Function

End Class
