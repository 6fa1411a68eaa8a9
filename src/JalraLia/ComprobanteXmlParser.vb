Imports System.IO

Namespace JalraLia
''' <summary>
''' Turns a SUNAT UBL 2.1 invoice, receipt, credit note or debit note into a DocumentoCompraModel,
''' and reads the SUNAT CDR response into the same model. Lookups go by element name at any depth
''' and take the first match in document order.
''' </summary>
Public Class ComprobanteXmlParser

    ' ==============================================================================
    ' PARSER UNIVERSAL PARA DOCUMENTOS XML UBL 2.1 DE SUNAT PERÚ
    ' Soporta: Facturas (01), Boletas (03), Notas de Crédito (07), Notas de Débito (08)
    ' ==============================================================================

    Private Shared ReadOnly ns As XNamespace = "urn:oasis:names:specification:ubl:schema:xsd:Invoice-2"
    Private Shared ReadOnly cac As XNamespace = "urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2"
    Private Shared ReadOnly cbc As XNamespace = "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2"
    Private Shared ReadOnly ext As XNamespace = "urn:oasis:names:specification:ubl:schema:xsd:CommonExtensionComponents-2"

    ''' <summary>
    ''' Parsea un archivo XML UBL 2.1 y retorna un modelo completo con todos los datos del comprobante
    ''' </summary>
    ''' <param name="rutaXml">Ruta al archivo XML</param>
    ''' <returns>Modelo DocumentoCompraModel con todos los datos parseados</returns>
    Public Shared Function ParsearXml(rutaXml As String) As DocumentoCompraModel
        ' A missing file is reported by its path before any reading is attempted.
        If Not File.Exists(rutaXml) Then
            Throw New FileNotFoundException($"Archivo XML no encontrado: {rutaXml}")
        End If

        Dim xmlContent = LeerXml(rutaXml)
        Return ParsearXmlDesdeTexto(xmlContent)
    End Function

    ''' <summary>
    ''' El texto de un archivo XML, leído con la codificación que declara (UTF-8 si no declara ninguna).
    ''' </summary>
    Public Shared Function LeerXml(rutaXml As String) As String
        Dim codificacion As System.Text.Encoding = Nothing
        Try
            Using lector As New System.Xml.XmlTextReader(rutaXml)
                lector.DtdProcessing = System.Xml.DtdProcessing.Prohibit
                lector.Read()
                codificacion = lector.Encoding
            End Using
        Catch ex As System.Xml.XmlException
            ' Un archivo que no empieza como XML se lee como UTF-8, igual que antes.
        End Try
        Return File.ReadAllText(rutaXml, If(codificacion, System.Text.Encoding.UTF8))
    End Function

    ''' <summary>
    ''' Parsea contenido XML UBL 2.1 desde un string
    ''' </summary>
    Public Shared Function ParsearXmlDesdeTexto(xmlContent As String) As DocumentoCompraModel
        ' Malformed XML throws here, before any model is built.
        Dim doc = XDocument.Parse(xmlContent)
        Dim root = doc.Root

        ' Detectar tipo de documento
        Dim tipoDoc = DetectarTipoDocumento(root)

        ' Crear modelo
        Dim modelo As New DocumentoCompraModel With {
            .XmlContent = xmlContent,
            .XmlHash = DocumentoCompraModel.CalcularHash(xmlContent)
        }

        Select Case tipoDoc
            Case "01", "03" ' Factura o Boleta
                ParsearFacturaBoleta(root, modelo)
            Case "07" ' Nota de Crédito
                ParsearNotaCredito(root, modelo)
            Case "08" ' Nota de Débito
                ParsearNotaDebito(root, modelo)
            Case Else
                Throw New NotSupportedException($"Tipo de documento no soportado: {tipoDoc}")
        End Select

        Return modelo
    End Function

    ''' <summary>
    ''' Detecta el tipo de documento basado en el elemento raíz
    ''' </summary>
    Private Shared Function DetectarTipoDocumento(root As XElement) As String
        ' Only the local name is compared, so the root namespace is not checked.
        Select Case root.Name.LocalName
            Case "Invoice"
                ' Factura (01) o Boleta (03)
                Return ObtenerValor(root, cbc + "InvoiceTypeCode")
            Case "CreditNote"
                Return "07"
            Case "DebitNote"
                Return "08"
            Case Else
                ' "00" matches no case in ParsearXmlDesdeTexto, so the document is rejected with
                ' NotSupportedException.
                Return "00"
        End Select
    End Function

    ''' <summary>
    ''' Parsea Factura o Boleta (Invoice)
    ''' </summary>
    Private Shared Sub ParsearFacturaBoleta(root As XElement, modelo As DocumentoCompraModel)
        ' Datos básicos del documento
        Dim tipoDocumento = ObtenerValor(root, cbc + "InvoiceTypeCode")
        ' Credit and debit notes reach this routine too. A missing InvoiceTypeCode must not
        ' overwrite the "07" or "08" already set.
        If tipoDocumento IsNot Nothing Then
            modelo.TipoDocumento = tipoDocumento
        End If

        ' Serie y número
        Dim idDoc = ObtenerValor(root, cbc + "ID")
        Dim partes = idDoc.Split("-"c)
        ' Serie and Numero are filled only when the ID has exactly one hyphen, as in "F001-123".
        ' Any other form leaves both unchanged.
        If partes.Length = 2 Then
            modelo.Serie = partes(0)
            modelo.Numero = partes(1)
        End If

        ' Fechas
        modelo.FechaEmision = ObtenerFecha(root, cbc + "IssueDate")
        modelo.FechaVctoPago = ObtenerFechaNulable(root, cbc + "DueDate")

        ' Moneda
        Dim currencyNode = root.Descendants(cbc + "DocumentCurrencyCode").FirstOrDefault()
        ' When DocumentCurrencyCode is absent, the currency defaults to "PEN".
        modelo.Moneda = If(currencyNode IsNot Nothing, currencyNode.Value, "PEN")

        ' Emisor (Proveedor)
        Dim emisor = root.Descendants(cac + "AccountingSupplierParty").FirstOrDefault()
        If emisor IsNot Nothing Then
            Dim rucEmisor = emisor.Descendants(cac + "Party").FirstOrDefault()?.Descendants(cac + "PartyIdentification").FirstOrDefault()?.Descendants(cbc + "ID").FirstOrDefault()
            If rucEmisor IsNot Nothing Then modelo.RucEmisor = rucEmisor.Value
            Dim razonSocialEmisor = emisor.Descendants(cac + "Party").FirstOrDefault()?.Descendants(cac + "PartyLegalEntity").FirstOrDefault()?.Descendants(cbc + "RegistrationName").FirstOrDefault()
            If razonSocialEmisor IsNot Nothing Then modelo.RazonSocialEmisor = razonSocialEmisor.Value
        End If

        ' Receptor (Cliente)
        Dim receptor = root.Descendants(cac + "AccountingCustomerParty").FirstOrDefault()
        If receptor IsNot Nothing Then
            Dim rucReceptor = receptor.Descendants(cac + "Party").FirstOrDefault()?.Descendants(cac + "PartyIdentification").FirstOrDefault()?.Descendants(cbc + "ID").FirstOrDefault()
            If rucReceptor IsNot Nothing Then modelo.RucReceptor = rucReceptor.Value
            Dim razonSocialReceptor = receptor.Descendants(cac + "Party").FirstOrDefault()?.Descendants(cac + "PartyLegalEntity").FirstOrDefault()?.Descendants(cbc + "RegistrationName").FirstOrDefault()
            If razonSocialReceptor IsNot Nothing Then modelo.RazonSocialReceptor = razonSocialReceptor.Value
        End If

        ' Totales
        Dim totales = If(root.Descendants(cac + "LegalMonetaryTotal").FirstOrDefault(), root.Descendants(cac + "RequestedMonetaryTotal").FirstOrDefault())
        If totales IsNot Nothing Then
            ' Only PayableAmount is stored. A missing or unparseable value becomes 0.
            modelo.Total = ObtenerDecimal(totales, cbc + "PayableAmount")
        End If

        ' Impuestos (IGV, ISC, ICBPER)
        ParsearImpuestos(root, modelo)

        ' Detalle de items
        ParsearDetalleItems(root, modelo)
    End Sub

    ''' <summary>
    ''' Parsea Nota de Crédito
    ''' </summary>
    Private Shared Sub ParsearNotaCredito(root As XElement, modelo As DocumentoCompraModel)
        Dim ns_cdn As XNamespace = "urn:oasis:names:specification:ubl:schema:xsd:CreditNote-2"

        ' ParsearNotaDebito sets "08" before calling here, and this guard keeps it. Credit notes
        ' carry no InvoiceTypeCode, so the later ParsearFacturaBoleta call leaves this value in
        ' place.
        If modelo.TipoDocumento <> "08" Then
            modelo.TipoDocumento = "07"
        End If

        ' Serie y número
        Dim idDoc = ObtenerValor(root, cbc + "ID")
        Dim partes = idDoc.Split("-"c)
        If partes.Length = 2 Then
            modelo.Serie = partes(0)
            modelo.Numero = partes(1)
        End If

        ' Fecha de emisión
        modelo.FechaEmision = ObtenerFecha(root, cbc + "IssueDate")

        ' Documento de referencia (lo que se está acreditando)
        Dim billingRef = root.Descendants(cac + "BillingReference").FirstOrDefault()
        If billingRef IsNot Nothing Then
            Dim invoiceRef = billingRef.Descendants(cac + "InvoiceDocumentReference").FirstOrDefault()
            If invoiceRef IsNot Nothing Then
                Dim refId = invoiceRef.Descendants(cbc + "ID").FirstOrDefault()
                If refId IsNot Nothing Then
                    Dim partesRef = refId.Value.Split("-"c)
                    ' The referenced document's serie and number follow the same one-hyphen rule
                    ' as the note's own ID.
                    If partesRef.Length = 2 Then
                        modelo.SerieDocModificado = partesRef(0)
                        modelo.NumeroDocModificado = partesRef(1)
                    End If
                End If

                Dim refTipo = invoiceRef.Descendants(cbc + "DocumentTypeCode").FirstOrDefault()
                If refTipo IsNot Nothing Then
                    modelo.TipoDocModificado = refTipo.Value
                End If
            End If
        End If

        ' Parsear el resto como una factura (emisor, receptor, totales)
        ParsearFacturaBoleta(root, modelo)
    End Sub

    ''' <summary>
    ''' Parsea Nota de Débito
    ''' </summary>
    Private Shared Sub ParsearNotaDebito(root As XElement, modelo As DocumentoCompraModel)
        ' This must be set before the shared credit note parsing, or that routine would stamp the
        ' model as "07".
        modelo.TipoDocumento = "08"
        ParsearNotaCredito(root, modelo) ' Misma estructura
    End Sub

    ''' <summary>
    ''' Parsea impuestos (IGV, ISC, ICBPER)
    ''' </summary>
    Private Shared Sub ParsearImpuestos(root As XElement, modelo As DocumentoCompraModel)
        ' Only the document-level TaxTotal is read, with every TaxSubtotal it holds. For every
        ' scheme, the value that remains is the last one found in document order.
        Dim taxSubtotals = root.Elements(cac + "TaxTotal").Elements(cac + "TaxSubtotal")

        For Each taxSubtotal In taxSubtotals

            Dim taxCategory = taxSubtotal.Descendants(cac + "TaxCategory").FirstOrDefault()
            Dim taxScheme = taxCategory?.Descendants(cac + "TaxScheme").FirstOrDefault()
            Dim taxId = taxScheme?.Descendants(cbc + "ID").FirstOrDefault()?.Value

            Dim montoImpuesto = ObtenerDecimal(taxSubtotal, cbc + "TaxAmount")
            Dim baseImponible = ObtenerDecimal(taxSubtotal, cbc + "TaxableAmount")

            ' IGV = 1000, ISC = 2000, ICBPER = 7152
            Select Case taxId
                Case "1000" ' IGV
                    modelo.Igv = montoImpuesto
                    modelo.BaseImponibleGravada = baseImponible
                Case "2000" ' ISC
                    modelo.Isc = montoImpuesto
                Case "7152" ' ICBPER
                    modelo.Icbper = montoImpuesto
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Parsea el detalle de items (líneas de factura)
    ''' </summary>
    Private Shared Sub ParsearDetalleItems(root As XElement, modelo As DocumentoCompraModel)
        ' InvoiceLine, CreditNoteLine and DebitNoteLine elements are read.
        Dim lineas = root.Descendants().Where(Function(e) e.Name = cac + "InvoiceLine" OrElse e.Name = cac + "CreditNoteLine" OrElse e.Name = cac + "DebitNoteLine")
        Dim numLinea As Integer = 0

        For Each linea In lineas
            numLinea += 1

            Dim item As New DocumentoCompraDetalleModel With {
                .Item = numLinea
            }

            ' Cantidad
            Dim cantidad = If(linea.Descendants(cbc + "InvoicedQuantity").FirstOrDefault(), If(linea.Descendants(cbc + "CreditedQuantity").FirstOrDefault(), linea.Descendants(cbc + "DebitedQuantity").FirstOrDefault()))
            ' Decimal.Parse throws on malformed text, where ObtenerDecimal would return 0. Both
            ' use the invariant culture's decimal separator.
            item.Cantidad = If(cantidad IsNot Nothing, Decimal.Parse(cantidad.Value, System.Globalization.CultureInfo.InvariantCulture), 0D)
            ' When no quantity element is present, cantidad is Nothing and UnidadMedida stays Nothing.
            item.UnidadMedida = ObtenerAtributo(cantidad, "unitCode")

            ' Precio unitario (sin impuestos)
            Dim precio = linea.Descendants(cac + "Price").FirstOrDefault()?.Descendants(cbc + "PriceAmount").FirstOrDefault()
            item.PrecioUnitario = If(precio IsNot Nothing, Decimal.Parse(precio.Value, System.Globalization.CultureInfo.InvariantCulture), 0D)

            ' Subtotal (sin impuestos)
            item.Subtotal = ObtenerDecimal(linea, cbc + "LineExtensionAmount")

            ' Descripción del ítem
            Dim itemNode = linea.Descendants(cac + "Item").FirstOrDefault()
            If itemNode IsNot Nothing Then
                Dim descripcion = itemNode.Descendants(cbc + "Description").FirstOrDefault()
                If descripcion IsNot Nothing Then
                    item.Descripcion = descripcion.Value
                End If

                ' Código del producto (si existe)
                Dim codigo = itemNode.Descendants(cac + "SellersItemIdentification").FirstOrDefault()?.Descendants(cbc + "ID").FirstOrDefault()
                If codigo IsNot Nothing Then
                    item.CodigoProducto = codigo.Value
                End If
            End If

            ' IGV del item (si está desglosado)
            Dim taxTotal = linea.Descendants(cac + "TaxTotal").FirstOrDefault()
            If taxTotal IsNot Nothing Then
                item.IgvItem = ObtenerDecimal(taxTotal, cbc + "TaxAmount")
            End If

            ' With a subtotal of 100.00 and line IGV of 18.00, the total is 118.00. When the line
            ' has no TaxTotal, IgvItem keeps its default value.
            item.TotalItem = item.Subtotal + item.IgvItem

            modelo.Detalles.Add(item)
        Next
    End Sub

    ''' <summary>
    ''' Parsea el CDR de SUNAT
    ''' </summary>
    Public Shared Sub ParsearCdr(rutaCdr As String, modelo As DocumentoCompraModel)
        ' A missing CDR file leaves the model untouched, with no error.
        If Not File.Exists(rutaCdr) Then Return

        ' The content and hash are stored before parsing, so they are kept even when the CDR is
        ' not valid XML.
        Dim cdrContent = File.ReadAllText(rutaCdr)
        modelo.CdrContent = cdrContent
        modelo.CdrHash = DocumentoCompraModel.CalcularHash(cdrContent)

        Try
            Dim doc = XDocument.Parse(cdrContent)
            Dim ns_ar As XNamespace = "urn:oasis:names:specification:ubl:schema:xsd:ApplicationResponse-2"

            Dim documentResponse = doc.Root?.Descendants(cac + "DocumentResponse").FirstOrDefault()
            If documentResponse IsNot Nothing Then
                Dim response = documentResponse.Descendants(cac + "Response").FirstOrDefault()
                If response IsNot Nothing Then
                    ' Código de respuesta SUNAT
                    Dim responseCode = response.Descendants(cbc + "ResponseCode").FirstOrDefault()
                    If responseCode IsNot Nothing Then modelo.CodigoRespuestaSunat = responseCode.Value

                    ' Descripción SUNAT
                    Dim description = response.Descendants(cbc + "Description").FirstOrDefault()
                    If description IsNot Nothing Then modelo.MensajeSunat = description.Value
                End If
            End If

            ' Fecha de recepción
            Dim issueDate = doc.Root?.Descendants(cbc + "IssueDate").FirstOrDefault()
            If issueDate IsNot Nothing Then
                Dim fechaRecepcion As DateTime
                If DateTime.TryParse(issueDate.Value, fechaRecepcion) Then
                    modelo.FechaRecepcionSunat = fechaRecepcion
                End If
            End If

            ' Estado general
            Select Case modelo.CodigoRespuestaSunat
                Case "0" ' Aceptado
                    modelo.EstadoSunat = "ACEPTADO"
                Case "0001", "0002", "0003", "2000" To "3999" ' Rechazado (2000-3999: rechazo del CDR)
                    modelo.EstadoSunat = "RECHAZADO"
                Case "0004" ' Observado
                    modelo.EstadoSunat = "OBSERVADO"
                Case Else
                    modelo.EstadoSunat = "DESCONOCIDO"
            End Select

        Catch ex As Exception
            ' Si hay error parseando CDR, mantener el estado actual
            System.Diagnostics.Debug.WriteLine($"Error al parsear CDR: {ex.Message}")
        End Try
    End Sub

    ' ==============================================================================
    ' FUNCIONES AUXILIARES
    ' ==============================================================================

    Private Shared Function ObtenerValor(parent As XElement, path As XName) As String
        Return parent?.Descendants(path).FirstOrDefault()?.Value
    End Function

    Private Shared Function ObtenerDecimal(parent As XElement, path As XName) As Decimal
        Dim valor = ObtenerValor(parent, path)
        Dim resultado As Decimal
        ' TryParse fails on Nothing as well, so a missing element and bad text both yield 0. It
        ' uses the invariant culture.
        If Decimal.TryParse(valor, System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, resultado) Then
            Return resultado
        End If
        Return 0D
    End Function

    Private Shared Function ObtenerFecha(parent As XElement, path As XName) As DateTime
        Dim valor = ObtenerValor(parent, path)
        Dim resultado As DateTime
        If DateTime.TryParse(valor, resultado) Then
            Return resultado
        End If
        ' A missing or unparseable date becomes today's date, not an error.
        Return DateTime.Today
    End Function

    Private Shared Function ObtenerFechaNulable(parent As XElement, path As XName) As DateTime?
        Dim valor = ObtenerValor(parent, path)
        ' A missing or empty element gives Nothing, not today's date as ObtenerFecha would return.
        If String.IsNullOrEmpty(valor) Then Return Nothing
        Dim resultado As DateTime
        If DateTime.TryParse(valor, resultado) Then
            Return resultado
        End If
        Return Nothing
    End Function

    Private Shared Function ObtenerAtributo(element As XElement, atributo As String) As String
        Return element?.Attribute(atributo)?.Value
    End Function

End Class
End Namespace
