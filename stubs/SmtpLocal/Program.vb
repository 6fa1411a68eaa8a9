' Stands in for the company's outgoing mail server: runs SmtpLocalServer on 127.0.0.1 until stopped.
' usage: mono SmtpLocal.exe [port] [folder] [certificate.pfx]
'        (defaults 587, the port the program's mail code uses with the Hostmail 127.0.0.1 of
'        sociedades.tbl_empresas; folder <temp>/RalraLioMail, or RALRALIO_MAIL_DIR; certificate
'        <folder>/smtp-local.pfx, made with openssl on first start, for STARTTLS; its .crt is then added to
'        this user's Mono trust store with cert-sync, as a machine trusts its mail server's certificate).
Imports System
Imports System.IO

Namespace SmtpLocal
    Module Program
        Sub Main(args As String())
            Dim puerto As Integer = If(args.Length > 0, CInt(args(0)), 587)
            Dim carpeta As String = If(args.Length > 1, args(1), SmtpLocalServer.CarpetaPorDefecto())
            Dim pfx As String = If(args.Length > 2, args(2), Path.Combine(carpeta, "smtp-local.pfx"))
            Directory.CreateDirectory(carpeta)
            If Not File.Exists(pfx) Then
                SmtpLocalServer.CrearCertificado(pfx)
                Try
                    Using p = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("cert-sync", "--quiet --user """ & Path.ChangeExtension(pfx, ".crt") & """") With {.UseShellExecute = False})
                        p.WaitForExit()
                    End Using
                Catch ex As Exception
                    Console.WriteLine("cert-sync no disponible (" & ex.Message & "): el programa no confiara en STARTTLS.")
                End Try
            End If
            Using servidor As New SmtpLocalServer(puerto, carpeta, pfx)
                servidor.Start()
                Console.WriteLine("SmtpLocal escuchando en 127.0.0.1:" & puerto & ", correos en " & carpeta &
                                  " (certificado STARTTLS: " & Path.ChangeExtension(pfx, ".crt") & ")")
                Threading.Thread.Sleep(Threading.Timeout.Infinite)
            End Using
        End Sub
    End Module
End Namespace
