' Stands in for SUNAT's GRE API (dispatch guides): runs SunatGreServer on 127.0.0.1 until stopped.
' usage: mono SunatGre.exe [prefix]     (default http://127.0.0.1:18094/, the urlbase seeded in tbl_api_gre)
Imports System

Namespace SunatGre
    Module Program
        Sub Main(args As String())
            Dim prefijo As String = If(args.Length > 0, args(0), "http://127.0.0.1:18094/")
            Using servidor As New SunatGreServer(prefijo)
                servidor.Start()
                Console.WriteLine("SunatGre escuchando en " & prefijo)
                Threading.Thread.Sleep(Threading.Timeout.Infinite)
            End Using
        End Sub
    End Module
End Namespace
