''' <summary>
''' Builds an in-memory UBL 2.1 invoice for one sale, identified by document type, terminal series
''' and document number, from the sale's detail view and related tables read through BDTools.CargaDS
''' and Conexion.BuscarDato. Header dates, currency and totals come from the first detail row, and
''' every row becomes an invoice line; rows flagged B, R or V are free transfers that also feed a
''' second, zero-rated tax subtotal. Company data is copied first into shared fields of
''' FacturaTransferenciaGratuitaCompleta, and the later party, signature and amount nodes read those
''' fields, so that query has to run first. Each string variable placed between quotes in the SQL
''' text passes through SqlTexto.
''' </summary>
Module Boleta21

    ''' <summary>
    ''' Turns Nothing into an empty string, then doubles each backslash and each single quote, so
    ''' a'b\c becomes a''b\\c. Backslashes are doubled first so the later quote doubling adds no
    ''' backslashes. Integer arguments such as Serie and Documento are concatenated unquoted and
    ''' skip this step.
    ''' </summary>
    Private Function SqlTexto(ByVal valor As String) As String
        Return If(valor, "").Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Tipo is matched against tipdoc, Serie against the terminal id and Documento against the sale
    ''' number. Returns Nothing when the sale has no detail rows. It also overwrites shared fields
    ''' in FacturaTransferenciaGratuitaCompleta and ConstantesDE.Formatos as a side effect.
    ''' </summary>
    Function XMLBoletaData(ByVal Tipo As String, ByVal Serie As Integer, ByVal Documento As Integer) As UblLarsen.Ubl2.InvoiceType
        Dim sbsql As String, SubTotal As Double, DescMoneda As String
        Dim letras As String
        'DATOS DE LA EMPRESA
        Dim dses As New DataSet
        ' Columns 0 to 6 are read by position, so this code depends on the column order of
        ' TBL_EMPRESA. Columns 2 and 3 are joined with a space to form the address. If the table
        ' does not hold exactly one row, the shared company fields keep whatever values they had
        ' before this call.
        dses = BDTools.CargaDS("SELECT * FROM TBL_EMPRESA")
        If dses.Tables(0).Rows.Count = 1 Then
            FacturaTransferenciaGratuitaCompleta.NomEmpresa = dses.Tables(0).Rows(0).Item(1).ToString
            FacturaTransferenciaGratuitaCompleta.RucEmpresa = dses.Tables(0).Rows(0).Item(0).ToString
            FacturaTransferenciaGratuitaCompleta.DirEmpresa = dses.Tables(0).Rows(0).Item(2).ToString & " " & dses.Tables(0).Rows(0).Item(3).ToString
            FacturaTransferenciaGratuitaCompleta.ComEmpresa = dses.Tables(0).Rows(0).Item(4).ToString
            FacturaTransferenciaGratuitaCompleta.TelEmpresa = dses.Tables(0).Rows(0).Item(6).ToString
            FacturaTransferenciaGratuitaCompleta.EmailEmpresa = dses.Tables(0).Rows(0).Item(5).ToString
            FacturaTransferenciaGratuitaCompleta.EmisionElectronica = dses.Tables(0).Rows(0).Item("Electronica").ToString
            FacturaTransferenciaGratuitaCompleta.CPosEmpresa = dses.Tables(0).Rows(0).Item("codpost").ToString
            FacturaTransferenciaGratuitaCompleta.NumDirEmpresa = dses.Tables(0).Rows(0).Item("numdir").ToString
            FacturaTransferenciaGratuitaCompleta.EmailEmpresa = dses.Tables(0).Rows(0).Item("email").ToString
        End If
        dses.Dispose()
        ' Sorting P as 'A' puts P rows before B, R and V, which are already in alphabetical order.
        ' Rows then sort by SECU_PADRE and secuencia. The order decides which row is Rows(0), the
        ' row all header values below are read from, and it fixes the numbering of the invoice
        ' lines.
        sbsql = "select * from vw_detalleventa where tipdoc='" & SqlTexto(Tipo) & "' and serie=" & Serie & " and documento=" & Documento & " AND flag in('P','B','R','V') ORDER BY CASE WHEN FLAG='P' THEN 'A' ELSE FLAG END ASC, SECU_PADRE,secuencia"
        Dim ds As New DataSet
        ds = BDTools.CargaDS(sbsql)
        ' An empty detail set is logged with the document key and returns Nothing, so callers must
        ' check the result before serializing it.
        If ds.Tables(0).Rows.Count = 0 Then
            EventLogHelper.LogError("XMLBoletaData: vw_detalleventa sin filas", New Exception($"No hay detalle para td={Tipo} ser={Serie} doc={Documento}."), $"{Tipo} {Serie}-{Documento}")
            ds.Dispose()
            Return Nothing
        ElseIf ds.Tables(0).Rows.Count > 0 Then
            Dim NuevoInvoice As New UblLarsen.Ubl2.InvoiceType()
            Dim MontoVenta As Double

            'CONVERTIMOS EL MONTO DE LA VENTA A LETRAS
            '///////////////////////////////////////////////////////////////////////////////////////
            MontoVenta = CDbl(ds.Tables(0).Rows(0).Item("Venta"))
            ' letras starts as the currency description. In a single-line If, all the
            ' colon-separated statements belong to the Then part, so DescMoneda is set only when
            ' the currency id matches exactly one row.
            letras = "" : DescMoneda = ""
            Dim dsm As New DataSet
            dsm = BDTools.CargaDS("select descripcion, simbolo from tbl_monedas where id=" & ds.Tables(0).Rows(0).Item("moneda") & "")
            If dsm.Tables(0).Rows.Count = 1 Then letras = dsm.Tables(0).Rows(0).Item("descripcion").ToString : DescMoneda = dsm.Tables(0).Rows(0).Item("simbolo").ToString
            dsm.Dispose()
            ' The sale total is rounded to two decimals before the conversion, so 150.456 is
            ' passed as 150.46. The amount in words is followed by a space and the currency
            ' description found above.
            letras = MoneyToText.Enletras(CDec(Format(MontoVenta, "#######0.00"))) & " " & letras


            'NODO EXTENSION UBL
            '/////////////////////////////////////////////////////////////////////////////////////
            Dim UBLext As String = "<ds:Signature Id=""RalraLio"" xmlns:ds=""http://www.w3.org/2000/09/xmldsig#"">
                                        </ds:Signature>"
            ' The only extension holds an empty XML-DSig Signature element with a fixed Id, turned
            ' into an XML element by ToolsDE.GetElement.
            NuevoInvoice.UBLExtensions = New UblLarsen.Ubl2.Ext.UBLExtensionType() {New UblLarsen.Ubl2.Ext.UBLExtensionType() With {.ExtensionContent = ToolsDE.GetElement(UBLext)}}
            NuevoInvoice.UBLVersionID = "2.1"
            NuevoInvoice.CustomizationID = New UblLarsen.Ubl2.Udt.IdentifierType With {.schemeAgencyName = "PE:SUNAT", .Value = "2.0"}

            'NODO ID DE LA FACTURA
            '////////////////////////////////////////////////////////////////////////////////////
            Dim sNum As String
            ' Series and number are zero-padded to 3 and 7 digits after a fixed B prefix, so Serie
            ' 1 and Documento 25 give B001-0000025. Longer values are not truncated.
            sNum = "B" & Serie.ToString.PadLeft(3, "0") & "-" & Documento.ToString.PadLeft(7, "0")
            NuevoInvoice.ID = sNum

            'NODOS FECHAS DE EMISION DE LA FACTURA
            '//////////////////////////////////////////////////////////////////////////////////////////
            Dim ys, ms, ds1 As Integer
            ' Only the year, month and day are taken, so IssueDate carries no time of day; the
            ' time goes separately into IssueTime from the hora column.
            ys = CDate(ds.Tables(0).Rows(0).Item("Fecha")).Year
            ms = CDate(ds.Tables(0).Rows(0).Item("Fecha")).Month
            ds1 = CDate(ds.Tables(0).Rows(0).Item("Fecha")).Day
            NuevoInvoice.IssueDate = New DateTime(ys, ms, ds1)
            NuevoInvoice.IssueTime = ds.Tables(0).Rows(0).Item("hora").ToString

            'NODO TIPO FACTURA DE VENTA
            '//////////////////////////////////////////////////////////////////////////////////////////
            NuevoInvoice.InvoiceTypeCode = New UblLarsen.Ubl2.Udt.CodeType With {.listID = "0101", .listAgencyName = "PE:SUNAT", .listName = "Tipo de Documento",
                                                    .listURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo01", .Value = ds.Tables(0).Rows(0).Item("TipDoc").ToString}

            ''DESCRIPCION TERMINAL VENTA
            Dim DesTerminal As String
            DesTerminal = Conexion.BuscarDato("select DESCRIPCION from tbl_terminales where id=" & Serie & " and tipdoc='" & SqlTexto(Tipo) & "'", 0)

            'ANADIMOS EL MONTO EN LETRAS
            NuevoInvoice.Note = New UblLarsen.Ubl2.Udt.TextType() {New UblLarsen.Ubl2.Udt.TextType() With {.Value = letras}}

            ' Currency id 1 maps to PEN and any other id maps to USD. Every amount node below
            ' reads IsoMOneda, so this assignment has to come before them.
            If ds.Tables(0).Rows(0).Item("Moneda") = 1 Then FacturaTransferenciaGratuitaCompleta.IsoMOneda = "PEN" Else FacturaTransferenciaGratuitaCompleta.IsoMOneda = "USD"
            NuevoInvoice.DocumentCurrencyCode = New UblLarsen.Ubl2.Udt.CodeType With {.Value = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .listID = "ISO 4217 Alpha", .listName = "Currency",
                                    .listAgencyName = "United Nations Economic Commission for Europe"}


            'NODO SIGNATURE
            '/////////////////////////////////////////////////////////////////////////////////////////
            NuevoInvoice.Signature = New UblLarsen.Ubl2.Cac.SignatureType() {New UblLarsen.Ubl2.Cac.SignatureType() With {.ID = "sing" & FacturaTransferenciaGratuitaCompleta.RucEmpresa,
                                        .SignatoryParty = New UblLarsen.Ubl2.Cac.PartyType() With {.PartyIdentification = New UblLarsen.Ubl2.Cac.PartyIdentificationType() {New UblLarsen.Ubl2.Cac.PartyIdentificationType() With {.ID = FacturaTransferenciaGratuitaCompleta.RucEmpresa}},
                                        .PartyName = New UblLarsen.Ubl2.Cac.PartyNameType() {New UblLarsen.Ubl2.Cac.PartyNameType() With {.Name = FacturaTransferenciaGratuitaCompleta.NomEmpresa}}},
                                        .DigitalSignatureAttachment = New UblLarsen.Ubl2.Cac.AttachmentType With {.ExternalReference = New UblLarsen.Ubl2.Cac.ExternalReferenceType With {.URI = "#Sing" & FacturaTransferenciaGratuitaCompleta.RucEmpresa}}}}

            'NODO SUPPLIER (PROVEEDOR) EMPRESA
            '///////////////////////////////////////////////////////////////////////////////////////
            Dim dsu As New DataSet
            ' The postal code read from the company row selects a ubigeo row. District, province
            ' and region are copied into shared ConstantesDE.Formatos fields only on an exact
            ' single match; otherwise the earlier values stay.
            dsu = BDTools.CargaDS("select * from vw_ubigeo where id='" & SqlTexto(FacturaTransferenciaGratuitaCompleta.CPosEmpresa) & "'")
            If dsu.Tables(0).Rows.Count = 1 Then
                ConstantesDE.Formatos.DistEmpresa = dsu.Tables(0).Rows(0).Item("distrito").ToString
                ConstantesDE.Formatos.Provincia = dsu.Tables(0).Rows(0).Item("provincia").ToString
                ConstantesDE.Formatos.Region = dsu.Tables(0).Rows(0).Item("region").ToString
            End If
            dsu.Dispose()

            'NODO COMPANÍA EMISION DE LA BOLETA
            '/////////////////////////////////////////////////////////////////
            Dim Compania As String = Conexion.BuscarDato("select descripcion from tbl_terminales where id=" & ds.Tables(0).Rows(0).Item("serie").ToString & " and tipdoc='03'", 0)

            ' The supplier is identified by the company RUC with scheme 6. The trade name comes
            ' from ComEmpresa and the registration name from NomEmpresa. The CompanyID scheme is
            ' taken from ConstantesDE.Formatos.TDocEmpresa, and both addresses carry the fixed
            ' code 0001.
            NuevoInvoice.AccountingSupplierParty = New UblLarsen.Ubl2.Cac.SupplierPartyType With {.Party = New UblLarsen.Ubl2.Cac.PartyType With {.PartyIdentification = New UblLarsen.Ubl2.Cac.PartyIdentificationType() {New UblLarsen.Ubl2.Cac.PartyIdentificationType With {.ID = New UblLarsen.Ubl2.Udt.IdentifierType With {.schemeID = "6", .Value = FacturaTransferenciaGratuitaCompleta.RucEmpresa}}},
                        .PartyName = New UblLarsen.Ubl2.Cac.PartyNameType() {New UblLarsen.Ubl2.Cac.PartyNameType With {.Name = FacturaTransferenciaGratuitaCompleta.ComEmpresa}},
                        .PartyTaxScheme = New UblLarsen.Ubl2.Cac.PartyTaxSchemeType() {New UblLarsen.Ubl2.Cac.PartyTaxSchemeType With {.RegistrationName = FacturaTransferenciaGratuitaCompleta.NomEmpresa,
                                .CompanyID = New UblLarsen.Ubl2.Udt.IdentifierType With {.schemeID = ConstantesDE.Formatos.TDocEmpresa, .schemeName = "Documento de Identidad", .schemeAgencyName = "PE:SUNAT",
                                .schemeDataURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo06", .Value = FacturaTransferenciaGratuitaCompleta.RucEmpresa},
                                .TaxScheme = New UblLarsen.Ubl2.Cac.TaxSchemeType With {.ID = "-"},
                                .RegistrationAddress = New UblLarsen.Ubl2.Cac.AddressType With {.AddressTypeCode = "0001"}}},
                                    .PartyLegalEntity = New UblLarsen.Ubl2.Cac.PartyLegalEntityType() {New UblLarsen.Ubl2.Cac.PartyLegalEntityType With {.RegistrationName = FacturaTransferenciaGratuitaCompleta.NomEmpresa, .RegistrationAddress = New UblLarsen.Ubl2.Cac.AddressType With {.AddressTypeCode = "0001"}}}}}

            'NODO CLIENTE
            '///////////////////////////////////////////////////////////////////////
            Dim dscli As New DataSet, sdoc As String = ""
            ' The customer is looked up by matching tbl_clientes.ruc to the sale's id_cliente. If
            ' there is no exact single match, AccountingCustomerParty stays unset.
            dscli = BDTools.CargaDS("select * from tbl_clientes where ruc='" & SqlTexto(ds.Tables(0).Rows(0).Item("id_cliente").ToString) & "'")
            If dscli.Tables(0).Rows.Count = 1 Then
                ' The customer's id_tipdoc column is used as the identity scheme in both
                ' PartyTaxScheme and PartyIdentification, and its ruc column is the identifier
                ' value.
                NuevoInvoice.AccountingCustomerParty = New UblLarsen.Ubl2.Cac.CustomerPartyType With {.Party = New UblLarsen.Ubl2.Cac.PartyType With {
                        .PartyTaxScheme = New UblLarsen.Ubl2.Cac.PartyTaxSchemeType() {New UblLarsen.Ubl2.Cac.PartyTaxSchemeType With {.RegistrationName = dscli.Tables(0).Rows(0).Item("nombre").ToString,
                                .CompanyID = New UblLarsen.Ubl2.Udt.IdentifierType With {.schemeID = dscli.Tables(0).Rows(0).Item("id_tipdoc").ToString, .schemeName = "Documento de Identidad", .schemeAgencyName = "PE:SUNAT",
                                .schemeDataURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo06", .Value = dscli.Tables(0).Rows(0).Item("ruc").ToString},
                                .TaxScheme = New UblLarsen.Ubl2.Cac.TaxSchemeType With {.ID = "-"}}},
                        .PartyIdentification = New UblLarsen.Ubl2.Cac.PartyIdentificationType() {New UblLarsen.Ubl2.Cac.PartyIdentificationType With {.ID = New UblLarsen.Ubl2.Udt.IdentifierType With {.schemeID = dscli.Tables(0).Rows(0).Item("id_tipdoc").ToString,
                                .schemeName = "Documento de Identidad", .schemeAgencyName = "PE:SUNAT",
                                .schemeDataURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo06", .Value = dscli.Tables(0).Rows(0).Item("ruc").ToString}}},
                        .PartyLegalEntity = New UblLarsen.Ubl2.Cac.PartyLegalEntityType() {New UblLarsen.Ubl2.Cac.PartyLegalEntityType With {.RegistrationName = dscli.Tables(0).Rows(0).Item("nombre").ToString}}}}
            End If
            dscli.Dispose()

            'NODO DOCUMENTO GUIA REMISION
            If ConstantesDE.Formatos.GuiaDato.Length > 0 Then
                NuevoInvoice.DespatchDocumentReference = New UblLarsen.Ubl2.Cac.DocumentReferenceType() {New UblLarsen.Ubl2.Cac.DocumentReferenceType() With {.ID = ConstantesDE.Formatos.GuiaDato,
                    .DocumentTypeCode = New UblLarsen.Ubl2.Udt.CodeType With {.listAgencyName = "PE:SUNAT", .listName = "SUNAT:Identificador de guía relacionada",
                    .listURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo01", .Value = ConstantesDE.Formatos.GuiaCode}}}
            End If

            'NODO OTROS DOCUMENTOS RELACIONADOS
            '////////////////////////////////////////////////////////////////////////
            Dim Rel() As String
            Dim otroDoc As New List(Of UblLarsen.Ubl2.Cac.DocumentReferenceType),
                drel As UblLarsen.Ubl2.Cac.DocumentReferenceType

            ' Split breaks the text at every colon, so for a:b:c only b is used as the ID.
            Rel = ds.Tables(0).Rows(0).Item("comentarios").ToString.Split(":")
            ' The text after the first colon of comentarios (the order, "Pedido:001-000012")
            ' becomes the ID of a type 99 related document. Without a colon the ID is "Ninguno".
            otroDoc.Add(New UblLarsen.Ubl2.Cac.DocumentReferenceType() With {.ID = If(Rel.Length > 1, Rel(1), "Ninguno"), .DocumentTypeCode = New UblLarsen.Ubl2.Udt.CodeType With {.listAgencyName = "PE:SUNAT",
                                                .listName = "Documento Relacionado", .listURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo12", .Value = "99"}})

            ' pre and tdoc are shared by both advance loops below and keep their values from one
            ' row to the next. tdoc starts at 02.
            Dim pre As String = "", tdoc As String = "02", i1 As Integer = 0

            Dim dst1 As New DataSet
            ' For each applied advance of this sale, the nested SUBSTRING_INDEX keeps the part of
            ' b.corr before its first hyphen (15-2 gives 15) and matches it to tbl_anticipos.corr.
            ' The result is returned as td:Documento together with the applied amount. When
            ' nothing matches, doc is null and ToString gives an empty string.
            dst1 = BDTools.CargaDS("select (select concat(td,':',Documento) as doc from tbl_anticipos a where a.corr=SUBSTRING_INDEX(SUBSTRING_INDEX(b.corr, '-', 1), '-', -1)) doc, Monto from tbl_antiaplicados b where id_terminal=" & Serie & " and id_venta=" & Documento & " and TD='" & SqlTexto(Tipo) & "'")
            If dst1.Tables(0).Rows.Count > 0 Then
                For Each row As DataRow In dst1.Tables(0).Rows
                    i1 = i1 + 1
                    Dim dx = row.Item("doc").ToString.Split(":")
                    ' A 01 advance gets an F prefix and related type 02, so 01:45 gives F45. A 03
                    ' advance gets a B prefix and keeps 03 as its type. Any other td, including an
                    ' empty doc, leaves pre and tdoc as the previous row left them.
                    If dx(0) = "01" Then pre = "F" & dx(1) : tdoc = "02"

                    If dx(0) = "03" Then pre = "B" & dx(1) : tdoc = dx(0)

                    ' The prefixed document number is used both as the reference ID and as its
                    ' status code value. The issuer is the company itself, identified by its RUC
                    ' with scheme 6.
                    drel = New UblLarsen.Ubl2.Cac.DocumentReferenceType : drel.ID = pre
                    drel.DocumentStatusCode = New UblLarsen.Ubl2.Udt.CodeType With {.Value = pre, .listName = "Anticipo", .listAgencyName = "PE:SUNAT"}
                    drel.IssuerParty = New UblLarsen.Ubl2.Cac.PartyType With {.PartyIdentification = New UblLarsen.Ubl2.Cac.PartyIdentificationType() {New UblLarsen.Ubl2.Cac.PartyIdentificationType() With {.ID = New UblLarsen.Ubl2.Udt.IdentifierType With {.schemeID = "6",
                                        .schemeName = "Documento de Identidad", .schemeAgencyName = "PE:SUNAT", .schemeURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo06", .Value = FacturaTransferenciaGratuitaCompleta.RucEmpresa}}}}

                    drel.DocumentTypeCode = New UblLarsen.Ubl2.Udt.CodeType With {.listAgencyName = "PE:SUNAT",
                                                                                  .listName = "Documento Relacionado",
                                                                                  .listURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo12", .Value = tdoc}

                    otroDoc.Add(drel)

                Next
                ' Both branches assign the same list, so AdditionalDocumentReference always begins
                ' with the type 99 order entry, followed by one entry per applied advance.
                NuevoInvoice.AdditionalDocumentReference = otroDoc.ToArray
            Else
                NuevoInvoice.AdditionalDocumentReference = otroDoc.ToArray
            End If
            dst1.Dispose()

            'NODO CONDICIONES DE PAGO
            '/////////////////////////////////////////////////////////////////
            Dim condpag As Integer
            ' The payment condition id is read from the sale header. Conditions 1 and 11 produce a
            ' single cash term; any other id produces a credit term plus one installment.
            condpag = CInt(Conexion.BuscarDato("select id_condpago from tbl_ventah where TIPDOC='" & SqlTexto(Tipo) & "' " & " AND id_terminal=" & Serie & " and id_venta=" & Documento & "", 0))
            Dim ds0 As New DataSet
            ds0 = BDTools.CargaDS("select id,descripcion from tbl_condpago where id=" & condpag & "")
            If ds0.Tables(0).Rows.Count = 1 Then sdoc = ds0.Tables(0).Rows(0).Item(1).ToString
            ds0.Dispose()
            If condpag = 1 Or condpag = 11 Then
                NuevoInvoice.PaymentTerms = New UblLarsen.Ubl2.Cac.PaymentTermsType() {New UblLarsen.Ubl2.Cac.PaymentTermsType() With {.ID = "FormaPago",
                                    .PaymentMeansID = New UblLarsen.Ubl2.Udt.IdentifierType() {New UblLarsen.Ubl2.Udt.IdentifierType() With {.Value = "Contado"}},
                                    .Amount = New UblLarsen.Ubl2.Udt.AmountType() With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = CDec(Format(CDbl(ds.Tables(0).Rows(0).Item("Venta")), "###,##00.00"))}}}

            Else
                Dim FechaVenc As Date
                ' The credit branch reads the due date separately. The sale total is sent as the
                ' credit amount and again as the single installment Cuota001, with the date
                ' formatted as yyyy-MM-dd.
                FechaVenc = CDate(Conexion.BuscarDato("select FechaVenc from tbl_ventah where id_terminal=" & Serie & " and id_venta=" & Documento & " and tipdoc='" & SqlTexto(Tipo) & "'", 0))
                NuevoInvoice.PaymentTerms = New UblLarsen.Ubl2.Cac.PaymentTermsType() {New UblLarsen.Ubl2.Cac.PaymentTermsType() With {.ID = "FormaPago",
                                    .PaymentMeansID = New UblLarsen.Ubl2.Udt.IdentifierType() {New UblLarsen.Ubl2.Udt.IdentifierType() With {.Value = "Credito"}},
                                    .Amount = New UblLarsen.Ubl2.Udt.AmountType() With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = CDec(Format(CDbl(ds.Tables(0).Rows(0).Item("Venta")), "###,##00.00"))}},
                                    New UblLarsen.Ubl2.Cac.PaymentTermsType() With {.ID = "FormaPago",
                                    .PaymentMeansID = New UblLarsen.Ubl2.Udt.IdentifierType() {New UblLarsen.Ubl2.Udt.IdentifierType() With {.Value = "Cuota001"}},
                                    .PaymentDueDate = Format(FechaVenc, "yyyy-MM-dd"), .Amount = New UblLarsen.Ubl2.Udt.AmountType() With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = CDec(Format(CDbl(ds.Tables(0).Rows(0).Item("Venta")), "###,##00.00"))}}}
            End If

            ' NODO PREPAID PAYMENT (SI TIENE ANTICIPOS APLICADOS)
            '//////////////////////////////////////////////////////////////
            'a) verificamos si tiene anticipos aplicados
            'b) si tiene generamos el nodo respectivo en caso NO tenga lo omitimos 

            Dim dst As New DataSet
            ' This is the same advances query as above, run again to build payment entries.
            ' PrepaidPayment is set only when rows exist; otherwise it stays unset.
            dst = BDTools.CargaDS("select (select concat(td,':',Documento) as doc from tbl_anticipos a where a.corr=SUBSTRING_INDEX(SUBSTRING_INDEX(b.corr, '-', 1), '-', -1)) doc, Monto from tbl_antiaplicados b where id_terminal=" & Serie & " and id_venta=" & Documento & " and TD='" & SqlTexto(Tipo) & "'")
            If dst.Tables(0).Rows.Count > 0 Then
                ' The counters are reset so the prefix and type rules repeat exactly as in the
                ' related-document loop, with a fresh start at 02.
                i1 = 0 : pre = "" : tdoc = "02"
                Dim dpre As New List(Of UblLarsen.Ubl2.Cac.PaymentType), dp As UblLarsen.Ubl2.Cac.PaymentType

                For Each row As DataRow In dst.Tables(0).Rows
                    i1 = i1 + 1
                    Dim dx2 = row.Item("doc").ToString.Split(":")
                    If dx2(0) = "01" Then pre = "F" & dx2(1) : tdoc = "02"

                    If dx2(0) = "03" Then pre = "B" & dx2(1) : tdoc = dx2(0)

                    dp = New UblLarsen.Ubl2.Cac.PaymentType
                    ' Each payment is keyed by its prefixed document number, with the related type
                    ' as scheme. The applied monto is rounded to two decimals, and the company RUC
                    ' goes in InstructionID.
                    dp.ID = New UblLarsen.Ubl2.Udt.IdentifierType With {.schemeID = tdoc, .Value = pre}
                    dp.PaidAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = CDec(Format(row.Item("monto"), "###,##00.00"))}
                    dp.InstructionID = New UblLarsen.Ubl2.Udt.IdentifierType With {.schemeID = "6", .Value = FacturaTransferenciaGratuitaCompleta.RucEmpresa}
                    dpre.Add(dp)
                Next
                NuevoInvoice.PrepaidPayment = dpre.ToArray
            End If
            dst.Dispose()

            'CALCULAMOS LOS SUBTOTALES APLICABLES
            '///////////////////////////////////////////////////////////////////////////////////////
            SubTotal = 0
            ' Only free-transfer rows are summed, each rounded first, so 3 × 19.999 adds 60.00. A
            ' positive total is what switches on the zero-rated subtotal and the second tax total
            ' below.
            For Each row As DataRow In ds.Tables(0).Rows
                If row("flag").ToString = "B" Or row("flag").ToString = "R" Or row("flag").ToString = "V" Then SubTotal = SubTotal + CDbl(Format(row("cantidad") * row("precio"), "###,##00.00"))
            Next
            'montos gravados
            Dim oTaxSubTotal As UblLarsen.Ubl2.Cac.TaxSubtotalType
            oTaxSubTotal = New UblLarsen.Ubl2.Cac.TaxSubtotalType
            ' The taxed subtotal takes the header's subtotal and impuestos, with category S and
            ' tribute 1000 IGV/VAT. It is kept in oTaxSTGra before oTaxSubTotal is reused.
            oTaxSubTotal.TaxableAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = CDec(Format(CDbl(ds.Tables(0).Rows(0).Item("subtotal")), "###,##00.00"))}
            oTaxSubTotal.TaxAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = CDec(Format(CDbl(ds.Tables(0).Rows(0).Item("impuestos")), "###,##00.00"))}

            oTaxSubTotal.TaxCategory = New UblLarsen.Ubl2.Cac.TaxCategoryType With {.ID = New UblLarsen.Ubl2.Udt.IdentifierType With {.schemeID = "UN/ECE 5305", .schemeName = "Tax Category Identifier",
                                                .schemeAgencyName = "United Nations Economic Commission for Europe", .Value = "S"},
                                                    .TaxScheme = New UblLarsen.Ubl2.Cac.TaxSchemeType With {.ID = New UblLarsen.Ubl2.Udt.IdentifierType With {.schemeID = "UN/ECE 5153", .schemeAgencyID = "6",
                                                        .Value = "1000"}, .Name = "IGV", .TaxTypeCode = "VAT"}}
            Dim oTaxSTGra, oTaxSTntas As UblLarsen.Ubl2.Cac.TaxSubtotalType
            oTaxSTGra = oTaxSubTotal
            'montos inafectos o gratuitos
            If SubTotal > 0 Then
                Dim sumant As Double
                ' The free-transfer sum is treated as tax-inclusive and divided by 1 +
                ' FactorIGV/100. With SubTotal 118 and FactorIGV 18, the taxable amount is 100.00
                ' and the notional tax on the next line is 18.00, under category Z with tribute
                ' 9996 GRA/FRE.
                sumant = SubTotal / ((Conexion.FactorIGV / 100) + 1)

                oTaxSubTotal = New UblLarsen.Ubl2.Cac.TaxSubtotalType
                oTaxSubTotal.TaxableAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = CDec(Format(sumant, "###,##00.00"))}
                oTaxSubTotal.TaxAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = CDec(Format(sumant * (Conexion.FactorIGV / 100), "###,##00.00"))}

                oTaxSubTotal.TaxCategory = New UblLarsen.Ubl2.Cac.TaxCategoryType With {.ID = New UblLarsen.Ubl2.Udt.IdentifierType With {.schemeID = "UN/ECE 5305", .schemeName = "Tax Category Identifier",
                                                .schemeAgencyName = "United Nations Economic Commission for Europe", .Value = "Z"},
                                                    .TaxScheme = New UblLarsen.Ubl2.Cac.TaxSchemeType With {.ID = New UblLarsen.Ubl2.Udt.IdentifierType With {.schemeID = "UN/ECE 5153", .schemeAgencyID = "6",
                                                        .Value = "9996"}, .Name = "GRA", .TaxTypeCode = "FRE"}}
                ' oTaxSTntas is assigned only inside this branch, which matches its only use below
                ' under the same SubTotal > 0 test.
                oTaxSTntas = oTaxSubTotal
            End If

            'Total impuestos
            Dim oTaxTotal As UblLarsen.Ubl2.Cac.TaxTotalType
            oTaxTotal = New UblLarsen.Ubl2.Cac.TaxTotalType
            oTaxTotal.TaxAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = CDec(Format(CDbl(ds.Tables(0).Rows(0).Item("impuestos")), "###,##00.00"))}
            ' By default there is one tax total holding only the taxed subtotal. When free rows
            ' exist, it is replaced by a total holding both subtotals. In both cases the total
            ' TaxAmount is the header's impuestos, not the sum of the subtotals.
            oTaxTotal.TaxSubtotal = New UblLarsen.Ubl2.Cac.TaxSubtotalType() {oTaxSTGra}

            NuevoInvoice.TaxTotal = New UblLarsen.Ubl2.Cac.TaxTotalType() {oTaxTotal}
            If SubTotal > 0 Then
                'ingresamos el grupo de inafectadas o exoneradas      
                oTaxTotal = New UblLarsen.Ubl2.Cac.TaxTotalType
                oTaxTotal.TaxAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = CDec(Format(CDbl(ds.Tables(0).Rows(0).Item("impuestos")), "###,##00.00"))}
                oTaxTotal.TaxSubtotal = New UblLarsen.Ubl2.Cac.TaxSubtotalType() {oTaxSTGra, oTaxSTntas}

                NuevoInvoice.TaxTotal = New UblLarsen.Ubl2.Cac.TaxTotalType() {oTaxTotal}
            End If

            'CONSTRUIMOS LA CABECERA MONETARIA
            NuevoInvoice.LegalMonetaryTotal = New UblLarsen.Ubl2.Cac.MonetaryTotalType With {.TaxExclusiveAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = CDec(Format(CDbl(ds.Tables(0).Rows(0).Item("subtotal")), "###,##00.00"))},
                        .TaxInclusiveAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = CDec(Format(CDbl(ds.Tables(0).Rows(0).Item("venta")), "###,##00.00"))},
                        .LineExtensionAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = CDec(Format(CDbl(ds.Tables(0).Rows(0).Item("subtotal")), "###,##00.00"))},
                        .AllowanceTotalAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = CDec(Format(CDbl(0), "###,##00.00"))},
                        .PrepaidAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = CDec(Format(CDbl(ds.Tables(0).Rows(0).Item("anticipos")), "###,##00.00"))},
                        .PayableAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = CDec(Format(CDbl(ds.Tables(0).Rows(0).Item("venta")), "###,##00.00"))}}

            'AGREGAMOS EL DETALLE DE LA FACTURA ELECTRONICA
            '/////////////////////////////////////////////////////////////////////////////////////////
            Dim nroLinea As Integer = 0, tafe As String = "10", tafa As String = "01", codaf As String = "1000", gravado As String = "IGV"
            Dim vfor As String = "VAT", vaf As String = "S", iuni As Double = 0
            Dim il As UblLarsen.Ubl2.Cac.InvoiceLineType, n4 As String, lineas As New List(Of UblLarsen.Ubl2.Cac.InvoiceLineType)
            ' The line count includes every detail row, P rows as well as free-transfer rows,
            ' which matches the one line added per row below.
            NuevoInvoice.LineCountNumeric = ds.Tables(0).Rows.Count
            For Each row2 As DataRow In ds.Tables(0).Rows
                ' Rows flagged B, R or V are free transfers: code 31, category Z, tribute GRA/FRE
                ' and a unit price of 0. Every other flag is taxed: code 10, category S,
                ' tribute IGV/VAT. Both take the price rounded to two decimals as alternative price.
                If row2("flag").ToString = "B" Or row2("flag").ToString = "R" Or row2("flag").ToString = "V" Then tafe = "31" : gravado = "GRA" : vfor = "FRE" : vaf = "Z" : iuni = CDbl(Format(row2.Item("precio"), "###,##00.00")) Else tafe = "10" : gravado = "IGV" : vfor = "VAT" : vaf = "S" : iuni = CDbl(Format(row2.Item("precio"), "###,##00.00"))
                ' The price type follows the affectation code: 02 for free lines and 01 for taxed
                ' ones. That in turn selects tribute code 9996 or 1000.
                If tafe = "31" Then tafa = "02" Else tafa = "01"
                If tafa = "01" Then codaf = "1000" Else codaf = "9996"
                nroLinea = nroLinea + 1
                Dim monv As Double
                ' monv is the unit price without IGV. With precio 59 and FactorIGV 18, monv is
                ' 50.00. Free lines get 0: their value goes in the alternative price.
                monv = If(tafe = "31", 0, row2("precio") / ((Conexion.FactorIGV / 100) + 1))
                ' The unit code is the sunat column of tbl_umedida for the row's unit
                ' abbreviation. If there is no match or the value is null, ifnull returns a single
                ' space.
                n4 = Conexion.BuscarDato("select ifnull((select sunat from tbl_umedida where abreviatura='" & SqlTexto(row2("umedida").ToString) & "'),' ')", 0)
                il = New UblLarsen.Ubl2.Cac.InvoiceLineType()
                ' Line IDs run from 1 in the order set by the detail query, so P rows are numbered
                ' first.
                il.ID = nroLinea
                il.InvoicedQuantity = New UblLarsen.Ubl2.Udt.QuantityType With {.unitCode = n4, .Value = CDec(Format(row2.Item("cantidad"), "###,##00.00"))}
                ' The row's subtot value is used both as the line extension amount and as the
                ' line's taxable amount, and impuest is the line tax. Percent is set to FactorIGV
                ' even on free lines.
                il.LineExtensionAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = CDec(Format(row2.Item("subtot"), "###,##00.00"))}

                'INGRESAMOS EL PRECIO UNITARIO
                il.PricingReference = New UblLarsen.Ubl2.Cac.PricingReferenceType
                ' The alternative price is the rounded list price for every row. Its type code
                ' tells taxed lines (01) apart from free ones (02).
                il.PricingReference.AlternativeConditionPrice = New UblLarsen.Ubl2.Cac.PriceType() {New UblLarsen.Ubl2.Cac.PriceType() With {.PriceAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = iuni}, .PriceTypeCode = tafa}}

                'INGRESAMOS EL MONTO DE LA LINEA
                il.TaxTotal = New UblLarsen.Ubl2.Cac.TaxTotalType() {New UblLarsen.Ubl2.Cac.TaxTotalType() With {.TaxAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = CDec(Format(row2.Item("impuest"), "###,##00.00"))},
                            .TaxSubtotal = New UblLarsen.Ubl2.Cac.TaxSubtotalType() {New UblLarsen.Ubl2.Cac.TaxSubtotalType() With {.TaxAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = CDec(Format(row2.Item("impuest"), "###,##00.00"))},
                            .TaxableAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = CDec(Format(row2.Item("Subtot"), "###,##00.00"))}, .Percent = CDec(Conexion.FactorIGV),
                            .TaxCategory = New UblLarsen.Ubl2.Cac.TaxCategoryType With {.ID = New UblLarsen.Ubl2.Udt.IdentifierType With {.schemeID = "UN/ECE 5305", .schemeName = "Tax Category Identifier",
                                                .schemeAgencyName = "United Nations Economic Commission for Europe", .Value = vaf}, .TaxExemptionReasonCode = New UblLarsen.Ubl2.Udt.CodeType With {.listAgencyName = "PE:SUNAT",
                                .listName = "Afectacion del IGV", .listURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo07", .Value = tafe}, .Percent = CDec(Conexion.FactorIGV),
                            .TaxScheme = New UblLarsen.Ubl2.Cac.TaxSchemeType With {.ID = New UblLarsen.Ubl2.Udt.IdentifierType With {.schemeID = "UN/ECE 5153", .schemeName = "Codigo de tributos",
                                .schemeAgencyName = "PE:SUNAT", .Value = codaf}, .Name = gravado, .TaxTypeCode = vfor}}}}}}

                'INGRESAMOS LA DESCRIPCION DEL ARTICULO
                il.Item = New UblLarsen.Ubl2.Cac.ItemType With {.Description = New UblLarsen.Ubl2.Udt.TextType() {New UblLarsen.Ubl2.Udt.TextType() With {.Value = row2.Item("descripcion").ToString.Trim}}}

                'INGRESAMOS EL PRECIO DE LA UNIDAD
                il.Price = New UblLarsen.Ubl2.Cac.PriceType With {.PriceAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = CDec(Format(CDbl(monv), "###,##00.00"))}}

                lineas.Add(il)
            Next
            ' The lines are attached in query order, and the finished invoice is returned unsigned
            ' apart from the empty Signature placeholder in the extension.
            NuevoInvoice.InvoiceLine = lineas.ToArray
            Return NuevoInvoice
        Else
            Return Nothing
        End If

    End Function


End Module
