' Stands in for the exchange-rate web API: runs TipoCambioApiServer on 127.0.0.1 until stopped.
' usage: mono TipoCambioApi.exe [prefix]     (default http://127.0.0.1:18093/, the address seeded
' in tbl_config_apis_externas, clave tipo_cambio_url)
Imports System

Namespace TipoCambioApi
    Module Program
        Sub Main(args As String())
            Dim prefijo As String = If(args.Length > 0, args(0), "http://127.0.0.1:18093/")
            Using servidor As New TipoCambioApiServer(prefijo)
                servidor.Start()
                Console.WriteLine("TipoCambioApi escuchando en " & prefijo)
                Threading.Thread.Sleep(Threading.Timeout.Infinite)
            End Using
        End Sub
    End Module
End Namespace
