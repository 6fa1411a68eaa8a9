' Builds and writes UBL XML for single sales documents, builds the daily summary and void batches
' that group them, and reads zipped responses back. MakeFileXMLSignPrint picks a UBL builder by
' document type code and serializes its result into RutaSunatInbox. It then post-processes the
' file with ToolsDE.LimpiaXMLFile, signs only despatch advices and hands printable types to
' InvocaImpresiones. The summary and void routines follow one pattern: bump a per-day counter row
' in tbl_corresunat and read it back, derive a RUC-RC/RA-yyyyMMdd-nnnnn name, create a working
' folder through Creararchivo, call the matching ResumenDiario or Baja builder and log the batch
' in tbl_logsunat. These routines assign the shared DocumentoElectronico, xmlFilename and
' xmlSignedFilename values instead of returning them, so each call overwrites what the previous
' one left.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports RalraLio.ConstantesDE.Formatos
Imports System.Xml.Serialization
Imports System.Web
Imports System.Web.Services
Imports Ionic.Utils
Imports Ionic.Utils.Zip
Imports UblLarsen.Ubl2
Imports UblLarsen.Ubl2.Cac
Imports UblLarsen.Ubl2.Udt


Module Invocador
    ''' <summary>
    ''' Ensures that &lt;app dir&gt;\Carpeta\ and a subfolder inside it exist, and returns the
    ''' subfolder path with a trailing backslash. When make is empty the subfolder is a fresh GUID,
    ''' so every call gets its own folder; when make is given, repeated calls reuse the same folder.
    ''' idcli is appended as one line to ruc.dni in that folder, so a reused folder gains a line per
    ''' call instead of a replaced file. Example: Carpeta="Documentos", make="X" returns &lt;app
    ''' dir&gt;\Documentos\X\.
    ''' </summary>
    Public Function Creararchivo(ByVal idcli As String, ByVal Carpeta As String, Optional ByVal make As String = "") As String

        ' DirectoryPath is the executable's folder, so every working folder built here sits beside
        ' the program.
        Dim direcc As String = My.Application.Info.DirectoryPath & "\" & Carpeta & "\"
        Dim existe = Directory.Exists(direcc)
        If existe = False Then
            My.Computer.FileSystem.CreateDirectory(direcc)
        Else

        End If
        Dim subcarpeta As String
        If make.Length = 0 Then
            subcarpeta = System.Guid.NewGuid.ToString & "\"
        Else
            subcarpeta = make & "\"
        End If


        existe = Directory.Exists(direcc & subcarpeta)
        If existe = False Then
            My.Computer.FileSystem.CreateDirectory(direcc & subcarpeta)
        Else
        End If
        ' The second argument True opens ruc.dni in append mode; Close must run so the line is
        ' flushed before the caller uses the folder.
        Dim archi As IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(direcc & subcarpeta & "\ruc.dni", True)
        archi.WriteLine(idcli)
        archi.Close()
        Return direcc & subcarpeta
    End Function
    ''' <summary>
    ''' Runs the same steps as Creararchivo: folder creation, the GUID fallback when make is empty
    ''' and the append to ruc.dni. It returns the same subfolder path with a trailing backslash.
    ''' </summary>
    Public Function dir_Documento(ByVal idcli As String, ByVal Carpeta As String, Optional ByVal make As String = "") As String

        Dim direcc As String = My.Application.Info.DirectoryPath & "\" & Carpeta & "\"
        Dim existe = Directory.Exists(direcc)
        If existe = False Then
            My.Computer.FileSystem.CreateDirectory(direcc)
        Else

        End If
        Dim subcarpeta As String
        If make.Length = 0 Then
            subcarpeta = System.Guid.NewGuid.ToString & "\"
        Else
            subcarpeta = make & "\"
        End If


        existe = Directory.Exists(direcc & subcarpeta)
        If existe = False Then
            My.Computer.FileSystem.CreateDirectory(direcc & subcarpeta)
        Else
        End If
        Dim archi As IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(direcc & subcarpeta & "\ruc.dni", True)
        archi.WriteLine(idcli)
        archi.Close()
        Return direcc & subcarpeta
    End Function
    ''' <summary>
    ''' Creates a new GUID-named folder under &lt;app dir&gt;\Tmp\ on every call and returns it with
    ''' a trailing backslash; unlike Creararchivo it writes no ruc.dni.
    ''' </summary>
    Public Function Creararchivotmp() As String
        Dim direcc As String = My.Application.Info.DirectoryPath & "\Tmp\"
        Dim existe = Directory.Exists(direcc)
        If existe = False Then
            My.Computer.FileSystem.CreateDirectory(direcc)
        Else
        End If
        Dim subcarpeta As String = System.Guid.NewGuid.ToString & "\"
        existe = Directory.Exists(direcc & subcarpeta)
        If existe = False Then
            My.Computer.FileSystem.CreateDirectory(direcc & subcarpeta)
        Else

        End If
        Return direcc & subcarpeta
    End Function
    ''' <summary>
    ''' Sr and Cr are the terminal and sale numbers used in every query and in the file name, and
    ''' print is passed straight to the print routine. Returns False for an empty despatch advice, a
    ''' builder result of Nothing for 01/03, an unknown Tp, a missing certificate or a failed
    ''' signature; otherwise it returns True.
    ''' </summary>
    Public Function MakeFileXMLSignPrint(ByVal Tp As String, ByVal Sr As Integer, ByVal Cr As Integer, ByVal RutaDoc As String, Optional ByVal print As Boolean = True) As Boolean
        Dim nro_serie As String = ""
        Dim LetterType As String = ""


        ' The series letter is B for 03, F for 01 and T for 09. Notes 07/08 take the first
        ' character of the sale's comentarios column, so a note inherits whatever letter is stored
        ' there, and any other Tp leaves it empty.
        Select Case Tp
            Case "03"
                LetterType = "B"
            Case "01"
                LetterType = "F"
            Case "07", "08"
                LetterType = Conexion.BuscarDato("select left(comentarios,1) from tbl_ventah where id_terminal=" & Sr & " and id_venta=" & Cr & " and tipdoc='" & Tp & "'", 0)
            Case "09"
                LetterType = "T"
        End Select


        ' Worked name: Tp="01", Sr=1, Cr=45 gives <RUC>-01-F001-0000045.xml. PadLeft only widens,
        ' so an Sr above 999 or a Cr above 9999999 produces a longer segment rather than a
        ' truncated one.
        DocumentoElectronico = Declaraciones.RucdeEmpresa & "-" & Tp & "-" & LetterType & Sr.ToString.PadLeft(3, "0") & "-" & Cr.ToString.PadLeft(7, "0") & ".xml"


        ' The unsigned XML is written to the inbox path; xmlSignedFilename pairs the same name
        ' with the caller's RutaDoc folder.
        xmlFilename = RutaSunatInbox & DocumentoElectronico
        xmlSignedFilename = RutaDoc & DocumentoElectronico

        Dim invoice As UblLarsen.Ubl2.InvoiceType = Nothing
        Dim guiaremision As UblLarsen.Ubl2.DespatchAdviceType = Nothing
        Dim notacredito As UblLarsen.Ubl2.CreditNoteType = Nothing
        Dim notadebito As UblLarsen.Ubl2.DebitNoteType = Nothing
        ' At most one of the four variables is filled, depending on Tp; the rest stay Nothing, and
        ' the serialization branch below reads the one that matches Tp.
        Select Case Tp
            Case "03"
                invoice = Boleta21.XMLBoletaData(Tp, Sr, Cr)
            Case "01"
                Dim condp As Integer = Conexion.BuscarDato("select id_condpago from tbl_ventah where id_terminal=" & Sr & " and id_venta=" & Cr & " and tipdoc='" & Tp & "'", 0)

                ' For invoices the stored payment condition chooses the builder: the free-transfer
                ' condition uses its dedicated generator, and every other condition uses
                ' Factura21.
                If condp = ValidacionComprobanteBase.CONDPAGO_TRANSFERENCIA_GRATUITA Then
                    invoice = FacturaTransferenciaGratuitaCompleta.GenerarFacturaTransferenciaGratuitaXML(Tp, Sr, Cr)
                Else
                    invoice = Factura21.XMLInvoiceData(Tp, Sr, Cr)
                End If
            Case "07"
                notacredito = Ncredito2.XMLCreditNoteData(Tp, Sr, Cr, LetterType)

            Case "08"
                notadebito = NDebito.XMLInvoiceDataND(Tp, Sr, Cr, LetterType)
            Case "09"
                ' The despatch advice builder takes only Sr and Cr; a result of Nothing is treated
                ' below as a guide with nothing to move.
                guiaremision = Guias21.XMLInvoiceGuiasApi(Sr, Cr)
        End Select
        Dim objWriter As New Xml.XmlWriterSettings

        '4.- Generar el documento XML
        If Tp = "09" AndAlso guiaremision Is Nothing Then
            ' Guía vacía: no hay bienes inventariables que trasladar. Cortamos aquí (no se
            ' escribe XML, no se firma, no se envía) y avisamos al usuario. Lo registramos
            ' en el archivo de log.
            EventLogHelper.LogError("MakeFileXMLSignPrint: guía sin ítems trasladables",
                                    New Exception(String.Format("La guía {0}-{1} no tiene artículos inventariables: un servicio no genera guía de remisión.", Sr, Cr)),
                                    String.Format("09 {0}-{1}", Sr, Cr))
            MessageBox.Show("Este documento no tiene bienes que trasladar: sus ítems son servicios (no inventariables)." & vbCrLf & vbCrLf &
                            "Una guía de remisión solo se emite para el traslado de bienes físicos. Un servicio no genera guía de remisión.",
                            "No se puede emitir la guía", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        ElseIf Tp = "09" Then
            ' Despatch advices get explicit formatting: tab indents, CRLF line breaks normalized
            ' by NewLineHandling.Replace and document-level conformance.
            objWriter.Indent = True
            objWriter.IndentChars = vbTab
            objWriter.NewLineChars = vbCrLf
            objWriter.NewLineHandling = NewLineHandling.Replace
            objWriter.ConformanceLevel = ConformanceLevel.Document

            ' UTF8Encoding(False) writes UTF-8 without a byte-order mark.
            objWriter.Encoding = New UTF8Encoding(False)
            '-- Usar XmlSerializerNamespaces para eliminar prefijos ns1, ns2, etc.
            Using objXmlWriter As XmlWriter = XmlWriter.Create(xmlFilename, objWriter)
                ' Prefixes registered here are declared on the root element when Serialize
                ' receives this set, even for namespaces that no element in the document uses.
                Dim ns As New XmlSerializerNamespaces()
                ns.Add("qdt", "urn:oasis:names:specification:ubl:schema:xsd:QualifiedDatatypes-2")
                ns.Add("cbc", "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2")
                ns.Add("sac", "urn:sunat:names:specification:ubl:peru:schema:xsd:SunatAggregateComponents-1")
                ns.Add("udt", "urn:un:unece:uncefact:data:specification:UnqualifiedDataTypesSchemaModule:2")
                ns.Add("cac", "urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2")
                ns.Add("xsi", "http://www.w3.org/2001/XMLSchema-instance")
                ns.Add("ccts", "urn:un:unece:uncefact:documentation:2")
                ns.Add("ext", "urn:oasis:names:specification:ubl:schema:xsd:CommonExtensionComponents-2")
                ns.Add("ds", "http://www.w3.org/2000/09/xmldsig#")

                Dim typeDespacho As Type = GetType(UblLarsen.Ubl2.DespatchAdviceType)
                Dim serializer As New XmlSerializer(typeDespacho)

                serializer.Serialize(objXmlWriter, guiaremision, ns)
            End Using
        ElseIf Tp = "07" Then


            ' Credit notes, and debit notes below, are serialized with tab indents and no explicit
            ' prefix list, so the serializer chooses their prefixes.
            objWriter.Indent = True
            objWriter.IndentChars = vbTab


            Using objXmlWriter As XmlWriter = XmlWriter.Create(xmlFilename, objWriter)
                Dim typeNcredito As Type = GetType(UblLarsen.Ubl2.CreditNoteType)
                Dim serializer As New XmlSerializer(typeNcredito)
                serializer.Serialize(objXmlWriter, notacredito)
            End Using
        ElseIf Tp = "08" Then
            objWriter.Indent = True
            objWriter.IndentChars = vbTab


            Using objXmlWriter As XmlWriter = XmlWriter.Create(xmlFilename, objWriter)
                Dim typeNcredito As Type = GetType(UblLarsen.Ubl2.DebitNoteType)
                Dim serializer As New XmlSerializer(typeNcredito)
                serializer.Serialize(objXmlWriter, notadebito)
            End Using
        Else
            ' Para factura/boleta el builder puede devolver Nothing sin lanzar una excepción
            ' (p.ej. el comprobante no está en la BD, está anulado o la BD activa no es la de
            ' la empresa). En ese caso no escribimos un XML vacío — abortamos con un aviso claro.
            If invoice Is Nothing AndAlso notacredito Is Nothing AndAlso notadebito Is Nothing Then
                ' This branch runs only for a Tp other than 07, 08 and 09, so both note variables
                ' are always Nothing here and the test depends on invoice alone. An unrecognized
                ' Tp builds nothing and also returns False here.
                EventLogHelper.LogError("MakeFileXMLSignPrint: builder devolvió Nothing",
                                        New Exception(String.Format("No se pudo construir el XML para td={0} ser={1} doc={2}. ", Tp, Sr, Cr) &
                                                      "Verifica que el comprobante exista en la BD actual y no esté anulado."),
                                        String.Format("{0} {1}-{2}", Tp, Sr, Cr))
                Return False
            End If

            objWriter.Indent = True
            objWriter.IndentChars = vbTab
            Using objXmlWriter As XmlWriter = XmlWriter.Create(xmlFilename, objWriter)
                Dim typeInvoice As Type = GetType(UblLarsen.Ubl2.InvoiceType)
                Dim serializer As New XmlSerializer(typeInvoice)
                serializer.Serialize(objXmlWriter, invoice)
            End Using
        End If

        ' Post-processing runs on the unsigned inbox file for every type that gets this far,
        ' before the certificate check and the signature.
        ToolsDE.LimpiaXMLFile(xmlFilename)

        ' Guía de remisión: verificar que el certificado de firma (.p12) esté disponible;
        ' si falta, cortamos aquí con un aviso claro en vez de "firmar" nada mudo.
        If Tp = "09" AndAlso Not CertificadoFirma.AsegurarCertificadoLocal() Then
            MessageBox.Show("No se encontró el certificado de firma (.p12) para esta empresa." & vbCrLf & vbCrLf &
                            "Cárgalo en Mantenimiento → Certificados digitales (se guarda en la BD y lo usan todas las terminales), o copia el archivo en:" & vbCrLf &
                            Declaraciones.Certificados,
                            "Certificado de firma no disponible", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        ' Firmado
        Dim ReturnMessage As String = ""
        ' Only despatch advices are signed in this method; for 01, 03, 07 and 08 no firmado
        ' instance is created here.
        Dim firma As firmadoCE.firmado
        If Tp = "09" Then
            firma = New firmadoCE.firmado
            ' SignedXML takes no arguments and returns a path; the check below treats an empty
            ' string, or a path with no file behind it, as failure.
            ReturnMessage = firma.SignedXML
            ' Si no se generó el .zip firmado, no se puede enviar a SUNAT: avisar y no seguir.
            If String.IsNullOrEmpty(ReturnMessage) OrElse Not System.IO.File.Exists(ReturnMessage) Then
                EventLogHelper.LogError("MakeFileXMLSignPrint: la firma de la guía no produjo el .zip",
                                        New Exception(String.Format("09 {0}-{1} sin .zip firmado", Sr, Cr)),
                                        String.Format("09 {0}-{1}", Sr, Cr))
                MessageBox.Show("No se pudo firmar la guía (no se generó el archivo firmado). Revisa el certificado y el log; la guía NO se envió.",
                                "Firma de guía", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
        End If

        ' Printing covers 01, 03, 07 and 08 with identical calls; a 09 reaches Return True without
        ' printing.
        Select Case Tp
            Case "03"
                InvocaImpresiones.MandaImpresionComprobantes(Tp, Sr, Cr, RutaDoc, print)
            Case "01"
                InvocaImpresiones.MandaImpresionComprobantes(Tp, Sr, Cr, RutaDoc, print)
            Case "07"
                InvocaImpresiones.MandaImpresionComprobantes(Tp, Sr, Cr, RutaDoc, print)
            Case "08"
                InvocaImpresiones.MandaImpresionComprobantes(Tp, Sr, Cr, RutaDoc, print)
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Extracts the zip into outputDirectory, overwriting existing files, then reads ResponseCode
    ''' and Description from the XML files and deletes each one after reading it. Returns
    ''' "code|description"; with several XML files only the last one read survives, and with none
    ''' the result is "|". Errors from reading the zip reach the caller.
    ''' </summary>
    Public Function ExtractFileToDirectory(ByVal zipFileName As String, ByVal outputDirectory As String) As String
        ' The Using block closes the archive before the extracted files are searched.
        Using z As ZipFile = ZipFile.Read(zipFileName)

            ' specify the intermediate directories?
            System.IO.Directory.CreateDirectory(outputDirectory)

            ' This extraction specifies true to overwrite existing files.
            z.ExtractAll(outputDirectory, True)
        End Using
        Dim devu, resp As String
        devu = ""
        resp = ""
        ' The search root is RutaSunatTempo and all its subfolders, not outputDirectory, so
        ' extracted files are found only when outputDirectory lies under it.
        For Each foundFile As String In My.Computer.FileSystem.GetFiles(Declaraciones.RutaSunatTempo, Microsoft.VisualBasic.FileIO.SearchOption.SearchAllSubDirectories, "*.xml")
            devu = ToolsDE.ExtraeSummary(foundFile, "ResponseCode")
            resp = ToolsDE.ExtraeSummary(foundFile, "Description")
            System.IO.File.Delete(foundFile)
        Next
        Return devu + "|" + resp
    End Function
    ''' <summary>
    ''' Extracts like ExtractFileToDirectory, but each XML found is moved into RutaSunatDraft
    ''' instead of deleted. Any exception, from a bad zip to a failed move, becomes the fixed reply
    ''' "0|Sunat no da respuesta".
    ''' </summary>
    Public Function ExtractFileToDirectorySummary(ByVal zipFileName As String, ByVal outputDirectory As String) As String
        Try
            Using z As ZipFile = ZipFile.Read(zipFileName)
                If Not System.IO.Directory.Exists(outputDirectory) Then
                    ' Crear el directorio
                    System.IO.Directory.CreateDirectory(outputDirectory)
                End If

                ' This extraction specifies true to overwrite existing files.
                z.ExtractAll(outputDirectory, True)
            End Using

            ' Procesar los archivos XML encontrados
            Dim devu As String = ""
            Dim resp As String = ""

            For Each foundFile As String In My.Computer.FileSystem.GetFiles(Declaraciones.RutaSunatTempo, Microsoft.VisualBasic.FileIO.SearchOption.SearchAllSubDirectories, "*.xml")
                devu = ToolsDE.ExtraeSummary(foundFile, "ResponseCode")
                resp = ToolsDE.ExtraeSummary(foundFile, "Description")
                Dim fileN As String = System.IO.Path.GetFileName(foundFile)
                ' MoveFile does not overwrite, so an existing draft with the same name is deleted
                ' first and the newest response replaces it.
                If IO.File.Exists(ConstantesDE.Formatos.RutaSunatDraft & fileN) Then
                    IO.File.Delete(ConstantesDE.Formatos.RutaSunatDraft & fileN)
                End If
                ' UIOption.AllDialogs can show progress or error dialogs, and ThrowException turns
                ' a user cancel into an exception, which the Catch maps to the fixed reply.
                My.Computer.FileSystem.MoveFile(foundFile, ConstantesDE.Formatos.RutaSunatDraft & fileN, Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException)
            Next

            ' Devolver el resultado
            Return devu + "|" + resp
        Catch ex As Exception
            Return "0|Sunat no da respuesta"
        End Try
    End Function
    ''' <summary>
    ''' Builds one RC summary covering the boletas (tipdoc 03) of cash session id whose client joins
    ''' tbl_clientes. If no row matches, nothing is written and no counter number is used.
    ''' </summary>
    Public Sub SendResumenes(ByVal id As Integer)
        Dim vDs As DataSet = New DataSet

        vDs = CargaDS("select tipdoc from (tbl_ventah a inner join tbl_clientes b on a.id_cliente=ruc) where id_caja=" & id & " and tipdoc='03'")
        If vDs.Tables(0).Rows.Count > 0 Then
            ' The upsert creates today's RC row at 1 or increments it, and the SELECT reads the
            ' value back, giving a per-day sequence: the first call gets 1, the second gets 2.
            UpdateRegistrosS("INSERT INTO tbl_corresunat (Dato, Fecha, Cuenta) VALUES ('RC',CURRENT_DATE, 1) ON DUPLICATE KEY UPDATE cuenta=cuenta+1; ")
            Dim ultcorr As Integer = Conexion.BuscarDato("SELECT CUENTA FROM tbl_corresunat WHERE DATO='RC' and fecha=current_date", 0)
            ' Example: ultcorr=3 gives <RUC>-RC-yyyyMMdd-00003.xml with the current date.
            ' carp_name is the same text without .xml and names both the working folder and the
            ' log key.
            Dim file_name As String = Declaraciones.RucdeEmpresa & "-RC-" + Format(Now.Date(), "yyyyMMdd") & "-" & ultcorr.ToString.PadLeft(5, "0") & ".xml"
            'RUC - RC - YYYYMMDD - nn.
            Dim carp_name = Declaraciones.RucdeEmpresa & "-RC-" + Format(Now.Date(), "yyyyMMdd") & "-" & ultcorr.ToString.PadLeft(5, "0")
            DocumentoElectronico = file_name
            ' idcli 0 is written to ruc.dni in the new Documentos\<carp_name>\ folder.
            Dim ff As String = Creararchivo(0, "Documentos", carp_name)
            xmlSignedFilename = ff & DocumentoElectronico
            ' The builder receives the padded counter and the inbox path for its XML, while
            ' xmlSignedFilename now points into the new folder.
            ResumenDiario.XMLSummaryData(id, ultcorr.ToString.PadLeft(5, "0"), RutaSunatInbox & file_name, carp_name)
            ' The row is keyed by carp_name, so a repeat for the same name resets the description
            ' to Generado instead of adding a row.
            UpdateRegistrosS("INSERT INTO tbl_logsunat (id, Evento,caja,code, Descripcion) VALUES ('" & carp_name & "',''," & id & ",'', 'Generado') ON DUPLICATE KEY UPDATE descripcion='Generado';")
        End If

        ' The dataset is disposed whether or not a summary was built.
        vDs.Dispose()
    End Sub
    ''' <summary>
    ''' Builds an RC summary for a single sale identified by Tipo, Serie (terminal) and Documento.
    ''' The builder receives it as Tipo-Serie-Documento without padding, for example 03-1-45.
    ''' </summary>
    Public Sub ResumenEnviarBoleta(ByVal Tipo As String, ByVal Serie As Integer, ByVal Documento As Integer)
        Dim vDs As DataSet = New DataSet

        vDs = CargaDS("select tipdoc from (tbl_ventah a inner join tbl_clientes b on a.id_cliente=ruc) where id_terminal=" & Serie & " and id_venta=" & Documento & " and tipdoc='" & Tipo & "'")
        If vDs.Tables(0).Rows.Count > 0 Then
            UpdateRegistrosS("INSERT INTO tbl_corresunat (Dato, Fecha, Cuenta) VALUES ('RC',CURRENT_DATE, 1) ON DUPLICATE KEY UPDATE cuenta=cuenta+1; ")
            Dim ultcorr As Integer = Conexion.BuscarDato("SELECT CUENTA FROM tbl_corresunat WHERE DATO='RC' and fecha=current_date", 0)
            Dim file_name As String = Declaraciones.RucdeEmpresa & "-RC-" + Format(Now.Date(), "yyyyMMdd") & "-" & ultcorr.ToString.PadLeft(5, "0") & ".xml"
            'RUC - RC - YYYYMMDD - nn.
            Dim carp_name = Declaraciones.RucdeEmpresa & "-RC-" + Format(Now.Date(), "yyyyMMdd") & "-" & ultcorr.ToString.PadLeft(5, "0")
            DocumentoElectronico = file_name
            Dim ff As String = Creararchivo(0, "Documentos", carp_name)
            xmlSignedFilename = ff & DocumentoElectronico
            Dim identi As String = Tipo & "-" & Serie & "-" & Documento
            ResumenDiario.XMLSummaryDataBoleta(identi, ultcorr.ToString.PadLeft(5, "0"), RutaSunatInbox & file_name, carp_name)
            ' Tags the document in tbl_logsunverificador with origin OK; if the row already
            ' exists, its doc_envio is set to this batch's folder name.
            UpdateRegistrosS("INSERT ignore INTO tbl_logsunverificador (origen, tip, serie, documento) VALUES ('OK', '" & Tipo & "', " & Serie & ", " & Documento & ") ON DUPLICATE KEY UPDATE doc_envio='" & carp_name & "' ")
            ' Here the caja column holds the Tipo-Serie-Documento text instead of a cash session
            ' id.
            UpdateRegistrosS("INSERT INTO tbl_logsunat (id, Evento,caja,code, Descripcion) VALUES ('" & carp_name & "','','" & identi & "','', 'Generado') ON DUPLICATE KEY UPDATE descripcion='Generado';")
        End If

        vDs.Dispose()
    End Sub
    ''' <summary>
    ''' Works like SendResumenes but only for boletas with estado=99, writes under Anulaciones and
    ''' builds with XMLSummaryDataMod. It draws from the same RC counter, so it shares one daily
    ''' sequence with the regular summaries.
    ''' </summary>
    Public Sub SendResumenesMod(ByVal id As Integer)
        Dim vDs As DataSet = New DataSet

        vDs = CargaDS("select tipdoc from (tbl_ventah a inner join tbl_clientes b on a.id_cliente=ruc) where id_caja=" & id & " and tipdoc='03' and a.estado=99")
        If vDs.Tables(0).Rows.Count > 0 Then
            UpdateRegistrosS("INSERT INTO tbl_corresunat (Dato, Fecha, Cuenta) VALUES ('RC',CURRENT_DATE, 1) ON DUPLICATE KEY UPDATE cuenta=cuenta+1; ")
            Dim ultcorr As Integer = Conexion.BuscarDato("SELECT CUENTA FROM tbl_corresunat WHERE DATO='RC' and fecha=current_date", 0)
            Dim file_name As String = Declaraciones.RucdeEmpresa & "-RC-" + Format(Now.Date(), "yyyyMMdd") & "-" & ultcorr.ToString.PadLeft(5, "0") & ".xml"
            'RUC - RC - YYYYMMDD - nn.
            Dim carp_name = Declaraciones.RucdeEmpresa & "-RC-" + Format(Now.Date(), "yyyyMMdd") & "-" & ultcorr.ToString.PadLeft(5, "0")
            DocumentoElectronico = file_name
            Dim ff As String = Creararchivo(0, "Anulaciones", carp_name)
            xmlSignedFilename = ff & DocumentoElectronico
            ResumenDiario.XMLSummaryDataMod(id, ultcorr.ToString.PadLeft(5, "0"), RutaSunatInbox & file_name, carp_name)
            UpdateRegistrosS("INSERT INTO tbl_logsunat (id, Evento,caja,code, Descripcion) VALUES ('" & carp_name & "',''," & id & ",'', 'Generado') ON DUPLICATE KEY UPDATE descripcion='Generado';")
        End If

        vDs.Dispose()
    End Sub
    ''' <summary>
    ''' Per-document counterpart of SendResumenesMod. The verifier row uses origin RA while the
    ''' counter and file name use RC.
    ''' </summary>
    Public Sub SendResumenesModBoleta(ByVal Tipo As String, ByVal Serie As Integer, ByVal Documento As Integer)
        Dim vDs As DataSet = New DataSet

        vDs = CargaDS("select tipdoc from (tbl_ventah a inner join tbl_clientes b on a.id_cliente=ruc) where id_terminal=" & Serie & " and id_venta=" & Documento & " and tipdoc='" & Tipo & "' and a.estado=99")
        If vDs.Tables(0).Rows.Count > 0 Then
            UpdateRegistrosS("INSERT INTO tbl_corresunat (Dato, Fecha, Cuenta) VALUES ('RC',CURRENT_DATE, 1) ON DUPLICATE KEY UPDATE cuenta=cuenta+1; ")
            Dim ultcorr As Integer = Conexion.BuscarDato("SELECT CUENTA FROM tbl_corresunat WHERE DATO='RC' and fecha=current_date", 0)
            Dim file_name As String = Declaraciones.RucdeEmpresa & "-RC-" + Format(Now.Date(), "yyyyMMdd") & "-" & ultcorr.ToString.PadLeft(5, "0") & ".xml"
            'RUC - RC - YYYYMMDD - nn.
            Dim carp_name = Declaraciones.RucdeEmpresa & "-RC-" + Format(Now.Date(), "yyyyMMdd") & "-" & ultcorr.ToString.PadLeft(5, "0")
            DocumentoElectronico = file_name
            Dim ff As String = Creararchivo(0, "Anulaciones", carp_name)
            xmlSignedFilename = ff & DocumentoElectronico
            Dim idbaja As String = Tipo & "-" & Serie & "-" & Documento
            ResumenDiario.XMLSummaryDataModBoleta(idbaja, ultcorr.ToString.PadLeft(5, "0"), RutaSunatInbox & file_name, carp_name)
            UpdateRegistrosS("INSERT ignore INTO tbl_logsunverificador (origen, tip, serie, documento) VALUES ('RA', '" & Tipo & "', " & Serie & ", " & Documento & ") ON DUPLICATE KEY UPDATE doc_envio='" & carp_name & "' ")
            UpdateRegistrosS("INSERT INTO tbl_logsunat (id, Evento,caja,code, Descripcion) VALUES ('" & carp_name & "','','" & idbaja & "','', 'Generado') ON DUPLICATE KEY UPDATE descripcion='Generado';")
        End If

        vDs.Dispose()
    End Sub
    ''' <summary>
    ''' Builds one RA void batch for the facturas (tipdoc 01) with estado=99 in cash session id,
    ''' numbered from the per-day RA counter.
    ''' </summary>
    Public Sub sendBajas(ByVal id As Integer)
        Dim vDs As DataSet = New DataSet

        vDs = CargaDS("select tipdoc,concat(case when tipdoc='03' then 'B' else 'F' end, lpad(id_terminal,3,'0')) Serie, lpad(id_venta,7,'0') Corre  from tbl_ventah where id_caja=" & id & " and tipdoc='01' and estado=99")
        If vDs.Tables(0).Rows.Count > 0 Then
            UpdateRegistrosS("INSERT INTO tbl_corresunat (Dato, Fecha, Cuenta) VALUES ('RA',CURRENT_DATE, 1) ON DUPLICATE KEY UPDATE cuenta=cuenta+1; ")
            Dim ultcorr As Integer = Conexion.BuscarDato("SELECT CUENTA FROM tbl_corresunat WHERE DATO='RA' AND FECHA=CURRENT_DATE()", 0)
            ' The counter is incremented again after it is read, so each call advances it by two.
            ' The first call of the day reads 1 and leaves 2; the next upsert makes 3 and reads 3,
            ' giving names 00001, 00003, 00005.
            UpdateRegistrosS("update tbl_corresunat set cuenta=cuenta+1 WHERE DATO='RA' AND FECHA=CURRENT_DATE() ")
            Dim file_name As String = Declaraciones.RucdeEmpresa & "-RA-" + Format(Now.Date(), "yyyyMMdd") & "-" & ultcorr.ToString.PadLeft(5, "0") & ".xml"
            'RUC - RA - YYYYMMDD - nn.
            Dim carp_name = Declaraciones.RucdeEmpresa & "-RA-" + Format(Now.Date(), "yyyyMMdd") & "-" & ultcorr.ToString.PadLeft(5, "0")
            DocumentoElectronico = file_name
            Dim ff As String = Creararchivo(0, "Anulaciones", carp_name)
            xmlSignedFilename = ff & DocumentoElectronico
            Baja.XMLBajaData(id, 1, RutaSunatInbox & file_name, carp_name)
            ' code is stored as SQL null here, whereas the RC routines store an empty string.
            UpdateRegistrosS("INSERT INTO tbl_logsunat (id, Evento,caja,code, Descripcion) VALUES ('" & carp_name & "',''," & id & ",null, 'Generado') ON DUPLICATE KEY UPDATE descripcion='Generado';")
        End If

        vDs.Dispose()
    End Sub
    ''' <summary>
    ''' Builds an RA void batch for a single sale with estado=99. It writes the
    ''' tbl_logsunverificador row before calling the builder, so the verifier entry exists even if
    ''' XMLBajaDataFacturas throws.
    ''' </summary>
    Public Sub EnviarBajaFactura(ByVal Tipo As String, ByVal Serie As Integer, ByVal Documento As Integer)
        Dim vDs As DataSet = New DataSet

        vDs = CargaDS("select tipdoc,concat(case when tipdoc='03' then 'B' else 'F' end, lpad(id_terminal,3,'0')) Serie, lpad(id_venta,7,'0') Corre  from tbl_ventah where id_terminal=" & Serie & " and id_venta=" & Documento & " and tipdoc='" & Tipo & "' and estado=99")
        If vDs.Tables(0).Rows.Count > 0 Then
            UpdateRegistrosS("INSERT INTO tbl_corresunat (Dato, Fecha, Cuenta) VALUES ('RA',CURRENT_DATE, 1) ON DUPLICATE KEY UPDATE cuenta=cuenta+1; ")
            Dim ultcorr As Integer = Conexion.BuscarDato("SELECT CUENTA FROM tbl_corresunat WHERE DATO='RA' AND FECHA=CURRENT_DATE()", 0)
            ' This is the same double increment as sendBajas on the same RA row, so batch voids
            ' and single voids draw from one daily sequence.
            UpdateRegistrosS("update tbl_corresunat set cuenta=cuenta+1 WHERE DATO='RA' AND FECHA=CURRENT_DATE() ")
            Dim file_name As String = Declaraciones.RucdeEmpresa & "-RA-" + Format(Now.Date(), "yyyyMMdd") & "-" & ultcorr.ToString.PadLeft(5, "0") & ".xml"
            'RUC - RA - YYYYMMDD - nn.
            Dim carp_name = Declaraciones.RucdeEmpresa & "-RA-" + Format(Now.Date(), "yyyyMMdd") & "-" & ultcorr.ToString.PadLeft(5, "0")
            DocumentoElectronico = file_name
            Dim ff As String = Creararchivo(0, "Anulaciones", carp_name)
            xmlSignedFilename = ff & DocumentoElectronico
            Dim identi As String = Tipo & "-" & Serie & "-" & Documento
            UpdateRegistrosS("INSERT ignore INTO tbl_logsunverificador (origen, tip, serie, documento) VALUES ('RA', '" & Tipo & "', " & Serie & ", " & Documento & ") ON DUPLICATE KEY UPDATE doc_envio='" & carp_name & "' ")
            Baja.XMLBajaDataFacturas(identi, 1, RutaSunatInbox & file_name, carp_name)
            UpdateRegistrosS("INSERT INTO tbl_logsunat (id, Evento,caja,code, Descripcion) VALUES ('" & carp_name & "','','" & identi & "',null, 'Generado') ON DUPLICATE KEY UPDATE descripcion='Generado';")
        End If

        vDs.Dispose()
    End Sub



End Module
