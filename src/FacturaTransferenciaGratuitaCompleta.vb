' Builds a UBL 2.1 invoice object model for a free-transfer sale from database rows. The public
' entry point loads the issuer's company record into module-level fields and reads the sale's rows
' from a view. It then fills the invoice section by section: header, placeholder signature,
' issuer, customer, totals and lines. The module fields are shared state: company data must be
' loaded before the signature and issuer sections read it, and the header sets the currency code
' that the totals and lines stamp on every amount, so the call order in the entry point matters.
' Errors are logged to a text file and rethrown.
Imports UblLarsen.Ubl2
Imports UblLarsen.Ubl2.Cac
Imports UblLarsen.Ubl2.Udt
Imports UblLarsen.Ubl2.Ext

Public Module FacturaTransferenciaGratuitaCompleta

#Region "Variables Globales"
    ''' <summary>
    ''' Issuer data shared by the section builders. It is overwritten from the first TBL_EMPRESA row
    ''' on every call to the entry point, so it always reflects the latest load.
    ''' </summary>
    Friend NomEmpresa As String = ""
    Friend RucEmpresa As String = ""
    Friend DirEmpresa As String = ""
    Friend ComEmpresa As String = ""
    Friend TelEmpresa As String = ""
    Friend EmailEmpresa As String = ""
    Friend EmisionElectronica As String = ""
    Friend CPosEmpresa As String = ""
    Friend NumDirEmpresa As String = ""
    ''' <summary>
    ''' Currency code stamped on every amount. It starts as PEN, but the header builder overwrites
    ''' it from the sale's Moneda column, so it keeps the value of the most recent invoice built.
    ''' </summary>
    Friend IsoMOneda As String = "PEN"
#End Region

#Region "Función Principal"
    ''' <summary>
    ''' Genera la estructura completa de una Factura de Transferencia Gratuita en UBL 2.1
    ''' </summary>
    Public Function GenerarFacturaTransferenciaGratuitaXML(ByVal Tipo As String, ByVal Serie As Integer, ByVal Documento As Integer) As InvoiceType
        Try
            ' 1. Cargar datos de empresa
            CargarDatosEmpresaCompleto()
            If String.IsNullOrEmpty(RucEmpresa) Then
                Throw New Exception("No se pudo cargar el RUC de la empresa")
            End If

            ' 2. Cargar datos de la factura
            Dim RsFactura = CargarDatosFactura(Tipo, Serie, Documento)
            ' The view returns one row per item. An empty result means the Tipo, Serie and
            ' Documento values matched no rows with an accepted flag, so there is nothing to
            ' invoice.
            If RsFactura Is Nothing OrElse RsFactura.Tables(0).Rows.Count = 0 Then
                Throw New Exception("No se encontraron datos para la factura")
            End If

            ' 3. Crear el documento XML principal
            Dim xmlDocumento As New InvoiceType

            ' 4. CABECERA - Configuración básica
            ConfigurarCabeceraTRA_GRA(xmlDocumento, RsFactura, Tipo, Serie, Documento)

            ' 5. FIRMA DIGITAL - Simulada
            ConfigurarSignature(xmlDocumento)

            ' 6. EMISOR - Datos de la empresa
            ConfigurarEmisor(xmlDocumento)

            ' 7. RECEPTOR - Datos del cliente
            ConfigurarReceptorTRA_GRA(xmlDocumento, RsFactura)

            ' 8. TOTALES - Para transferencia gratuita todo en 0
            ConfigurarTotalesTRA_GRA(xmlDocumento, RsFactura, Tipo, Serie, Documento)

            ' 9. DETALLES - Items de la factura
            ConfigurarLineasDetalleTRA_GRA(xmlDocumento, RsFactura)

            ' The returned object is not yet signed: the ds:Signature node placed in the extension
            ' by ConfigurarSignature is empty.
            Return xmlDocumento

        Catch ex As Exception
            ' The full stack trace is logged here, and Throw without an argument rethrows the same
            ' exception with its original stack. An error from CargarDatosEmpresaCompleto is
            ' therefore logged twice: once there without the trace, and once here with it.
            RegistrarError("Error en GenerarFacturaTransferenciaGratuitaXML: " & ex.Message & vbCrLf & ex.StackTrace)
            Throw
        End Try
    End Function

#End Region

#Region "Carga de Datos de Empresa"

    ''' <summary>
    ''' Carga la información completa de la empresa emisora
    ''' </summary>
    Private Sub CargarDatosEmpresaCompleto()
        Try
            ' Only the first row of TBL_EMPRESA is read, and any further rows are ignored. A null
            ' dataset or an empty table ends in the Else branch and throws.
            Dim RsEmpresa = BDTools.CargaDS("SELECT * FROM TBL_EMPRESA")

            If RsEmpresa IsNot Nothing AndAlso RsEmpresa.Tables(0).Rows.Count > 0 Then
                Dim empresa = RsEmpresa.Tables(0).Rows(0)

                ' ToString on a DBNull column gives an empty string, so null columns become empty
                ' text and are caught by the checks below.
                NomEmpresa = empresa("Nombre").ToString()
                RucEmpresa = empresa("id").ToString()
                ComEmpresa = empresa("NomComercial").ToString()
                DirEmpresa = empresa("direccion").ToString()
                TelEmpresa = empresa("telefonos").ToString()
                EmailEmpresa = empresa("email").ToString()
                EmisionElectronica = empresa("Electronica").ToString()
                CPosEmpresa = empresa("codpost").ToString()
                NumDirEmpresa = empresa("numdir").ToString()

                ' Validar datos críticos
                If String.IsNullOrEmpty(RucEmpresa) Then
                    Throw New Exception("RUC de empresa está vacío")
                End If

                If String.IsNullOrEmpty(NomEmpresa) Then
                    Throw New Exception("Nombre de empresa está vacío")
                End If

                ' Si no hay nombre comercial, usar razón social
                If String.IsNullOrEmpty(ComEmpresa) Then
                    ' With an empty NomComercial, the legal name doubles as the commercial name.
                    ' For example, the issuer's PartyName then shows the same text as its
                    ' RegistrationName.
                    ComEmpresa = NomEmpresa
                End If

            Else
                Throw New Exception("No se encontraron datos de la empresa en TBL_EMPRESA")
            End If
        Catch ex As Exception
            ' Logs the message without the stack trace and rethrows, so the entry point still sees
            ' the failure and logs it again.
            RegistrarError("Error en CargarDatosEmpresaCompleto: " & ex.Message)
            Throw
        End Try
    End Sub

