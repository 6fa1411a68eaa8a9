Imports UblLarsen.Ubl2
Imports UblLarsen.Ubl2.Udt
Imports UblLarsen.Ubl2.Cac

''' <summary>
''' Builds a UBL 2.1 invoice object for Peruvian SUNAT electronic invoicing from database rows
''' identified by document type, series and number. XMLInvoiceData first copies the company's data
''' into shared fields of FacturaTransferenciaGratuitaCompleta. It then reads the sale detail rows
''' and fills, in order, the header, related documents, signature block, supplier and customer
''' parties, payment terms, applied advances, tax totals and one invoice line per detail row. Rows
''' flagged B, R or V are treated as free transfers (affectation 31, tax code 9996); all other rows
''' are taxed IGV (affectation 10, tax code 1000). It returns Nothing when the sale has no detail
''' rows or when any step throws.
''' </summary>
Module Factura21
    ''' <summary>
    ''' Carga toda la informaciòn requerida para el XML DE la factura
    ''' </summary>
    ''' <param name="Tipo"></param>
    ''' <param name="Serie"></param>
    ''' <param name="Documento"></param>
    ''' <returns></returns>
    Public Function XMLInvoiceData(ByVal Tipo As String, ByVal Serie As Integer, ByVal Documento As Integer) As InvoiceType

        ' Any exception raised while building is caught below and shown in a message box. Control
        ' then reaches the end of the function without a Return, so the caller receives Nothing.
        Try

            Dim ImpIGV As Double
            ' TotalGrat is assigned only when Gratuita is positive, and it is read only under that
            ' same condition.
            Dim TotalGrat As TaxSubtotalType
            Dim TotalIGVGrat As Double

            '-------------------- Carga los datos de la empresa-----------------------
            Dim DSEmpresa As New DataSet
            ' The company table is expected to hold exactly one row. With zero or several rows,
            ' none of the shared company fields are overwritten and they keep their earlier
            ' values. Positional columns are: 0 RUC, 1 legal name, 2 and 3 address parts, 4
            ' commercial name, 5 email, 6 phone.
            DSEmpresa = CargaDS("SELECT * FROM TBL_EMPRESA")
            If DSEmpresa.Tables(0).Rows.Count = 1 Then
                FacturaTransferenciaGratuitaCompleta.NomEmpresa = DSEmpresa.Tables(0).Rows(0).Item(1).ToString
                FacturaTransferenciaGratuitaCompleta.RucEmpresa = DSEmpresa.Tables(0).Rows(0).Item(0).ToString
                FacturaTransferenciaGratuitaCompleta.DirEmpresa = DSEmpresa.Tables(0).Rows(0).Item(2).ToString & " " & DSEmpresa.Tables(0).Rows(0).Item(3).ToString
                FacturaTransferenciaGratuitaCompleta.ComEmpresa = DSEmpresa.Tables(0).Rows(0).Item(4).ToString
                FacturaTransferenciaGratuitaCompleta.TelEmpresa = DSEmpresa.Tables(0).Rows(0).Item(6).ToString
                FacturaTransferenciaGratuitaCompleta.EmailEmpresa = DSEmpresa.Tables(0).Rows(0).Item(5).ToString
                FacturaTransferenciaGratuitaCompleta.EmisionElectronica = DSEmpresa.Tables(0).Rows(0).Item("Electronica").ToString
                ' The postal code stored here is used later as the key for the ubigeo lookup that
                ' fills district, province and region.
                FacturaTransferenciaGratuitaCompleta.CPosEmpresa = DSEmpresa.Tables(0).Rows(0).Item("codpost").ToString
                FacturaTransferenciaGratuitaCompleta.NumDirEmpresa = DSEmpresa.Tables(0).Rows(0).Item("numdir").ToString
                ' This second assignment to EmailEmpresa reads the named "email" column and
                ' replaces the value taken from column 5 two lines above.
                FacturaTransferenciaGratuitaCompleta.EmailEmpresa = DSEmpresa.Tables(0).Rows(0).Item("email").ToString
            End If
            DSEmpresa.Dispose()

            '-------------------------------Carga los datos del documento---------------------------
            Dim DS As New DataSet
            ' Only flags P, B, R and V are read. The CASE maps P to 'A' so that P rows sort before
            ' B, R and V rows, and rows are then ordered by SECU_PADRE and secuencia. For example,
            ' flags V, P, B come out as P, B, V. Every header value below is read from Rows(0),
            ' the first row in this ordering.
            Dim SQL As String = "select * from vw_detalleventa where tipdoc='" & Tipo & "' and serie=" & Serie &
                " and documento=" & Documento & " AND flag in('P','B','R','V') ORDER BY CASE WHEN FLAG='P' THEN 'A' ELSE FLAG END ASC, SECU_PADRE,secuencia"
            DS = CargaDS(SQL)
            ' An empty result is logged with the document key and the likely reasons, and the
            ' function returns Nothing before any invoice object is created.
            If DS.Tables(0).Rows.Count = 0 Then
                EventLogHelper.LogError("XMLInvoiceData: vw_detalleventa sin filas",
                    New Exception($"No hay detalle para td={Tipo} ser={Serie} doc={Documento}. " &
                        "Posibles causas: comprobante no existe, anulado, o flag != P/B/R/V."),
                    $"{Tipo} {Serie}-{Documento}")
                DS.Dispose()
                Return Nothing
            End If

            ' This condition always holds at this point, because the zero-row case has already
            ' returned.
            If DS.Tables(0).Rows.Count > 0 Then

                Dim Factura As New InvoiceType
                With Factura
                    Dim TotalVenta As Double
                    Dim CodMoneda As Integer


                    ' The total sale comes from the first detail row. It is used here only to
                    ' build the amount-in-words note; later amounts re-read the "Venta" column
                    ' directly.
                    TotalVenta = DS.Tables(0).Rows(0).Item("Venta")
                    Dim DesMoneda As String = ""
                    Dim SimMoneda As String = ""
                    Dim Dstemp As New DataSet()
                    ' The currency id of the first row selects the description and symbol. If the
                    ' lookup does not return exactly one row, both stay empty and the
                    ' amount-in-words text ends in a trailing space.
                    Dstemp = CargaDS("select descripcion, simbolo from tbl_monedas where id=" & DS.Tables(0).Rows(0).Item("moneda") & "")
                    If Dstemp.Tables(0).Rows.Count = 1 Then
                        DesMoneda = Dstemp.Tables(0).Rows(0).Item("descripcion").ToString
                        SimMoneda = Dstemp.Tables(0).Rows(0).Item("simbolo").ToString
                    End If
                    Dstemp.Dispose()
                    ' The total is formatted without grouping before conversion to words. For
                    ' example, 1234.5 becomes "1234.50", which is passed to MoneyToText.Enletras,
                    ' and the currency description is appended after a space.
                    Dim TotalTexto As String = MoneyToText.Enletras(Format(TotalVenta, "#######0.00")) & " " & DesMoneda
                    ' This literal holds an empty ds:Signature element in the XML-DSig namespace.
                    ' ToolsDE.GetElement turns it into an element, and the element becomes the
                    ' only UBL extension content.
                    Dim NoteIGV As String = "<ds:Signature Id=""RalraLio"" xmlns:ds=""http://www.w3.org/2000/09/xmldsig#"">
                                        </ds:Signature>"
                    .UBLVersionID = "2.1"
                    .CustomizationID = New IdentifierType With {.schemeAgencyName = "PE:SUNAT", .Value = "2.0"}
                    .UBLExtensions = {New Ext.UBLExtensionType With {.ExtensionContent = ToolsDE.GetElement(NoteIGV)}}
                    ' The invoice ID is always prefixed with "F", whatever Tipo is. The series is
                    ' zero-padded to 3 digits and the number to 7, so Serie 1 with Documento 245
                    ' gives "F001-0000245".
                    Dim SerieDoc As String = "F" & Serie.ToString.PadLeft(3, "0"c) & "-" & Documento.ToString.PadLeft(7, "0"c)
                    .ID = SerieDoc
                    ' The date is rebuilt from year, month and day so that any time part of
                    ' "Fecha" is dropped. The time of issue comes separately from the "hora"
                    ' column.
                    .IssueDate = New Date(
                            CDate(DS.Tables(0).Rows(0).Item("Fecha")).Year,
                            CDate(DS.Tables(0).Rows(0).Item("Fecha")).Month,
                            CDate(DS.Tables(0).Rows(0).Item("Fecha")).Day
                            )
                    .IssueTime = DS.Tables(0).Rows(0).Item("hora").ToString
                    ' The type code value comes from the row's TipDoc column, while listID is
                    ' fixed at "0101".
                    .InvoiceTypeCode = New CodeType With {
                        .listID = "0101",
                        .listAgencyName = "PE:SUNAT",
                        .listName = "Tipo de Documento",
                        .listURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo01",
                        .Value = DS.Tables(0).Rows(0).Item("TipDoc").ToString
                    }
                    Dim NomTerminal As String = BuscarDato("select DESCRIPCION from tbl_terminales where id=" & Serie & " and tipdoc='" & Tipo & "'", 0)
                    ' The only note is the total written in words.
                    .Note = {
                         New TextType With {
                            .Value = TotalTexto
                            }
                        }

                    ' Currency id 1 maps to PEN and every other id maps to USD. IsoMOneda is not
                    ' local to this function, and every AmountType built below takes its
                    ' currencyID from it.
                    If DS.Tables(0).Rows(0).Item("Moneda") = 1 Then
                        IsoMOneda = "PEN"
                    Else
                        IsoMOneda = "USD"
                    End If

                    .DocumentCurrencyCode = New CodeType With {.Value = IsoMOneda, .listID = "ISO 4217 Alpha", .listName = "Currency", .listAgencyName = "United Nations Economic Commission for Europe"}
                    ' The order reference is emitted only when the OC column is non-blank after
                    ' trimming.
                    If DS.Tables(0).Rows(0).Item("OC").ToString.Trim.Length > 0 Then
                        .OrderReference = New OrderReferenceType With {.ID = DS.Tables(0).Rows(0).Item("OC").ToString.Trim}
                    End If
                    ' preguntamos si hay datos para visualizar el número de guía
                    If ConstantesDE.Formatos.GuiaDato.Length > 0 Then
                        ' The despatch advice reference depends entirely on
                        ' ConstantesDE.Formatos.GuiaDato and GuiaCode, which must be set before
                        ' this function is called.
                        .DespatchDocumentReference = {
                            New DocumentReferenceType With {
                                .ID = ConstantesDE.Formatos.GuiaDato,
                                .DocumentTypeCode = New CodeType With {
                                    .listAgencyName = "PE:SUNAT",
                                    .listName = "SUNAT:Identificador de guía relacionada",
                                    .listURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo01",
                                    .Value = ConstantesDE.Formatos.GuiaCode
                                }
                            }
                        }

                    End If

                    ' LDoc always starts with one type-99 related-document entry. One further
                    ' entry is then added for each applied advance.
                    Dim LDoc As New List(Of DocumentReferenceType)
                    ' The comment text is split on colons and only the segment after the first
                    ' colon is used. For example, "MT:12345" gives "12345" and "a:b:c" gives "b".
                    ' Without a colon the ID stays "Ninguno".
                    Dim ComentSplit As String() = DS.Tables(0).Rows(0).Item("comentarios").ToString.Split(":"c)
                    Dim DocDet As DocumentReferenceType
                    Dim MT As String = "Ninguno"
                    If ComentSplit.Count > 1 Then
                        MT = ComentSplit(1)
                    End If
                    DocDet = New DocumentReferenceType With {
        .ID = MT,
        .DocumentTypeCode = New CodeType With {
            .listAgencyName = "PE:SUNAT",
            .listName = "Documento Relacionado",
            .listURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo12",
            .Value = "99"
            }
        }
                    LDoc.Add(DocDet)
                    ' SerieAnt, tdAnt and ct are shared by this loop and the prepaid-payment loop
                    ' further down.
                    Dim SerieAnt As String = ""
                    Dim tdAnt As String = "02"
                    Dim ct As Integer = 0
                    Dim nFound As New DataSet
                    ' For each applied advance of this sale, the inner query joins to
                    ' tbl_anticipos on the part of corr before the first hyphen and returns
                    ' "td:Documento". For example, corr "123-4" yields "123". Rows with no
                    ' matching advance return a null doc.
                    nFound = CargaDS("select (select concat(td,':',Documento) as doc from tbl_anticipos a where a.corr=SUBSTRING_INDEX(SUBSTRING_INDEX(b.corr, '-', 1), '-', -1)) doc, Monto from tbl_antiaplicados b where id_terminal=" & Serie & " and id_venta=" & Documento & " and TD=" & Tipo & "")
                    If nFound.Tables(0).Rows.Count > 0 Then
                        For Each dr In nFound.Tables(0).Rows
                            ct = ct + 1
                            Dim sval As String() = dr("doc").ToString.Split(":"c)
                            ' An invoice advance (td "01") gets prefix "F" and related-document
                            ' code "02". A receipt advance (td "03") gets prefix "B" and keeps
                            ' code "03". Any other td, or an empty doc, leaves SerieAnt and tdAnt
                            ' as set by the previous row or by their initial values.
                            If sval(0) = "01" Then
                                SerieAnt = "F" & sval(1)
                                tdAnt = "02"
                            ElseIf sval(0) = "03" Then
                                SerieAnt = "B" & sval(1)
                                tdAnt = sval(0)
                            End If

                            Dim DocRef As New DocumentReferenceType
                            DocRef.ID = SerieAnt
                            ' The status code repeats the advance's series text and is labelled
                            ' "Anticipo".
                            DocRef.DocumentStatusCode = New CodeType() With {.Value = SerieAnt, .listName = "Anticipo", .listAgencyName = "PE:SUNAT"}
                            ' The issuer of each advance is the company itself, identified by its
                            ' RUC under scheme 6.
                            DocRef.IssuerParty = New PartyType With {
    .PartyIdentification = {
        New PartyIdentificationType With {
            .ID = New IdentifierType With {
                .schemeID = "6", .schemeName = "Documento de Identidad", .schemeAgencyName = "PE:SUNAT", .schemeURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo06", .Value = FacturaTransferenciaGratuitaCompleta.RucEmpresa
                }
            }
        }
    }
                            DocRef.DocumentTypeCode = New CodeType() With {
        .listAgencyName = "PE:SUNAT",
        .listName = "Documento Relacionado",
        .listURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo12",
        .Value = tdAnt
                            }
                            ' documents list
                            LDoc.Add(DocRef)
                        Next
                        ' Both branches assign the same array. With no applied advances, it
                        ' contains only the type-99 entry.
                        Factura.AdditionalDocumentReference = LDoc.ToArray
                    Else
                        Factura.AdditionalDocumentReference = LDoc.ToArray
                    End If

                    nFound.Dispose()

                    ' The signature ID is "sing" followed by the RUC, and the attachment URI is
                    ' "#Sing" followed by the RUC.
                    .Signature = {
                        New SignatureType With {
                        .ID = "sing" & FacturaTransferenciaGratuitaCompleta.RucEmpresa,
                        .SignatoryParty = New PartyType With {
                            .PartyIdentification = {New PartyIdentificationType With {.ID = FacturaTransferenciaGratuitaCompleta.RucEmpresa}},
                            .PartyName = {New PartyNameType With {.Name = FacturaTransferenciaGratuitaCompleta.NomEmpresa}}
                        },
                        .DigitalSignatureAttachment = New AttachmentType With {
                            .ExternalReference = New ExternalReferenceType With {.URI = "#Sing" & FacturaTransferenciaGratuitaCompleta.RucEmpresa}}
                        }
                    }
                    Dim dtubigeo As New DataSet
                    ' District, province and region are written into shared ConstantesDE.Formatos
                    ' fields only when exactly one ubigeo row matches the company postal code.
                    ' Otherwise those fields keep their previous values.
                    dtubigeo = CargaDS("select * from vw_ubigeo where id='" & FacturaTransferenciaGratuitaCompleta.CPosEmpresa & "'")
                    If dtubigeo.Tables(0).Rows.Count = 1 Then
                        ConstantesDE.Formatos.DistEmpresa = dtubigeo.Tables(0).Rows(0)("distrito").ToString
                        ConstantesDE.Formatos.Provincia = dtubigeo.Tables(0).Rows(0)("provincia").ToString
                        ConstantesDE.Formatos.Region = dtubigeo.Tables(0).Rows(0)("region").ToString
                    End If
                    dtubigeo.Dispose()
                    Dim EstAnexo As String = BuscarDato("select descripcion from tbl_terminales where id=" & DS.Tables(0).Rows(0)("serie").ToString & " and tipdoc='03'", 0)

                    ' The supplier is identified by its RUC. Its commercial name goes in PartyName
                    ' and its legal name in the tax scheme and legal entity. The annex
                    ' establishment code is fixed at "0000".
                    .AccountingSupplierParty = New SupplierPartyType With {
                     .Party = New PartyType With {
                         .PartyIdentification = {
                         New PartyIdentificationType With {
                            .ID = New IdentifierType With {
                                        .schemeID = "6",
                                        .Value = FacturaTransferenciaGratuitaCompleta.RucEmpresa
                                        }
                                    }
                                },
                                .PartyName = {New PartyNameType With {.Name = FacturaTransferenciaGratuitaCompleta.ComEmpresa}},
                                .PartyTaxScheme = {New PartyTaxSchemeType With {
                                    .RegistrationName = FacturaTransferenciaGratuitaCompleta.NomEmpresa,
                                         .CompanyID = New IdentifierType With {
                                             .schemeID = ConstantesDE.Formatos.TDocEmpresa,
                                             .schemeName = "Documento de Identidad",
                                             .schemeAgencyName = "PE:SUNAT",
                                             .schemeDataURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo06",
                                             .Value = FacturaTransferenciaGratuitaCompleta.RucEmpresa
                                             },
                                        .TaxScheme = New TaxSchemeType With {
                                            .ID = "-"
                                            },
                        .RegistrationAddress = New AddressType With {
                            .AddressTypeCode = New CodeType With {
                                .listAgencyName = "PE:SUNAT",
                                .listName = "Establecimientos anexos",
                                .Value = "0000"
                            }
                        }
                                        }
                                    },
                                .PartyLegalEntity = {New PartyLegalEntityType With {.RegistrationName = FacturaTransferenciaGratuitaCompleta.NomEmpresa,
                        .RegistrationAddress = New AddressType With {
                            .AddressTypeCode = New CodeType With {
                                .listAgencyName = "PE:SUNAT",
                                .listName = "Establecimientos anexos",
                                .Value = "0000"
                            }
                        }
                                    }
                                }
                            }
                        }

                    Dim DSC As New DataSet
                    Dim DesCondPago As String = ""
                    ' The customer is looked up by the sale's id_cliente against tbl_clientes.ruc.
                    ' If exactly one row is not found, AccountingCustomerParty is left unset.
                    DSC = CargaDS("select * from tbl_clientes where ruc='" & DS.Tables(0).Rows(0).Item("id_cliente").ToString & "'")
                    If DSC.Tables(0).Rows.Count = 1 Then
                        .AccountingCustomerParty = New CustomerPartyType With {
                            .Party = New PartyType With {
                                .PartyTaxScheme = {New PartyTaxSchemeType With {
                                    .RegistrationName = DSC.Tables(0).Rows(0).Item("nombre").ToString,
                                    .CompanyID = New IdentifierType With {
                                        .schemeID = DSC.Tables(0).Rows(0).Item("id_tipdoc").ToString,
                                        .schemeName = "Documento de Identidad",
                                        .schemeAgencyName = "PE:SUNAT",
                                        .schemeDataURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo06",
                                        .Value = DSC.Tables(0).Rows(0).Item("ruc").ToString
                                        },
                                    .TaxScheme = New TaxSchemeType With {
                                        .ID = "-"
                                        }
                                    }},
                                .PartyIdentification = {
                New PartyIdentificationType With {
                    .ID = New IdentifierType With {
                        .schemeID = DSC.Tables(0).Rows(0).Item("id_tipdoc").ToString,
                        .schemeName = "Documento de Identidad",
                        .schemeAgencyName = "PE:SUNAT",
                        .schemeDataURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo06",
                        .Value = DSC.Tables(0).Rows(0).Item("ruc").ToString
                        }
                    }
                },
                .PartyLegalEntity = {New PartyLegalEntityType With {
                            .RegistrationName = DSC.Tables(0).Rows(0).Item("nombre").ToString
                            }
                        }
                    }
                    }
                    End If
                    DSC.Dispose()
                    ' The payment condition id is read from the sale header using the same
                    ' terminal, sale number and type as the detail query.
                    Dim IdCondPag As Integer = BuscarDato("select id_condpago from tbl_ventah where id_terminal=" & Serie & " and id_venta=" & Documento & " and tipdoc='" & Tipo & "'", 0)
                    Dim DSCond As New DataSet
                    DSCond = CargaDS("select id,descripcion from tbl_condpago where id=" & IdCondPag & "")
                    If DSCond.Tables(0).Rows.Count = 1 Then
                        DesCondPago = DSCond.Tables(0).Rows(0).Item(1).ToString
                    End If
                    DSCond.Dispose()
                    ' Conditions 1, 11 and the free-transfer constant are issued as cash
                    ' ("Contado") for the full sale amount. "###,##00.00" always keeps two integer
                    ' and two decimal digits, so 5 becomes "05.00" and 1234.5 becomes "1,234.50"
                    ' in a culture that uses comma grouping.
                    If IdCondPag = 1 Or IdCondPag = 11 Or IdCondPag = ValidacionComprobanteBase.CONDPAGO_TRANSFERENCIA_GRATUITA Then
                        .PaymentTerms = {
                             New PaymentTermsType With {
                                    .ID = "FormaPago",
                                    .PaymentMeansID = {New IdentifierType With {.Value = "Contado"}},
                                    .Amount = New AmountType With {.currencyID = IsoMOneda, .Value = Format(CDbl(DS.Tables(0).Rows(0).Item("Venta")), "###,##00.00")}
                               }
                        }
                    Else
                        ' Any other condition is issued as credit with a single installment
                        ' "Cuota001" for the whole sale amount, due on the header's FechaVenc and
                        ' formatted as yyyy-MM-dd.
                        Dim Fechavenc As Date = BuscarDato("select FechaVenc from tbl_ventah where id_terminal=" & Serie & " and id_venta=" & Documento & " and tipdoc='" & Tipo & "'", 0)
                        .PaymentTerms = {
                             New PaymentTermsType With {
                                    .ID = "FormaPago",
                                    .PaymentMeansID = {New IdentifierType With {.Value = "Credito"}},
                                    .Amount = New AmountType With {.currencyID = IsoMOneda, .Value = Format(CDbl(DS.Tables(0).Rows(0).Item("Venta")), "###,##00.00")}
                               },
                             New PaymentTermsType With {
                                    .ID = "FormaPago",
                                    .PaymentMeansID = {New IdentifierType With {.Value = "Cuota001"}},
                                    .PaymentDueDate = Format(Fechavenc, "yyyy-MM-dd"),
                                    .Amount = New AmountType With {.currencyID = IsoMOneda, .Value = Format(CDbl(DS.Tables(0).Rows(0).Item("Venta")), "###,##00.00")}
                               }
                        }

                    End If


                    'verificar posibles anticipos 
                    Dim PrepaidPayment As PaymentType
                    Dim findAnt As New DataSet
                    ' This runs the same applied-advance query as above, this time to build
                    ' PrepaidPayment entries rather than document references.
                    findAnt = CargaDS("select (select concat(td,':',Documento) as doc from tbl_anticipos a where a.corr=SUBSTRING_INDEX(SUBSTRING_INDEX(b.corr, '-', 1), '-', -1)) doc, Monto from tbl_antiaplicados b where id_terminal=" & Serie & " and id_venta=" & Documento & " and TD=" & Tipo & "")

                    If findAnt.Tables(0).Rows.Count > 0 Then
                        ' SerieAnt and tdAnt are reset so that values left over from the reference
                        ' loop do not carry into the first prepaid entry.
                        SerieAnt = ""
                        tdAnt = "02"
                        Dim lAnt As New List(Of PaymentType)
                        For Each dr In findAnt.Tables(0).Rows
                            ct = ct + 1
                            Dim sval As String() = dr("doc").ToString.Split(":"c)

                            If sval(0) = "01" Then
                                SerieAnt = "F" & sval(1)
                                tdAnt = "02"
                            ElseIf sval(0) = "03" Then
                                SerieAnt = "B" & sval(1)
                                tdAnt = sval(0)
                            End If
                            '' añadimos los items 
                            PrepaidPayment = New PaymentType With {
                                .ID = New IdentifierType With {.schemeID = tdAnt, .Value = SerieAnt},
                                .PaidAmount = New AmountType() With {.currencyID = IsoMOneda, .Value = Format(dr("monto"), "###,##00.00")},
                                .InstructionID = New IdentifierType With {
                                    .schemeID = "6", .Value = FacturaTransferenciaGratuitaCompleta.RucEmpresa}
                            }
                            ' Each prepaid entry carries the advance series, its related-document
                            ' code as schemeID, the applied amount, and the company RUC as
                            ' InstructionID.
                            lAnt.Add(PrepaidPayment)
                        Next
                        ' PrepaidPayment is assigned only when advances exist; otherwise it stays
                        ' unset.
                        Factura.PrepaidPayment = lAnt.ToArray
                    End If
                    findAnt.Dispose()


                    ' Gratuita adds cantidad times precio for each B, R or V row, or for every row
                    ' when the payment condition is the free-transfer one. Each product is rounded
                    ' to two decimals through Format first, so 2 × 10.50 adds 21.00.
                    Dim Gratuita As Double = 0.00
                    For Each row In DS.Tables(0).Rows
                        If row("flag").ToString = "B" Or row("flag").ToString = "R" Or row("flag").ToString = "V" Or (IdCondPag = ValidacionComprobanteBase.CONDPAGO_TRANSFERENCIA_GRATUITA) Then
                            Gratuita = Gratuita + Format(row("cantidad") * row("precio"), "###,##00.00")
                        End If
                    Next
                    ' The taxed IGV subtotal uses the header's "subtotal" and "impuestos" with
                    ' category S and tax code 1000. TrTrib keeps this object after tTrLeg is
                    ' reassigned below.
                    Dim tTrLeg As TaxSubtotalType
                    Dim TrTrib As TaxSubtotalType
                    tTrLeg = New TaxSubtotalType()
                    tTrLeg.TaxableAmount = New AmountType With {.currencyID = IsoMOneda, .Value = Format(CDbl(DS.Tables(0).Rows(0).Item("subtotal")), "###,##00.00")}
                    tTrLeg.TaxAmount = New AmountType With {.currencyID = IsoMOneda, .Value = Format(CDbl(DS.Tables(0).Rows(0).Item("impuestos")), "###,##00.00")}
                    tTrLeg.TaxCategory = New TaxCategoryType With {
                        .ID = New IdentifierType With {
                            .schemeID = "UN/ECE 5305",
                            .schemeName = "Tax Category Identifier",
                            .schemeAgencyName = "United Nations Economic Commission for Europe",
                            .Value = "S"
                        },
                        .TaxScheme = New TaxSchemeType With {
                            .ID = New IdentifierType With {
                                .schemeID = "UN/ECE 5153",
                                .schemeAgencyID = "6",
                                .Value = "1000"
                            },
                            .Name = "IGV",
                            .TaxTypeCode = "VAT"
                        }
                    }
                    TrTrib = tTrLeg

                    If Gratuita > 0 Then
                        ' The free base is Gratuita with IGV removed. If FactorIGV is 18, a
                        ' Gratuita of 118 gives a base of 118 / 1.18 = 100 and a tax of 100 × 0.18
                        ' = 18.
                        Dim MontoOpeGrat As Double = Gratuita / (1 + (FactorIGV / 100))
                        tTrLeg = New TaxSubtotalType()
                        tTrLeg.TaxableAmount = New AmountType With {.currencyID = IsoMOneda, .Value = Format(MontoOpeGrat, "###,##00.00")}
                        tTrLeg.TaxAmount = New AmountType With {.currencyID = IsoMOneda, .Value = Format(MontoOpeGrat * (FactorIGV / 100), "###,##00.00")}
                        tTrLeg.TaxCategory = New TaxCategoryType With {
                        .ID = New IdentifierType With {
                            .schemeID = "UN/ECE 5305",
                            .schemeName = "Tax Category Identifier",
                            .schemeAgencyName = "United Nations Economic Commission for Europe",
                            .Value = "Z"
                        },
                        .TaxScheme = New TaxSchemeType With {
                            .ID = New IdentifierType With {
                                .schemeID = "UN/ECE 5153",
                                .schemeAgencyID = "6",
                                .Value = "9996"
                            },
                            .Name = "GRA",
                            .TaxTypeCode = "FRE"
                        }
                    }
                        ' TotalGrat holds the free-transfer subtotal, with category Z, tax code
                        ' 9996, name GRA and type FRE.
                        TotalGrat = tTrLeg
                    End If
                    ' The tax total always reports the header's "impuestos" as its amount. When
                    ' Gratuita is positive, the next statement replaces the whole array so that
                    ' the free subtotal follows the IGV subtotal, while the reported total amount
                    ' stays the same.
                    .TaxTotal = {New TaxTotalType With {.TaxSubtotal = {TrTrib}, .TaxAmount = New AmountType With {.currencyID = IsoMOneda, .Value = Format(CDbl(DS.Tables(0).Rows(0).Item("impuestos")), "###,##00.00")}}}
                    If Gratuita > 0 Then
                        .TaxTotal = {New TaxTotalType With {.TaxSubtotal = {TrTrib, TotalGrat}, .TaxAmount = New AmountType With {.currencyID = IsoMOneda, .Value = Format(CDbl(DS.Tables(0).Rows(0).Item("impuestos")), "###,##00.00")}}}
                    End If
                    ' Both LineExtensionAmount and TaxExclusiveAmount use the header subtotal.
                    ' TaxInclusiveAmount and PayableAmount both use "venta", the allowance total
                    ' is fixed at zero, and PrepaidAmount comes from the "anticipos" column.
                    .LegalMonetaryTotal = New MonetaryTotalType With {
                        .TaxExclusiveAmount = New AmountType With {.currencyID = IsoMOneda, .Value = Format(CDbl(DS.Tables(0).Rows(0).Item("subtotal")), "###,##00.00")},
                        .TaxInclusiveAmount = New AmountType With {.currencyID = IsoMOneda, .Value = Format(CDbl(DS.Tables(0).Rows(0).Item("venta")), "###,##00.00")},
                        .LineExtensionAmount = New AmountType With {.currencyID = IsoMOneda, .Value = Format(CDbl(DS.Tables(0).Rows(0).Item("SubTotal")), "###,##00.00")},
                        .AllowanceTotalAmount = New AmountType With {.currencyID = IsoMOneda, .Value = Format(0.00, "###,##00.00")},
                        .PrepaidAmount = New AmountType With {.currencyID = IsoMOneda, .Value = Format(CDbl(DS.Tables(0).Rows(0).Item("anticipos")), "###,##00.00")},
                        .PayableAmount = New AmountType With {.currencyID = IsoMOneda, .Value = Format(CDbl(DS.Tables(0).Rows(0).Item("venta")), "###,##00.00")}
                        }
                    Dim idTax As Integer = 0
                    Dim codeLineID As String = "10"
                    Dim unCode As String = "01"
                    Dim taxCode As String = "1000"
                    Dim codeLine As String = "IGV"
                    Dim taxNameID As String = "VAT"
                    Dim taxNamecat As String = "S"
                    Dim unPrice As Double = 0.0
                    Dim currInvoce As List(Of InvoiceLineType) = New List(Of InvoiceLineType)
                    ' The line count equals the number of detail rows, because exactly one
                    ' InvoiceLine is added per row below.
                    .LineCountNumeric = DS.Tables(0).Rows.Count
                    ' recorrer los items para agregarlos 
                    For Each row In DS.Tables(0).Rows
                        'Si tipo de afectación del igv es 31 
                        If row("flag").ToString = "B" Or row("flag").ToString = "R" Or row("flag").ToString = "V" Then
                            ' Free lines (B, R, V) get affectation 31, tax name GRA, type FRE and
                            ' category Z. Every other line gets 10, IGV, VAT and S. In both cases
                            ' the reference price is the row's price rounded to two decimals.
                            codeLineID = "31"
                            codeLine = "GRA"
                            taxNameID = "FRE"
                            taxNamecat = "Z"
                            unPrice = Format(row("precio"), "###,##00.00")
                        Else
                            codeLineID = "10"
                            codeLine = "IGV"
                            taxNameID = "VAT"
                            taxNamecat = "S"
                            unPrice = Format(row("precio"), "###,##00.00")
                        End If

                        'codigo de tipo de unidad 
                        If codeLineID = "31" Then
                            ' Price type "02" marks the reference value of a free line, and "01"
                            ' marks a price that includes tax.
                            unCode = "02"
                        Else
                            unCode = "01"
                        End If

                        If unCode = "01" Then ' Nacional gravado
                            ' The tax code follows the price type, so free lines report 9996 and
                            ' taxed lines report 1000.
                            taxCode = "1000"
                        Else
                            taxCode = "9996"
                        End If


                        idTax = idTax + 1
                        ' The SUNAT unit code is looked up by the row's unit abbreviation. When
                        ' there is no match, ifnull yields a single space.
                        Dim codeMed As String = BuscarDato("select ifnull((select sunat from tbl_umedida where abreviatura='" & row("umedida").ToString & "'),' ')", 0)
                        ' The unit price excludes IGV on taxed lines. If FactorIGV is 18, a price
                        ' of 118 gives 100. Free lines always report a unit price of 0.
                        Dim importeUnitario As Double = If(codeLineID = "31", 0.0, CDbl(row("precio")) / (1 + (FactorIGV / 100)))
                        ' Each line takes its amount from "subtot" and its tax from "impuest". The
                        ' percentage is FactorIGV on every line, free lines included, and the
                        ' description is trimmed.
                        Dim currLine As InvoiceLineType = New InvoiceLineType With
            {
                .ID = CStr(idTax),
                .InvoicedQuantity = New Udt.QuantityType With {.Value = Format(row("cantidad"), "###,##00.00"), .unitCode = codeMed},
                .LineExtensionAmount = New Udt.AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = Format(row("subtot"), "###,##00.00")},
                   .PricingReference = New PricingReferenceType With {
                       .AlternativeConditionPrice = {
                            New PriceType With
                                    {
                                        .PriceAmount = New AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = unPrice},
                                        .PriceTypeCode = unCode
                                    }
                                }
                           },
                 .TaxTotal = {New TaxTotalType With
                    {
                     .TaxAmount = New AmountType With {.currencyID = IsoMOneda, .Value = Format(row("impuest"), "###,##00.00")},
                     .TaxSubtotal = {New TaxSubtotalType With {
                     .TaxAmount = New AmountType With {.currencyID = IsoMOneda, .Value = Format(row("impuest"), "###,##00.00")},
                     .TaxableAmount = New AmountType With {.currencyID = IsoMOneda, .Value = Format(row("Subtot"), "###,##00.00")},
                     .Percent = CDec(FactorIGV),
                     .TaxCategory = New TaxCategoryType With
                        {
                            .ID = New IdentifierType With
                            {
                                .schemeID = "UN/ECE 5305",
                                .schemeName = "Tax Category Identifier",
                                .schemeAgencyName = "United Nations Economic Commission for Europe",
                                .Value = taxNamecat
                             },
                         .TaxExemptionReasonCode = New CodeType With
                     {
                            .listAgencyName = "PE:SUNAT",
                            .listName = "Afectacion del IGV",
                            .listURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo07",
                           .Value = codeLineID
                      },
                        .Percent = CDec(FactorIGV),
                        .TaxScheme = New TaxSchemeType With
                        {
                           .ID = New IdentifierType With
                            {
                                 .schemeID = "UN/ECE 5153",
                                .schemeName = "Codigo de tributos",
                               .schemeAgencyName = "PE:SUNAT",
                                .Value = taxCode
                            },
                             .Name = codeLine,
                            .TaxTypeCode = taxNameID
                        }
                        }
                         }}
                        }
               },
                .Item = New ItemType With {
                    .Description = {New TextType With {.Value = row("descripcion").ToString.Trim}}
                },
                .Price = New PriceType With {
                    .PriceAmount = New AmountType With {.currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda, .Value = Format(importeUnitario, "###,##00.00")}
                }
            }
                        ' Lines are collected in query order, so the P rows come first.
                        currInvoce.Add(currLine)
                    Next
                    ' The array replaces any InvoiceLine value previously set on the object.
                    .InvoiceLine = currInvoce.ToArray

                    ' The function returns from inside the With block once every section has been
                    ' filled.
                    Return Factura
                End With

            End If
        Catch ex As Exception
            ' The exception message is shown to the user, and the function then ends and returns
            ' Nothing.
            MsgBox(ex.Message)
        End Try


    End Function
End Module
