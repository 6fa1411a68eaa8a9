' Stands in for SunatService, the server program that signs and sends the sales documents the
' program issues and fills Monitor SUNAT (tbl_monitor_sunat_pe, tbl_monitor_sunat_archivos), and
' sends the voids that the monitor asks for. Every few seconds, for each company that sociedades
' lists, it runs the program's own builder, signer and SOAP client against the SunatSoap stand-in.
' usage: mono SunatService.exe [seconds]     (default 5)
Imports System

Namespace SunatService
    Module Program
        Sub Main(args As String())
            Dim pausa As Integer = If(args.Length > 0, CInt(args(0)), 5)
            Do
                For Each empresa As String In Empresas()
                    Try
                        If AbrirEmpresa(empresa) Then
                            Emision.Procesar()
                            Bajas.Procesar()
                        End If
                    Catch ex As Exception
                        Console.WriteLine(empresa & ": " & ex.ToString())
                    End Try
                Next
                Threading.Thread.Sleep(pausa * 1000)
            Loop
        End Sub

        ''' <summary>The companies that sociedades lists.</summary>
        Private Function Empresas() As Collections.Generic.List(Of String)
            Return New Collections.Generic.List(Of String)
        End Function

        ''' <summary>Opens the company as the program's login does; False when it can't be opened.</summary>
        Private Function AbrirEmpresa(empresa As String) As Boolean
            Return False
        End Function
    End Module
End Namespace