#End Region

#Region "Configuración de Secciones XML"

    ''' <summary>
    ''' Configura la cabecera de la factura de transferencia gratuita
    ''' </summary>
    Private Sub ConfigurarCabeceraTRA_GRA(factura As InvoiceType, RsFactura As DataSet, ByVal Tipo As String, ByVal Serie As Integer, ByVal Documento As Integer)
        ' Every header field comes from the first row only; values in later rows are not consulted
        ' here.
        Dim datosFactura = RsFactura.Tables(0).Rows(0)
        ' Moneda 1 means soles. Any other value is treated as dollars below, so 2 gives USD. CInt
        ' throws on a null or non-numeric value, which aborts the invoice.
        Dim codigoMoneda As Integer = CInt(datosFactura("Moneda"))
        Dim horaEmision = datosFactura("hora").ToString() ' "13:38:35"

        ' Versión UBL
        factura.UBLVersionID = "2.1"

        ' Versión Personalizada
        Dim vpersonaliz As New Udt.IdentifierType
        vpersonaliz.Value = "2.0"
        vpersonaliz.schemeAgencyName = "PE:SUNAT"
        factura.CustomizationID = vpersonaliz

        ' Tipo de Operacion
        Dim vtipoOpera As New Udt.IdentifierType
        vtipoOpera.Value = "0101"
        vtipoOpera.schemeName = "Tipo de Operacion"
        vtipoOpera.schemeAgencyName = "PE:SUNAT"
        vtipoOpera.schemeURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo51"
        factura.ProfileID = vtipoOpera

        ' ID factura
        factura.ID = String.Format("F{0:000}-{1:0000000}", Serie, Documento)

        ' Fecha de emisión
        Try
            ' CDate parses with the current culture. If parsing fails, the Catch stamps today's
            ' date instead of stopping the invoice.
            Dim fecha As Date = CDate(datosFactura("Fecha"))
            Dim xfecha As New Udt.DateType
            ' Formatting to yyyy-MM-dd and parsing back drops the time part, so only the calendar
            ' date reaches IssueDate.
            xfecha.Value = CDate(fecha.ToString("yyyy-MM-dd"))
            factura.IssueDate = xfecha
        Catch
            Dim xfecha As New Udt.DateType
            xfecha.Value = CDate(Date.Now.ToString("yyyy-MM-dd"))
            factura.IssueDate = xfecha
        End Try

        ' A five-character value like 13:38 becomes 13:38:00, and other lengths pass through
        ' unchanged. A value that CDate cannot parse throws out of the header and is logged by the
        ' entry point.
        If horaEmision.Length = 5 Then
            horaEmision = horaEmision & ":00"
        End If
        Dim xhora As New Udt.TimeType
        ' CDate on a time-only string yields a Date whose time of day is that value; only the time
        ' is relevant to IssueTime.
        xhora.Value = CDate(horaEmision)
        factura.IssueTime = xhora

        ' Tipo de Documento (01 para factura)
        Dim tdocumento As New Udt.CodeType
        tdocumento.Value = "01"
        ' listID repeats the 0101 operation type set in ProfileID above, so the two values should
        ' be changed together.
        tdocumento.listID = "0101"  ' Código SUNAT
        tdocumento.listAgencyName = "PE:SUNAT"
        tdocumento.listName = "Tipo de Documento"
        tdocumento.listURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo01"
        factura.InvoiceTypeCode = tdocumento

        ' Moneda
        IsoMOneda = If(codigoMoneda = 1, "PEN", "USD")
        ' IsoMOneda is assigned just above and read later by the totals and line builders, which
        ' is why the header must be configured before them.
        Dim sMonedaLocal As New Udt.CodeType
        sMonedaLocal.Value = IsoMOneda
        sMonedaLocal.listID = "ISO 4217 Alpha"
        sMonedaLocal.listName = "Currency"
        sMonedaLocal.listAgencyName = "United Nations Economic Commission for Europe"
        factura.DocumentCurrencyCode = sMonedaLocal

        ' Leyenda - Monto en Letras
        Dim MontoEnLetras As String = If(codigoMoneda = 1, "SOLES", "DÓLARES AMERICANOS")
        Dim leyendas As Udt.TextType() = New Udt.TextType(0) {}
        leyendas(0) = New Udt.TextType
        ' The amount in words is always zero, because nothing is charged. For example, with Moneda
        ' 1 the legend reads CERO Y 00 / 100 SOLES.
        leyendas(0).Value = "CERO Y 00 / 100 " & MontoEnLetras
        leyendas(0).languageLocaleID = "1000"
        factura.Note = leyendas

        ' Número de líneas (cantidad de productos)
        factura.LineCountNumeric = CType(CDec(RsFactura.Tables(0).Rows.Count), Udt.NumericType)

        ' REFERENCIA - Inf Anticipo
        Dim comentarios As String = datosFactura("comentarios").ToString()
        ' When comentarios is empty, NINGUNO is used. The same text serves as both the order
        ' reference ID and the additional document reference ID.
        Dim noc As String = If(String.IsNullOrEmpty(comentarios), "NINGUNO", comentarios)

        Dim refinfnotacredito As New OrderReferenceType
        refinfnotacredito.ID = noc
        factura.OrderReference = refinfnotacredito

        Dim documentreference As DocumentReferenceType() = New DocumentReferenceType(0) {}
        documentreference(0) = New DocumentReferenceType
        documentreference(0).ID = noc
        Dim tipodocrel As New Udt.CodeType
        ' The related document is typed with code 99 from catalogue 12, and its ID is the same
        ' comment text used for the order reference.
        tipodocrel.Value = "99"
        tipodocrel.listAgencyName = "PE:SUNAT"
        tipodocrel.listName = "Documento Relacionado"
        tipodocrel.listURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo12"
        documentreference(0).DocumentTypeCode = tipodocrel
        factura.AdditionalDocumentReference = documentreference
    End Sub

    ''' <summary>
    ''' Configura la sección de firma digital
    ''' </summary>
    Private Sub ConfigurarSignature(factura As InvoiceType)
        ' Nodo XML de firma (simulado)
        Dim nodeXml As String = "<ds:Signature Id=""RalraLio"" xmlns:ds=""http://www.w3.org/2000/09/xmldsig#""></ds:Signature>"

        ' Firma digital (Extensión) - Simulada
        Dim extensiones As Ext.UBLExtensionType() = New Ext.UBLExtensionType(0) {}
        extensiones(0) = New Ext.UBLExtensionType()
        ' GetElement parses the placeholder node. Its Id attribute must match the fragment written
        ' into ExternalReference.URI below, because that URI points at this node.
        extensiones(0).ExtensionContent = GetElement(nodeXml)
        factura.UBLExtensions = extensiones

        ' Firma
        Dim firmas As SignatureType() = New SignatureType(0) {}
        firmas(0) = New SignatureType
        ' The signature ID is the literal sing followed by the RUC; for example, RUC 20123456789
        ' gives sing20123456789. RucEmpresa must already have been loaded.
        firmas(0).ID = "sing" & RucEmpresa
        Dim tfirmante As New Cac.PartyType
        Dim spceruc As Cac.PartyIdentificationType() = New Cac.PartyIdentificationType(0) {}
        spceruc(0) = New Cac.PartyIdentificationType
        Dim xruc As New Udt.IdentifierType
        xruc.Value = RucEmpresa
        spceruc(0).ID = xruc
        tfirmante.PartyIdentification = spceruc
        Dim partyname As Cac.PartyNameType() = New Cac.PartyNameType(0) {}
        partyname(0) = New Cac.PartyNameType
        ' The signatory uses the legal name, while the issuer section further on uses the
        ' commercial name for PartyName.
        partyname(0).Name = NomEmpresa
        tfirmante.PartyName = partyname
        firmas(0).SignatoryParty = tfirmante
        Dim digitalSignatureAttachment As New Cac.AttachmentType
        Dim XexternalReference As New Cac.ExternalReferenceType
        ' This is a fragment reference to the Id of the placeholder node above. Changing one
        ' without the other breaks the link between them.
        XexternalReference.URI = "#RalraLio"
        digitalSignatureAttachment.ExternalReference = XexternalReference
        firmas(0).DigitalSignatureAttachment = digitalSignatureAttachment
        factura.Signature = firmas
    End Sub

    ''' <summary>
    ''' Configura los datos del emisor
    ''' </summary>
    Private Sub ConfigurarEmisor(factura As InvoiceType)
        Dim datosEmisor As Cac.SupplierPartyType = New Cac.SupplierPartyType

        ' Emisor - IDENTIFICADORES FISCALES
        Dim emisor As New Cac.PartyType
        Dim sidEmpresa(0) As PartyIdentificationType
        sidEmpresa(0) = New PartyIdentificationType
        Dim sRucEmpresa As New Udt.IdentifierType
        sRucEmpresa.Value = RucEmpresa
        sRucEmpresa.schemeID = "6"  ' RUC
        sRucEmpresa.schemeName = "Documento de Identidad"
        sRucEmpresa.schemeAgencyName = "PE:SUNAT"
        sRucEmpresa.schemeURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo06"
        sidEmpresa(0).ID = sRucEmpresa
        emisor.PartyIdentification = sidEmpresa

        ' Emisor - NOMBRE CORTO
        Dim nomCortoEmisor(0) As Cac.PartyNameType
        nomCortoEmisor(0) = New Cac.PartyNameType
        ' PartyName gets the commercial name. CargarDatosEmpresaCompleto replaces an empty value
        ' with the legal name, so this field is never left empty.
        nomCortoEmisor(0).Name = ComEmpresa
        emisor.PartyName = nomCortoEmisor

        ' Emisor - RAZÓN SOCIAL
        Dim razonSocialEmisor(0) As Cac.PartyLegalEntityType
        razonSocialEmisor(0) = New Cac.PartyLegalEntityType
        razonSocialEmisor(0).RegistrationName = NomEmpresa

        ' Emisor - DOMICILIO FISCAL
        Dim domicilioFiscalEmisor As Cac.AddressType = New Cac.AddressType
        Dim pais As New Udt.CodeType
        ' Only the address type code is filled in; no street, district or country elements are set
        ' on the registration address.
        pais.Value = "0000"
        domicilioFiscalEmisor.AddressTypeCode = pais
        razonSocialEmisor(0).RegistrationAddress = domicilioFiscalEmisor

        ' Emisor - Agrupación de valores del emisor
        emisor.PartyLegalEntity = razonSocialEmisor
        datosEmisor.Party = emisor

        ' Emisor - Envío de valores a la factura
        factura.AccountingSupplierParty = datosEmisor
    End Sub

    ''' <summary>
    ''' Configura los datos del receptor (cliente) para factura de transferencia gratuita
    ''' </summary>
    Private Sub ConfigurarReceptorTRA_GRA(factura As InvoiceType, RsFactura As DataSet)
        Dim datosFactura = RsFactura.Tables(0).Rows(0)
        ' id_cliente is matched against tbl_clientes.ruc and is also reused as the customer's
        ' party identifier.
        Dim idCliente = datosFactura("id_cliente").ToString()

        ' Obtener datos completos del cliente
        Dim rsCliente = BDTools.CargaDS("SELECT * FROM tbl_clientes WHERE ruc = '" & EscaparSql(idCliente) & "'")

        ' An unknown customer aborts the whole invoice rather than emitting a party without a
        ' registration name.
        If rsCliente Is Nothing OrElse rsCliente.Tables(0).Rows.Count = 0 Then
            Throw New Exception("Cliente no encontrado: " & idCliente)
        End If

        Dim cliente = rsCliente.Tables(0).Rows(0)
        ' Only the first matching client row is used, and its nombre becomes the RegistrationName.
        Dim nombreCliente = cliente("nombre").ToString()

        ' ESTRUCTURA CORRECTA PARA CUSTOMER PARTY
        Dim customerParty As Cac.CustomerPartyType = New Cac.CustomerPartyType

        ' PARTY
        Dim party As New Cac.PartyType

        ' Party - Receptor - IDENTIFICACIÓN
        Dim spceruc(0) As PartyIdentificationType
        spceruc(0) = New PartyIdentificationType
        Dim xruc As New Udt.IdentifierType
        xruc.Value = idCliente
        xruc.schemeID = "6"  ' RUC de cliente
        xruc.schemeName = "Documento de Identidad"
        xruc.schemeAgencyName = "PE:SUNAT"
        xruc.schemeURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo06"
        spceruc(0).ID = xruc
        party.PartyIdentification = spceruc

        ' Party - Receptor - DATOS DEL CLIENTE
        Dim razonsocialcliente(0) As Cac.PartyLegalEntityType
        razonsocialcliente(0) = New Cac.PartyLegalEntityType
        razonsocialcliente(0).RegistrationName = nombreCliente

        ' Agrupación de datos del receptor
        party.PartyLegalEntity = razonsocialcliente

        ' Envío de datos del receptor
        customerParty.Party = party
        factura.AccountingCustomerParty = customerParty
    End Sub

    ''' <summary>
    ''' Configura los totales de la factura de transferencia gratuita
    ''' </summary>
    Private Sub ConfigurarTotalesTRA_GRA(factura As InvoiceType, RsFactura As DataSet, ByVal Tipo As String, ByVal Serie As Integer, ByVal Documento As Integer)
        ' Forma de pago
        Dim paymentTerms As List(Of PaymentTermsType) = New List(Of PaymentTermsType)
        Dim paymentTerm As PaymentTermsType = New PaymentTermsType
        paymentTerm.ID = "FormaPago"

        ' Al Contado/Al Credito
        Dim tipoFormaPago As Udt.IdentifierType() = New Udt.IdentifierType(0) {}
        tipoFormaPago(0) = New Udt.IdentifierType
        ' Payment is always declared as Contado, and no credit instalments are produced.
        tipoFormaPago(0).Value = "Contado"
        paymentTerm.PaymentMeansID = tipoFormaPago
        paymentTerms.Add(paymentTerm)
        factura.PaymentTerms = paymentTerms.ToArray()

        ' CALCULAR TOTALES REALES para TRA_GRA
        Dim totalSubtotal As Decimal = 0
        ' Sums price times quantity over every row; for example, 2 × 10.50 plus 1 × 4.00 gives
        ' 25.00. This real value goes only into the free-goods subtotal, while every payable
        ' amount stays zero.
        For Each row As DataRow In RsFactura.Tables(0).Rows
            ' CDec throws on DBNull or non-numeric values, which aborts the invoice through the
            ' entry point.
            Dim cantidad As Decimal = CDec(row("cantidad"))
            Dim precio As Decimal = CDec(row("precio"))
            totalSubtotal += (precio * cantidad)
        Next

        ' Impuestos
        Dim totalesImpuesto As Cac.TaxTotalType() = New Cac.TaxTotalType(0) {}

        ' Impuesto IGV (No aplica para transferencia gratuita, por eso en 0)
        totalesImpuesto(0) = New Cac.TaxTotalType
        totalesImpuesto(0).TaxAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = IsoMOneda, .Value = CDec("0.00")}

        ' Total de gravadas (0 para transferencia gratuita)
        Dim taxSubtotal1 As Cac.TaxSubtotalType = New Cac.TaxSubtotalType
        ' The S category subtotal is emitted with a zero base and zero tax, next to the free-goods
        ' subtotal.
        taxSubtotal1.TaxableAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = IsoMOneda, .Value = CDec("0.00")}
        taxSubtotal1.TaxAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = IsoMOneda, .Value = CDec("0.00")}
        Dim taxCategory1 As Cac.TaxCategoryType = New Cac.TaxCategoryType
        taxCategory1.ID = New UblLarsen.Ubl2.Udt.IdentifierType With {
            .Value = "S",
            .schemeID = "UN/ECE 5305",
            .schemeName = "Tax Category Identifier",
            .schemeAgencyName = "United Nations Economic Commission for Europe"
        }
        Dim taxScheme1 As Cac.TaxSchemeType = New Cac.TaxSchemeType
        taxScheme1.ID = New UblLarsen.Ubl2.Udt.IdentifierType With {.Value = "1000", .schemeID = "UN/ECE 5153", .schemeAgencyID = "6"}
        taxScheme1.Name = "IGV"
        taxScheme1.TaxTypeCode = "VAT"
        taxCategory1.TaxScheme = taxScheme1
        taxSubtotal1.TaxCategory = taxCategory1

        ' Total de Gratuitas (TOTAL REAL)
        Dim taxSubtotal2 As Cac.TaxSubtotalType = New Cac.TaxSubtotalType
        ' Formatting to two decimals and parsing back rounds the sum; for example, 12.3456 becomes
        ' 12.35. The lines below round each product separately.
        taxSubtotal2.TaxableAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = IsoMOneda, .Value = CDec(Format(totalSubtotal, "#######0.00"))}
        taxSubtotal2.TaxAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = IsoMOneda, .Value = CDec("0.00")}
        Dim taxCategory2 As Cac.TaxCategoryType = New Cac.TaxCategoryType
        taxCategory2.ID = New UblLarsen.Ubl2.Udt.IdentifierType With {
            .Value = "Z",
            .schemeID = "UN/ECE 5305",
            .schemeName = "Tax Category Identifier",
            .schemeAgencyName = "United Nations Economic Commission for Europe"
        }
        Dim taxScheme2 As Cac.TaxSchemeType = New Cac.TaxSchemeType
        ' Code 9996, name GRA and type FRE must match the tax scheme that each line declares.
        taxScheme2.ID = New UblLarsen.Ubl2.Udt.IdentifierType With {.Value = "9996", .schemeID = "UN/ECE 5153", .schemeAgencyID = "6"}
        taxScheme2.Name = "GRA"
        taxScheme2.TaxTypeCode = "FRE"
        taxCategory2.TaxScheme = taxScheme2
        taxSubtotal2.TaxCategory = taxCategory2

        ' Index 0 holds the S subtotal and index 1 the Z free-goods subtotal.
        Dim subtotales As Cac.TaxSubtotalType() = New Cac.TaxSubtotalType(1) {}
        subtotales(0) = taxSubtotal1
        subtotales(1) = taxSubtotal2
        totalesImpuesto(0).TaxSubtotal = subtotales
        factura.TaxTotal = totalesImpuesto

        ' Monetary Total - en 0 para transferencia gratuita
        Dim montoTotal As Cac.MonetaryTotalType = New Cac.MonetaryTotalType
        ' Every monetary total is zero, even though the Z subtotal and each line's
        ' LineExtensionAmount carry the real value.
        montoTotal.LineExtensionAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = IsoMOneda, .Value = CDec("0.00")}
        montoTotal.TaxInclusiveAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = IsoMOneda, .Value = CDec("0.00")}
        montoTotal.PayableAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = IsoMOneda, .Value = CDec("0.00")}
        montoTotal.AllowanceTotalAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = IsoMOneda, .Value = Decimal.Zero}
        montoTotal.PrepaidAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = IsoMOneda, .Value = Decimal.Zero}
        factura.LegalMonetaryTotal = montoTotal
    End Sub

    ''' <summary>
    ''' Configura los detalles/ítems de la factura de transferencia gratuita
    ''' </summary>
    Private Sub ConfigurarLineasDetalleTRA_GRA(factura As InvoiceType, RsFactura As DataSet)
        Dim invoicelines As List(Of Cac.InvoiceLineType) = New List(Of Cac.InvoiceLineType)()

        ' Agregar cada item de la factura
        For i As Integer = 0 To RsFactura.Tables(0).Rows.Count - 1
            ' Rows arrive in the view's sort order, so line IDs 1, 2, 3 follow flag, SECU_PADRE
            ' and secuencia.
            Dim item = RsFactura.Tables(0).Rows(i)

            Dim cantidad As Decimal = CDec(item("cantidad"))
            Dim precio As Decimal = CDec(item("precio"))
            ' The description is trimmed. An empty description still produces a Description
            ' element with empty text.
            Dim descripcion As String = item("descripcion").ToString().Trim()
            Dim um As String = item("umedida").ToString()
            Dim codigoArticulo As String = item("id_articulo").ToString()

            ' CÁLCULOS REALES para factura de transferencia gratuita
            ' En estas facturas el descuento es normalmente del 100%, pero los cálculos son reales
            Dim subtotalItem As Decimal = precio * cantidad  ' Cálculo real del subtotal
            ' The price is taken exactly as stored; no IGV is removed from it.
            Dim preciosinigv As Decimal = precio  ' Precio sin IGV
            ' The rate is only reported as Percent. It is never multiplied into anything, because
            ' the tax amount stays zero.
            Const tasa As Decimal = 18  ' Tasa base del IGV

            ' Obtener código SUNAT de unidad de medida
            Dim umsunat As String = "ZZ"
            ' One query per line maps the local unit abbreviation to a SUNAT code. A null sunat
            ' column yields ZZ through COALESCE, and a missing row keeps the ZZ default set just
            ' above.
            Dim rsumnedida = BDTools.CargaDS("SELECT COALESCE(sunat, 'ZZ') as sunat FROM tbl_umedida WHERE abreviatura = '" & EscaparSql(um) & "'")
            If rsumnedida IsNot Nothing AndAlso rsumnedida.Tables(0).Rows.Count > 0 Then
                umsunat = rsumnedida.Tables(0).Rows(0)("sunat").ToString()
            End If

            ' Detalle/Item (Línea de factura)
            Dim item_ As Cac.InvoiceLineType = New Cac.InvoiceLineType
            item_.ID = CStr(i + 1)

            ' Cantidad del item
            Dim qty As Udt.QuantityType = New Udt.QuantityType()
            qty.unitCode = umsunat
            qty.unitCodeListID = "UN/ECE rec 20"
            qty.unitCodeListAgencyName = "United Nations Economic Commission for Europe"
            ' The quantity is rounded to three decimals; for example, 1.23456 becomes 1.235.
            qty.Value = CDec(Format(cantidad, "#######0.000"))
            item_.InvoicedQuantity = qty

            ' Valor del item sin IGV (subtotal real)
            Dim lineExtensionAmount As Udt.AmountType = New Udt.AmountType
            lineExtensionAmount.currencyID = IsoMOneda
            ' The line value carries the real product, so 3 × 8.00 gives 24.00, even though the
            ' invoice-level LineExtensionAmount is zero.
            lineExtensionAmount.Value = CDec(Format(subtotalItem, "#######0.00"))
            item_.LineExtensionAmount = lineExtensionAmount

            ' Precio unitario
            Dim pricingReference As Cac.PricingReferenceType = New Cac.PricingReferenceType()
            Dim preciosAlternativos As Cac.PriceType() = New Cac.PriceType(0) {}

            ' Precio sin IGV
            preciosAlternativos(0) = New Cac.PriceType
            Dim priceAmount As Udt.AmountType = New Udt.AmountType
            priceAmount.currencyID = IsoMOneda
            ' The real unit price travels only in this alternative condition price with type 02,
            ' while Price below is zero.
            priceAmount.Value = CDec(Format(preciosinigv, "#######0.00"))
            preciosAlternativos(0).PriceAmount = priceAmount

            Dim pricingTypeCode = New Udt.CodeType
            pricingTypeCode.Value = "02"
            pricingTypeCode.listName = "Tipo de Precio"
            pricingTypeCode.listAgencyName = "PE:SUNAT"
            pricingTypeCode.listURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo16"
            preciosAlternativos(0).PriceTypeCode = pricingTypeCode
            pricingReference.AlternativeConditionPrice = preciosAlternativos
            item_.PricingReference = pricingReference

            ' Item
            Dim tItem As Cac.ItemType = New Cac.ItemType
            Dim descripcionitem As Udt.TextType() = New Udt.TextType(0) {}
            descripcionitem(0) = New Udt.TextType
            descripcionitem(0).Value = descripcion
            tItem.Description = descripcionitem

            ' Codigo del item
            If Not String.IsNullOrEmpty(codigoArticulo) AndAlso codigoArticulo <> "0" Then
                ' An article code that is empty or equal to 0 leaves out the seller's item
                ' identification entirely.
                tItem.SellersItemIdentification = New Cac.ItemIdentificationType() With {.ID = codigoArticulo}
            End If
            item_.Item = tItem

            ' Valor de venta unitario
            Dim unitPriceAmount As Cac.PriceType = New Cac.PriceType()
            Dim unitPriceAmount2 As Udt.AmountType = New Udt.AmountType
            unitPriceAmount2.currencyID = IsoMOneda
            ' The unit value is zero because the goods are given free; the real price sits in
            ' PricingReference above.
            unitPriceAmount2.Value = CDec("0.00")
            unitPriceAmount.PriceAmount = unitPriceAmount2
            item_.Price = unitPriceAmount

            Dim totalimguestolinea As Cac.TaxTotalType() = New Cac.TaxTotalType(0) {}
            totalimguestolinea(0) = New Cac.TaxTotalType

            ' Monto total de impuestos (cero)
            Dim taxAmount As Udt.AmountType = New Udt.AmountType
            taxAmount.currencyID = IsoMOneda
            taxAmount.Value = CDec("0.00")
            totalimguestolinea(0).TaxAmount = taxAmount

            ' Impuestos del item (calculados con valores reales)
            Dim taxSubtotal As Cac.TaxSubtotalType() = New Cac.TaxSubtotalType(0) {}
            taxSubtotal(0) = New Cac.TaxSubtotalType

            ' Monto imponible real
            Dim taxableAmount As Udt.AmountType = New Udt.AmountType
            taxableAmount.currencyID = IsoMOneda
            ' The tax base is the same rounded product used for LineExtensionAmount, so the two
            ' always agree.
            taxableAmount.Value = CDec(Format(subtotalItem, "#######0.00"))
            taxSubtotal(0).TaxableAmount = taxableAmount

            ' Monto del impuesto (cero porque es gratuita, pero con base real)
            Dim itemIGV As Udt.AmountType = New Udt.AmountType
            itemIGV.currencyID = IsoMOneda
            itemIGV.Value = CDec("0.00")
            taxSubtotal(0).TaxAmount = itemIGV

            ' Porcentaje de impuesto (18% para mostrar la tasa aplicable)
            taxSubtotal(0).Percent = tasa

            ' Categoría de impuesto
            Dim taxCategory As Cac.TaxCategoryType = New Cac.TaxCategoryType
            Dim taxCategoryId As Udt.IdentifierType = New Udt.IdentifierType
            ' The Z category, affectation code 21 and scheme 9996 GRA together mark the line as
            ' free. They must stay consistent with the Z subtotal in the totals section.
            taxCategoryId.Value = "Z"
            taxCategoryId.schemeID = "UN/ECE 5305"
            taxCategoryId.schemeName = "Tax Category Identifier"
            taxCategoryId.schemeAgencyName = "United Nations Economic Commission for Europe"
            taxCategory.ID = taxCategoryId
            taxCategory.Percent = tasa

            ' Código de afectación (21 para gratuita)
            Dim afectacionIGV As Udt.CodeType = New Udt.CodeType()
            afectacionIGV.Value = "21"
            afectacionIGV.listAgencyName = "PE:SUNAT"
            afectacionIGV.listName = "Afectacion del IGV"
            afectacionIGV.listURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo07"
            taxCategory.TaxExemptionReasonCode = afectacionIGV

            ' Esquema de impuesto - GRA
            Dim taxScheme As Cac.TaxSchemeType = New Cac.TaxSchemeType
            Dim taxSchemeId As Udt.IdentifierType = New Udt.IdentifierType
            taxSchemeId.Value = "9996"
            taxSchemeId.schemeID = "UN/ECE 5153"
            taxSchemeId.schemeName = "Codigo de tributos"
            ' This line-level scheme sets schemeName and the PE:SUNAT agency, whereas the
            ' invoice-level scheme uses schemeAgencyID 6 instead.
            taxSchemeId.schemeAgencyName = "PE:SUNAT"
            taxScheme.ID = taxSchemeId
            taxScheme.Name = "GRA"
            taxScheme.TaxTypeCode = "FRE"
            taxCategory.TaxScheme = taxScheme

            taxSubtotal(0).TaxCategory = taxCategory
            totalimguestolinea(0).TaxSubtotal = taxSubtotal
            item_.TaxTotal = totalimguestolinea

            ' Agregar línea a la lista
            invoicelines.Add(item_)
        Next

        ' Asignar los items a la factura
        factura.InvoiceLine = invoicelines.ToArray()
    End Sub

