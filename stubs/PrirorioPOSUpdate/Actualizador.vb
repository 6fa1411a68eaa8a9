' Stands in for PrirorioPOSUpdate.exe, the updater program that the login's version gate
' (Loguin.CompletarIngresoEmpresa) starts from the program's folder before RalraLio quits. A plain
' stand-in: it downloads and installs nothing; it notes the start (time, folder, arguments) in
' <temp>/PrirorioPOSUpdate.log, says so on the console, and exits with code 0.
' usage: mono PrirorioPOSUpdate.exe [arguments...]
Imports System
Imports System.IO

Namespace PrirorioPOSUpdate
    Module Actualizador
        Function Main(args As String()) As Integer
            Dim linea As String = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & " PrirorioPOSUpdate iniciado en " &
                                  Environment.CurrentDirectory & " con argumentos [" & String.Join(" ", args) & "]"
            File.AppendAllText(Path.Combine(Path.GetTempPath(), "PrirorioPOSUpdate.log"), linea & Environment.NewLine)
            Console.WriteLine(linea)
            Return 0
        End Function
    End Module
End Namespace
