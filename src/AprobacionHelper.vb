' Runs a multi-level approval flow for purchase orders stored in MySQL. CrearSolicitudesAprobacion
' reads the rules that match a type and amount, resolves one approver per rule (a direct user, the
' legacy role table, or access-profile permissions) and, in one transaction, inserts PENDIENTE
' rows in tbl_oc_aprobaciones and moves the order to PENDIENTE_APROBACION. AprobarNivel and
' RechazarNivel first run UsuarioPuedeAprobar on a separate connection. They then update the row
' in a transaction and write history, and either advance to the next level, close the order as
' APROBADA, or reject every remaining row. Notices are only tbl_oc_log rows written on their own
' connections, and the combo and name helpers merge local users with the central access list when
' central login is on.
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json
Public Class AprobacionHelper

    ''' <summary>
    ''' Cache for ObtenerIPUsuario: Nothing until the first lookup, then it holds the address or a
    ''' fallback text for the rest of the process, shared by every caller because the member is
    ''' Shared.
    ''' </summary>
    Private Shared _ipEquipo As String = Nothing

    ''' <summary>
    ''' Reads BDTools.cnString on every access instead of caching it, so each new MySqlConnection in
    ''' this class uses whatever string BDTools holds at that moment.
    ''' </summary>
    Private Shared ReadOnly Property _connectionString As String
        Get
            ' Usar directamente la cadena de conexión de BDTools
            Return BDTools.cnString
        End Get
    End Property

    ''' <summary>
    ''' Numeric counterparts of the three approval states; the SQL in this class writes and compares
    ''' the text literals 'PENDIENTE', 'APROBADO' and 'RECHAZADO', not these numbers.
    ''' </summary>
    Public Enum EstadoAprobacion
        PENDIENTE = 0
        APROBADO = 1
        RECHAZADO = 2
    End Enum

    ' ============================================
    ' Carga del combo de selección de APROBADOR.
    ' Trae los usuarios REALES (tbl_usuarios, activos) para que cada nivel se
    ' anude a una persona concreta del sistema y no a un rol libre.
    ' Columnas del origen de datos: display + id.
    ' ============================================
    Public Shared Sub CargarComboUsuarios(cmb As ComboBox, Optional incluirVacio As Boolean = True)
        ' Both columns are String, so ids from tbl_usuarios and from the central access list share
        ' one type in the bound table, whatever their column types in MySQL.
        Dim dt As DataTable = New DataTable()
        dt.Columns.Add("id", GetType(String))
        dt.Columns.Add("display", GetType(String))

        ' The optional first row has an empty id, which stands for a level resolved by role;
        ' CrearSolicitudesAprobacion treats a blank usuario_aprobador that way.
        If incluirVacio Then _
            dt.Rows.Add("", "(sin usuario directo — se resuelve por rol)")

        ' Ids already added, compared case-insensitively, so 'U07' from the central list is
        ' skipped when 'u07' came from tbl_usuarios; local rows load first, so their display text
        ' wins.
        Dim vistos As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        ' ── PARTE 1 ────────────────────────────────────────────────────────────────
        ' Esquema LOCAL (tbl_usuarios): el origen clásico de los aprobadores.
        Try
            ' Only users with Estado = 1 are offered, the same filter UsuarioExisteActivo applies
            ' when the approval rows are created.
            Dim ds As DataSet = BDTools.CargaDS("SELECT id, Nombres FROM tbl_usuarios WHERE Estado = 1 ORDER BY id")
            If Not ds Is Nothing AndAlso ds.Tables.Count > 0 Then
                For Each row As DataRow In ds.Tables(0).Rows
                    Dim id = row("id").ToString()
                    If vistos.Add(id) Then
                        Dim nombre = row("Nombres").ToString().Trim()
                        ' Display is 'id — name', or the bare id when Nombres is blank; e.g. id
                        ' u07 with Nombres '  Jefe ' shows 'u07 — Jefe'.
                        dt.Rows.Add(id, If(nombre.Length > 0, id & " — " & nombre, id))
                    End If
                Next
            End If
        Catch ex As Exception
            ' Errors are logged and swallowed so the central part and the binding still run; the
            ' combo then holds at most the empty row plus central users.
            EventLogHelper.LogError("AprobacionHelper.CargarComboUsuarios(local)", ex, Nothing)
        End Try

        ' ── PARTE 2 ────────────────────────────────────────────────────────────────
        ' Esquema GLOBAL del Login Central (tbl_accesos/tbl_usuarios_globales, en la
        ' BD maestra). Los usuarios que entran por el login central pueden no estar
        ' en la tabla local; se suman aquí, filtrados por la empresa activa, sin duplicar.
        Try
            ' Skipped when central login is off or no company RUC is set, leaving only local users
            ' in the list.
            If Declaraciones.UsarLoginCentral AndAlso Not String.IsNullOrWhiteSpace(Declaraciones.RucdeEmpresa) Then
                ' Connects to the master database through LoginCentral.CadenaSociedades(), not
                ' through _connectionString.
                Using cn As New MySqlConnection(LoginCentral.CadenaSociedades())
                    cn.Open()
                    Using cmd As New MySqlCommand(
                        "SELECT DISTINCT a.id_usuario_local, g.nombre" &
                        " FROM tbl_accesos a" &
                        " JOIN tbl_usuarios_globales g ON g.id = a.id_usuario_global" &
                        " WHERE a.id_empresa = @ruc AND a.estado = 1 AND g.estado = 1" &
                        " ORDER BY a.id_usuario_local", cn)
                        ' @ruc is matched against tbl_accesos.id_empresa; both the access row and
                        ' the global user must have estado = 1, the same filter
                        ' UsuarioActivoEnLoginCentral applies.
                        cmd.Parameters.AddWithValue("@ruc", Declaraciones.RucdeEmpresa)
                        Using r As MySqlDataReader = cmd.ExecuteReader()
                            While r.Read()
                                ' id_usuario_local is what gets stored as the approver, so it, not
                                ' the global id, becomes the combo value.
                                Dim id = r("id_usuario_local").ToString()
                                If vistos.Add(id) Then
                                    Dim nombre = r("nombre").ToString().Trim()
                                    dt.Rows.Add(id, If(nombre.Length > 0, id & " — " & nombre, id))
                                End If
                            End While
                        End Using
                    End Using
                End Using
            End If
        Catch ex As Exception
            EventLogHelper.LogError("AprobacionHelper.CargarComboUsuarios(central)", ex, Nothing)
        End Try

        ' Binding happens after both parts, so a failure in either still leaves a bound combo.
        cmb.DataSource = dt
        cmb.DisplayMember = "display"
        cmb.ValueMember = "id"
        ' -1 leaves nothing selected even when the empty row exists, so the caller has to pick a
        ' row or set SelectedValue.
        cmb.SelectedIndex = -1
    End Sub

    ' ============================================
    ' Diccionario id → nombre LEGIBLE de cada usuario del sistema
    ' (tbl_usuarios.Nombres). Sirve para que el control de aprobaciones muestre el
    ' nombre de la persona en vez de un código/rol técnico. Es tolerante: si una
    ' consulta falla pasa al siguiente origen, nunca revienta.
    ' ============================================
    Public Shared Function NombresUsuarios() As Dictionary(Of String, String)
        ' Case-insensitive keys, so a lookup by approver id ignores case, matching the combo's
        ' de-duplication.
        Dim map As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        ' Esquema LOCAL (tbl_usuarios): nombre por defecto.
        Try
            ' IFNULL(Estado,1) <> 0 counts a NULL Estado as active, a wider filter than the
            ' combo's Estado = 1, so names still resolve for users the combo would not offer.
            Dim ds As DataSet = BDTools.CargaDS("SELECT id, Nombres FROM tbl_usuarios WHERE IFNULL(Estado,1) <> 0")
            If Not ds Is Nothing AndAlso ds.Tables.Count > 0 Then
                For Each r As DataRow In ds.Tables(0).Rows
                    Dim id = r("id").ToString()
                    ' When two ids differ only in case, the first row read keeps the slot.
                    If Not map.ContainsKey(id) Then map(id) = r("Nombres").ToString().Trim()
                Next
            End If
        Catch ex As Exception
            ' Logged and swallowed: the function always returns a dictionary, possibly empty.
            EventLogHelper.LogError("AprobacionHelper.NombresUsuarios(local)", ex, Nothing)
        End Try

        ' Esquema GLOBAL del Login Central (tbl_accesos/tbl_usuarios_globales, BD
        ' maestra): aporta el nombre de quien solo existe allí.
        Try
            If Declaraciones.UsarLoginCentral AndAlso Not String.IsNullOrWhiteSpace(Declaraciones.RucdeEmpresa) Then
                Using cn As New MySqlConnection(LoginCentral.CadenaSociedades())
                    cn.Open()
                    Using cmd As New MySqlCommand(
                        "SELECT DISTINCT a.id_usuario_local, g.nombre" &
                        " FROM tbl_accesos a" &
                        " JOIN tbl_usuarios_globales g ON g.id = a.id_usuario_global" &
                        " WHERE a.id_empresa = @ruc AND g.estado = 1", cn)
                        ' Filters only on g.estado, so access rows of any estado still supply
                        ' names for display.
                        cmd.Parameters.AddWithValue("@ruc", Declaraciones.RucdeEmpresa)
                        Using r As MySqlDataReader = cmd.ExecuteReader()
                            While r.Read()
                                ' Example: local u07 with empty Nombres and central u07 named
                                ' 'Jefe' gives map('u07') = 'Jefe'; if local had 'Caja', it stays
                                ' 'Caja'.
                                Dim id = r("id_usuario_local").ToString()
                                ' El nombre global solo pisa al de la tabla local si
                                ' este no existe o está vacío.
                                If Not map.ContainsKey(id) OrElse String.IsNullOrEmpty(map(id)) Then _
                                    map(id) = r("nombre").ToString().Trim()
                            End While
                        End Using
                    End Using
                End Using
            End If
        Catch ex As Exception
            EventLogHelper.LogError("AprobacionHelper.NombresUsuarios(central)", ex, Nothing)
        End Try
        Return map
    End Function

    ' ============================================
    ' ¿El "usuario aprobador" guardado es realmente un usuario activo del sistema?
    ' El aprobador es una columna de texto libre (sin FK), así que se comprueba en
    ' cada alta para no colgar una OC de un usuario inexistente.
    ' ============================================
    Public Shared Function UsuarioExisteActivo(usuario As String, conn As MySqlConnection,
                                               Optional transaction As MySqlTransaction = Nothing) As Boolean
        ' A blank id returns False without a query.
        If String.IsNullOrWhiteSpace(usuario) Then Return False
        ' Runs on the caller's connection and transaction, so it sees the database as the insert
        ' transaction sees it; only the local tbl_usuarios is checked.
        Using cmd As New MySqlCommand(
            "SELECT COUNT(*) FROM tbl_usuarios WHERE id = @u AND Estado = 1",
            conn, transaction)
            cmd.Parameters.AddWithValue("@u", usuario)
            ' COUNT(*) always yields a number, so any matching active row gives True.
            Return Convert.ToInt32(cmd.ExecuteScalar()) > 0
        End Using
    End Function

    ''' <summary>
    ''' True when the user is an active member of the central access list for the active company,
    ''' with the same filter the approver combo uses.
    ''' </summary>
    Private Shared Function UsuarioActivoEnLoginCentral(usuario As String) As Boolean
        If String.IsNullOrWhiteSpace(usuario) Then Return False
        ' Without central login or a RUC this returns False, which leaves the local check as the
        ' only way for an approver to pass.
        If Not Declaraciones.UsarLoginCentral OrElse String.IsNullOrWhiteSpace(Declaraciones.RucdeEmpresa) Then Return False
        ' Opens its own connection to the master database; this query is not part of the caller's
        ' local transaction.
        Using cn As New MySqlConnection(LoginCentral.CadenaSociedades())
            cn.Open()
            Using cmd As New MySqlCommand(
                "SELECT COUNT(*) FROM tbl_accesos a" &
                " JOIN tbl_usuarios_globales g ON g.id = a.id_usuario_global" &
                " WHERE a.id_empresa = @ruc AND a.id_usuario_local = @u AND a.estado = 1 AND g.estado = 1", cn)
                cmd.Parameters.AddWithValue("@ruc", Declaraciones.RucdeEmpresa)
                cmd.Parameters.AddWithValue("@u", usuario)
                ' True when at least one active access row for this local id exists for the active
                ' company with an active global user.
                Return Convert.ToInt32(cmd.ExecuteScalar()) > 0
            End Using
        End Using
    End Function

    ' ============================================
    ' OBTENER CONFIGURACIÓN DE APROBACIÓN PARA UNA OC
    ' ============================================
    Public Shared Function ObtenerConfiguracionAprobacion(tipoCompra As String, monto As Decimal) As DataTable
        ' Filled with every column of the matching rules; CrearSolicitudesAprobacion reads
        ' nivel_aprobacion, rol_aprobador and usuario_aprobador from it.
        Dim dt As New DataTable()

        Try
            Using conn As New MySqlConnection(_connectionString)
                conn.Open()
                ' ==========================================================
                ' FILTRO RIGUROSO
                ' -----------------------------------
                ' TODA coincidencia (incluso la genérica 'TODOS') tiene que
                ' incluir el monto real dentro del rango [monto_minimo, monto_maximo].
                ' Si ninguna regla cubre el monto, la consulta devuelve vacío y
                ' CrearSolicitudesAprobacion falla con un mensaje claro, obligando
                ' a configurar el flujo.
                ' ==========================================================
                Dim query As String = "
                    SELECT * FROM tbl_oc_config_aprobaciones
                    WHERE (tipo_compra = @tipoCompra OR UPPER(TRIM(tipo_compra)) = 'TODOS')
                    AND @monto BETWEEN monto_minimo AND monto_maximo
                    AND activo = 1
                    ORDER BY nivel_aprobacion"
                Using cmd As New MySqlCommand(query, conn)
                    cmd.Parameters.AddWithValue("@tipoCompra", tipoCompra)
                    cmd.Parameters.AddWithValue("@monto", monto)

                    Using adapter As New MySqlDataAdapter(cmd)
                        adapter.Fill(dt)
                    End Using
                End Using
            End Using

        Catch ex As Exception
            ' The caught exception's message is kept in the text but not attached as
            ' InnerException; CrearSolicitudesAprobacion's outer catch wraps this again.
            Throw New Exception($"Error al obtener configuración de aprobación: {ex.Message}")
        End Try

        ' An empty table means no active rule covers this type and amount.
        Return dt
    End Function

    ' ============================================
    ' CREAR SOLICITUDES DE APROBACIÓN PARA UNA OC
    ' ============================================
    Public Shared Function CrearSolicitudesAprobacion(idOC As Integer, numeroOC As String,
                                                     tipoCompra As String, monto As Decimal,
                                                     usuarioSolicitante As String) As Boolean

        ' Returns True or throws; there is no False result. Rules are loaded first, then one
        ' transaction inserts a PENDIENTE row per rule, sets the order to PENDIENTE_APROBACION,
        ' logs the first-approver notice and commits.
        Try
            ' ==========================================================
            ' Si no hay ninguna regla aplicable se LANZA una excepción
            ' informando que debe configurar el flujo, de modo que el
            ' llamador deja la OC en BORRADOR, NO la marca APROBADA y
            ' NO envía el correo.
            ' ==========================================================
            System.Diagnostics.Debug.WriteLine("=== INICIO CrearSolicitudesAprobacion ===")
            System.Diagnostics.Debug.WriteLine($"ID OC: {idOC}, Numero: {numeroOC}, Tipo: {tipoCompra}, Monto: {monto}, Usuario: {usuarioSolicitante}")

            ' 1. Verificar si la OC requiere aprobación
            Dim dtConfig As DataTable = ObtenerConfiguracionAprobacion(tipoCompra, monto)
            ' The rules are read on ObtenerConfiguracionAprobacion's own connection before any
            ' transaction starts; a failure there reaches the outer catch below and is wrapped.
            System.Diagnostics.Debug.WriteLine($"Configuraciones encontradas: {dtConfig.Rows.Count}")

            ' An empty rule set throws before a connection or transaction is opened, so nothing is
            ' written and the order keeps its current state.
            If dtConfig.Rows.Count = 0 Then
                Throw New InvalidOperationException(
                    $"No hay ninguna regla de aprobación que aplique a esta orden " &
                    $"(tipo {tipoCompra}, monto {monto:N2}).{vbCrLf}{vbCrLf}" &
                    $"La orden queda en BORRADOR. Configure el flujo en " &
                    $"Compras › Configurar aprobaciones antes de enviarla.")
            End If

            ' All inserts and the order update share this connection and transaction, so a failure
            ' at any level leaves no partial set of approval rows.
            Using conn As New MySqlConnection(_connectionString)
                conn.Open()
                System.Diagnostics.Debug.WriteLine("Conexión abierta exitosamente")

                Using transaction As MySqlTransaction = conn.BeginTransaction()
                    System.Diagnostics.Debug.WriteLine("Transacción iniciada")

                    Try
                        Dim totalInsertados As Integer = 0

                        For Each rowConfig As DataRow In dtConfig.Rows
                            Dim nivel As Integer = Convert.ToInt32(rowConfig("nivel_aprobacion"))
                            Dim rolAprobador As String = rowConfig("rol_aprobador").ToString()

                            ' Determinar el usuario aprobador según el rol
                            Dim usuarioAprobador As String = String.Empty

                            ' Primero verificar si hay un usuario específico
                            If rowConfig("usuario_aprobador") Is DBNull.Value Or rowConfig("usuario_aprobador").ToString().Trim().Length = 0 Then
                                ' Buscar usuario por rol
                                usuarioAprobador = ObtenerUsuarioPorRol(rolAprobador, conn, transaction)
                            Else
                                ' A non-blank direct user on the rule wins over the role; the role
                                ' name is then used only in messages.
                                usuarioAprobador = rowConfig("usuario_aprobador").ToString()
                            End If

                            System.Diagnostics.Debug.WriteLine($"Nivel {nivel}: Rol={rolAprobador}, Usuario={usuarioAprobador}")

                            ' Insertar solicitud de aprobación
                            Dim sqlInsert As String = "
                                INSERT INTO tbl_oc_aprobaciones (
                                    id_oc, nivel_aprobacion, usuario_aprobador, 
                                    estado_aprobacion, usuario_registro, fecha_asignacion
                                ) VALUES (
                                    @id_oc, @nivel_aprobacion, @usuario_aprobador, 
                                    'PENDIENTE', @usuario_registro, NOW()
                                )"

                            ' The row is inserted with the literal 'PENDIENTE' and NOW() as
                            ' fecha_asignacion, which ObtenerAprobacionesPendientesUsuario uses
                            ' for ordering and day counts.
                            Using cmd As New MySqlCommand(sqlInsert, conn, transaction)
                                cmd.Parameters.AddWithValue("@id_oc", idOC)
                                cmd.Parameters.AddWithValue("@nivel_aprobacion", nivel)

                                ' NUNCA insertar un aprobador vacío o inexistente: la
                                ' orden quedaría "pendiente de aprobación" sin nadie a
                                ' quien mostrársela (o vinculada a un usuario fantasma).
                                If String.IsNullOrEmpty(usuarioAprobador) Then
                                    ' ObtenerUsuarioPorRol returns an empty string both when no
                                    ' user holds the role and when its query fails, so either case
                                    ' ends here and rolls back every level already inserted.
                                    Throw New InvalidOperationException(
                                        $"El nivel {nivel} exige un aprobador con rol '{rolAprobador}' " &
                                        $"y no hay ningún usuario asignado a ese rol.{vbCrLf}{vbCrLf}" &
                                        $"Asigne el rol, o indique el usuario aprobador directamente en " &
                                        $"Compras › Configurar aprobaciones.")
                                End If

                                ' Checked inside the transaction on the same connection against
                                ' tbl_usuarios with Estado = 1, and then against the central access
                                ' list that the combo also offers.
                                If Not UsuarioExisteActivo(usuarioAprobador, conn, transaction) AndAlso
                                   Not UsuarioActivoEnLoginCentral(usuarioAprobador) Then
                                    ' Reached only when both checks fail; a user known only to the
                                    ' central access list passes through the second check, which
                                    ' runs on a different connection.
                                    Throw New InvalidOperationException(
                                        $"El nivel {nivel} quedó asignado al usuario '{usuarioAprobador}', " &
                                        $"que no existe o está inactivo.{vbCrLf}{vbCrLf}" &
                                        $"Corrija el aprobador en Compras › Configurar aprobaciones " &
                                        $"(el combo ahora solo ofrece usuarios reales).")
                                End If
                                ' Parameters are added only after validation, so the GetFullSql
                                ' text below shows the final values.
                                cmd.Parameters.AddWithValue("@usuario_aprobador", usuarioAprobador)

                                cmd.Parameters.AddWithValue("@usuario_registro", usuarioSolicitante)

                                ' Used for debug output only; the command still executes with its
                                ' real parameters.
                                Dim sqlQuery As String = GetFullSql(cmd)
                                System.Diagnostics.Debug.WriteLine($"SQL: {sqlQuery}")

                                ' Each insert adds one row; totalInsertados is only written to
                                ' debug output, not compared with the rule count.
                                Dim rows As Integer = cmd.ExecuteNonQuery()
                                totalInsertados += rows
                                System.Diagnostics.Debug.WriteLine($"Filas afectadas: {rows}")
                            End Using
                        Next

                        ' Next the order moves to PENDIENTE_APROBACION on the same transaction;
                        ' ActualizarEstadoOC rethrows, so a failed update rolls back the inserts.
                        System.Diagnostics.Debug.WriteLine($"Total registros insertados: {totalInsertados}")

                        ' Actualizar estado de la OC
                        ActualizarEstadoOC(idOC, "PENDIENTE_APROBACION", usuarioSolicitante, conn, transaction)
                        System.Diagnostics.Debug.WriteLine("Estado OC actualizado a PENDIENTE_APROBACION")

                        ' Enviar notificación al primer aprobador
                        EnviarNotificacionPrimerAprobador(idOC, numeroOC, usuarioSolicitante, conn, transaction)
                        ' EnviarNotificacionPrimerAprobador swallows its own errors, and its
                        ' tbl_oc_log row goes through a separate connection, so that row stays
                        ' even if the commit below fails.
                        System.Diagnostics.Debug.WriteLine("Notificación enviada al primer aprobador")

                        ' After the commit, VerificarInserciones counts the rows on the same
                        ' connection without a transaction, for debug output only.
                        transaction.Commit()
                        System.Diagnostics.Debug.WriteLine("Transacción COMMIT exitosa")

                        ' Verificar inserción
                        VerificarInserciones(conn, idOC)

                        Return True

                    Catch ex As Exception
                        System.Diagnostics.Debug.WriteLine($"ERROR en transacción: {ex.Message}")
                        System.Diagnostics.Debug.WriteLine($"Stack Trace: {ex.StackTrace}")
                        ' Rollback undoes the inserts and the order state change; the new
                        ' exception keeps ex as InnerException, and the outer catch wraps it once
                        ' more.
                        transaction.Rollback()
                        System.Diagnostics.Debug.WriteLine("Transacción ROLLBACK ejecutado")
                        Throw New Exception($"Error en transacción: {ex.Message}", ex)
                    End Try
                End Using
            End Using

        Catch ex As Exception
            System.Diagnostics.Debug.WriteLine($"ERROR general: {ex.Message}")
            ' Callers see 'Error al crear solicitudes de aprobación: ' followed by the inner text;
            ' failures inside the transaction also carry 'Error en transacción: ', while the
            ' no-rule message arrives without it.
            Throw New Exception($"Error al crear solicitudes de aprobación: {ex.Message}", ex)

        Finally
            System.Diagnostics.Debug.WriteLine("=== FIN CrearSolicitudesAprobacion ===")
        End Try
    End Function

    ' ============================================
    ' FUNCIÓN PARA OBTENER SQL COMPLETO (SOLO DEBUG)
    ' ============================================
    Public Shared Function GetFullSql(cmd As MySqlCommand) As String
        ' Builds a readable SQL text by plain string replacement of each parameter name with a
        ' literal; the text is never executed.
        Try
            Dim sql As String = cmd.CommandText
            For Each p As MySqlParameter In cmd.Parameters
                Dim paramName As String = p.ParameterName
                Dim paramValue As String

                If p.Value Is DBNull.Value OrElse p.Value Is Nothing Then
                    paramValue = "NULL"
                Else
                    Dim valor As String = p.Value.ToString()
                    ' Single quotes are doubled before quoting, e.g. the value d'a becomes 'd''a'.
                    valor = valor.Replace("'", "''")

                    ' DbType is whatever AddWithValue inferred: strings, dates and Guids are
                    ' quoted, Boolean becomes 1 or 0, and numbers go in raw, e.g. @id_oc = 42
                    ' gives 42.
                    If p.DbType = DbType.String OrElse p.DbType = DbType.AnsiString OrElse
                       p.DbType = DbType.Date OrElse
                       p.DbType = DbType.DateTime OrElse p.DbType = DbType.Guid Then
                        paramValue = $"'{valor}'"
                    ElseIf p.DbType = DbType.Boolean Then
                        paramValue = If(CType(p.Value, Boolean), "1", "0")
                    Else
                        paramValue = valor
                    End If
                End If

                ' String.Replace acts on every occurrence of the name in the text.
                sql = sql.Replace(paramName, paramValue)
            Next
            Return sql
        Catch ex As Exception
            ' Any failure returns an explanatory text instead of throwing, so this debug step
            ' cannot stop the insert that follows it.
            Return $"Error generando SQL: {ex.Message}"
        End Try
    End Function

    ' ============================================
    ' APROBAR UN NIVEL
    ' ============================================
    Public Shared Function AprobarNivel(idAprobacion As Integer, comentarios As String, usuarioActual As String) As Boolean
        ' Returns True or throws. The permission check runs first; then one transaction reads the
        ' row's context, moves it from PENDIENTE to APROBADO, writes history, and either notifies
        ' the next level or marks the order APROBADA.
        Try
            System.Diagnostics.Debug.WriteLine("=== INICIO AprobarNivel ===")
            System.Diagnostics.Debug.WriteLine($"ID Aprobación: {idAprobacion}, Usuario: {usuarioActual}")

            ' Validar permiso
            If Not UsuarioPuedeAprobar(idAprobacion, usuarioActual) Then
                ' UsuarioPuedeAprobar runs on its own connection before this transaction opens.
                ' The UPDATE below matches the row by id and by its PENDIENTE state.
                Throw New UnauthorizedAccessException("El usuario no tiene permiso para aprobar esta solicitud")
            End If

            Using conn As New MySqlConnection(_connectionString)
                conn.Open()

                Using transaction As MySqlTransaction = conn.BeginTransaction()
                    Try
                        ' Obtener información de la aprobación
                        Dim infoAprobacion As Dictionary(Of String, Object) =
                        ObtenerInfoAprobacion(idAprobacion, conn, transaction)

                        ' Nothing means no row with this id joined to an existing order; the throw
                        ' rolls the transaction back.
                        If infoAprobacion Is Nothing Then
                            Throw New Exception("No se encontró la aprobación especificada")
                        End If

                        ' Actualizar solicitud de aprobación
                        Dim sqlUpdate As String = "
                            UPDATE tbl_oc_aprobaciones 
                            SET estado_aprobacion = 'APROBADO',
                                fecha_aprobacion = NOW(),
                                comentarios = @comentarios,
                                usuario_aprobador = @usuario_actual
                            WHERE id_aprobacion = @id_aprobacion
                            AND estado_aprobacion = 'PENDIENTE'"

                        Dim rowsAffected As Integer
                        Using cmd As New MySqlCommand(sqlUpdate, conn, transaction)
                            cmd.Parameters.AddWithValue("@id_aprobacion", idAprobacion)
                            ' Empty comments are stored as 'Sin comentarios' on the approval row,
                            ' while the history row receives comentarios as passed.
                            cmd.Parameters.AddWithValue("@comentarios", If(String.IsNullOrEmpty(comentarios), "Sin comentarios", comentarios))
                            ' usuario_aprobador is overwritten with the acting user, so an admin
                            ' who approves a row assigned to 'admin' or 'root' leaves their own id
                            ' on it; history still gets the assigned user read earlier.
                            cmd.Parameters.AddWithValue("@usuario_actual", usuarioActual)

                            ' Zero matched rows means the row is no longer PENDIENTE, and the
                            ' approval stops.
                            rowsAffected = cmd.ExecuteNonQuery()
                            System.Diagnostics.Debug.WriteLine($"Aprobación actualizada: {rowsAffected} filas")
                            If rowsAffected = 0 Then
                                Throw New InvalidOperationException("La solicitud ya no está pendiente de aprobación")
                            End If
                        End Using

                        ' Registrar en historial
                        RegistrarHistorialAprobacion(
                            idAprobacion,
                            CInt(infoAprobacion("id_oc")),
                            CInt(infoAprobacion("nivel_aprobacion")),
                            CStr(infoAprobacion("usuario_aprobador")),
                            "PENDIENTE",
                            "APROBADO",
                            comentarios,
                            usuarioActual,
                            conn, transaction,
                            Newtonsoft.Json.JsonConvert.SerializeObject(New Dictionary(Of String, Object) From {
                                {"tipo", "APROBACION"},
                                {"usuario", usuarioActual},
                                {"fecha", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")}
                            }))

                        ' Verificar si hay más niveles
                        Dim siguienteNivel As Integer = ObtenerSiguienteNivelPendiente(CInt(infoAprobacion("id_oc")), CInt(infoAprobacion("nivel_aprobacion")), conn, transaction)
                        ' siguienteNivel is the lowest level with no APROBADO row, read inside
                        ' this transaction so the row just approved already counts: with levels 1
                        ' and 2, approving level 1 gives 2 and approving level 2 gives 0.
                        System.Diagnostics.Debug.WriteLine($"Siguiente nivel pendiente: {siguienteNivel}")
                        ' A positive level only logs a notice for that level's pending approver;
                        ' the order's estado is not changed on this path.
                        If siguienteNivel > 0 Then
                            ' Hay más niveles, notificar siguiente aprobador
                            EnviarNotificacionSiguienteAprobador(CInt(infoAprobacion("id_oc")),
                                       CStr(infoAprobacion("numero_oc")),
                                       siguienteNivel,
                                       usuarioActual,
                                       conn, transaction)
                        Else
                            ' No hay más niveles: marcar APROBADA.
                            ActualizarEstadoOC(CInt(infoAprobacion("id_oc")), "APROBADA", usuarioActual, conn, transaction)
                            ' The completion notice targets the order's usuario_creacion as read
                            ' by ObtenerInfoAprobacion, with the acting user recorded as its
                            ' origin.
                            EnviarNotificacionAprobacionCompletada(CInt(infoAprobacion("id_oc")),
                                                                   CStr(infoAprobacion("numero_oc")),
                                                                   CStr(infoAprobacion("usuario_creacion")),
                                                                   usuarioActual,
                                                                   conn, transaction)
                        End If

                        ' The commit covers the row update, the history insert and the order
                        ' state; the notice rows were already written on their own connections.
                        transaction.Commit()
                        System.Diagnostics.Debug.WriteLine("Transacción COMMIT exitosa")
                        Return True

                    Catch ex As Exception
                        System.Diagnostics.Debug.WriteLine($"ERROR en transacción: {ex.Message}")
                        transaction.Rollback()
                        System.Diagnostics.Debug.WriteLine("Transacción ROLLBACK ejecutado")
                        ' Throw keeps the stack; the outer catch prefixes 'Error al aprobar nivel:
                        ' ', so an UnauthorizedAccessException also reaches callers wrapped in a
                        ' plain Exception.
                        Throw
                    End Try
                End Using
            End Using

        Catch ex As Exception
            System.Diagnostics.Debug.WriteLine($"ERROR general en AprobarNivel: {ex.Message}")
            Throw New Exception($"Error al aprobar nivel: {ex.Message}", ex)
        Finally
            System.Diagnostics.Debug.WriteLine("=== FIN AprobarNivel ===")
        End Try
    End Function

    ' ============================================
    ' RECHAZAR UN NIVEL
    ' ============================================
    Public Shared Function RechazarNivel(idAprobacion As Integer, motivo As String, usuarioActual As String) As Boolean
        ' Same permission check and PENDIENTE guard as AprobarNivel, but a rejection ends the
        ' whole order: after this row, every other PENDIENTE row of the order is rejected and the
        ' order becomes RECHAZADA.
        Try
            System.Diagnostics.Debug.WriteLine("=== INICIO RechazarNivel ===")
            System.Diagnostics.Debug.WriteLine($"ID Aprobación: {idAprobacion}, Usuario: {usuarioActual}, Motivo: {motivo}")

            ' Validar permiso
            If Not UsuarioPuedeAprobar(idAprobacion, usuarioActual) Then
                Throw New UnauthorizedAccessException("El usuario no tiene permiso para rechazar esta solicitud")
            End If

            Using conn As New MySqlConnection(_connectionString)
                conn.Open()

                Using transaction As MySqlTransaction = conn.BeginTransaction()
                    Try
                        ' Obtener información de la aprobación
                        Dim infoAprobacion As Dictionary(Of String, Object) =
                        ObtenerInfoAprobacion(idAprobacion, conn, transaction)

                        If infoAprobacion Is Nothing Then
                            Throw New Exception("No se encontró la aprobación especificada")
                        End If

                        ' Actualizar solicitud de aprobación
                        Dim sqlUpdate As String = "
                            UPDATE tbl_oc_aprobaciones 
                            SET estado_aprobacion = 'RECHAZADO',
                                fecha_aprobacion = NOW(),
                                comentarios = @motivo,
                                usuario_aprobador = @usuario_actual
                            WHERE id_aprobacion = @id_aprobacion
                            AND estado_aprobacion = 'PENDIENTE'"

                        Using cmd As New MySqlCommand(sqlUpdate, conn, transaction)
                            cmd.Parameters.AddWithValue("@id_aprobacion", idAprobacion)
                            ' An empty motivo becomes 'Sin motivo especificado' on this row only;
                            ' the cascade and the history use motivo as passed.
                            cmd.Parameters.AddWithValue("@motivo", If(String.IsNullOrEmpty(motivo), "Sin motivo especificado", motivo))
                            cmd.Parameters.AddWithValue("@usuario_actual", usuarioActual)

                            Dim rowsAffected As Integer = cmd.ExecuteNonQuery()
                            System.Diagnostics.Debug.WriteLine($"Aprobación rechazada: {rowsAffected} filas")
                            If rowsAffected = 0 Then
                                Throw New InvalidOperationException("La solicitud ya no está pendiente de aprobación")
                            End If
                        End Using

                        ' Marcar todas las aprobaciones pendientes de esta OC como rechazadas
                        Dim sqlUpdateOtras As String = "
                            UPDATE tbl_oc_aprobaciones 
                            SET estado_aprobacion = 'RECHAZADO',
                                fecha_aprobacion = NOW(),
                                comentarios = CONCAT('Rechazada por nivel anterior: ', @motivo)
                            WHERE id_oc = @id_oc 
                            AND estado_aprobacion = 'PENDIENTE'"

                        ' Runs after the first update, so the acted row is already RECHAZADO and
                        ' is left alone; the other rows keep their assigned usuario_aprobador and
                        ' get 'Rechazada por nivel anterior: ' plus the reason. Rejecting level 1
                        ' of a three-level order marks levels 2 and 3 this way.
                        Using cmd As New MySqlCommand(sqlUpdateOtras, conn, transaction)
                            cmd.Parameters.AddWithValue("@id_oc", infoAprobacion("id_oc"))
                            cmd.Parameters.AddWithValue("@motivo", motivo)

                            ' Zero rows here is normal when the order has no other pending rows.
                            Dim rowsAffected As Integer = cmd.ExecuteNonQuery()
                            System.Diagnostics.Debug.WriteLine($"Aprobación rechazada: {rowsAffected} filas")
                        End Using

                        ' Registrar en historial
                        RegistrarHistorialAprobacion(
                            idAprobacion,
                            CInt(infoAprobacion("id_oc")),
                            CInt(infoAprobacion("nivel_aprobacion")),
                            CStr(infoAprobacion("usuario_aprobador")),
                            "PENDIENTE",
                            "RECHAZADO",
                            motivo,
                            usuarioActual,
                            conn, transaction,
                            Newtonsoft.Json.JsonConvert.SerializeObject(New Dictionary(Of String, Object) From {
                                {"tipo", "RECHAZO"},
                                {"usuario", usuarioActual},
                                {"fecha", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")}
                            }))


                        ' Marcar orden como rechazada
                        ActualizarEstadoOC(CInt(infoAprobacion("id_oc")), "RECHAZADA", usuarioActual, conn, transaction)

                        ' Notificar al solicitante
                        EnviarNotificacionRechazo(CInt(infoAprobacion("id_oc")),
                                                 CStr(infoAprobacion("numero_oc")),
                                                 CStr(infoAprobacion("usuario_creacion")),
                                                 motivo,
                                                 usuarioActual,
                                                 conn, transaction)

                        ' The commit covers both updates, the history insert and the RECHAZADA
                        ' state together.
                        transaction.Commit()
                        System.Diagnostics.Debug.WriteLine("Transacción COMMIT exitosa")
                        Return True

                    Catch ex As Exception
                        System.Diagnostics.Debug.WriteLine($"ERROR en transacción: {ex.Message}")
                        transaction.Rollback()
                        System.Diagnostics.Debug.WriteLine("Transacción ROLLBACK ejecutado")
                        Throw
                    End Try
                End Using
            End Using

        Catch ex As Exception
            ' Unlike AprobarNivel, failures here are also written to the event log before being
            ' wrapped.
            EventLogHelper.LogError("Error general en RechazarNivel", ex, Nothing)
            System.Diagnostics.Debug.WriteLine($"ERROR general en RechazarNivel: {ex.Message}")
            Throw New Exception($"Error al rechazar nivel: {ex.Message}", ex)
        Finally
            System.Diagnostics.Debug.WriteLine("=== FIN RechazarNivel ===")
        End Try
    End Function

    ' ============================================
    ' OBTENER APROBACIONES PENDIENTES PARA UN USUARIO
    ' ============================================
    Public Shared Function ObtenerAprobacionesPendientesUsuario(usuario As String) As DataTable
        ' One row per PENDIENTE approval assigned to the user, joined to its order, with the
        ' oldest assignment first.
        Dim dt As New DataTable()

        Try
            Using conn As New MySqlConnection(_connectionString)
                conn.Open()
                ' @esAdmin: por CÓDIGO (AcesoGerente), no solo por el nombre literal
                ' de usuario. Así un admin cuya cuenta tenga otro nombre sigue viendo
                ' las órdenes asignadas a 'admin'/'root'.
                Dim query As String = "
                    SELECT 
                        a.id_aprobacion,
                        a.id_oc,
                        oc.numero_oc,
                        oc.total,
                        oc.tipo_compra,
                        oc.observaciones,
                        oc.usuario_creacion as solicitante,
                        a.nivel_aprobacion,
                        a.fecha_asignacion,
                        DATEDIFF(NOW(), a.fecha_asignacion) as dias_pendiente,
                        (SELECT COUNT(*) FROM tbl_oc_aprobaciones WHERE id_oc = a.id_oc) as total_niveles,
                        (SELECT COUNT(*) FROM tbl_oc_aprobaciones WHERE id_oc = a.id_oc AND estado_aprobacion = 'APROBADO') as niveles_aprobados
                    FROM tbl_oc_aprobaciones a
                    INNER JOIN tbl_oc_ordenes_compra oc ON a.id_oc = oc.id_oc
                    WHERE a.estado_aprobacion = 'PENDIENTE'
                    AND (a.usuario_aprobador = @usuario
                         OR (@esAdmin = 1 AND a.usuario_aprobador IN ('admin', 'root')))
                    ORDER BY a.fecha_asignacion ASC"

                ' total_niveles and niveles_aprobados count approval rows, not distinct levels, so
                ' two rows at one level count twice; dias_pendiente is whole days since
                ' fecha_asignacion.
                Using cmd As New MySqlCommand(query, conn)
                    cmd.Parameters.AddWithValue("@usuario", usuario)
                    ' @esAdmin is 1 when Edocument.AcesoGerente() returns True; such users also
                    ' see rows assigned to 'admin' or 'root', the same assignee rule
                    ' UsuarioPuedeAprobar applies.
                    cmd.Parameters.AddWithValue("@esAdmin", If(Edocument.AcesoGerente(), 1, 0))

                    Using adapter As New MySqlDataAdapter(cmd)
                        adapter.Fill(dt)
                    End Using
                End Using
            End Using

        Catch ex As Exception
            EventLogHelper.LogError("Error al obtener aprobaciones pendientes", ex, usuario)
            ' Logs with the user as context and rethrows with the message only, without
            ' InnerException.
            Throw New Exception($"Error al obtener aprobaciones pendientes: {ex.Message}")
        End Try

        Return dt
    End Function

    ' ============================================
    ' OBTENER HISTORIAL DE APROBACIONES DE UNA OC
    ' ============================================
    Public Shared Function ObtenerHistorialAprobacionesOC(idOC As Integer) As DataTable
        ' The LEFT JOIN keeps approvals with no history (history columns NULL) and repeats an
        ' approval once per history row, newest action first within each level.
        Dim dt As New DataTable()

        Try
            Using conn As New MySqlConnection(_connectionString)
                conn.Open()
                Dim query As String = "
                    SELECT 
                        a.id_aprobacion,
                        a.nivel_aprobacion,
                        a.usuario_aprobador,
                        a.estado_aprobacion,
                        a.comentarios,
                        a.fecha_asignacion,
                        a.fecha_aprobacion,
                        DATEDIFF(COALESCE(a.fecha_aprobacion, NOW()), a.fecha_asignacion) as dias_proceso,
                        h.usuario_accion,
                        h.fecha_accion,
                        h.detalles_adicionales
                    FROM tbl_oc_aprobaciones a
                    LEFT JOIN tbl_oc_aprobaciones_historial h ON a.id_aprobacion = h.id_aprobacion
                    WHERE a.id_oc = @idOC
                    ORDER BY a.nivel_aprobacion, h.fecha_accion DESC"

                ' dias_proceso runs from assignment to fecha_aprobacion, or to now while
                ' undecided; rows closed by the rejection cascade also have fecha_aprobacion set.
                Using cmd As New MySqlCommand(query, conn)
                    cmd.Parameters.AddWithValue("@idOC", idOC)

                    Using adapter As New MySqlDataAdapter(cmd)
                        adapter.Fill(dt)
                    End Using
                End Using
            End Using

        Catch ex As Exception
            EventLogHelper.LogError("Error al obtener historial de aprobaciones", ex, $"id_oc={idOC}")
            Throw New Exception($"Error al obtener historial de aprobaciones: {ex.Message}")
        End Try

        Return dt
    End Function

    ' ============================================
    ' FUNCIONES AUXILIARES
    ' ============================================

    Public Shared Function UsuarioPuedeAprobar(idAprobacion As Integer, usuario As String) As Boolean
        ' True only when all SQL conditions hold: pending, assigned to the user (or to
        ' 'admin'/'root' for an admin), level not yet approved, and every lower level approved.
        ' Any exception returns False, which the callers report as no permission.
        Try
            Using conn As New MySqlConnection(_connectionString)
                conn.Open()
                ' Se exige además que TODOS los niveles anteriores estén ya
                ' APROBADOS (no solo que no haya pendientes): si un nivel previo
                ' fue RECHAZADO, ningún nivel posterior puede aprobarse.
                Dim query As String = "
                    SELECT COUNT(*)
                    FROM tbl_oc_aprobaciones a
                    WHERE a.id_aprobacion = @idAprobacion
                    AND a.estado_aprobacion = 'PENDIENTE'
                    AND (a.usuario_aprobador = @usuario
                         OR (@esAdmin = 1 AND a.usuario_aprobador IN ('admin', 'root')))
                    AND NOT EXISTS (
                        SELECT 1 FROM tbl_oc_aprobaciones ap
                        WHERE ap.id_oc = a.id_oc AND ap.nivel_aprobacion = a.nivel_aprobacion
                          AND ap.estado_aprobacion = 'APROBADO')
                    AND NOT EXISTS (
                        SELECT 1 FROM tbl_oc_aprobaciones lo
                        WHERE lo.id_oc = a.id_oc AND lo.nivel_aprobacion < a.nivel_aprobacion
                        GROUP BY lo.nivel_aprobacion
                        HAVING MAX(lo.estado_aprobacion = 'APROBADO') = 0)"

                ' Example: levels 1 and 2 with one row each; while level 1 is PENDIENTE its group
                ' has MAX(...) = 0, so the level 2 row is refused; once level 1 is APROBADO, level
                ' 2 passes. A RECHAZADO level 1 also gives MAX = 0 and keeps level 2 blocked.
                Using cmd As New MySqlCommand(query, conn)
                    cmd.Parameters.AddWithValue("@idAprobacion", idAprobacion)
                    cmd.Parameters.AddWithValue("@usuario", usuario)
                    ' Runs on its own connection, outside any transaction of the caller.
                    cmd.Parameters.AddWithValue("@esAdmin", If(Edocument.AcesoGerente(), 1, 0))

                    Dim result As Integer = Convert.ToInt32(cmd.ExecuteScalar())
                    Return result > 0
                End Using
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("Error en UsuarioPuedeAprobar", ex, $"id_aprobacion={idAprobacion}")
            System.Diagnostics.Debug.WriteLine($"Error en UsuarioPuedeAprobar: {ex.Message}")
            Return False
        End Try
    End Function

    Private Shared Function ObtenerUsuarioPorRol(rol As String,
 Optional conn As MySqlConnection = Nothing,
 Optional transaction As MySqlTransaction = Nothing) As String
        ' Resolves a role to one user id: first tbl_usuarios_roles, then BuscarAprobadorEnAccesos;
        ' returns an empty string when neither finds one or on error.
        Try
            Dim closeConnection As Boolean = False
            Dim connection As MySqlConnection = conn

            ' With a caller's connection it joins that transaction and leaves the connection open;
            ' it closes only a connection it opened itself.
            If connection Is Nothing Then
                connection = New MySqlConnection(_connectionString)
                connection.Open()
                closeConnection = True
            End If

            ' 1) Modelo legado: tbl_usuarios_roles (roles individuales por
            '    usuario). Se conserva por compatibilidad retroactiva.
            Dim query As String = "
                SELECT id_usuario 
                FROM tbl_usuarios_roles 
                WHERE rol = @rol 
                AND activo = 1
                LIMIT 1"

            Dim usuario As String = String.Empty

            Using cmd As New MySqlCommand(query, connection, transaction)
                cmd.Parameters.AddWithValue("@rol", rol)
                ' LIMIT 1 returns a single id even when several users hold the role.
                Dim result As Object = cmd.ExecuteScalar()
                If Not result Is Nothing AndAlso Not result Is DBNull.Value Then
                    usuario = result.ToString()
                End If
            End Using

            ' 2) Fallback al Sistema de Accesos: los roles configurados en el
            '    flujo (ADMIN, COMPRAS, APROBADOR_OC, ...) son PERFILES con
            '    módulos, no marcas en tbl_usuarios_roles. Se resuelve el usuario
            '    REAL a quien el perfil o los permisos dan acceso al módulo del rol.
            If usuario.Length = 0 Then
                ' Reached only when the legacy table gave nothing, on the same connection and
                ' transaction.
                usuario = BuscarAprobadorEnAccesos(rol, connection, transaction)
            End If

            If closeConnection Then
                connection.Close()
                connection.Dispose()
            End If

            Return usuario

        Catch ex As Exception
            ' Errors are logged and turned into an empty string, which CrearSolicitudesAprobacion
            ' reports as no user assigned to the role.
            EventLogHelper.LogError("Error obteniendo usuario por rol", ex, rol)
            System.Diagnostics.Debug.WriteLine($"Error obteniendo usuario por rol {rol}: {ex.Message}")
            Return String.Empty
        End Try
    End Function

    ' ============================================
    ' RESOLVER APROBADOR POR MÓDULO DE ACCESOS
    ' ============================================
    ' Los roles configurables de aprobación nacen del Sistema de Accesos:
    ' cada rol equivale a un perfil o a un módulo del modelo perfil + overrides
    ' (tbl_perfiles_acceso + tbl_perfiles_modulo + tbl_permisos_modulo).
    ' APROBADOR_OC exige permiso "Ver" (puede_ver) sobre OC_APROBAR; COMPRAS,
    ' ABASTECIMIENTO y JEFE_COMPRAS exigen "Editar" (puede_editar) sobre sus
    ' módulos. Tiene prioridad el usuario cuyo perfil coincide con el rol.
    Private Shared Function BuscarAprobadorEnAccesos(rol As String, conn As MySqlConnection,
 transaction As MySqlTransaction) As String
        Try
            ' Trimmed and upper-cased so it matches UPPER(TRIM(p.nombre)) and the role literals in
            ' the SQL; ' compras' becomes 'COMPRAS'.
            Dim rolU As String = rol.Trim().ToUpperInvariant()

            ' Módulos que sustentan cada sub-rol (sufijos y códigos legacy).
            Dim query As String = "
                SELECT id_usuario FROM (
                    SELECT up.id_usuario AS id_usuario, 1 AS prioridad
                      FROM tbl_usuarios_perfil up
                     INNER JOIN tbl_perfiles_acceso p
                        ON p.id_perfil = up.id_perfil AND p.activo = 1
                     WHERE UPPER(TRIM(p.nombre)) = @rol
                        OR (@rol = 'ADMIN'    AND UPPER(TRIM(p.nombre)) IN ('ADMINISTRADOR','SUPERADMIN'))
                        OR (@rol = 'GERENCIA' AND UPPER(TRIM(p.nombre)) = 'GERENTE')
                    UNION ALL
                    SELECT t.id_usuario, 2
                      FROM (
                        SELECT u.id_usuario, u.modulo,
                               IF(MIN(u.v)<0, 0, MAX(u.v)) AS v,
                               IF(MIN(u.e)<0, 0, MAX(u.e)) AS e
                          FROM (
                            -- -1 es una quita expresa: anula lo que conceda el perfil.
                            SELECT id_usuario, UPPER(TRIM(modulo)) AS modulo,
                                   IF(MIN(IFNULL(puede_ver,0))<0,  -1, MAX(IFNULL(puede_ver,0)))    AS v,
                                   IF(MIN(IFNULL(puede_editar,0))<0,-1, MAX(IFNULL(puede_editar,0))) AS e
                              FROM tbl_permisos_modulo
                             GROUP BY id_usuario, UPPER(TRIM(modulo))
                            UNION ALL
                            SELECT up.id_usuario, UPPER(TRIM(pm.modulo)),
                                   GREATEST(MAX(IFNULL(pm.puede_ver,0)),0), GREATEST(MAX(IFNULL(pm.puede_editar,0)),0)
                              FROM tbl_usuarios_perfil up
                             INNER JOIN tbl_perfiles_modulo pm ON pm.id_perfil = up.id_perfil
                             GROUP BY up.id_usuario, UPPER(TRIM(pm.modulo))
                               ) u
                         GROUP BY u.id_usuario, u.modulo
                           ) t
                     WHERE (@rol = 'COMPRAS'        AND t.e = 1 AND t.modulo IN ('OC','MNUOCOMPRA','OC_PROV','MNUPROVEEDORESOC'))
                        OR (@rol = 'ABASTECIMIENTO' AND t.e = 1 AND t.modulo IN ('RECEP','EXPLORADORDERECEPCIONES','MNUINGRESOOC'))
                        OR (@rol = 'APROBADOR_OC'   AND t.v = 1 AND t.modulo IN ('OC_APROBAR','MNUAPROBACIONESOC'))
                        OR (@rol = 'JEFE_COMPRAS'   AND t.e = 1 AND t.modulo IN ('OC_ROLES','OC_CONFIG','MNUCONFIGAPROBACIONESOC'))
                ) x
                 GROUP BY id_usuario
                 ORDER BY MIN(prioridad), id_usuario
                 LIMIT 1"

            ' Priority 1 is a user whose active profile name equals the role (ADMIN also matches
            ' ADMINISTRADOR or SUPERADMIN, GERENCIA matches GERENTE); priority 2 is a user whose
            ' effective module permission meets the role's rule. A user found both ways keeps
            ' priority 1, and ties go to the lowest id_usuario.
            Using cmd As New MySqlCommand(query, conn, transaction)
                ' Effective permission per user and module: overrides give -1 if any row is
                ' negative, else their maximum; profile grants are clamped to at least 0; the
                ' outer step gives 0 if any source is negative, else the maximum. Profile
                ' puede_editar 1 on OC plus an override of -1 gives e = 0, so that user is not
                ' picked for COMPRAS.
                cmd.Parameters.AddWithValue("@rol", rolU)
                Dim result As Object = cmd.ExecuteScalar()
                ' Roles outside the named ones can match only by profile name; no match returns an
                ' empty string.
                If result Is Nothing OrElse result Is DBNull.Value Then Return String.Empty
                Dim idUsuario As String = result.ToString()
                System.Diagnostics.Debug.WriteLine($"Aprobador para el rol {rolU} resuelto desde Accesos: {idUsuario}")
                Return idUsuario
            End Using
        Catch ex As Exception
            ' Errors are logged and return an empty string, the same result as no match.
            EventLogHelper.LogError("AprobacionHelper.BuscarAprobadorEnAccesos", ex, rol)
            Return String.Empty
        End Try
    End Function

    Private Shared Sub ActualizarEstadoOC(idOC As Integer, estado As String, usuarioModificacion As String,
                                     Optional conn As MySqlConnection = Nothing,
                                     Optional transaction As MySqlTransaction = Nothing)
        ' Sets estado, usuario_modificacion and fecha_modificacion; zero matched rows (an unknown
        ' id_oc) only produces a debug warning, not an error.
        Try
            Dim query As String = "
                UPDATE tbl_oc_ordenes_compra 
                SET estado = @estado,
                    usuario_modificacion = @usuario,
                    fecha_modificacion = NOW()
                WHERE id_oc = @id_oc"

            Dim createdConnection As Boolean = False
            ' With no connection passed it opens its own, outside any transaction, and closes it
            ' afterwards.
            If conn Is Nothing Then
                conn = New MySqlConnection(_connectionString)
                conn.Open()
                createdConnection = True
            End If

            Using cmd As New MySqlCommand(query, conn, transaction)
                cmd.Parameters.AddWithValue("@id_oc", idOC)
                cmd.Parameters.AddWithValue("@estado", estado)
                cmd.Parameters.AddWithValue("@usuario", usuarioModificacion)
                Dim rowsAffected As Integer = cmd.ExecuteNonQuery()
                System.Diagnostics.Debug.WriteLine($"ActualizarEstadoOC: {rowsAffected} filas afectadas")

                If rowsAffected = 0 Then
                    ' Advertencia si no se actualizó nada
                    System.Diagnostics.Debug.WriteLine($"ADVERTENCIA: No se actualizó la OC {idOC}")
                End If
            End Using

            If createdConnection AndAlso Not conn Is Nothing Then
                conn.Close()
                conn.Dispose()
            End If

        Catch ex As Exception
            EventLogHelper.LogError("Error en ActualizarEstadoOC", ex, $"id_oc={idOC}")
            System.Diagnostics.Debug.WriteLine($"Error en ActualizarEstadoOC: {ex.Message}")
            ' Rethrows, so inside CrearSolicitudesAprobacion, AprobarNivel or RechazarNivel a
            ' failed update rolls back the whole step.
            Throw
        End Try
    End Sub

    ' Sobrecarga sin usuarioModificacion (para mantener compatibilidad)
    Private Shared Sub ActualizarEstadoOC(idOC As Integer, estado As String,
                                     Optional conn As MySqlConnection = Nothing,
                                     Optional transaction As MySqlTransaction = Nothing)
        ' Passes 'SISTEMA' as the modifying user to the main overload.
        ActualizarEstadoOC(idOC, estado, "SISTEMA", conn, transaction)
    End Sub

    Private Shared Sub RegistrarAprobacionAutomatica(idOC As Integer, numeroOC As String, usuario As String)
        Try
            Dim detalles As New Dictionary(Of String, Object) From {
                    {"razon", "No requiere aprobaciones por configuración"},
                    {"usuario", usuario},
                    {"fecha", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")}
                }
            AuditoriaHelper.RegistrarEvento(idOC, numeroOC, AuditoriaHelper.TipoEvento.APROBACION, "estado", "PENDIENTE_APROBACION", "APROBADA",
                                           "Aprobación automática por configuración", detalles)
        Catch ex As Exception
            EventLogHelper.LogError("Error en RegistrarAprobacionAutomatica", ex, $"id_oc={idOC}")
            System.Diagnostics.Debug.WriteLine($"Error en RegistrarAprobacionAutomatica: {ex.Message}")
            ' No lanzamos excepción para que no falle el proceso principal
        End Try
    End Sub

    Private Shared Function ObtenerInfoAprobacion(idAprobacion As Integer, conn As MySqlConnection, transaction As MySqlTransaction) As Dictionary(Of String, Object)
        Try
            ' The INNER JOIN returns nothing for an approval whose order row is missing, the same
            ' as for an unknown id.
            Dim query As String = "
                SELECT 
                    a.id_aprobacion,
                    a.id_oc,
                    a.nivel_aprobacion,
                    a.usuario_aprobador,
                    oc.numero_oc,
                    oc.usuario_creacion,
                    oc.total,
                    oc.tipo_compra
                FROM tbl_oc_aprobaciones a
                INNER JOIN tbl_oc_ordenes_compra oc ON a.id_oc = oc.id_oc
                WHERE a.id_aprobacion = @id_aprobacion"

            Using cmd As New MySqlCommand(query, conn, transaction)
                cmd.Parameters.AddWithValue("@id_aprobacion", idAprobacion)

                Using reader As MySqlDataReader = cmd.ExecuteReader()
                    If reader.Read() Then
                        ' Only usuario_aprobador is normalized (DBNull to empty string); the other
                        ' values are raw reader objects that the callers convert with CInt or
                        ' CStr.
                        Dim info As New Dictionary(Of String, Object) From {
                        {"id_aprobacion", reader("id_aprobacion")},
                        {"id_oc", reader("id_oc")},
                        {"nivel_aprobacion", reader("nivel_aprobacion")},
                        {"usuario_aprobador", If(reader("usuario_aprobador") Is DBNull.Value, String.Empty, reader("usuario_aprobador").ToString())},
                        {"numero_oc", reader("numero_oc")},
                        {"usuario_creacion", reader("usuario_creacion")},
                        {"total", reader("total")},
                        {"tipo_compra", reader("tipo_compra")}
                    }
                        ' The reader is closed before returning because the connection can hold
                        ' only one open reader, and the callers run their UPDATE on it next.
                        reader.Close()
                        Return info
                    End If
                    ' No se encontró registro: cerrar el reader para que la conexión
                    ' pueda usarse en otras consultas.
                    reader.Close()
                    Return Nothing
                End Using
            End Using

        Catch ex As Exception
            EventLogHelper.LogError("Error en ObtenerInfoAprobacion", ex, $"id_aprobacion={idAprobacion}")
            System.Diagnostics.Debug.WriteLine($"Error en ObtenerInfoAprobacion: {ex.Message}")
            ' Rethrows after logging, so the caller's transaction rolls back.
            Throw
        End Try
    End Function

    Private Shared Function ObtenerSiguienteNivelPendiente(idOC As Integer, nivelActual As Integer, conn As MySqlConnection, transaction As MySqlTransaction) As Integer
        Try
            ' MIN over the levels with no APROBADO row: a level with only PENDIENTE or RECHAZADO
            ' rows counts as still open.
            Dim query As String = "
                SELECT MIN(a.nivel_aprobacion)
                FROM tbl_oc_aprobaciones a
                WHERE a.id_oc = @id_oc
                AND NOT EXISTS (
                    SELECT 1 FROM tbl_oc_aprobaciones ap
                    WHERE ap.id_oc = a.id_oc
                      AND ap.nivel_aprobacion = a.nivel_aprobacion
                      AND ap.estado_aprobacion = 'APROBADO')"

            Using cmd As New MySqlCommand(query, conn, transaction)
                cmd.Parameters.AddWithValue("@id_oc", idOC)

                Dim result As Object = cmd.ExecuteScalar()
                ' MIN over no rows yields NULL, read as DBNull and mapped to 0, which AprobarNivel
                ' treats as every level approved; the catch also returns 0.
                Return If(result Is DBNull.Value, 0, Convert.ToInt32(result))
            End Using

        Catch ex As Exception
            EventLogHelper.LogError("Error en ObtenerSiguienteNivelPendiente", ex, $"id_oc={idOC}")
            System.Diagnostics.Debug.WriteLine($"Error en ObtenerSiguienteNivelPendiente: {ex.Message}")
            Return 0
        End Try
    End Function

    Private Shared Sub RegistrarHistorialAprobacion(idAprobacion As Integer, idOC As Integer, nivel As Integer,
                                               usuarioAprobador As String, estadoAnterior As String,
                                               estadoNuevo As String, comentarios As String,
                                               usuarioAccion As String, conn As MySqlConnection,
                                               transaction As MySqlTransaction,
                                               Optional detallesAdicionales As String = Nothing)
        ' Writes one history row on the caller's connection and transaction, so it commits or
        ' rolls back with the approval; its own failures are logged and swallowed.
        Try
            Dim query As String = "
                INSERT INTO tbl_oc_aprobaciones_historial (
                    id_aprobacion, id_oc, nivel_aprobacion, usuario_aprobador,
                    estado_anterior, estado_nuevo, comentarios, usuario_accion, ip_usuario, detalles_adicionales, fecha_accion
                ) VALUES (
                    @id_aprobacion, @id_oc, @nivel, @usuario_aprobador,
                    @estado_anterior, @estado_nuevo, @comentarios, @usuario_accion, @ip_usuario, @detalles_adicionales, NOW()
                )"

            Using cmd As New MySqlCommand(query, conn, transaction)
                cmd.Parameters.AddWithValue("@id_aprobacion", idAprobacion)
                cmd.Parameters.AddWithValue("@id_oc", idOC)
                cmd.Parameters.AddWithValue("@nivel", nivel)
                ' Empty approver and empty details are stored as NULL rather than as empty
                ' strings.
                cmd.Parameters.AddWithValue("@usuario_aprobador", If(Not String.IsNullOrEmpty(usuarioAprobador), usuarioAprobador, DBNull.Value))
                cmd.Parameters.AddWithValue("@estado_anterior", estadoAnterior)
                cmd.Parameters.AddWithValue("@estado_nuevo", estadoNuevo)
                cmd.Parameters.AddWithValue("@comentarios", comentarios)
                cmd.Parameters.AddWithValue("@usuario_accion", usuarioAccion)
                ' ip_usuario comes from the cached ObtenerIPUsuario value.
                cmd.Parameters.AddWithValue("@ip_usuario", ObtenerIPUsuario())
                cmd.Parameters.AddWithValue("@detalles_adicionales", If(Not String.IsNullOrEmpty(detallesAdicionales), detallesAdicionales, DBNull.Value))

                Dim rowsAffected As Integer = cmd.ExecuteNonQuery()
                System.Diagnostics.Debug.WriteLine($"Historial registrado: {rowsAffected} filas")
            End Using

        Catch ex As Exception
            EventLogHelper.LogError("Error en RegistrarHistorialAprobacion", ex, $"id_oc={idOC}")
            System.Diagnostics.Debug.WriteLine($"Error en RegistrarHistorialAprobacion: {ex.Message}")
            ' No lanzamos excepción
        End Try
    End Sub

    Private Shared Sub EnviarNotificacionPrimerAprobador(idOC As Integer, numeroOC As String, usuarioSolicitante As String, conn As MySqlConnection, transaction As MySqlTransaction)
        Try
            ' Obtener el primer aprobador
            Dim query As String = "
                SELECT usuario_aprobador 
                FROM tbl_oc_aprobaciones 
                WHERE id_oc = @id_oc 
                AND nivel_aprobacion = 1
                AND estado_aprobacion = 'PENDIENTE'"

            Using cmd As New MySqlCommand(query, conn, transaction)
                cmd.Parameters.AddWithValue("@id_oc", idOC)

                Dim resultado As Object = cmd.ExecuteScalar()
                If Not resultado Is Nothing AndAlso Not resultado Is DBNull.Value Then
                    ' The notice is recorded as a tbl_oc_log row through
                    ' RegistrarNotificacionAuditoria, which writes on its own connection.
                    Dim usuarioAprobador As String = resultado.ToString()

                    'Enviar notificacion

                    RegistrarNotificacionAuditoria(idOC, numeroOC, usuarioAprobador, "NOTIFICACION_PRIMER_APROBADOR",
                                              usuarioSolicitante)
                Else
                    System.Diagnostics.Debug.WriteLine($"No se encontró primer aprobador para OC {idOC}")
                End If
            End Using

        Catch ex As Exception
            ' Errors are swallowed so a failed notice never rolls back the creation of the
            ' approval rows.
            EventLogHelper.LogError("Error en EnviarNotificacionPrimerAprobador", ex, $"id_oc={idOC}")
            System.Diagnostics.Debug.WriteLine($"Error en EnviarNotificacionPrimerAprobador: {ex.Message}")
            ' No fallar el proceso principal
        End Try
    End Sub

    Private Shared Sub EnviarNotificacionSiguienteAprobador(idOC As Integer, numeroOC As String, siguienteNivel As Integer,
                                                       usuarioActual As String, conn As MySqlConnection, transaction As MySqlTransaction)
        Try
            ' Obtener el aprobador del siguiente nivel
            Dim query As String = "
                SELECT usuario_aprobador 
                FROM tbl_oc_aprobaciones 
                WHERE id_oc = @id_oc 
                AND nivel_aprobacion = @siguiente_nivel
                AND estado_aprobacion = 'PENDIENTE'"

            Using cmd As New MySqlCommand(query, conn, transaction)
                cmd.Parameters.AddWithValue("@id_oc", idOC)
                cmd.Parameters.AddWithValue("@siguiente_nivel", siguienteNivel)

                Dim resultado As Object = cmd.ExecuteScalar()

                If Not resultado Is Nothing AndAlso Not resultado Is DBNull.Value Then
                    Dim usuarioAprobador As String = resultado.ToString()
                    RegistrarNotificacionAuditoria(idOC, numeroOC, usuarioAprobador, "NOTIFICACION_SIGUIENTE_APROBADOR", usuarioActual)
                End If
            End Using

        Catch ex As Exception
            ' Logged and swallowed, so the approval still commits.
            EventLogHelper.LogError("Error en EnviarNotificacionSiguienteAprobador", ex, $"id_oc={idOC}")
            System.Diagnostics.Debug.WriteLine($"Error en EnviarNotificacionSiguienteAprobador: {ex.Message}")
        End Try
    End Sub

    Private Shared Sub EnviarNotificacionAprobacionCompletada(idOC As Integer, numeroOC As String,
                                                         solicitante As String, usuarioActual As String,
                                                         conn As MySqlConnection, transaction As MySqlTransaction)
        Try
            ' The target is the order's creator and usuarioActual is recorded as origin; the write
            ' happens on the log helper's own connection.
            RegistrarNotificacionAuditoria(idOC, numeroOC,
                                      solicitante,
                                      "APROBACION_COMPLETADA",
                                      usuarioActual)
        Catch ex As Exception
            EventLogHelper.LogError("Error en EnviarNotificacionAprobacionCompletada", ex, $"id_oc={idOC}")
            System.Diagnostics.Debug.WriteLine($"Error en EnviarNotificacionAprobacionCompletada: {ex.Message}")
        End Try
    End Sub

    Private Shared Sub EnviarNotificacionRechazo(idOC As Integer, numeroOC As String, solicitante As String,
                                            motivo As String, usuarioActual As String,
                                            conn As MySqlConnection, transaction As MySqlTransaction)
        Try
            ' Reason, target and acting user go into this dictionary, which
            ' RegistrarNotificacionAuditoriaConDetalles extends and serializes into tbl_oc_log.
            Dim detalles As New Dictionary(Of String, Object) From {
                    {"motivo", motivo},
                    {"notificado_a", solicitante},
                    {"usuario_origen", usuarioActual},
                    {"fecha_notificacion", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")}
                }
            RegistrarNotificacionAuditoriaConDetalles(idOC, numeroOC,
                                             solicitante,
                                             "RECHAZO_OC",
                                             detalles)
        Catch ex As Exception
            EventLogHelper.LogError("Error en EnviarNotificacionRechazo", ex, $"id_oc={idOC}")
            System.Diagnostics.Debug.WriteLine($"Error en EnviarNotificacionRechazo: {ex.Message}")
        End Try
    End Sub

    Private Shared Sub RegistrarNotificacionAuditoria(idOC As Integer, numeroOC As String,
                                                             usuarioNotificar As String,
                                                             tipoNotificacion As String,
                                                             usuarioOrigen As String)
        Try
            ' The details record who is notified, who caused it and a local timestamp;
            ' tipoNotificacion becomes tipo_evento.
            Dim detalles As New Dictionary(Of String, Object) From {
            {"usuario_notificado", usuarioNotificar},
            {"usuario_origen", usuarioOrigen},
            {"fecha_notificacion", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")}
        }

            RegistrarAuditoriaSimple(idOC, numeroOC, tipoNotificacion, detalles)
            System.Diagnostics.Debug.WriteLine($"Notificación registrada: {tipoNotificacion} para {usuarioNotificar}")

        Catch ex As Exception
            EventLogHelper.LogError("Error en RegistrarNotificacionAuditoria", ex, $"id_oc={idOC}")
            System.Diagnostics.Debug.WriteLine($"Error en RegistrarNotificacionAuditoria: {ex.Message}")
        End Try
    End Sub

    Private Shared Sub RegistrarNotificacionAuditoriaConDetalles(idOC As Integer, numeroOC As String,
                                                           usuarioNotificar As String,
                                                           tipoNotificacion As String,
                                                           detalles As Dictionary(Of String, Object))
        Try
            ' Adds keys to the caller's dictionary in place; Dictionary.Add throws on a key
            ' already present, the catch logs it, and no log row is written.
            detalles.Add("usuario_notificado", usuarioNotificar)
            detalles.Add("fecha_notificacion", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"))

            RegistrarAuditoriaSimple(idOC, numeroOC, tipoNotificacion, detalles)
            System.Diagnostics.Debug.WriteLine($"Notificación con detalles registrada: {tipoNotificacion}")

        Catch ex As Exception
            EventLogHelper.LogError("Error en RegistrarNotificacionAuditoriaConDetalles", ex, $"id_oc={idOC}")
            System.Diagnostics.Debug.WriteLine($"Error en RegistrarNotificacionAuditoriaConDetalles: {ex.Message}")
        End Try
    End Sub

    Private Shared Sub RegistrarAuditoriaSimple(idOC As Integer, numeroOC As String,
                                           tipoEvento As String, detalles As Dictionary(Of String, Object))
        Try
            ' Opens its own connection with no transaction, so the log row is committed at once
            ' and stays even when the caller's transaction later rolls back.
            Using conn As New MySqlConnection(_connectionString)
                conn.Open()

                Dim query As String = "
                    INSERT INTO tbl_oc_log (
                        id_oc, numero_oc, tipo_evento, descripcion,
                        detalles_adicionales, usuario, ip_usuario, fecha_evento
                    ) VALUES (
                        @id_oc, @numero_oc, @tipo_evento, @descripcion,
                        @detalles_adicionales, @usuario, @ip_usuario, NOW()
                    )"

                Using cmd As New MySqlCommand(query, conn)
                    cmd.Parameters.AddWithValue("@id_oc", idOC)
                    cmd.Parameters.AddWithValue("@numero_oc", numeroOC)
                    cmd.Parameters.AddWithValue("@tipo_evento", tipoEvento)
                    cmd.Parameters.AddWithValue("@descripcion", $"Evento de {tipoEvento}")
                    ' The details are stored as JSON text; usuario is BDTools._usuarioLogueado,
                    ' while the users passed by callers appear only inside that JSON.
                    cmd.Parameters.AddWithValue("@detalles_adicionales", JsonConvert.SerializeObject(detalles))
                    cmd.Parameters.AddWithValue("@usuario", BDTools._usuarioLogueado)
                    cmd.Parameters.AddWithValue("@ip_usuario", ObtenerIPUsuario())

                    cmd.ExecuteNonQuery()
                End Using
            End Using

        Catch ex As Exception
            ' Errors are logged and swallowed, so callers never see a logging failure.
            EventLogHelper.LogError("Error en RegistrarAuditoriaSimple", ex, $"id_oc={idOC}")
            System.Diagnostics.Debug.WriteLine($"Error en RegistrarAuditoriaSimple: {ex.Message}")
        End Try
    End Sub

    Private Shared Function ObtenerIPUsuario() As String
        ' After the first call the cached value is returned, including a fallback text.
        If Not _ipEquipo Is Nothing Then Return _ipEquipo
        Try
            Dim hostName As String = System.Net.Dns.GetHostName()
            Dim ipAddresses As System.Net.IPAddress() = System.Net.Dns.GetHostAddresses(hostName)
            ' Default kept when the host resolves to no IPv4 address, e.g. only IPv6 entries.
            _ipEquipo = "127.0.0.1"
            For Each ip In ipAddresses
                ' The first IPv4 address in the DNS result wins.
                If ip.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                    _ipEquipo = ip.ToString()
                    Exit For
                End If
            Next
        Catch
            ' A DNS failure caches this marker, so the lookup is not tried again in this process.
            _ipEquipo = "IP_NO_DISPONIBLE"
        End Try
        Return _ipEquipo
    End Function

    Private Shared Sub VerificarInserciones(conn As MySqlConnection, idOC As Integer)
        Try
            ' Runs after the commit on the same connection, without a transaction, and only writes
            ' the count to debug output; errors are logged and ignored.
            Using cmd As New MySqlCommand("SELECT COUNT(*) FROM tbl_oc_aprobaciones WHERE id_oc = @id_oc", conn)
                cmd.Parameters.AddWithValue("@id_oc", idOC)
                Dim count As Integer = Convert.ToInt32(cmd.ExecuteScalar())
                System.Diagnostics.Debug.WriteLine($"Verificación: {count} registros para OC {idOC}")
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("Error en verificación de inserciones", ex, $"id_oc={idOC}")
            System.Diagnostics.Debug.WriteLine($"Error en verificación: {ex.Message}")
        End Try
    End Sub

    ' ============================================
    ' MÉTODO DE VALIDACIÓN ADICIONAL
    ' ============================================
    Public Shared Function ValidarOCExistente(idOC As Integer) As Boolean
        Try
            Using conn As New MySqlConnection(_connectionString)
                conn.Open()
                Dim query As String = "
                    SELECT COUNT(*) 
                    FROM tbl_oc_ordenes_compra 
                    WHERE id_oc = @id_oc"

                Using cmd As New MySqlCommand(query, conn)
                    cmd.Parameters.AddWithValue("@id_oc", idOC)
                    ' False covers both a missing order and a failed query; the two differ only in
                    ' the event log.
                    Dim count As Integer = Convert.ToInt32(cmd.ExecuteScalar())
                    Return count > 0
                End Using
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("Error en ValidarOCExistente", ex, $"id_oc={idOC}")
            System.Diagnostics.Debug.WriteLine($"Error en ValidarOCExistente: {ex.Message}")
            Return False
        End Try
    End Function

    ' ============================================
    ' MÉTODO PARA OBTENER ESTADO ACTUAL DE OC
    ' ============================================
    Public Shared Function ObtenerEstadoOC(idOC As Integer) As String
        Try
            Using conn As New MySqlConnection(_connectionString)
                conn.Open()
                Dim query As String = "
                    SELECT estado 
                    FROM tbl_oc_ordenes_compra 
                    WHERE id_oc = @id_oc"

                Using cmd As New MySqlCommand(query, conn)
                    cmd.Parameters.AddWithValue("@id_oc", idOC)
                    Dim resultado As Object = cmd.ExecuteScalar()
                    ' 'NO_ENCONTRADA' stands for no row or a NULL estado, and the catch returns
                    ' 'ERROR', so both texts come back alongside real states such as APROBADA.
                    Return If(resultado Is DBNull.Value OrElse resultado Is Nothing, "NO_ENCONTRADA", resultado.ToString())
                End Using
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("Error en ObtenerEstadoOC", ex, $"id_oc={idOC}")
            System.Diagnostics.Debug.WriteLine($"Error en ObtenerEstadoOC: {ex.Message}")
            Return "ERROR"
        End Try
    End Function

    ' ============================================
    ' MÉTODO PARA OBTENER INFORMACIÓN COMPLETA DE OC
    ' ============================================
    Public Shared Function ObtenerInfoCompletaOC(idOC As Integer) As DataTable
        Dim dt As New DataTable()

        Try
            Using conn As New MySqlConnection(_connectionString)
                conn.Open()
                ' One row with every order column plus approval counts; siguiente_nivel_pendiente
                ' is NULL when no row is PENDIENTE, and an unknown id gives an empty table.
                Dim query As String = "
                    SELECT 
                        oc.*,
                        (SELECT COUNT(*) FROM tbl_oc_aprobaciones WHERE id_oc = oc.id_oc) as total_aprobaciones,
                        (SELECT COUNT(*) FROM tbl_oc_aprobaciones WHERE id_oc = oc.id_oc AND estado_aprobacion = 'APROBADO') as aprobaciones_aprobadas,
                        (SELECT COUNT(*) FROM tbl_oc_aprobaciones WHERE id_oc = oc.id_oc AND estado_aprobacion = 'PENDIENTE') as aprobaciones_pendientes,
                        (SELECT MIN(nivel_aprobacion) FROM tbl_oc_aprobaciones WHERE id_oc = oc.id_oc AND estado_aprobacion = 'PENDIENTE') as siguiente_nivel_pendiente
                    FROM tbl_oc_ordenes_compra oc
                    WHERE oc.id_oc = @id_oc"

                Using cmd As New MySqlCommand(query, conn)
                    cmd.Parameters.AddWithValue("@id_oc", idOC)

                    Using adapter As New MySqlDataAdapter(cmd)
                        adapter.Fill(dt)
                    End Using
                End Using
            End Using

        Catch ex As Exception
            EventLogHelper.LogError("Error al obtener información de OC", ex, $"id_oc={idOC}")
            ' Logs with the order id, then rethrows with the message only, without InnerException.
            Throw New Exception($"Error al obtener información de OC: {ex.Message}")
        End Try

        Return dt
    End Function
End Class
