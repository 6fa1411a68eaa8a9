' Stands in for SUNAT's SOAP services: runs SunatSoapServer on 127.0.0.1 until stopped.
' usage: mono SunatSoap.exe [prefix]     (default http://127.0.0.1:18089/)
Imports System

Namespace SunatSoap
    Module Program
        Sub Main(args As String())
            Dim prefijo As String = If(args.Length > 0, args(0), "http://127.0.0.1:18089/")
            Using servidor As New SunatSoapServer(prefijo)
                servidor.Start()
                Console.WriteLine("SunatSoap escuchando en " & prefijo)
                Threading.Thread.Sleep(Threading.Timeout.Infinite)
            End Using
        End Sub
    End Module
End Namespace
