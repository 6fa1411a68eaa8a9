' Stands in for the outside WhatsApp notice API and its CRM. A small HttpListener on 127.0.0.1 that
' answers from what it receives:
'   POST /api/avisos                  a notice {"telefono","nombre","ticket"} with the key in X-Api-Key (or
'                                     the header named by the caller): 401 on a wrong key, 400 on a body
'                                     that is not JSON, ok=false for a number that is not a Peruvian
'                                     mobile, duplicado=true for the same phone and ticket on the same
'                                     day, 429 past 20 notices a minute, else ok=true.
'   POST /api/entrante                a customer's reply {"telefono","texto"} (what WhatsApp would deliver).
'   POST /api/asignar                 an agent takes a chat {"telefono","agente"}.
'   GET  /crm-app/api/chats.php?accion=resumen   the CRM summary (key in X-Api-Key): open chats, chats
'                                     whose last word is the customer's, chats with no agent.
'   GET  /crm-app/admin/crm_bandeja.php          the CRM inbox page (HTML) of those chats.
' Every notice and reply is kept in Mensajes.
Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.Linq
Imports System.Net
Imports System.Text
Imports System.Web
Imports System.Web.Script.Serialization

Namespace WhatsAppApi

    Public Class MensajeWhatsApp
        Public Property Fecha As DateTime
        Public Property Telefono As String = ""
        Public Property Nombre As String = ""
        Public Property Ticket As String = ""
        Public Property Texto As String = ""
        ''' <summary>True for what the customer wrote, False for a notice sent to the customer.</summary>
        Public Property DelCliente As Boolean
    End Class

    Public Class WhatsAppApiServer
        Implements IDisposable

        Public Const MaximoPorMinuto As Integer = 20

        Private ReadOnly _listener As New HttpListener()
        Private ReadOnly _json As New JavaScriptSerializer()
        Private ReadOnly _claveAvisos As String
        Private ReadOnly _claveChats As String
        Private ReadOnly _agentes As New Dictionary(Of String, String)

        Public ReadOnly Property Mensajes As New List(Of MensajeWhatsApp)

        Public Sub New(prefijo As String, claveAvisos As String, claveChats As String)
            _listener.Prefixes.Add(If(prefijo.EndsWith("/"), prefijo, prefijo & "/"))
            _claveAvisos = claveAvisos
            _claveChats = claveChats
        End Sub

        Public Sub Start()
            _listener.Start()
            _listener.BeginGetContext(AddressOf Atender, Nothing)
        End Sub

        Public Sub [Stop]()
            If _listener.IsListening Then _listener.Stop()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            [Stop]()
            _listener.Close()
        End Sub

        ''' <summary>The 9 local digits of a Peruvian mobile (9XXXXXXXX, with or without 51), or "".</summary>
        Public Shared Function Celular(telefono As String) As String
            Dim d = New String((If(telefono, "")).Where(Function(c) Char.IsDigit(c)).ToArray())
            If d.Length = 11 AndAlso d.StartsWith("51") Then d = d.Substring(2)
            If d.Length = 9 AndAlso d.StartsWith("9") Then Return d
            Return ""
        End Function

        Private Sub Atender(ar As IAsyncResult)
            Dim ctx As HttpListenerContext
            Try
                ctx = _listener.EndGetContext(ar)
            Catch
                Return
            End Try
            Try : _listener.BeginGetContext(AddressOf Atender, Nothing) : Catch : End Try
            Try
                Dim ruta = ctx.Request.Url.AbsolutePath.TrimEnd("/"c).ToLowerInvariant()
                Select Case True
                    Case ctx.Request.HttpMethod = "POST" AndAlso ruta = "/api/avisos"
                        Aviso(ctx)
                    Case ctx.Request.HttpMethod = "POST" AndAlso ruta = "/api/entrante"
                        Entrante(ctx)
                    Case ctx.Request.HttpMethod = "POST" AndAlso ruta = "/api/asignar"
                        Asignar(ctx)
                    Case ctx.Request.HttpMethod = "GET" AndAlso ruta = "/crm-app/api/chats.php"
                        Resumen(ctx)
                    Case ctx.Request.HttpMethod = "GET" AndAlso ruta = "/crm-app/admin/crm_bandeja.php"
                        Bandeja(ctx)
                    Case Else
                        Responder(ctx, 404, New With {.ok = False, .[error] = "Ruta no encontrada: " & ctx.Request.HttpMethod & " " & ruta})
                End Select
            Catch ex As Exception
                Try : Responder(ctx, 500, New With {.ok = False, .[error] = ex.Message}) : Catch : End Try
            End Try
        End Sub

        Private Function ClaveDe(ctx As HttpListenerContext) As String
            ' The key comes in X-Api-Key or in any other header whose value equals the configured key
            ' (the program lets the header's name be configured).
            Dim k = ctx.Request.Headers("X-Api-Key")
            If Not String.IsNullOrEmpty(k) Then Return k
            For Each n As String In ctx.Request.Headers.AllKeys
                If ctx.Request.Headers(n) = _claveAvisos Then Return _claveAvisos
            Next
            Return ""
        End Function

        Private Function Cuerpo(ctx As HttpListenerContext) As Dictionary(Of String, Object)
            Dim texto As String
            Using sr As New StreamReader(ctx.Request.InputStream, Encoding.UTF8)
                texto = sr.ReadToEnd()
            End Using
            Try
                Return _json.Deserialize(Of Dictionary(Of String, Object))(texto)
            Catch
                Return Nothing
            End Try
        End Function

        Private Shared Function Valor(d As Dictionary(Of String, Object), clave As String) As String
            Dim v As Object = Nothing
            If d IsNot Nothing AndAlso d.TryGetValue(clave, v) AndAlso v IsNot Nothing Then Return Convert.ToString(v).Trim()
            Return ""
        End Function

        Private Sub Aviso(ctx As HttpListenerContext)
            If ClaveDe(ctx) <> _claveAvisos Then
                Responder(ctx, 401, New With {.ok = False, .[error] = "Clave de API no valida"}) : Return
            End If
            Dim d = Cuerpo(ctx)
            If d Is Nothing Then
                Responder(ctx, 400, New With {.ok = False, .[error] = "El cuerpo no es JSON"}) : Return
            End If
            Dim tel = Celular(Valor(d, "telefono"))
            If tel.Length = 0 Then
                Responder(ctx, 200, New With {.ok = False, .mensaje = "Telefono no valido: " & Valor(d, "telefono")}) : Return
            End If
            Dim ticket = Valor(d, "ticket")
            SyncLock Mensajes
                Dim enviados = Mensajes.Where(Function(m) Not m.DelCliente).ToList()
                If enviados.Where(Function(m) m.Fecha > Now.AddMinutes(-1)).Count() >= MaximoPorMinuto Then
                    Responder(ctx, 429, New With {.ok = False, .[error] = "Demasiadas solicitudes"}) : Return
                End If
                If enviados.Any(Function(m) m.Telefono = tel AndAlso m.Ticket = ticket AndAlso m.Fecha.Date = Today) Then
                    Responder(ctx, 200, New With {.ok = True, .duplicado = True, .mensaje = "Ya se aviso hoy al " & tel & " por el ticket " & ticket}) : Return
                End If
                Dim nombre = Valor(d, "nombre")
                Mensajes.Add(New MensajeWhatsApp With {.Fecha = Now, .Telefono = tel, .Nombre = nombre, .Ticket = ticket,
                             .Texto = "Hola " & nombre & ", tu pedido " & ticket & " esta listo."})
                Responder(ctx, 200, New With {.ok = True, .mensaje = "Aviso enviado al " & tel & " por el ticket " & ticket, .id = Mensajes.Count})
            End SyncLock
        End Sub

        Private Sub Entrante(ctx As HttpListenerContext)
            Dim d = Cuerpo(ctx)
            Dim tel = Celular(Valor(d, "telefono"))
            If tel.Length = 0 Then Responder(ctx, 400, New With {.ok = False, .[error] = "Telefono no valido"}) : Return
            SyncLock Mensajes
                Mensajes.Add(New MensajeWhatsApp With {.Fecha = Now, .Telefono = tel, .Texto = Valor(d, "texto"), .DelCliente = True})
            End SyncLock
            Responder(ctx, 200, New With {.ok = True})
        End Sub

        Private Sub Asignar(ctx As HttpListenerContext)
            Dim d = Cuerpo(ctx)
            Dim tel = Celular(Valor(d, "telefono"))
            SyncLock Mensajes
                If tel.Length = 0 OrElse Not Mensajes.Any(Function(m) m.Telefono = tel) Then
                    Responder(ctx, 404, New With {.ok = False, .[error] = "No hay chat con ese telefono"}) : Return
                End If
                _agentes(tel) = Valor(d, "agente")
            End SyncLock
            Responder(ctx, 200, New With {.ok = True})
        End Sub

        ''' <summary>Each phone with messages is an open chat; its last message tells whether it awaits an answer.</summary>
        Private Function Chats() As List(Of Tuple(Of String, MensajeWhatsApp, String))
            SyncLock Mensajes
                Return Mensajes.GroupBy(Function(m) m.Telefono).
                    Select(Function(g) Tuple.Create(g.Key, g.Last(), If(_agentes.ContainsKey(g.Key), _agentes(g.Key), ""))).ToList()
            End SyncLock
        End Function

        Private Sub Resumen(ctx As HttpListenerContext)
            If ctx.Request.Headers("X-Api-Key") <> _claveChats Then
                Responder(ctx, 401, New With {.ok = False, .[error] = "Clave de lectura no valida"}) : Return
            End If
            If ctx.Request.QueryString("accion") <> "resumen" Then
                Responder(ctx, 400, New With {.ok = False, .[error] = "accion desconocida"}) : Return
            End If
            Dim c = Chats()
            Responder(ctx, 200, New With {.ok = True, .abiertas = c.Count, .sin_responder = c.Where(Function(x) x.Item2.DelCliente).Count(),
                                          .sin_asignar = c.Where(Function(x) x.Item3.Length = 0).Count()})
        End Sub

        Private Sub Bandeja(ctx As HttpListenerContext)
            Dim sb As New StringBuilder("<!DOCTYPE html><html><head><meta charset=""utf-8""><title>Bandeja CRM</title></head><body><h1>Bandeja de chats</h1><table border=""1""><tr><th>Telefono</th><th>Ultimo mensaje</th><th>De</th><th>Agente</th></tr>")
            For Each x In Chats()
                sb.Append("<tr><td>").Append(HttpUtility.HtmlEncode(x.Item1)).Append("</td><td>").Append(HttpUtility.HtmlEncode(x.Item2.Texto)).
                   Append("</td><td>").Append(If(x.Item2.DelCliente, "cliente", "aviso")).Append("</td><td>").Append(HttpUtility.HtmlEncode(x.Item3)).Append("</td></tr>")
            Next
            sb.Append("</table></body></html>")
            Escribir(ctx, 200, "text/html; charset=utf-8", sb.ToString())
        End Sub

        Private Sub Responder(ctx As HttpListenerContext, codigo As Integer, cuerpo As Object)
            Escribir(ctx, codigo, "application/json; charset=utf-8", _json.Serialize(cuerpo))
        End Sub

        Private Shared Sub Escribir(ctx As HttpListenerContext, codigo As Integer, tipo As String, texto As String)
            Dim b = Encoding.UTF8.GetBytes(texto)
            ctx.Response.StatusCode = codigo
            ctx.Response.ContentType = tipo
            ctx.Response.ContentLength64 = b.Length
            ctx.Response.OutputStream.Write(b, 0, b.Length)
            ctx.Response.OutputStream.Close()
        End Sub

    End Class

End Namespace
