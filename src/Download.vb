Imports System.IO
Imports System.Net
Imports System.Xml
Imports System.Management
Imports System.Net.Mail

Public Class Download
    ''' <summary>
    ''' Starts the 100 ms timer. Its first tick calls DownloadMaster, which turns the timer off
    ''' straight away, so the whole sync runs once per form load, on the UI thread.
    ''' </summary>
    Private Sub Download_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        tm.Interval = 100
        tm.Enabled = True
        LblMensaje.Text = "Iniciando proceso de descarga de maestras"

    End Sub
    ''' <summary>
    ''' Reads the Architecture value of the first processor that WMI returns and ignores any others.
    ''' If no processor instance comes back, arquitectura stays empty and Convert.ToInt32 throws
    ''' instead of returning False.
    ''' </summary>
    Public Function Isx64Architecture() As Boolean
        Dim arquitectura As String = String.Empty
        Dim mc As New ManagementClass("Win32_Processor")
        Dim moc As ManagementObjectCollection = mc.GetInstances()
        For Each item As ManagementObject In moc
            If arquitectura = String.Empty Then
                arquitectura = item.Properties("Architecture").Value.ToString()
            End If
        Next
        Return If(Convert.ToInt32(arquitectura) = 9, True, False) ' 0 = i386; 5 = ARM; 6 = ia64; 9 = x64
    End Function
    ''' <summary>
    ''' Doubles backslashes and single quotes so the value can sit inside a quoted SQL literal. For
    ''' example, O'Brien\x becomes O''Brien\\x. Nothing is returned unchanged.
    ''' </summary>
    Private Function EscaparSQL(ByVal Valor As String) As String
        If Valor Is Nothing Then Return Valor
        Return Valor.Replace("\", "\\").Replace("'", "''")
    End Function
    ''' <summary>
    ''' Runs two phases in a fixed order: first it fetches and applies SQL scripts, then it fetches
    ''' and loads XML master files. Any exception ends the run at once, enables the close button
    ''' again and shows the message in the label.
    ''' </summary>
    Public Sub DownloadMaster()
        Try
            CmdCerrar.Enabled = False
            tm.Enabled = False
            ' The start time for the elapsed seconds shown while the XML loads, so that figure
            ' also includes the SQL phase and the downloads.
            Dim Hora = DateAndTime.Now
            DescargarSQL()
            Dim doc As New XmlDocument
            Dim Nodes As XmlNodeList
            Dim Node As XmlNode
            Pbd.Maximum = My.Computer.FileSystem.GetFiles(Declaraciones.DownloadSQL, FileIO.SearchOption.SearchAllSubDirectories, New String() {"*.sql"}).Count
            Pbd.Minimum = 0
            Pbd.Value = 0
            Pbd.Visible = True
            Dim TiempoEstimado As Double = 0
            For Each ArchivoSQL As String In My.Computer.FileSystem.GetFiles(Declaraciones.DownloadSQL, FileIO.SearchOption.SearchAllSubDirectories, New String() {"*.sql"})
                Dim ArchivoSQLName = Path.GetFileName(ArchivoSQL)
                ' The file name alone is the key. A script whose name is already in
                ' tbl_updatefiles is not run, but it is still deleted below.
                If VerificarRegistro("select filename from tbl_updatefiles where filename='" + EscaparSQL(ArchivoSQLName) + "'") = False Then

                    Dim cmdComando As New Process
                    cmdComando.StartInfo.FileName = ("cmd.exe")
                    cmdComando.StartInfo.UseShellExecute = False
                    ' cmd.exe runs in the bin folder under the server's basedir, as returned by
                    ' BuscarDato, so the mysql command it starts is resolved from there.
                    cmdComando.StartInfo.WorkingDirectory = BuscarDato("show variables like 'basedir'", 1) + "bin"
                    cmdComando.StartInfo.RedirectStandardInput = True
                    cmdComando.StartInfo.RedirectStandardOutput = True
                    ' The mysql client reads its password from the MYSQL_PWD environment variable,
                    ' so the password stays off the command line typed into cmd.
                    cmdComando.StartInfo.EnvironmentVariables("MYSQL_PWD") = "YOUR_DB_PASSWORD"
                    cmdComando.Start()

                    Dim cmdEscribir As System.IO.StreamWriter = cmdComando.StandardInput
                    Dim cmdLeer As System.IO.StreamReader = cmdComando.StandardOutput

                    ' The script reaches mysql through shell input redirection. The following
                    ' "exit %ERRORLEVEL%" passes mysql's exit code on as cmd's own, so ExitCode 0
                    ' means mysql finished without error.
                    cmdEscribir.WriteLine("mysql --host=localhost --user=root " + Declaraciones.BDNom + " < """ + ArchivoSQL + """")
                    cmdEscribir.WriteLine("exit %ERRORLEVEL%")
                    ' Closing standard input gives cmd end-of-input after the two commands, and
                    ' WaitForExit then returns once they finish.
                    cmdEscribir.Close()
                    cmdComando.WaitForExit()
                    If cmdComando.ExitCode = 0 Then
                        ' Only scripts that succeed are recorded and mailed. A failed script is
                        ' still deleted locally, but because it is not recorded, it is downloaded
                        ' and tried again on the next run.
                        UpdateRegistrosS("insert ignore into tbl_updatefiles (filename,fecha) values('" + EscaparSQL(ArchivoSQLName) + "', CURRENT_TIMESTAMP)")
                        EmailBDUpdate(ArchivoSQLName)
                    End If
                    cmdComando.Close()
                End If
                My.Computer.FileSystem.DeleteFile(ArchivoSQL)
            Next

            ' Descargarmaestras handles its own errors, so if the FTP listing fails, only XML
            ' files already on disk are loaded.
            Descargarmaestras()
            Pbd.Maximum = My.Computer.FileSystem.GetFiles(Declaraciones.DownloadFTP, FileIO.SearchOption.SearchAllSubDirectories, New String() {"*.xml"}).Count
            Pbd.Minimum = 0
            Pbd.Value = 0
            For Each ArchivoXml As String In My.Computer.FileSystem.GetFiles(Declaraciones.DownloadFTP, FileIO.SearchOption.SearchAllSubDirectories, New String() {"*.xml"})
                Dim ArchivoXmlnombre = Path.GetFileName(ArchivoXml)
                doc.Load(ArchivoXml)
                ' If any Datos element is missing, Item(0) returns Nothing and reading InnerText
                ' throws, which stops the whole run.
                Dim origen = doc.SelectNodes("/Documento/Datos/Origen").Item(0).InnerText
                Dim tabla = doc.SelectNodes("/Documento/Datos/Tabla").Item(0).InnerText
                Dim forma = doc.SelectNodes("/Documento/Datos/Forma").Item(0).InnerText
                ' Records sit at /Documento/{origen}/{origen}. For example, origen "Clientes"
                ' selects /Documento/Clientes/Clientes. The InnerText of each child of a record is
                ' run as one SQL statement.
                Nodes = doc.SelectNodes("/Documento/" & origen & "/" & origen & "")
                pbi.Maximum = Nodes.Count
                pbi.Minimum = 0
                pbi.Value = 0
                pbi.Visible = True
                ' Every origin except Terminales replaces its table in full: the table is
                ' truncated, then reloaded. Saldos also clears tbl_inventah and tbl_stock, and
                ' Clientes puts back the default customer with id 1 before the XML rows load.
                If origen <> "Terminales" Then UpdateRegistrosS("TRUNCATE " & tabla & ";")
                If origen = "Saldos" Then UpdateRegistrosS("TRUNCATE tbl_inventah;") : UpdateRegistrosS("TRUNCATE tbl_stock;")
                If origen = "Clientes" Then UpdateRegistrosS("INSERT IGNORE INTO `tbl_clientes` (`id_tipdoc`, `id_cliente`, `Nombre`, `Direccion`, `RUC`, `EAN`, `Contacto`, `Telefonos`, `id_condpago`, `id_listaprecios`, `id_listapreciop`, `Proveedor`, `id_ubigeo`, `email`) VALUES ('1', '1', 'VARIOS', 'VARIOS', 'VARIOS', ' ', ' ', ' ', '2', '0', '0', '0', '1501039589', ' ');")
                Pbd.Value += 1
                For Each Node In Nodes
                    pbi.Value += 1
                    For i As Integer = 0 To Node.ChildNodes.Count - 1
                        UpdateRegistrosS(Node.ChildNodes.Item(i).InnerText)
                        TiempoEstimado = Math.Round(DateAndTime.Now.Subtract(Hora).TotalSeconds, 5)
                        LblMensaje.Text = "Cargando maestra de " & origen & ": " & pbi.Value & "/" & Nodes.Count & " " & forma & " en " & TiempoEstimado & " segundos"
                        ' DoEvents lets the label and progress bars repaint between statements,
                        ' because this loop runs inside the timer's tick handler.
                        Application.DoEvents()
                    Next
                Next
                ' The file is removed once loaded, so a later run loads only files downloaded
                ' again.
                My.Computer.FileSystem.DeleteFile(ArchivoXml)
            Next
            tm.Enabled = False
            CmdCerrar.Enabled = True
            ' Counts finished syncs per day. The line is reached only when no exception occurred.
            ' Descargarmaestras reads this count to decide whether to fetch Terminales.xml and
            ' Personal.xml.
            UpdateRegistrosE("insert into tbl_sincornizacount values(current_date,1) ON DUPLICATE KEY UPDATE  cuenta=cuenta+1")
            LblMensaje.Text &= vbCr & "Procesos finalizados"
        Catch ex As Exception
            CmdCerrar.Enabled = True
            LblMensaje.Text = String.Format("Error en el proceso: {0}", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Sends the notice to every EMISOR address in tbl_email, with the last one as the sender. Any
    ''' error, including having no rows and so an empty sender, is caught and dropped, so a failed
    ''' mail never stops the caller from recording or moving on.
    ''' </summary>
    Private Function EmailBDUpdate(ByVal Ruta As String) As Boolean
        Try
            Dim Email As New MailMessage()
            Dim MailEmisor = ""
            Email.Subject = "Nano Invoice - Actualizó BD"
            Dim DA1 As New DataSet
            DA1 = CargaDS("select email,tipo from tbl_email where tipo in('EMISOR')")
            If DA1.Tables(0).Rows.Count > 0 Then
                For Each Fila As Object In DA1.Tables(0).Rows
                    Email.To.Add(Fila("email").ToString)
                    If Fila("tipo").ToString = "EMISOR" Then MailEmisor = Fila("email").ToString
                Next
            End If
            Email.From = New System.Net.Mail.MailAddress(MailEmisor, NombreSucursal, System.Text.Encoding.UTF8)
            DA1.Dispose()
            Email.Body = "La terminal " & My.Computer.Name & " Actualizó la BD según archivo " & Ruta
            Dim Smtp_Server As New SmtpClient
            Smtp_Server.Host = Declaraciones.HostEmail
            ' The port is fixed at 587, while SSL and credentials come from Declaraciones.
            Smtp_Server.Port = 587
            Smtp_Server.EnableSsl = Declaraciones.SslEmail
            Smtp_Server.Credentials = New System.Net.NetworkCredential(Declaraciones.UserEmail, Declaraciones.PassEmail)
            Smtp_Server.Send(Email)
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Lists the FTP directory and downloads .xml files according to tbl_fileunique and
    ''' tbl_updatefiles. The extension test compares the last dot-separated part with "xml" exactly,
    ''' so a name ending in .XML is skipped.
    ''' </summary>
    Private Sub Descargarmaestras()
        Try
            Dim request As FtpWebRequest = WebRequest.Create(Declaraciones.DownloadServerFTP)
            request.Method = WebRequestMethods.Ftp.ListDirectory
            request.Credentials = New NetworkCredential(Declaraciones.UsuarioFTP, Declaraciones.PasswordFTP)
            request.Timeout = 10000
            Dim response As FtpWebResponse = request.GetResponse()
            Dim responseStream = response.GetResponseStream()
            Using reader = New StreamReader(responseStream)
                While Not reader.Peek = -1
                    Dim NAMEFTP = reader.ReadLine.ToString
                    Dim strings() As String = Split(NAMEFTP, ".")
                    If strings.Length > 1 AndAlso strings(strings.Length - 1).ToString = "xml" Then
                        Application.DoEvents()
                        ' Any local copy is deleted before the checks, so a file that is not
                        ' downloaded again in this run also disappears from the local folder.
                        If My.Computer.FileSystem.FileExists(Declaraciones.DownloadFTP & "\" & NAMEFTP) = True Then My.Computer.FileSystem.DeleteFile(Declaraciones.DownloadFTP & "\" & NAMEFTP)
                        ' Files listed in tbl_fileunique are fetched only once. Their name goes
                        ' into tbl_updatefiles when downloaded, not when loaded, so if the load
                        ' fails later they are not fetched again.
                        If NAMEFTP.ToString = BuscarDato("SELECT ifnull((select archivo from tbl_fileunique where archivo='" + EscaparSQL(NAMEFTP.ToString) + "'),'')", 0) Then
                            If VerificarRegistro("select FILENAME from tbl_updatefiles where FILENAME='" + EscaparSQL(NAMEFTP.ToString) + "'") = False Then
                                LblMensaje.Text = "Descargando " & NAMEFTP
                                My.Computer.Network.DownloadFile(Declaraciones.DownloadServerFTP & NAMEFTP, Declaraciones.DownloadFTP & "\" & NAMEFTP, Declaraciones.UsuarioFTP, Declaraciones.PasswordFTP)
                                UpdateRegistrosS("insert ignore into tbl_updatefiles (filename,fecha) values('" + EscaparSQL(NAMEFTP.ToString) + "', CURRENT_TIMESTAMP)")
                            End If
                        Else
                            ' Terminales.xml and Personal.xml are downloaded only while today has
                            ' no count in tbl_sincornizacount, that is, before the day's first
                            ' finished sync. Every other XML file is downloaded on every run.
                            If NAMEFTP.ToString = "Terminales.xml" Or NAMEFTP.ToString = "Personal.xml" Then
                                Dim ACTUALIZADO = BuscarDato("Select ifnull((select cuenta from tbl_sincornizacount where current_date = fecha),0)", 0)
                                If ACTUALIZADO = 0 Then
                                    LblMensaje.Text = "Descargando " & NAMEFTP
                                    My.Computer.Network.DownloadFile(Declaraciones.DownloadServerFTP & NAMEFTP, Declaraciones.DownloadFTP & "\" & NAMEFTP, Declaraciones.UsuarioFTP, Declaraciones.PasswordFTP)
                                End If
                            Else
                                LblMensaje.Text = "Descargando " & NAMEFTP
                                My.Computer.Network.DownloadFile(Declaraciones.DownloadServerFTP & NAMEFTP, Declaraciones.DownloadFTP & "\" & NAMEFTP, Declaraciones.UsuarioFTP, Declaraciones.PasswordFTP)
                            End If
                        End If
                    End If
                End While
            End Using
            response.Close()
        Catch ex As Exception
            ' The error shows on Main's label, not this form's label, and DownloadMaster continues
            ' with whatever files are on disk.
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, String.Format("Error en la descarga: {0}", ex.Message), MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub
    ''' <summary>
    ''' Downloads every .sql file in the listing on each run and overwrites local copies. Skipping
    ''' scripts that were already applied happens later in DownloadMaster, by checking
    ''' tbl_updatefiles.
    ''' </summary>
    Private Sub DescargarSQL()
        Try
            Dim request As FtpWebRequest = WebRequest.Create(Declaraciones.DownloadSQLFTP)
            request.Method = WebRequestMethods.Ftp.ListDirectory
            request.Credentials = New NetworkCredential(Declaraciones.UsuarioFTP, Declaraciones.PasswordFTP)
            request.Timeout = 10000
            Dim response As FtpWebResponse = request.GetResponse()
            Dim responseStream = response.GetResponseStream()
            Using reader = New StreamReader(responseStream)
                While Not reader.Peek = -1

                    Dim NAMEFTP = reader.ReadLine.ToString
                    Dim strings() As String = Split(NAMEFTP, ".")
                    If strings.Length > 1 AndAlso strings(strings.Length - 1).ToString = "sql" Then
                        LblMensaje.Text = "Descargando SQL " & NAMEFTP
                        Application.DoEvents()
                        If My.Computer.FileSystem.FileExists(Declaraciones.DownloadSQL & "\" & NAMEFTP) = True Then My.Computer.FileSystem.DeleteFile(Declaraciones.DownloadSQL & "\" & NAMEFTP)
                        My.Computer.Network.DownloadFile(Declaraciones.DownloadSQLFTP & NAMEFTP, Declaraciones.DownloadSQL & "\" & NAMEFTP, Declaraciones.UsuarioFTP, Declaraciones.PasswordFTP)
                    End If
                End While
            End Using
            response.Close()
        Catch ex As Exception
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, String.Format("Error en la descarga: {0}", ex.Message), MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub
    Private Sub CmdCerrar_Click(sender As Object, e As EventArgs) Handles CmdCerrar.Click
        Close()
    End Sub

    Private Sub tm_Tick(sender As Object, e As EventArgs) Handles tm.Tick
        ' The timer only starts the run; DownloadMaster disables it on entry, so this tick does
        ' not fire again during the sync.
        DownloadMaster()
    End Sub
End Class
