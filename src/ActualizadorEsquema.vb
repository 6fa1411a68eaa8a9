Imports MySql.Data.MySqlClient
Imports System.Net.Http
Imports System.Security.Cryptography
Imports Newtonsoft.Json.Linq

''' <summary>Actualización diferencial del esquema MySQL de los CLIENTES, vía la web.
''' La web entrega un manifest con la lista de scripts SQL (carpeta, archivo, SHA‑256) y este
''' módulo descarga y aplica los que aún no están registrados como aplicados en la tabla de versiones.
'''
''' Cada instalación lleva registrado su propio historial de versiones. Los <c>CREATE</c>/<c>ALTER</c>
''' repetidos fallan contra MySQL y se consideran «ya aplicados».</summary>
Public Module ActualizadorEsquema

    Private ReadOnly _http As New HttpClient() With {.Timeout = TimeSpan.FromSeconds(60)}

    ''' <summary>Un script remoto tal como lo declara el manifest de la API.</summary>
    Public Class ScriptRemoto
        Public Property Carpeta As String
        Public Property Archivo As String
        Public Property Sha256 As String
        Public Property Bytes As Integer
        Public Property Mensaje As String
        ''' <summary>Clave única estable (carpeta/archivo) usada en la tabla de versiones.</summary>
        Public ReadOnly Property Clave As String
            Get
                Return Carpeta & "/" & Archivo
            End Get
        End Property
    End Class

    ''' <summary>Resultado de aplicar (o no) un script.</summary>
    Public Class ResultadoScript
        Public Property Script As ScriptRemoto
        Public Property Estado As EstadoAplicacion
        Public Property Mensaje As String
        Public Property DuracionMs As Long
    End Class

    Public Enum EstadoAplicacion
        OK
        YaEstaba      ' El efecto del script ya estaba en la base.
        Omitido       ' El objetivo no existe (módulo no instalado).
        Fallo
    End Enum

    Private Function LeerConfig(clave As String) As String
        Try
            Dim v = DatabaseHelper.ExecuteScalar(
                "SELECT valor FROM tbl_config_apis_externas WHERE clave=@c LIMIT 1",
                MySqlParameterHelper.CreateParameter("@c", clave))
            Return If(v IsNot Nothing AndAlso Not IsDBNull(v), v.ToString().Trim(), "")
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>True cuando este cliente ya tiene configurado contra qué repositorio sincronizarse.
    ''' Sin URL configurada no tiene sentido entrar en el menú ni intentar la descarga.</summary>
    Public Function EstaConfigurado() As Boolean
        Return LeerConfig("schema_repo_url").Length > 0
    End Function

    Public Function BuscarPendientes() As List(Of ScriptRemoto)
        Dim url = LeerConfig("schema_repo_url")
        If url.Length = 0 Then Throw New Exception("No está configurada la URL del repositorio de esquema (schema_repo_url).")
        Dim token = LeerConfig("schema_repo_token")
        Dim json = GetTexto(url & "?r=manifest", token)
        Dim doc = JObject.Parse(json)
        Dim arr = TryCast(doc("scripts"), JArray)
        Dim remotos As New List(Of ScriptRemoto)
        If arr IsNot Nothing Then
            For Each t In arr
                Dim o = CType(t, JObject)
                remotos.Add(New ScriptRemoto With {
                    .Carpeta = CStr(o("carpeta")),
                    .Archivo = CStr(o("archivo")),
                    .Sha256 = If(o("sha256") Is Nothing, "", CStr(o("sha256"))),
                    .Bytes = If(o("bytes") Is Nothing, 0, CInt(o("bytes"))),
                    .Mensaje = If(o("mensaje") Is Nothing, "", CStr(o("mensaje")))
                })
            Next
        End If
        Dim aplicados = LeerAplicados()
        Return remotos _
            .Where(Function(s) Not aplicados.Contains(s.Clave)) _
            .OrderBy(Function(s) s.Carpeta) _
            .ThenBy(Function(s) s.Archivo) _
            .ToList()
    End Function

    ''' <summary>Lee las versiones aplicadas más recientes para auditoría desde el sistema.</summary>
    Public Function LeerRecientes(Optional maximo As Integer = 60) As List(Of VersionAplicada)
        Dim lista As New List(Of VersionAplicada)()
        Try
            Dim dt = DatabaseHelper.ExecuteQuery(
                "SELECT carpeta, archivo, aplicado_en, aplicado_por, equipo, resultado, mensaje " &
                "FROM tbl_bd_versiones ORDER BY aplicado_en DESC, id DESC LIMIT " & Math.Max(1, maximo))
            For Each dr As DataRow In dt.Rows
                lista.Add(New VersionAplicada With {
                    .Fecha = Convert.ToDateTime(dr("aplicado_en")),
                    .Carpeta = dr("carpeta").ToString(),
                    .Archivo = dr("archivo").ToString(),
                    .Resultado = dr("resultado").ToString(),
                    .Por = If(IsDBNull(dr("aplicado_por")), "", dr("aplicado_por").ToString()),
                    .Equipo = If(IsDBNull(dr("equipo")), "", dr("equipo").ToString()),
                    .Mensaje = If(IsDBNull(dr("mensaje")), "", dr("mensaje").ToString())
                })
            Next
        Catch
        End Try
        Return lista
    End Function

    ''' <summary>Registro de un script ya aplicado, tal como se leyó de <c>tbl_bd_versiones</c>.</summary>
    Public Class VersionAplicada
        Public Property Fecha As DateTime
        Public Property Carpeta As String
        Public Property Archivo As String
        Public Property Resultado As String
        Public Property Por As String
        Public Property Equipo As String
        Public Property Mensaje As String
    End Class

    Private Function LeerAplicados() As HashSet(Of String)
        Dim res As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Try
            AsegurarTablaVersiones()
            Dim dt = DatabaseHelper.ExecuteQuery(
                "SELECT CONCAT(carpeta,'/',archivo) AS k FROM tbl_bd_versiones WHERE resultado='OK'")
            For Each dr As DataRow In dt.Rows
                res.Add(dr("k").ToString())
            Next
        Catch
        End Try
        Return res
    End Function

    Private Sub AsegurarTablaVersiones()
        DatabaseHelper.ExecuteNonQuery(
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

    ''' <summary>Descarga y ejecuta los scripts pendientes, uno por uno. Se detiene en el primer
    ''' error real (los «ya existe» / «columna duplicada» se tratan como éxito y siguen). Quien
    ''' llame debe haber hecho copia previa si así lo decide; el actualizador no la crea.</summary>
    Public Function AplicarPendientes(pendientes As List(Of ScriptRemoto),
                                      Optional progreso As Action(Of String) = Nothing) _
                                      As List(Of ResultadoScript)
        Dim res As New List(Of ResultadoScript)()
        Dim url = LeerConfig("schema_repo_url")
        Dim token = LeerConfig("schema_repo_token")
        AsegurarTablaVersiones()
        For Each s In pendientes
            progreso?.Invoke($"Aplicando {s.Clave}…")
            Dim r As New ResultadoScript With {.Script = s}
            Dim sw As Stopwatch = Stopwatch.StartNew()
            Try
                Dim sql = GetScript(url & $"?r=script&carpeta={Uri.EscapeDataString(s.Carpeta)}&archivo={Uri.EscapeDataString(s.Archivo)}", token, s.Sha256)
                If sql Is Nothing OrElse sql.Trim().Length = 0 Then
                    Throw New Exception("El repositorio devolvió un script vacío.")
                End If
                EjecutarScript(sql)
                sw.Stop()
                r.Estado = EstadoAplicacion.OK
                r.DuracionMs = sw.ElapsedMilliseconds
                Registrar(s, "OK", r.DuracionMs, s.Mensaje)
            Catch ex As MySqlException
                sw.Stop()
                Select Case ex.Number
                    ' Errores tratados como «ya estaba»: el efecto ya está en el destino
                    '     1022 clave duplicada
                    '     1050 tabla ya existe
                    '     1060 columna duplicada
                    '     1061 índice duplicado
                    '     1826 constraint FK duplicada
                    Case 1022, 1050, 1060, 1061, 1826
                        r.Estado = EstadoAplicacion.YaEstaba
                        r.Mensaje = "Ya estaba: " & ex.Message
                        Registrar(s, "OK", sw.ElapsedMilliseconds, "YA ESTABA: " & ex.Message)
                    Case 1146 ' La tabla objetivo no existe (módulo no instalado aún)
                        r.Estado = EstadoAplicacion.Omitido
                        r.Mensaje = "Omitido (módulo no instalado): " & ex.Message
                        Registrar(s, "OK", sw.ElapsedMilliseconds, "OMITIDO: " & ex.Message)
                    Case Else
                        r.Estado = EstadoAplicacion.Fallo
                        r.Mensaje = ex.Message
                        Registrar(s, "ERROR", sw.ElapsedMilliseconds, ex.Message)
                        res.Add(r)
                        Exit For ' No seguimos con el resto si uno real falla.
                End Select
            Catch ex As Exception
                sw.Stop()
                r.Estado = EstadoAplicacion.Fallo
                r.Mensaje = ex.Message
                Registrar(s, "ERROR", sw.ElapsedMilliseconds, ex.Message)
                res.Add(r)
                Exit For
            End Try
            res.Add(r)
        Next
        Return res
    End Function

    Private Sub EjecutarScript(sql As String)
        Using con As New MySqlConnection(DatabaseHelper.ConnectionString)
            con.Open()
            Try
                IdentidadSesion.Aplicar(con)
            Catch
            End Try
            EjecutarSaltandoYaEstaba(New MySqlScript(con, sql))
        End Using
    End Sub

    ''' <summary>A «ya existe» error skips only its statement; the rest of the script still runs,
    ''' and the first such error is raised at the end so the caller records it as «ya estaba».</summary>
    Friend Sub EjecutarSaltandoYaEstaba(sc As MySqlScript)
        Dim yaEstaba As MySqlException = Nothing
        AddHandler sc.Error, Sub(sender As Object, e As MySqlScriptErrorEventArgs)
                                 Dim mex = TryCast(e.Exception, MySqlException)
                                 If mex IsNot Nothing AndAlso {1022, 1050, 1060, 1061, 1826}.Contains(mex.Number) Then
                                     If yaEstaba Is Nothing Then yaEstaba = mex
                                     e.Ignore = True
                                 End If
                             End Sub
        sc.Execute()
        If yaEstaba IsNot Nothing Then Throw yaEstaba
    End Sub

    Private Sub Registrar(s As ScriptRemoto, resultado As String, duracion As Long, mensaje As String)
        Try
            DatabaseHelper.ExecuteNonQuery(
                "INSERT INTO tbl_bd_versiones (carpeta, archivo, aplicado_en, aplicado_por, equipo, duracion_ms, resultado, mensaje) " &
                "VALUES (@c, @a, NOW(), @u, @e, @d, @r, @m) " &
                "ON DUPLICATE KEY UPDATE aplicado_en=NOW(), aplicado_por=@u, equipo=@e, duracion_ms=@d, resultado=@r, mensaje=@m",
                MySqlParameterHelper.CreateParameter("@c", s.Carpeta),
                MySqlParameterHelper.CreateParameter("@a", s.Archivo),
                MySqlParameterHelper.CreateParameter("@u", If(BDTools._usuarioLogueado, Environment.UserName)),
                MySqlParameterHelper.CreateParameter("@e", Environment.MachineName),
                MySqlParameterHelper.CreateParameter("@d", CInt(Math.Min(duracion, Integer.MaxValue))),
                MySqlParameterHelper.CreateParameter("@r", resultado),
                MySqlParameterHelper.CreateParameter("@m", If(mensaje, "")))
        Catch
        End Try
    End Sub

    Private Function GetTexto(url As String, token As String) As String
        Using req As New HttpRequestMessage(HttpMethod.Get, url)
            If token.Length > 0 Then
                req.Headers.Authorization = New System.Net.Http.Headers.AuthenticationHeaderValue("Bearer", token)
            End If
            Dim resp = _http.SendAsync(req).GetAwaiter().GetResult()
            Dim cuerpo = resp.Content.ReadAsStringAsync().GetAwaiter().GetResult()
            If Not resp.IsSuccessStatusCode Then
                Throw New Exception($"El repositorio respondió {CInt(resp.StatusCode)} {resp.ReasonPhrase}. {Left(cuerpo, 200)}")
            End If
            Return cuerpo
        End Using
    End Function

    Private Function GetScript(url As String, token As String, sha256Esperado As String) As String
        Using req As New HttpRequestMessage(HttpMethod.Get, url)
            If token.Length > 0 Then
                req.Headers.Authorization = New System.Net.Http.Headers.AuthenticationHeaderValue("Bearer", token)
            End If
            Dim resp = _http.SendAsync(req).GetAwaiter().GetResult()
            Dim bytes = resp.Content.ReadAsByteArrayAsync().GetAwaiter().GetResult()
            Dim cuerpo = resp.Content.ReadAsStringAsync().GetAwaiter().GetResult()
            If Not resp.IsSuccessStatusCode Then
                Throw New Exception($"El repositorio respondió {CInt(resp.StatusCode)} {resp.ReasonPhrase}. {Left(cuerpo, 200)}")
            End If
            Dim esperado = If(sha256Esperado, "").Trim()
            If esperado.Length > 0 Then
                Dim obtenido As String
                Using sha = SHA256.Create()
                    obtenido = BitConverter.ToString(sha.ComputeHash(bytes)).Replace("-", "")
                End Using
                If Not String.Equals(obtenido, esperado, StringComparison.OrdinalIgnoreCase) Then
                    Throw New Exception("El SHA-256 del script descargado no coincide con el del manifest.")
                End If
            End If
            Return cuerpo
        End Using
    End Function

    Private Function UnirUrl(baseUrl As String, ruta As String) As String
        Return baseUrl.TrimEnd("/"c) & "/" & ruta.TrimStart("/"c)
    End Function

End Module
