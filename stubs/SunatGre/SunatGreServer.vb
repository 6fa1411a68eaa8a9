' Stands in for SUNAT's GRE API (electronic dispatch guides):
'   POST .../gem/comprobantes/{RUC}-09-{SERIE}-{NUMERO}  {"archivo":{"nomArchivo","arcGreZip","hashZip"}}
'        -> {"numTicket","fecRecepcion"}
'   GET  .../gem/comprobantes/envios/{ticket}
'        -> {"codRespuesta","indCdrGenerado","arcCdr"} or {"codRespuesta","error":{"numError","desError"}}
' A small HttpListener on 127.0.0.1 that answers from what it is sent: it requires a bearer token,
' checks the zip against its SHA-256 hash, opens it and reads the guide's XML (a DespatchAdvice
' whose ID and issuer match the file name); a guide with lines is accepted with a CDR (UBL
' ApplicationResponse, zipped) made for it, one without lines is rejected. Tickets are kept in
' memory. Codes and texts are this stand-in's own.
Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Web.Script.Serialization
Imports System.Xml

Namespace SunatGre

    Public Class SunatGreServer
        Implements IDisposable

        Private Const CBC As String = "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2"
        Private Const CAC As String = "urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2"

        Private Class Envio
            Public Archivo As String
            Public Ruc As String
            Public IdGuia As String
            Public Lineas As Integer
        End Class

        Private ReadOnly _listener As New HttpListener()
        Private ReadOnly _json As New JavaScriptSerializer() With {.MaxJsonLength = Integer.MaxValue}
        Private ReadOnly _tickets As New Dictionary(Of String, Envio)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly _sync As New Object()

        ''' <summary>Every request received (method and path), for whoever runs it.</summary>
        Public ReadOnly Property Registro As New List(Of String)

        Public Sub New(prefijo As String)
            _listener.Prefixes.Add(If(prefijo.EndsWith("/"), prefijo, prefijo & "/"))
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
            Dim r As Tuple(Of Integer, Object)
            Try
                Dim cuerpo As String
                Using lector As New StreamReader(ctx.Request.InputStream, Encoding.UTF8)
                    cuerpo = lector.ReadToEnd()
                End Using
                SyncLock _sync
                    Registro.Add(ctx.Request.HttpMethod & " " & ctx.Request.Url.AbsolutePath)
                End SyncLock
                r = Procesar(ctx.Request.HttpMethod, ctx.Request.Url.AbsolutePath, If(ctx.Request.Headers("Authorization"), ""), cuerpo)
            Catch ex As Exception
                r = Tuple.Create(Of Integer, Object)(500, Falla("0500", "Error interno: " & ex.Message))
            End Try
            Dim bytes As Byte() = New UTF8Encoding(False).GetBytes(_json.Serialize(r.Item2))
            ctx.Response.StatusCode = r.Item1
            ctx.Response.ContentType = "application/json; charset=utf-8"
            ctx.Response.ContentLength64 = bytes.Length
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
            ctx.Response.Close()
        End Sub

        Private Shared Function Falla(codigo As String, msg As String) As Dictionary(Of String, Object)
            Return New Dictionary(Of String, Object) From {{"cod", codigo}, {"msg", msg}}
        End Function

        Public Function Procesar(metodo As String, ruta As String, autorizacion As String, cuerpo As String) As Tuple(Of Integer, Object)
            ' Any bearer token that is not blank passes, and it is never checked against an issuer
            ' or for expiry, unlike SUNAT's GRE API, which accepts only tokens issued by SUNAT's
            ' own security service.
            If Not autorizacion.StartsWith("Bearer ", StringComparison.OrdinalIgnoreCase) OrElse autorizacion.Substring(7).Trim().Length = 0 Then
                Return Tuple.Create(Of Integer, Object)(401, Falla("401", "Token no válido"))
            End If
            Dim seg As String() = ruta.Trim("/"c).Split("/"c)
            Dim i As Integer = Array.IndexOf(seg, "comprobantes")
            If i < 0 OrElse seg.Length < i + 2 Then Return Tuple.Create(Of Integer, Object)(404, Falla("404", "Recurso no encontrado"))
            If metodo = "GET" AndAlso seg(i + 1) = "envios" AndAlso seg.Length = i + 3 Then Return ConsultarTicket(Uri.UnescapeDataString(seg(i + 2)))
            If metodo = "POST" AndAlso seg.Length = i + 2 Then Return RecibirGuia(Uri.UnescapeDataString(seg(i + 1)), cuerpo)
            Return Tuple.Create(Of Integer, Object)(404, Falla("404", "Recurso no encontrado"))
        End Function

        Private Function RecibirGuia(nombre As String, cuerpo As String) As Tuple(Of Integer, Object)
            Dim partes As String() = nombre.Split("-"c)
            If partes.Length <> 4 OrElse partes(1) <> "09" OrElse partes(0).Length <> 11 Then
                Return Tuple.Create(Of Integer, Object)(422, Falla("1049", "El nombre del archivo no corresponde a una guía de remisión"))
            End If
            Dim datos = TryCast(_json.DeserializeObject(cuerpo), Dictionary(Of String, Object))
            Dim archivo = If(datos Is Nothing OrElse Not datos.ContainsKey("archivo"), Nothing, TryCast(datos("archivo"), Dictionary(Of String, Object)))
            If archivo Is Nothing OrElse Not archivo.ContainsKey("arcGreZip") OrElse Not archivo.ContainsKey("hashZip") Then
                Return Tuple.Create(Of Integer, Object)(422, Falla("1001", "Falta el archivo o su hash"))
            End If
            If Not String.Equals(Convert.ToString(archivo("nomArchivo")), nombre & ".zip", StringComparison.OrdinalIgnoreCase) Then
                Return Tuple.Create(Of Integer, Object)(422, Falla("1049", "nomArchivo no coincide con el recurso"))
            End If
            Dim zip As Byte() = Convert.FromBase64String(Convert.ToString(archivo("arcGreZip")))
            Dim hash As String
            Using sha As SHA256 = SHA256.Create()
                hash = BitConverter.ToString(sha.ComputeHash(zip)).Replace("-", "").ToLowerInvariant()
            End Using
            If hash <> Convert.ToString(archivo("hashZip")).ToLowerInvariant() Then
                Return Tuple.Create(Of Integer, Object)(422, Falla("0161", "El hash del archivo no coincide"))
            End If

            ' Only the XML's root, ID, issuer and lines are checked here, and no digital signature
            ' is looked for or verified, unlike SUNAT, which requires every guide to be signed and
            ' validates that signature.
            Dim doc As New XmlDocument()
            Using ms As New MemoryStream(zip), z As New ZipArchive(ms, ZipArchiveMode.Read)
                Dim xml As ZipArchiveEntry = Nothing
                For Each e In z.Entries
                    If e.Name.EndsWith(".xml", StringComparison.OrdinalIgnoreCase) Then xml = e : Exit For
                Next
                If xml Is Nothing Then Return Tuple.Create(Of Integer, Object)(422, Falla("0155", "El zip no contiene el XML de la guía"))
                Using s = xml.Open()
                    doc.Load(s)
                End Using
            End Using
            If doc.DocumentElement Is Nothing OrElse doc.DocumentElement.LocalName <> "DespatchAdvice" Then
                Return Tuple.Create(Of Integer, Object)(422, Falla("0306", "El XML no es una guía de remisión (DespatchAdvice)"))
            End If
            Dim ns As New XmlNamespaceManager(doc.NameTable)
            ns.AddNamespace("cbc", CBC) : ns.AddNamespace("cac", CAC)
            Dim idXml As String = If(doc.SelectSingleNode("/*/cbc:ID", ns)?.InnerText, "").Trim()
            If Not MismoDocumento(idXml, partes(2), partes(3)) Then
                Return Tuple.Create(Of Integer, Object)(422, Falla("1034", $"El ID del XML ({idXml}) no coincide con el archivo ({partes(2)}-{partes(3)})"))
            End If
            Dim emisor As String = If(doc.SelectSingleNode("/*/cac:DespatchSupplierParty//cbc:ID", ns)?.InnerText, "").Trim()
            If emisor.Length > 0 AndAlso emisor <> partes(0) Then
                Return Tuple.Create(Of Integer, Object)(422, Falla("1034", "El RUC del emisor no coincide con el archivo"))
            End If
            Dim envio As New Envio With {.Archivo = nombre, .Ruc = partes(0), .IdGuia = idXml,
                                         .Lineas = doc.SelectNodes("/*/cac:DespatchLine", ns).Count}
            Dim ticket As String = Guid.NewGuid().ToString()
            SyncLock _sync
                _tickets(ticket) = envio
            End SyncLock
            Return Tuple.Create(Of Integer, Object)(200, New Dictionary(Of String, Object) From {
                {"numTicket", ticket}, {"fecRecepcion", DateTime.Now.ToString("yyyy-MM-ddTHH:mm:ss")}})
        End Function

        ''' <summary>"T001-1" and "T001-0000001" name the same guide.</summary>
        Private Shared Function MismoDocumento(idXml As String, serie As String, numero As String) As Boolean
            Dim p As String() = idXml.Split("-"c)
            Dim a, b As Long
            Return p.Length = 2 AndAlso String.Equals(p(0), serie, StringComparison.OrdinalIgnoreCase) AndAlso
                   Long.TryParse(p(1), a) AndAlso Long.TryParse(numero, b) AndAlso a = b
        End Function

        Private Function ConsultarTicket(ticket As String) As Tuple(Of Integer, Object)
            Dim envio As Envio = Nothing
            SyncLock _sync
                _tickets.TryGetValue(ticket, envio)
            End SyncLock
            If envio Is Nothing Then Return Tuple.Create(Of Integer, Object)(404, Falla("404", "Ticket no encontrado"))
            ' The answer is final on the first query, with no in-process state, unlike the real
            ' service, where a ticket can still be in process when it is first asked about.
            If envio.Lineas = 0 Then
                Return Tuple.Create(Of Integer, Object)(200, New Dictionary(Of String, Object) From {
                    {"codRespuesta", "99"}, {"indCdrGenerado", "0"},
                    {"error", New Dictionary(Of String, Object) From {{"numError", "2023"}, {"desError", $"La guía {envio.IdGuia} no tiene bienes a trasladar"}}}})
            End If
            Return Tuple.Create(Of Integer, Object)(200, New Dictionary(Of String, Object) From {
                {"codRespuesta", "0"}, {"indCdrGenerado", "1"}, {"arcCdr", Convert.ToBase64String(Cdr(envio, ticket))}})
        End Function

        ''' <summary>
        ''' The CDR built here carries no digital signature, unlike the CDRs SUNAT returns, which
        ''' SUNAT signs.
        ''' </summary>
        Private Shared Function Cdr(envio As Envio, ticket As String) As Byte()
            Dim ahora As DateTime = DateTime.Now
            Dim xml As String =
                "<?xml version=""1.0"" encoding=""UTF-8""?>" &
                "<ar:ApplicationResponse xmlns:ar=""urn:oasis:names:specification:ubl:schema:xsd:ApplicationResponse-2"" xmlns:cac=""" & CAC & """ xmlns:cbc=""" & CBC & """>" &
                "<cbc:UBLVersionID>2.0</cbc:UBLVersionID><cbc:CustomizationID>1.0</cbc:CustomizationID>" &
                $"<cbc:ID>{ticket}</cbc:ID><cbc:IssueDate>{ahora:yyyy-MM-dd}</cbc:IssueDate><cbc:IssueTime>{ahora:HH:mm:ss}</cbc:IssueTime>" &
                $"<cbc:ResponseDate>{ahora:yyyy-MM-dd}</cbc:ResponseDate><cbc:ResponseTime>{ahora:HH:mm:ss}</cbc:ResponseTime>" &
                "<cac:SenderParty><cac:PartyIdentification><cbc:ID>SUNAT</cbc:ID></cac:PartyIdentification></cac:SenderParty>" &
                $"<cac:ReceiverParty><cac:PartyIdentification><cbc:ID>{envio.Ruc}</cbc:ID></cac:PartyIdentification></cac:ReceiverParty>" &
                "<cac:DocumentResponse><cac:Response><cbc:ResponseCode>0</cbc:ResponseCode>" &
                $"<cbc:Description>La Guia numero {envio.IdGuia}, ha sido aceptada</cbc:Description></cac:Response>" &
                $"<cac:DocumentReference><cbc:ID>{envio.IdGuia}</cbc:ID><cbc:DocumentDescription>gre/{envio.Archivo}</cbc:DocumentDescription></cac:DocumentReference>" &
                $"<cac:RecipientParty><cac:PartyIdentification><cbc:ID>{envio.Ruc}</cbc:ID></cac:PartyIdentification></cac:RecipientParty>" &
                "</cac:DocumentResponse></ar:ApplicationResponse>"
            Using ms As New MemoryStream()
                Using z As New ZipArchive(ms, ZipArchiveMode.Create, True)
                    Dim e = z.CreateEntry("R-" & envio.Archivo & ".xml")
                    Using s = e.Open()
                        Dim b = New UTF8Encoding(False).GetBytes(xml)
                        s.Write(b, 0, b.Length)
                    End Using
                End Using
                Return ms.ToArray()
            End Using
        End Function
    End Class
End Namespace
