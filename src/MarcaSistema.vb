Imports System.IO

''' <summary>
'''Extrae los logos de marca del sistema (embebidos como recursos) a la
'''carpeta "Logos" junto al .exe, sobreescribiendo si ya existen. Los errores
'''se ignoran en silencio.
''' </summary>
Module MarcaSistema

    Private ReadOnly _archivos As String() =
        {"logonano.png", "logonano_oscuro.png", "RalraLio.png", "nano_isotipo.png"}

    Public Sub ExtraerLogosSistema()
        Try
            ' Output folder is next to the executable, not in the working directory.
            Dim dirLogos As String = Path.Combine(My.Application.Info.DirectoryPath, "Logos")
            Try
                ' A failure here is ignored. Each write below then fails on its own and is
                ' skipped.
                Directory.CreateDirectory(dirLogos)
            Catch
            End Try
            Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
            For Each nombre In _archivos
                Try
                    ' Resource names are "RalraLio." plus the file name. A missing resource
                    ' returns Nothing and that logo is skipped.
                    Using s As IO.Stream = asm.GetManifestResourceStream("RalraLio." & nombre)
                        If s Is Nothing Then Continue For
                        ' FileMode.Create overwrites any existing file.
                        Using fs As New FileStream(Path.Combine(dirLogos, nombre), FileMode.Create, FileAccess.Write)
                            s.CopyTo(fs)
                        End Using
                    End Using
                Catch
                End Try
            Next
        Catch
        End Try
    End Sub

End Module
