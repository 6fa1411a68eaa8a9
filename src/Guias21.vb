' Builds a UBL 2.1 despatch advice object for one guide, identified by series and document number,
' from database rows. XMLInvoiceGuiasApi reads the guide detail view first and takes every header
' value from its first row. It then reads company, client, delivery-address and warehouse rows
' with BDTools.CargaDS. Each row in the detail view becomes one despatch line. Company data is
' kept in shared fields on FacturaTransferenciaGratuitaCompleta, so it must be loaded before the
' signature and supplier blocks read it. ClampFechaTraslado and TextoSql are private helpers used
' only by that function.
Imports UblLarsen

Module Guias21

    ''' <summary>
    ''' Returns the later of the candidate date and the floor, formatted as yyyy-MM-dd. If the
    ''' candidate is Nothing, DBNull, blank or cannot be converted by CDate, the floor is returned.
    ''' For example, a candidate two days after the floor is returned as is, while one a day before
    ''' the floor gives the floor.
    ''' </summary>
    Private Function ClampFechaTraslado(candidato As Object, piso As Date) As String
        Dim fMin As Date = piso
        Try
            ' The blank-string check runs before CDate, so an empty field falls back to the floor
            ' without throwing. Any conversion error is swallowed by the empty Catch, with the
            ' same result.
            If candidato IsNot Nothing AndAlso Not IsDBNull(candidato) AndAlso candidato.ToString().Trim().Length > 0 Then
                Dim d As Date = CDate(candidato)
                If d > piso Then fMin = d
            End If
        Catch
        End Try
        ' The result is a string, so callers turn it back into a Date with CDate.
        Return Format(fMin, "yyyy-MM-dd")
    End Function

    ''' <summary>
    ''' Doubles backslashes first and then single quotes, so a value such as ab'c becomes ab''c
    ''' inside a quoted SQL literal. Reversing the order would not change quotes, but any backslash
    ''' added later would be doubled again.
    ''' </summary>
    Private Function TextoSql(valor As String) As String
        Return valor.Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Returns Nothing when the detail view has no rows for the series and document. Otherwise it
    ''' returns the filled DespatchAdviceType with one despatch line per detail row.
    ''' </summary>
    Public Function XMLInvoiceGuiasApi(ByVal Serie As Integer, ByVal Documento As Integer) As UblLarsen.Ubl2.DespatchAdviceType

        Dim pDN As New UblLarsen.Ubl2.DespatchAdviceType

        With pDN

            Dim pdFe As New DataSet

            ' The series and document are concatenated into the query as integers. Every header
            ' field below is read from row 0 of this result.
            pdFe = BDTools.CargaDS("select * from vw_detalleguias where serie=" & Serie & " and documento=" & Documento)

            ' This early return means the block below always has at least one row to read from.
            If pdFe.Tables(0).Rows.Count = 0 Then
                Return Nothing
            End If

            If pdFe.Tables(0).Rows.Count > 0 Then

                Dim pdEmpresa As New DataSet
                ' Company columns 0 to 6 are read by position, so their order in TBL_EMPRESA
                ' matters. The remaining columns are read by name.
                pdEmpresa = BDTools.CargaDS("SELECT * FROM TBL_EMPRESA")
                ' The shared fields are written only when exactly one company row exists. With
                ' zero or several rows, whatever an earlier call left in them is used.
                If pdEmpresa.Tables(0).Rows.Count = 1 Then
                    FacturaTransferenciaGratuitaCompleta.NomEmpresa = pdEmpresa.Tables(0).Rows(0).Item(1).ToString
                    FacturaTransferenciaGratuitaCompleta.RucEmpresa = pdEmpresa.Tables(0).Rows(0).Item(0).ToString
                    FacturaTransferenciaGratuitaCompleta.DirEmpresa = pdEmpresa.Tables(0).Rows(0).Item(2).ToString & " " & pdEmpresa.Tables(0).Rows(0).Item(3).ToString
                    FacturaTransferenciaGratuitaCompleta.ComEmpresa = pdEmpresa.Tables(0).Rows(0).Item(4).ToString
                    FacturaTransferenciaGratuitaCompleta.TelEmpresa = pdEmpresa.Tables(0).Rows(0).Item(6).ToString
                    FacturaTransferenciaGratuitaCompleta.EmailEmpresa = pdEmpresa.Tables(0).Rows(0).Item(5).ToString
                    FacturaTransferenciaGratuitaCompleta.EmisionElectronica = pdEmpresa.Tables(0).Rows(0).Item("Electronica").ToString
                    FacturaTransferenciaGratuitaCompleta.CPosEmpresa = pdEmpresa.Tables(0).Rows(0).Item("codpost").ToString
                    FacturaTransferenciaGratuitaCompleta.NumDirEmpresa = pdEmpresa.Tables(0).Rows(0).Item("numdir").ToString
                    FacturaTransferenciaGratuitaCompleta.EmailEmpresa = pdEmpresa.Tables(0).Rows(0).Item("email").ToString
                End If
                pdEmpresa.Dispose()

                ' An empty ds:Signature element in the XML-DSig namespace is turned into an XML
                ' element by ToolsDE.GetElement and becomes the content of the only UBL extension.
                Dim firma As String = "<ds:Signature Id=""RalraLio"" xmlns:ds=""http://www.w3.org/2000/09/xmldsig#"">
                </ds:Signature>"

                .UBLVersionID = New Ubl2.Udt.IdentifierType With {.Value = "2.1"}

                .CustomizationID = New Ubl2.Udt.IdentifierType With {.Value = "2.0"}

                .UBLExtensions = {
                    New UblLarsen.Ubl2.Ext.UBLExtensionType() With {.ExtensionContent = ToolsDE.GetElement(firma)}
                }

                ' Series and document are zero-padded to 3 and 7 digits; for example, series 1 and
                ' document 45 give T001-0000045. Longer numbers are not cut, so series 1234 gives
                ' T1234-....
                Dim NumeroDoc As String = "T" & Serie.ToString.PadLeft(3, "0") & "-" & Documento.ToString.PadLeft(7, "0")

                .ID = New Ubl2.Udt.IdentifierType With {.Value = NumeroDoc}

                ' The date is rebuilt from its year, month and day so that any time part of Fecha
                ' is dropped.
                Dim Year As Integer = CDate(pdFe.Tables(0).Rows(0).Item("Fecha")).Year
                Dim Mes As Integer = CDate(pdFe.Tables(0).Rows(0).Item("Fecha")).Month
                Dim Dia As Integer = CDate(pdFe.Tables(0).Rows(0).Item("Fecha")).Day

                .IssueDate = New Ubl2.Udt.DateType With {.Value = New Date(Year, Mes, Dia)}
                Dim fTra As Date = New Date(Year, Mes, Dia)
                ' The transfer start date is InicioTraslado, but never earlier than the issue
                ' date. It is kept as a yyyy-MM-dd string for the transit period and loading event
                ' below.
                Dim fEmision As String = ClampFechaTraslado(pdFe.Tables(0).Rows(0).Item("InicioTraslado"), fTra)
                ' The time is parsed from the text form of the hora column, so its format must be
                ' one CDate accepts under the current culture.
                .IssueTime = New Ubl2.Udt.TimeType With {.Value = CDate(pdFe.Tables(0).Rows(0).Item("hora").ToString)}

                .DespatchAdviceTypeCode = New Ubl2.Udt.CodeType With {.Value = "09"}

                .Note = {
                    New Ubl2.Udt.TextType() With {.Value = "VENTA"}
                }

                ' The signature ID and the attachment URI are both built from the company
                ' identifier in the shared fields set above. They are empty if no company row was
                ' ever loaded.
                .Signature = {
                    New Ubl2.Cac.SignatureType With {
                    .ID = New Ubl2.Udt.IdentifierType() With {
                        .Value = "sing" & FacturaTransferenciaGratuitaCompleta.RucEmpresa
                    },
                    .SignatoryParty = New Ubl2.Cac.PartyType With {
                        .PartyIdentification = {
                            New Ubl2.Cac.PartyIdentificationType() With {
                                .ID = New Ubl2.Udt.IdentifierType() With {
                                    .Value = FacturaTransferenciaGratuitaCompleta.RucEmpresa
                                }
                            }
                        },
                        .PartyName = {
                            New Ubl2.Cac.PartyNameType() With {
                                .Name = New Ubl2.Udt.NameType With {
                                    .Value = FacturaTransferenciaGratuitaCompleta.NomEmpresa
                                }
                            }
                        }
                    },
                    .DigitalSignatureAttachment = New Ubl2.Cac.AttachmentType() With {
                        .ExternalReference = New Ubl2.Cac.ExternalReferenceType With {
                            .URI = New Ubl2.Udt.IdentifierType With {
                                .Value = "#Sing" & FacturaTransferenciaGratuitaCompleta.RucEmpresa
                            }
                        }
                    }
                }
                }

                ' The supplier's identifier comes from Declaraciones.RucdeEmpresa, but its
                ' registration name comes from the shared company name. These are two separate
                ' sources that must refer to the same company.
                .DespatchSupplierParty = New Ubl2.Cac.SupplierPartyType With {
                    .CustomerAssignedAccountID = New Ubl2.Udt.IdentifierType() With {
                        .schemeID = "6",
                        .Value = Declaraciones.RucdeEmpresa
                        },
                        .Party = New Ubl2.Cac.PartyType With {
                            .PartyIdentification = {
                                New Ubl2.Cac.PartyIdentificationType() With {
                                    .ID = New Ubl2.Udt.IdentifierType() With {
                                        .schemeID = "6",
                                        .Value = Declaraciones.RucdeEmpresa
                                    }
                                }
                            },
                            .PartyLegalEntity = {
                                New Ubl2.Cac.PartyLegalEntityType() With {
                                    .RegistrationName = New Ubl2.Udt.NameType With {
                                    .Value = FacturaTransferenciaGratuitaCompleta.NomEmpresa
                                }
                                }
                            }
                        }
                }

                ' The customer's scheme, identifier and name all come from the first detail row.
                ' The same identifier is used both as the account ID and as the party
                ' identification.
                .DeliveryCustomerParty = New Ubl2.Cac.CustomerPartyType With {
                    .CustomerAssignedAccountID = New Ubl2.Udt.IdentifierType() With {
                        .schemeID = pdFe.Tables(0).Rows(0).Item("tipclie").ToString,
                        .Value = pdFe.Tables(0).Rows(0).Item("id_cliente").ToString
                    },
                    .Party = New Ubl2.Cac.PartyType With {
                        .PartyIdentification = {
                            New Ubl2.Cac.PartyIdentificationType() With {
                                .ID = New Ubl2.Udt.IdentifierType() With {
                                    .schemeID = pdFe.Tables(0).Rows(0).Item("tipclie").ToString,
                                    .Value = pdFe.Tables(0).Rows(0).Item("id_cliente").ToString
                                }
                            }
                        },
                        .PartyLegalEntity = {
                            New Ubl2.Cac.PartyLegalEntityType() With {
                                .RegistrationName = New Ubl2.Udt.NameType With {
                                    .Value = pdFe.Tables(0).Rows(0).Item("cliente").ToString
                                }
                            }
                        }
                    }
                }

                ' One shipment with fixed ID, handling code and instruction. The transport,
                ' weight, stage and delivery data are attached to it below.
                Dim Shipment As New UblLarsen.Ubl2.Cac.ShipmentType With {
                   .ID = New Ubl2.Udt.IdentifierType With {.Value = "1"},
                   .HandlingCode = New UblLarsen.Ubl2.Udt.CodeType With {.Value = "01"},
                   .HandlingInstructions = {New UblLarsen.Ubl2.Udt.TextType With {.Value = "VENTA"}}
                   }

                ' A blank TransportModeCode is treated as "02". The carrier columns are read only
                ' when the mode is "01".
                Dim tmCode As String = pdFe.Tables(0).Rows(0).Item("TransportModeCode").ToString()
                If String.IsNullOrWhiteSpace(tmCode) Then tmCode = "02"
                Dim rucTra As String = ""
                Dim razTra As String = ""
                If tmCode = "01" Then
                    rucTra = pdFe.Tables(0).Rows(0).Item("RucTransportista").ToString().Trim()
                    razTra = pdFe.Tables(0).Rows(0).Item("RazonSocialTransportista").ToString().Trim()
                End If
                ' If the carrier identifier is not 11 characters or the name is empty, the code
                ' looks in tbl_guia_tramos. For example, mode "02" leaves both values empty, so
                ' this lookup runs. If it finds a row, the guide is still sent with mode "01".
                If rucTra.Length <> 11 OrElse razTra.Length = 0 Then
                    Try
                        ' Checks information_schema in the current database, so the tramos query
                        ' only runs on databases where tbl_guia_tramos has a ruc_transp column.
                        ' Any error here is swallowed, and the values found so far are kept.
                        Dim cGt As DataSet = BDTools.CargaDS("SELECT COUNT(*) n FROM information_schema.COLUMNS WHERE TABLE_SCHEMA=DATABASE() AND TABLE_NAME='tbl_guia_tramos' AND COLUMN_NAME='ruc_transp'")
                        If cGt IsNot Nothing AndAlso cGt.Tables(0).Rows.Count = 1 AndAlso cGt.Tables(0).Rows(0)("n").ToString() = "1" Then
                            ' Takes the first segment by orden that has modalidad '01' and an
                            ' 11-character trimmed carrier identifier.
                            Dim tGt As DataSet = BDTools.CargaDS("SELECT ruc_transp, razon_transp FROM tbl_guia_tramos WHERE id_terminal=" & Serie & " AND id_venta=" & Documento & " AND modalidad='01' AND LENGTH(TRIM(ruc_transp))=11 ORDER BY orden LIMIT 1")
                            If tGt IsNot Nothing AndAlso tGt.Tables(0).Rows.Count = 1 Then
                                rucTra = tGt.Tables(0).Rows(0)("ruc_transp").ToString().Trim()
                                razTra = tGt.Tables(0).Rows(0)("razon_transp").ToString().Trim()
                            End If
                        End If
                    Catch
                    End Try
                End If
                ' vehiculoPropio is True only when there is both an 11-character carrier
                ' identifier and a non-empty carrier name. It decides the mode code, the carrier
                ' party and the loading event, and whether the plate and driver are included.
                Dim vehiculoPropio As Boolean = (rucTra.Length = 11 AndAlso razTra.Length > 0)
                ' When no carrier is set, the plate is added as transport equipment with only
                ' dashes removed. The TransportMeans plate below also strips spaces and
                ' uppercases.
                If Not vehiculoPropio Then
                    Shipment.TransportHandlingUnit = {
                       New UblLarsen.Ubl2.Cac.TransportHandlingUnitType() With {
                       .TransportEquipment = {
                       New UblLarsen.Ubl2.Cac.TransportEquipmentType() With {
                       .ID = New UblLarsen.Ubl2.Udt.IdentifierType With {.Value = pdFe.Tables(0).Rows(0).Item("Placa").ToString.Replace("-", "")}
                       }
                       }}}
                End If
                ' Weight defaults to 0.01 kg. A null, zero, negative or unconvertible PesoBruto
                ' keeps the default, so 0 becomes 0.01 while 12.5 stays 12.5.
                Dim pesoBruto As Double = 0.01
                Try
                    Dim pB = pdFe.Tables(0).Rows(0).Item("PesoBruto")
                    If pB IsNot Nothing AndAlso Not IsDBNull(pB) Then
                        Dim dPb As Double = Convert.ToDouble(pB)
                        If dPb > 0 Then pesoBruto = dPb
                    End If
                Catch
                End Try
                Shipment.GrossWeightMeasure = New UblLarsen.Ubl2.Udt.MeasureType() With {.unitCode = "KGM", .Value = New Decimal(pesoBruto)}

                Dim ShipmentStage01 = New UblLarsen.Ubl2.Cac.ShipmentStageType()

                ' The mode code follows the carrier result, not the TransportModeCode column. A
                ' tramos fallback can therefore turn a "02" column into "01".
                ShipmentStage01.TransportModeCode = New UblLarsen.Ubl2.Udt.CodeType With {.Value = If(vehiculoPropio, "01", "02")}

                ' CDate parses the yyyy-MM-dd string produced by ClampFechaTraslado back into a
                ' Date.
                ShipmentStage01.TransitPeriod = New UblLarsen.Ubl2.Cac.PeriodType With {.StartDate = New Ubl2.Udt.DateType With {.Value = CDate(fEmision)}}

                If vehiculoPropio Then
                    ShipmentStage01.LoadingTransportEvent = New UblLarsen.Ubl2.Cac.TransportEventType With {.OccurrenceDate = New Ubl2.Udt.DateType With {.Value = CDate(fEmision)}}
                End If

                If vehiculoPropio Then
                    ' The carrier party carries the identifier and name found in the detail row or
                    ' in tbl_guia_tramos, with fixed scheme attributes.
                    ShipmentStage01.CarrierParty = {
                        New UblLarsen.Ubl2.Cac.PartyType() With {
                            .PartyIdentification = {
                                New UblLarsen.Ubl2.Cac.PartyIdentificationType() With {
                                    .ID = New UblLarsen.Ubl2.Udt.IdentifierType() With {
                                        .schemeID = "6",
                                        .schemeName = "Documento de Identidad",
                                        .schemeAgencyName = "PE:SUNAT",
                                        .schemeURI = "urn:pe:gob:sunat:cpe:see:gem:catalogos:catalogo06",
                                        .Value = rucTra
                                    }
                                }
                            },
                            .PartyLegalEntity = {
                                New UblLarsen.Ubl2.Cac.PartyLegalEntityType() With {
                                    .RegistrationName = New UblLarsen.Ubl2.Udt.NameType With {.Value = razTra}
                                }
                            }
                        }
                    }
                End If
                If Not vehiculoPropio Then
                    ' The plate is normalised by removing dashes and spaces and uppercasing, so
                    ' "abc-123" becomes ABC123.
                    Dim placaTx As String = pdFe.Tables(0).Rows(0).Item("Placa").ToString().Replace("-", "").Replace(" ", "").ToUpperInvariant()
                    ShipmentStage01.TransportMeans = New UblLarsen.Ubl2.Cac.TransportMeansType With {.RoadTransport = New UblLarsen.Ubl2.Cac.RoadTransportType With {.LicensePlateID = New UblLarsen.Ubl2.Udt.IdentifierType With {.Value = placaTx}}}
                    Dim licTra As String = pdFe.Tables(0).Rows(0).Item("Licencia").ToString().Trim().ToUpperInvariant()
                    Dim docTra As String = pdFe.Tables(0).Rows(0).Item("Identificacion").ToString().Trim()
                    ' The driver is added only when both the identity document and the licence are
                    ' non-empty after trimming. The document scheme comes from the Tipo column.
                    If docTra.Length > 0 AndAlso licTra.Length > 0 Then
                        ShipmentStage01.DriverPerson = {
                            New UblLarsen.Ubl2.Cac.PersonType() With {
                                 .ID = New UblLarsen.Ubl2.Udt.IdentifierType() With {
                                     .schemeID = pdFe.Tables(0).Rows(0).Item("Tipo").ToString,
                                     .Value = docTra
                                 },
                                 .FirstName = New UblLarsen.Ubl2.Udt.NameType With {
                                     .Value = pdFe.Tables(0).Rows(0).Item("Nombres").ToString
                                 },
                                 .FamilyName = New UblLarsen.Ubl2.Udt.NameType With {
                                     .Value = pdFe.Tables(0).Rows(0).Item("Apellidos").ToString
                                 },
                                 .JobTitle = New Ubl2.Udt.TextType With {.Value = "Principal"},
                                 .IdentityDocumentReference = {
                                     New UblLarsen.Ubl2.Cac.DocumentReferenceType() With {
                                         .ID = New UblLarsen.Ubl2.Udt.IdentifierType() With {.Value = licTra}
                                     }
                                 }
                                 }
                             }
                    End If
                End If

                ' The shipment always has exactly one stage.
                Dim ShipmentStageList = New List(Of UblLarsen.Ubl2.Cac.ShipmentStageType)()
                ShipmentStageList.Add(ShipmentStage01)

                Shipment.ShipmentStage = ShipmentStageList.ToArray

                Dim Delivery = New UblLarsen.Ubl2.Cac.DeliveryType()

                Dim IdUbigeoE As String = ""
                Dim DireccionE As String = ""

                Dim pdDatCli As New DataSet

                ' Starts the delivery address from the client's main record. The ubigeo is cut to
                ' its first 6 characters. Both values stay empty unless exactly one client row
                ' matches.
                pdDatCli = BDTools.CargaDS("select * from tbl_clientes where ruc='" & TextoSql(pdFe.Tables(0).Rows(0).Item("id_cliente").ToString) & "'")

                If pdDatCli.Tables(0).Rows.Count = 1 Then
                    IdUbigeoE = Left(pdDatCli.Tables(0).Rows(0).Item("id_ubigeo").ToString, 6)
                    DireccionE = pdDatCli.Tables(0).Rows(0).Item("Direccion").ToString
                End If

                pdDatCli.Dispose()

                ' When dir_Entrega is DBNull, the query compares id_direccion with NULL. SQL
                ' matches no row for that comparison, so the client's main address stays in place.
                pdDatCli = BDTools.CargaDS("select * from tbl_cliedireciones where id_cliente='" & TextoSql(pdFe.Tables(0).Rows(0).Item("id_cliente").ToString) & "' and id_direccion=" & If(IsDBNull(pdFe.Tables(0).Rows(0).Item("dir_Entrega")), "NULL", pdFe.Tables(0).Rows(0).Item("dir_Entrega").ToString) & "")

                If pdDatCli.Tables(0).Rows.Count = 1 Then

                    ' Split always returns at least one element, so one of the two branches below
                    ' always runs for a matching row.
                    Dim Vectordir() As String = pdDatCli.Tables(0).Rows(0).Item("Direccion").ToString.Split("-")
                    ' An address containing a dash replaces both the ubigeo (uncut) and the text.
                    ' For example, "Av X - Lima" splits into 2 parts.
                    If Vectordir.Count > 1 Then
                        Dim ncampos As Integer = Vectordir.Count
                        IdUbigeoE = pdDatCli.Tables(0).Rows(0).Item("id_ubigeo").ToString
                        DireccionE = pdDatCli.Tables(0).Rows(0).Item("Direccion").ToString

                    ElseIf Vectordir.Count = 1 Then
                        ' An address without a dash replaces only the text, so the ubigeo from
                        ' tbl_clientes is kept.
                        DireccionE = pdDatCli.Tables(0).Rows(0).Item("Direccion").ToString
                    End If

                End If

                pdDatCli.Dispose()

                ' The delivery address uses whatever ubigeo and text survived the two lookups
                ' above. Both may be empty strings.
                Delivery.DeliveryAddress = New UblLarsen.Ubl2.Cac.AddressType() With {
            .ID = New UblLarsen.Ubl2.Udt.IdentifierType() With {.Value = IdUbigeoE},
                .AddressLine = {
                    New UblLarsen.Ubl2.Cac.AddressLineType() With {
                        .Line = New UblLarsen.Ubl2.Udt.TextType() With {.Value = DireccionE}
                    }
               }
          }

                Dim pdDatAlm As New DataSet

                Dim EstD As String = ""
                Dim DireD As String = ""
                Dim IdUbigeoD As String = ""

                ' The departure point comes from the warehouse named in the first detail row. Its
                ' fields stay empty unless exactly one warehouse matches.
                pdDatAlm = BDTools.CargaDS("select * from tbl_almacenes where id=" & pdFe.Tables(0).Rows(0).Item("almacen") & "")

                If pdDatAlm.Tables(0).Rows.Count = 1 Then
                    EstD = pdDatAlm.Tables(0).Rows(0).Item("Establecimiento").ToString
                    DireD = pdDatAlm.Tables(0).Rows(0).Item("Direccion").ToString
                    IdUbigeoD = Left(pdDatAlm.Tables(0).Rows(0).Item("Ubigeo").ToString, 6)
                End If

                pdDatAlm.Dispose()

                ' The establishment code is sent as the address type code, with the company
                ' identifier as its list ID.
                Delivery.Despatch = New UblLarsen.Ubl2.Cac.DespatchType() With {
                 .DespatchAddress = New UblLarsen.Ubl2.Cac.AddressType() With {
                         .ID = New UblLarsen.Ubl2.Udt.IdentifierType() With {.Value = IdUbigeoD},
                         .AddressTypeCode = New UblLarsen.Ubl2.Udt.CodeType() With {.listID = Declaraciones.RucdeEmpresa, .Value = EstD},
                         .AddressLine = {
                             New UblLarsen.Ubl2.Cac.AddressLineType() With {
                                 .Line = New UblLarsen.Ubl2.Udt.TextType() With {.Value = DireD}
                             }
                        }
                     }
                }

                Shipment.Delivery = Delivery

                .Shipment = Shipment

                Dim ListadodeLineas As List(Of UblLarsen.Ubl2.Cac.DespatchLineType) = New List(Of UblLarsen.Ubl2.Cac.DespatchLineType)()

                Dim Linea As UblLarsen.Ubl2.Cac.DespatchLineType = New UblLarsen.Ubl2.Cac.DespatchLineType()

                ' Each detail row gives one despatch line. The header blocks above used only row
                ' 0, while here every row's item columns are read.
                For Each fila As Object In pdFe.Tables(0).Rows

                    ' A new line object is created on each pass, so no list entry is shared with
                    ' another.
                    Linea = New UblLarsen.Ubl2.Cac.DespatchLineType

                    With Linea

                        ' The item column serves as both the line ID and the order line reference.
                        .ID = New UblLarsen.Ubl2.Udt.IdentifierType With {.Value = fila("item").ToString}

                        ' The quantity is formatted with two decimals and then parsed back with
                        ' CDec, so 2.5 becomes "02.50" and then 2.50. Both the format and the
                        ' parse depend on the current culture's separators.
                        .DeliveredQuantity = New UblLarsen.Ubl2.Udt.QuantityType With {.unitCode = "NIU", .Value = CDec(Format(fila("cantidad"), "###,##00.00"))}

                        .OrderLineReference = {
                            New UblLarsen.Ubl2.Cac.OrderLineReferenceType() With {
                              .LineID = New UblLarsen.Ubl2.Udt.IdentifierType With {.Value = fila("item").ToString}
                            }
                        }

                        .Item = New UblLarsen.Ubl2.Cac.ItemType With {
                            .Description = {New UblLarsen.Ubl2.Udt.TextType With {.Value = fila("descripcion").ToString}}
                        }

                        ' The seller's item code is the trimmed id_articulo.
                        .Item.SellersItemIdentification = New UblLarsen.Ubl2.Cac.ItemIdentificationType With {.ID = New UblLarsen.Ubl2.Udt.IdentifierType With {.Value = fila("id_articulo").ToString.Trim}}

                        ListadodeLineas.Add(Linea)

                    End With

                Next

                ' The lines are placed on the document only after the loop, in the same order as
                ' the detail rows.
                .DespatchLine = ListadodeLineas.ToArray

            End If

        End With

        ' When the detail view was empty, execution never reaches this point, because the early
        ' return already gave Nothing.
        Return pDN

    End Function

End Module
