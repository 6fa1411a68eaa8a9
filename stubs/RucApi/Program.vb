' Stands in for the RUC/DNI look-up service (apis.net.pe) and SUNAT's RUC consultation page:
' runs RucApiServer on 127.0.0.1 until stopped.
' usage: mono RucApi.exe [prefix-apis] [prefix-sunat]
'        (defaults http://127.0.0.1:18092/ and http://127.0.0.1:18095/, the addresses seeded in
'        tbl_config_apis_externas: apisnetpe_url and sunat_consultaruc_url)
Imports System

Namespace RucApi
    Module Program
        Sub Main(args As String())
            Dim apis As String = If(args.Length > 0, args(0), "http://127.0.0.1:18092/")
            Dim sunat As String = If(args.Length > 1, args(1), "http://127.0.0.1:18095/")
            Using servidor As New RucApiServer(apis, sunat)
                servidor.Start()
                Console.WriteLine("RucApi escuchando en " & apis & " y " & sunat)
                Threading.Thread.Sleep(Threading.Timeout.Infinite)
            End Using
        End Sub
    End Module
End Namespace
