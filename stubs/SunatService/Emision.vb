' SunatService stand-in: signs, sends and enters into Monitor SUNAT each sales document it does not hold yet.
Imports System
Imports System.IO
Imports System.IO.Compression
Imports System.Security.Cryptography
Imports System.Xml
Imports MySql.Data.MySqlClient
Imports RalraLio

Namespace SunatService
    ''' <summary>
    ''' Selects every sale of type 01, 03, 07 or 08 that has no tbl_monitor_sunat_pe row, oldest
    ''' first, and for each one builds and signs the XML, sends it with SendSunat and reads the
    ''' returned CDR's ResponseCode: 0 gives ACEPTADO, another code starting with 0 gives OBSERVADO,
    ''' and anything else gives RECHAZADO. Emitir and Enviar fill a dictionary of column values and
    ''' a dictionary of files. Insertar then writes that column dictionary as one row, and only
    ''' after that does Guardar attach each file under the new id, as base64 with its length and
    ''' lowercase SHA-256, set to expire after DiasArchivos days. A document that lacks a
    ''' certificate, fails to build or sign, throws, or gets no CDR still gets its row, with ERROR
    ''' states and the reason in observaciones. Because of that row, the selecting join skips the
    ''' sale on later passes until the row is deleted.
    ''' </summary>
    Module Emision
        ' Days the monitor keeps the files that the mail form attaches (tbl_monitor_sunat_archivos).
        Private Const DiasArchivos As Integer = 365

        ''' <summary>Each sales document (01, 03, 07, 08) of the open company that the monitor does not
        ''' hold yet, oldest first; a row that "Resetear a pendiente" deleted comes back here.</summary>
        Public Sub Procesar()
            Dim ds As DataSet = BDTools.CargaDS(
                "SELECT v.TipDoc, v.id_terminal, v.id_venta, v.FechaHora, LEFT(IFNULL(v.Comentarios,''),1) " &
                "FROM tbl_ventah v LEFT JOIN tbl_monitor_sunat_pe m " &
                "  ON m.tipo_documento=v.TipDoc AND m.serie=v.id_terminal AND m.numero=v.id_venta " &
                "WHERE v.TipDoc IN ('01','03','07','08') AND m.id IS NULL ORDER BY v.FechaHora, v.id_venta")
            If ds Is Nothing Then Return
            For Each r As DataRow In ds.Tables(0).Rows
                Dim td As String = r(0).ToString()
                ' As MakeFileXMLSignPrint names it: notes take their letter from the sale's comments.
                Dim prefijo As String = If(td = "01", "F", If(td = "03", "B", r(4).ToString()))
                Emitir(td, CInt(r(1)), CInt(r(2)), r(3), prefijo)
            Next
        End Sub

        ''' <summary>Builds and signs the document as "Rehacer documento XML" does, sends it with sendBill
        ''' and enters the monitor row with its files.</summary>
        Private Sub Emitir(td As String, serie As Integer, numero As Integer, fecha As Object, prefijo As String)
            Dim doc As String = $"{td} {prefijo}{serie:000}-{numero}"
            Dim m As New Dictionary(Of String, Object) From {
                {"estado_firmado", "ERROR"}, {"estado_envio_sunat", "ERROR"}, {"estado_comprobante", "PENDIENTE"},
                {"intento_envio", 0}, {"fecha_envio_sunat", DBNull.Value}, {"fecha_respuesta", DBNull.Value},
                {"nombre_archivo", DBNull.Value}, {"ruta_archivo_xml", DBNull.Value}, {"ruta_cdr_zip", DBNull.Value},
                {"ruta_cdr_xml", DBNull.Value}, {"cdr_respuesta_base64", DBNull.Value}, {"codigo_respuesta_sunat", DBNull.Value}}
            Dim archivos As New Dictionary(Of String, Byte())
            Dim ruta As String = Invocador.Creararchivo(Declaraciones.RucdeEmpresa, "Documentos", "")
            ' A document that fails on the way (e.g. its builder throws) gets its row with the reason too.
            Try
                If Not File.Exists(Declaraciones.Certificados) Then
                    m("observaciones") = "Sin certificado de firma: cárguelo en Configuración > General > Certificados digitales."
                ElseIf Not Invocador.MakeFileXMLSignPrint(td, serie, numero, ruta, False) Then
                    m("observaciones") = "No se pudo generar el XML del comprobante (ver logs/app.log de SunatService)."
                Else
                    Dim zip As String = New firmadoCE.firmado().SignedXML()
                    Dim nombre As String = ConstantesDE.Formatos.DocumentoElectronico
                    m("nombre_archivo") = nombre
                    If String.IsNullOrEmpty(zip) OrElse Not File.Exists(zip) Then
                        m("observaciones") = "No se pudo firmar el XML con el certificado activo (archivo o clave)."
                    Else
                        m("estado_firmado") = "FIRMADO"
                        m("ruta_archivo_xml") = ConstantesDE.Formatos.xmlSignedFilename
                        archivos("XML") = File.ReadAllBytes(ConstantesDE.Formatos.xmlSignedFilename)
                        Dim pdf As String = Path.ChangeExtension(ConstantesDE.Formatos.xmlSignedFilename, ".pdf")
                        If File.Exists(pdf) Then archivos("PDF") = File.ReadAllBytes(pdf)
                        Enviar(zip, ruta, nombre, td, serie, numero, m, archivos)
                    End If
                End If
            Catch ex As Exception
                m("observaciones") = "No se pudo procesar el comprobante: " & ex.Message
            End Try
            Dim id As Long = Insertar(td, serie, numero, fecha, prefijo, m)
            For Each a In archivos
                Guardar(id, a.Key, a.Value)
            Next
            Console.WriteLine($"{DateTime.Now:HH:mm:ss} {Declaraciones.RucdeEmpresa} {doc}: {m("estado_envio_sunat")} {m("codigo_respuesta_sunat")} {m("observaciones")}")
        End Sub

        ''' <summary>sendBill with the company's SOL user; the CDR's code gives the states as Monitor
        ''' SUNAT reads them (0 accepted, 0xxx observed, any other rejected).</summary>
        Private Sub Enviar(zip As String, ruta As String, nombre As String, td As String, serie As Integer, numero As Integer,
                           m As Dictionary(Of String, Object), archivos As Dictionary(Of String, Byte()))
            Dim cdrZip As String = ruta & "R-" & Path.GetFileNameWithoutExtension(nombre) & ".zip"
            m("intento_envio") = 1
            m("fecha_envio_sunat") = DateTime.Now
            Dim ok As Boolean = New SendSunat().SendDocumentEnhanced(zip, cdrZip)
            If Not File.Exists(cdrZip) Then
                ' No CDR: a handled SUNAT fault is in the send log (tbl_logsunverificador), any other failure
                ' with its message in SendSunat's LogsSunat file.
                If Not ok Then
                    Dim log As String = Path.Combine(Path.GetDirectoryName(Declaraciones.RutaSunatErrores), "LogsSunat", $"logs_sunat_{DateTime.Now:yyyyMMdd}.txt")
                    Dim linea As String = If(File.Exists(log), File.ReadLines(log).LastOrDefault(Function(l) l.Contains(Path.GetFileName(zip))), Nothing)
                    m("observaciones") = If(linea Is Nothing, "Sin respuesta de SUNAT.", linea.Substring(linea.IndexOf("Mensaje: ") + 9))
                    Return
                End If
                m("observaciones") = "Sin respuesta de SUNAT."
                Using cmd As New MySqlCommand("SELECT codigo, envio FROM tbl_logsunverificador WHERE tip=@td AND serie=@serie AND documento=@numero", BDTools.cnMySQL)
                    cmd.Parameters.AddWithValue("@td", td)
                    cmd.Parameters.AddWithValue("@serie", serie)
                    cmd.Parameters.AddWithValue("@numero", numero)
                    Using r As MySqlDataReader = cmd.ExecuteReader()
                        If r.Read() Then
                            m("codigo_respuesta_sunat") = r(0).ToString()
                            m("observaciones") = r(1).ToString()
                        End If
                    End Using
                End Using
                Return
            End If
            Dim bytes As Byte() = File.ReadAllBytes(cdrZip)
            Dim cdrXml As String = Path.ChangeExtension(cdrZip, ".xml")
            Using z As New ZipArchive(New MemoryStream(bytes), ZipArchiveMode.Read)
                Dim entrada As ZipArchiveEntry = z.Entries.First(Function(e) e.Name.EndsWith(".xml", StringComparison.OrdinalIgnoreCase))
                entrada.ExtractToFile(cdrXml, True)
            End Using
            Dim xml As New XmlDocument()
            xml.Load(cdrXml)
            Const cbc As String = "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2"
            Dim codigo As String = xml.GetElementsByTagName("ResponseCode", cbc)(0)?.InnerText.Trim()
            Dim estado As String = If(codigo = "0", "ACEPTADO", If(codigo IsNot Nothing AndAlso codigo.StartsWith("0"), "OBSERVADO", "RECHAZADO"))
            m("estado_envio_sunat") = estado
            m("estado_comprobante") = estado
            m("codigo_respuesta_sunat") = codigo
            m("observaciones") = xml.GetElementsByTagName("Description", cbc)(0)?.InnerText
            m("fecha_respuesta") = DateTime.Now
            m("ruta_cdr_zip") = cdrZip
            m("ruta_cdr_xml") = cdrXml
            m("cdr_respuesta_base64") = Convert.ToBase64String(bytes)
            archivos("CDR_XML") = File.ReadAllBytes(cdrXml)
        End Sub

        ''' <summary>The monitor row of the document; its id.</summary>
        Private Function Insertar(td As String, serie As Integer, numero As Integer, fecha As Object, prefijo As String,
                                  m As Dictionary(Of String, Object)) As Long
            Dim columnas As New List(Of String)(m.Keys)
            Using cmd As New MySqlCommand(
                    "INSERT INTO tbl_monitor_sunat_pe (ruc_emisor, prefijo, tipo_documento, serie, numero, fecha_emision, " &
                    String.Join(", ", columnas) & ") VALUES (@ruc, @prefijo, @td, @serie, @numero, @fecha, @" &
                    String.Join(", @", columnas) & ")", BDTools.cnMySQL)
                cmd.Parameters.AddWithValue("@ruc", Declaraciones.RucdeEmpresa)
                cmd.Parameters.AddWithValue("@prefijo", prefijo)
                cmd.Parameters.AddWithValue("@td", td)
                cmd.Parameters.AddWithValue("@serie", serie)
                cmd.Parameters.AddWithValue("@numero", numero)
                cmd.Parameters.AddWithValue("@fecha", fecha)
                For Each c As String In columnas
                    cmd.Parameters.AddWithValue("@" & c, m(c))
                Next
                cmd.ExecuteNonQuery()
                Return cmd.LastInsertedId
            End Using
        End Function

        ''' <summary>A file of the row as sendmail reads it: base64, size and SHA-256 (lowercase hex).</summary>
        Private Sub Guardar(id As Long, tipo As String, bytes As Byte())
            Using sha As SHA256 = SHA256.Create(),
                  cmd As New MySqlCommand(
                    "INSERT INTO tbl_monitor_sunat_archivos (monitor_id, tipo_archivo, contenido_b64, bytes_originales, hash_sha256, fecha_expiracion) " &
                    "VALUES (@id, @tipo, @b64, @n, @hash, NOW() + INTERVAL @dias DAY)", BDTools.cnMySQL)
                cmd.Parameters.AddWithValue("@id", id)
                cmd.Parameters.AddWithValue("@tipo", tipo)
                cmd.Parameters.AddWithValue("@b64", Convert.ToBase64String(bytes))
                cmd.Parameters.AddWithValue("@n", bytes.Length)
                cmd.Parameters.AddWithValue("@hash", BitConverter.ToString(sha.ComputeHash(bytes)).Replace("-", "").ToLowerInvariant())
                cmd.Parameters.AddWithValue("@dias", DiasArchivos)
                cmd.ExecuteNonQuery()
            End Using
        End Sub
    End Module
End Namespace
