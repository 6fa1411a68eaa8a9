' Builds an electronic credit note as a UblLarsen UBL 2.1 object for one stored sale document,
' reading all of its data from MySQL through CargaDS and BuscarDato. The work runs in order:
' company data first, then the sale's header and detail rows, currency, the referenced document
' and reason, supplier and customer parties, payment terms, document-level tax totals, and finally
' one credit line per detail row. The company fields and the ISO currency code are kept in shared
' fields of FacturaTransferenciaGratuitaCompleta, and later steps read them back. Because of this,
' those loads must happen before any party or amount is built.
Imports UblLarsen.Ubl2
Imports UblLarsen.Ubl2.Cac
Imports UblLarsen.Ubl2.Udt
Imports MySql.Data.MySqlClient

Module Ncredito2
    ''' <summary>
    ''' Tipo is the document type used to filter every sale query, Serie and Documento pick the
    ''' sale, and TDO is only the prefix of the credit note ID. The function returns the filled
    ''' CreditNoteType, or Nothing when the sale has no detail rows.
    ''' </summary>
    Public Function XMLCreditNoteData(Tipo As String, Serie As Integer, Documento As Integer, TDO As String) As UblLarsen.Ubl2.CreditNoteType
        Dim DS As New DataSet
        ' Company data is copied into the shared fields only when TBL_EMPRESA has exactly one row;
        ' with zero or several rows the fields keep whatever they held before. Columns 0 to 6 are
        ' read by position, so the table's column order must stay fixed.
        DS = CargaDS("SELECT * FROM TBL_EMPRESA")
        If DS.Tables(0).Rows.Count = 1 Then
            FacturaTransferenciaGratuitaCompleta.NomEmpresa = DS.Tables(0).Rows(0)(1).ToString
            FacturaTransferenciaGratuitaCompleta.RucEmpresa = DS.Tables(0).Rows(0)(0).ToString
            ' The address is the text of columns 2 and 3 joined by a single space.
            FacturaTransferenciaGratuitaCompleta.DirEmpresa = DS.Tables(0).Rows(0)(2).ToString & " " &
                                                   DS.Tables(0).Rows(0)(3).ToString
            FacturaTransferenciaGratuitaCompleta.ComEmpresa = DS.Tables(0).Rows(0)(4).ToString
            FacturaTransferenciaGratuitaCompleta.TelEmpresa = DS.Tables(0).Rows(0)(6).ToString
            FacturaTransferenciaGratuitaCompleta.EmailEmpresa = DS.Tables(0).Rows(0)(5).ToString
            ' From here on, columns are read by name, so these lines do not depend on column
            ' order.
            FacturaTransferenciaGratuitaCompleta.EmisionElectronica = DS.Tables(0).Rows(0)("Electronica").ToString
            FacturaTransferenciaGratuitaCompleta.CPosEmpresa = DS.Tables(0).Rows(0)("codpost").ToString
            FacturaTransferenciaGratuitaCompleta.NumDirEmpresa = DS.Tables(0).Rows(0)("numdir").ToString
            FacturaTransferenciaGratuitaCompleta.EmailEmpresa = DS.Tables(0).Rows(0)("email").ToString
        End If
        ' Only this DataSet is released; the values already copied into the shared fields stay
        ' available.
        DS.Dispose()

        Dim DS2 As New DataSet
        ' The CASE maps flag 'P' to 'A', which sorts before 'B', 'R' and 'V'. Rows with flag P
        ' therefore come first, followed by B, R and V rows, each group ordered by SECU_PADRE and
        ' then secuencia. All header values below are read from row 0, so they come from the first
        ' row of that order. Tipo is escaped; Serie and Documento are Integers and are
        ' concatenated as digits.
        Dim sql As String = "select * from vw_detalleventa where tipdoc='" & MySqlHelper.EscapeString(Tipo) & "' and serie=" & Serie & " and documento=" & Documento & " AND flag in('P','B','R','V') ORDER BY CASE WHEN FLAG='P' THEN 'A' ELSE FLAG END ASC, SECU_PADRE,secuencia"
        DS2 = CargaDS(sql)
        ' With no rows nothing is assigned to the function name, so the function returns Nothing
        ' and the caller gets no credit note.
        If DS2.Tables(0).Rows.Count > 0 Then
            Dim invoice As New UblLarsen.Ubl2.CreditNoteType
            With invoice
                ' tot is the sale total from row 0. It is used only for the amount-in-words note.
                Dim tot As Double = CDbl(DS2.Tables(0).Rows(0)("Venta"))
                Dim MonedaTXT As String = ""
                Dim MonedaSIM As String = ""
                Dim DSM As New DataSet
                ' The currency id from row 0 is put straight into the query. The description and
                ' symbol are set only on an exact one-row match; otherwise both stay empty and the
                ' note ends with a trailing space.
                DSM = CargaDS("select descripcion, simbolo from tbl_monedas where id=" & DS2.Tables(0).Rows(0)("moneda") & "")
                If DSM.Tables(0).Rows.Count = 1 Then
                    MonedaTXT = DSM.Tables(0).Rows(0)("descripcion").ToString
                    MonedaSIM = DSM.Tables(0).Rows(0)("simbolo").ToString
                End If
                DSM.Dispose()
                ' The total is rounded to two decimals through Format and CDec before it goes to
                ' Enletras, and the currency description is added after a space. For example,
                ' 150.456 becomes 150.46.
                Dim Leyenda As String = Enletras(CDec(Format(tot, "#######0.00"))) & " " & MonedaTXT

                Dim strcad As String
                ' strcad is an empty ds:Signature element in the XML Digital Signature namespace,
                ' with Id PrirorioPOSSign. It holds no signature value.
                strcad = "<ds:Signature Id=" & Chr(34) & "PrirorioPOSSign" & Chr(34) & " xmlns:ds=" & Chr(34) & "http://www.w3.org/2000/09/xmldsig#" & Chr(34) & ">
                                        </ds:Signature>"

                .UBLVersionID = "2.1"
                .CustomizationID = New UblLarsen.Ubl2.Udt.IdentifierType With {
                    .schemeAgencyName = "PE:SUNAT",
                    .Value = "2.0"
                    }

                ' The document gets exactly one UBL extension, and its content is the element that
                ' ToolsDE.GetElement parses from strcad.
                .UBLExtensions = New Ext.UBLExtensionType() _
                    {
                    New UblLarsen.Ubl2.Ext.UBLExtensionType() With {
                        .ExtensionContent = ToolsDE.GetElement(strcad)
                    }
                    }
                ' The series is padded to 3 digits and the number to 7 digits. For example, TDO
                ' "F", Serie 1 and Documento 25 give "F001-0000025".
                Dim codin As String = TDO + Serie.ToString.PadLeft(3, "0") + "-" + Documento.ToString.PadLeft(7, "0")

                .ID = codin
                ' Fecha is converted three times so that only its year, month and day are kept.
                ' This drops any time part from IssueDate; the time is taken separately from the
                ' hora column.
                Dim Anho As Integer = CDate(DS2.Tables(0).Rows(0)("Fecha")).Year
                Dim Mes As Integer = CDate(DS2.Tables(0).Rows(0)("Fecha")).Month
                Dim Dia As Integer = CDate(DS2.Tables(0).Rows(0)("Fecha")).Day

                .IssueDate = New Date(Anho, Mes, Dia)
                .IssueTime = DS2.Tables(0).Rows(0)("hora").ToString

                ' The list attributes are fixed. Only the code value comes from the TipDoc column
                ' of row 0.
                .CreditNoteTypeCode = New Udt.CodeType With {
                    .listID = "0101",
                    .listAgencyName = "PE:SUNAT",
                    .listName = "SUNAT:Identificador de Tipo de Documento",
                    .listURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo01",
                    .Value = DS2.Tables(0).Rows(0)("TipDoc").ToString
                }
                Dim establec As String = BuscarDato("select DESCRIPCION from tbl_terminales where id=" & Serie & " and tipdoc='" & MySqlHelper.EscapeString(Tipo) & "'", 0)
                ' Only one note is added, and it holds the amount-in-words legend.
                .Note = {New Udt.TextType() With {.Value = Leyenda, .languageLocaleID = "1000"}}

                ' A moneda value of 1 gives PEN, and any other value gives USD. The result is
                ' stored in the shared IsoMOneda field, which every later amount reads as its
                ' currencyID, so this step must come before the first amount is built.
                If DS2.Tables(0).Rows(0)("Moneda") = 1 Then
                    FacturaTransferenciaGratuitaCompleta.IsoMOneda = "PEN"
                Else
                    FacturaTransferenciaGratuitaCompleta.IsoMOneda = "USD"
                End If

                .DocumentCurrencyCode = New Udt.CodeType() With {
                    .Value = FacturaTransferenciaGratuitaCompleta.IsoMOneda,
                    .listID = "ISO 4217 Alpha",
                    .listName = "Currency",
                    .listAgencyName = "United Nations Economic Commission for Europe"
                }


                Dim docorigen As String = ""
                ' Replacing ":" with "-" lets one Split handle both separators. For example,
                ' "F001-123:01:Anulacion" becomes F001, 123, 01 and Anulacion. The text must give
                ' at least four pieces, or the index reads below raise IndexOutOfRangeException. A
                ' dash inside the reason text cuts that text at the first dash, because only piece
                ' 3 is kept.
                Dim afectado() As String = DS2.Tables(0).Rows(0)("comentarios").ToString.Replace(":", "-").Split("-")
                docorigen = afectado(0)
                ' The reason code is padded to two digits ("1" becomes "01"), and the referenced
                ' number to seven digits ("123" becomes "0000123").
                Dim motivo As String = afectado(2).PadLeft(2, "0")
                Dim tdoseleccionado As String = afectado(1).PadLeft(7, "0")
                Dim desmotivo As String = afectado(3)
                ' With the example above, fullafectado is "F001-0000123". It is used both as the
                ' discrepancy reference and as the billing reference ID.
                Dim fullafectado As String = docorigen & "-" & tdoseleccionado


                ' The referenced document type code is "03" when the referenced series starts with
                ' "B", and "01" in every other case, including an empty series.
                Dim tipoafectado As String = "01"
                If Microsoft.VisualBasic.Left(docorigen, 1) = "B" Then tipoafectado = "03"


                ' Observaciones from row 0 is reused on every credit line, both as a line note and
                ' as the end of each item description.
                Dim Observaciones As String = DS2.Tables(0).Rows(0)("observaciones").ToString

                ' One discrepancy response links the referenced document to the padded reason code
                ' and the reason text.
                .DiscrepancyResponse = {New ResponseType With {
                .ReferenceID = fullafectado,
                .ResponseCode = motivo,
                .Description = {New Udt.TextType() With {
                    .Value = desmotivo
                }}
                }}


                ' The billing reference gives the same document ID, typed by tipoafectado.
                .BillingReference = New Cac.BillingReferenceType() {
                           New Cac.BillingReferenceType() With {
                           .InvoiceDocumentReference = New Cac.DocumentReferenceType() With {
                           .ID = fullafectado,
                           .DocumentTypeCode = tipoafectado
                           }
                           }
                    }
                ' The signature ID and its party both use the company RUC loaded at the start, so
                ' they are empty if TBL_EMPRESA did not return exactly one row.
                .Signature = New Cac.SignatureType() _
                        {
                        New Cac.SignatureType() With {
                            .ID = ("sing" & FacturaTransferenciaGratuitaCompleta.RucEmpresa),
                            .SignatoryParty = New Cac.PartyType() With {
                            .PartyIdentification = New Cac.PartyIdentificationType() _
                            {New Cac.PartyIdentificationType() With {
                                .ID = FacturaTransferenciaGratuitaCompleta.RucEmpresa}
                            },
                            .PartyName = New Cac.PartyNameType() _
                            {New Cac.PartyNameType() With {
                                .Name = FacturaTransferenciaGratuitaCompleta.NomEmpresa}
                            }},
                            .DigitalSignatureAttachment = New Cac.AttachmentType() With {
                            .ExternalReference = New Cac.ExternalReferenceType() With {
                            .URI = "#" & "Sing" & FacturaTransferenciaGratuitaCompleta.RucEmpresa
                            }
                            }
                        }
                        }
                Dim DS3 As New DataSet
                ' The location lookup uses the codpost value loaded from the company row. The
                ' three ConstantesDE.Formatos fields are updated only on a single match; otherwise
                ' they keep their earlier values.
                DS3 = CargaDS("select * from vw_ubigeo where id='" & MySqlHelper.EscapeString(FacturaTransferenciaGratuitaCompleta.CPosEmpresa) & "'")
                If DS3.Tables(0).Rows.Count = 1 Then
                    ConstantesDE.Formatos.DistEmpresa = DS3.Tables(0).Rows(0)("distrito").ToString
                    ConstantesDE.Formatos.Provincia = DS3.Tables(0).Rows(0)("provincia").ToString
                    ConstantesDE.Formatos.Region = DS3.Tables(0).Rows(0)("region").ToString
                End If
                DS3.Dispose()
                Dim Direst As String = BuscarDato("select descripcion from tbl_terminales where id=" & DS2.Tables(0).Rows(0)("serie").ToString & " and tipdoc='03'", 0)

                ' The supplier party uses the shared company fields: the commercial name goes in
                ' PartyName, the legal name in RegistrationName, and the RUC is the identifier in
                ' both places. The identifier scheme for CompanyID comes from
                ' ConstantesDE.Formatos.TDocEmpresa, and both registration addresses carry the
                ' fixed code "0000".
                .AccountingSupplierParty = New Cac.SupplierPartyType() With {
                    .Party = New Cac.PartyType With {
                        .PartyIdentification = New Cac.PartyIdentificationType() _
                        {
                        New Cac.PartyIdentificationType() With {
                        .ID = New Udt.IdentifierType With {
                         .schemeID = "6",
                         .Value = FacturaTransferenciaGratuitaCompleta.RucEmpresa
                        }
                        }
                    },
                    .PartyName = New Cac.PartyNameType() _
                    {New Cac.PartyNameType() With {
                        .Name = FacturaTransferenciaGratuitaCompleta.ComEmpresa}
                    },
                    .PartyTaxScheme = New Cac.PartyTaxSchemeType() _
                    {New Cac.PartyTaxSchemeType() With {
                        .RegistrationName = FacturaTransferenciaGratuitaCompleta.NomEmpresa,
                        .CompanyID = New Udt.IdentifierType With {
                          .schemeID = ConstantesDE.Formatos.TDocEmpresa,
                          .schemeName = "Documento de Identidad",
                          .schemeAgencyName = "PE:SUNAT",
                          .schemeDataURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo06",
                         .Value = FacturaTransferenciaGratuitaCompleta.RucEmpresa
                          },
                         .TaxScheme = New Cac.TaxSchemeType With {
                                .ID = "-"
                            },
                            .RegistrationAddress = New Cac.AddressType With {
                            .AddressTypeCode = New Udt.CodeType With {
                                .listAgencyName = "PE:SUNAT",
                                .listName = "Establecimientos anexos",
                             .Value = "0000"
                            }
                            }
                    }},
                    .PartyLegalEntity = New Cac.PartyLegalEntityType() _
                    {New Cac.PartyLegalEntityType() With {
                        .RegistrationName = FacturaTransferenciaGratuitaCompleta.NomEmpresa,
                        .RegistrationAddress = New Cac.AddressType() With {
                            .AddressTypeCode = New Udt.CodeType With {
                                .listAgencyName = "PE:SUNAT",
                                .listName = "Establecimientos anexos",
                             .Value = "0000"
                            }
                        }
                    }}
                    }
                }
                Dim DS4 As New DataSet
                Dim formaPago As String = ""
                ' The customer is found by matching the sale's id_cliente against
                ' tbl_clientes.ruc. AccountingCustomerParty is set only when exactly one client
                ' matches; otherwise it stays unset on the credit note.
                DS4 = CargaDS("select * from tbl_clientes where ruc='" & MySqlHelper.EscapeString(DS2.Tables(0).Rows(0)("id_cliente").ToString) & "'")
                If DS4.Tables(0).Rows.Count = 1 Then

                    ' The client's id_tipdoc column supplies the identity scheme, and ruc supplies
                    ' the identifier value, for both the tax scheme and the party identification.
                    .AccountingCustomerParty = New Cac.CustomerPartyType() With {
                        .Party = New Cac.PartyType With {
                          .PartyTaxScheme = New Cac.PartyTaxSchemeType() _
                        {New Cac.PartyTaxSchemeType() With {
                            .RegistrationName = DS4.Tables(0).Rows(0)("nombre").ToString,
                            .CompanyID = New Udt.IdentifierType With {
                      .schemeID = DS4.Tables(0).Rows(0)("id_tipdoc").ToString,
                                .schemeName = "Documento de Identidad",
                                .schemeAgencyName = "PE:SUNAT",
                                .schemeDataURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo06",
                                .Value = DS4.Tables(0).Rows(0)("ruc").ToString
                                },
                            .TaxScheme = New Cac.TaxSchemeType With {
                                .ID = "-"
                            }
                        }},
                          .PartyIdentification = New Cac.PartyIdentificationType() _
                        {New Cac.PartyIdentificationType() With {
                            .ID = New Udt.IdentifierType With {
                            .schemeID = DS4.Tables(0).Rows(0)("id_tipdoc").ToString,
                                .schemeName = "Documento de Identidad",
                                .schemeAgencyName = "PE:SUNAT",
                                .schemeDataURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo06",
                                .Value = DS4.Tables(0).Rows(0)("ruc").ToString
                            }
                        }},
                          .PartyLegalEntity = New Cac.PartyLegalEntityType() _
                        {New Cac.PartyLegalEntityType() With {
                            .RegistrationName = DS4.Tables(0).Rows(0)("nombre").ToString
                        }}
                        }
                    }
                End If
                        DS4.Dispose()
                ' The payment condition id is read from the sale header using the same terminal,
                ' sale number and document type as the detail query.
                Dim idCondPago As Integer = BuscarDato("select id_condpago from tbl_ventah where id_terminal=" & Serie & " and id_venta=" & Documento & " and tipdoc='" & MySqlHelper.EscapeString(Tipo) & "'", 0)
                Dim DCP As New DataSet
                ' formaPago receives the condition description only when exactly one condition row
                ' matches.
                DCP = CargaDS("select id,descripcion from tbl_condpago where id=" & idCondPago & "")
                If DCP.Tables(0).Rows.Count = 1 Then
                    formaPago = DCP.Tables(0).Rows(0)(1).ToString
                End If
                DCP.Dispose()
                ' Condition ids 1 and 11 add no payment terms. Every other id produces the credit
                ' terms built below.
                If idCondPago = 1 Or idCondPago = 11 Then
                Else
                    ' FechaVenc comes from the same sale header row as the condition id.
                    Dim FechaVenc As Date = BuscarDato("select FechaVenc from tbl_ventah where id_terminal=" & Serie & " and id_venta=" & Documento & " and tipdoc='" & MySqlHelper.EscapeString(Tipo) & "'", 0)

                    ' Two terms are written, and both carry the full Venta amount of row 0. The
                    ' first is labelled "Credito". The second is a single instalment, "Cuota001",
                    ' whose due date is FechaVenc formatted as yyyy-MM-dd.
                    .PaymentTerms = {New Cac.PaymentTermsType With {
                .ID = "FormaPago",
                .PaymentMeansID = {New Udt.IdentifierType With {
                .Value = "Credito"
               }},
                .Amount = New UblLarsen.Ubl2.Udt.AmountType() With {
                .currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda,
                .Value = Format(CDbl(DS2.Tables(0).Rows(0)("Venta")), "###,##00.00")
               }
               },
               New UblLarsen.Ubl2.Cac.PaymentTermsType With {
                  .ID = "FormaPago",
                  .PaymentMeansID = {New Udt.IdentifierType With {
               .Value = "Cuota001"
              }},
                  .PaymentDueDate = Format(FechaVenc, "yyyy-MM-dd"),
                  .Amount = New UblLarsen.Ubl2.Udt.AmountType() With {
                   .currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda,
                   .Value = Format(CDbl(DS2.Tables(0).Rows(0)("Venta")), "###,##00.00")
                   }
                  }}
                End If
                Dim orgSubtot As Double = 0
                ' Only B, R and V rows add to orgSubtot. Each cantidad × precio product is rounded
                ' to two decimals through Format before it is added; for example, 2 × 59 adds 118.
                ' P rows are left out, so orgSubtot stays 0 when there are no such rows.
                For Each Row In DS2.Tables(0).Rows
                    If Row("flag").ToString = "B" Or Row("flag").ToString = "R" Or Row("flag").ToString = "V" Then
                        orgSubtot = orgSubtot + Format((Row("cantidad") * Row("precio")), "###,##00.00")
                    End If
                Next
                ' The first tax subtotal always exists and comes from the header subtotal and
                ' impuestos of row 0, with category "S" and the scheme named IGV. Format with
                ' "00.00" keeps at least two integer digits and two decimals, so 7.5 becomes
                ' "07.50" before it is converted back to the amount value.
                Dim taxSubtot As New Cac.TaxSubtotalType
                taxSubtot.TaxableAmount = New Udt.AmountType With {
                .currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda,
                .Value = Format(CDbl(DS2.Tables(0).Rows(0)("subtotal")), "###,##00.00")
            }
                taxSubtot.TaxAmount = New Udt.AmountType With {
                .currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda,
                .Value = Format(CDbl(DS2.Tables(0).Rows(0)("impuestos")), "###,##00.00")
            }
                taxSubtot.TaxCategory = New Cac.TaxCategoryType() With {
                .ID = New Udt.IdentifierType With {
                 .schemeID = "UN/ECE 5305",
                 .schemeName = "Codigo de tributos",
                 .schemeAgencyName = "PE:SUNAT",
                 .Value = "S"
                },
                .TaxScheme = New Cac.TaxSchemeType With {
                   .ID = New Udt.IdentifierType With {
                   .schemeID = "UN/ECE 5153",
                   .schemeAgencyID = "6",
                   .Value = "1000"
                   },
                   .Name = "IGV",
                   .TaxTypeCode = "VAT"
                }
             }
                ' taxsubtot2 holds a reference to this first object. The New on the next branch
                ' points taxSubtot at a different object, so the first subtotal is not
                ' overwritten.
                Dim taxsubtot2 As Cac.TaxSubtotalType = taxSubtot
                Dim taxsubtot3 As Cac.TaxSubtotalType = Nothing
                If orgSubtot > 0 Then
                    ' This takes the tax already contained in a tax-inclusive amount. With
                    ' FactorIGV 18 and orgSubtot 118, basimp is 100, the taxable amount, and the
                    ' tax is 18.00.
                    Dim basimp As Double = (CDbl(orgSubtot) / (1 + (FactorIGV / 100)))

                    ' The second subtotal, with category "Z" and the scheme named GRA, is built
                    ' only when B, R or V rows exist, and it uses the base and tax derived from
                    ' orgSubtot.
                    taxSubtot = New Cac.TaxSubtotalType
                    taxSubtot.TaxableAmount = New Udt.AmountType With {
                       .currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda,
                       .Value = Format(basimp, "###,##00.00")
                   }
                    taxSubtot.TaxAmount = New Udt.AmountType With {
                       .currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda,
                       .Value = Format((CDbl(basimp * (FactorIGV / 100))), "###,##00.00")
                   }
                    taxSubtot.TaxCategory = New Cac.TaxCategoryType() With {
                       .ID = New Udt.IdentifierType With {
                        .schemeID = "UN/ECE 5305",
                        .schemeName = "Codigo de tributos",
                        .schemeAgencyName = "PE:SUNAT",
                        .Value = "Z"
                       },
                       .TaxScheme = New Cac.TaxSchemeType With {
                           .ID = New Udt.IdentifierType With {
                          .schemeID = "UN/ECE 5153",
                          .schemeAgencyID = "6",
                          .Value = "9996"
                          },
                          .Name = "GRA",
                          .TaxTypeCode = "FRE"
                       }
                   }
                    ' taxsubtot3 stays Nothing when orgSubtot is 0, and then it is never placed
                    ' into the array below.
                    taxsubtot3 = taxSubtot
                End If

                ' The document tax total always reports the header impuestos as its amount, and at
                ' first it lists only the first subtotal.
                .TaxTotal = {
                New Cac.TaxTotalType() With {
                    .TaxAmount = New Udt.AmountType With {
                    .currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda,
                    .Value = Format(CDbl(DS2.Tables(0).Rows(0)("impuestos")), "###,##00.00")
                    },
                    .TaxSubtotal = {
                    taxsubtot2
                    }
                }}
                ' When B, R or V rows exist, the whole TaxTotal array is replaced by one that
                ' lists both subtotals. The total tax amount is still the header impuestos and is
                ' not increased by the second subtotal's tax.
                If orgSubtot > 0 Then
                    .TaxTotal = {
                New Cac.TaxTotalType() With {
                    .TaxAmount = New Udt.AmountType With {
                    .currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda,
                    .Value = Format(CDbl(DS2.Tables(0).Rows(0)("impuestos")), "###,##00.00")
                    },
                    .TaxSubtotal = {
                    taxsubtot2, taxsubtot3
                    }
                }}
                End If

                ' The tax-exclusive and line-extension amounts both use the header subtotal.
                ' Allowance and prepaid amounts are fixed at 0.00, and the payable amount is the
                ' header venta.
                .LegalMonetaryTotal = New Cac.MonetaryTotalType() With {
                    .TaxExclusiveAmount = New Udt.AmountType() With {
                    .currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda,
                    .Value = Format(CDbl(DS2.Tables(0).Rows(0)("subtotal")), "###,##00.00")
                    },
                    .LineExtensionAmount = New Udt.AmountType() With {
                    .currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda,
                    .Value = Format(CDbl(DS2.Tables(0).Rows(0)("subtotal")), "###,##00.00")
                    },
                    .AllowanceTotalAmount = New Udt.AmountType() With {
                      .currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda,
                      .Value = Format(0.0, "###,##00.00")
                      },
                    .PrepaidAmount = New Udt.AmountType() With {
                    .currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda,
                    .Value = Format(0.0, "###,##00.00")
                     },
                     .PayableAmount = New Udt.AmountType() With {
                    .currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda,
                    .Value = Format(CDbl(DS2.Tables(0).Rows(0)("venta")), "###,##00.00")
                     }
                }
                ' These start values match the branch for rows without flag B, R or V. Every row
                ' overwrites them, so no values carry over from one row to the next.
                Dim secu As Integer = 0
                Dim tipafe As String = "10"
                Dim tipprice As String = "01"
                Dim afecta As String = "1000"
                Dim impnom As String = "IGV"
                Dim imptyp As String = "VAT"
                Dim exonerado As String = "S"
                Dim precio As Double = 0.0
                ' The line count covers every row returned by the query, including P rows, because
                ' each row becomes a line below.
                .LineCountNumeric = CDec(DS2.Tables(0).Rows.Count)
                Dim dl As New List(Of Cac.CreditNoteLineType)
                ' Each detail row becomes one credit line, in the ORDER BY sequence. Rows flagged
                ' B, R or V take affectation "31", the GRA name, type FRE and category "Z". All
                ' other rows take "10", IGV, VAT and "S".
                For Each Row In DS2.Tables(0).Rows
                    If Row("flag").ToString = "B" OrElse Row("flag").ToString = "R" OrElse Row("flag").ToString = "V" Then
                        tipafe = "31"
                        impnom = "GRA"
                        imptyp = "FRE"
                        exonerado = "Z"
                    Else
                        tipafe = "10"
                        impnom = "IGV"
                        imptyp = "VAT"
                        exonerado = "S"
                    End If
                    ' The unit price is rounded to six decimals through Format, and the implicit
                    ' conversion back to Double stores it in precio for the pricing reference.
                    precio = Format(Row("precio"), "###,##00.000000")
                    ' The price type follows the affectation: "31" gives "02" and scheme "9996",
                    ' and anything else gives "01" and scheme "1000". These match the codes used
                    ' in the document-level subtotals.
                    If tipafe = "31" Then tipprice = "02" Else tipprice = "01"
                    If tipprice = "01" Then afecta = "1000" Else afecta = "9996"
                    Dim lin As New Cac.CreditNoteLineType
                    ' Line IDs are consecutive and start at "1", so they do not depend on
                    ' secuencia.
                    secu = secu + 1
                    ' IFNULL makes the query return a single space when the unit abbreviation has
                    ' no matching row, so the unit code is never null.
                    Dim umsunat As String = BuscarDato("select ifnull((select sunat from tbl_umedida where abreviatura='" & MySqlHelper.EscapeString(Row("umedida").ToString) & "'),' ')", 0)
                    lin.ID = CStr(secu)
                    ' The line note is added only when the observations contain something other
                    ' than whitespace.
                    If Observaciones.Trim.Length > 0 Then
                        lin.Note = {New Udt.TextType() With {
                    .Value = Observaciones
                }}
                    End If

                    ' Quantity, line amount and tax are each rounded to two decimals through the
                    ' same formatted-string conversion used for the header amounts.
                    lin.CreditedQuantity = New Udt.QuantityType() With {
                          .unitCode = umsunat,
                          .Value = Format(Row("cantidad"), "###,##00.00")
                       }

                    lin.LineExtensionAmount = New Udt.AmountType() With {
                    .currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda,
                    .Value = Format(Row("subtot"), "###,##00.00")
                }
                    ' The reference price is the row's precio, and its type code tells the two row
                    ' kinds apart.
                    lin.PricingReference = New Cac.PricingReferenceType() With {
                       .AlternativeConditionPrice = {New Cac.PriceType() With {
                            .PriceAmount = New Udt.AmountType() With {
                             .currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda,
                             .Value = CDec(precio)
                            },
                             .PriceTypeCode = tipprice
                            }
                        }
                        }
                    ' The line tax and its subtotal come from the row's impuest and subtot
                    ' columns, while the rate is taken from FactorIGV, whatever the row's
                    ' category.
                    lin.TaxTotal = {New Cac.TaxTotalType() With {
                        .TaxAmount = New Udt.AmountType() With {
                        .currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda,
                        .Value = Format(Row("impuest"), "###,##00.00")
                         },
                        .TaxSubtotal = {New Cac.TaxSubtotalType() With {
                            .TaxAmount = New Udt.AmountType() With {
                            .currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda,
                            .Value = Format(Row("impuest"), "###,##00.00")
                            },
                            .TaxableAmount = New Udt.AmountType() With {
                            .currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda,
                            .Value = Format(Row("subtot"), "###,##00.00")
                             },
                             .Percent = CDec(FactorIGV),
                             .TaxCategory = New Cac.TaxCategoryType() With {
                                .ID = New Udt.IdentifierType With {
                                .schemeID = "UN/ECE 5305",
                                .schemeName = "Tax Category Identifier",
                                .schemeAgencyName = "United Nations Economic Commission for Europe",
                                .Value = exonerado
                                },
                                .TaxExemptionReasonCode = New Udt.CodeType With {
                                    .listAgencyName = "PE:SUNAT",
                                    .listName = "Afectacion del IGV",
                                    .listURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo07",
                                    .Value = tipafe
                               },
                             .Percent = CDec(FactorIGV),
                             .TaxScheme = New Cac.TaxSchemeType With {
                                .ID = New Udt.IdentifierType With {
                                 .schemeID = "UN/ECE 5153",
                                 .schemeName = "Codigo de tributos",
                                 .schemeAgencyName = "PE:SUNAT",
                                 .Value = afecta
                                },
                                .Name = impnom,
                                .TaxTypeCode = imptyp
                             }
                             }
                            }
                        }
                    }}
                    Dim cantval As String
                    ' Rows with affectation "31" get a unit price of 0.00. Other rows get subtot
                    ' divided by cantidad at six decimals; for example, subtot 100 and cantidad 4
                    ' give "25.000000". A quantity of zero also gives 0.00, which avoids a
                    ' division by zero.
                    If tipafe = "31" Then
                        cantval = "0.00"
                    Else
                        If Val(Row("cantidad").ToString) = 0 Then
                            cantval = "0.00"
                        Else
                            cantval = Format((Row("subtot") / Row("cantidad")), "###,##00.000000")
                        End If
                    End If
                    lin.Price = New Cac.PriceType() With {
                      .PriceAmount = New Udt.AmountType() With {
                         .currencyID = FacturaTransferenciaGratuitaCompleta.IsoMOneda,
                         .Value = CDec(cantval)
                      }
                        }
                    ' The description is the trimmed article text, then a CRLF, then the
                    ' observations, so the line break is there even when the observations are
                    ' empty.
                    lin.Item = New Cac.ItemType With {
                      .Description = {New Udt.TextType With {
                       .Value = Row("descripcion").ToString.Trim & vbCrLf & Observaciones
                      }}
                    }
                    lin.Item.SellersItemIdentification = New Cac.ItemIdentificationType With {
                    .ID = Row("id_articulo").ToString.Trim
                  }
                    dl.Add(lin)
                Next
                ' The lines are copied into the credit note only after every row has been
                ' processed. The filled object is then returned as the function result.
                .CreditNoteLine = dl.ToArray
                XMLCreditNoteData = invoice
            End With
        Else

        End If
    End Function

End Module
