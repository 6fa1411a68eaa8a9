' Stands in for the program's update web site, which can't be reached from here. A small
' HttpListener on 127.0.0.1 that publishes what lies in two folders:
'   GET <prefix>esquema?r=manifest
'       the schema scripts under the repository folder, one per file <carpeta>/<archivo...>:
'       {"scripts":[{"carpeta","archivo","sha256","bytes","mensaje"}]}; mensaje is the script's
'       first line when it is a "-- " comment (what ActualizadorEsquema / OrquestadorEsquema read).
'   GET <prefix>esquema?r=script&carpeta=..&archivo=..
'       the script itself, byte for byte (404 if it is not published, 400 on a bad path).
'   GET <prefix>app/version.json
'       the newest release in the app folder (files RalraLioSetup-<version>.exe):
'       {"version","url","sha256","bytes","notas","obligatoria"} (what ActualizadorApp reads);
'       notas from <setup>.txt and obligatoria when <setup>.obligatoria exists; 404 with none.
'   GET <prefix>app/<file>
'       the release file.
' With a token, the schema repository answers 401 unless the request carries
' "Authorization: Bearer <token>", as the real site does.
Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.Linq
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text

Namespace ActualizacionesRepo

    Public Class ActualizacionesRepoServer
        Implements IDisposable

        Private Const PREFIJO_SETUP As String = "RalraLioSetup-"

        Private ReadOnly _listener As New HttpListener()
        Private ReadOnly _raizRepo As String
        Private ReadOnly _raizApp As String
        Private ReadOnly _token As String

        Public Sub New(prefijo As String, raizRepo As String, raizApp As String, Optional token As String = "")
            _listener.Prefixes.Add(prefijo)
            _raizRepo = Path.GetFullPath(raizRepo)
            _raizApp = Path.GetFullPath(raizApp)
            _token = If(token, "")
        End Sub

        Public Sub Start()
            _listener.Start()
            _listener.BeginGetContext(AddressOf Atender, Nothing)
        End Sub

        Private Sub Atender(ar As IAsyncResult)
            Dim ctx As HttpListenerContext
            Try
                ctx = _listener.EndGetContext(ar)
            Catch
                Return
            End Try
            Try
                _listener.BeginGetContext(AddressOf Atender, Nothing)
            Catch
            End Try
            Try
                Dim r = Responder(ctx.Request)
                ctx.Response.StatusCode = r.Estado
                ctx.Response.ContentType = r.Tipo
                ctx.Response.ContentLength64 = r.Cuerpo.Length
                ctx.Response.OutputStream.Write(r.Cuerpo, 0, r.Cuerpo.Length)
            Catch
                Try
                    ctx.Response.StatusCode = 500
                Catch
                End Try
            Finally
                Try
                    ctx.Response.Close()
                Catch
                End Try
            End Try
        End Sub

        Private Function Responder(req As HttpListenerRequest) As (Estado As Integer, Tipo As String, Cuerpo As Byte())
            Dim ruta As String = req.Url.AbsolutePath.TrimEnd("/"c)
            If ruta.Equals("/esquema", StringComparison.OrdinalIgnoreCase) Then
                If _token.Length > 0 AndAlso Not String.Equals(req.Headers("Authorization"), "Bearer " & _token, StringComparison.Ordinal) Then
                    Return Texto(401, "Token del repositorio ausente o no válido.")
                End If
                Select Case LCase(If(req.QueryString("r"), ""))
                    Case "manifest"
                        Return Json(200, Manifiesto())
                    Case "script"
                        Dim archivo As String = RutaSegura(_raizRepo, req.QueryString("carpeta"), req.QueryString("archivo"))
                        If archivo Is Nothing Then Return Texto(400, "carpeta/archivo no válidos.")
                        If Not File.Exists(archivo) Then Return Texto(404, "No existe el script " & req.QueryString("carpeta") & "/" & req.QueryString("archivo") & ".")
                        Return (200, "application/sql; charset=utf-8", File.ReadAllBytes(archivo))
                    Case Else
                        Return Texto(400, "Parámetro r desconocido (manifest | script).")
                End Select
            End If
            If ruta.Equals("/app/version.json", StringComparison.OrdinalIgnoreCase) Then
                Dim setup As String = UltimaVersion()
                If setup Is Nothing Then Return Texto(404, "No hay ninguna versión publicada.")
                Return Json(200, VersionJson(setup))
            End If
            If ruta.StartsWith("/app/", StringComparison.OrdinalIgnoreCase) Then
                Dim archivo As String = RutaSegura(_raizApp, Uri.UnescapeDataString(ruta.Substring(5)))
                If archivo Is Nothing OrElse Not File.Exists(archivo) Then Return Texto(404, "No existe " & ruta & ".")
                Return (200, "application/octet-stream", File.ReadAllBytes(archivo))
            End If
            Return Texto(404, "Ruta desconocida: " & ruta)
        End Function

        ''' <summary>Every file of the repository, grouped by its first folder (the carpeta).</summary>
        Private Function Manifiesto() As String
            Dim sb As New StringBuilder("{""scripts"":[")
            Dim primero As Boolean = True
            If Directory.Exists(_raizRepo) Then
                For Each dirCarpeta In Directory.GetDirectories(_raizRepo).OrderBy(Function(d) d, StringComparer.Ordinal)
                    Dim carpeta As String = Path.GetFileName(dirCarpeta)
                    For Each f In Directory.GetFiles(dirCarpeta, "*", SearchOption.AllDirectories).OrderBy(Function(x) x, StringComparer.Ordinal)
                        Dim archivo As String = f.Substring(dirCarpeta.Length + 1).Replace(Path.DirectorySeparatorChar, "/"c)
                        Dim bytes As Byte() = File.ReadAllBytes(f)
                        If Not primero Then sb.Append(","c)
                        primero = False
                        sb.Append("{""carpeta"":").Append(Cadena(carpeta)) _
                          .Append(",""archivo"":").Append(Cadena(archivo)) _
                          .Append(",""sha256"":").Append(Cadena(HashSha256(bytes))) _
                          .Append(",""bytes"":").Append(bytes.Length) _
                          .Append(",""mensaje"":").Append(Cadena(PrimerComentario(bytes))).Append("}"c)
                    Next
                Next
            End If
            Return sb.Append("]}").ToString()
        End Function

        ''' <summary>The release file with the highest version number, or Nothing.</summary>
        Private Function UltimaVersion() As String
            If Not Directory.Exists(_raizApp) Then Return Nothing
            Dim mejor As String = Nothing
            Dim mejorVer As Version = Nothing
            For Each f In Directory.GetFiles(_raizApp, PREFIJO_SETUP & "*.exe")
                Dim v As Version = Nothing
                If Not Version.TryParse(VersionDe(f), v) Then Continue For
                If mejorVer Is Nothing OrElse v > mejorVer Then mejor = f : mejorVer = v
            Next
            Return mejor
        End Function

        Private Shared Function VersionDe(archivo As String) As String
            Dim n As String = Path.GetFileNameWithoutExtension(archivo)
            Return n.Substring(PREFIJO_SETUP.Length)
        End Function

        Private Function VersionJson(setup As String) As String
            Dim bytes As Byte() = File.ReadAllBytes(setup)
            Dim notas As String = If(File.Exists(setup & ".txt"), File.ReadAllText(setup & ".txt").Trim(), "")
            Return "{""version"":" & Cadena(VersionDe(setup)) &
                   ",""url"":" & Cadena(Path.GetFileName(setup)) &
                   ",""sha256"":" & Cadena(HashSha256(bytes)) &
                   ",""bytes"":" & bytes.Length &
                   ",""notas"":" & Cadena(notas) &
                   ",""obligatoria"":" & If(File.Exists(setup & ".obligatoria"), "true", "false") & "}"
        End Function

        ''' <summary>A path inside raiz built from the parts, or Nothing when a part is empty or leaves it.</summary>
        Private Shared Function RutaSegura(raiz As String, ParamArray partes As String()) As String
            For Each p In partes
                If String.IsNullOrWhiteSpace(p) Then Return Nothing
            Next
            Dim completa As String = Path.GetFullPath(Path.Combine(raiz, String.Join("/", partes)))
            If Not completa.StartsWith(raiz & Path.DirectorySeparatorChar, StringComparison.Ordinal) Then Return Nothing
            Return completa
        End Function

        Private Shared Function PrimerComentario(bytes As Byte()) As String
            Dim texto As String = Encoding.UTF8.GetString(bytes).TrimStart(ChrW(&HFEFF))
            Dim linea As String = texto.Split({vbLf}, 2, StringSplitOptions.None)(0).Trim()
            Return If(linea.StartsWith("--"), linea.Substring(2).Trim(), "")
        End Function

        Private Shared Function HashSha256(bytes As Byte()) As String
            Using h = Security.Cryptography.SHA256.Create()
                Return BitConverter.ToString(h.ComputeHash(bytes)).Replace("-", "").ToLowerInvariant()
            End Using
        End Function

        Private Shared Function Cadena(s As String) As String
            Dim sb As New StringBuilder("""")
            For Each c As Char In If(s, "")
                Select Case c
                    Case """"c : sb.Append("\""")
                    Case "\"c : sb.Append("\\")
                    Case ChrW(10) : sb.Append("\n")
                    Case ChrW(13) : sb.Append("\r")
                    Case ChrW(9) : sb.Append("\t")
                    Case Else
                        If AscW(c) < 32 Then sb.Append("\u" & AscW(c).ToString("x4")) Else sb.Append(c)
                End Select
            Next
            Return sb.Append(""""c).ToString()
        End Function

        Private Shared Function Json(estado As Integer, cuerpo As String) As (Integer, String, Byte())
            Return (estado, "application/json; charset=utf-8", Encoding.UTF8.GetBytes(cuerpo))
        End Function

        Private Shared Function Texto(estado As Integer, cuerpo As String) As (Integer, String, Byte())
            Return (estado, "text/plain; charset=utf-8", Encoding.UTF8.GetBytes(cuerpo))
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Try
                _listener.Stop()
                _listener.Close()
            Catch
            End Try
        End Sub

    End Class

End Namespace
