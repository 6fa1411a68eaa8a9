Imports System.IO
Imports System.Net.Http
Imports System.Security.Cryptography
Imports System.Text
Imports Newtonsoft.Json

Public Class SendGuiasApiSunat

    ''' <summary>
    ''' The property names match the JSON keys. If fecRecepcion is missing from the response, it
    ''' stays DateTime.MinValue.
    ''' </summary>
    Public Class TicketInfo
        Public Property numTicket As String
        Public Property fecRecepcion As DateTime
    End Class

    ''' <summary>
    ''' Envía el ZIP de la guía a la API de SUNAT y registra el ticket recibido.
    ''' </summary>
    Public Function SendGuia(token As String, Serie As Integer, Correlativo As Integer, Archivo As String) As Boolean

        Try
            ' 1. Leer y convertir el archivo ZIP a Base64
            Dim Urlbase As String = Nothing

            Dim fullPath As String, fileNameWithoutExt As String
            fullPath = Archivo
            ' The file name without extension is the document identifier. It goes into the URL,
            ' into nomArchivo with .zip appended, and into DocSunat.
            fileNameWithoutExt = System.IO.Path.GetFileNameWithoutExtension(fullPath)

            Dim fileBytes As Byte() = File.ReadAllBytes(fullPath)
            Dim archivoBase64 As String = Convert.ToBase64String(fileBytes)

            ' 2. Calcular hash SHA-256 del archivo
            Dim hashSHA256 As String = ""
            Using sha256 As SHA256 = SHA256.Create()
                Dim hashBytes As Byte() = sha256.ComputeHash(fileBytes)
                ' The hash is lowercase hex with the dashes removed, so AB-CD becomes abcd.
                hashSHA256 = BitConverter.ToString(hashBytes).Replace("-", "").ToLower()
            End Using
            ' When tbl_api_gre has no row or a blank urlbase, the base is read from
            ' tbl_monitor_sunat_api_gre. If neither gives exactly one row, Urlbase stays Nothing,
            ' the URL is just the file name, and the post fails into the outer Catch.
            Dim _dtUrlBase2 As DataSet = BDTools.CargaDS("SELECT urlbase FROM tbl_api_gre WHERE id=1")
            If _dtUrlBase2 Is Nothing OrElse _dtUrlBase2.Tables(0).Rows.Count = 0 OrElse String.IsNullOrWhiteSpace(_dtUrlBase2.Tables(0).Rows(0)("urlbase").ToString()) Then
                _dtUrlBase2 = BDTools.CargaDS("SELECT urlbase FROM tbl_monitor_sunat_api_gre WHERE id=1")
            End If
            If _dtUrlBase2 IsNot Nothing AndAlso _dtUrlBase2.Tables(0).Rows.Count = 1 Then
                Urlbase = _dtUrlBase2.Tables(0).Rows(0)("urlbase").ToString
            End If
            If _dtUrlBase2 IsNot Nothing Then _dtUrlBase2.Dispose()

            ' 3. Construir la URL con nombre del archivo como parámetro
            Dim url As String = String.Format("{0}{1}", Urlbase, fileNameWithoutExt)

            ' 4. Preparar el cuerpo de la solicitud (JSON)
            Dim data = New With {
                .archivo = New With {
                    .nomArchivo = $"{fileNameWithoutExt}.zip",
                    .arcGreZip = archivoBase64,
                    .hashZip = hashSHA256
                }
            }

            ' Convertir los datos a JSON.
            Dim jsonData As String = JsonConvert.SerializeObject(data)

            ' Enviar la solicitud HTTP a la API.
            Using client As HttpClient = New HttpClient()
                Dim content As StringContent = New StringContent(jsonData, Encoding.UTF8, "application/json")
                client.DefaultRequestHeaders.Add("Authorization", $"Bearer {token}")

                ' .Result blocks until the call finishes and wraps network errors, which the outer
                ' Catch turns into False.
                Dim response As HttpResponseMessage = client.PostAsync(url, content).Result
                Dim respuestaSunat As String = response.Content.ReadAsStringAsync().Result

                ' Si SUNAT rechaza el envío (HTTP no exitoso), abortar antes de
                ' deserializar la respuesta.
                If Not response.IsSuccessStatusCode Then
                    Try
                        ' Logging is wrapped in its own Try so a logging failure cannot replace
                        ' the False result.
                        EventLogHelper.LogError("SendGuia: HTTP " & CInt(response.StatusCode), New Exception(respuestaSunat), fileNameWithoutExt)
                    Catch
                    End Try
                    Return False
                End If

                Dim ticketInfo As TicketInfo = JsonConvert.DeserializeObject(Of TicketInfo)(respuestaSunat)

                ' Sin ticket no hay estado que consultar.
                If ticketInfo Is Nothing OrElse String.IsNullOrWhiteSpace(ticketInfo.numTicket) Then
                    Try
                        EventLogHelper.LogError("SendGuia: respuesta sin numTicket", New Exception(respuestaSunat), fileNameWithoutExt)
                    Catch
                    End Try
                    Return False
                End If

                ' Si el DeserializeObject dejó fecRecepcion de TicketInfo sin valor
                ' (porque la clave 'fecRecepcion' no calza con ninguna del JSON), usamos
                ' la fecha actual de la computadora como fallback.
                Dim fechaRemision As String
                ' The threshold separates a real reception time from DateTime.MinValue. The
                ' fallback uses local machine time.
                If ticketInfo.fecRecepcion > New DateTime(1000, 1, 1) Then
                    fechaRemision = Format(ticketInfo.fecRecepcion, "yyyy-MM-dd HH:mm:ss")
                Else
                    fechaRemision = Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")
                End If

                ' Backslashes and quotes are doubled so the values can sit inside single-quoted
                ' SQL literals.
                Dim ticketSql As String = ticketInfo.numTicket.Replace("\", "\\").Replace("'", "''")
                Dim docSql As String = (fileNameWithoutExt & "").Replace("\", "\\").Replace("'", "''")

                ' INSERT IGNORE inserts nothing on a duplicate key. If an existing row holds a
                ' different ticket, the check below finds no row and the method returns False.
                BDTools.UpdateRegistrosS(
                            $"INSERT IGNORE INTO tbl_monitor_sunat_gre (RucEmisor, Serie, Correlativo, DocSunat, Ticket, FechaTicket, Code) " &
                            $"VALUES ('{Declaraciones.RucdeEmpresa}', {Serie}, {Correlativo}, '{docSql}', '{ticketSql}', '{fechaRemision}', NULL);")

                ' Se confirma que quedó la fila del ticket; sin ella no hay
                ' trazabilidad local y se devuelve False.
                Dim _dtTicket As DataSet = BDTools.CargaDS($"SELECT 1 FROM tbl_monitor_sunat_gre WHERE Serie={Serie} AND Correlativo={Correlativo} AND Ticket='{ticketSql}'")
                Dim filaTicket As Boolean = _dtTicket IsNot Nothing AndAlso _dtTicket.Tables(0).Rows.Count > 0
                If _dtTicket IsNot Nothing Then _dtTicket.Dispose()
                If Not filaTicket Then
                    Try
                        EventLogHelper.LogError("SendGuia: ticket en SUNAT pero el INSERT no persistió; no se borra el .zip", New Exception("fila ausente tras INSERT"), fileNameWithoutExt)
                    Catch
                    End Try
                End If
                Return filaTicket

            End Using

        Catch ex As Exception
            Try
                EventLogHelper.LogError("SendGuia: excepción durante el envío", ex, System.IO.Path.GetFileNameWithoutExtension(Archivo))
            Catch
            End Try
            Return False
        End Try

    End Function

End Class
