Imports System.Net
Imports System.Data.SqlClient
Imports System.IO
Imports System.Data.OleDb
Imports System.Xml

Imports System.Drawing.Drawing2D
Imports System.Security.Cryptography
Imports System.IO.Ports
Imports System.Text
Imports System.Net.Mail
Imports WeifenLuo.WinFormsUI.Docking
Imports System.Collections.Generic
Imports WeifenLuo.WinFormsUI.Docking.DockPanel
Imports MaterialSkin

''' <summary>
''' Holds process-wide settings and shared helpers: module fields carry folder paths, PDF fonts and
''' colors, mail and FTP endpoints, database connection values and session flags that other code
''' reads directly. Field initializers run in declaration order when the module is first used, and
''' the documents root is resolved then by ResolverRutaDocumentos, which also creates it on disk.
''' VariableGlobales later overwrites the certificate and database fields from the registry and
''' server configuration, so code reading ServerIPBD, BDNom or Puerto before that call sees the
''' inline defaults. The routines below look up a client's tax data over HTTP, store its addresses,
''' purge old document folders and expired server rows, and check user roles.
''' </summary>
Module Declaraciones

    Public ValorDecimal As Double, ParteEntera As Long, ParteDecimal As Double
    Public materialSkinManager As MaterialSkinManager
    Public LastControl As Object
    Public LastControlContent As String
    Public ItemSec As Integer

    Public Privilegiado As Boolean = False ' variable trnasicional para permitir o no, que se haga CXC

    ''' <summary>
    ''' Ruta ends up as a tmp folder under the startup folder, for example C:\App\tmp when the
    ''' program runs from C:\App. The folder is not created here; creatmp does that.
    ''' </summary>
    Private appPath As String = Application.StartupPath
    Private tempFolderName As String = "tmp"
    Private tempFolderPath As String = Path.Combine(appPath, tempFolderName)
    Public Ruta As String = tempFolderPath

    Public CadenaFirma As String = ""

    ''' <summary>
    ''' Captured once at module initialization, so it keeps the start-up date even if the program
    ''' stays open past midnight.
    ''' </summary>
    Public FechaEMitida As Date = Now.Date
    Public TotalPge As Integer = 1
    ''' <summary>
    ''' Ticket fonts for iTextSharp. Style 1 is bold and 0 is normal in iTextSharp's style flags, so
    ''' FontDeatilTikN is the bold variant of FontDeatilTik.
    ''' </summary>
    Public FontDeatilTik As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("VERDANA", 6)
    Public FontDeatilTikN As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("VERDANA", 6, 1, iTextSharp.text.BaseColor.BLACK)
    Public FontHeaderTik As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("VERDANA", 6, 0, iTextSharp.text.BaseColor.BLACK)

    Public NegaFont As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("Arial", 6, iTextSharp.text.BaseColor.RED)

    Public FontTitle As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("VERDANA", 12, 1, iTextSharp.text.BaseColor.BLACK)
    Public Fontheaders As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("VERDANA", 12, 1, iTextSharp.text.BaseColor.BLACK)
    Public FontDocument As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("VERDANA", 10, 1, iTextSharp.text.BaseColor.BLACK)
    Public FontBody As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("VERDANA", 10)
    ''' <summary>
    ''' Header, detail and border colors are all built from this one light-gray hex, so changing
    ''' ColorText changes all three. It must stay declared above them because field initializers run
    ''' in declaration order.
    ''' </summary>
    Private ColorText As String = "#bababa"
    Public TabelHeaderBackGroundColor As iTextSharp.text.BaseColor = iTextSharp.text.html.WebColors.GetRGBColor(ColorText)
    Public TableDetailBackGroundColor As iTextSharp.text.BaseColor = iTextSharp.text.html.WebColors.GetRGBColor(ColorText)
    Public LineColor As iTextSharp.text.BaseColor = iTextSharp.text.html.WebColors.GetRGBColor("#000000")
    Public BorderColor As iTextSharp.text.BaseColor = iTextSharp.text.html.WebColors.GetRGBColor(ColorText)

    Public ResaltaCelda As iTextSharp.text.BaseColor = iTextSharp.text.html.WebColors.GetRGBColor("#FFF01F")
    Public ResaltaCeldaCritic As iTextSharp.text.BaseColor = iTextSharp.text.html.WebColors.GetRGBColor("#FF6B6B")


    'Variables PDF
    Public titleFont = iTextSharp.text.FontFactory.GetFont("Arial", 8, iTextSharp.text.Font.BOLD)
    ''' <summary>
    ''' These fields and titleFont above have no As clause, so they are typed Object and every call
    ''' made on them is late-bound. Style 0 on titleFontBlue and EmailFont means normal weight.
    ''' </summary>
    Public titleFontBlue = iTextSharp.text.FontFactory.GetFont("Arial", 10, 0, iTextSharp.text.BaseColor.BLUE)
    Public boldTableFont = iTextSharp.text.FontFactory.GetFont("Arial", 6, iTextSharp.text.Font.BOLD)
    Public bodyFont = iTextSharp.text.FontFactory.GetFont("Arial", 6, iTextSharp.text.Font.NORMAL)
    Public FontResalt = iTextSharp.text.FontFactory.GetFont("Arial", 30, iTextSharp.text.Font.BOLD)
    Public EmailFont = iTextSharp.text.FontFactory.GetFont("Arial", 10, 0, iTextSharp.text.BaseColor.BLUE)

    Public DigestResumen As String = ""
    Public Rol As String = ""

    ''' <summary>
    ''' Set by calling ResolverRutaDocumentos during module initialization, so the first use of this
    ''' module can create a folder on disk.
    ''' </summary>
    Public RutaAplicacionDocumentos As String = ResolverRutaDocumentos()
    ''' <summary>
    ''' Unlike the documents root, these folders are fixed under the executable folder and are not
    ''' created here. Each ends in a backslash so a file name can be appended directly.
    ''' </summary>
    Public RutaAplicacionAnuados As String = My.Application.Info.DirectoryPath + "\Anulaciones\"
    Public RutaEnviadosSunat As String = My.Application.Info.DirectoryPath + "\EnSunat\"
    Public RutaEnviadosCliente As String = My.Application.Info.DirectoryPath + "\EnCliente\"
    Public RutaSunatTempo As String = My.Application.Info.DirectoryPath + "\Temp\"
    Public RutaSunatErrores As String = My.Application.Info.DirectoryPath + "\Errores\"

    Public esTactil As Boolean = False
    Public RucdeEmpresa As String = ""
    Public LogoEmpresaPath As String = ""
    Public UsarLoginCentral As Boolean = False
    Public LoginCentralActivo As Boolean = False
    Public AccesosCentralCache As DataTable = Nothing
    Public SaltarCredencialesCentral As Boolean = False
    Public Tipo_documento As String = ""
    ''' <summary>
    ''' Confs is the base for the Email, Download, Sql, Upload and Documentos paths below. They are
    ''' concatenated at initialization, so reassigning Confs later does not change them.
    ''' </summary>
    Public Confs As String = "C:\Windows"
    Public PingState As String = "www.proveedor.example"
    Public Email As String = Confs + "\Email\"
    Public DownloadFTP As String = Confs + "\Download"
    Public DownloadSQL As String = Confs + "\Sql"
    Public UploadFTP As String = Confs + "\Upload"
    Public EmailDocumentos As String = Confs + "\Documentos"
    Public UsuarioFTP As String = "usuarioftp"
    Public PasswordFTP As String = "<FTP_PASSWORD>"
    Public UrlEMAILAutorizacion As String = "http://www.servicio.example/aaa/estado.php?method=get&id="
    Public UploadServerFTP As String = "ftp://ftp.servicio.example/pos/Servidor/"
    Public DownloadServerFTP As String = "ftp://ftp.servicio.example/pos/Terminales/"
    Public DownloadSQLFTP As String = "ftp://ftp.servicio.example/pos/Sql/"
    Public myUrl As String = String.Format("https://api.bincodes.com/cc/xml/<BINCODES_API_KEY>/")
    Public HostEmail As String = "mail.servicio.example"
    Public UserEmail As String = "alertas@servicio.example"
    ''' <summary>
    ''' CBool of the text "0" is False, so SMTP sends go without SSL unless this field is
    ''' reassigned.
    ''' </summary>
    Public SslEmail As Boolean = CBool("0")
    Public PassEmail As String = "<SMTP_PASSWORD>"
    Public Certificados As String = ""
    Public CertPassword As String = ""
    Public CertName As String = ""
    Public UserSunat As String = "MODDATOS"
    Public PassSunat As String = "MODDATOS"
    Public ModoSunat As Boolean = False
    ''' <summary>
    ''' Defaults used until VariableGlobales replaces them with values read through
    ''' ConfigServidorMod. 3306 is MySQL's default port.
    ''' </summary>
    Public ServerIPBD As String = "localhost"
    Public BDNom As String = "PrirorioPos"
    Public Puerto As String = "3306"
    Public Sincroniza As Boolean = False
    Public FormaPersonal As Integer = 0
    Public ConPago As Integer = 1

    'Lee la ruta de documentos desde el registro de Windows.
    'Si no existe o es invalida, usa el valor default.
    Private Function ResolverRutaDocumentos() As String
        ' Fallback under the executable folder. It is returned when the registry value is missing
        ' or blank, and also when any step below throws.
        Dim rutaDefault As String = My.Application.Info.DirectoryPath + "\Documentos\"

        Try
            ' Registry.GetValue returns Nothing when the key is absent and the given default when
            ' only the value is absent. Convert.ToString turns Nothing into an empty string, so
            ' both cases fall through to the default.
            Dim vRuta As String = Convert.ToString(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\RalraLio", "DocumentosPath", ""))
            If Not String.IsNullOrWhiteSpace(vRuta) Then
                ' Normalizes to exactly one trailing backslash, so callers can append file names
                ' directly. For example, both D:\Docs\\ and D:\Docs become D:\Docs\.
                Dim rutaFinal As String = vRuta.TrimEnd("\"c) + "\"
                ' A configured path that does not exist yet is created here. CreateDirectory does
                ' nothing if the folder already exists; if it throws, the default path is returned
                ' instead.
                IO.Directory.CreateDirectory(rutaFinal)
                Return rutaFinal
            End If
            ' The default folder is created only when no registry path is set. If this throws, the
            ' catch still returns the default path even though the folder may not exist.
            IO.Directory.CreateDirectory(rutaDefault)
        Catch
            ' Si falla el registro, usar default
        End Try

        Return rutaDefault
    End Function

    ''' <summary>
    ''' Borra las carpetas de documentos sin cambios en los ultimos 2 dias,
    ''' salvo la carpeta CDR y las que contienen zip de documentos tipo 09.
    ''' Luego purga los registros vencidos en el servidor.
    ''' </summary>
    Public Sub LimpiarDocumentosViejos()
        ' The outer Try covers listing the subfolders. An error there is logged and the server
        ' purge below still runs.
        Try
            'Ruta raiz de Documentos
            Dim raiz As String = RutaAplicacionDocumentos
            ' Returning here exits the whole Sub, so PurgarArchivosSunatVencidos is also skipped
            ' when the root is blank or missing.
            If String.IsNullOrWhiteSpace(raiz) OrElse Not IO.Directory.Exists(raiz) Then Return

            'Corte: 2 dias atras
            Dim fechaCorteServicio As Date = DateTime.Now.AddDays(-2)
            'Recorrer las subcarpetas de la raiz
            For Each carpeta In IO.Directory.GetDirectories(raiz)
                ' Each folder has its own Try, so one locked folder does not stop the rest. The
                ' zip check searches every nested level: a folder holding sub\F001-09-5.zip is
                ' kept no matter how old it is.
                Try
                    Dim nombre As String = IO.Path.GetFileName(carpeta)
                    'No tocar el directorio CDR
                    If String.Equals(nombre, "CDR", StringComparison.OrdinalIgnoreCase) Then Continue For

                    'No tocar carpetas con zip de documentos tipo 09
                    If IO.Directory.GetFiles(carpeta, "*-09-*.zip", IO.SearchOption.AllDirectories).Length > 0 Then Continue For
                    'Omitir carpetas modificadas despues del corte
                    If IO.Directory.GetLastWriteTime(carpeta) > fechaCorteServicio Then Continue For
                    'Proceder a borrar
                    IO.Directory.Delete(carpeta, True)
                Catch
                    ' Archivo siendo usado, ignorar
                End Try
            Next
        Catch ex As Exception
            ' Logging is wrapped too, so a failure in the logger cannot escape the cleanup.
            Try
                EventLogHelper.LogError("Declaraciones.LimpiarDocumentosViejos", ex, Nothing)
            Catch
            End Try
        End Try

        'Purgar registros vencidos en el servidor
        PurgarArchivosSunatVencidos()
    End Sub

    ''' <summary>
    ''' Elimina hasta 2000 registros vencidos de monitor_sunat_archivos en el servidor
    ''' (fecha_expiracion anterior a NOW()).
    ''' </summary>
    Public Sub PurgarArchivosSunatVencidos()
        Try
            ' MySQL allows ORDER BY with LIMIT on a single-table DELETE. Each call therefore
            ' removes at most the 2000 oldest expired rows, and a larger backlog is cleared over
            ' repeated calls.
            DatabaseHelper.ExecuteNonQuery("DELETE FROM tbl_monitor_sunat_archivos WHERE fecha_expiracion < NOW() ORDER BY fecha_expiracion LIMIT 2000")
        Catch ex As Exception
            'Suprimir errores de tabla inexistente (1146) y de bloqueos (1213, 1205)
            Dim msg As String = If(ex.Message, "")
            ' The codes are matched as substrings of the message text. A message containing any of
            ' them goes unlogged; any other failure is logged, and in both cases the error is
            ' swallowed.
            If Not msg.Contains("1146") AndAlso Not msg.Contains("1213") AndAlso Not msg.Contains("1205") Then
                Try
                    EventLogHelper.LogError("Declaraciones.PurgarArchivosSunatVencidos", ex, Nothing)
                Catch
                End Try
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string instead of throwing if the machine name cannot be read.
    ''' </summary>
    Public Function ComputerName() As String
        Try
            Return Environment.MachineName
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Must run before any database connection is built from ServerIPBD, BDNom and Puerto, because
    ''' until then they hold their inline defaults. The BD default passed here differs from the
    ''' BDNom initializer.
    ''' </summary>
    Public Sub VariableGlobales()
        ' My.Computer.Registry.GetValue returns Nothing when the key is missing, which leaves
        ' CertName and CertPassword as Nothing rather than empty.
        CertName = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Wow6432Node\NANO Invoice\Setting", "CertificadoSunat", "")
        CertPassword = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Wow6432Node\NANO Invoice\Setting", "PasswordCertSunat", "")

        ServerIPBD = ConfigServidorMod.LeerConfig("Servidor", "ServidorBD", "localhost")
        BDNom = ConfigServidorMod.LeerConfig("BD", "BD", "ralralio")
        Puerto = ConfigServidorMod.LeerConfig("Puerto", "Puerto", "3306")

    End Sub


    ''' <summary>
    ''' The untyped parameter is Object and hides the module's tempFolderPath field, so the folder
    ''' created is whatever the caller passes. For example, creatmp(Ruta) creates the tmp folder
    ''' under the startup path.
    ''' </summary>
    Public Function creatmp(ByVal tempFolderPath)
        ' Crear la carpeta temporal en el directorio de la aplicación si no existe
        If Not Directory.Exists(tempFolderPath) Then
            Directory.CreateDirectory(tempFolderPath)
        End If
    End Function

    ''' <summary>
    ''' Sends only when BDTools.IsDestinationReachable succeeds for PingState. It returns True after
    ''' a successful send and otherwise falls through to the Boolean default False; a send failure
    ''' throws to the caller, since nothing here catches it.
    ''' </summary>
    Public Function SendErrorMail(ByVal Title As String, ByVal mensaje As String) As Boolean

        If BDTools.IsDestinationReachable(PingState) Then

            Using Correo As MailMessage = New MailMessage
                Correo.From = New MailAddress("soporte@proveedor.example", "NANO Invoice - Error ", System.Text.Encoding.UTF8)
                Correo.IsBodyHtml = True


                Dim mails = "soporte@proveedor.example"
                Correo.[To].Add("soporte@proveedor.example")
                ' The subject is the title, a space and the company name held in
                ' FacturaTransferenciaGratuitaCompleta.NomEmpresa.
                Correo.Subject = Title & " " & FacturaTransferenciaGratuitaCompleta.NomEmpresa
                Dim msg As String
                msg = mensaje

                ' Lets the UI process pending messages before the blocking send below.
                My.Application.DoEvents()

                ' The body is sent as HTML, so any markup in mensaje is rendered by the mail
                ' client.
                Correo.Body = msg
                Correo.BodyEncoding = System.Text.Encoding.UTF8
                Correo.IsBodyHtml = True

                Using MSmtpClient As New SmtpClient()
                    MSmtpClient.Host = HostEmail
                    ' The port is fixed at 587; only the host, SSL flag and credentials come from
                    ' module fields.
                    MSmtpClient.Port = 587
                    MSmtpClient.EnableSsl = SslEmail
                    MSmtpClient.Credentials = New System.Net.NetworkCredential(UserEmail, PassEmail)

                    MSmtpClient.Send(Correo)
                    Return True
                End Using
            End Using

        End If

    End Function

    ''' <summary>
    ''' The return is untyped, so the GUID text comes back as Object, in the default 36-character
    ''' hyphenated format.
    ''' </summary>
    Public Function GenerateGUID()
        Return Guid.NewGuid.ToString()
    End Function

    ''' <summary>
    ''' True when the user's Rol equals Administrador, Gerencia or admin, compared
    ''' case-insensitively. IFNULL makes a NULL role compare as empty, which gives False.
    ''' </summary>
    Public Function TienePrivilegios(_usuarioLogueado As String, Password As String) As Boolean
        Dim rolUsuario As String = Conexion.BuscarDato("SELECT IFNULL(Rol,'') FROM tbl_usuarios WHERE id='" & EscSql(_usuarioLogueado) & "'", 0)
        Return rolUsuario.Equals("Administrador", StringComparison.OrdinalIgnoreCase) OrElse rolUsuario.Equals("Gerencia", StringComparison.OrdinalIgnoreCase) OrElse rolUsuario.Equals("admin", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Fetches the RUC from the lookup service as JSON, saves its fiscal address as direction 0,
    ''' and returns the nombre field. On any failure it marks the client with estado 99 and returns
    ''' the text Error.
    ''' </summary>
    Public Function ObtenerRazonSocial(ByVal ruc As String) As String
        Try

            Dim url As String = String.Format(RucApiClient.BaseUrl() & "/v1/ruc?numero={0}", ruc)

            Using client As New WebClient()
                ' Realizar la solicitud GET
                Dim response As String = client.DownloadString(url)

                ' Procesar la respuesta JSON con JObject
                Dim jsonResponse As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(response)

                ' REPLACE INTO replaces any existing row that clashes on a primary or unique key
                ' instead of failing on it.
                BDTools.UpdateRegistrosS(String.Format("REPLACE INTO tbl_cliedireciones (id_cliente,id_direccion,Tipo,Direccion,id_ubigeo) 
                            VALUES ('{0}', 0, 'Dir. Fiscal', '{1}', '{2}');", EscSql(ruc), EscSql(jsonResponse("direccion").ToString()), EscSql(jsonResponse("ubigeo").ToString())))

                ' When the service returns - as the ubigeo, this copies the address and the first
                ' six ubigeo characters from tbl_clientes into every address row still marked -,
                ' not only this client's.
                If jsonResponse("ubigeo").ToString() = "-" Then
                    BDTools.UpdateRegistrosS("update tbl_cliedireciones a JOIN tbl_clientes b ON a.id_cliente=b.RUC SET a.Direccion=b.Direccion, a.id_ubigeo=LEFT(b.id_ubigeo,6) WHERE a.id_ubigeo IN('-')")
                End If

                ' A response without nombre throws here and lands in the catch, so the client is
                ' marked 99 even though its address was already saved.
                Return jsonResponse("nombre").ToString()
            End Using
        Catch ex As Exception
            ' Marcar el cliente con error
            BDTools.UpdateRegistrosS(String.Format("update tbl_clientes SET estado=99 WHERE RUC='{0}'", EscSql(ruc)))
            ' Callers get the literal Error instead of an exception and must check for it.
            Return "Error"
        End Try
    End Function

    ''' <summary>
    ''' Writes each establishment as an address row keyed by its Codigo. Each entry needs Distrito,
    ''' Provincia, Region, Codigo, Tipo and Direccion; a missing key throws inside that entry's Try,
    ''' which logs it and moves on to the next.
    ''' </summary>
    Public Sub ProcesarEstablecimientos(ruc As String, establecimientos As List(Of Dictionary(Of String, String)))
        If establecimientos Is Nothing Then Exit Sub
        If establecimientos.Count = 0 Then Exit Sub

        For Each establecimiento In establecimientos
            Try
                ' The ubigeo is looked up first by district, province and region together. The two
                ' fallbacks below drop region and then province, so a district whose province name
                ' does not match the view can still resolve through district and region.
                Dim tubigeo As String = Conexion.BuscarDato(String.Format("SELECT left(id,6) FROM vw_ubigeo WHERE distrito='{0}' and provincia='{1}' and region='{2}'", EscSql(establecimiento("Distrito")), EscSql(establecimiento("Provincia")), EscSql(establecimiento("Region"))), 0)
                If tubigeo.Trim.Length = 0 Then
                    tubigeo = Conexion.BuscarDato(String.Format("SELECT left(id,6) FROM vw_ubigeo WHERE distrito='{0}' and provincia='{1}'", EscSql(establecimiento("Distrito")), EscSql(establecimiento("Provincia"))), 0)
                End If
                If tubigeo.Trim.Length = 0 Then
                    tubigeo = Conexion.BuscarDato(String.Format("SELECT left(id,6) FROM vw_ubigeo WHERE distrito='{0}' and region='{1}'", EscSql(establecimiento("Distrito")), EscSql(establecimiento("Region"))), 0)
                End If
                ' If all three lookups come back empty, the row is still written with an empty
                ' ubigeo.
                BDTools.UpdateRegistrosS(String.Format("REPLACE INTO tbl_cliedireciones (id_cliente,id_direccion,Tipo,Direccion,id_ubigeo) 
                            VALUES ('{0}', '{1}', '{2}', '{3}', '{4}');", EscSql(ruc), EscSql(establecimiento("Codigo")), EscSql(establecimiento("Tipo")), EscSql(establecimiento("Direccion")), EscSql(tubigeo)))

            Catch ex As Exception
                EventLogHelper.LogError("Declaraciones.ProcesarEstablecimientos", ex)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Doubles backslashes and single quotes for use inside single-quoted MySQL literals, and turns
    ''' Nothing into an empty string. For example, O'Brien\x becomes O''Brien\\x.
    ''' </summary>
    Private Function EscSql(ByVal s As String) As String
        Return If(s, "").Replace("\", "\\").Replace("'", "''")
    End Function

End Module
