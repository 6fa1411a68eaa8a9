' Stands in for SUNAT's SOAP services (billService: sendBill, sendSummary, sendPack, getStatus;
' the consult service: getStatusCdr). A small HttpListener on 127.0.0.1 that answers every call
' from the request it gets: it reads the WS-Security user, opens the zip it was sent, checks the
' XML's name, ID and signature, and returns a CDR zip (UBL ApplicationResponse) made for that
' document, or a ticket whose status holds the CDR of the summary. CDRs are kept in memory so
' getStatus/getStatusCdr can hand them out again. Codes and texts are this stand-in's own.
Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Security.Cryptography.Xml
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml

Namespace SunatSoap

    Public Class SunatSoapServer
        Implements IDisposable

        Private Const SOAP As String = "http://schemas.xmlsoap.org/soap/envelope/"
        Private Const SVC As String = "http://service.sunat.gob.pe"
        Private Const WSSE As String = "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd"
        Private Const CBC As String = "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2"
        Private Const CAC As String = "urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2"

        Private ReadOnly _listener As New HttpListener()
        Private ReadOnly _cdrs As New Dictionary(Of String, Byte())(StringComparer.OrdinalIgnoreCase)   ' RUC-TT-SERIE-NUMERO -> CDR zip
        Private ReadOnly _tickets As New Dictionary(Of String, Byte())()                               ' ticket -> CDR zip
        Private ReadOnly _sync As New Object()
        Private _ticket As Long = DateTime.UtcNow.Ticks \ 10000

        ''' <summary>Every request received: operation, user and file (or ticket), for whoever runs it.</summary>
        Public ReadOnly Property Registro As New List(Of String)

        Public Sub New(prefijo As String)
            If Not prefijo.EndsWith("/") Then prefijo &= "/"
            _listener.Prefixes.Add(prefijo)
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
            Dim status As Integer = 200
            Dim respuesta As String
            Try
                Dim cuerpo As String
                Using lector As New StreamReader(ctx.Request.InputStream, Encoding.UTF8)
                    cuerpo = lector.ReadToEnd()
                End Using
                respuesta = Sobre(Procesar(cuerpo))
            Catch ex As FallaSunat
                status = 500
                respuesta = Sobre($"<soap-env:Fault xmlns:soap-env=""{SOAP}""><faultcode>soap-env:Client.{ex.Codigo}</faultcode><faultstring>{Seguro(ex.Message)}</faultstring></soap-env:Fault>")
            Catch ex As Exception
                status = 500
                respuesta = Sobre($"<soap-env:Fault xmlns:soap-env=""{SOAP}""><faultcode>soap-env:Server</faultcode><faultstring>{Seguro("0200 - No se pudo procesar su solicitud: " & ex.Message)}</faultstring></soap-env:Fault>")
            End Try
            Dim bytes As Byte() = New UTF8Encoding(False).GetBytes(respuesta)
            ctx.Response.StatusCode = status
            ctx.Response.ContentType = "text/xml; charset=utf-8"
            ctx.Response.ContentLength64 = bytes.Length
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
            ctx.Response.Close()
        End Sub

        Private Shared Function Sobre(contenido As String) As String
            Return $"<?xml version=""1.0"" encoding=""UTF-8""?><soap-env:Envelope xmlns:soap-env=""{SOAP}""><soap-env:Header/><soap-env:Body>{contenido}</soap-env:Body></soap-env:Envelope>"
        End Function

        Private Shared Function Seguro(texto As String) As String
            Return System.Security.SecurityElement.Escape(If(texto, ""))
        End Function

        ''' <summary>Answers one SOAP request; the result is the body content of the reply.</summary>
        Public Function Procesar(sobreSoap As String) As String
            Dim doc As New XmlDocument()
            doc.LoadXml(sobreSoap)
            Dim ns As New XmlNamespaceManager(doc.NameTable)
            ns.AddNamespace("s", SOAP)
            ns.AddNamespace("wsse", WSSE)
            Dim usuario As String = doc.SelectSingleNode("//wsse:Security/wsse:UsernameToken/wsse:Username", ns)?.InnerText
            Dim clave As String = doc.SelectSingleNode("//wsse:Security/wsse:UsernameToken/wsse:Password", ns)?.InnerText
            Dim op As XmlElement = Nothing
            Dim body As XmlNode = doc.SelectSingleNode("/s:Envelope/s:Body", ns)
            If body IsNot Nothing Then
                For Each n As XmlNode In body.ChildNodes
                    If TypeOf n Is XmlElement Then op = DirectCast(n, XmlElement) : Exit For
                Next
            End If
            If op Is Nothing Then Throw New FallaSunat("0200", "No se encontró la operación en el cuerpo SOAP")
            ' Only the user's presence and length are checked and any password passes, unlike
            ' SUNAT, which rejects a SOL user or password it does not hold.
            If String.IsNullOrEmpty(usuario) OrElse String.IsNullOrEmpty(clave) OrElse usuario.Length <= 11 Then
                Throw New FallaSunat("0102", "Usuario o contraseña incorrectos")
            End If
            Dim campo = Function(nombre As String) op.SelectSingleNode("*[local-name()='" & nombre & "']")?.InnerText
            ' The reply's parts take the form the request's parts came in: unqualified (as SUNAT
            ' writes them) or in the service namespace (as some WCF runtimes write and read them).
            Dim q As String = If(op.SelectSingleNode("*[namespace-uri()='" & SVC & "']") IsNot Nothing, "br:", "")
            SyncLock _sync
                Registro.Add($"{op.LocalName} {usuario} {If(campo("fileName"), If(campo("ticket"), campo("serieComprobante") & "-" & campo("numeroComprobante")))}")
            End SyncLock

            Select Case op.LocalName
                Case "sendBill"
                    Dim nombre As String = campo("fileName")
                    Dim cdr As Byte() = RecibirDocumento(usuario, nombre, Convert.FromBase64String(If(campo("contentFile"), "")), False)
                    Return $"<br:sendBillResponse xmlns:br=""{SVC}""><{q}applicationResponse>{Convert.ToBase64String(cdr)}</{q}applicationResponse></br:sendBillResponse>"
                Case "sendSummary", "sendPack"
                    Dim nombre As String = campo("fileName")
                    Dim cdr As Byte() = RecibirDocumento(usuario, nombre, Convert.FromBase64String(If(campo("contentFile"), "")), True)
                    Dim ticket As String
                    SyncLock _sync
                        _ticket += 1
                        ticket = _ticket.ToString()
                        _tickets(ticket) = cdr
                    End SyncLock
                    Return $"<br:{op.LocalName}Response xmlns:br=""{SVC}""><{q}ticket>{ticket}</{q}ticket></br:{op.LocalName}Response>"
                Case "getStatus"
                    Dim ticket As String = If(campo("ticket"), "").Trim()
                    Dim cdr As Byte() = Nothing
                    SyncLock _sync
                        _tickets.TryGetValue(ticket, cdr)
                    End SyncLock
                    If cdr Is Nothing Then Throw New FallaSunat("0127", "El ticket no existe")
                    ' The statusCode is always 0 here, even when the CDR inside holds a rejection
                    ' code, and the CDR exists as soon as the ticket does; SUNAT answers 98 while
                    ' a summary is still in process and 99 when it was processed with errors.
                    Return $"<br:getStatusResponse xmlns:br=""{SVC}""><{q}status><content>{Convert.ToBase64String(cdr)}</content><statusCode>0</statusCode></{q}status></br:getStatusResponse>"
                Case "getStatusCdr"
                    Dim ruc As String = campo("rucComprobante"), tipo As String = campo("tipoComprobante")
                    Dim serie As String = campo("serieComprobante"), numero As Long = 0
                    Long.TryParse(campo("numeroComprobante"), numero)
                    If Not ruc = usuario.Substring(0, 11) Then Throw New FallaSunat("0111", "No tiene el perfil para consultar el comprobante")
                    Dim cdr As Byte() = Nothing
                    SyncLock _sync
                        _cdrs.TryGetValue($"{ruc}-{tipo}-{serie}-{numero}", cdr)
                    End SyncLock
                    If cdr Is Nothing Then
                        Return $"<br:getStatusCdrResponse xmlns:br=""{SVC}""><{q}statusCdr><statusCode>0127</statusCode><statusMessage>El comprobante {Seguro(serie)}-{numero} no existe</statusMessage></{q}statusCdr></br:getStatusCdrResponse>"
                    End If
                    Return $"<br:getStatusCdrResponse xmlns:br=""{SVC}""><{q}statusCdr><content>{Convert.ToBase64String(cdr)}</content><statusCode>0004</statusCode><statusMessage>La constancia existe</statusMessage></{q}statusCdr></br:getStatusCdrResponse>"
                Case Else
                    Throw New FallaSunat("0200", "Operación no soportada: " & op.LocalName)
            End Select
        End Function

        ''' <summary>
        ''' Checks the zip it was sent and returns the CDR zip for it. Faults for an unusable
        ''' request; a rejection CDR (code above 0) for a document that reads but fails a check.
        ''' </summary>
        Private Function RecibirDocumento(usuario As String, nombreZip As String, zip As Byte(), resumen As Boolean) As Byte()
            Dim m As Match = Regex.Match(If(nombreZip, ""), "^(\d{11})-(\d{2}|RC|RA|RR)-([A-Z0-9]{4}|\d{8})-(\d{1,8})\.zip$", RegexOptions.IgnoreCase)
            If Not m.Success Then Throw New FallaSunat("0151", "El nombre del archivo ZIP es incorrecto: " & nombreZip)
            Dim tipo As String = m.Groups(2).Value.ToUpper()
            If resumen <> Not Char.IsDigit(tipo(0)) Then Throw New FallaSunat("0151", "El tipo del archivo no corresponde a la operación: " & nombreZip)
            If m.Groups(1).Value <> usuario.Substring(0, 11) Then Throw New FallaSunat("0154", "El RUC del archivo no corresponde al RUC del usuario")
            Dim base As String = Path.GetFileNameWithoutExtension(nombreZip)
            Dim xml As New XmlDocument() With {.PreserveWhitespace = True}
            Try
                Using ms As New MemoryStream(zip), arch As New ZipArchive(ms, ZipArchiveMode.Read)
                    If arch.Entries.Count = 0 Then Throw New FallaSunat("0155", "El archivo ZIP está vacío")
                    Dim entrada As ZipArchiveEntry = Nothing
                    For Each e As ZipArchiveEntry In arch.Entries
                        If String.Equals(e.Name, base & ".xml", StringComparison.OrdinalIgnoreCase) Then entrada = e
                    Next
                    If entrada Is Nothing Then Throw New FallaSunat("0161", "El nombre del archivo XML no coincide con el nombre del archivo ZIP")
                    Using s As Stream = entrada.Open()
                        xml.Load(s)
                    End Using
                End Using
            Catch ex As FallaSunat
                Throw
            Catch ex As InvalidDataException
                Throw New FallaSunat("0156", "El archivo ZIP está corrupto")
            Catch ex As XmlException
                Throw New FallaSunat("0306", "No se puede leer (parsear) el archivo XML: " & ex.Message)
            End Try

            Dim ns As New XmlNamespaceManager(xml.NameTable)
            ns.AddNamespace("cbc", CBC)
            ns.AddNamespace("cac", CAC)
            ns.AddNamespace("ds", SignedXml.XmlDsigNamespaceUrl)
            Dim id As String = xml.SelectSingleNode("/*/cbc:ID", ns)?.InnerText?.Trim()
            Dim idEsperado As String = If(resumen, tipo & "-", "") & m.Groups(3).Value.ToUpper() & "-" & m.Groups(4).Value
            Dim receptor As String = xml.SelectSingleNode("/*/cac:AccountingCustomerParty//cac:PartyIdentification/cbc:ID", ns)?.InnerText
            Dim codigo As String = "0", descripcion As String, notas As New List(Of String)

            Dim firma As XmlElement = TryCast(xml.SelectSingleNode("//ds:Signature", ns), XmlElement)
            If firma Is Nothing Then
                codigo = "2076" : descripcion = "El documento no tiene firma digital"
            ElseIf Not FirmaValida(xml, firma) Then
                codigo = "2335" : descripcion = "El documento electrónico ingresado ha sido alterado"
            ElseIf id Is Nothing OrElse Not IdCoincide(id, idEsperado, resumen) Then
                codigo = "1034" : descripcion = $"El ID del XML ({id}) no coincide con el nombre del archivo ({idEsperado})"
            Else
                descripcion = $"{NombreTipo(tipo)} numero {id}, ha sido aceptad{If(tipo = "RC", "o", "a")}"
                If Not resumen AndAlso xml.SelectSingleNode("/*/cbc:IssueDate", ns) Is Nothing Then
                    notas.Add("4000 - El documento no indica la fecha de emisión")
                End If
            End If
            Dim cdr As Byte() = ArmarCdr(base, If(id, idEsperado), m.Groups(1).Value, receptor, codigo, descripcion, notas)
            If Not resumen AndAlso codigo = "0" Then
                SyncLock _sync
                    Dim clave As String = $"{m.Groups(1).Value}-{tipo}-{m.Groups(3).Value.ToUpper()}-{Long.Parse(m.Groups(4).Value)}"
                    ' Duplicates are found only among documents accepted since this process
                    ' started, because _cdrs lives in memory and is empty after a restart; SUNAT
                    ' keeps every document it has accepted.
                    If _cdrs.ContainsKey(clave) Then
                        Throw New FallaSunat("1033", $"El comprobante fue registrado previamente con otros datos - Detalle: ticket: {_ticket}, error: El comprobante {id} fue informado anteriormente")
                    End If
                    _cdrs(clave) = cdr
                End SyncLock
            End If
            Return cdr
        End Function

        Private Shared Function IdCoincide(id As String, esperado As String, resumen As Boolean) As Boolean
            If resumen Then Return String.Equals(id, esperado, StringComparison.OrdinalIgnoreCase)
            Dim p() As String = id.Split("-"c), q() As String = esperado.Split("-"c)
            Dim a, b As Long
            Return p.Length = 2 AndAlso String.Equals(p(0), q(0), StringComparison.OrdinalIgnoreCase) AndAlso Long.TryParse(p(1), a) AndAlso Long.TryParse(q(1), b) AndAlso a = b
        End Function

        Private Shared Function FirmaValida(xml As XmlDocument, firma As XmlElement) As Boolean
            Try
                Dim sx As New SignedXml(xml)
                sx.LoadXml(firma)
                ' CheckSignature verifies the document only against the key in its own signature,
                ' so any self-made certificate passes; SUNAT also rejects a signing certificate
                ' that is expired or revoked.
                Return sx.CheckSignature()
            Catch
                Return False
            End Try
        End Function

        Private Shared Function NombreTipo(tipo As String) As String
            Select Case tipo
                Case "01" : Return "La Factura"
                Case "03" : Return "La Boleta de Venta"
                Case "07" : Return "La Nota de Credito"
                Case "08" : Return "La Nota de Debito"
                Case "09" : Return "La Guia de Remision"
                Case "RC" : Return "El Resumen diario"
                Case Else : Return "La Comunicacion de baja"
            End Select
        End Function

        ''' <summary>The CDR: R-{base}.xml (ApplicationResponse) in a zip.</summary>
        Private Shared Function ArmarCdr(base As String, id As String, ruc As String, receptor As String, codigo As String, descripcion As String, notas As List(Of String)) As Byte()
            Dim ahora As DateTime = DateTime.Now
            Dim sb As New StringBuilder()
            sb.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
            ' The ApplicationResponse is written without a digital signature, unlike the CDR SUNAT
            ' returns, which SUNAT signs.
            sb.Append($"<ar:ApplicationResponse xmlns:ar=""urn:oasis:names:specification:ubl:schema:xsd:ApplicationResponse-2"" xmlns:cac=""{CAC}"" xmlns:cbc=""{CBC}"">")
            sb.Append("<cbc:UBLVersionID>2.0</cbc:UBLVersionID><cbc:CustomizationID>1.0</cbc:CustomizationID>")
            sb.Append($"<cbc:ID>{ahora.Ticks}</cbc:ID><cbc:IssueDate>{ahora:yyyy-MM-dd}</cbc:IssueDate><cbc:IssueTime>{ahora:HH:mm:ss}</cbc:IssueTime>")
            sb.Append($"<cbc:ResponseDate>{ahora:yyyy-MM-dd}</cbc:ResponseDate><cbc:ResponseTime>{ahora:HH:mm:ss}</cbc:ResponseTime>")
            For Each n As String In notas
                sb.Append($"<cbc:Note>{Seguro(n)}</cbc:Note>")
            Next
            sb.Append("<cac:SenderParty><cac:PartyIdentification><cbc:ID>SUNAT</cbc:ID></cac:PartyIdentification></cac:SenderParty>")
            sb.Append($"<cac:ReceiverParty><cac:PartyIdentification><cbc:ID>{ruc}</cbc:ID></cac:PartyIdentification></cac:ReceiverParty>")
            sb.Append($"<cac:DocumentResponse><cac:Response><cbc:ReferenceID>{Seguro(id)}</cbc:ReferenceID><cbc:ResponseCode>{codigo}</cbc:ResponseCode><cbc:Description>{Seguro(descripcion)}</cbc:Description></cac:Response>")
            sb.Append($"<cac:DocumentReference><cbc:ID>{Seguro(id)}</cbc:ID></cac:DocumentReference>")
            If Not String.IsNullOrEmpty(receptor) Then
                sb.Append($"<cac:RecipientParty><cac:PartyIdentification><cbc:ID>{Seguro(receptor)}</cbc:ID></cac:PartyIdentification></cac:RecipientParty>")
            End If
            sb.Append("</cac:DocumentResponse></ar:ApplicationResponse>")
            Using ms As New MemoryStream()
                Using arch As New ZipArchive(ms, ZipArchiveMode.Create, True)
                    Using w As New StreamWriter(arch.CreateEntry("R-" & base & ".xml").Open(), New UTF8Encoding(False))
                        w.Write(sb.ToString())
                    End Using
                End Using
                Return ms.ToArray()
            End Using
        End Function

        Private Class FallaSunat
            Inherits Exception
            Public ReadOnly Property Codigo As String
            Public Sub New(codigo As String, mensaje As String)
                MyBase.New(codigo & " - " & mensaje)
                Me.Codigo = codigo
            End Sub
        End Class
    End Class
End Namespace
