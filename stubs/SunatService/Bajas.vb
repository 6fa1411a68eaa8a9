' SunatService stand-in: sends the voids (communication of voided documents) that Monitor SUNAT asks for.
Imports System.IO
Imports MySql.Data.MySqlClient
Imports RalraLio

Namespace SunatService
    Module Bajas
        ''' <summary>
        ''' Each monitor row whose baja the user asked for (SOLICITADA) gets its void built and signed
        ''' as "Anular documento" builds it (Invocador: the communication of voided documents for an F
        ''' document, the summary for a B one), sent with sendSummary and asked with getStatus. A row
        ''' stays ENVIADA, its ticket in respuesta_baja, until SUNAT answers.
        ''' </summary>
        Public Sub Procesar()
            For Each r As DataRow In DatabaseHelper.ExecuteQuery("SELECT id, prefijo, tipo_documento, serie, numero, fecha_emision, estado_baja, respuesta_baja FROM tbl_monitor_sunat_pe WHERE estado_baja IN (@s, @e)",
                    New MySqlParameter("@s", "SOLICITADA"), New MySqlParameter("@e", "ENVIADA")).Rows
                Dim doc As String = $"{r!tipo_documento}-{r!serie}-{r!numero}"
                Try
                    Dim ticket As String = If(r!estado_baja.ToString() = "ENVIADA", r!respuesta_baja.ToString(), Enviar(r, doc))
                    If ticket <> "" Then Consultar(r!id, doc, ticket)
                Catch ex As Exception
                    Console.WriteLine($"baja {doc}: {ex.Message}")
                End Try
            Next
        End Sub

        ''' <summary>Builds, signs and sends the void; the ticket, or "" when there is none.</summary>
        Private Function Enviar(r As DataRow, doc As String) As String
            Dim sunat As New SendSunat()
            ConstantesDE.Formatos.xmlSignedFilename = ""
            Declaraciones.FechaEMitida = If(IsDBNull(r!fecha_emision), Now.Date, CDate(r!fecha_emision))
            If r!prefijo.ToString() = "B" Then
                Invocador.SendResumenesModBoleta(r!tipo_documento, r!serie, r!numero)
            Else
                Invocador.EnviarBajaFactura(r!tipo_documento, r!serie, r!numero)
            End If
            ' The builders take only a sale already voided in the system (estado 99).
            If ConstantesDE.Formatos.xmlSignedFilename = "" Then
                Anotar(r!id, "SOLICITADA", "En espera: anule el comprobante en Registro de ventas (Anular documento)", doc)
                Return ""
            End If
            ' The signer zips the signed XML beside it; the program joins its folders with "\".
            Dim zip As String = ConstantesDE.Formatos.xmlSignedFilename.Replace(".xml", ".zip").Replace("\"c, Path.DirectorySeparatorChar)
            Dim respuesta As String = Path.Combine(Path.GetTempPath(), "R-" & Path.GetFileName(zip))
            ' SendResumen keeps the ticket beside the response path, as .txt.
            If Not File.Exists(zip) OrElse Not sunat.SendResumen(zip, respuesta) Then
                Anotar(r!id, "RECHAZADO", "No se pudo firmar o enviar " & Path.GetFileName(zip), doc)
                Return ""
            End If
            Dim ticket As String = File.ReadAllText(respuesta.Replace(".zip", ".txt")).Trim()
            Anotar(r!id, "ENVIADA", ticket, doc)
            Return ticket
        End Function

        ''' <summary>getStatus for the ticket: ACEPTADO or RECHAZADO from the CDR's code, with its text.</summary>
        Private Sub Consultar(id As Object, doc As String, ticket As String)
            Dim cdr As String = Path.Combine(Path.GetTempPath(), "R-" & ticket & ".zip")
            File.Delete(cdr)
            Call New SendSunat().GetStatusSunat(ticket, cdr, "")
            ' No CDR yet (in process, or no connection): the ticket is asked again on the next pass.
            If Not File.Exists(cdr) Then Return
            Using z As New Compression.ZipArchive(File.OpenRead(cdr))
                Dim x As New Xml.XmlDocument()
                x.Load(z.Entries(0).Open())
                Dim codigo As String = x.SelectSingleNode("//*[local-name()='ResponseCode']")?.InnerText
                Anotar(id, If(codigo = "0", "ACEPTADO", "RECHAZADO"), x.SelectSingleNode("//*[local-name()='Description']")?.InnerText, doc)
            End Using
        End Sub

        ''' <summary>Moves the row's baja on and logs it; a row already in that state with that text is left alone.</summary>
        Private Sub Anotar(id As Object, estado As String, respuesta As String, doc As String)
            respuesta = Left(If(respuesta, ""), 500)
            If DatabaseHelper.ExecuteNonQuery("UPDATE tbl_monitor_sunat_pe SET estado_baja = @e, respuesta_baja = @r, fecha_baja = NOW() WHERE id = @id AND NOT (estado_baja <=> @e AND respuesta_baja <=> @r)",
                    New MySqlParameter("@e", estado), New MySqlParameter("@r", respuesta), New MySqlParameter("@id", id)) > 0 Then
                Console.WriteLine($"{Now:yyyy-MM-dd HH:mm:ss} baja {doc}: {estado} {respuesta}")
            End If
        End Sub
    End Module
End Namespace
