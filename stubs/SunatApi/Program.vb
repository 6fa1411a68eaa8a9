' Stands in for SUNAT's REST APIs: runs SunatApiServer on 127.0.0.1 until stopped.
' usage: mono SunatApi.exe [prefix]     (default http://127.0.0.1:18091/, the urlbase seeded in
' tbl_monitor_sunat_api_gre)
Imports System

Namespace SunatApi
    Module Program
        Sub Main(args As String())
            Dim prefijo As String = If(args.Length > 0, args(0), "http://127.0.0.1:18091/")
            Using servidor As New SunatApiServer(prefijo)
                servidor.Start()
                Console.WriteLine("SunatApi escuchando en " & prefijo)
                Threading.Thread.Sleep(Threading.Timeout.Infinite)
            End Using
        End Sub
    End Module
End Namespace
