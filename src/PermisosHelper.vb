Imports MySql.Data.MySqlClient

''' <summary>
''' Motor de permisos por modulo leyendo de tbl_permisos_modulo (permisos directos)
''' y tbl_perfiles_modulo (permisos por perfil activo).
'''
''' El cache compone la agregacion por usuario una sola vez; invalidar
''' llamando LimpiarCache() al cambiar de usuario o al editar permisos.
''' </summary>
Public Module PermisosHelper

    '---------- Cache por usuario (recalculo barato si cambia la sesion) -----
    Private _cacheUser As String = Nothing
    Private _cacheOk As Boolean = False
    Private _cacheSuper As Boolean = False
    Private _cacheTieneConfig As Boolean = False
    Private _cachePerms As Dictionary(Of String, Integer()) = Nothing
    Private _cacheAlias As Dictionary(Of String, String) = Nothing
    Private _cacheNoHereda As HashSet(Of String) = Nothing
    Private _cacheCritico As HashSet(Of String) = Nothing

    ''' <summary>Invoca para forzar la proxima recarga (cambio de rol, login, etc).</summary>
    Public Sub LimpiarCache()
        ' Only the user, the valid flag and the permission map are reset. The next access reloads
        ' the whole cache.
        _cacheUser = Nothing
        _cacheOk = False
        _cachePerms = Nothing
    End Sub

    ''' <summary>
    ''' Aliases incorporados en codigo: MVUs dinamicos cuyos nombres de control
    ''' se generan en tiempo de ejecucion y que no se pueden guardar en BD.
    ''' Estos MVU de Catalogos comparten el modulo 'maestros.articulos'. El
    ''' control se llama 'mnuCat_&lt;NombreTabla&gt;' y el usuario necesita
    ''' el permiso de 'maestros.articulos' para acceder.
    ''' </summary>
    Private ReadOnly AliasIncorporados As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"mnuCat_cat_tipo",          "maestros.articulos"},
        {"mnuCat_cat_categoria",     "maestros.articulos"},
        {"mnuCat_cat_subcategoria",  "maestros.articulos"},
        {"mnuCat_cat_marca",         "maestros.articulos"},
        {"mnuCat_cat_modelo",        "maestros.articulos"},
        {"mnuCat_cat_umedida",       "maestros.articulos"},
        {"mnuCat_cat_impuesto",      "maestros.articulos"}
    }
    ''' <summary>Cantidad de modulos en el cache. Sirve para diagnostico rapido.</summary>
    Public Function CantidadModulosCache() As Integer
        Try
            CargarCacheSiHaceFalta()
            If _cacheOk AndAlso _cachePerms IsNot Nothing Then
                Return _cachePerms.Count
            End If
        Catch
        End Try
        ' Returns -1 when the cache could not load. An empty user returns 0.
        Return -1
    End Function

    Private Sub CargarCacheSiHaceFalta()
        Dim u = If(BDTools._usuarioLogueado, "")
        ' The cache is keyed on the logged-in user name, compared case-insensitively. A different
        ' user forces a full reload.
        If _cacheOk AndAlso String.Equals(_cacheUser, u, StringComparison.OrdinalIgnoreCase) Then Exit Sub

        _cacheUser = u
        _cacheSuper = False
        _cacheTieneConfig = False
        _cachePerms = New Dictionary(Of String, Integer())(StringComparer.OrdinalIgnoreCase)
        ' Cleared before loading, so an exception anywhere below leaves the cache invalid. The
        ' next call then reloads from the database.
        _cacheOk = False
        ' An empty or blank user gets an empty, valid cache with no superuser and no
        ' configuration.
        If String.IsNullOrWhiteSpace(u) Then
            _cacheOk = True
            Exit Sub
        End If

        Try
            ' Superusuario: convencion por nombre, rol ADMINISTRADOR/SUPERADMIN o perfil SUPERADMIN activo.
            For Each su In _superUsers
                If String.Equals(u, su, StringComparison.OrdinalIgnoreCase) Then
                    _cacheSuper = True : Exit For
                End If
            Next
            If Not _cacheSuper Then
                Dim rolUsr = UCase(Trim(If(Rol, "")))
                If rolUsr = "ADMINISTRADOR" OrElse rolUsr = "SUPERADMIN" Then _cacheSuper = True
            End If

            If Not _cacheSuper Then
                Dim spro = DatabaseHelper.ExecuteScalar(
                    "SELECT 1 FROM tbl_usuarios_perfil up " &
                    " INNER JOIN tbl_perfiles_acceso p ON p.id_perfil = up.id_perfil " &
                    " WHERE up.id_usuario = @u AND p.nombre = 'SUPERADMIN' AND p.activo = 1 LIMIT 1",
                    New MySqlParameter() {MySqlParameterHelper.CreateParameter("@u", u)})
                ' Any non-null result means a matching active SUPERADMIN profile row exists.
                If spro IsNot Nothing AndAlso Not Convert.IsDBNull(spro) Then _cacheSuper = True
            End If

            ' Agregacion directo + heredado por perfil activo. Por modulo, si algun
            ' valor es negativo el permiso queda en 0; si no, se toma el maximo.
            Dim dt = DatabaseHelper.ExecuteQuery(
                "SELECT modulo, IF(MIN(v)<0,0,MAX(v)) v, IF(MIN(i)<0,0,MAX(i)) i," &
                "        IF(MIN(e)<0,0,MAX(e)) e, IF(MIN(d)<0,0,MAX(d)) d" &
                " FROM (" &
                "   SELECT CONVERT(modulo USING utf8mb4) COLLATE utf8mb4_unicode_ci AS modulo," &
                "          IFNULL(puede_ver,0) v, IFNULL(puede_insertar,0) i, IFNULL(puede_editar,0) e, IFNULL(puede_eliminar,0) d" &
                "     FROM tbl_permisos_modulo WHERE id_usuario = @u" &
                "   UNION ALL" &
                "   SELECT CONVERT(pm.modulo USING utf8mb4) COLLATE utf8mb4_unicode_ci," &
                "          IFNULL(pm.puede_ver,0), IFNULL(pm.puede_insertar,0), IFNULL(pm.puede_editar,0), IFNULL(pm.puede_eliminar,0)" &
                "     FROM tbl_usuarios_perfil up" &
                "     INNER JOIN tbl_perfiles_acceso pa ON pa.id_perfil = up.id_perfil AND IFNULL(pa.activo,1) = 1" &
                "     INNER JOIN tbl_perfiles_modulo pm ON pm.id_perfil = up.id_perfil" &
                "    WHERE up.id_usuario = @u" &
                " ) t GROUP BY modulo",
                New MySqlParameter() {MySqlParameterHelper.CreateParameter("@u", u)})
            If dt IsNot Nothing Then
                For Each r As DataRow In dt.Rows
                    Dim mod_ As String = Convert.ToString(r("modulo"))
                    ' Rows with an empty module name are skipped, so they never become a key.
                    If String.IsNullOrEmpty(mod_) Then Continue For
                    ' Val parses each value leniently, and text that is not numeric becomes 0.
                    _cachePerms(mod_) = {CInt(Val(Convert.ToString(r("v")))), CInt(Val(Convert.ToString(r("i")))),
                                          CInt(Val(Convert.ToString(r("e")))), CInt(Val(Convert.ToString(r("d"))))}
                Next
            End If

            ' Determina si el usuario tiene alguna configuracion de acceso (perfil activo o permiso directo).
            ' Si es superusuario (cacheSuper) el permiso se reconoce aunque no tenga filas.
            Dim cfg = DatabaseHelper.ExecuteScalar("SELECT (SELECT COUNT(*) FROM tbl_usuarios_perfil up" &
                "           INNER JOIN tbl_perfiles_acceso pa ON pa.id_perfil = up.id_perfil" &
                "                  AND IFNULL(pa.activo,1) = 1" &
                "          WHERE up.id_usuario = @u)" &
                "      + (SELECT COUNT(*) FROM tbl_permisos_modulo WHERE id_usuario = @u)",
                New MySqlParameter() {MySqlParameterHelper.CreateParameter("@u", u)})
            Dim hayConfig As Boolean = (cfg IsNot Nothing AndAlso Not Convert.IsDBNull(cfg)) AndAlso CInt(Val(Convert.ToString(cfg))) > 0
            ' Superusers always count as configured, even with no profile or direct permission
            ' rows.
            _cacheTieneConfig = If(_cacheSuper, True, hayConfig)

            ' Alias (codigo actual de control -> clave estable): los de
            ' tbl_modulos_alias, completados con los incorporados en codigo.
            _cacheAlias = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Try
                Dim da = DatabaseHelper.ExecuteQuery("SELECT control, clave FROM tbl_modulos_alias",
                    New MySqlParameter() {})
                If da IsNot Nothing Then
                    For Each ra As DataRow In da.Rows
                        Dim ctl As String = Convert.ToString(ra("control"))
                        Dim clv As String = Convert.ToString(ra("clave"))
                        If Not String.IsNullOrWhiteSpace(ctl) AndAlso Not String.IsNullOrWhiteSpace(clv) _
                           Then _cacheAlias(ctl.Trim()) = clv.Trim()
                    Next
                End If
            Catch
                ' Si la tabla aun no existe, se ignora.
            End Try
            ' Aliases from the table take precedence. Built-in entries only fill control names the
            ' table does not define.
            For Each kv In AliasIncorporados
                If Not _cacheAlias.ContainsKey(kv.Key) Then _cacheAlias(kv.Key) = kv.Value
            Next

            ' Catalogo por codigo: cuales no heredan (exigen concesion directa) y
            ' cuales son criticos (ocultan de forma estricta).
            _cacheNoHereda = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            _cacheCritico = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Try
                ' Only rows that are non-inheriting or critical are loaded. Any other catalog row
                ' needs no special handling.
                Dim dc2 = DatabaseHelper.ExecuteQuery(
                    "SELECT clave, hereda, critico FROM tbl_modulos_catalogo " &
                    " WHERE clave IS NOT NULL AND (hereda = 0 OR critico = 1)",
                    New MySqlParameter() {})
                If dc2 IsNot Nothing Then
                    For Each rc As DataRow In dc2.Rows
                        ' Keys are trimmed, and blank ones are ignored.
                        Dim k As String = Convert.ToString(rc("clave")).Trim()
                        If k = "" Then Continue For
                        If CInt(Val(Convert.ToString(rc("hereda")))) = 0 Then _cacheNoHereda.Add(k)
                        If CInt(Val(Convert.ToString(rc("critico")))) = 1 Then _cacheCritico.Add(k)
                    Next
                End If
            Catch
                Throw
            End Try

            _cacheOk = True
        Catch ex As Exception
            ' The error is logged and the cache stays invalid. Callers then deny access through
            ' CargarPermisos.
            EventLogHelper.LogError("PermisosHelper.CargarCache", ex, String.Format("user={0}", u))
            _cacheOk = False
        End Try
    End Sub

    Private ReadOnly _superUsers As String() = {"admin", "root", "administrador", "system"}

    ''' <summary>
    ''' Indica si el usuario logueado es superusuario: tiene el perfil
    ''' SUPERADMIN activo, o lo identifican por convencion (nombre
    ''' reservado o rol ADMINISTRADOR/SUPERADMIN).
    ''' </summary>
    Public Function EsSuperUsuario() As Boolean
        If Not BDTools.SesionAutenticada Then Return False
        ' Any value above zero denies superuser status before the cache is consulted.
        If BDTools.EstacionCocina > 0 Then Return False
        CargarCacheSiHaceFalta()
        Return _cacheOk AndAlso _cacheSuper
    End Function

    ''' <summary>
    ''' True si el usuario actual tiene alguna configuracion de acceso
    ''' definida (algun perfil activo o permiso directo por modulo). Sin
    ''' ninguna, no hay nada por bloquear y se le muestra todo (modo abierto).
    ''' </summary>
    Public Function TieneConfiguracionDeAccesos() As Boolean
        If Not BDTools.SesionAutenticada Then Return False
        CargarCacheSiHaceFalta()
        ' On a load failure this returns True, so callers take the configured path rather than the
        ' open one.
        If Not _cacheOk Then Return True ' error al cargar -> tratar como restringido
        Return _cacheSuper OrElse _cacheTieneConfig
    End Function

    ''' <summary>
    ''' Carga permisos del usuario logueado para el modulo dado.
    ''' Politica:
    '''   - si NO hay config de accesos (y el modulo no es critico) -> permitir todo;
    '''   - si hay config y el modulo NO tiene fila -> denegar todo;
    '''   - si hay config y el modulo tiene fila -> usar lo que diga la fila.
    ''' </summary>
    Private Function CargarPermisos(modulo As String) As (ver As Boolean, insertar As Boolean, editar As Boolean, eliminar As Boolean)
        If Not BDTools.SesionAutenticada Then Return (False, False, False, False)
        CargarCacheSiHaceFalta()
        If Not _cacheOk Then Return (False, False, False, False) ' error al cargar -> denegar
        ' Superusers skip alias, critical and hierarchy checks entirely.
        If _cacheSuper Then Return (True, True, True, True)  ' superusuario -> sin restriccion

        ' Resuelve el alias (codigo de control actual -> clave estable).
        Dim modKey As String = modulo
        ' The alias is resolved here only to test the critical set. ResolverAcceso resolves it
        ' again from the raw name.
        If _cacheAlias IsNot Nothing AndAlso Not String.IsNullOrEmpty(modulo) Then
            Dim aliv As String = Nothing
            If _cacheAlias.TryGetValue(modulo, aliv) Then modKey = aliv
        End If

        ' Ocultamiento critico por codigo: si tiene fila se obedece; si no tiene
        ' fila se niega. Aplica aunque el usuario no tenga ninguna configuracion de acceso.
        Dim critico As Boolean = _cacheCritico IsNot Nothing AndAlso _cacheCritico.Contains(modKey)

        ' A critical module stays hidden even when the user has no access configuration at all. A
        ' non-critical module in that case is fully open, with no lookup.
        If Not _cacheTieneConfig AndAlso Not critico Then Return (True, True, True, True) ' sin config y sin critico -> sin restricciones

        Dim origen As String = ""
        Dim acc = ResolverAcceso(_cachePerms, _cacheAlias, _cacheNoHereda, modulo, origen)
        ' Only a stored value of exactly 1 grants a right. Any other value, including 2, counts as
        ' denied.
        Return (acc(0) = 1, acc(1) = 1, acc(2) = 1, acc(3) = 1)
    End Function

    ''' <summary>
    ''' Resuelve el permiso efectivo de un modulo para un usuario: por alias,
    ''' primero el permiso concedido en ese scope, luego el heredado por jerarquia
    ''' (ancestros), hasta la raiz. Indica en la salida el origen legible.
    ''' </summary>
    Private Function ResolverAcceso(perms As Dictionary(Of String, Integer()), mapaAlias As Dictionary(Of String, String),
                                    noHereda As HashSet(Of String), modulo As String, ByRef origen As String) As Integer()
        origen = ""
        Dim acc As Integer() = Nothing
        ' A null map is replaced with an empty one, so the lookups below never fail on it.
        If perms Is Nothing Then perms = New Dictionary(Of String, Integer())(StringComparer.OrdinalIgnoreCase)

        ' 1) Resuelve el alias y prepara la primera clave (la del propio modulo).
        Dim modKey As String = modulo
        If mapaAlias IsNot Nothing AndAlso Not String.IsNullOrEmpty(modulo) Then
            Dim aliv As String = Nothing
            If mapaAlias.TryGetValue(modulo, aliv) Then modKey = aliv
        End If
        Dim clave As String = modKey
        Dim esPropio As Boolean = True

        ' 2) Se sube por agrupaciones: primero el propio modulo y luego cada
        '    ancestro. Primer permiso encontrado gana.
        While Not String.IsNullOrEmpty(clave)
            If perms.TryGetValue(clave, acc) AndAlso acc IsNot Nothing AndAlso acc.Length = 4 Then
                origen = If(esPropio, "concedido en el perfil", String.Format("heredado de '{0}'", clave))
                Return acc
            End If
            ' No hereda: si el propio modulo no tiene concesion directa, se corta el recorrido.
            If esPropio AndAlso noHereda IsNot Nothing AndAlso noHereda.Contains(clave) Then
                origen = "no heredable: exige concesion explicita"
                ' Returns all four rights as 0.
                Return New Integer(3) {}
            End If
            esPropio = False
            Dim pos As Integer = clave.LastIndexOf("."c)
            ' Stops when there is no dot left, or when the only dot is the first character, so the
            ' empty string is never looked up.
            If pos <= 0 Then Exit While
            clave = clave.Substring(0, pos)
        End While

        ' 3) Por ultimo, si la clave del alias no tiene fila, compatibilidad con el
        ' codigo anterior: permisos concedidos antes de introducir la clave.
        If Not String.Equals(modKey, modulo, StringComparison.OrdinalIgnoreCase) _
            AndAlso perms.TryGetValue(modulo, acc) AndAlso acc IsNot Nothing AndAlso acc.Length = 4 Then
            origen = "concedido por codigo heredado"
            Return acc
        End If
        origen = "sin conceder"
        ' No grant was found anywhere, so all four rights are 0.
        Return New Integer(3) {}
    End Function

    Public Function PuedeVer(modulo As String) As Boolean
        Return CargarPermisos(modulo).ver
    End Function
    Public Function PuedeInsertar(modulo As String) As Boolean
        Return CargarPermisos(modulo).insertar
    End Function
    Public Function PuedeEditar(modulo As String) As Boolean
        Return CargarPermisos(modulo).editar
    End Function
    Public Function PuedeEliminar(modulo As String) As Boolean
        Return CargarPermisos(modulo).eliminar
    End Function

    ''' <summary>
    ''' Aplica Enabled a los botones dados (Nuevo -> insertar,
    ''' Editar -> editar, Eliminar -> eliminar). Los demas controles se mantienen
    ''' intactos para que el llamador los maneje.
    ''' </summary>
    Public Sub AplicarABotones(modulo As String,
                                Optional btnNuevo As Object = Nothing,
                                Optional btnEditar As Object = Nothing,
                                Optional btnEliminar As Object = Nothing)
        ' One permission load sets all three buttons. A null button argument is skipped.
        Dim p = CargarPermisos(modulo)
        SetEnabled(btnNuevo, p.insertar)
        SetEnabled(btnEditar, p.editar)
        SetEnabled(btnEliminar, p.eliminar)
    End Sub

    Private Sub SetEnabled(ctrl As Object, valor As Boolean)
        If ctrl Is Nothing Then Exit Sub
        Try
            ' Works on any object exposing an Enabled property. Objects without one are left
            ' untouched, and errors while setting it are swallowed.
            Dim pi = ctrl.GetType().GetProperty("Enabled")
            If pi IsNot Nothing Then pi.SetValue(ctrl, valor, Nothing)
        Catch
            ' silencioso: el control no es un boton compatible
        End Try
    End Sub


    ''' <summary>
    ''' Devuelve el nivel de acceso por jerarquía acumulativa del módulo.
    ''' 0 nada, 1 Ver, 2 Ver+Insertar/Editar, 3 Ver+Insertar/Editar+Eliminar (total).
    ''' Lo usan las pantallas para ajustar qué ve: sin acceso (0), solo
    ''' consulta (1), puede modificar (2) o acceso total (3).
    ''' Para pantallas destructivas que requieren acceso completo, usar el
    ''' nombre más explícito PuedeAdministrar(modulo).
    ''' </summary>
    Public Function NivelPermiso(modulo As String) As Integer
        Dim p = CargarPermisos(modulo)
        ' Delete alone yields level 3 even when ver is 0. Example: (ver 0, ins 0, edit 0, del 1)
        ' gives 3.
        If p.eliminar Then Return 3        ' Eliminar implica todos los permisos
        ' Insert or edit alone gives 2, whether or not ver is set.
        If p.editar OrElse p.insertar Then Return 2
        If p.ver Then Return 1
        Return 0
    End Function

    ''' <summary>
    ''' True si el usuario tiene el permiso dado sobre el modulo. Toma el
    ''' nivel 1 (cualquier permiso). Pasando 3 se exige Eliminar (admin).
    ''' </summary>
    Public Function TienePermiso(modulo As String, Optional nivelRequerido As Integer = 1) As Boolean
        ' With the default level of 1, any single right passes. A level above 3 never passes.
        Return NivelPermiso(modulo) >= nivelRequerido
    End Function

    ''' <summary>
    ''' Para pantallas destructivas o muy sensibles (Eliminar, dinero,
    ''' integridad): exige el permiso de administrar/eliminar. Implica eliminar,
    ''' que en la jerarquia NANO equivale al nivel total.
    ''' </summary>
    Public Function PuedeAdministrar(modulo As String) As Boolean
        ' Same result as PuedeEliminar, since delete alone defines full access here.
        Return PuedeEliminar(modulo)
    End Function

    ''' <summary>
    ''' Retorna un DataTable con la lista de cada modulo y los permisos efectivos
    ''' (ver, insertar, editar, eliminar) que tendria el usuario dado. Sirve para
    ''' previsualizar la matriz ANTES de guardar o antes de asignar un perfil.
    ''' Columnas: categoria, clave, descripcion, ver, insertar, editar, eliminar
    ''' (los permisos estan en "SI"/"-") y origen.
    ''' </summary>
    Public Function SimularAccesos(usuario As String, ByRef resumen As String) As DataTable
        Dim dt As New DataTable()
        dt.Columns.Add("categoria", GetType(String))
        dt.Columns.Add("clave", GetType(String))
        dt.Columns.Add("descripcion", GetType(String))
        dt.Columns.Add("ver", GetType(String))
        dt.Columns.Add("insertar", GetType(String))
        dt.Columns.Add("editar", GetType(String))
        dt.Columns.Add("eliminar", GetType(String))
        dt.Columns.Add("origen", GetType(String))
        resumen = ""

        ' The user id is trimmed before every query below. A blank id returns the empty table with
        ' only a prompt in the summary.
        usuario = Trim(If(usuario, ""))
        If usuario = "" Then
            resumen = "Elija un usuario."
            Return dt
        End If

        Try
            ' Determina tipo de acceso: superusuario -> Acceso total.
            ' Es superusuario por convencion de nombre, por rol o por perfil
            ' SUPERADMIN activo.
            Dim superUsuario = False
            Dim motivo = ""
            For Each su In _superUsers
                If String.Equals(usuario, su, StringComparison.OrdinalIgnoreCase) Then
                    superUsuario = True : motivo = String.Format("usuario '{0}' (superusuario por convencion)", su) : Exit For
                End If
            Next
            If Not superUsuario Then
                ' The role is read from tbl_usuarios for the simulated user, not from the current
                ' session.
                Dim rolUsr = Convert.ToString(DatabaseHelper.ExecuteScalar("SELECT Rol FROM tbl_usuarios WHERE id = @u LIMIT 1",
                    New MySqlParameter() {MySqlParameterHelper.CreateParameter("@u", usuario)}))
                rolUsr = UCase(Trim(If(rolUsr, "")))
                If rolUsr = "ADMINISTRADOR" OrElse rolUsr = "SUPERADMIN" Then
                    superUsuario = True : motivo = String.Format("rol '{0}' en tbl_usuarios", rolUsr)
                End If
            End If
            If Not superUsuario Then
                Dim spro = DatabaseHelper.ExecuteScalar(
                    "SELECT 1 FROM tbl_usuarios_perfil up " &
                    " INNER JOIN tbl_perfiles_acceso p ON p.id_perfil = up.id_perfil " &
                    " WHERE up.id_usuario = @u AND p.nombre = 'SUPERADMIN' AND p.activo = 1 LIMIT 1",
                    New MySqlParameter() {MySqlParameterHelper.CreateParameter("@u", usuario)})
                If spro IsNot Nothing AndAlso Not Convert.IsDBNull(spro) Then superUsuario = True : motivo = "perfil SUPERADMIN"
            End If

            ' Determina tipo de acceso: si el usuario tiene config definida.
            Dim confRaw = DatabaseHelper.ExecuteScalar(
                "SELECT (SELECT COUNT(*) FROM tbl_usuarios_perfil up" &
                "           INNER JOIN tbl_perfiles_acceso pa ON pa.id_perfil = up.id_perfil" &
                "                  AND IFNULL(pa.activo,1) = 1" &
                "          WHERE up.id_usuario = @u)" &
                "      + (SELECT COUNT(*) FROM tbl_permisos_modulo WHERE id_usuario = @u)",
                New MySqlParameter() {MySqlParameterHelper.CreateParameter("@u", usuario)})
            ' This uses the same count as the cache: active profiles plus direct module rows.
            Dim tieneConfig = confRaw IsNot Nothing AndAlso Not Convert.IsDBNull(confRaw) AndAlso CInt(Val(Convert.ToString(confRaw))) > 0

            ' Nombres de los perfiles activos del usuario (para el resumen).
            Dim perfiles = Convert.ToString(DatabaseHelper.ExecuteScalar(
                "SELECT GROUP_CONCAT(pa.nombre ORDER BY pa.nombre SEPARATOR ', ')" &
                "   FROM tbl_usuarios_perfil up" &
                "   INNER JOIN tbl_perfiles_acceso pa ON pa.id_perfil = up.id_perfil" &
                "          AND IFNULL(pa.activo,1) = 1" &
                "  WHERE up.id_usuario = @u",
                New MySqlParameter() {MySqlParameterHelper.CreateParameter("@u", usuario)}))

            ' Construye permisos (directos + perfiles)
            Dim perms As New Dictionary(Of String, Integer())(StringComparer.OrdinalIgnoreCase)

            ' This repeats the cache aggregation, so a deny still beats any grant in the preview.
            Dim dt2 = DatabaseHelper.ExecuteQuery("SELECT modulo, IF(MIN(v)<0,0,MAX(v)) v, IF(MIN(i)<0,0,MAX(i)) i," &
                "        IF(MIN(e)<0,0,MAX(e)) e, IF(MIN(d)<0,0,MAX(d)) d" &
                " FROM (" &
                "   SELECT CONVERT(modulo USING utf8mb4) COLLATE utf8mb4_unicode_ci AS modulo," &
                "          IFNULL(puede_ver,0) v, IFNULL(puede_insertar,0) i, IFNULL(puede_editar,0) e, IFNULL(puede_eliminar,0) d" &
                "     FROM tbl_permisos_modulo WHERE id_usuario = @u" &
                "   UNION ALL" &
                "   SELECT CONVERT(pm.modulo USING utf8mb4) COLLATE utf8mb4_unicode_ci," &
                "          IFNULL(pm.puede_ver,0), IFNULL(pm.puede_insertar,0), IFNULL(pm.puede_editar,0), IFNULL(pm.puede_eliminar,0)" &
                "     FROM tbl_usuarios_perfil up" &
                "     INNER JOIN tbl_perfiles_acceso pa ON pa.id_perfil = up.id_perfil AND IFNULL(pa.activo,1) = 1" &
                "     INNER JOIN tbl_perfiles_modulo pm ON pm.id_perfil = up.id_perfil" &
                "    WHERE up.id_usuario = @u" &
                " ) t GROUP BY modulo",
                New MySqlParameter() {MySqlParameterHelper.CreateParameter("@u", usuario)})
            If dt2 IsNot Nothing Then
                For Each r As DataRow In dt2.Rows
                    Dim mod_ As String = Convert.ToString(r("modulo"))
                    If mod_ = "" Then Continue For
                    perms(mod_) = {CInt(Val(Convert.ToString(r("v")))), CInt(Val(Convert.ToString(r("i")))),
                                   CInt(Val(Convert.ToString(r("e")))), CInt(Val(Convert.ToString(r("d"))))}
                Next
            End If

            ' Catalogo para emular el ocultamiento critico: claves que no heredan
            ' y claves criticas (ocultas de forma estricta).
            Dim noHereda As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Dim critico As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Try
                Dim dc2 = DatabaseHelper.ExecuteQuery(
                    "SELECT clave, hereda, critico FROM tbl_modulos_catalogo " &
                    " WHERE clave IS NOT NULL AND (hereda = 0 OR critico = 1)",
                    New MySqlParameter() {})
                If dc2 IsNot Nothing Then
                    For Each rc As DataRow In dc2.Rows
                        Dim k As String = Convert.ToString(rc("clave")).Trim()
                        If k = "" Then Continue For
                        If CInt(Val(Convert.ToString(rc("hereda")))) = 0 Then noHereda.Add(k)
                        If CInt(Val(Convert.ToString(rc("critico")))) = 1 Then critico.Add(k)
                    Next
                End If
            Catch
            End Try

            If superUsuario Then
                resumen = String.Format("ACCESO TOTAL - superusuario por {0}.", motivo)
            ElseIf Not tieneConfig Then
                resumen = "ACCESO TOTAL - no tiene ningun perfil asignado. Mantiene acceso completo hasta que se le asigne uno."
            Else
                resumen = "RESTRINGIDO por perfil: " & If(perfiles = "", "(permisos por usuario)", perfiles)
            End If

            ' Determina los accesos finales de cada modulo
            Dim secciones = DatabaseHelper.ExecuteQuery(
                "SELECT DISTINCT IFNULL(clave, codigo) AS clave," &
                "        MIN(IFNULL(categoria,'')) AS categoria, MIN(IFNULL(descripcion,'')) AS descripcion" &
                "   FROM tbl_modulos_catalogo WHERE activo = 1" &
                "  GROUP BY IFNULL(clave, codigo) ORDER BY 2, 1",
                New MySqlParameter() {})
            If secciones IsNot Nothing Then
                For Each r As DataRow In secciones.Rows
                    Dim clave = Convert.ToString(r("clave"))

                    Dim p(3) As Integer
                    Dim origen As String
                    If superUsuario Then
                        p = {1, 1, 1, 1}
                        origen = "superusuario"
                    ElseIf Not tieneConfig AndAlso Not critico.Contains(clave) Then
                        p = {1, 1, 1, 1}
                        origen = "sin perfil asignado: acceso total"
                    Else
                        origen = ""
                        ' Alias resolution here uses only the built-in map.
                        p = ResolverAcceso(perms, AliasIncorporados, noHereda, clave, origen)
                        ' This only relabels the origin of an unconfigured critical module that
                        ' resolved without ver. The rights it computed stay as they are.
                        If Not tieneConfig AndAlso critico.Contains(clave) AndAlso p(0) = 0 _
                           Then origen = "recurso critico: exige concesion explicita"
                    End If

                    ' Each right is shown as "SI" only when its value is exactly 1, otherwise "-".
                    dt.Rows.Add(Convert.ToString(r("categoria")), clave, Convert.ToString(r("descripcion")),
                                If(p(0) = 1, "SI", "-"), If(p(1) = 1, "SI", "-"),
                                If(p(2) = 1, "SI", "-"), If(p(3) = 1, "SI", "-"), origen)
                Next
            End If
        Catch ex As Exception
            ' On failure the table keeps any rows already added, and the summary carries the error
            ' message.
            EventLogHelper.LogError("PermisosHelper.SimularAccesos", ex, usuario)
            resumen = "No se pudo simular: " & ex.Message
        End Try

        Return dt
    End Function

End Module
