Imports Microsoft.Win32
Imports System.Diagnostics
Imports System.IO
Imports System.Windows.Forms

Public Class ExcelXmlExporter

    ''' <summary>
    ''' Launchers are tried in this order: the shell file association, Excel, LibreOffice from App
    ''' Paths, then the LibreOffice and WPS install folders. The first one that starts wins.
    ''' </summary>
    Public Shared Sub OpenWithSpreadsheetApp(ByVal filePath As String)
        If Not File.Exists(filePath) Then
            MessageBox.Show("El archivo no existe: " & filePath)
            Return
        End If

        Try
            ' With shell execute the default program for the extension opens the file. If that
            ' throws, for example because no program is associated, the explicit search below
            ' runs.
            Process.Start(New ProcessStartInfo(filePath) With {.UseShellExecute = True})
            Return
        Catch
        End Try

        Try
            If Abrir(RutaDeExcel(), filePath) Then Return
            If Abrir(RutaEnRegistro("scalc.exe"), filePath) Then Return
            If Abrir(PrimeraQueExista("LibreOffice\program\scalc.exe"), filePath) Then Return
            If Abrir(PrimeraQueExista("WPS Office\office6\et.exe",
                                      "WPS Office\ksolaunch.exe"), filePath) Then Return
            MessageBox.Show("No se encontró Excel ni otra hoja de cálculo para abrir:" & vbCrLf & filePath & vbCrLf & vbCrLf &
                            "El archivo ya está guardado; ábralo desde esa carpeta.")
        Catch ex As Exception
            MessageBox.Show("No se pudo abrir el archivo: " & ex.Message)
        End Try
    End Sub

    Private Shared Function Abrir(ByVal aplicacion As String, ByVal archivo As String) As Boolean
        ' A null, empty or nonexistent executable path returns False, so lookup results can be
        ' chained without null checks.
        If String.IsNullOrWhiteSpace(aplicacion) OrElse Not File.Exists(aplicacion) Then Return False
        Try
            ' The path is quoted so that spaces in it reach the program as a single argument.
            Process.Start(New ProcessStartInfo(aplicacion, """" & archivo & """") With {.UseShellExecute = False})
            Return True
        Catch
            Return False
        End Try
    End Function

    Private Shared Function RutaDeExcel() As String
        Dim enRegistro = RutaEnRegistro("EXCEL.EXE")
        If Not String.IsNullOrWhiteSpace(enRegistro) Then Return enRegistro

        Return PrimeraQueExista("Microsoft Office\root\Office16\EXCEL.EXE",
                                "Microsoft Office\Office16\EXCEL.EXE",
                                "Microsoft Office\root\Office15\EXCEL.EXE",
                                "Microsoft Office\Office15\EXCEL.EXE")
    End Function

    Private Shared Function RutaEnRegistro(ByVal ejecutable As String) As String
        ' Both registry views and both hives are searched, current user before local machine, so
        ' 32- and 64-bit installs are both found.
        Dim vistas = New RegistryView() {RegistryView.Registry64, RegistryView.Registry32}

        For Each vista In vistas
            Dim colmenas = New RegistryHive() {RegistryHive.CurrentUser, RegistryHive.LocalMachine}
            For Each colmena In colmenas
                Try
                    Using baseKey = RegistryKey.OpenBaseKey(colmena, vista)
                        Using appPath = baseKey.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\" & ejecutable)
                            If appPath IsNot Nothing Then
                                Dim val = TryCast(appPath.GetValue(""), String)
                                If Not String.IsNullOrWhiteSpace(val) Then
                                    ' App Paths default values may be wrapped in quotes, which
                                    ' File.Exists would reject.
                                    val = val.Trim().Trim(""""c)
                                    If File.Exists(val) Then Return val
                                End If
                            End If
                        End Using
                    End Using
                Catch
                End Try
            Next
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Program Files is checked before Program Files (x86). An empty root is skipped; this happens
    ''' for the x86 folder on 32-bit Windows.
    ''' </summary>
    Private Shared Function PrimeraQueExista(ParamArray relativas() As String) As String
        Dim raices = New String() {Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles),
                                   Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86)}
        For Each raiz In raices
            If String.IsNullOrEmpty(raiz) Then Continue For
            For Each rel In relativas
                Dim candidata = Path.Combine(raiz, rel)
                If File.Exists(candidata) Then Return candidata
            Next
        Next
        Return Nothing
    End Function

End Class
