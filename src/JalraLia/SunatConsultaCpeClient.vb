Imports System.IO
Imports System.Text
Imports System.Threading

Namespace JalraLia
''' <summary>
''' Cliente de alto nivel para la consulta y descarga de comprobantes de compra.
'''
''' ESTRATEGIAS DE DESCARGA (en orden de prioridad):
''' 1. API SUNAT (a través de JalraLiaApiClient)
''' 2. Archivo local en disco (si ya fue descargado previamente)
''' 3. CDR local como complemento
''' </summary>
Public Class SunatConsultaCpeClient

    ''' <summary>
    ''' Busca el XML de un comprobante en el disco local (donde los ZIP fueron extraídos previamente).
    ''' Se usa cuando la API no responde.
    ''' </summary>
    Private Shared Sub BuscarXmlLocal(rucEmisor As String, tipoDoc As String, serie As String, numero As String, modelo As DocumentoCompraModel, progreso As Action(Of String))
        ' Patrón de nombre SUNAT: {RUC_EMISOR}-{TIPO_DOC}-{SERIE}-{NUMERO_8_DIGITOS}.xml
        Dim nombreBase As String = $"{rucEmisor}-{tipoDoc}-{serie}-{numero.PadLeft(8, "0"c)}"
        ' PadLeft only pads, so a number longer than 8 digits is kept whole. For example, RUC
        ' 11111111111, type 01, series F001 and number 45 give 11111111111-01-F001-00000045.xml.
        Dim nombreArchivo As String = nombreBase & ".xml"

        ' Directorios típicos donde los ZIP se extraen
        Dim dirsTipicos As String() = {
            Path.Combine(Application.StartupPath, "XML_Sunat", rucEmisor),
            Path.Combine(Application.StartupPath, "XML_Sunat"),
            Path.Combine(Application.StartupPath, "XML"),
            Path.Combine(Application.StartupPath, "Comprobantes"),
            "C:\SunatXML"
        }

        ' Directories are tried in array order and the first one with a match wins.
        ' XML_Sunat\{ruc} comes first because that is where DescargarComprobanteAsync saves API
        ' downloads.
        For Each dir As String In dirsTipicos
            If Directory.Exists(dir) Then
                ' If the name matches in several subfolders, the first path GetFiles returns is
                ' used. An IO or access exception here is not caught locally, so the caller
                ' returns Fallo.
                Dim archivos As String() = Directory.GetFiles(dir, nombreArchivo, SearchOption.AllDirectories)
                If archivos.Length > 0 Then
                    modelo.XmlFilePath = archivos(0)
                    modelo.XmlContent = ComprobanteXmlParser.LeerXml(archivos(0))
                    modelo.XmlHash = DocumentoCompraModel.CalcularHash(modelo.XmlContent)
                    progreso?.Invoke($"OK XML encontrado localmente: {archivos(0)}")
                    Return
                End If
            End If
        Next
    End Sub

    ''' <summary>Busca el CDR local (anexo en la misma carpeta por RUC).</summary>
    Private Shared Sub BuscarCdrLocal(rucEmisor As String, tipoDoc As String, serie As String, numero As String, modelo As DocumentoCompraModel, progreso As Action(Of String))
        Dim nombreBase As String = $"{rucEmisor}-{tipoDoc}-{serie}-{numero.PadLeft(8, "0"c)}"
        Dim nombreArchivo As String = "R-" & nombreBase & ".xml"
        ' Patrón de nombre CDR: R-{RUC_EMISOR}-{TIPO_DOC}-{SERIE}-{NUMERO}.xml

        Dim dirsTipicos As String() = {
            Path.Combine(Application.StartupPath, "CDR", rucEmisor),
            Path.Combine(Application.StartupPath, "CDR"),
            Path.Combine(Application.StartupPath, "Comprobantes"),
            "C:\SunatXML"
        }

        For Each dir As String In dirsTipicos
            If Directory.Exists(dir) Then
                Dim archivos As String() = Directory.GetFiles(dir, nombreArchivo, SearchOption.AllDirectories)
                If archivos.Length > 0 Then
                    modelo.CdrFilePath = archivos(0)
                    modelo.CdrContent = File.ReadAllText(archivos(0))
                    modelo.CdrHash = DocumentoCompraModel.CalcularHash(modelo.CdrContent)
                    ' Parsear estado SUNAT del CDR
                    Try
                        ' A CDR that fails to parse is only reported. CdrContent stays set, so the
                        ' document still counts as found.
                        ComprobanteXmlParser.ParsearCdr(modelo.CdrFilePath, modelo)
                        progreso?.Invoke($"OK CDR encontrado: {modelo.EstadoSunat}")
                    Catch ex As Exception
                        progreso?.Invoke($"WARN Error al parsear CDR: {ex.Message}")
                    End Try
                    Return
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Descarga el XML+CDR de un comprobante de compra.
    '''
    ''' Flujo:
    ''' 1. Consulta la API SUNAT y, si se indica, guarda el XML en disco para uso futuro
    ''' 2. Si la API falla, busca el archivo local en disco
    ''' 3. Parsea el XML y busca el CDR local
    ''' </summary>
    Public Shared Async Function DescargarComprobanteAsync(rucEmisor As String, tipoDoc As String,
                                                           serie As String, numero As String,
                                                           Optional guardarEnDisco As Boolean = True,
                                                           Optional progreso As Action(Of String) = Nothing) As Task(Of ResultadoDescargaDocumento)
        Try
            progreso?.Invoke($"Procesando {rucEmisor} | {tipoDoc}-{serie}-{numero}...")

            Dim modelo = New DocumentoCompraModel() With {
                .RucEmisor = rucEmisor,
                .TipoDocumento = tipoDoc,
                .Serie = serie,
                .Numero = numero,
                .Origen = "API_SUNAT"
            }

            ' ========================================
            ' ESTRATEGIA 1: Consultar la API oficial (prioridad 1)
            ' ========================================
            Dim api As JalraLiaApiClient = JalraLiaApiClient.ObtenerInstancia()
            ' An exception here skips the local disk search entirely and ends in the outer Catch.
            ' Only an unsuccessful result falls back to BuscarXmlLocal.
            Dim resultadoApi As DescargaXmlResult = Await api.DescargarXmlAsync(rucEmisor, tipoDoc, serie, numero)

            ' Both the success flag and non-empty content are required. A successful but empty
            ' response is treated like a failure and searched on disk.
            If resultadoApi.Exitoso AndAlso Not String.IsNullOrEmpty(resultadoApi.XmlContenido) Then
                progreso?.Invoke($"OK XML descargado desde API SUNAT [{resultadoApi.NombreArchivo}]")
                modelo.XmlContent = resultadoApi.XmlContenido
                modelo.XmlHash = DocumentoCompraModel.CalcularHash(modelo.XmlContent)

                ' When guardarEnDisco is False, XmlFilePath stays unset for API downloads.
                If guardarEnDisco Then
                    Dim dirDest As String = Path.Combine(Application.StartupPath, "XML_Sunat", rucEmisor)
                    Directory.CreateDirectory(dirDest)
                    Dim rutaDest As String = Path.Combine(dirDest, resultadoApi.NombreArchivo)
                    ' This overwrites any existing file of the same name. The content is written
                    ' as UTF-8 with a byte-order mark.
                    File.WriteAllText(rutaDest, modelo.XmlContent, Encoding.UTF8)
                    modelo.XmlFilePath = rutaDest
                    progreso?.Invoke($"XML guardado: {rutaDest}")
                End If
            Else
                ' La API falló: buscar XML localmente (ESTRATEGIA 2: disco local)
                progreso?.Invoke($"API ({tipoDoc}-{serie}-{numero}): {resultadoApi.MensajeError}. Buscando localmente...")
                modelo.Origen = "LOCAL"
                BuscarXmlLocal(rucEmisor, tipoDoc, serie, numero, modelo, progreso)
            End If

            ' Parsear XML para obtener datos tributarios si está disponible
            If Not String.IsNullOrEmpty(modelo.XmlContent) Then
                ' If parsing throws, none of the tax fields below are copied and the download
                ' still continues to the CDR search.
                Try
                    Dim valoresXml = ComprobanteXmlParser.ParsearXmlDesdeTexto(modelo.XmlContent)
                    modelo.RazonSocialEmisor = valoresXml.RazonSocialEmisor
                    modelo.RucReceptor = valoresXml.RucReceptor
                    modelo.RazonSocialReceptor = valoresXml.RazonSocialReceptor
                    modelo.FechaEmision = valoresXml.FechaEmision
                    modelo.FechaVctoPago = valoresXml.FechaVctoPago
                    modelo.Moneda = valoresXml.Moneda
                    modelo.TipoCambio = valoresXml.TipoCambio
                    modelo.BaseImponibleGravada = valoresXml.BaseImponibleGravada
                    modelo.Igv = valoresXml.Igv
                    modelo.Total = valoresXml.Total
                    modelo.Detalles = valoresXml.Detalles
                    progreso?.Invoke("OK XML parseado correctamente")
                Catch ex As Exception
                    progreso?.Invoke($"WARN Error al parsear XML: {ex.Message}")
                End Try
            End If

            ' Buscar CDR en local (complemento, puede que no esté disponible via API)
            BuscarCdrLocal(rucEmisor, tipoDoc, serie, numero, modelo, progreso)

            ' A CDR alone is enough for Exito, even when no XML was found and no tax fields were
            ' filled.
            If Not String.IsNullOrEmpty(modelo.XmlContent) OrElse Not String.IsNullOrEmpty(modelo.CdrContent) Then
                Return ResultadoDescargaDocumento.Exito(modelo, "Documento procesado correctamente")
            Else
                Return ResultadoDescargaDocumento.Fallo(
                    $"No se encontro XML para {tipoDoc}-{serie}-{numero}. Verifique configuracion API en tbl_monitor_sunat_api_gre.", Nothing)
            End If

        Catch ex As Exception
            Return ResultadoDescargaDocumento.Fallo($"Error al descargar: {ex.Message}", ex)
        End Try
    End Function

    ''' <summary>
    ''' Descarga múltiples comprobantes desde una lista de búsquedas.
    ''' </summary>
    Public Shared Async Function DescargarMultiplesAsync(comprobantes As List(Of (RucEmisor As String, TipoDoc As String, Serie As String, Numero As String)),
                                                         progreso As IProgress(Of String),
                                                         Optional maxParalelo As Integer = 3) As Task(Of List(Of ResultadoDescargaDocumento))
        Dim resultados As New List(Of ResultadoDescargaDocumento)()
        ' maxParalelo must be at least 1, since it is the initial count of the semaphore.
        Dim semaforo As New SemaphoreSlim(maxParalelo)

        ' Select is lazy, so the downloads start when Task.WhenAll enumerates this sequence.
        Dim tareas As IEnumerable(Of Task(Of ResultadoDescargaDocumento)) = comprobantes.Select(
            Async Function(comp As (RucEmisor As String, TipoDoc As String, Serie As String, Numero As String)) As Task(Of ResultadoDescargaDocumento)
                Await semaforo.WaitAsync()
                Try
                    ' The progreso callback may be called from several downloads at once.
                    Return Await DescargarComprobanteAsync(comp.RucEmisor, comp.TipoDoc, comp.Serie, comp.Numero, True,
                                                           Sub(msg) progreso?.Report(msg))
                Finally
                    ' Release is in Finally so that a failed download frees its slot for the next
                    ' one.
                    semaforo.Release()
                End Try
            End Function)

        ' WhenAll returns the results in the same order as comprobantes. Failures arrive as Fallo
        ' results, not as exceptions.
        resultados.AddRange(Await Task.WhenAll(tareas))
        Return resultados
    End Function

End Class
End Namespace
