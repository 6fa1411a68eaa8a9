' Builds a UBL 2.1 debit note object from the sales database for one document, identified by type,
' series and number. It returns Nothing when that document has no detail rows. XMLInvoiceDataND
' first copies company data into shared fields of FacturaTransferenciaGratuitaCompleta and later
' sets its IsoMOneda field. The issuer party, the signature reference and every currency code read
' those fields, so they must be filled before any amount is built. Header values, totals,
' customer, payment terms and the referenced original document all come from the first row of
' vw_detalleventa, and each row then becomes one debit note line.
Imports UblLarsen.Ubl2

Module NDebito

    Public Function XMLInvoiceDataND(ByVal Tipo As String, Serie As Integer, Documento As Integer, TDO As String) As UblLarsen.Ubl2.DebitNoteType

        'DATOS DE LA COMPAÑIA
        Dim dt As New DataSet
        ' Company columns are read by position (0 RUC, 1 legal name, 2 and 3 address, 4 commercial
        ' name, 5 email, 6 phone), so reordering the columns of TBL_EMPRESA changes what lands in
        ' each field.
        dt = BDTools.CargaDS("SELECT * FROM TBL_EMPRESA")

        ' The fields are filled only when exactly one company row exists; with zero or several
        ' rows they keep whatever values an earlier call left in them.
        If dt.Tables(0).Rows.Count = 1 Then
            FacturaTransferenciaGratuitaCompleta.NomEmpresa = dt.Tables(0).Rows(0).Item(1).ToString
            FacturaTransferenciaGratuitaCompleta.RucEmpresa = dt.Tables(0).Rows(0).Item(0).ToString
            FacturaTransferenciaGratuitaCompleta.DirEmpresa = dt.Tables(0).Rows(0).Item(2).ToString & " " & dt.Tables(0).Rows(0).Item(3).ToString
            FacturaTransferenciaGratuitaCompleta.ComEmpresa = dt.Tables(0).Rows(0).Item(4).ToString
            FacturaTransferenciaGratuitaCompleta.TelEmpresa = dt.Tables(0).Rows(0).Item(6).ToString
            FacturaTransferenciaGratuitaCompleta.EmailEmpresa = dt.Tables(0).Rows(0).Item(5).ToString
            FacturaTransferenciaGratuitaCompleta.EmisionElectronica = dt.Tables(0).Rows(0).Item("Electronica").ToString
            FacturaTransferenciaGratuitaCompleta.CPosEmpresa = dt.Tables(0).Rows(0).Item("codpost").ToString
            FacturaTransferenciaGratuitaCompleta.NumDirEmpresa = dt.Tables(0).Rows(0).Item("numdir").ToString
            ' This overwrites the email taken by position from column 5, so the column named email
            ' is the one that sticks.
            FacturaTransferenciaGratuitaCompleta.EmailEmpresa = dt.Tables(0).Rows(0).Item("email").ToString
        End If
        dt.Dispose()

        Dim dv As New DataSet
        Dim cad As String
        ' Only rows flagged P, B, R or V are taken. The CASE sorts P as A, so P rows come first
        ' and then B, R and V in alphabetical order, each group ordered by SECU_PADRE and
        ' secuencia. This order fixes the line numbers given later.
        cad = "select * from vw_detalleventa where tipdoc='" & EscapaSql(Tipo) & "' and serie=" & Serie & " and documento=" & Documento & " AND flag in('P','B','R','V') ORDER BY CASE WHEN FLAG='P' THEN 'A' ELSE FLAG END ASC, SECU_PADRE,secuencia"
        dv = BDTools.CargaDS(cad)

        ' An empty result returns Nothing, so callers must check for it before serializing.
        If dv.Tables(0).Rows.Count > 0 Then
            Dim Invoice As New UblLarsen.Ubl2.DebitNoteType

            With Invoice
                'obtener datos
                Dim Moneda As String = "", Simbolo As String = ""

                Dim Venta As Double
                ' Every header value below is read only from row 0, so the view is expected to
                ' repeat the document header columns on each detail row.
                Venta = CDbl(dv.Tables(0).Rows(0).Item("Venta"))

                Select Case dv.Tables(0).Rows(0).Item("moneda")
                    Case 1
                        Moneda = "SOLES"
                        Simbolo = "S/"
                    Case TipoCambioService.MONEDA_DOLAR
                        Moneda = "DOLARES AMERICANOS"
                        Simbolo = "USD"
                End Select

                Dim strsoles As String
                ' The total is passed to Enletras as plain text with two decimals and no grouping,
                ' e.g. 1250.5 becomes "1250.50"; a trailing space is appended to the returned
                ' words.
                strsoles = MoneyToText.Enletras(Format(Venta, "#######0.00")) & " "
                ' An empty ds:Signature element with Id Drimer is parsed by ToolsDE.GetElement and
                ' placed as the content of the single UBL extension.
                Dim mSignature = "<ds:Signature Id=""Drimer"" xmlns:ds=""http://www.w3.org/2000/09/xmldsig#"">
                                        </ds:Signature>"

                .UBLVersionID = "2.1"
                ' CustomizationID carries version 2.0 under the PE:SUNAT agency, while
                ' UBLVersionID stays 2.1.
                .CustomizationID = New UblLarsen.Ubl2.Udt.IdentifierType With {.schemeAgencyName = "PE:SUNAT", .Value = "2.0"}
                ' Firma del Firmante
                .UBLExtensions = {New UblLarsen.Ubl2.Ext.UBLExtensionType() With {.ExtensionContent = ToolsDE.GetElement(mSignature)}}
                Dim serieDato As String
                ' The number joins TDO with the series padded to 3 digits and the document padded
                ' to 7; TDO "F", Serie 1, Documento 45 gives "F001-0000045".
                serieDato = TDO & Serie.ToString.PadLeft(3, "0"c) & "-" & Documento.ToString.PadLeft(7, "0"c)
                .ID = serieDato

                Dim IsDateNow = CDate(dv.Tables(0).Rows(0).Item("fecha"))
                Dim isYear = IsDateNow.Year
                Dim isMonth = IsDateNow.Month
                Dim isDay = IsDateNow.Day
                ' Only the date part of fecha is kept, so any time stored with the sale is
                ' dropped.
                .IssueDate = New Date(isYear, isMonth, isDay)
                ' The issue time is the current clock time when the object is built, not a time
                ' taken from the sale record.
                Dim horaAct = Format(CDate(Now.TimeOfDay.ToString), "HH:mm:ss")
                .IssueTime = horaAct


                Dim direComprobante As String = BuscarDato("select descripcion from tbl_terminales where id=" & dv.Tables(0).Rows(0).Item("serie").ToString & " and tipdoc='03'", 0)

                ' The single note holds the amount in words, tagged with locale ID 1000.
                .Note = {New UblLarsen.Ubl2.Udt.TextType() With {.Value = strsoles, .languageLocaleID = "1000"}}
                ' Only moneda 1 maps to PEN; any other value, including one that matches neither
                ' case above, is written as USD.
                If dv.Tables(0).Rows(0).Item("moneda") = 1 Then
                    FacturaTransferenciaGratuitaCompleta.IsoMOneda = "PEN"
                Else
                    FacturaTransferenciaGratuitaCompleta.IsoMOneda = "USD"
                End If

                .DocumentCurrencyCode = New UblLarsen.Ubl2.Udt.CodeType With {.Value = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .listID = "ISO 4217 Alpha", .listName = "Currency", .listAgencyName = "United Nations Economic Commission for Europe"}

                Dim resulta As String = ""
                ' comentarios is expected to hold the original document and motive as
                ' "SERIE-NUMBER:MOTIVE:DESCRIPTION". Colons become dashes before splitting, so
                ' "F001-123:1:Intereses" splits into F001, 123, 1 and Intereses. Fewer than four
                ' pieces makes the index reads below fail.
                Dim vertexto() = dv.Tables(0).Rows(0).Item("comentarios").ToString.Replace(":", "-").Split("-")
                resulta = vertexto(0).ToString()
                Dim texto() = dv.Tables(0).Rows(0).Item("comentarios").ToString.Split(":")
                Dim letra As String
                ' letra is the text before the first colon, "F001-123" in the example, and it
                ' becomes both the discrepancy ReferenceID and the billing reference ID. With no
                ' colon it is the whole comment.
                letra = New String(texto(0).ToArray())
                Dim motivold As String
                ' The motive code is left-padded to two digits, so "1" becomes "01". The
                ' description is only the fourth piece, so any text after a further dash or colon
                ' is not used.
                motivold = vertexto(2).ToString.PadLeft(2, "0")
                Dim descripmotivo As String
                descripmotivo = vertexto(3).ToString()
                Dim tipodocmodifica As String
                tipodocmodifica = "01"
                ' A series starting with F marks the modified document as type 01; any other first
                ' letter gives 03.
                If Left(resulta, 1) = "F" Then
                    tipodocmodifica = "01"
                Else
                    tipodocmodifica = "03"
                End If


                ' These observations come from the first row and are appended to the description
                ' of every line built in the loop.
                Dim observacionesND As String = dv.Tables(0).Rows(0).Item("observaciones").ToString()

                '<fac:DiscrepancyResponse>
                .DiscrepancyResponse = {New UblLarsen.Ubl2.Cac.ResponseType() With {.ReferenceID = letra,
                                                                                    .ResponseCode = motivold.PadLeft(2, "0"c),
                                                                                    .Description = {New UblLarsen.Ubl2.Udt.TextType() With {.Value = descripmotivo}}}}
                '        <fac:BillingReference>
                .BillingReference = {New UblLarsen.Ubl2.Cac.BillingReferenceType() With {
                                                 .InvoiceDocumentReference = New UblLarsen.Ubl2.Cac.DocumentReferenceType() With {
                                                                        .ID = letra, .DocumentTypeCode = tipodocmodifica}}}

                ' The signature block built next uses ID Signature plus the company RUC, and its
                ' attachment URI is that same ID prefixed with #. Both depend on RucEmpresa having
                ' been loaded at the start.
                Dim cadenaCliente As String = ""
                Dim tidoDocClie As String = "02"
                Dim CantidadCabe As Integer = 0
                Dim ref1 As String = ""

                '------------- firma digital ----------------

                .Signature = {New UblLarsen.Ubl2.Cac.SignatureType() With {
.ID = "Signature" & FacturaTransferenciaGratuitaCompleta.RucEmpresa,
.SignatoryParty = New UblLarsen.Ubl2.Cac.PartyType() With {
    .PartyIdentification = {New UblLarsen.Ubl2.Cac.PartyIdentificationType With {.ID = FacturaTransferenciaGratuitaCompleta.RucEmpresa}},
    .PartyName = {New UblLarsen.Ubl2.Cac.PartyNameType() With {.Name = FacturaTransferenciaGratuitaCompleta.NomEmpresa}}
    },
.DigitalSignatureAttachment = New UblLarsen.Ubl2.Cac.AttachmentType() With {
    .ExternalReference = New UblLarsen.Ubl2.Cac.ExternalReferenceType() With {
        .URI = "#" + "Signature" & FacturaTransferenciaGratuitaCompleta.RucEmpresa
        }
    }
}}

                ' The supplier party that follows uses the commercial name as party name and the
                ' legal name as registration name. It identifies the company by RUC with scheme 6
                ' and declares establishment code 0000.
                Dim direComprobanteEmisor As String = BuscarDato("select Direccion from tbl_terminales where id=" & dv.Tables(0).Rows(0).Item("serie").ToString & " and tipdoc='03'", 0)

                '*************** DATOS DE LA EMPRESA EMISORA ******************
                '<cac:AccountingSupplierParty>
                .AccountingSupplierParty = New UblLarsen.Ubl2.Cac.SupplierPartyType() With {
            .Party = New UblLarsen.Ubl2.Cac.PartyType() With {
                .PartyIdentification = {New UblLarsen.Ubl2.Cac.PartyIdentificationType() With {.ID = New UblLarsen.Ubl2.Udt.IdentifierType() With {.schemeID = "6", .Value = FacturaTransferenciaGratuitaCompleta.RucEmpresa}}},
                .PartyName = {New UblLarsen.Ubl2.Cac.PartyNameType() With {.Name = FacturaTransferenciaGratuitaCompleta.ComEmpresa}},
                .PartyTaxScheme = {New UblLarsen.Ubl2.Cac.PartyTaxSchemeType() With {.RegistrationName = FacturaTransferenciaGratuitaCompleta.NomEmpresa,
                                               .CompanyID = New UblLarsen.Ubl2.Udt.IdentifierType() With {
                                                                .schemeID = ConstantesDE.Formatos.TDocEmpresa,
                                                                .schemeName = "Documento de Identidad",
                                                                .schemeAgencyName = "PE:SUNAT",
                                                                .schemeDataURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo06",
                                                                .Value = FacturaTransferenciaGratuitaCompleta.RucEmpresa},
                                               .TaxScheme = New UblLarsen.Ubl2.Cac.TaxSchemeType() With {.ID = "-"},
                                               .RegistrationAddress = New UblLarsen.Ubl2.Cac.AddressType() With {.AddressTypeCode = New UblLarsen.Ubl2.Udt.CodeType() With {.listAgencyName = "PE:SUNAT", .listName = "Establecimientos anexos", .Value = "0000"}}}},
                .PartyLegalEntity = {New UblLarsen.Ubl2.Cac.PartyLegalEntityType() With {.RegistrationName = FacturaTransferenciaGratuitaCompleta.NomEmpresa, .RegistrationAddress = New UblLarsen.Ubl2.Cac.AddressType() With {.AddressTypeCode = New UblLarsen.Ubl2.Udt.CodeType() With {.listAgencyName = "PE:SUNAT", .listName = "Establecimientos anexos", .Value = "0000"}}}}
}}
                ''*************** DATOS DE CLIENTE ***************

                '<cac:AccountingCustomerParty>
                Dim dr As New DataSet
                Dim tipopago As String = ""
                ' The customer is looked up by matching id_cliente from the sale against the ruc
                ' column of tbl_clientes.
                dr = BDTools.CargaDS("select * from tbl_clientes where ruc='" & EscapaSql(dv.Tables(0).Rows(0).Item("id_cliente").ToString) & "'")

                ' The customer party is set only when exactly one client row matches; with none or
                ' several, AccountingCustomerParty is left unset.
                If dr.Tables(0).Rows.Count = 1 Then
                    .AccountingCustomerParty = New UblLarsen.Ubl2.Cac.CustomerPartyType() With {
                .Party = New UblLarsen.Ubl2.Cac.PartyType() With {
                    .PartyTaxScheme = {New UblLarsen.Ubl2.Cac.PartyTaxSchemeType() With {.RegistrationName = dr.Tables(0).Rows(0).Item("nombre").ToString,
                                                   .CompanyID = New UblLarsen.Ubl2.Udt.IdentifierType() With {
                                                                    .schemeID = dr.Tables(0).Rows(0).Item("id_tipdoc").ToString,
                                                                    .schemeName = "Documento de Identidad",
                                                                    .schemeAgencyName = "PE:SUNAT",
                                                                    .schemeDataURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo06",
                                                                    .Value = dr.Tables(0).Rows(0).Item("ruc").ToString},
                                                   .TaxScheme = New UblLarsen.Ubl2.Cac.TaxSchemeType() With {.ID = "-"}}},
                    .PartyIdentification = {New UblLarsen.Ubl2.Cac.PartyIdentificationType() With {.ID = New UblLarsen.Ubl2.Udt.IdentifierType() With {.schemeID = dr.Tables(0).Rows(0).Item("id_tipdoc").ToString, .schemeName = "Documento de Identidad", .schemeAgencyName = "PE:SUNAT", .schemeDataURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo06", .Value = dr.Tables(0).Rows(0).Item("ruc").ToString}}},
                    .PartyLegalEntity = {New UblLarsen.Ubl2.Cac.PartyLegalEntityType() With {.RegistrationName = dr.Tables(0).Rows(0).Item("nombre").ToString}}}}
                End If
                dr.Dispose()


                Dim ConPago As New DataSet
                ' id_condpago is placed in the query unquoted, so it must be numeric text.
                ConPago = BDTools.CargaDS("SELECT descripcion FROM tbl_condpago WHERE id=" & dv.Tables(0).Rows(0).Item("id_condpago").ToString & "")

                If ConPago.Tables(0).Rows.Count = 1 Then
                    ' The description is trimmed and upper-cased so the comparison below does not
                    ' depend on spacing or case. When no row is found, tipopago stays empty.
                    tipopago = ConPago.Tables(0).Rows(0).Item(0).ToString.Trim.ToUpper
                End If
                ConPago.Dispose()

                ' Only CONTADO and CONTRA ENTREGA are written as they stand. Everything else,
                ' including an empty tipopago, is declared as CREDITO with the full sale total as
                ' the amount.
                If tipopago = "CONTADO" Or tipopago = "CONTRA ENTREGA" Then
                    .PaymentTerms = {New UblLarsen.Ubl2.Cac.PaymentTermsType() With {.ID = "FormaPago", .PaymentMeansID = {New UblLarsen.Ubl2.Udt.IdentifierType With {.Value = tipopago}}}}
                Else
                    ' Amounts use the pattern ###,##00.00, which keeps at least two integer digits
                    ' and group separators: 5.5 gives "05.50" and 1234.5 gives "1,234.50" under
                    ' comma-grouping, point-decimal culture settings.
                    .PaymentTerms = {New UblLarsen.Ubl2.Cac.PaymentTermsType() With {.ID = "FormaPago", .PaymentMeansID = {New UblLarsen.Ubl2.Udt.IdentifierType With {.Value = "CREDITO"}}, .Amount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = Format(CDbl(dv.Tables(0).Rows(0).Item("venta")), "###,##00.00")}}}
                End If


                Dim TotalIGV As UblLarsen.Ubl2.Cac.TaxSubtotalType = Nothing

                Dim IGVfila As New UblLarsen.Ubl2.Cac.TaxSubtotalType

                With IGVfila
                    ' The document-level subtotal takes subtotal as the taxable base and impuestos
                    ' as the tax, all under the standard category S and scheme 1000 named IGV.
                    .TaxableAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = Format(CDbl(dv.Tables(0).Rows(0).Item("subtotal")), "###,##00.00")}
                    .TaxAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = Format(CDbl(dv.Tables(0).Rows(0).Item("impuestos")), "###,##00.00")}
                    .TaxCategory = New UblLarsen.Ubl2.Cac.TaxCategoryType() With {.ID = New UblLarsen.Ubl2.Udt.IdentifierType With {
                                                                                  .schemeID = "UN/ECE 5305",
                                                                                  .schemeName = "Tax Category Identifier",
                                                                                  .schemeAgencyName = "United Nations Economic Commission for Europe",
                                                                                  .Value = "S"},
                                                                                     .TaxScheme = New UblLarsen.Ubl2.Cac.TaxSchemeType() With {.ID = New UblLarsen.Ubl2.Udt.IdentifierType With {.schemeID = "UN/ECE 5153", .schemeAgencyID = "6", .Value = "1000"},
                                                                                                                                               .Name = "IGV",
                                                                                                                                               .TaxTypeCode = "VAT"}}
                    ' TotalIGV is the same object as IGVfila. The header TaxTotal wraps this
                    ' single subtotal and repeats impuestos as the total tax.
                    TotalIGV = IGVfila
                End With

                '    '----  total impuestos IGV  ----
                .TaxTotal = {New UblLarsen.Ubl2.Cac.TaxTotalType() With {.TaxAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = Format(CDbl(dv.Tables(0).Rows(0).Item("impuestos")), "###,##00.00")},
        .TaxSubtotal = {TotalIGV}
    }}

                'TOTALES
                Dim Avencer As Double = 0.00

                ' The payable amount is the sale total venta, while the tax-exclusive and
                ' line-extension amounts are subtotal.
                Avencer = CDbl(dv.Tables(0).Rows(0).Item("venta"))

                ' Allowance and prepaid amounts are fixed at zero, which the amount pattern
                ' renders as "00.00".
                .RequestedMonetaryTotal = New UblLarsen.Ubl2.Cac.MonetaryTotalType() With {
                                              .TaxExclusiveAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = Format(CDbl(dv.Tables(0).Rows(0).Item("subtotal")), "###,##00.00")},
                                              .LineExtensionAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = Format(CDbl(dv.Tables(0).Rows(0).Item("subtotal")), "###,##00.00")},
                                              .AllowanceTotalAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = Format(0.0, "###,##00.00")},
                                              .PrepaidAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = Format(0.0, "###,##00.00")},
                                                 .PayableAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = Format(Avencer, "###,##00.00")}
                                                 }


                Dim cant As Integer = 0
                ' These defaults are reassigned or recomputed on each loop pass before use.
                Dim TipoPrecio As String = "01"
                Dim TipCodigoIGV As String = "10"
                Dim CodigoIGV As String = "1000"
                Dim NombreIGV As String = "IGV"
                Dim CodigoIGVRub As String = "VAT"
                Dim CodigoIGVC As String = "S"
                Dim PrecioIGV As Double = 0.00


                .LineCountNumeric = dv.Tables(0).Rows.Count

                Dim lineas As List(Of UblLarsen.Ubl2.Cac.DebitNoteLineType) = New List(Of UblLarsen.Ubl2.Cac.DebitNoteLineType)()
                ' The line count equals the number of detail rows returned, matching the number of
                ' lines the loop adds.
                .LineCountNumeric = dv.Tables(0).Rows.Count
                For Each dr1 In dv.Tables(0).Rows

                    ' The affectation code is reset to 10 on every row. The selects below
                    ' therefore always yield price type 01 and tax scheme 1000 as the code stands.
                    TipCodigoIGV = "10"
                    CodigoIGVC = "S"
                    CodigoIGVRub = "VAT"
                    NombreIGV = "IGV"
                    ' The reference price is precio divided by cantidad, times a fixed 1.18,
                    ' rounded to two decimals through the format. Precio 100 with cantidad 4 gives
                    ' 25 × 1.18 = 29.50.
                    PrecioIGV = Format((dr1!precio / dr1!cantidad) * 1.18, "###,##00.00")

                    '                    'determinando la igv
                    Select Case TipCodigoIGV
                        Case "31"
                            TipoPrecio = "02"
                        Case Else
                            TipoPrecio = "01"
                    End Select
                    Select Case TipoPrecio
                        Case "01"
                            CodigoIGV = "1000"
                        Case Else
                            CodigoIGV = "9996"
                    End Select

                    Dim linea As New UblLarsen.Ubl2.Cac.DebitNoteLineType()
                    cant += 1
                    ' The unit code comes from the sunat column of tbl_umedida for the row's
                    ' abbreviation; ifnull yields a single space when no unit matches.
                    Dim codigoMedida = BuscarDato("select ifnull((select sunat from tbl_umedida where abreviatura='" & EscapaSql(dr1!umedida.ToString) & "'),' ')", 0)
                    ' Lines are numbered from 1 in the order fixed by the ORDER BY clause of the
                    ' detail query.
                    linea.ID = cant
                    linea.DebitedQuantity = New Udt.QuantityType() With {.unitCode = codigoMedida, .Value = Format(dr1!cantidad, "###,##00.00")}
                    ' The line amount is the row's subtot, which is also the taxable base in the
                    ' line tax below.
                    linea.LineExtensionAmount = New UblLarsen.Ubl2.Udt.AmountType() With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = Format(dr1!subtot, "###,##00.00")}

                    ' The alternative condition price carries the tax-inclusive unit price
                    ' computed above, with the price type code chosen by the select.
                    linea.PricingReference = New Cac.PricingReferenceType() With {.AlternativeConditionPrice = {New Cac.PriceType() With {.PriceAmount = New Udt.AmountType() With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = PrecioIGV}, .PriceTypeCode = TipoPrecio}}}

                    ' The line tax repeats impuest as both the total and the subtotal tax. The
                    ' percent is taken from Conexion.FactorIGV and set on both the subtotal and
                    ' its category, and the exemption reason uses the affectation code.
                    linea.TaxTotal = {New UblLarsen.Ubl2.Cac.TaxTotalType() With {.TaxAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = Format(dr1!impuest, "###,##00.00")},
        .TaxSubtotal = {New UblLarsen.Ubl2.Cac.TaxSubtotalType() With {.TaxAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = Format(dr1!impuest, "###,##00.00")},
                                                                       .TaxableAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = Format(dr1!subtot, "###,##00.00")},
                                                                       .Percent = Conexion.FactorIGV,
                                                                       .TaxCategory = New UblLarsen.Ubl2.Cac.TaxCategoryType() With {.ID = New UblLarsen.Ubl2.Udt.IdentifierType With {.schemeID = "UN/ECE 5305", .schemeName = "Codigo de tributos", .schemeAgencyName = "PE:SUNAT", .Value = CodigoIGVC},
                                                                       .TaxExemptionReasonCode = New UblLarsen.Ubl2.Udt.CodeType() With {.listAgencyName = "PE:SUNAT", .listName = "Afectacion del IGV", .listURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo07", .Value = TipCodigoIGV},
                                                                       .Percent = Conexion.FactorIGV,
                                                                       .TaxScheme = New UblLarsen.Ubl2.Cac.TaxSchemeType() With {.ID = New UblLarsen.Ubl2.Udt.IdentifierType With {.schemeID = "UN/ECE 5153", .schemeName = "Codigo de tributos", .schemeAgencyName = "PE:SUNAT", .Value = CodigoIGV},
                                                                     .Name = NombreIGV,
                                                                     .TaxTypeCode = CodigoIGVRub}}}}
        }}


                    ' The line price is the row's precio as it stands, undivided. The item that
                    ' follows joins the trimmed description, a line break and the shared
                    ' observations, and uses id_articulo as the seller's item ID.
                    linea.Price = New UblLarsen.Ubl2.Cac.PriceType() With {.PriceAmount = New UblLarsen.Ubl2.Udt.AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = Format(dr1!precio, "###,##00.00")}}
                    '    'fac:Item
                    linea.Item = New UblLarsen.Ubl2.Cac.ItemType() With {.Description = {New UblLarsen.Ubl2.Udt.TextType With {.Value = dr1!descripcion.ToString.Trim & vbNewLine & observacionesND}},
                                                                        .SellersItemIdentification = New UblLarsen.Ubl2.Cac.ItemIdentificationType() With {.ID = dr1!id_articulo.ToString.Trim}}

                    lineas.Add(linea)
                Next
                ' The list is turned into the array the debit note type holds only after every row
                ' has been processed.
                .DebitNoteLine = lineas.ToArray()
            End With
            Return Invoice
        Else
            ' Nothing here means no detail rows matched the type, series, number and flag filter.
            Return Nothing
        End If


    End Function

    ''' <summary>
    ''' Backslashes are doubled and each single quote becomes two, so O'Brien\x turns into
    ''' O''Brien\\x. It is applied only to values placed inside quoted SQL literals.
    ''' </summary>
    Private Function EscapaSql(ByVal valor As String) As String
        Return Replace(Replace(valor, "\", "\\"), "'", "''")
    End Function

End Module
