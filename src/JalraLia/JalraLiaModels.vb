Namespace JalraLia

    ''' <summary>
    ''' Resultado de validación de RUC del padrón REFES de SUNAT.
    ''' </summary>
    Public Class ContribuyenteResult
        Public Property Exitoso As Boolean
        Public Property MensajeError As String

        Public Property Ruc As String
        Public Property RazonSocial As String
        Public Property Estado As String       ' "ACTIVO" / "NO ACTIVO"
        Public Property Condicion As String    ' "HABIDO" / "NO HABIDO"
        Public Property Ubigeo As String       ' 6 dígitos
        Public Property Departamento As String
        Public Property Provincia As String
        Public Property Distrito As String
        Public Property DireccionFiscal As String

        ''' <summary>
        ''' Nothing in this class derives this from Estado, so whoever fills the result must keep
        ''' the two consistent.
        ''' </summary>
        Public Property EsActivo As Boolean
        Public Property HabidoInhabido As String

        ''' <summary>JSON crudo de la respuesta de SUNAT (para debugging / persistencia)</summary>
        Public Property JsonRaw As String

        ''' <summary>
        ''' Builds a failure result with only Exitoso and MensajeError set. Every other property
        ''' keeps its default: Nothing for strings, False for EsActivo, and empty for
        ''' DireccionCompleta.
        ''' </summary>
        Public Shared Function Fallido(mensaje As String) As ContribuyenteResult
            Return New ContribuyenteResult With {.Exitoso = False, .MensajeError = mensaje}
        End Function

        ''' <summary>Builds a successful result from the padrón answer; EsActivo follows Estado.</summary>
        Friend Shared Function Exito(r As JalraLiaApiClient.ContribuyenteApiResponse) As ContribuyenteResult
            Return New ContribuyenteResult With {
                .Exitoso = True, .RazonSocial = r.ddp_nombre, .Estado = r.desc_estado, .Condicion = r.desc_condicion,
                .Ubigeo = r.ddp_ubigeo, .Departamento = r.desc_dep, .Provincia = r.desc_prov, .Distrito = r.desc_dist,
                .DireccionFiscal = r.ddp_dir_legal, .HabidoInhabido = r.desc_condicion,
                .EsActivo = String.Equals(r.desc_estado, "ACTIVO", StringComparison.OrdinalIgnoreCase)}
        End Function

        ''' <summary>
        ''' This is recomputed on every read and is never stored, so changes to the four address
        ''' parts show up immediately.
        ''' </summary>
        Public ReadOnly Property DireccionCompleta As String
            Get
                ' Non-empty parts are trimmed and joined in this order: fiscal address, district,
                ' province, department. For example, "AV. LIMA 123 ", "MIRAFLORES", Nothing and
                ' "LIMA" give "AV. LIMA 123, MIRAFLORES, LIMA". If all four are empty, the result
                ' is "".
                Dim partes As New List(Of String)
                If Not String.IsNullOrEmpty(DireccionFiscal) Then partes.Add(DireccionFiscal.Trim())
                If Not String.IsNullOrEmpty(Distrito) Then partes.Add(Distrito.Trim())
                If Not String.IsNullOrEmpty(Provincia) Then partes.Add(Provincia.Trim())
                If Not String.IsNullOrEmpty(Departamento) Then partes.Add(Departamento.Trim())
                Return String.Join(", ", partes)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Resultado de consulta de CPE electrónico inscrito en SEE.
    ''' </summary>
    Public Class ComprobanteResult
        Public Property Exitoso As Boolean
        Public Property MensajeError As String

        ''' <summary>RUC del emisor (conocido en el momento de la consulta)</summary>
        Public Property RucEmisor As String

        ''' <summary>Tipo de documento: "01" Factura / "03" Boleta</summary>
        Public Property TipoDocumento As String   ' "01" / "03"

        Public Property Serie As String           ' F001, B001…
        Public Property Numero As String          ' correlativo sin ceros

        ''' <summary>Código de estado del CPE: "ACEPTADO", etc.</summary>
        Public Property EstadoCpe As String

        ''' <summary>Descripción legible del estado</summary>
        Public Property DescripcionEstado As String

        Public Property FechaEmision As String
        Public Property MontoTotal As Decimal
        Public Property RucAdquiriente As String

        ''' <summary>indicador de si el comprobante tiene XML disponible para descarga</summary>
        Public Property TieneXml As Boolean

        ''' <summary>JSON crudo de la respuesta de SUNAT</summary>
        Public Property JsonRaw As String

        ''' <summary>
        ''' Only Exitoso and MensajeError are set. MontoTotal stays 0 and TieneXml stays False, so
        ''' callers should check Exitoso before reading them.
        ''' </summary>
        Public Shared Function Fallido(mensaje As String) As ComprobanteResult
            Return New ComprobanteResult With {.Exitoso = False, .MensajeError = mensaje}
        End Function

        ''' <summary>A failed check of one document; it keeps the document's type, series and number.</summary>
        Public Shared Function ComprobanteFallido(tipoDocumento As String, serie As String, numero As String, mensaje As String) As ComprobanteResult
            Return New ComprobanteResult With {.Exitoso = False, .MensajeError = mensaje, .TipoDocumento = tipoDocumento, .Serie = serie, .Numero = numero}
        End Function

        Private _estado As ComprobanteEstado
        ''' <summary>Valido when SUNAT answered the query; setting it also sets Exitoso.</summary>
        Public Property Estado As ComprobanteEstado
            Get
                Return _estado
            End Get
            Set(value As ComprobanteEstado)
                _estado = value
                Exitoso = (value = ComprobanteEstado.Valido)
            End Set
        End Property

        ''' <summary>The same value as EstadoCpe.</summary>
        Public Property EstadoSUNAT As String
            Get
                Return EstadoCpe
            End Get
            Set(value As String)
                EstadoCpe = value
            End Set
        End Property

        ''' <summary>The same value as DescripcionEstado.</summary>
        Public Property Mensaje As String
            Get
                Return DescripcionEstado
            End Get
            Set(value As String)
                DescripcionEstado = value
            End Set
        End Property

        ''' <summary>The same value as MontoTotal.</summary>
        Public Property Monto As Decimal
            Get
                Return MontoTotal
            End Get
            Set(value As Decimal)
                MontoTotal = value
            End Set
        End Property

        ''' <summary>The same value as RucEmisor.</summary>
        Public Property EmisorRUC As String
            Get
                Return RucEmisor
            End Get
            Set(value As String)
                RucEmisor = value
            End Set
        End Property

        ''' <summary>The same value as RucAdquiriente.</summary>
        Public Property ReceptorRUC As String
            Get
                Return RucAdquiriente
            End Get
            Set(value As String)
                RucAdquiriente = value
            End Set
        End Property

        ''' <summary>The same value as TipoDocumento.</summary>
        Public Property TipoComprobante As String
            Get
                Return TipoDocumento
            End Get
            Set(value As String)
                TipoDocumento = value
            End Set
        End Property

        Public Property EmisorRazonSocial As String
        Public Property ReceptorRazonSocial As String

        ''' <summary>The answer as a small XML document (estadoCp, numRuc, ...).</summary>
        Public Property XmlRespuesta As String
    End Class

    ''' <summary>
    ''' Resultado de solicitud de descarga de XML del CPE.
    ''' Contiene el contenido XML para persistir y mostrar.
    ''' </summary>
    Public Class DescargaXmlResult
        Public Property Exitoso As Boolean
        Public Property MensajeError As String

        Public Property RucEmisor As String
        Public Property Serie As String
        Public Property Numero As String

        ''' <summary>Nombre sugerido para el archivo XML</summary>
        Public Property NombreArchivo As String

        ''' <summary>Contenido XML del comprobante</summary>
        Public Property XmlContenido As String

        ''' <summary>XML en base64 (si fue descargado como binario)</summary>
        Public Property XmlBase64 As String

        ''' <summary>Ruta donde se guardó el archivo XML</summary>
        Public Property RutaArchivo As String

        ''' <summary>
        ''' Only Exitoso and MensajeError are set, so XmlContenido, XmlBase64 and RutaArchivo stay
        ''' Nothing on failure.
        ''' </summary>
        Public Shared Function Fallido(mensaje As String) As DescargaXmlResult
            Return New DescargaXmlResult With {.Exitoso = False, .MensajeError = mensaje}
        End Function

        ''' <summary>The SUNAT state and issue date of the downloaded document.</summary>
        Public Property EstadoCpe As String
        Public Property FechaEmision As String

        Public Shared Function Exito(xmlContenido As String, nombreArchivo As String, estadoCpe As String, fechaEmision As String) As DescargaXmlResult
            Return New DescargaXmlResult With {.Exitoso = True, .XmlContenido = xmlContenido, .NombreArchivo = nombreArchivo,
                                               .EstadoCpe = estadoCpe, .FechaEmision = fechaEmision}
        End Function
    End Class

    ''' <summary>
    ''' Resultado de consulta de CPE electrónico inscrito en SEE.
    ''' En esta tabla se consulta de un documento puntual.
    ''' </summary>
    Public Class ConsultaCpeResult
        Public Property Exitoso As Boolean
        Public Property MensajeError As String

        ''' <summary>RUC del emisor (conocido en el momento de la consulta)</summary>
        Public Property RucEmisor As String

        ''' <summary>Tipo de documento: "01" Factura / "03" Boleta</summary>
        Public Property TipoDocumento As String   ' "01" / "03"

        Public Property Serie As String           ' F001, B001…
        Public Property Numero As String          ' correlativo sin ceros

        ''' <summary>RUC del receptor/adquiriente del comprobante</summary>
        Public Property RucAdquiriente As String

        ''' <summary>Razón social del emisor</summary>
        Public Property RazonSocialEmisor As String

        Public Property FechaEmision As String

        ''' <summary>Fecha de vencimiento del comprobante</summary>
        Public Property FechaVencimiento As String

        ''' <summary>Código de la moneda</summary>
        Public Property Moneda As String

        ''' <summary>Tipo de cambio</summary>
        Public Property TipoCambio As Decimal

        ''' <summary>Monto total de operaciones gravadas</summary>
        Public Property MtoOperGravadas As Decimal
        ''' <summary>Monto del IGV</summary>
        Public Property MtoIGV As Decimal

        ''' <summary>Monto total final del CPE</summary>
        Public Property MtoImpVenta As Decimal

        ''' <summary>Indicador de estado del CPE (para el adquiriente)</summary>
        Public Property IndEstadoCpe As String

        ''' <summary>Items del comprobante</summary>
        Public Property Items As List(Of ConsultaCpeItem)

        ''' <summary>JSON crudo de la respuesta de SUNAT</summary>
        Public Property JsonRaw As String

        ''' <summary>
        ''' Items is set to an empty list so a failed result can be iterated without a null check. A
        ''' result created any other way starts with Items as Nothing until it is assigned. Amounts
        ''' and TipoCambio stay 0.
        ''' </summary>
        Public Shared Function Fallido(mensaje As String) As ConsultaCpeResult
            Return New ConsultaCpeResult With {.Exitoso = False, .MensajeError = mensaje, .Items = New List(Of ConsultaCpeItem)}
        End Function

        ''' <summary>Builds a successful result from the consultacpe answer; Items is never Nothing.</summary>
        Friend Shared Function Exito(r As JalraLiaApiClient.ConsultaCpeApiResponse) As ConsultaCpeResult
            Return New ConsultaCpeResult With {
                .Exitoso = True, .RucAdquiriente = r.numRucAdquiriente, .RazonSocialEmisor = r.desRazonSocial,
                .FechaEmision = r.fecEmision, .FechaVencimiento = r.fecVencimiento, .Moneda = r.codMoneda,
                .TipoCambio = r.valTipCamb, .MtoOperGravadas = r.mtoOperGravadas, .MtoIGV = r.mtoIGV,
                .MtoImpVenta = r.mtoImpVenta, .IndEstadoCpe = r.indEstadoCpe,
                .Items = If(r.informacionItems, New List(Of ConsultaCpeItem))}
        End Function
    End Class

    ''' <summary>
    ''' One line item of a ConsultaCpeResult. Quantities and amounts are Decimal to keep currency
    ''' values exact.
    ''' </summary>
    Public Class ConsultaCpeItem
        Public Property cntItems As Decimal
        Public Property desItem As String
        Public Property mtoValorUnitario As Decimal
        Public Property sumTotValorVenta As Decimal
        Public Property mtoIgvItem As Decimal
        Public Property mtoPrecioVentaUnitario As Decimal
        Public Property sumImpItem As Decimal

    End Class

    ''' <summary>Whether SUNAT answered a document query.</summary>
    Public Enum ComprobanteEstado
        NoValido = 0
        Valido = 1
    End Enum

End Namespace
