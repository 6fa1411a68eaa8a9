' Mails generated electronic documents and then archives them. EnviaFacturas walks each subfolder
' under a root path. For every file inside, it asks EmailElectronico to mail the folder holding
' that file; on success, MoverEnviados copies that folder to the sent area and the whole subfolder
' is deleted. EmailElectronico takes the sale keys from the folder name, looks up the seller and
' customer addresses, and attaches the pdf, xml and txt files. It then picks the subject and BCC
' group from the document type code and sends over SMTP. The address helpers fall back to the
' EMISOR row of tbl_email, and ValidaMail appends rejected addresses to logmail.txt beside the
' executable.
Imports MySql.Data
Imports MySql.Data.MySqlClient
Imports System
Imports System.Net.Mail.SmtpClient
Imports System.Net.Mail
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Text.RegularExpressions
Module SendEmailCPE
    ''' <summary>
    ''' Envia correo electronico de Documentos Electronicos
    ''' </summary>
    Public Sub EnviaFacturas(Rutadoc As String)
        ' Nothing is read or moved when BDTools.IsDestinationReachable returns False for
        ' Declaraciones.PingState.
        If Not BDTools.IsDestinationReachable(Declaraciones.PingState) Then
            Exit Sub
        End If
        Try
            For Each soloCarpeta In My.Computer.FileSystem.GetDirectories(Rutadoc)
                ' Each file passes its own directory, so while a send fails, the next file of the
                ' same folder tries that folder again.
                For Each impFacturas In My.Computer.FileSystem.GetFiles(soloCarpeta, FileIO.SearchOption.SearchAllSubDirectories)
                    MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Procesando  {Path.GetDirectoryName(impFacturas)} para enviado por correo electronico", MessageBoxEffects.MessageType.Warning)
                    ' Lets the status label repaint while this loop runs on the UI thread.
                    My.Application.DoEvents()
                    If EmailElectronico(Path.GetDirectoryName(impFacturas)) Then
                        Dim nameDoc As String = Path.GetFileNameWithoutExtension(impFacturas)
                        ' The destination is RutaEnviadosCliente joined to the file name with no
                        ' separator added, so that setting must end in one.
                        If MoverEnviados(Path.GetDirectoryName(impFacturas), Declaraciones.RutaEnviadosCliente & nameDoc) Then
                            My.Computer.FileSystem.DeleteDirectory(soloCarpeta, FileIO.DeleteDirectoryOption.DeleteAllContents)
                            ' Only the inner loop ends here; the outer loop goes on with the next
                            ' subfolder, whose predecessor is now deleted.
                            Exit For
                        End If
                    End If
                Next
            Next
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Mueve el xml y su pdf a la carpeta de enviados
    ''' </summary>
    Public Function MoverEnviados(Origen As String, Destino As String) As Boolean
        Try
            Dim existeCarpeta As Boolean = IO.Directory.Exists(Destino)
            If Not existeCarpeta Then
                My.Computer.FileSystem.CreateDirectory(Destino)
            End If
            ' Overwrite is True, so files already in the destination with the same names are
            ' replaced; the origin is left for the caller to delete. Any failure returns False,
            ' which keeps the folder in place.
            My.Computer.FileSystem.CopyDirectory(Origen, Destino, True)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Envia correo electronico a los clientes
    ''' </summary>
    Private Function EmailElectronico(RutaDoc As String) As Boolean
        Try
            Dim nomArchivo As String = ""
            Dim RazonSocial As String = Conexion.BuscarDato("SELECT nombre FROM tbl_empresa", 0)
            Dim nomDoc As String = Path.GetFileName(RutaDoc)

            ' A path ending in a separator gives an empty name, and nothing is sent.
            If String.IsNullOrWhiteSpace(nomDoc) Then
                Return False
            End If

            ' Se usa el objeto MailMessage
            '------------------------------------------
            Dim correo As New MailMessage With {
                .SubjectEncoding = Encoding.UTF8,
                .BodyEncoding = Encoding.UTF8,
                .IsBodyHtml = True ' Importante: si vas a enviar HTML
            }

            Using correo
                correo.From = New MailAddress(Declaraciones.UserEmail, "NANO Invoice", Encoding.UTF8)
                ' ----------------------------
                '   TRATAMIENTO DE DESTINATARIOS
                ' ----------------------------

                Dim IdCliente As String = ""
                Dim IdVendedor As String = ""
                Dim dato As String()
                ' The folder name is split on hyphens: field 1 is tipdoc, the last three
                ' characters of field 2 are the terminal, and field 3 without ".xml" is the sale
                ' id. A name with fewer than four fields throws, and the Catch below returns
                ' False.
                dato = nomDoc.Split("-"c)
                Dim NombreCliente As String = ""
                Using ds As DataSet = BDTools.CargaDS(($"SELECT id_vendedor, id_cliente 
                                             FROM tbl_ventah 
                                             WHERE tipdoc='{SqlTexto(dato(1))}' 
                                               AND id_terminal='{SqlTexto(Right(dato(2), 3))}' 
                                               AND id_venta='{SqlTexto(dato(3).Replace(".xml", ""))}'"))
                    ' Ids are filled only when exactly one sale matches; otherwise IdVendedor
                    ' stays empty.
                    If ds.Tables(0).Rows.Count = 1 Then
                        IdCliente = ds.Tables(0).Rows(0)("id_cliente").ToString
                        IdVendedor = ds.Tables(0).Rows(0)("id_vendedor").ToString
                    End If
                End Using
                Dim MailVendedor As String = Conexion.BuscarDato($"SELECT email FROM tbl_vendedores WHERE id='{SqlTexto(IdVendedor)}'", 0)

                ' The seller's addresses go first into To; an empty result falls back to the
                ' EMISOR address.
                AddDestinatarios(correo, MailVendedor)
                Using ds As DataSet = BDTools.CargaDS($"SELECT email, Nombre FROM tbl_clientes WHERE ruc='{SqlTexto(IdCliente)}'")
                    If ds.Tables(0).Rows.Count = 1 Then
                        Dim Emailcliente As String = ds.Tables(0).Rows(0)("email").ToString
                        NombreCliente = ds.Tables(0).Rows(0)("Nombre").ToString
                        ' An invalid customer address is skipped and logged by ValidaMail, so the
                        ' mail may reach only the seller or the EMISOR.
                        If ValidaMail(Emailcliente) Then
                            AddDestinatarios(correo, Emailcliente)
                        End If
                    End If
                End Using
                Dim Pdfcomp As String = ""
                Dim Xmlcomp As String = ""
                For Each carpeta As String In My.Computer.FileSystem.GetFiles(RutaDoc, FileIO.SearchOption.SearchAllSubDirectories, "*.*")

                    nomArchivo = Path.GetFileName(carpeta)

                    Dim extension As String = Path.GetExtension(nomArchivo).ToLower()
                    If extension = ".pdf" OrElse extension = ".xml" Then
                        correo.Attachments.Add(New Attachment(BDTools.GetStreamFile(carpeta), nomArchivo, If(extension = ".xml", "application/xml", "application/pdf")))
                        ' Despite its name, Pdfcomp ends up holding the name of the last .pdf or
                        ' .xml enumerated.
                        Pdfcomp = nomArchivo
                    ElseIf extension = ".txt" Then
                        correo.Attachments.Add(New Attachment(BDTools.GetStreamFile(carpeta), nomArchivo, "text/plain"))
                        ' The .txt file is attached, and its first line is kept in Xmlcomp.
                        Xmlcomp = LeeArchivo(carpeta)
                    End If
                Next

                ' With no pdf or xml attached, the folder is deleted and False is returned, so the
                ' caller never moves it.
                If String.IsNullOrWhiteSpace(Pdfcomp) Then
                    My.Computer.FileSystem.DeleteDirectory(RutaDoc, FileIO.DeleteDirectoryOption.DeleteAllContents)
                    Return False
                End If

                ' ----------------------------
                '   TRATAMIENTO DE DESTINATARIOS BCC
                ' ----------------------------

                Dim numdoc As String() = Pdfcomp.Split("-"c)
                Dim tipoDoc As String = ""
                Dim NumeroCompro As String = ""

                ' The type code is the second hyphen field of that attachment name. Each case
                ' keeps a fixed-length prefix (27, 29 or 30 characters) as the number, and names
                ' shorter than that throw into the Catch. An unmatched code adds no BCC and leaves
                ' the subject parts empty.
                Select Case numdoc(1)
                    Case "01"
                        TipoDoc = "Factura Electrónica"
                        numeroCompro = Pdfcomp.Substring(0, 27)
                        ' The argument names a flag column of tbl_email; see AddBcc.
                        AddBcc(correo, "Documentos")
                    Case "03"
                        TipoDoc = "Boleta de Venta Electrónica"
                        numeroCompro = Pdfcomp.Substring(0, 27)
                        AddBcc(correo, "Documentos")
                    Case "09"
                        tipoDoc = "Guía de Remisión Electrónica"
                        numeroCompro = Pdfcomp.Substring(0, 27)
                        AddBcc(correo, "Documentos")
                    Case "PD"
                        tipoDoc = "Orden de Venta"
                        numeroCompro = Pdfcomp.Substring(0, 27)
                        AddBcc(correo, "Notificaciones")
                    Case "DI"
                        tipoDoc = "Cierre de Caja"
                        numeroCompro = Pdfcomp.Substring(0, 30)
                        AddBcc(correo, "InformeCaja")
                    Case "07"
                        tipoDoc = "Nota de Crédito Electrónica"
                        numeroCompro = Pdfcomp.Substring(0, 27)
                        Addbcc(correo, "Documentos")
                    Case "08"
                        tipoDoc = "Nota de Débito Electrónica"
                        numeroCompro = Pdfcomp.Substring(0, 27)
                        Addbcc(correo, "Documentos")
                    Case "RC"
                        tipoDoc = "Resumen Diario de Boletas"
                        numeroCompro = Pdfcomp.Substring(0, 29)
                        Addbcc(correo, "Documentos")
                    Case "RA"
                        tipoDoc = "Baja de Documentos"
                        numeroCompro = Pdfcomp.Substring(0, 29)
                        Addbcc(correo, "Documentos")
                End Select
                ' ----------------------------
                '   ENVIO DE CORREO
                ' ----------------------------


                correo.From = New MailAddress(Declaraciones.UserEmail, $"NANO Invoice - {tipoDoc} {NumeroCompro}", Encoding.UTF8)
                correo.Subject = $"{tipoDoc} {NumeroCompro}"
                correo.Body = HtmlString.HtmlStr(NombreCliente, RazonSocial, Conexion.NombreSucursal)

                Using smtp = New SmtpClient()
                    smtp.Host = Declaraciones.HostEmail
                    ' Port 587 with EnableSsl uses STARTTLS, authenticated with the same account
                    ' the mail is sent from.
                    smtp.Port = 587
                    smtp.EnableSsl = True
                    smtp.Credentials = New Net.NetworkCredential(Declaraciones.UserEmail, Declaraciones.PassEmail)
                    smtp.Send(correo)
                    MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Documento {tipoDoc} {NumeroCompro} por enviado por correo electronico", MessageBoxEffects.MessageType.Success)
                    My.Application.DoEvents()
                End Using
            End Using
            Return True

        Catch ex As Exception
            ' Any failure is only shown on the status label; the False return leaves the folder to
            ' be tried on a later run.
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Error en envio de documentos a cliente: " & ex.Message, MessageBoxEffects.MessageType.ErrorType)
            Return False
        End Try
    End Function

    Private Function SqlTexto(valor As String) As String
        ' Null becomes empty, backslashes are doubled, then single quotes: a\b' becomes a\\b''.
        Return If(valor, "").Replace("\", "\\").Replace("'", "''")
    End Function

    Private Sub AddDestinatarios(correo As MailMessage, direcciones As String)
        If String.IsNullOrWhiteSpace(direcciones) Then
            ' This single fallback address is added without going through ValidaMail.
            correo.To.Add(Conexion.BuscarDato("SELECT email FROM tbl_email WHERE tipo='EMISOR'", 0))
        Else
            ' Accepts a comma-separated list; each entry is trimmed, validated, and added only if
            ' it passes.
            For Each direccion As String In direcciones.Split(","c)
                If ValidaMail(direccion.Trim()) Then
                    correo.To.Add(direccion.Trim())
                End If
            Next
        End If
    End Sub

    Private Sub AddBcc(correo As MailMessage, campo As String)
        ' The campo value is placed in the SQL as a column name, so only the fixed names used in
        ' EmailElectronico are passed. Every row with that flag set to 1 is copied into Bcc.
        Using ds As DataSet = BDTools.CargaDS($"SELECT email FROM tbl_email WHERE {campo}=1")
            For Each dato As DataRow In ds.Tables(0).Rows
                correo.Bcc.Add(dato("email").ToString)
            Next
        End Using
    End Sub


    Private Function ValidaMail(Email As String) As Boolean
        Dim emailCorrecto As New Regex("^[\w\.-]+@[\w\.-]+\.\w+$")
        If emailCorrecto.IsMatch(Email) Then
            Return True
        Else
            ' Appends, so the log grows by one line per rejected address.
            My.Computer.FileSystem.WriteAllText(My.Application.Info.DirectoryPath & "\logmail.txt", Email & Environment.NewLine, True)
            Return False
        End If
    End Function
    Private Function LeeArchivo(rutaArchivo As String) As String
        Try
            ' An empty file yields Nothing, and a read error yields an empty string.
            Return File.ReadLines(rutaArchivo).FirstOrDefault()
        Catch e As Exception
            Return ""
        End Try
    End Function

End Module
