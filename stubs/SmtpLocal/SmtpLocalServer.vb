' Stands in for the company's outgoing mail server (SMTP submission on port 587): a small TcpListener
' on 127.0.0.1 that speaks the part of SMTP the program's mail code uses (EHLO/HELO, STARTTLS, AUTH
' LOGIN/PLAIN, MAIL, RCPT, DATA, RSET, NOOP, QUIT). It answers from what it receives: bad addresses,
' commands out of order and oversized messages are refused with the SMTP codes a real server gives,
' and every accepted message is kept, as sent, in an .eml file of its folder and in Recibidos.
Imports System
Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Authentication
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading

Namespace SmtpLocal

    ''' <summary>A message the server accepted.</summary>
    Public Class CorreoRecibido
        Public Property Remitente As String = ""
        Public Property Destinatarios As New List(Of String)
        Public Property Usuario As String = ""
        Public Property ConTls As Boolean
        Public Property Datos As String = ""
        Public Property Archivo As String = ""

        ''' <summary>A header of the message, with its RFC 2047 encoded words decoded.</summary>
        Public Function Cabecera(nombre As String) As String
            Dim m = Regex.Match(Datos, "^" & Regex.Escape(nombre) & ":[ \t]*(.*(?:\r\n[ \t].*)*)", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
            If Not m.Success Then Return ""
            Return Decodificar(Regex.Replace(m.Groups(1).Value, "\r\n[ \t]+", " ")).Trim()
        End Function

        ''' <summary>File names of the attachments (name= or filename= of each part).</summary>
        Public Function Adjuntos() As List(Of String)
            Dim r As New List(Of String)
            For Each m As Match In Regex.Matches(Datos, "filename\*?=""?([^"";\r\n]+)""?", RegexOptions.IgnoreCase)
                Dim n = Decodificar(m.Groups(1).Value.Trim())
                If Not r.Contains(n) Then r.Add(n)
            Next
            Return r
        End Function

        ''' <summary>The bytes of the attachment of that file name (its base64 part decoded), or Nothing.</summary>
        Public Function Adjunto(nombre As String) As Byte()
            For Each m As Match In Regex.Matches(Datos, "filename\*?=""?([^"";\r\n]+)""?", RegexOptions.IgnoreCase)
                If Decodificar(m.Groups(1).Value.Trim()) <> nombre Then Continue For
                Dim ini = Datos.IndexOf(vbCrLf & vbCrLf, m.Index)
                If ini < 0 Then Return Nothing
                Dim fin = Datos.IndexOf(vbCrLf & "--", ini)
                Dim cuerpo = Datos.Substring(ini + 4, If(fin < 0, Datos.Length, fin) - ini - 4)
                Return Convert.FromBase64String(Regex.Replace(cuerpo, "\s", ""))
            Next
            Return Nothing
        End Function

        Public Shared Function Decodificar(texto As String) As String
            Return Regex.Replace(texto, "=\?([^?]+)\?([BbQq])\?([^?]*)\?=",
                Function(m)
                    Dim enc As Encoding
                    Try : enc = Encoding.GetEncoding(m.Groups(1).Value) : Catch : enc = Encoding.UTF8 : End Try
                    If m.Groups(2).Value.ToUpperInvariant() = "B" Then Return enc.GetString(Convert.FromBase64String(m.Groups(3).Value))
                    Dim q = m.Groups(3).Value.Replace("_", " ")
                    Dim bytes As New List(Of Byte)
                    Dim i = 0
                    While i < q.Length
                        If q(i) = "="c AndAlso i + 2 < q.Length Then
                            bytes.Add(Convert.ToByte(q.Substring(i + 1, 2), 16)) : i += 3
                        Else
                            bytes.Add(CByte(AscW(q(i)) And &HFF)) : i += 1
                        End If
                    End While
                    Return enc.GetString(bytes.ToArray())
                End Function).Replace("?= =?", "")
        End Function
    End Class

    Public Class SmtpLocalServer
        Implements IDisposable

        Public Const TamanoMaximo As Integer = 25 * 1024 * 1024

        Private ReadOnly _listener As TcpListener
        Private ReadOnly _carpeta As String
        Private ReadOnly _certificado As X509Certificate2
        Private _activo As Boolean
        Private _contador As Integer

        ''' <summary>Every message accepted, in order.</summary>
        Public ReadOnly Property Recibidos As New List(Of CorreoRecibido)

        ''' <summary>The port it listens on (useful when started on port 0).</summary>
        Public ReadOnly Property Puerto As Integer
            Get
                Return CType(_listener.LocalEndpoint, IPEndPoint).Port
            End Get
        End Property

        Public Shared Function CarpetaPorDefecto() As String
            Dim d = Environment.GetEnvironmentVariable("RALRALIO_MAIL_DIR")
            If String.IsNullOrEmpty(d) Then d = Path.Combine(Path.GetTempPath(), "RalraLioMail")
            Return d
        End Function

        ''' <param name="certificadoPfx">PFX (no password) offered on STARTTLS; without it STARTTLS is not offered.</param>
        Public Sub New(puerto As Integer, carpeta As String, Optional certificadoPfx As String = Nothing)
            _listener = New TcpListener(IPAddress.Loopback, puerto)
            _carpeta = carpeta
            Directory.CreateDirectory(carpeta)
            If Not String.IsNullOrEmpty(certificadoPfx) AndAlso File.Exists(certificadoPfx) Then
                _certificado = New X509Certificate2(certificadoPfx, "", X509KeyStorageFlags.Exportable)
            End If
        End Sub

        ''' <summary>Makes, with openssl, a local certificate authority (its certificate is the .crt beside the
        ''' .pfx, the one a machine trusts) and the server certificate it signs for 127.0.0.1/localhost, kept
        ''' with its key in the .pfx.</summary>
        Public Shared Sub CrearCertificado(pfx As String)
            Dim dir = Path.GetDirectoryName(Path.GetFullPath(pfx))
            Directory.CreateDirectory(dir)
            Dim ca = Path.ChangeExtension(pfx, ".crt"), caKey = Path.Combine(dir, "smtp-local-ca.key")
            Dim key = Path.Combine(dir, "smtp-local.key"), csr = Path.Combine(dir, "smtp-local.csr")
            Dim crt = Path.Combine(dir, "smtp-local-servidor.crt"), ext = Path.Combine(dir, "smtp-local.ext")
            File.WriteAllText(ext, "basicConstraints=CA:FALSE" & vbLf & "keyUsage=digitalSignature,keyEncipherment" & vbLf &
                              "extendedKeyUsage=serverAuth" & vbLf & "subjectAltName=IP:127.0.0.1,DNS:127.0.0.1,DNS:localhost" & vbLf)
            Openssl($"req -x509 -newkey rsa:2048 -nodes -days 3650 -subj ""/CN=SmtpLocal CA"" -keyout ""{caKey}"" -out ""{ca}""")
            Openssl($"req -newkey rsa:2048 -nodes -subj /CN=127.0.0.1 -keyout ""{key}"" -out ""{csr}""")
            Openssl($"x509 -req -in ""{csr}"" -CA ""{ca}"" -CAkey ""{caKey}"" -set_serial {DateTime.UtcNow.Ticks} -days 3650 -extfile ""{ext}"" -out ""{crt}""")
            Openssl($"pkcs12 -export -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1 -in ""{crt}"" -inkey ""{key}"" -certfile ""{ca}"" -out ""{pfx}"" -passout pass:")
        End Sub

        Private Shared Sub Openssl(args As String)
            Using p = Process.Start(New ProcessStartInfo("openssl", args) With {.UseShellExecute = False, .RedirectStandardError = True})
                Dim err = p.StandardError.ReadToEnd()
                p.WaitForExit()
                If p.ExitCode <> 0 Then Throw New InvalidOperationException("openssl: " & err)
            End Using
        End Sub

        Public Sub Start()
            _listener.Start()
            _activo = True
            Dim t As New Thread(AddressOf Aceptar) With {.IsBackground = True}
            t.Start()
        End Sub

        Public Sub [Stop]()
            _activo = False
            Try : _listener.Stop() : Catch : End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            [Stop]()
        End Sub

        Private Sub Aceptar()
            While _activo
                Try
                    Dim c = _listener.AcceptTcpClient()
                    Dim t As New Thread(Sub() Atender(c)) With {.IsBackground = True}
                    t.Start()
                Catch
                    If Not _activo Then Return
                End Try
            End While
        End Sub

        Private Class Sesion
            Public Flujo As Stream
            Public Lector As StreamReader
            Public Saludo As String = ""
            Public Remitente As String = Nothing
            Public Destinatarios As New List(Of String)
            Public Usuario As String = ""
            Public ConTls As Boolean

            Public Sub Usar(s As Stream)
                Flujo = s
                Lector = New StreamReader(s, New UTF8Encoding(False), False, 1)
            End Sub

            Public Sub Responder(linea As String)
                Dim b = Encoding.UTF8.GetBytes(linea & vbCrLf)
                Flujo.Write(b, 0, b.Length)
                Flujo.Flush()
            End Sub

            Public Sub Reiniciar()
                Remitente = Nothing
                Destinatarios.Clear()
            End Sub
        End Class

        Private Shared ReadOnly Direccion As New Regex("^<?\s*([^<>\s@]+@[^<>\s@]+\.[^<>\s@]+|)\s*>?(\s+.*)?$")

        Private Shared Function Extraer(argumento As String, ByRef direccionOk As String) As Boolean
            Dim m = Direccion.Match(argumento.Trim())
            direccionOk = If(m.Success, m.Groups(1).Value, "")
            Return m.Success
        End Function

        Private Sub Atender(cliente As TcpClient)
            Using cliente
                Dim s As New Sesion()
                Try
                    s.Usar(cliente.GetStream())
                    s.Responder("220 127.0.0.1 ESMTP SmtpLocal listo")
                    Do
                        Dim linea = s.Lector.ReadLine()
                        If linea Is Nothing Then Exit Do
                        Dim verbo = linea.Split(" "c)(0).ToUpperInvariant()
                        Dim arg = If(linea.Length > verbo.Length, linea.Substring(verbo.Length).Trim(), "")
                        Select Case verbo
                            Case "EHLO"
                                If arg.Length = 0 Then s.Responder("501 5.5.4 EHLO necesita el nombre del cliente") : Continue Do
                                s.Saludo = arg : s.Reiniciar()
                                s.Responder("250-127.0.0.1 saluda a " & arg)
                                s.Responder("250-SIZE " & TamanoMaximo)
                                s.Responder("250-8BITMIME")
                                If _certificado IsNot Nothing AndAlso Not s.ConTls Then s.Responder("250-STARTTLS")
                                s.Responder("250 AUTH LOGIN PLAIN")
                            Case "HELO"
                                If arg.Length = 0 Then s.Responder("501 5.5.4 HELO necesita el nombre del cliente") : Continue Do
                                s.Saludo = arg : s.Reiniciar()
                                s.Responder("250 127.0.0.1 saluda a " & arg)
                            Case "STARTTLS"
                                If _certificado Is Nothing OrElse s.ConTls Then s.Responder("454 4.7.0 TLS no disponible") : Continue Do
                                s.Responder("220 2.0.0 Listo para TLS")
                                Dim ssl As New SslStream(cliente.GetStream(), False)
                                ssl.AuthenticateAsServer(_certificado, False, SslProtocols.Tls12 Or SslProtocols.Tls11 Or SslProtocols.Tls, False)
                                s.Usar(ssl) : s.ConTls = True : s.Saludo = "" : s.Reiniciar()
                            Case "AUTH"
                                Autenticar(s, arg)
                            Case "MAIL"
                                Dim dir As String = Nothing
                                ' MAIL is accepted after a greeting alone, with or without AUTH,
                                ' whereas a real submission server on port 587 normally answers
                                ' 530 until the client has authenticated.
                                If s.Saludo.Length = 0 Then s.Responder("503 5.5.1 Primero EHLO o HELO") : Continue Do
                                If s.Remitente IsNot Nothing Then s.Responder("503 5.5.1 Ya hay un remitente") : Continue Do
                                If Not arg.ToUpperInvariant().StartsWith("FROM:") OrElse Not Extraer(arg.Substring(5), dir) Then
                                    s.Responder("501 5.1.7 Direccion de remitente no valida: " & arg) : Continue Do
                                End If
                                Dim tam = Regex.Match(arg, "SIZE=(\d+)", RegexOptions.IgnoreCase)
                                If tam.Success AndAlso CLng(tam.Groups(1).Value) > TamanoMaximo Then s.Responder("552 5.3.4 Mensaje demasiado grande") : Continue Do
                                s.Remitente = dir
                                s.Responder("250 2.1.0 Remitente <" & dir & "> aceptado")
                            Case "RCPT"
                                Dim dir As String = Nothing
                                If s.Remitente Is Nothing Then s.Responder("503 5.5.1 Primero MAIL FROM") : Continue Do
                                If Not arg.ToUpperInvariant().StartsWith("TO:") OrElse Not Extraer(arg.Substring(3), dir) OrElse dir.Length = 0 Then
                                    s.Responder("501 5.1.3 Direccion de destinatario no valida: " & arg) : Continue Do
                                End If
                                s.Destinatarios.Add(dir)
                                s.Responder("250 2.1.5 Destinatario <" & dir & "> aceptado")
                            Case "DATA"
                                If s.Destinatarios.Count = 0 Then s.Responder("503 5.5.1 Primero RCPT TO") : Continue Do
                                s.Responder("354 Envie el mensaje; termine con <CRLF>.<CRLF>")
                                Dim sb As New StringBuilder()
                                Do
                                    Dim l = s.Lector.ReadLine()
                                    If l Is Nothing OrElse l = "." Then Exit Do
                                    If l.StartsWith("..") Then l = l.Substring(1)
                                    sb.Append(l).Append(vbCrLf)
                                Loop
                                If sb.Length > TamanoMaximo Then
                                    s.Responder("552 5.3.4 Mensaje demasiado grande") : s.Reiniciar() : Continue Do
                                End If
                                ' The message is only written to the folder and added to
                                ' Recibidos; it is never relayed to its recipients, as a real mail
                                ' server would do.
                                Dim c = Guardar(s, sb.ToString())
                                s.Responder($"250 2.0.0 Aceptado como {Path.GetFileNameWithoutExtension(c.Archivo)} ({sb.Length} bytes, {c.Destinatarios.Count} destinatario(s))")
                                s.Reiniciar()
                            Case "RSET"
                                s.Reiniciar() : s.Responder("250 2.0.0 Reiniciado")
                            Case "NOOP"
                                s.Responder("250 2.0.0 OK")
                            Case "QUIT"
                                s.Responder("221 2.0.0 Adios")
                                Exit Do
                            Case Else
                                s.Responder("500 5.5.2 Comando no reconocido: " & verbo)
                        End Select
                    Loop
                Catch
                End Try
            End Using
        End Sub

        Private Shared Sub Autenticar(s As Sesion, arg As String)
            Dim partes = arg.Split(" "c)
            Select Case partes(0).ToUpperInvariant()
                Case "PLAIN"
                    Dim datos = If(partes.Length > 1, partes(1), "")
                    If datos.Length = 0 Then
                        s.Responder("334 ")
                        datos = s.Lector.ReadLine()
                    End If
                    ' Only the user name, the second NUL-separated field, is kept; the password
                    ' field is ignored and any pair gets 235, where a real server checks it and
                    ' answers 535 on failure.
                    Dim campos = Encoding.UTF8.GetString(Convert.FromBase64String(datos)).Split(ChrW(0))
                    s.Usuario = If(campos.Length > 1, campos(1), "")
                    s.Responder("235 2.7.0 Autenticado " & s.Usuario)
                Case "LOGIN"
                    Dim usuario As String
                    If partes.Length > 1 Then
                        usuario = partes(1)
                    Else
                        s.Responder("334 VXNlcm5hbWU6")
                        usuario = s.Lector.ReadLine()
                    End If
                    s.Responder("334 UGFzc3dvcmQ6")
                    ' The password line is read and discarded, so every LOGIN succeeds, unlike a
                    ' real server, which verifies the credentials.
                    s.Lector.ReadLine()
                    s.Usuario = Encoding.UTF8.GetString(Convert.FromBase64String(If(usuario, "")))
                    s.Responder("235 2.7.0 Autenticado " & s.Usuario)
                Case Else
                    s.Responder("504 5.5.4 Mecanismo no soportado: " & partes(0))
            End Select
        End Sub

        Private Function Guardar(s As Sesion, datos As String) As CorreoRecibido
            Dim n = Interlocked.Increment(_contador)
            Dim c As New CorreoRecibido With {.Remitente = s.Remitente, .Usuario = s.Usuario, .ConTls = s.ConTls, .Datos = datos,
                .Archivo = Path.Combine(_carpeta, Now.ToString("yyyyMMdd-HHmmss") & "-" & n.ToString("0000") & ".eml")}
            c.Destinatarios.AddRange(s.Destinatarios)
            File.WriteAllText(c.Archivo, "X-Remitente: " & s.Remitente & vbCrLf & "X-Destinatarios: " & String.Join(", ", s.Destinatarios) & vbCrLf & datos)
            SyncLock Recibidos
                Recibidos.Add(c)
            End SyncLock
            Return c
        End Function

    End Class

End Namespace
