' Lists each seller's total outstanding receivables and, for the sellers the user ticks, builds a
' PDF report per seller and mails it. Cargar fills LstDetalle when the form loads. Each tick runs
' RecorreList, which keeps CmdAnexar enabled only while at least one item is checked. Clicking the
' button runs GenerarListado, which asks PDFInvocador.PdfCobraVendedor for one file per checked
' seller in a temp folder and hands each path to EmailElectronico. EmailElectronico finds the
' recipients in tbl_vendedores and tbl_email, takes the subject and blind copies from the file
' name, and sends through SMTP using HostEmail, SslEmail, UserEmail and PassEmail.
Imports System.IO
Imports System.Net.Mail
Imports System.Text
Public Class reporteCobrarVendedor
    Private Sub reporteCobrarVendedor_Load(sender As Object, e As EventArgs) Handles Me.Load
        Cargar()
    End Sub

    Private Sub Cargar()
        Dim Sqlstring As String
        ' The saldo > 0 filter runs before the SUM, so a seller with only zero or negative rows
        ' does not appear at all; the largest debt comes first.
        Sqlstring = "SELECT Vendedor, SUM(Saldo) Por_Cobrar FROM vw_cuentasxcobrar WHERE saldo >0 GROUP BY Vendedor ORDER by por_Cobrar desc"
        ModListview.ListViewLS(LstDetalle, Sqlstring, True, "", 0, -1)
    End Sub

    Private Sub LstDetalle_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LstDetalle.SelectedIndexChanged

    End Sub

    Private Sub RecorreList()
        ' Any error while walking the items is skipped, so the button state is set from whatever
        ' count was reached.
        On Error Resume Next
        Dim Cont As Integer = 0
        For Each item In LstDetalle.Items
            If item.Checked Then
                Cont += 1
            End If
        Next
        ' The button reflects the current count, e.g. unticking the last checked item gives 0 and
        ' disables it.
        If Cont > 0 Then
            CmdAnexar.Enabled = True
        Else
            CmdAnexar.Enabled = False
        End If

    End Sub

    Private Sub LstDetalle_ItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles LstDetalle.ItemChecked
        ' ItemChecked fires once per item change, so the count is rebuilt from scratch each time.
        RecorreList()
    End Sub

    Private Sub CmdAnexar_Click(sender As Object, e As EventArgs) Handles CmdAnexar.Click
        GenerarListado()
    End Sub

    Private Sub GenerarListado()
        Dim strPath As String
        ' The button is disabled and pending window messages are processed so the disabled state
        ' shows before the slow PDF and SMTP loop starts.
        CmdAnexar.Enabled() = False
        My.Application.DoEvents()
        strPath = ""
        ' The folder sits under the application's directory and is created if missing, because
        ' each PDF is written into it.
        strPath = My.Application.Info.DirectoryPath & "\temp"
        If Not System.IO.Directory.Exists(strPath) Then System.IO.Directory.CreateDirectory(strPath)
        For Each itemx As ListViewItem In LstDetalle.Items
            If itemx.Checked Then
                ' The item's Text is the seller name, used both to build the PDF and, in
                ' EmailElectronico, to look up the seller's address.
                Dim Path As String = PDFInvocador.PdfCobraVendedor(itemx.Text, strPath)
                ' AndAlso checks for the file only after a True result, so a PDF whose mail failed
                ' stays in the temp folder.
                If EmailElectronico(Path, itemx.Text) AndAlso System.IO.File.Exists(Path) Then
                    System.IO.File.Delete(Path)
                End If
            End If
        Next

        CmdAnexar.Enabled() = True
    End Sub

    ''' <summary>
    ''' Returns True whenever no exception occurs, including the non-PDF case where nothing is sent;
    ''' returns False only after showing the error on the main form.
    ''' </summary>
    Private Function EmailElectronico(ByVal RutaDoc As String, ByVal Vendedor As String) As Boolean
        Dim NwDocumento As String = ""
        Try
            Dim mail As New MailMessage
            mail.SubjectEncoding = Encoding.UTF8
            mail.IsBodyHtml = True

            Dim CorreoOrigen As String = "facturacion@correo.example"
            Dim CorreoDestino As String = ""
            Dim Empresa As String = ""
            Dim NombreContacto As String = ""
            'Cargamos los datos de la empresa
            Empresa = Conexion.BuscarDato("select nombre from tbl_empresa", 0)


            Dim CopiA As String = ""

            Dim DataR As String = ""
            DataR = Path.GetFileName(RutaDoc)
            ' With no file name in RutaDoc no recipient is added, so the later send goes out with
            ' no To address.
            If Not DataR.Trim.Length = 0 Then
                Dim Temp() As String = DataR.Split("-")
                Dim ds As New DataSet
                ' Quotes are doubled so a name containing an apostrophe still matches; the
                ' seller's address and contact name are used only when exactly one row matches,
                ' otherwise the else branch sends only to the emitter address.
                ds = BDTools.CargaDS("select email, Nombres from tbl_vendedores where nombres='" & Vendedor.Replace("'", "''") & "'")
                If ds.Tables(0).Rows.Count = 1 Then
                    CorreoDestino = ds.Tables(0).Rows(0).Item(0).ToString
                    NombreContacto = ds.Tables(0).Rows(0).Item(1).ToString
                End If
                ds.Dispose()

                'REVISANDO QUE HAY EN EL CORREO
                If CorreoDestino.Length > 0 Then
                    Dim CorreoEmisor As String
                    If Not InStr(CorreoDestino, ",") = 0 Then
                        Dim correosDestino() As String = CorreoDestino.Split(",")
                        For Each Elemento As String In correosDestino
                            If Elemento.Trim.Length > 0 Then
                                mail.To.Add(Elemento)
                            End If
                        Next
                    Else

                        mail.To.Add(CorreoDestino)
                    End If

                    ' The EMISOR address is added to To whether or not a seller address was found.
                    CorreoEmisor = Conexion.BuscarDato("select email from tbl_email where tipo='EMISOR'", 0)
                    mail.To.Add(CorreoEmisor)
                Else
                    Dim CorreoEmisor As String
                    CorreoEmisor = Conexion.BuscarDato("select email from tbl_email where tipo='EMISOR'", 0)
                    mail.To.Add(CorreoEmisor)
                End If

            End If

            Dim VarDocumento As String = ""
            Dim CodDocumento As String = ""
            NwDocumento = Path.GetFileName(RutaDoc)
            Dim TipoArchivo As String = Path.GetExtension(NwDocumento)
            ' The extension comparison is case-sensitive, so only a lowercase ".pdf" file is
            ' attached; any other file leaves VarDocumento empty.
            If TipoArchivo = ".pdf" Then
                mail.Attachments.Add(New Net.Mail.Attachment(BDTools.GetStreamFile(RutaDoc), Path.GetFileName(RutaDoc), "application/pdf"))
                VarDocumento = Path.GetFileName(RutaDoc)
            End If

            ' The document type code is the second underscore-separated piece of the file name; a
            ' name without an underscore makes temporal(1) throw, which ends in the Catch and a
            ' False result.
            Dim temporal() As String = VarDocumento.Split("_")
            Dim CodigoEnviado As String = ""
            Dim TipoDocumento As String = ""

            If Not VarDocumento.Trim.Length = 0 Then

                ' The code picks the title, how many leading characters form the shown code (27,
                ' 29 or 30), and which tbl_email flag selects the Bcc list; a file name shorter
                ' than that length throws in Substring and lands in the Catch.
                Select Case temporal(1).ToString
                    Case "01"
                        TipoDocumento = "Factura Electronica"
                        CodigoEnviado = VarDocumento.Substring(0, 27)
                        Dim ds As New DataSet
                        ' Every address flagged Documentos=1 gets a blind copy of electronic sales
                        ' documents.
                        ds = BDTools.CargaDS("select email,tipo from tbl_email where Documentos=1")
                        If ds.Tables(0).Rows.Count > 0 Then
                            For Each row In ds.Tables(0).Rows
                                mail.Bcc.Add(row("email").ToString)
                            Next
                        End If
                        ds.Dispose()
                    Case "03"
                        TipoDocumento = "Boleta de Venta Electronica"
                        CodigoEnviado = VarDocumento.Substring(0, 27)
                        Dim ds As New DataSet
                        ds = BDTools.CargaDS("select email,tipo from tbl_email where Documentos=1")
                        If ds.Tables(0).Rows.Count > 0 Then
                            For Each row In ds.Tables(0).Rows
                                mail.Bcc.Add(row("email").ToString)
                            Next
                        End If
                        ds.Dispose()

                    Case "09"
                        TipoDocumento = "Guía de remisión electronica"
                        CodigoEnviado = VarDocumento.Substring(0, 27)
                        Dim ds As New DataSet
                        ds = BDTools.CargaDS("select email,tipo from tbl_email where Documentos=1")
                        If ds.Tables(0).Rows.Count > 0 Then
                            For Each row In ds.Tables(0).Rows
                                mail.Bcc.Add(row("email").ToString)
                            Next
                        End If
                        ds.Dispose()
                    Case "PD"
                        TipoDocumento = "Orden de Venta"
                        CodigoEnviado = VarDocumento.Substring(0, 27)
                        Dim ds As New DataSet
                        ' Sales orders go to the addresses flagged Notificaciones instead of
                        ' Documentos.
                        ds = BDTools.CargaDS("select email,tipo from tbl_email where Notificaciones=1")
                        If ds.Tables(0).Rows.Count > 0 Then
                            For Each row In ds.Tables(0).Rows
                                mail.Bcc.Add(row("email").ToString)
                            Next
                        End If
                        ds.Dispose()
                    Case "DI"
                        TipoDocumento = "Cierre de caja"
                        CodigoEnviado = VarDocumento.Substring(0, 30)
                        Dim ds As New DataSet
                        ' Cash closings use the InformeCaja flag and a 30-character code.
                        ds = BDTools.CargaDS("select email,tipo from tbl_email where InformeCaja=1")
                        If ds.Tables(0).Rows.Count > 0 Then
                            For Each row In ds.Tables(0).Rows
                                mail.Bcc.Add(row("email").ToString)
                            Next
                        End If
                        ds.Dispose()
                    Case "07"
                        TipoDocumento = "Nota de Credito Electronica"
                        CodigoEnviado = VarDocumento.Substring(0, 27)
                        Dim ds As New DataSet
                        ds = BDTools.CargaDS("select email,tipo from tbl_email where Documentos=1")
                        If ds.Tables(0).Rows.Count > 0 Then
                            For Each row In ds.Tables(0).Rows
                                mail.Bcc.Add(row("email").ToString)
                            Next
                        End If
                        ds.Dispose()
                    Case "08"
                        TipoDocumento = "Nota de debito Electronica"
                        CodigoEnviado = VarDocumento.Substring(0, 27)
                        Dim ds As New DataSet
                        ds = BDTools.CargaDS("select email,tipo from tbl_email where Documentos=1")
                        If ds.Tables(0).Rows.Count > 0 Then
                            For Each row In ds.Tables(0).Rows
                                mail.Bcc.Add(row("email").ToString)
                            Next
                        End If
                        ds.Dispose()
                    Case "RC"
                        TipoDocumento = "Resumen diario de Boletas"
                        ' Daily summaries and cancellations take a 29-character code.
                        CodigoEnviado = VarDocumento.Substring(0, 29)
                        Dim ds As New DataSet
                        ds = BDTools.CargaDS("select email,tipo from tbl_email where Documentos=1")
                        If ds.Tables(0).Rows.Count > 0 Then
                            For Each row In ds.Tables(0).Rows
                                mail.Bcc.Add(row("email").ToString)
                            Next
                        End If
                        ds.Dispose()
                    Case "RA"
                        TipoDocumento = "Baja de documentos"
                        CodigoEnviado = VarDocumento.Substring(0, 29)
                        Dim ds As New DataSet
                        ds = BDTools.CargaDS("select email,tipo from tbl_email where Documentos=1")
                        If ds.Tables(0).Rows.Count > 0 Then
                            For Each row In ds.Tables(0).Rows
                                mail.Bcc.Add(row("email").ToString)
                            Next
                        End If
                        ds.Dispose()
                    Case Else
                        TipoDocumento = "Informe de cuentas por cobrar"
                        ' Any other code, which includes the receivables report, uses the whole
                        ' file name as the code and adds no Bcc.
                        CodigoEnviado = VarDocumento

                End Select

                ' The sender's display name and the subject both end with the same type and code
                ' text.
                mail.From = New MailAddress(CorreoOrigen, "NANO Invoice - " & TipoDocumento & " " & CodigoEnviado, Encoding.UTF8)
                mail.Subject = TipoDocumento & " " & CodigoEnviado
                ' The body is built from the seller's contact name, the company name and the
                ' current branch name.
                Dim strBody As String = HtmlString.HtmlStr(NombreContacto, Empresa, Conexion.NombreSucursal)
                mail.Body = strBody
                mail.BodyEncoding = Encoding.UTF8
                mail.IsBodyHtml = True
                ' The client is disposed after the single send; port 587 is fixed while host, SSL
                ' and credentials come from shared settings.
                Using ems As New SmtpClient
                ems.Host = HostEmail
                ems.Port = 587
                ems.EnableSsl = SslEmail
                ems.Credentials = New System.Net.NetworkCredential(UserEmail, PassEmail)
                ems.Send(mail)
                End Using
            Else
                ' A file that was not attached is deleted here and nothing is sent, yet the
                ' function still returns True.
                If System.IO.File.Exists(RutaDoc) Then System.IO.File.Delete(RutaDoc)
            End If

            Return True
        Catch ex As Exception
            ' The error goes to the main form's status label instead of a dialog, so the loop in
            ' GenerarListado moves on to the next seller.
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, String.Format("Error al procesar el reporte: {0}", ex.Message), MessageBoxEffects.MessageType.ErrorType)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns only the first line of the file, Nothing for an empty file, and the text "0" when
    ''' opening or reading fails.
    ''' </summary>
    Public Shared Function LeeArchivo(ByVal rutaArchivo As String) As String
        Try
            Dim offile As New System.IO.StreamReader(rutaArchivo)
            Dim sCadena As String
            sCadena = offile.ReadLine()

            offile.Close()
            LeeArchivo = sCadena

        Catch ex As Exception
            LeeArchivo = CStr(0)
        End Try
    End Function
End Class
