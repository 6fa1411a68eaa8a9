Option Strict Off
Option Explicit On

Imports System.Net.Http
Imports Newtonsoft.Json.Linq
Imports MySql.Data.MySqlClient

Public Module OrquestadorEsquema

    Private Const CFG_LAST_APPVER As String = "schema_last_leveled_appver"
    Private ReadOnly _http As New HttpClient() With {.Timeout = TimeSpan.FromSeconds(60)}

    ' Esquemas que SÍ existen en el servidor, pero NO deben ser tocados por el orquestador.
    Private ReadOnly _esquemasNoOperativos As String() = {
        "ralraliope" ' Proyecto aparte. No se actualiza desde acá.
    }

    ''' <summary>
    ''' ¿El usuario actual es administrador (rol ADMINISTRADOR/SUPERADMIN o usuario "admin")?
    ''' </summary>
    ' -------- Aviso automático para el administrador --------
    Public Function EsAdminActual() As Boolean
        Dim r As String = UCase(Trim(If(Rol, "")))
        Dim porRol As Boolean = (r = "ADMINISTRADOR" OrElse r = "SUPERADMIN")
        Dim esUsuarioAdmin As Boolean = (LCase(Trim(If(BDTools._usuarioLogueado, ""))) = "admin")
        Return porRol OrElse esUsuarioAdmin
    End Function

    ''' <summary>
    ''' Para el administrador: si no hay manifiesto configurado, no hace nada.
    ''' Si sí lo hay, revisa en segundo plano si existen correctores de esquema
    ''' pendientes; si los hay, los aplica y AVISA si alguno no se pudo aplicar.
    ''' </summary>
    Public Sub OfrecerSiHayPendientesAdmin()
        Try
            If Not BDTools.SesionAutenticada Then Return
            If Not EsAdminActual() Then Return
            If Not ActualizadorEsquema.EstaConfigurado() Then Return
        Catch
            Return
        End Try
        Dim hilo As New System.Threading.Thread(
            Sub()
                Try
                    ' Comprobamos correctores pendientes.
                    Dim hayPend As Boolean = False
                    Dim pend As List(Of ActualizadorEsquema.ScriptRemoto) = Nothing
                    Try
                        pend = ActualizadorEsquema.BuscarPendientes()
                        hayPend = (pend IsNot Nothing AndAlso pend.Count > 0)
                    Catch ex As Exception
                        Try : EventLogHelper.LogError("OrquestadorEsquema.BuscarPendientes", ex, "") : Catch : End Try
                        Return
                    End Try

                    ' Sin correctores pendientes: nada que aplicar.
                    If Not hayPend Then
                        ' Si este binario es más nuevo que la última versión nivelada,
                        ' se anota su versión como nivelada.
                        Try
                            If AppAvanzoSinNivelar() Then GuardarCfg(BDTools.cnString, CFG_LAST_APPVER, System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString())
                        Catch
                        End Try
                        ' Se reporta igualmente al hub el estado del esquema.
                        Try : ReportarEstadoEsquema(pend) : Catch : End Try
                        Return
                    End If

                    ' Hay correctores pendientes → aplicar en silencio.
                    Dim resultados As List(Of ResultadoEsquema) = Nothing
                    Try
                        resultados = Orquestar(Nothing, False)
                    Catch ex As Exception
                        EventLogHelper.LogError("OrquestadorEsquema.AplicarSilencioso", ex, "")
                    End Try

                    ' Estado del esquema → hub, con lo que haya quedado pendiente.
                    Try : ReportarEstadoEsquema(ActualizadorEsquema.BuscarPendientes()) : Catch : End Try
                    Dim fallos As New List(Of String)
                    If resultados IsNot Nothing Then
                        For Each r In resultados
                            If r IsNot Nothing AndAlso Not r.Ok Then fallos.Add(r.Esquema & " — " & r.Detalle)
                        Next
                    End If

                    ' Si quedó algo con fallo, AVISAR con detalle.
                    If fallos.Count > 0 Then
                        Dim frm As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f IsNot Nothing AndAlso Not f.IsDisposed)
                        Dim msg As String = "No se pudieron aplicar algunas actualizaciones de esquema:" & vbCrLf & vbCrLf &
                                            String.Join(vbCrLf, fallos) & vbCrLf & vbCrLf &
                                            "Reintenta desde Mantenimiento → ""Nivelar base de datos"" (cierra el POS en las demás terminales)."
                        Dim mostrar As System.Action = Sub()
                                                           MessageBox.Show(frm, msg, "Actualización de esquema",
                                                                           MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                                       End Sub
                        If frm IsNot Nothing AndAlso frm.InvokeRequired Then
                            frm.BeginInvoke(mostrar)
                        Else
                            mostrar()
                        End If
                    End If
                Catch ex As Exception
                    Try : EventLogHelper.LogError("OrquestadorEsquema.OfrecerSiHayPendientesAdmin", ex, "") : Catch : End Try
                End Try
            End Sub)
        hilo.IsBackground = True
        hilo.Name = "AvisoEsquemaAdmin"
        hilo.Start()
    End Sub

    ''' <summary>
    ''' True si la versión de ESTE binario es MÁS NUEVA que la última versión cuyo
    ''' esquema se niveló. Devuelve False si no hay referencia de última versión
    ''' o si no se puede leer.
    ''' </summary>
    Private Function AppAvanzoSinNivelar() As Boolean
        Try
            Dim t As String = LeerCfg(CFG_LAST_APPVER)
            Dim vApp As Version = Reflection.Assembly.GetExecutingAssembly().GetName().Version
            Dim vU As Version = Nothing
            If Not Version.TryParse(t, vU) Then Return False
            Return vApp > vU
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Estado del esquema para reportar al hub. Cuenta aplicados / pendientes /
    ''' con error, y vuelca hasta 20 errores y 30 pendientes a JSON para que el
    ''' panel los vea sin mirar la base. Captura sus propios errores: reportar es
    ''' informativo y nunca tumba la app.
    ''' </summary>
    Public Sub ReportarEstadoEsquema(ByVal pendientes As List(Of ActualizadorEsquema.ScriptRemoto))
        Try
            ' 1) Último corrector aplicado y totales.
            Dim ultimo As String = ""
            Dim aplicados As Integer = 0, errores As Integer = 0
            Try
                ultimo = Convert.ToString(DatabaseHelper.ExecuteScalar("SELECT IFNULL(MAX(carpeta),'') FROM tbl_bd_versiones WHERE resultado='OK'"))
            Catch
            End Try
            Try
                aplicados = Convert.ToInt32(DatabaseHelper.ExecuteScalar("SELECT COUNT(*) FROM tbl_bd_versiones WHERE resultado='OK'"))
            Catch
            End Try
            Try
                errores = Convert.ToInt32(DatabaseHelper.ExecuteScalar("SELECT COUNT(*) FROM tbl_bd_versiones WHERE resultado='ERROR'"))
            Catch
            End Try
            Dim nPend As Integer = If(pendientes Is Nothing, 0, pendientes.Count)

            Dim sb As New System.Text.StringBuilder()
            sb.Append("{")
            sb.Append("""ultima_carpeta"":""").Append(EscJ(ultimo)).Append(""",")
            sb.Append("""aplicados"":").Append(aplicados).Append(",")
            sb.Append("""pendientes"":").Append(nPend).Append(",")
            sb.Append("""errores"":").Append(errores).Append(",")

            ' 2) Errores con detalle.
            sb.Append("""lista_errores"":[")
            Try
                Dim de As DataTable = DatabaseHelper.ExecuteQuery("SELECT carpeta, archivo, mensaje FROM tbl_bd_versiones WHERE resultado='ERROR' ORDER BY carpeta, archivo LIMIT 20")
                If de IsNot Nothing Then
                    Dim i As Integer = 0
                    For Each r As DataRow In de.Rows
                        If i > 0 Then sb.Append(",")
                        sb.Append("{""k"":""").Append(EscJ(Convert.ToString(r("carpeta")) & "/" & Convert.ToString(r("archivo")))).Append(""",""msg"":""").Append(EscJ(Convert.ToString(r("mensaje")))).Append("""}")
                        i += 1
                    Next
                End If
            Catch
            End Try
            sb.Append("],")

            ' 3) Correctores pendientes.
            sb.Append("""lista_pendientes"":[")
            If pendientes IsNot Nothing Then
                Dim i As Integer = 0
                For Each s In pendientes
                    If i >= 30 Then Exit For
                    If i > 0 Then sb.Append(",")
                    sb.Append("""").Append(EscJ(s.Carpeta & "/" & s.Archivo)).Append("""")
                    i += 1
                Next
            End If
            sb.Append("]}")

            Dim resumen As String = If(errores > 0, errores & " con error", If(nPend > 0, nPend & " pendientes", "al dia " & ultimo))
            TelemetriaHelper.Reportar("ESQUEMA", "estado", resumen, sb.ToString())
        Catch
            ' Nunca bloquea el flujo de negocio por un fallo de telemetría.
        End Try
    End Sub

    ' Escape mínimo a JSON para el detalle del estado.
    Private Function EscJ(ByVal s As String) As String
        If s Is Nothing Then Return ""
        Dim b As New System.Text.StringBuilder()
        For Each ch As Char In s
            Select Case ch
                Case """"c : b.Append("\""")
                Case "\"c : b.Append("\\")
                Case Chr(10) : b.Append("\n")
                Case Chr(13) : b.Append("\r")
                Case Chr(9) : b.Append("\t")
                Case Else
                    If AscW(ch) < 32 Then
                        b.Append("\u" & AscW(ch).ToString("x4"))
                    Else
                        b.Append(ch)
                    End If
            End Select
        Next
        Return b.ToString()
    End Function

    ' ---- Configuración (tbl_config_apis_externas) ----------------------------
    Private Function LeerCfg(ByVal clave As String) As String
        Try
            Dim o = DatabaseHelper.ExecuteScalar("SELECT valor FROM tbl_config_apis_externas WHERE clave=@c LIMIT 1",
                            MySqlParameterHelper.CreateParameter("@c", clave))
            Return If(o Is Nothing OrElse IsDBNull(o), "", o.ToString().Trim())
        Catch
            Return ""
        End Try
    End Function

    ' --- Esquemas no operativos: se ignoran SIEMPRE --------------------------
    ' Hay esquemas que existen en el servidor pero que NO deben tocarse desde
    ' este orquestador. Para sumar otro bloqueado, se agrega a _esquemasNoOperativos.
    Private Function EsquemaNoOperativo(ByVal bd As String) As Boolean
        Return _esquemasNoOperativos.Any(Function(x) x.Equals(bd, StringComparison.OrdinalIgnoreCase))
    End Function

    ' ---- Enumeración de esquemas del servidor (descubrimiento vivo) ----------
    ''' <summary>Devuelve, en orden, los esquemas que el orquestador debe actualizar:
    ''' 'ralralio' primero y después todos sus derivados 'ralralio%' en orden
    ''' alfabético, menos los no operativos (ver EsquemaNoOperativo).</summary>
    Public Function EsquemasDelServidor() As List(Of String)
        Dim cs As String = HubEmpresas.CsPara("information_schema")
        Dim dt As DataTable = HubEmpresas.Consultar(cs,
            "SELECT SCHEMA_NAME FROM information_schema.SCHEMATA WHERE SCHEMA_NAME LIKE 'ralralio%'")
        Dim todos As List(Of String) = dt.Rows.Cast(Of DataRow)().Select(Function(r) r("SCHEMA_NAME").ToString()).Where(Function(s) Not EsquemaNoOperativo(s)).ToList()
        Dim ordenados As New List(Of String)
        If todos.Any(Function(s) s.Equals("ralralio", StringComparison.OrdinalIgnoreCase)) Then ordenados.Add("ralralio")
        ordenados.AddRange(todos.Where(Function(s) s.StartsWith("ralralio", StringComparison.OrdinalIgnoreCase) AndAlso Not s.Equals("ralralio", StringComparison.OrdinalIgnoreCase)).OrderBy(Function(s) s))
        Return ordenados
    End Function

    ' --- Resumen de resultado por esquema -----------------------------------
    Public Class ResultadoEsquema
        Public Property Esquema As String
        Public Property Ok As Boolean = True
        Public Property Detalle As String = ""
        Public Property Aplicados As Integer = 0
        Public Property RutinasReparadas As Integer = 0
        Public Property TablasCreadas As Integer = 0
    End Class

    ''' <summary>Actualización de todos los esquemas del servidor.
    '''  · Toma el lock global, descubre los esquemas VIVOS y descarga el manifiesto.
    '''  · En CADA esquema: repara las rutinas desfasadas, crea las tablas que falten
    '''    respecto de la matriz (salvo en 'ralralio' y 'sociedades') y aplica los
    '''    correctores pendientes en orden, deteniéndose en el primer fallo. Tras cada
    '''    corrector, si cambió la colación, repara las rutinas movidas.
    '''  · Si un esquema falla, no se continúa con los restantes. Cierra el lock.
    ''' </summary>
    Public Function Orquestar(ByVal progreso As Action(Of String),
                               Optional ByVal sinTope As Boolean = False) As List(Of ResultadoEsquema)

        Dim res As New List(Of ResultadoEsquema)

        ' 1) Lock global (en 'ralralio', con sesión aparte): serializa contra
        ' OTRO terminal que esté corriendo este mismo orquestador.
        Dim lockCn As MySql.Data.MySqlClient.MySqlConnection = TomarLockGlobal()
        If lockCn Is Nothing Then
            res.Add(New ResultadoEsquema With {.Esquema = "(lock)", .Ok = False,
                .Detalle = "Otro terminal está aplicando actualizaciones. Reintenta en unos minutos."})
            Return res
        End If

        Try
            Dim baseUrl As String = LeerCfg("schema_repo_url")
            Dim token As String = LeerCfg("schema_repo_token")
            If baseUrl.Length = 0 Then
                res.Add(New ResultadoEsquema With {.Esquema = "(config)", .Ok = False,
                    .Detalle = "No está configurada la URL del repositorio (schema_repo_url)."})
                Return res
            End If

            If progreso IsNot Nothing Then progreso("Descargando manifiesto de correctores…")
            Dim manifiesto As List(Of ActualizadorEsquema.ScriptRemoto) = DescargarManifiesto(baseUrl, token)
            If progreso IsNot Nothing Then progreso($"Manifiesto: {manifiesto.Count} corrector(es) publicados.")

            ' Descubrimiento VIVO de esquemas: un esquema puede haberse creado después
            ' de abrir el programa. 'ralralio' se actualiza PRIMERO.
            Dim esquemas As List(Of String) = EsquemasDelServidor()

            ' Freno: si el servidor trae MUCHOS esquemas ralralio% y no se autorizó
            ' explícitamente, no se arranca (parece un servidor de desarrollo).
            Dim nIvc As Integer = esquemas.Where(Function(s) s.StartsWith("ralralio", StringComparison.OrdinalIgnoreCase)).Count()
            If Not sinTope AndAlso nIvc > 5 Then
                res.Add(New ResultadoEsquema With {.Esquema = "(freno)", .Ok = False,
                    .Detalle = $"Se hallaron {esquemas.Count} esquemas ({nIvc} ralralio%). Parece un servidor de desarrollo. " &
                               "Confirma 'sin tope' si de verdad van todos."})
                Return res
            End If

            ' 2) Esquema por esquema.
            For Each bd In esquemas
                If progreso IsNot Nothing Then progreso("")
                If progreso IsNot Nothing Then progreso($"=== {bd} ===")
                Dim csBd As String = HubEmpresas.CsPara(bd)
                Dim r As New ResultadoEsquema With {.Esquema = bd}
                Try
                    AsegurarTablaVersiones(csBd)

                    ' Reparación previa de las rutinas cuya colación difiere de la del esquema.
                    Dim colObjetivo As String = ColacionEsquema(csBd, bd)
                    r.RutinasReparadas += RepararRutinasSiHace(csBd, bd, colObjetivo, progreso)

                    ' Tablas que falten respecto de la matriz.
                    If Not bd.Equals("ralralio", StringComparison.OrdinalIgnoreCase) AndAlso Not bd.Equals("sociedades", StringComparison.OrdinalIgnoreCase) Then
                        r.TablasCreadas += CrearTablasFaltantesDesdeMatriz(csBd, bd, colObjetivo, progreso)
                    End If

                    ' Correctores que faltan en este esquema, en orden.
                    Dim yaAplicados As HashSet(Of String) = AplicadosEn(csBd)
                    Dim pend As List(Of ActualizadorEsquema.ScriptRemoto) =
                        manifiesto.Where(Function(s) Not yaAplicados.Contains(s.Clave)) _
                              .OrderBy(Function(s) s.Carpeta).ThenBy(Function(s) s.Archivo).ToList()
                    If pend.Count = 0 Then
                        If progreso IsNot Nothing Then progreso("  sin correctores pendientes.")
                    End If

                    ' Se aplica corrector por corrector; se detiene en el primer fallo.
                    ' Tras cada uno se verifica la colación: si cambió, si aumentaron las
                    ' rutinas desfasadas o si es un corrector de colación, se reparan las rutinas.
                    For Each s In pend
                        If progreso IsNot Nothing Then progreso($"  aplicando {s.Clave}…")
                        Dim antes As Integer = CuentaRutinasDesfasadas(csBd, bd, colObjetivo)
                        Dim est As ActualizadorEsquema.EstadoAplicacion = AplicarUnoEn(csBd, baseUrl, token, s)

                        If est = ActualizadorEsquema.EstadoAplicacion.Fallo Then
                            r.Ok = False : r.Detalle = $"FALLO en {s.Clave}"
                            If progreso IsNot Nothing Then progreso($"  [FALLO] {s.Clave} — se detiene este esquema.")
                            Exit For
                        End If
                        If est = ActualizadorEsquema.EstadoAplicacion.OK Then r.Aplicados += 1

                        Dim colNueva As String = ColacionEsquema(csBd, bd)
                        Dim despues As Integer = CuentaRutinasDesfasadas(csBd, bd, colNueva)
                        If Not (despues <= antes AndAlso colNueva.Equals(colObjetivo, StringComparison.OrdinalIgnoreCase)) OrElse EsCorrectorDeColacion(s) Then
                            If progreso IsNot Nothing Then progreso($"  colación detectada tras {s.Archivo}: reparando rutinas…")
                            r.RutinasReparadas += RepararRutinasSiHace(csBd, bd, colNueva, progreso)
                            colObjetivo = colNueva
                        End If
                    Next

                    If r.Ok Then
                        GuardarCfg(csBd, CFG_LAST_APPVER, Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString())
                        r.Detalle = $"OK — aplicados {r.Aplicados}, rutinas {r.RutinasReparadas}, tablas {r.TablasCreadas}"
                    End If
                Catch ex As Exception
                    r.Ok = False : r.Detalle = ex.Message
                    Try : EventLogHelper.LogError("OrquestadorEsquema.Orquestar." & bd, ex, "") : Catch : End Try
                End Try
                res.Add(r)
                If Not r.Ok Then
                    If progreso IsNot Nothing Then progreso($"  DETENIDO en {bd}. No se continúa con los esquemas restantes.")
                    Exit For
                End If
            Next
        Finally
            SoltarLockGlobal(lockCn)
        End Try
        Return res
    End Function


    ''' <summary>Aplica UN corrector contra un esquema y lo registra (OK/ERROR/YA
    ''' ESTABA/OMITIDO). Devuelve el estado para que el orquestador pueda detenerse
    ''' en el primer fallo.</summary>
    Private Function AplicarUnoEn(ByVal cs As String, ByVal baseUrl As String, ByVal token As String,
                              ByVal s As ActualizadorEsquema.ScriptRemoto) As ActualizadorEsquema.EstadoAplicacion
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Try
            Dim sql As String = GetTextoVerificado(baseUrl & $"?r=script&carpeta={Uri.EscapeDataString(s.Carpeta)}&archivo={Uri.EscapeDataString(s.Archivo)}", token, s.Sha256)
            If sql Is Nothing OrElse sql.Trim().Length = 0 Then Throw New Exception("El repositorio devolvió un script vacío.")
            EjecutarScriptCs(cs, sql)
            sw.Stop() : Registrar(cs, s, "OK", sw.ElapsedMilliseconds, s.Mensaje)
            Return ActualizadorEsquema.EstadoAplicacion.OK
        Catch ex As MySqlException
            sw.Stop()
            ' Objeto ya existente (tabla, columna, índice, clave): el corrector ya
            ' estaba aplicado en esta base; se registra como OK.
            Select Case ex.Number
                Case 1022, 1050, 1060, 1061, 1826
                    Registrar(cs, s, "OK", sw.ElapsedMilliseconds, "YA ESTABA: " & ex.Message)
                    Return ActualizadorEsquema.EstadoAplicacion.YaEstaba
                Case 1146
                    ' 1146 = ER_NO_SUCH_TABLE: tabla referenciada que no existe en esta
                    ' base. Se registra como omitido SIN frenar el orquestador.
                    Registrar(cs, s, "OK", sw.ElapsedMilliseconds, "OMITIDO: " & ex.Message)
                    Return ActualizadorEsquema.EstadoAplicacion.Omitido
                Case Else
                    Registrar(cs, s, "ERROR", sw.ElapsedMilliseconds, ex.Message)
                    Return ActualizadorEsquema.EstadoAplicacion.Fallo
            End Select
        Catch ex As Exception
            sw.Stop() : Registrar(cs, s, "ERROR", sw.ElapsedMilliseconds, ex.Message)
            Return ActualizadorEsquema.EstadoAplicacion.Fallo
        End Try
    End Function

    ''' <summary>¿Este script es una CORRECCIÓN DE COLACIÓN (por su nombre)?
    ''' Convención del repositorio: el archivo lleva "colacion"/"colación"/"collation"
    ''' (insensible a mayúsculas).</summary>
    Private Function EsCorrectorDeColacion(ByVal s As ActualizadorEsquema.ScriptRemoto) As Boolean
        Dim a As String = LCase(If(s.Archivo, ""))
        Return a.Contains("colacion") OrElse a.Contains("colación") OrElse a.Contains("collation")
    End Function

    ''' <summary>Colación por defecto del esquema. Es el estándar contra el que se
    ''' mide el desfase.</summary>
    Private Function ColacionEsquema(ByVal cs As String, ByVal bd As String) As String
        Dim o As Object
        o = HubEmpresas.Escalar(cs,
            "SELECT DEFAULT_COLLATION_NAME FROM information_schema.SCHEMATA WHERE SCHEMA_NAME=@b",
            New MySqlParameter("@b", bd))
        Return Convert.ToString(o).Trim()
    End Function

    ''' <summary>Cuenta objetos (rutinas+disparadores+eventos) cuya colación difiere de
    ''' <paramref name="objetivo"/>. Sólo consulta.
    ''' </summary>
    Private Function CuentaRutinasDesfasadas(ByVal cs As String, ByVal bd As String, ByVal objetivo As String) As Integer
        Try
            ' Si el esquema está bien (sin desfase) devuelve 0.
            Dim sql As String = "SELECT " &
                "(SELECT COUNT(*) FROM information_schema.ROUTINES WHERE ROUTINE_SCHEMA=@b AND DATABASE_COLLATION<>@o) + " &
                "(SELECT COUNT(*) FROM information_schema.TRIGGERS WHERE TRIGGER_SCHEMA=@b AND DATABASE_COLLATION<>@o) + " &
                "(SELECT COUNT(*) FROM information_schema.EVENTS   WHERE EVENT_SCHEMA=@b   AND DATABASE_COLLATION<>@o)"
            Return CInt(Val(Convert.ToString(HubEmpresas.Escalar(cs, sql,
                New MySqlParameter("@b", bd), New MySqlParameter("@o", objetivo)))))
        Catch
            Return 0
        End Try
    End Function

    ' ---- Reparación de rutinas ------------------------------------------------

    ''' <summary>Lista de objetos con colación desfasada (rutina, disparador, evento).</summary>
    Private Function Desfasados(ByVal cs As String, ByVal bd As String, ByVal objetivo As String) As List(Of ObjDef)
        Dim lista As New List(Of ObjDef)
        For Each sqlObj In New String() {
            "SELECT ROUTINE_TYPE, ROUTINE_NAME FROM information_schema.ROUTINES WHERE ROUTINE_SCHEMA=@b AND DATABASE_COLLATION<>@o",
            "SELECT 'TRIGGER', TRIGGER_NAME FROM information_schema.TRIGGERS WHERE TRIGGER_SCHEMA=@b AND DATABASE_COLLATION<>@o",
            "SELECT 'EVENT', EVENT_NAME FROM information_schema.EVENTS WHERE EVENT_SCHEMA=@b AND DATABASE_COLLATION<>@o"}
            Dim d As DataTable = HubEmpresas.Consultar(cs, sqlObj,
                New MySqlParameter("@b", bd), New MySqlParameter("@o", objetivo))
            For Each r As DataRow In d.Rows
                lista.Add(New ObjDef With {.Tipo = r(0).ToString().ToUpper(), .Nombre = r(1).ToString()})
            Next
        Next
        Return lista
    End Function

    ''' <summary>Lee la definición ORIGINAL (SHOW CREATE) de un objeto.
    '''  Devuelve Nothing si no existe o falta la definición.</summary>
    Private Function Capturar(ByVal cs As String, ByVal tipo As String, ByVal nombre As String) As ObjDef?
        Dim colDef As String
        Select Case tipo
            Case "PROCEDURE" : colDef = "Create Procedure"
            Case "FUNCTION" : colDef = "Create Function"
            Case "EVENT" : colDef = "Create Event"
            Case "TRIGGER" : colDef = "SQL Original Statement"
            Case Else : Return Nothing
        End Select
        Using cn As New MySqlConnection(cs)
            cn.Open()
            Using cmd As New MySqlCommand($"SHOW CREATE {tipo} `{nombre}`", cn)
                Using rd As MySqlDataReader = cmd.ExecuteReader()
                    If Not rd.Read() Then Return Nothing
                    Dim ddl As String = LeerCol(rd, colDef)
                    Dim sm As String = LeerCol(rd, "sql_mode")
                    If String.IsNullOrWhiteSpace(ddl) Then Return Nothing
                    Return New ObjDef With {.Tipo = tipo, .Nombre = nombre, .Ddl = ddl, .SqlMode = If(sm, "")}
                End Using
            End Using
        End Using
    End Function

    Private Function LeerCol(ByVal rd As MySqlDataReader, ByVal nombre As String) As String
        Try
            Dim i As Integer = rd.GetOrdinal(nombre)
            If rd.IsDBNull(i) Then Return ""
            Return rd.GetString(i)
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>Repara las rutinas desfasadas SÓLO cuando hay algo que reparar, y
    ''' desde la definición ORIGINAL capturada del servidor</summary>
    '''  <returns>número de objetos recreados.</returns>
    Private Function RepararRutinasSiHace(ByVal cs As String, ByVal bd As String, ByVal objetivo As String,
                                         ByVal progreso As Action(Of String)) As Integer
        Dim desf As List(Of ObjDef) = Desfasados(cs, bd, objetivo)
        If desf.Count = 0 Then Return 0
        If progreso IsNot Nothing Then progreso($"  rutinas desfasadas: {desf.Count} → capturando…")

        ' 1) Capturar ANTES de tocar nada
        Dim caps As New List(Of ObjDef)
        For Each d In desf
            Dim o = Capturar(cs, d.Tipo, d.Nombre)
            If Not o.HasValue Then
                ' Si no se puede leer alguna definición, no se modifica nada.
                If progreso IsNot Nothing Then progreso($"  ABORTA reparación: no se pudo leer {d.Tipo} {d.Nombre}. No se modifica nada.")
                Return 0
            End If
            caps.Add(o.Value)
        Next

        ' 2) Guardamos el respaldo en disco ANTES de modificar nada.
        GuardarRespaldoRutinas(bd, caps, progreso)

        ' 3) DROP + CREATE desde la definición original (con su propio sql_mode y la
        '    colación objetivo).
        Dim sb As New System.Text.StringBuilder()
        For Each p In caps
            sb.AppendLine($"SET SESSION sql_mode='{p.SqlMode.Replace("'", "''")}';")
            sb.AppendLine($"SET NAMES utf8mb4 COLLATE {objetivo};")
            sb.AppendLine("DELIMITER $$")
            sb.AppendLine($"DROP {p.Tipo} IF EXISTS `{p.Nombre}`$$")
            sb.AppendLine(p.Ddl & "$$")
            sb.AppendLine("DELIMITER ;")
        Next
        Using cn As New MySqlConnection(cs)
            cn.Open()
            Try : IdentidadSesion.Aplicar(cn) : Catch : End Try
            Dim script As New MySqlScript(cn, sb.ToString())
            script.Execute()
        End Using

        ' 4) Verificación.
        Dim rest As Integer = CuentaRutinasDesfasadas(cs, bd, objetivo)
        Registrar(cs, New ActualizadorEsquema.ScriptRemoto With {
            .Carpeta = "_orquestador", .Archivo = $"reparar_rutinas_{Now:yyyyMMdd_HHmmss}",
            .Mensaje = $"{caps.Count} recreados; quedan {rest}"},
            If(rest = 0, "OK", "ERROR"), 0, $"{caps.Count} recreados; quedan {rest}")
        If progreso IsNot Nothing Then progreso($"  rutinas: {caps.Count} recreadas, quedan {rest}.")
        Return caps.Count
    End Function

    ''' <summary>Deja en disco la definición original de las rutinas ANTES de
    ''' recrearlas.</summary>
    Private Sub GuardarRespaldoRutinas(ByVal bd As String, ByVal caps As List(Of ObjDef),
                                       ByVal progreso As Action(Of String))
        Try
            Dim dir As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                           "RalraLio", "colacion_rutinas")
            IO.Directory.CreateDirectory(dir)
            Dim archivo As String = IO.Path.Combine(dir, $"respaldo_{bd}_{Now:yyyyMMdd_HHmmss}.sql")
            Dim sb As New System.Text.StringBuilder()
            sb.AppendLine($"-- Respaldo de definiciones ORIGINALES de {bd} antes de reparar colación.")
            For Each p In caps
                sb.AppendLine($"-- {p.Tipo} {p.Nombre}")
                sb.AppendLine("DELIMITER $$")
                sb.AppendLine($"DROP {p.Tipo} IF EXISTS `{p.Nombre}`$$")
                sb.AppendLine(p.Ddl & "$$")
                sb.AppendLine("DELIMITER ;")
                sb.AppendLine()
            Next
            IO.File.WriteAllText(archivo, sb.ToString(), New System.Text.UTF8Encoding(False))
            If progreso IsNot Nothing Then progreso($"  respaldo de rutinas: {archivo}")
        Catch ex As Exception
            If progreso IsNot Nothing Then progreso($"  AVISO: no se pudo guardar respaldo de rutinas: {ex.Message}")
        End Try
    End Sub


    ''' <summary>Nivelación estructural desde MATRIZ: crea en el destino las tablas
    ''' que existen en 'ralralio' y le faltan.</summary>
    ''' <returns>Cantidad de tablas creadas.</returns>
    Private Function CrearTablasFaltantesDesdeMatriz(ByVal csDestino As String, ByVal bdDestino As String,
                                                     ByVal objetivo As String,
                                                     ByVal progreso As Action(Of String)) As Integer
        Dim creadas As Integer = 0
        Try
            ' Matriz = el esquema común 'ralralio', que se actualiza primero.
            ' Se mide la BD destino contra él.
            Dim csMatriz As String = HubEmpresas.CsPara("ralralio")
            Dim tMatriz As List(Of String) = ListarBaseTables(csMatriz, "ralralio")
            Dim tDest As New HashSet(Of String)(ListarBaseTables(csDestino, bdDestino),
                                                StringComparer.OrdinalIgnoreCase)
            Dim faltan As List(Of String) = tMatriz.Where(Function(t) Not tDest.Contains(t)).ToList()
            If faltan.Count = 0 Then Return 0

            If progreso IsNot Nothing Then progreso($"  nivelación: faltan {faltan.Count} tabla(s), creándolas desde la matriz…")

            ' Varias pasadas: se reintentan las fallidas hasta 4 veces o hasta que no
            ' queden faltantes.
            Using cn As New MySqlConnection(csDestino)
                cn.Open()
                Try : IdentidadSesion.Aplicar(cn) : Catch : End Try
                ' Sin chequeo de claves foráneas mientras se crean las tablas.
                Using scF As New MySqlCommand("SET FOREIGN_KEY_CHECKS=0", cn) : scF.ExecuteNonQuery() : End Using
                Dim pendientes As New List(Of String)(faltan)
                Dim ultError As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                Dim pasada As Integer = 0
                While pendientes.Count > 0 AndAlso pasada < 4
                    Dim sigue As New List(Of String)
                    For Each t In pendientes
                        Try
                            Dim create As String = ShowCreateTabla(csMatriz, t)
                            If create.Length = 0 Then
                                ultError(t) = "SHOW CREATE vacío" : sigue.Add(t) : Continue For
                            End If
                            create = NormalizarColacion(create, objetivo)
                            Using cmd As New MySqlCommand(create, cn)
                                cmd.ExecuteNonQuery()
                            End Using
                            creadas += 1
                            If progreso IsNot Nothing Then progreso($"    + tabla {t}")
                        Catch ex As Exception
                            ultError(t) = ex.Message : sigue.Add(t)
                        End Try
                    Next
                    pendientes = sigue : pasada += 1
                End While
                Using scF As New MySqlCommand("SET FOREIGN_KEY_CHECKS=1", cn) : scF.ExecuteNonQuery() : End Using
                If pendientes.Count > 0 Then
                    Dim det As String = ""
                    If ultError.ContainsKey(pendientes(0)) Then det = "  [" & pendientes(0) & ": " & ultError(pendientes(0)) & "]"
                    If progreso IsNot Nothing Then progreso($"    AVISO: quedaron {pendientes.Count} tabla(s) sin crear: {String.Join(", ", pendientes)}{det}")
                    Try : EventLogHelper.LogError("OrquestadorEsquema.nivelacion." & bdDestino, New Exception("Tablas sin crear: " & String.Join(", ", pendientes)), If(ultError.ContainsKey(pendientes(0)), ultError(pendientes(0)), "")) : Catch : End Try
                End If
            End Using

            If creadas > 0 Then
                Registrar(csDestino, New ActualizadorEsquema.ScriptRemoto With {
                    .Carpeta = "_orquestador", .Archivo = $"nivelacion_matriz_{Now:yyyyMMdd_HHmmss}",
                    .Mensaje = $"tablas creadas: {creadas}"},
                    "OK", 0, $"nivelación estructural desde matriz: {creadas} tabla(s)")
            End If
        Catch ex As Exception
            If progreso IsNot Nothing Then progreso($"  AVISO nivelación: {ex.Message}")
            Try : EventLogHelper.LogError("OrquestadorEsquema.CrearTablasFaltantes." & bdDestino, ex, "") : Catch : End Try
        End Try
        Return creadas
    End Function

    Private Function ListarBaseTables(ByVal cs As String, ByVal bd As String) As List(Of String)
        Dim d As DataTable = HubEmpresas.Consultar(cs,
            "SELECT TABLE_NAME FROM information_schema.TABLES WHERE TABLE_SCHEMA=@b AND TABLE_TYPE='BASE TABLE'",
            New MySqlParameter("@b", bd))
        Return d.Rows.Cast(Of DataRow)().Select(Function(r) r("TABLE_NAME").ToString()).ToList()
    End Function

    Private Function ShowCreateTabla(ByVal cs As String, ByVal tabla As String) As String
        Using cn As New MySqlConnection(cs)
            cn.Open()
            Using cmd As New MySqlCommand($"SHOW CREATE TABLE `{tabla}`", cn)
                Using rd As MySqlDataReader = cmd.ExecuteReader()
                    If Not rd.Read() Then Return ""
                    Return LeerCol(rd, "Create Table")
                End Using
            End Using
        End Using
    End Function

    ' Se quita todo rastro de colación/charset del DDL y se impone la colación
    ' objetivo del esquema destino.
    Private Function NormalizarColacion(ByVal ddl As String, ByVal objetivo As String) As String
        Dim s As String = System.Text.RegularExpressions.Regex.Replace(ddl, "\s+(DEFAULT\s+)?COLLATE[= ]+[A-Za-z0-9_]+", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        s = System.Text.RegularExpressions.Regex.Replace(s, "\s+(DEFAULT\s+)?CHARACTER SET\s+[A-Za-z0-9_]+", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        s = System.Text.RegularExpressions.Regex.Replace(s, "\s+(DEFAULT\s+)?CHARSET[= ]+[A-Za-z0-9_]+", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        s = s.TrimEnd()
        If s.EndsWith(";") Then s = s.Substring(0, s.Length - 1).TrimEnd()
        s = s & $" DEFAULT CHARSET=utf8mb4 COLLATE={objetivo}"
        Return s
    End Function

    ' ---- Registro de versiones (en el propio esquema) ------------------------
    Private Sub AsegurarTablaVersiones(ByVal cs As String)
        HubEmpresas.EjecutarNoQuery(cs,
            "CREATE TABLE IF NOT EXISTS tbl_bd_versiones (" &
            " id INT AUTO_INCREMENT PRIMARY KEY," &
            " carpeta VARCHAR(40) NOT NULL," &
            " archivo VARCHAR(160) NOT NULL," &
            " aplicado_en DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP," &
            " aplicado_por VARCHAR(80) NULL," &
            " equipo VARCHAR(80) NULL," &
            " duracion_ms INT NULL," &
            " resultado ENUM('OK','ERROR') NOT NULL DEFAULT 'OK'," &
            " mensaje TEXT NULL," &
            " UNIQUE KEY uk_script (carpeta, archivo)" &
            ") ENGINE=InnoDB DEFAULT CHARSET=utf8mb4")
    End Sub

    Private Function AplicadosEn(ByVal cs As String) As HashSet(Of String)
        Dim h As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Try
            Dim d As DataTable = HubEmpresas.Consultar(cs, "SELECT CONCAT(carpeta,'/',archivo) AS k FROM tbl_bd_versiones WHERE resultado='OK'")
            For Each r As DataRow In d.Rows : h.Add(r("k").ToString()) : Next
        Catch
        End Try
        Return h
    End Function

    Private Sub Registrar(ByVal cs As String, ByVal s As ActualizadorEsquema.ScriptRemoto, ByVal resultado As String, ByVal duracion As Long, ByVal mensaje As String)
        Try
            HubEmpresas.EjecutarNoQuery(cs,
                "INSERT INTO tbl_bd_versiones (carpeta, archivo, aplicado_en, aplicado_por, equipo, duracion_ms, resultado, mensaje) VALUES (@c,@a,NOW(),@u,@e,@d,@r,@m) ON DUPLICATE KEY UPDATE aplicado_en=NOW(), aplicado_por=@u, equipo=@e, duracion_ms=@d, resultado=@r, mensaje=@m",
                New MySqlParameter("@c", s.Carpeta), New MySqlParameter("@a", s.Archivo),
                New MySqlParameter("@u", If(BDTools._usuarioLogueado, Environment.UserName)),
                New MySqlParameter("@e", Environment.MachineName),
                New MySqlParameter("@d", CInt(Math.Min(duracion, 2147483647))),
                New MySqlParameter("@r", resultado),
                New MySqlParameter("@m", If(mensaje, "")))
        Catch
        End Try
    End Sub

    Private Sub GuardarCfg(ByVal cs As String, ByVal clave As String, ByVal valor As String)
        Try
            HubEmpresas.EjecutarNoQuery(cs,
                "INSERT INTO tbl_config_apis_externas (clave, valor) VALUES (@c,@v) ON DUPLICATE KEY UPDATE valor=@v",
                New MySqlParameter("@c", clave), New MySqlParameter("@v", valor))
        Catch
        End Try
    End Sub

    ' ---- Lock global (serializa en todo el servidor sobre 'ralralio') -----
    Private Function TomarLockGlobal() As MySql.Data.MySqlClient.MySqlConnection
        Dim cn As MySql.Data.MySqlClient.MySqlConnection = Nothing
        Try
            cn = New MySql.Data.MySqlClient.MySqlConnection(HubEmpresas.CsPara("ralralio"))
            cn.Open()
            Using cmd As New MySql.Data.MySqlClient.MySqlCommand("SELECT GET_LOCK('ralralio_orquestador', 5)", cn)
                Dim o = cmd.ExecuteScalar()
                If o IsNot Nothing AndAlso Not IsDBNull(o) AndAlso Convert.ToInt64(o) = 1 Then Return cn
            End Using
            cn.Close()
        Catch
            Try : If cn IsNot Nothing Then cn.Dispose()
            Catch : End Try
        End Try
        Return Nothing
    End Function

    Private Sub SoltarLockGlobal(ByVal cn As MySql.Data.MySqlClient.MySqlConnection)
        Try
            If cn Is Nothing Then Return
            Using cmd As New MySql.Data.MySqlClient.MySqlCommand("SELECT RELEASE_LOCK('ralralio_orquestador')", cn)
                cmd.ExecuteScalar()
            End Using
            cn.Close()
        Catch
            Try : cn.Dispose() : Catch : End Try
        End Try
    End Sub

    ' ---- Repo: manifiesto y transporte --------------------------------------
    Private Function DescargarManifiesto(ByVal baseUrl As String, ByVal token As String) As List(Of ActualizadorEsquema.ScriptRemoto)
        Dim json As String = GetTexto(baseUrl & "?r=manifest", token)
        Dim jo = JObject.Parse(json)
        Dim arr = TryCast(jo("scripts"), JArray)
        Dim l As New List(Of ActualizadorEsquema.ScriptRemoto)
        If arr IsNot Nothing Then
            For Each t In arr
                Dim o As JObject = DirectCast(t, JObject)
                l.Add(New ActualizadorEsquema.ScriptRemoto With {
                      .Carpeta = CStr(o("carpeta")),
                      .Archivo = CStr(o("archivo")),
                      .Sha256 = If(o("sha256") Is Nothing, "", CStr(o("sha256"))),
                      .Bytes = If(o("bytes") Is Nothing, 0, CInt(o("bytes"))),
                      .Mensaje = If(o("mensaje") Is Nothing,
                                    "", CStr(o("mensaje")))})
            Next
        End If
        Return l
    End Function

    Private Sub EjecutarScriptCs(ByVal cs As String, ByVal sql As String)
        Using cn As New MySql.Data.MySqlClient.MySqlConnection(cs)
            cn.Open()
            Try : IdentidadSesion.Aplicar(cn) : Catch : End Try
            Dim sc As New MySql.Data.MySqlClient.MySqlScript(cn, sql)
            ActualizadorEsquema.EjecutarSaltandoYaEstaba(sc)
        End Using
    End Sub

    Private Function GetTexto(ByVal url As String, ByVal token As String) As String
        Using req As New HttpRequestMessage(HttpMethod.Get, url)
            If token.Length > 0 Then req.Headers.Authorization = New Headers.AuthenticationHeaderValue("Bearer", token)
            Dim resp As HttpResponseMessage = _http.SendAsync(req).GetAwaiter().GetResult()
            Dim texto As String = resp.Content.ReadAsStringAsync().GetAwaiter().GetResult()
            If Not resp.IsSuccessStatusCode Then Throw New Exception($"El repositorio respondió {CInt(resp.StatusCode)} {resp.ReasonPhrase}. {Left(texto, 200)}")
            Return texto
        End Using
    End Function

    ' Descarga un corrector y comprueba su contenido contra el sha256 publicado en el manifiesto.
    Private Function GetTextoVerificado(ByVal url As String, ByVal token As String, ByVal sha256 As String) As String
        Using req As New HttpRequestMessage(HttpMethod.Get, url)
            If token.Length > 0 Then req.Headers.Authorization = New Headers.AuthenticationHeaderValue("Bearer", token)
            Dim resp As HttpResponseMessage = _http.SendAsync(req).GetAwaiter().GetResult()
            Dim texto As String = resp.Content.ReadAsStringAsync().GetAwaiter().GetResult()
            If Not resp.IsSuccessStatusCode Then Throw New Exception($"El repositorio respondió {CInt(resp.StatusCode)} {resp.ReasonPhrase}. {Left(texto, 200)}")
            Dim esperado As String = If(sha256, "").Trim()
            If esperado.Length > 0 Then
                Dim datos As Byte() = resp.Content.ReadAsByteArrayAsync().GetAwaiter().GetResult()
                Dim calculado As String
                Using h As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
                    calculado = BitConverter.ToString(h.ComputeHash(datos)).Replace("-", "")
                End Using
                If Not calculado.Equals(esperado, StringComparison.OrdinalIgnoreCase) Then
                    Throw New Exception("El script descargado no coincide con el sha256 del manifiesto.")
                End If
            End If
            Return texto
        End Using
    End Function

    Private Structure ObjDef
        Public Tipo, Nombre, Ddl, SqlMode As String
    End Structure

End Module
