' Stands in for the outside WhatsApp notice API and its CRM: runs WhatsAppApiServer on 127.0.0.1 until
' stopped.
' usage: mono WhatsAppApi.exe [prefix] [notice key] [chats key]
'        (defaults http://127.0.0.1:18096/, clave-avisos-local and clave-chats-local: the addresses and
'        keys seeded in tbl_config_apis_externas as wa_aviso_url, wa_aviso_clave, wa_chats_url,
'        wa_chats_clave and wa_crm_url)
Imports System

Namespace WhatsAppApi
    Module Program
        Sub Main(args As String())
            Dim prefijo As String = If(args.Length > 0, args(0), "http://127.0.0.1:18096/")
            Dim claveAvisos As String = If(args.Length > 1, args(1), "clave-avisos-local")
            Dim claveChats As String = If(args.Length > 2, args(2), "clave-chats-local")
            Using servidor As New WhatsAppApiServer(prefijo, claveAvisos, claveChats)
                servidor.Start()
                Console.WriteLine("WhatsAppApi escuchando en " & prefijo)
                Threading.Thread.Sleep(Threading.Timeout.Infinite)
            End Using
        End Sub
    End Module
End Namespace
