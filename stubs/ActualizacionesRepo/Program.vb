' Stands in for the program's update web site (schema scripts and releases): runs
' ActualizacionesRepoServer on 127.0.0.1 until stopped, publishing the repo/ and app/ folders next
' to the executable.
' usage: mono ActualizacionesRepo.exe [prefix] [token]
'        (default http://127.0.0.1:18101/, the address seeded in tbl_config_apis_externas:
'        schema_repo_url = <prefix>esquema, app_update_url = <prefix>app/version.json; with a token,
'        the schema repository asks for it as "Authorization: Bearer <token>")
Imports System
Imports System.IO

Namespace ActualizacionesRepo
    Module Program
        Sub Main(args As String())
            Dim prefijo As String = If(args.Length > 0, args(0), "http://127.0.0.1:18101/")
            Dim token As String = If(args.Length > 1, args(1), "")
            Dim baseDir As String = AppDomain.CurrentDomain.BaseDirectory
            Using servidor As New ActualizacionesRepoServer(prefijo, Path.Combine(baseDir, "repo"), Path.Combine(baseDir, "app"), token)
                servidor.Start()
                Console.WriteLine("ActualizacionesRepo escuchando en " & prefijo)
                Threading.Thread.Sleep(Threading.Timeout.Infinite)
            End Using
        End Sub
    End Module
End Namespace
