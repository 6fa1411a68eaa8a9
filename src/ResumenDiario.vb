''' <summary>
''' Builds SUNAT-style UBL SummaryDocuments XML for sales stored in tbl_ventah and appends it to a
''' file. Each public function first reloads the company row from TBL_EMPRESA into module-level
''' variables. It then writes a fixed header that carries today's date and an ID cut out of the file
''' name. Next it queries the sales to include and turns each row into one summary line through
''' DetalleSumm. The four functions differ only in which sales they select: one sale by type,
''' terminal and number, or every type-03 sale of a cash box, each optionally limited to rows with
''' estado 99, which are sent with condition code 3. Double quotes are written as '|' while the text
''' is built and are swapped in just before the file is written, after which a firmadoCE.firmado
''' object's SignedXML is read.
''' </summary>
Module ResumenDiario

    ''' <summary>
    ''' Summarises the single sale named by Documento, a dash-separated key of type, terminal and
    ''' sale number such as "03-1-25"; Ruta is the file the XML is appended to and Filename supplies
    ''' the summary ID.
    ''' </summary>
    Public Function XMLSummaryDataBoleta(Documento As String, Corre As String, Ruta As String, Filename As String)
        Dim dsE As New DataSet
        dsE = CargaDS("SELECT * FROM TBL_EMPRESA")
        ' The company globals are refreshed only when exactly one row comes back; with zero or
        ' several rows they keep whatever they held before, and the header below uses RucEmpresa
        ' and NomEmpresa as they stand.
        If dsE.Tables(0).Rows.Count = 1 Then
            NomEmpresa = dsE.Tables(0).Rows(0).Item(1).ToString
            ' Columns 0 to 6 are read by position (0 is the RUC, 1 the name, 2 and 3 are joined
            ' with a space into the address), so the TBL_EMPRESA column order must not change.
            RucEmpresa = dsE.Tables(0).Rows(0).Item(0).ToString
            DirEmpresa = dsE.Tables(0).Rows(0).Item(2).ToString + " " + dsE.Tables(0).Rows(0).Item(3).ToString
            ComEmpresa = dsE.Tables(0).Rows(0).Item(4).ToString
            TelEmpresa = dsE.Tables(0).Rows(0).Item(6).ToString
            EmailEmpresa = dsE.Tables(0).Rows(0).Item(5).ToString
            ' From here columns are read by name, so Electronica, codpost, numdir and email must
            ' exist in TBL_EMPRESA or Item throws.
            EmisionElectronica = dsE.Tables(0).Rows(0).Item("Electronica").ToString
            CPosEmpresa = dsE.Tables(0).Rows(0).Item("codpost").ToString
            NumDirEmpresa = dsE.Tables(0).Rows(0).Item("numdir").ToString
            ' This overwrites the value read from column 5 above, so EmailEmpresa ends up holding
            ' the 'email' column.
            EmailEmpresa = dsE.Tables(0).Rows(0).Item("email").ToString
        End If
        dsE.Dispose()

        Dim _linea As String = ""
        Dim codigo As String
        ' Takes 17 characters starting at index 12, so Filename must be at least 29 characters
        ' long or Substring throws ArgumentOutOfRangeException.
        codigo = Filename.Substring(12, 17)
        ' Each '|' in these literals stands for a double quote and is replaced with Chr(34) once
        ' the whole text is built, so the attributes can be written without doubled quotes.
        _linea += "<?xml version=|1.0| encoding=|UTF-8|?>" + vbCrLf
        _linea += "<SummaryDocuments xmlns=|urn:sunat:names:specification:ubl:peru:schema:xsd:SummaryDocuments-1| xmlns:cac=|urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2| xmlns:cbc=|urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2| xmlns:ds=|http://www.w3.org/2000/09/xmldsig#| xmlns:ext=|urn:oasis:names:specification:ubl:schema:xsd:CommonExtensionComponents-2| xmlns:sac=|urn:sunat:names:specification:ubl:peru:schema:xsd:SunatAggregateComponents-1| xmlns:xsi=|http://www.w3.org/2001/XMLSchema-instance|>" + vbCrLf
        _linea += "<UBLExtensions xmlns=|urn:oasis:names:specification:ubl:schema:xsd:CommonExtensionComponents-2|>" + vbCrLf
        _linea += "<UBLExtension>" + vbCrLf
        _linea += "<ExtensionContent>" + vbCrLf
        _linea += "</ExtensionContent>" + vbCrLf
        _linea += "</UBLExtension>" + vbCrLf
        _linea += "</UBLExtensions>" + vbCrLf
        _linea += "<cbc:UBLVersionID>2.0</cbc:UBLVersionID>" + vbCrLf
        _linea += "<cbc:CustomizationID>1.1</cbc:CustomizationID>" + vbCrLf
        _linea += "<cbc:ID>" + codigo + "</cbc:ID>" + vbCrLf
        ' Both dates come from the machine clock at run time (date part only), not from the sales
        ' rows.
        _linea += " <cbc:ReferenceDate>" + Format(Now.Date, "yyyy-MM-dd") + "</cbc:ReferenceDate>" + vbCrLf
        _linea += "<cbc:IssueDate>" + Format(Now.Date, "yyyy-MM-dd") + "</cbc:IssueDate>" + vbCrLf
        _linea += "<cbc:Note>BOLETA DE VENTA</cbc:Note>" + vbCrLf
        _linea += "<cac:Signature>" + vbCrLf
        _linea += "<cbc:ID>" + RucEmpresa + "</cbc:ID>" + vbCrLf
        _linea += "<cac:SignatoryParty>" + vbCrLf
        _linea += "<cac:PartyIdentification>" + vbCrLf
        _linea += "<cbc:ID>" + RucEmpresa + "</cbc:ID>" + vbCrLf
        _linea += "</cac:PartyIdentification>" + vbCrLf
        _linea += "<cac:PartyName>" + vbCrLf
        ' SecurityElement.Escape turns <, >, &, quote and apostrophe in the company name into
        ' entities; the RUC and the ID are inserted unchanged.
        _linea += "<cbc:Name>" + System.Security.SecurityElement.Escape(NomEmpresa) + "</cbc:Name>" + vbCrLf
        _linea += "</cac:PartyName>" + vbCrLf
        _linea += "</cac:SignatoryParty>" + vbCrLf
        _linea += "<cac:DigitalSignatureAttachment>" + vbCrLf
        _linea += "<cac:ExternalReference>" + vbCrLf
        _linea += "<cbc:URI>" + RucEmpresa + "</cbc:URI>" + vbCrLf
        _linea += "</cac:ExternalReference>" + vbCrLf
        _linea += "</cac:DigitalSignatureAttachment>" + vbCrLf
        _linea += "</cac:Signature>" + vbCrLf
        _linea += "<cac:AccountingSupplierParty>" + vbCrLf
        _linea += "<cbc:CustomerAssignedAccountID>" + RucEmpresa + "</cbc:CustomerAssignedAccountID>" + vbCrLf
        _linea += "<cbc:AdditionalAccountID>6</cbc:AdditionalAccountID>" + vbCrLf
        _linea += " <cac:Party>" + vbCrLf
        _linea += " <cac:PartyLegalEntity>" + vbCrLf
        _linea += " <cbc:RegistrationName>" + System.Security.SecurityElement.Escape(NomEmpresa) + "</cbc:RegistrationName>" + vbCrLf
        _linea += " </cac:PartyLegalEntity>" + vbCrLf
        _linea += "</cac:Party>" + vbCrLf
        _linea += " </cac:AccountingSupplierParty>" + vbCrLf

        Dim _detalleinterno As String = ""
        Dim ds As New DataSet
        Dim linea As Integer = 0
        Dim aDocumento() As String
        ' Documento needs at least three dash-separated parts: 0 is the document type, 1 the
        ' terminal and 2 the sale number. With fewer parts, the indexing below raises
        ' IndexOutOfRangeException.
        aDocumento = Documento.Split("-"c)

        ' Val turns the terminal and sale parts into numbers and gives 0 for non-numeric text.
        ' Backslashes and apostrophes in the type part are doubled before it goes inside the
        ' quoted literal. Corre is 'B' plus the terminal padded to 3 digits and the sale padded to
        ' 7: terminal 1 and sale 25 give B001-0000025. The select column order matters because the
        ' loop reads row(0) to row(6) by position.
        ds = CargaDS("select tipdoc,concat('B', lpad(id_terminal,3,'0'),'-', lpad(id_venta,7,'0')) Corre, a.id_cliente, id_tipdoc,venta,subtotalb,impuestos, a.estado from (tbl_ventah a inner join tbl_clientes b on a.id_cliente=ruc) where id_terminal=" & Val(aDocumento(1)) & " and id_venta=" & Val(aDocumento(2)) & " and tipdoc='" & aDocumento(0).Replace("\", "\\").Replace("'", "''") & "' ")
        ' With no matching row the loop is skipped, and the document is written with the header
        ' only and no SummaryDocumentsLine.
        For Each row As Object In ds.Tables(0).Rows
            ' linea is raised before the call, so LineID values run 1, 2, 3 in query order.
            linea += 1
            Dim condition As Integer = 1
            condition = 1
            Dim xTot, xSubt, xImp As Double
            ' Rows with estado 99 are reported with a total of 1, split into base and tax by
            ' FactorIGV read as a percentage, instead of their stored amounts. With FactorIGV =
            ' 18, xSubt = Round(1 / 1.18, 2) = 0.85 and xImp = Round(0.85 * 0.18, 2) = 0.15, which
            ' add back to 1.00.
            If row("Estado") = 99 Then
                xTot = 1
                xSubt = Math.Round(xTot / (1 + (FactorIGV / 100)), 2)
                xImp = Math.Round(xSubt * (FactorIGV / 100), 2)
            Else
                ' Otherwise venta, subtotalb and impuestos are taken by position, and a DBNull in
                ' any of them makes the conversion to Double throw.
                xTot = row(4)
                xSubt = row(5)
                xImp = row(6)
            End If
            ' Arguments follow the select order: type, series-number, customer id and customer
            ' document type, then the three amounts and the condition code.
            _detalleinterno += DetalleSumm(linea, row(0), row(1), row(2), row(3), xTot, xSubt, xImp, condition)
        Next
        _linea += _detalleinterno
        _linea += "</SummaryDocuments>"
        ' The swap runs over the finished text, so any '|' that came from database values is
        ' turned into a double quote as well.
        Dim xlin As String = _linea.Replace("|", Chr(34))
        Dim path As String
        path = Ruta
        ' AppendText creates the file when Ruta does not exist; otherwise it keeps the existing
        ' content and the new document is written after it.
        Dim sw As System.IO.StreamWriter = System.IO.File.AppendText(path)
        sw.Write(xlin)
        sw.Flush()
        sw.Close()


        ' FIRMADO DE XML

        Dim oFirma As New firmadoCE.firmado
        Dim _strCertificadoCompleto As String = oFirma.SignedXML
    End Function

    ''' <summary>
    ''' Summarises every sale of cash box Caja whose tipdoc is '03'. The header matches
    ''' XMLSummaryDataBoleta except for the Note text.
    ''' </summary>
    Public Function XMLSummaryData(Caja As Integer, Corre As String, Ruta As String, Filename As String)
        Dim dsE As New DataSet
        dsE = CargaDS("SELECT * FROM TBL_EMPRESA")
        If dsE.Tables(0).Rows.Count = 1 Then
            NomEmpresa = dsE.Tables(0).Rows(0).Item(1).ToString
            RucEmpresa = dsE.Tables(0).Rows(0).Item(0).ToString
            DirEmpresa = dsE.Tables(0).Rows(0).Item(2).ToString + " " + dsE.Tables(0).Rows(0).Item(3).ToString
            ComEmpresa = dsE.Tables(0).Rows(0).Item(4).ToString
            TelEmpresa = dsE.Tables(0).Rows(0).Item(6).ToString
            EmailEmpresa = dsE.Tables(0).Rows(0).Item(5).ToString
            EmisionElectronica = dsE.Tables(0).Rows(0).Item("Electronica").ToString
            CPosEmpresa = dsE.Tables(0).Rows(0).Item("codpost").ToString
            NumDirEmpresa = dsE.Tables(0).Rows(0).Item("numdir").ToString
            EmailEmpresa = dsE.Tables(0).Rows(0).Item("email").ToString
        End If
        dsE.Dispose()

        Dim _linea As String = ""
        Dim codigo As String
        codigo = Filename.Substring(12, 17)
        _linea += "<?xml version=|1.0| encoding=|UTF-8|?>" + vbCrLf
        _linea += "<SummaryDocuments xmlns=|urn:sunat:names:specification:ubl:peru:schema:xsd:SummaryDocuments-1| xmlns:cac=|urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2| xmlns:cbc=|urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2| xmlns:ds=|http://www.w3.org/2000/09/xmldsig#| xmlns:ext=|urn:oasis:names:specification:ubl:schema:xsd:CommonExtensionComponents-2| xmlns:sac=|urn:sunat:names:specification:ubl:peru:schema:xsd:SunatAggregateComponents-1| xmlns:xsi=|http://www.w3.org/2001/XMLSchema-instance|>" + vbCrLf
        _linea += "<UBLExtensions xmlns=|urn:oasis:names:specification:ubl:schema:xsd:CommonExtensionComponents-2|>" + vbCrLf
        _linea += "<UBLExtension>" + vbCrLf
        _linea += "<ExtensionContent>" + vbCrLf
        _linea += "</ExtensionContent>" + vbCrLf
        _linea += "</UBLExtension>" + vbCrLf
        _linea += "</UBLExtensions>" + vbCrLf
        _linea += "<cbc:UBLVersionID>2.0</cbc:UBLVersionID>" + vbCrLf
        _linea += "<cbc:CustomizationID>1.1</cbc:CustomizationID>" + vbCrLf
        _linea += "<cbc:ID>" + codigo + "</cbc:ID>" + vbCrLf
        _linea += " <cbc:ReferenceDate>" + Format(Now.Date, "yyyy-MM-dd") + "</cbc:ReferenceDate>" + vbCrLf
        _linea += "<cbc:IssueDate>" + Format(Now.Date, "yyyy-MM-dd") + "</cbc:IssueDate>" + vbCrLf
        _linea += "<cbc:Note>CONSOLIDADO DE BOLETAS DE VENTA</cbc:Note>" + vbCrLf
        _linea += "<cac:Signature>" + vbCrLf
        _linea += "<cbc:ID>" + RucEmpresa + "</cbc:ID>" + vbCrLf
        _linea += "<cac:SignatoryParty>" + vbCrLf
        _linea += "<cac:PartyIdentification>" + vbCrLf
        _linea += "<cbc:ID>" + RucEmpresa + "</cbc:ID>" + vbCrLf
        _linea += "</cac:PartyIdentification>" + vbCrLf
        _linea += "<cac:PartyName>" + vbCrLf
        _linea += "<cbc:Name>" + System.Security.SecurityElement.Escape(NomEmpresa) + "</cbc:Name>" + vbCrLf
        _linea += "</cac:PartyName>" + vbCrLf
        _linea += "</cac:SignatoryParty>" + vbCrLf
        _linea += "<cac:DigitalSignatureAttachment>" + vbCrLf
        _linea += "<cac:ExternalReference>" + vbCrLf
        _linea += "<cbc:URI>" + RucEmpresa + "</cbc:URI>" + vbCrLf
        _linea += "</cac:ExternalReference>" + vbCrLf
        _linea += "</cac:DigitalSignatureAttachment>" + vbCrLf
        _linea += "</cac:Signature>" + vbCrLf
        _linea += "<cac:AccountingSupplierParty>" + vbCrLf
        _linea += "<cbc:CustomerAssignedAccountID>" + RucEmpresa + "</cbc:CustomerAssignedAccountID>" + vbCrLf
        _linea += "<cbc:AdditionalAccountID>6</cbc:AdditionalAccountID>" + vbCrLf
        _linea += " <cac:Party>" + vbCrLf
        _linea += " <cac:PartyLegalEntity>" + vbCrLf
        _linea += " <cbc:RegistrationName>" + System.Security.SecurityElement.Escape(NomEmpresa) + "</cbc:RegistrationName>" + vbCrLf
        _linea += " </cac:PartyLegalEntity>" + vbCrLf
        _linea += "</cac:Party>" + vbCrLf
        _linea += " </cac:AccountingSupplierParty>" + vbCrLf

        Dim _detalleinterno As String = ""
        Dim ds As New DataSet
        Dim linea As Integer = 0
        ' The CASE would give 'F' for other types, but with the tipdoc='03' filter every Corre
        ' here starts with 'B'. No estado filter is applied, so rows with estado 99 appear among
        ' the others and get the fixed amounts below.
        ds = CargaDS("select tipdoc,concat(case when tipdoc='03' then 'B' else 'F' end, lpad(id_terminal,3,'0'),'-', lpad(id_venta,7,'0')) Corre, a.id_cliente, id_tipdoc,venta,subtotalb,impuestos, a.estado from (tbl_ventah a inner join tbl_clientes b on a.id_cliente=ruc) where id_caja=" & Caja & " and tipdoc='03' ")
        For Each row As Object In ds.Tables(0).Rows
            linea += 1
            ' condition stays 1 for every row in this function, whatever the row's estado.
            Dim condition As Integer = 1
            condition = 1
            Dim xTot, xSubt, xImp As Double
            ' Same substitution as in XMLSummaryDataBoleta: rows with estado 99 report amounts
            ' derived from a total of 1.
            If row("Estado") = 99 Then
                xTot = 1
                xSubt = Math.Round(xTot / (1 + (FactorIGV / 100)), 2)
                xImp = Math.Round(xSubt * (FactorIGV / 100), 2)
            Else
                xTot = row(4)
                xSubt = row(5)
                xImp = row(6)
            End If
            _detalleinterno += DetalleSumm(linea, row(0), row(1), row(2), row(3), xTot, xSubt, xImp, condition)
        Next
        _linea += _detalleinterno
        _linea += "</SummaryDocuments>"
        Dim xlin As String = _linea.Replace("|", Chr(34))
        Dim path As String
        path = Ruta
        Dim sw As System.IO.StreamWriter = System.IO.File.AppendText(path)
        sw.Write(xlin)
        sw.Flush()
        sw.Close()


        ' FIRMADO DE XML

        Dim oFirma As New firmadoCE.firmado
        Dim _strCertificadoCompleto As String = oFirma.SignedXML
    End Function

    ''' <summary>
    ''' Like XMLSummaryData, but it keeps only the box's type-03 rows with estado 99, and each of
    ''' them goes out with condition code 3.
    ''' </summary>
    Public Function XMLSummaryDataMod(Caja As Integer, Corre As String, Ruta As String, Filename As String)
        Dim dsE As New DataSet
        dsE = CargaDS("SELECT * FROM TBL_EMPRESA")
        If dsE.Tables(0).Rows.Count = 1 Then
            NomEmpresa = dsE.Tables(0).Rows(0).Item(1).ToString
            RucEmpresa = dsE.Tables(0).Rows(0).Item(0).ToString
            DirEmpresa = dsE.Tables(0).Rows(0).Item(2).ToString + " " + dsE.Tables(0).Rows(0).Item(3).ToString
            ComEmpresa = dsE.Tables(0).Rows(0).Item(4).ToString
            TelEmpresa = dsE.Tables(0).Rows(0).Item(6).ToString
            EmailEmpresa = dsE.Tables(0).Rows(0).Item(5).ToString
            EmisionElectronica = dsE.Tables(0).Rows(0).Item("Electronica").ToString
            CPosEmpresa = dsE.Tables(0).Rows(0).Item("codpost").ToString
            NumDirEmpresa = dsE.Tables(0).Rows(0).Item("numdir").ToString
            EmailEmpresa = dsE.Tables(0).Rows(0).Item("email").ToString
        End If
        dsE.Dispose()

        Dim _linea As String = ""
        Dim codigo As String
        codigo = Filename.Substring(12, 17)
        _linea += "<?xml version=|1.0| encoding=|UTF-8|?>" + vbCrLf
        _linea += "<SummaryDocuments xmlns=|urn:sunat:names:specification:ubl:peru:schema:xsd:SummaryDocuments-1| xmlns:cac=|urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2| xmlns:cbc=|urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2| xmlns:ds=|http://www.w3.org/2000/09/xmldsig#| xmlns:ext=|urn:oasis:names:specification:ubl:schema:xsd:CommonExtensionComponents-2| xmlns:sac=|urn:sunat:names:specification:ubl:peru:schema:xsd:SunatAggregateComponents-1| xmlns:xsi=|http://www.w3.org/2001/XMLSchema-instance|>" + vbCrLf
        _linea += "<UBLExtensions xmlns=|urn:oasis:names:specification:ubl:schema:xsd:CommonExtensionComponents-2|>" + vbCrLf
        _linea += "<UBLExtension>" + vbCrLf
        _linea += "<ExtensionContent>" + vbCrLf
        _linea += "</ExtensionContent>" + vbCrLf
        _linea += "</UBLExtension>" + vbCrLf
        _linea += "</UBLExtensions>" + vbCrLf
        _linea += "<cbc:UBLVersionID>2.0</cbc:UBLVersionID>" + vbCrLf
        _linea += "<cbc:CustomizationID>1.1</cbc:CustomizationID>" + vbCrLf
        _linea += "<cbc:ID>" + codigo + "</cbc:ID>" + vbCrLf
        _linea += " <cbc:ReferenceDate>" + Format(Now.Date, "yyyy-MM-dd") + "</cbc:ReferenceDate>" + vbCrLf
        _linea += "<cbc:IssueDate>" + Format(Now.Date, "yyyy-MM-dd") + "</cbc:IssueDate>" + vbCrLf
        _linea += "<cbc:Note>BAJA DE BOLETAS DE VENTA</cbc:Note>" + vbCrLf
        _linea += "<cac:Signature>" + vbCrLf
        _linea += "<cbc:ID>" + RucEmpresa + "</cbc:ID>" + vbCrLf
        _linea += "<cac:SignatoryParty>" + vbCrLf
        _linea += "<cac:PartyIdentification>" + vbCrLf
        _linea += "<cbc:ID>" + RucEmpresa + "</cbc:ID>" + vbCrLf
        _linea += "</cac:PartyIdentification>" + vbCrLf
        _linea += "<cac:PartyName>" + vbCrLf
        _linea += "<cbc:Name>" + System.Security.SecurityElement.Escape(NomEmpresa) + "</cbc:Name>" + vbCrLf
        _linea += "</cac:PartyName>" + vbCrLf
        _linea += "</cac:SignatoryParty>" + vbCrLf
        _linea += "<cac:DigitalSignatureAttachment>" + vbCrLf
        _linea += "<cac:ExternalReference>" + vbCrLf
        _linea += "<cbc:URI>" + RucEmpresa + "</cbc:URI>" + vbCrLf
        _linea += "</cac:ExternalReference>" + vbCrLf
        _linea += "</cac:DigitalSignatureAttachment>" + vbCrLf
        _linea += "</cac:Signature>" + vbCrLf
        _linea += "<cac:AccountingSupplierParty>" + vbCrLf
        _linea += "<cbc:CustomerAssignedAccountID>" + RucEmpresa + "</cbc:CustomerAssignedAccountID>" + vbCrLf
        _linea += "<cbc:AdditionalAccountID>6</cbc:AdditionalAccountID>" + vbCrLf
        _linea += " <cac:Party>" + vbCrLf
        _linea += " <cac:PartyLegalEntity>" + vbCrLf
        _linea += " <cbc:RegistrationName>" + System.Security.SecurityElement.Escape(NomEmpresa) + "</cbc:RegistrationName>" + vbCrLf
        _linea += " </cac:PartyLegalEntity>" + vbCrLf
        _linea += "</cac:Party>" + vbCrLf
        _linea += " </cac:AccountingSupplierParty>" + vbCrLf

        Dim _detalleinterno As String = ""
        Dim ds As New DataSet
        Dim linea As Integer = 0
        ' Because of a.estado=99, every returned row takes the estado-99 branches below, so each
        ' line gets condition 3 and the amounts derived from a total of 1.
        ds = CargaDS("select tipdoc,concat(case when tipdoc='03' then 'B' else 'F' end, lpad(id_terminal,3,'0'),'-', lpad(id_venta,7,'0')) Corre, a.id_cliente, id_tipdoc,venta,subtotalb,impuestos, a.estado from (tbl_ventah a inner join tbl_clientes b on a.id_cliente=ruc) where id_caja=" & Caja & " and tipdoc='03' and a.estado=99")
        For Each row As Object In ds.Tables(0).Rows
            linea += 1
            Dim condition As Integer = 1
            ' ConditionCode is 3 for estado 99 and 1 otherwise, and it is passed straight into
            ' DetalleSumm.
            If row("Estado") = 99 Then
                condition = 3
            Else
                condition = 1
            End If

            Dim xTot, xSubt, xImp As Double
            If row("Estado") = 99 Then
                xTot = 1
                xSubt = Math.Round(xTot / (1 + (FactorIGV / 100)), 2)
                xImp = Math.Round(xSubt * (FactorIGV / 100), 2)
            Else
                xTot = row(4)
                xSubt = row(5)
                xImp = row(6)
            End If
            _detalleinterno += DetalleSumm(linea, row(0), row(1), row(2), row(3), xTot, xSubt, xImp, condition)
        Next
        _linea += _detalleinterno
        _linea += "</SummaryDocuments>"
        Dim xlin As String = _linea.Replace("|", Chr(34))
        Dim path As String
        path = Ruta
        Dim sw As System.IO.StreamWriter = System.IO.File.AppendText(path)
        sw.Write(xlin)
        sw.Flush()
        sw.Close()


        ' FIRMADO DE XML

        Dim oFirma As New firmadoCE.firmado
        Dim _strCertificadoCompleto As String = oFirma.SignedXML
    End Function

    ''' <summary>
    ''' Single-document counterpart of XMLSummaryDataMod: it selects the sale named by Documento as
    ''' XMLSummaryDataBoleta does, and keeps it only if its estado is 99.
    ''' </summary>
    Public Function XMLSummaryDataModBoleta(Documento As String, Corre As String, Ruta As String, Filename As String)
        Dim dsE As New DataSet
        dsE = CargaDS("SELECT * FROM TBL_EMPRESA")
        If dsE.Tables(0).Rows.Count = 1 Then
            NomEmpresa = dsE.Tables(0).Rows(0).Item(1).ToString
            RucEmpresa = dsE.Tables(0).Rows(0).Item(0).ToString
            DirEmpresa = dsE.Tables(0).Rows(0).Item(2).ToString + " " + dsE.Tables(0).Rows(0).Item(3).ToString
            ComEmpresa = dsE.Tables(0).Rows(0).Item(4).ToString
            TelEmpresa = dsE.Tables(0).Rows(0).Item(6).ToString
            EmailEmpresa = dsE.Tables(0).Rows(0).Item(5).ToString
            EmisionElectronica = dsE.Tables(0).Rows(0).Item("Electronica").ToString
            CPosEmpresa = dsE.Tables(0).Rows(0).Item("codpost").ToString
            NumDirEmpresa = dsE.Tables(0).Rows(0).Item("numdir").ToString
            EmailEmpresa = dsE.Tables(0).Rows(0).Item("email").ToString
        End If
        dsE.Dispose()

        Dim _linea As String = ""
        Dim codigo As String
        codigo = Filename.Substring(12, 17)
        _linea += "<?xml version=|1.0| encoding=|UTF-8|?>" + vbCrLf
        _linea += "<SummaryDocuments xmlns=|urn:sunat:names:specification:ubl:peru:schema:xsd:SummaryDocuments-1| xmlns:cac=|urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2| xmlns:cbc=|urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2| xmlns:ds=|http://www.w3.org/2000/09/xmldsig#| xmlns:ext=|urn:oasis:names:specification:ubl:schema:xsd:CommonExtensionComponents-2| xmlns:sac=|urn:sunat:names:specification:ubl:peru:schema:xsd:SunatAggregateComponents-1| xmlns:xsi=|http://www.w3.org/2001/XMLSchema-instance|>" + vbCrLf
        _linea += "<UBLExtensions xmlns=|urn:oasis:names:specification:ubl:schema:xsd:CommonExtensionComponents-2|>" + vbCrLf
        _linea += "<UBLExtension>" + vbCrLf
        _linea += "<ExtensionContent>" + vbCrLf
        _linea += "</ExtensionContent>" + vbCrLf
        _linea += "</UBLExtension>" + vbCrLf
        _linea += "</UBLExtensions>" + vbCrLf
        _linea += "<cbc:UBLVersionID>2.0</cbc:UBLVersionID>" + vbCrLf
        _linea += "<cbc:CustomizationID>1.1</cbc:CustomizationID>" + vbCrLf
        _linea += "<cbc:ID>" + codigo + "</cbc:ID>" + vbCrLf
        _linea += " <cbc:ReferenceDate>" + Format(Now.Date, "yyyy-MM-dd") + "</cbc:ReferenceDate>" + vbCrLf
        _linea += "<cbc:IssueDate>" + Format(Now.Date, "yyyy-MM-dd") + "</cbc:IssueDate>" + vbCrLf
        _linea += "<cbc:Note>BAJA DE BOLETAS DE VENTA</cbc:Note>" + vbCrLf
        _linea += "<cac:Signature>" + vbCrLf
        _linea += "<cbc:ID>" + RucEmpresa + "</cbc:ID>" + vbCrLf
        _linea += "<cac:SignatoryParty>" + vbCrLf
        _linea += "<cac:PartyIdentification>" + vbCrLf
        _linea += "<cbc:ID>" + RucEmpresa + "</cbc:ID>" + vbCrLf
        _linea += "</cac:PartyIdentification>" + vbCrLf
        _linea += "<cac:PartyName>" + vbCrLf
        _linea += "<cbc:Name>" + System.Security.SecurityElement.Escape(NomEmpresa) + "</cbc:Name>" + vbCrLf
        _linea += "</cac:PartyName>" + vbCrLf
        _linea += "</cac:SignatoryParty>" + vbCrLf
        _linea += "<cac:DigitalSignatureAttachment>" + vbCrLf
        _linea += "<cac:ExternalReference>" + vbCrLf
        _linea += "<cbc:URI>" + RucEmpresa + "</cbc:URI>" + vbCrLf
        _linea += "</cac:ExternalReference>" + vbCrLf
        _linea += "</cac:DigitalSignatureAttachment>" + vbCrLf
        _linea += "</cac:Signature>" + vbCrLf
        _linea += "<cac:AccountingSupplierParty>" + vbCrLf
        _linea += "<cbc:CustomerAssignedAccountID>" + RucEmpresa + "</cbc:CustomerAssignedAccountID>" + vbCrLf
        _linea += "<cbc:AdditionalAccountID>6</cbc:AdditionalAccountID>" + vbCrLf
        _linea += " <cac:Party>" + vbCrLf
        _linea += " <cac:PartyLegalEntity>" + vbCrLf
        _linea += " <cbc:RegistrationName>" + System.Security.SecurityElement.Escape(NomEmpresa) + "</cbc:RegistrationName>" + vbCrLf
        _linea += " </cac:PartyLegalEntity>" + vbCrLf
        _linea += "</cac:Party>" + vbCrLf
        _linea += " </cac:AccountingSupplierParty>" + vbCrLf

        Dim _detalleinterno As String = ""
        Dim ds As New DataSet
        Dim linea As Integer = 0
        Dim aDocumento() As String
        ' Same Documento layout as in XMLSummaryDataBoleta: type, terminal and sale number in
        ' parts 0, 1 and 2.
        aDocumento = Documento.Split("-"c)

        ' Here the series letter depends on tipdoc: 'B' for 03, the first character of COMENTARIOS
        ' for 07, and 'F' otherwise. For example, tipdoc 07 with COMENTARIOS starting with B,
        ' terminal 2 and sale 8 gives B002-0000008. If the sale's estado is not 99, no row comes
        ' back and the file gets a header with no lines.
        ds = CargaDS("select tipdoc,concat(case when tipdoc='03' then 'B' else case when tipdoc='07' then LEFT(COMENTARIOS,1) else 'F' end end, lpad(id_terminal,3,'0'),'-', lpad(id_venta,7,'0')) Corre, a.id_cliente, id_tipdoc,venta,subtotalb,impuestos, a.estado from (tbl_ventah a inner join tbl_clientes b on a.id_cliente=ruc) where id_terminal=" & Val(aDocumento(1)) & " and id_venta=" & Val(aDocumento(2)) & " and tipdoc='" & aDocumento(0).Replace("\", "\\").Replace("'", "''") & "' and a.estado=99")
        For Each row As Object In ds.Tables(0).Rows
            linea += 1
            Dim condition As Integer = 1
            ' As in XMLSummaryDataMod, the estado filter means this branch is the one taken, so
            ' the line carries condition 3.
            If row("Estado") = 99 Then
                condition = 3
            Else
                condition = 1
            End If

            Dim xTot, xSubt, xImp As Double
            If row("Estado") = 99 Then
                xTot = 1
                xSubt = Math.Round(xTot / (1 + (FactorIGV / 100)), 2)
                xImp = Math.Round(xSubt * (FactorIGV / 100), 2)
            Else
                xTot = row(4)
                xSubt = row(5)
                xImp = row(6)
            End If
            _detalleinterno += DetalleSumm(linea, row(0), row(1), row(2), row(3), xTot, xSubt, xImp, condition)
        Next
        _linea += _detalleinterno
        _linea += "</SummaryDocuments>"
        Dim xlin As String = _linea.Replace("|", Chr(34))
        Dim path As String
        path = Ruta
        Dim sw As System.IO.StreamWriter = System.IO.File.AppendText(path)
        sw.Write(xlin)
        sw.Flush()
        sw.Close()


        ' FIRMADO DE XML

        Dim oFirma As New firmadoCE.firmado
        Dim _strCertificadoCompleto As String = oFirma.SignedXML
    End Function

    ''' <summary>
    ''' Builds one sac:SummaryDocumentsLine and returns it as text for the caller to concatenate.
    ''' td, dc, rc and tc are written unchanged, without escaping. total goes to TotalAmount,
    ''' subtotal to PaidAmount and igv to both TaxAmount elements, all in currency PEN.
    ''' </summary>
    Private Function DetalleSumm(linea As Integer, td As String, dc As String, rc As String, tc As String, total As Double, subtotal As Double, igv As Double, condition As Integer) As String
        Dim _detalleinterno As String = ""

        _detalleinterno += "<sac:SummaryDocumentsLine>" + vbCrLf
        ' linea is joined with & so the Integer is turned into text; with + VB would attempt
        ' numeric addition against the string.
        _detalleinterno += "<cbc:LineID>" & linea & "</cbc:LineID>" + vbCrLf
        _detalleinterno += "<cbc:DocumentTypeCode>" + td + "</cbc:DocumentTypeCode>" + vbCrLf
        _detalleinterno += "<cbc:ID>" + dc + "</cbc:ID>" + vbCrLf
        _detalleinterno += "<cac:AccountingCustomerParty>" + vbCrLf
        _detalleinterno += "<cbc:CustomerAssignedAccountID>" + rc + "</cbc:CustomerAssignedAccountID>" + vbCrLf
        _detalleinterno += "<cbc:AdditionalAccountID>" + tc + "</cbc:AdditionalAccountID>" + vbCrLf
        _detalleinterno += "</cac:AccountingCustomerParty>" + vbCrLf
        _detalleinterno += "<cac:Status>" + vbCrLf
        ' condition comes from the caller: XMLSummaryDataBoleta and XMLSummaryData always pass 1,
        ' and the two Mod functions pass 3 for estado 99 rows.
        _detalleinterno += "<cbc:ConditionCode>" & condition & "</cbc:ConditionCode>" + vbCrLf
        _detalleinterno += "</cac:Status>" + vbCrLf
        ' The "#####0.00" pattern gives at least one integer digit and exactly two decimals: 0.5
        ' becomes 0.50 and 1234.567 becomes 1234.57. The leading # marks do not cap how many
        ' digits are shown.
        _detalleinterno += "<sac:TotalAmount currencyID=|PEN|>" + Format(total, "#####0.00") + "</sac:TotalAmount>" + vbCrLf
        _detalleinterno += "<sac:BillingPayment>" + vbCrLf
        _detalleinterno += "<cbc:PaidAmount currencyID=|PEN|>" + Format(subtotal, "#####0.00") + "</cbc:PaidAmount>" + vbCrLf
        _detalleinterno += "<cbc:InstructionID>01</cbc:InstructionID>" + vbCrLf
        _detalleinterno += "</sac:BillingPayment>" + vbCrLf

        ' TOTALES INFERIORES _detalleinterno 

        _detalleinterno += "<cac:TaxTotal>" + vbCrLf
        ' The same igv value fills TaxTotal and its single TaxSubtotal, so the two amounts always
        ' match. This shorter pattern formats numbers the same way as the one used for the totals.
        _detalleinterno += "<cbc:TaxAmount currencyID=|PEN|>" + Format(igv, "####0.00") + "</cbc:TaxAmount>" + vbCrLf
        _detalleinterno += "<cac:TaxSubtotal>" + vbCrLf
        _detalleinterno += "<cbc:TaxAmount currencyID=|PEN|>" + Format(igv, "####0.00") + "</cbc:TaxAmount>" + vbCrLf
        _detalleinterno += "<cac:TaxCategory>" + vbCrLf
        _detalleinterno += "<cac:TaxScheme>" + vbCrLf
        ' The tax scheme block is fixed, so every line reports its tax under scheme ID 1000 with
        ' name IGV and type code VAT.
        _detalleinterno += "<cbc:ID>1000</cbc:ID>" + vbCrLf
        _detalleinterno += "<cbc:Name>IGV</cbc:Name>" + vbCrLf
        _detalleinterno += "<cbc:TaxTypeCode>VAT</cbc:TaxTypeCode>" + vbCrLf
        _detalleinterno += "</cac:TaxScheme>" + vbCrLf
        _detalleinterno += "</cac:TaxCategory>" + vbCrLf
        _detalleinterno += "</cac:TaxSubtotal>" + vbCrLf
        _detalleinterno += "</cac:TaxTotal>" + vbCrLf

        ' The block ends with a line break, so the loop in each caller can append successive lines
        ' directly.
        _detalleinterno += "</sac:SummaryDocumentsLine>" + vbCrLf
        Return _detalleinterno
    End Function
End Module
