Imports System.Security.Cryptography
Imports System.Text

Namespace JalraLia
''' <summary>
''' Modelo de datos para un Comprobante de Compra.
''' </summary>
Public Class DocumentoCompraModel

    ''' <summary>Identificador de base de datos (0 = no persistido aún)</summary>
    Public Property Id As Integer

    ''' <summary>RUC del emisor del comprobante (proveedor)</summary>
    Public Property RucEmisor As String

    ''' <summary>Razón Social del emisor</summary>
    Public Property RazonSocialEmisor As String

    ''' <summary>Código de tipo de documento: 01=Factura, 03=Boleta, 07=NotaCrédito, 08=NotaDébito, 20=Retención</summary>
    Public Property TipoDocumento As String

    ''' <summary>Serie del comprobante (ej. F001, B001)</summary>
    Public Property Serie As String

    ''' <summary>Número correlativo del comprobante</summary>
    Public Property Numero As String

    ''' <summary>Fecha de emisión del comprobante</summary>
    Public Property FechaEmision As Date

    ''' <summary>Fecha de vencimiento de pago (nullable — puede no existir)</summary>
    Public Property FechaVctoPago As Date?

    ''' <summary>RUC del receptor (empresa principal)</summary>
    Public Property RucReceptor As String

    ''' <summary>Razón Social del receptor</summary>
    Public Property RazonSocialReceptor As String

    ''' <summary>Código de moneda ISO: PEN, USD, EUR, etc.</summary>
    Public Property Moneda As String = "PEN"

    ''' <summary>Tipo de cambio aplicado (1.00 para soles)</summary>
    Public Property TipoCambio As Decimal = 1.0D

    ''' <summary>Base imponible sujeta a IGV</summary>
    Public Property BaseImponibleGravada As Decimal

    ''' <summary>Importe del IGV</summary>
    Public Property Igv As Decimal

    ''' <summary>Base imponible exonerada de IGV</summary>
    Public Property BaseImponibleExonerada As Decimal

    ''' <summary>Base imponible inafecta al IGV</summary>
    Public Property BaseImponibleInafecta As Decimal

    ''' <summary>Impuesto Selectivo al Consumo</summary>
    Public Property Isc As Decimal

    ''' <summary>Impuesto al consumo de bolsas plásticas (ICBPER)</summary>
    Public Property Icbper As Decimal

    ''' <summary>Otros cargos adicionales</summary>
    Public Property OtrosCargos As Decimal

    ''' <summary>Importe total del comprobante</summary>
    Public Property Total As Decimal

    ''' <summary>Código de tipo del comprobante original (para NC/ND)</summary>
    Public Property TipoDocModificado As String

    ''' <summary>Serie del comprobante original (para NC/ND)</summary>
    Public Property SerieDocModificado As String

    ''' <summary>Número del comprobante original (para NC/ND)</summary>
    Public Property NumeroDocModificado As String

    ''' <summary>Estado del comprobante ante SUNAT</summary>
    Public Property EstadoSunat As String

    ''' <summary>Código de respuesta SUNAT</summary>
    Public Property CodigoRespuestaSunat As String

    ''' <summary>Mensaje detallado de SUNAT</summary>
    Public Property MensajeSunat As String

    ''' <summary>Fecha/hora en que SUNAT recibió el documento</summary>
    Public Property FechaRecepcionSunat As Date?

    ''' <summary>Contenido XML firmado, almacenado como string</summary>
    Public Property XmlContent As String

    ''' <summary>Contenido del CDR (Constancia de Recepción)</summary>
    Public Property CdrContent As String

    ''' <summary>Hash SHA-256 del XML</summary>
    Public Property XmlHash As String

    ''' <summary>Hash SHA-256 del CDR</summary>
    Public Property CdrHash As String

    ''' <summary>Ruta relativa u absoluta del XML en disco</summary>
    Public Property XmlFilePath As String

    ''' <summary>Ruta del CDR en disco</summary>
    Public Property CdrFilePath As String

    ''' <summary>Ruta del PDF generado</summary>
    Public Property PdfFilePath As String

    ''' <summary>Origen de descarga (por defecto SIRE)</summary>
    Public Property Origen As String = "SIRE"

    ''' <summary>Periodo de registro en SIRE, formato AAAAMM (ej. 202601)</summary>
    Public Property PeriodoSire As String

    ''' <summary>Fecha/hora de descarga de estos datos</summary>
    Public Property FechaDescarga As Date = Date.Now

    ''' <summary>Fecha/hora cuando se procesó y registró en el sistema contable</summary>
    Public Property FechaProcesamiento As Date?

    ''' <summary>Usuario que realizó la descarga</summary>
    Public Property UsuarioDescarga As String

    ''' <summary>True si ya fue registrado como compra en el sistema contable</summary>
    Public Property Procesado As Boolean = False

    ''' <summary>Observaciones del sistema sobre el documento</summary>
    Public Property Observaciones As String

    ''' <summary>Detalle de ítems del comprobante</summary>
    Public Property Detalles As New List(Of DocumentoCompraDetalleModel)

    ''' <summary>Clave compuesta única del documento para búsquedas rápidas</summary>
    Public ReadOnly Property IdentificadorCompleto As String
        Get
            ' Parts are joined as they stand, with no trimming or padding. Numero "00123" and
            ' "123" give different keys, and a Nothing part leaves an empty segment between
            ' dashes.
            Return $"{RucEmisor}-{TipoDocumento}-{Serie}-{Numero}"
        End Get
    End Property

    ''' <summary>Nombre legible del tipo de comprobante</summary>
    Public ReadOnly Property TipoDocumentoDescripcion As String
        Get
            ' This is an exact string match, so "1" or " 01" falls through to "Desconocido". Code
            ' "40" is recognised here even though the TipoDocumento summary does not list it.
            Select Case TipoDocumento
                Case "01" : Return "Factura"
                Case "03" : Return "Boleta"
                Case "07" : Return "Nota de Crédito"
                Case "08" : Return "Nota de Débito"
                Case "20" : Return "Comprobante de Retención"
                Case "40" : Return "Comprobante de Percepción"
                Case Else : Return "Desconocido"
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Calcula el hash SHA-256 de una cadena de texto (XML o CDR).
    ''' Retorna hexadecimal en minúsculas.
    ''' </summary>
    Public Shared Function CalcularHash(contenido As String) As String
        ' Null or empty content returns Nothing rather than the hash of an empty string, so
        ' callers must handle a missing hash.
        If String.IsNullOrEmpty(contenido) Then Return Nothing
        Using sha As SHA256 = SHA256.Create()
            ' The hash covers the UTF-8 bytes of this string. A file saved in another encoding or
            ' with a byte order mark will hash differently from its raw bytes.
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(contenido)
            Dim hashBytes As Byte() = sha.ComputeHash(bytes)
            ' BitConverter yields uppercase pairs joined by dashes. Stripping the dashes and
            ' lowering the case gives 64 lowercase hex characters, the form stored in XmlHash and
            ' CdrHash.
            Return BitConverter.ToString(hashBytes).Replace("-", "").ToLower()
        End Using
    End Function

End Class

''' <summary>
''' Resultado de operaciones de descarga o validación de documentos de compra
''' </summary>
Public Class ResultadoDescargaDocumento


    ''' <summary>
    ''' Exitoso is the only success indicator, because Mensaje is filled on both success and
    ''' failure.
    ''' </summary>
    Public Property Exitoso As Boolean

    Public Property Mensaje As String

    Public Property Documento As DocumentoCompraModel

    Public Property TieneXml As Boolean

    Public Property TieneCdr As Boolean

    ''' <summary>
    ''' Only Fallo assigns this, and it can still be Nothing on a failure.
    ''' </summary>
    Public Property ErrorException As Exception

    Public Shared Function Exito(doc As DocumentoCompraModel, msg As String) As ResultadoDescargaDocumento
        Return New ResultadoDescargaDocumento With {
            .Exitoso = True,
            .Mensaje = msg,
            .Documento = doc,
            .TieneXml = Not String.IsNullOrEmpty(doc?.XmlContent),
            .TieneCdr = Not String.IsNullOrEmpty(doc?.CdrContent)
        }
    End Function

    ''' <summary>
    ''' A failure carries no document, so Documento stays Nothing and TieneXml and TieneCdr stay
    ''' False. The exception is optional and may also be Nothing.
    ''' </summary>
    Public Shared Function Fallo(mensaje As String, Optional ex As Exception = Nothing) As ResultadoDescargaDocumento
        Return New ResultadoDescargaDocumento With {
            .Exitoso = False,
            .Mensaje = mensaje,
            .ErrorException = ex
        }
    End Function

End Class

End Namespace