#End Region

#Region "Funciones auxiliares"

    ''' <summary>
    ''' Carga los datos de la factura
    ''' </summary>
    Private Function CargarDatosFactura(ByVal Tipo As String, ByVal Serie As Integer, ByVal Documento As Integer) As DataSet
        ' Only rows flagged P, B, R or V are read. The CASE maps P to A so P rows sort before B, R
        ' and V, then by SECU_PADRE and secuencia. Serie and Documento are integers and are
        ' formatted in directly; only Tipo is quoted through EscaparSql.
        Dim sql As String = String.Format("SELECT * FROM vw_detalleventa WHERE tipdoc='{0}' AND serie={1} AND documento={2} AND flag IN('P','B','R','V') ORDER BY CASE WHEN FLAG='P' THEN 'A' ELSE FLAG END ASC, SECU_PADRE, secuencia", EscaparSql(Tipo), Serie, Documento)
        Return BDTools.CargaDS(sql)
    End Function

    ''' <summary>
    ''' Escapa un valor de texto para incluirlo entre comillas en una sentencia SQL
    ''' </summary>
    Private Function EscaparSql(ByVal valor As String) As String
        ' Nothing becomes an empty string. Backslashes are doubled before quotes, so O'Brien
        ' becomes O''Brien for use inside single quotes.
        If valor Is Nothing Then Return ""
        Return valor.Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Convierte string XML a elemento XmlElement
    ''' </summary>
    Private Function GetElement(ByVal xmlString As String) As Xml.XmlElement
        ' The returned element belongs to this new XmlDocument, and the invoice keeps a reference
        ' to it.
        Dim doc As New Xml.XmlDocument
        Try
            ' On malformed XML the fallback is an empty Signature element with no namespace, so
            ' the extension content is never null.
            doc.LoadXml(xmlString)
            Return doc.DocumentElement
        Catch
            ' Si hay error, retornar un elemento vacío
            Return doc.CreateElement("Signature")
        End Try
    End Function

    ''' <summary>
    ''' Registra un error en el log
    ''' </summary>
    Private Sub RegistrarError(ByVal mensaje As String)
        ' Any failure while logging is swallowed, so it cannot replace the exception that the
        ' caller rethrows right after.
        Try
            Debug.WriteLine("ERROR: " & mensaje)
            ' Appends a timestamped line to a relative file name, which is resolved against the
            ' process's current directory.
            System.IO.File.AppendAllText("log_factura_tra_gra.txt", Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & " - " & mensaje & vbCrLf)
        Catch
            ' Ignorar errores en el registro de logs
        End Try
    End Sub

#End Region

End Module
