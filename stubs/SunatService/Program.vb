' Stands in for SunatService, the server program that signs and sends the sales documents the
' program issues and fills Monitor SUNAT (tbl_monitor_sunat_pe, tbl_monitor_sunat_archivos), and
' sends the voids that the monitor asks for. Every few seconds, for each company that sociedades
' lists, it runs the program's own builder, signer and SOAP client against the SunatSoap stand-in.
' usage: mono SunatService.exe [seconds]     (default 5)
Imports System
Imports MySql.Data.MySqlClient
Imports RalraLio

Namespace SunatService
    Module Program
        ' The program's login screen, used for its company look-up (VariableEmpresa) only.
        Private login As LoginsUser

        Sub Main(args As String())
            Dim pausa As Integer = If(args.Length > 0, CInt(args(0)), 5)
            ' As the program's start does (LoginsUser.Usuario_Load): its tmp folder and the server of
            ' its registry settings; and the folder where SendSunat unpacks SUNAT's answers.
            Declaraciones.creatmp(Declaraciones.Ruta)
            Declaraciones.creatmp(Declaraciones.RutaSunatTempo)
            Declaraciones.VariableGlobales()
            Console.WriteLine("SunatService: servidor " & Declaraciones.ServerIPBD & ":" & Declaraciones.Puerto & ", cada " & pausa & " s")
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

        ''' <summary>The companies that sociedades lists (active ones), on the server of the program's settings.</summary>
        Private Function Empresas() As Collections.Generic.List(Of String)
            Dim lista As New Collections.Generic.List(Of String)
            Try
                ' Each pass reads the registry again: a company opened before set ServerIPBD to its own.
                Declaraciones.VariableGlobales()
                Using cn As New MySqlConnection(LoginCentral.CadenaSociedades()),
                      cmd As New MySqlCommand("SELECT id FROM tbl_empresas WHERE estado=1 ORDER BY id", cn)
                    cn.Open()
                    Using r As MySqlDataReader = cmd.ExecuteReader()
                        While r.Read()
                            lista.Add(r.GetString(0))
                        End While
                    End Using
                End Using
            Catch ex As Exception
                Console.WriteLine("sociedades: " & ex.Message)
            End Try
            Return lista
        End Function

        ''' <summary>Opens the company as the program's login does; False when it can't be opened.</summary>
        Private Function AbrirEmpresa(empresa As String) As Boolean
            ' LoginsUser.IngresarEmpresaCentral: the company's settings from sociedades, then its database.
            ' The look-up's connection (ConUser) is opened once the server answered, as its failure shows a dialog.
            If login Is Nothing Then
                login = New LoginsUser()
                login.ConUser(Declaraciones.ServerIPBD, "nanouser", ConstantesDE.EspacioNombres.PassowrdRoot, Declaraciones.BDNom)
            End If
            login.VariableEmpresa(empresa)
            If BDTools.cnMySQL IsNot Nothing Then BDTools.cnMySQL.Close()
            If Not BDTools.Conectar(Declaraciones.ServerIPBD, "nanouser", ConstantesDE.EspacioNombres.PassowrdRoot, Declaraciones.BDNom, CInt(Val(Declaraciones.Puerto)), False) Then
                Console.WriteLine(empresa & ": " & BDTools.LastConnectErrorMsg)
                Return False
            End If
            ' Loguin.CompletarIngresoEmpresa: the company's RUC and tax factor, and its signing certificate.
            Declaraciones.RucdeEmpresa = Conexion.BuscarDato("SELECT id FROM tbl_empresa", 0)
            Conexion.FactorIGV = Conexion.BuscarDato("SELECT factor FROM tbl_taxes d INNER JOIN tbl_tax t ON d.id=t.id WHERE defecto=1", 0)
            Declaraciones.Certificados = My.Application.Info.DirectoryPath & "\certificado\" & Declaraciones.CertName
            Try : CertificadoFirma.AsegurarCertificadoLocal() : Catch : End Try
            ' A company that does not send to SUNAT (FormaSunat 0) is left alone, as the program's own send in RegistrodeVentas is.
            Return Declaraciones.ModoSunat
        End Function
    End Module
End Namespace
