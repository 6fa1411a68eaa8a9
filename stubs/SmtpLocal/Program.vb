' Stands in for the company's outgoing mail server: runs SmtpLocalServer on 127.0.0.1 until stopped.
' usage: mono SmtpLocal.exe [port] [folder] [certificate.pfx]
'        (defaults 587, the port the program's mail code uses with the Hostmail 127.0.0.1 of
'        sociedades.tbl_empresas; folder <temp>/RalraLioMail, or RALRALIO_MAIL_DIR; certificate
'        <folder>/smtp-local.pfx, made with openssl on first start, for STARTTLS; the .crt of its local CA is then added to
'        this user's Mono trust store, as a machine trusts its mail server's certificate).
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
                Confiar(Path.ChangeExtension(pfx, ".crt"))
            End If
            Using servidor As New SmtpLocalServer(puerto, carpeta, pfx)
                servidor.Start()
                Console.WriteLine("SmtpLocal escuchando en 127.0.0.1:" & puerto & ", correos en " & carpeta &
                                  " (certificado STARTTLS: " & Path.ChangeExtension(pfx, ".crt") & ")")
                Threading.Thread.Sleep(Threading.Timeout.Infinite)
            End Using
        End Sub

        ''' <summary>Adds the local CA to this user's Mono trust store (the directory Mono's TLS reads,
        ''' named by the certificate's subject hash), leaving the certificates already there.</summary>
        Private Sub Confiar(crt As String)
            Try
                Dim psi As New Diagnostics.ProcessStartInfo("openssl", "x509 -in """ & crt & """ -noout -subject_hash") With {.UseShellExecute = False, .RedirectStandardOutput = True}
                Dim hash As String
                Using p = Diagnostics.Process.Start(psi)
                    hash = p.StandardOutput.ReadToEnd().Trim()
                    p.WaitForExit()
                End Using
                Dim almacen = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), ".mono", "new-certs", "Trust")
                Directory.CreateDirectory(almacen)
                Dim n = 0
                While File.Exists(Path.Combine(almacen, hash & "." & n))
                    n += 1
                End While
                File.Copy(crt, Path.Combine(almacen, hash & "." & n))
            Catch ex As Exception
                Console.WriteLine("No se pudo confiar en el certificado local (" & ex.Message & "): el programa rechazara STARTTLS.")
            End Try
        End Sub
    End Module
End Namespace
