' Builds a UBL VoidedDocuments XML for SUNAT from the company row and from voided sales in
' tbl_ventah, appends it to a file, then calls the firmadoCE signer. Both public functions reload
' the company data into module-level variables. Each then writes the same header, Signature and
' supplier blocks, and adds one Detalle line per matching sale, numbered from 1.
' XMLBajaDataFacturas selects one document named by a type-terminal-sale key, while XMLBajaData
' selects every voided type-01 sale of a cash box. Double quotes inside the literals are written
' as | and swapped for real quotes only after the whole text is built.
Imports System.Xml
Imports System.IO
Module Baja


    ''' <summary>
    ''' Caja is a key such as "01-2-345", split on "-" into document type, terminal and sale number;
    ''' fewer than three parts throws at the index lookups. Corre is not read. Filename must hold at
    ''' least 29 characters, because the 17 characters from index 12 become the document ID.
    ''' </summary>
    Function XMLBajaDataFacturas(Caja As String, Corre As String, Ruta As String, Filename As String)

        Dim dsEmpresa As New DataSet
        dsEmpresa = CargaDS("SELECT * FROM TBL_EMPRESA")
        ' The company globals are refreshed only when TBL_EMPRESA has exactly one row; otherwise
        ' they keep whatever values they held before this call.
        If dsEmpresa.Tables(0).Rows.Count = 1 Then
            NomEmpresa = dsEmpresa.Tables(0).Rows(0).Item(1).ToString
            RucEmpresa = dsEmpresa.Tables(0).Rows(0).Item(0).ToString
            DirEmpresa = dsEmpresa.Tables(0).Rows(0).Item(2).ToString & " " & dsEmpresa.Tables(0).Rows(0).Item(3).ToString
            ComEmpresa = dsEmpresa.Tables(0).Rows(0).Item(4).ToString
            TelEmpresa = dsEmpresa.Tables(0).Rows(0).Item(6).ToString
            EmailEmpresa = dsEmpresa.Tables(0).Rows(0).Item(5).ToString

            EmisionElectronica = dsEmpresa.Tables(0).Rows(0).Item("Electronica").ToString

            CPosEmpresa = dsEmpresa.Tables(0).Rows(0).Item("codpost").ToString
            NumDirEmpresa = dsEmpresa.Tables(0).Rows(0).Item("numdir").ToString
            ' EmailEmpresa was already set from column 5; this named-column read overwrites it, so
            ' the email column's value is the one that remains.
            EmailEmpresa = dsEmpresa.Tables(0).Rows(0).Item("email").ToString


        End If
        dsEmpresa.Dispose()

        Dim BajarXML As String = ""


        ' Here | stands for a double quote; the Replace after the closing tag turns every | into
        ' Chr(34).
        BajarXML += "<?xml version=|1.0| encoding=|UTF-8|?>" & vbCrLf

        BajarXML += "<VoidedDocuments xmlns=|urn:sunat:names:specification:ubl:peru:schema:xsd:VoidedDocuments-1| xmlns:cac=|urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2| xmlns:cbc=|urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2| xmlns:ds=|http://www.w3.org/2000/09/xmldsig#| xmlns:ext=|urn:oasis:names:specification:ubl:schema:xsd:CommonExtensionComponents-2| xmlns:sac=|urn:sunat:names:specification:ubl:peru:schema:xsd:SunatAggregateComponents-1| xmlns:xsi=|http://www.w3.org/2001/XMLSchema-instance|>" & vbCrLf
        BajarXML += "<UBLExtensions xmlns=|urn:oasis:names:specification:ubl:schema:xsd:CommonExtensionComponents-2|>" & vbCrLf
        BajarXML += "<UBLExtension>" & vbCrLf
        BajarXML += "<ExtensionContent>" & vbCrLf
        BajarXML += "</ExtensionContent>" & vbCrLf
        BajarXML += "</UBLExtension>" & vbCrLf
        BajarXML += "</UBLExtensions>" & vbCrLf

        BajarXML += "<cbc:UBLVersionID>2.0</cbc:UBLVersionID>" & vbCrLf
        BajarXML += "<cbc:CustomizationID>1.0</cbc:CustomizationID>" & vbCrLf

        ' For a 30-character Filename, Substring(12, 17) returns characters 12 through 28. A name
        ' shorter than 29 characters raises ArgumentOutOfRangeException.
        Dim ComID As String = Filename.Substring(12, 17)
        BajarXML += "<cbc:ID>" & ComID & "</cbc:ID>" & vbCrLf
        ' ReferenceDate comes from the shared FechaEMitida, which must be set before this call;
        ' IssueDate is always today's date.
        BajarXML += " <cbc:ReferenceDate>" & Format(FechaEMitida, "yyyy-MM-dd") & "</cbc:ReferenceDate>" & vbCrLf
        BajarXML += "<cbc:IssueDate>" & Format(Now.Date, "yyyy-MM-dd") & "</cbc:IssueDate>" & vbCrLf

        BajarXML += "<cac:Signature>" & vbCrLf
        BajarXML += " <cbc:ID>" & RucEmpresa & "</cbc:ID>" & vbCrLf
        BajarXML += "<cac:SignatoryParty>" & vbCrLf
        BajarXML += " <cac:PartyIdentification>" & vbCrLf
        BajarXML += " <cbc:ID>" & RucEmpresa & "</cbc:ID>" & vbCrLf
        BajarXML += "</cac:PartyIdentification>" & vbCrLf
        BajarXML += " <cac:PartyName>" & vbCrLf
        ' Escape turns &, <, >, quotes and apostrophes in the company name into XML entities; the
        ' RUC values are inserted as they are.
        BajarXML += " <cbc:Name>" & System.Security.SecurityElement.Escape(NomEmpresa) & "</cbc:Name>" & vbCrLf
        BajarXML += " </cac:PartyName>" & vbCrLf
        BajarXML += "</cac:SignatoryParty>" & vbCrLf
        BajarXML += "<cac:DigitalSignatureAttachment>" & vbCrLf
        BajarXML += "<cac:ExternalReference>" & vbCrLf
        BajarXML += "<cbc:URI>" & RucEmpresa & "</cbc:URI>" & vbCrLf
        BajarXML += "</cac:ExternalReference>" & vbCrLf
        BajarXML += "</cac:DigitalSignatureAttachment>" & vbCrLf
        BajarXML += "</cac:Signature>" & vbCrLf

        BajarXML += "<cac:AccountingSupplierParty>" & vbCrLf
        BajarXML += "<cbc:CustomerAssignedAccountID>" & RucEmpresa & "</cbc:CustomerAssignedAccountID>" & vbCrLf
        BajarXML += "<cbc:AdditionalAccountID>6</cbc:AdditionalAccountID>" & vbCrLf
        BajarXML += " <cac:Party>" & vbCrLf
        BajarXML += " <cac:PartyLegalEntity>" & vbCrLf
        BajarXML += " <cbc:RegistrationName>" & System.Security.SecurityElement.Escape(NomEmpresa) & "</cbc:RegistrationName>" & vbCrLf
        BajarXML += " </cac:PartyLegalEntity>" & vbCrLf
        BajarXML += "</cac:Party>" & vbCrLf
        BajarXML += " </cac:AccountingSupplierParty>" & vbCrLf


        Dim lineasBaja As String = ""

        Dim dsD As New DataSet

        Dim K As Integer = 0

        Dim Separador As String() = Caja.Split("-")


        ' Val turns the terminal and sale parts into numbers, with non-numeric text giving 0.
        ' Doubling apostrophes keeps the type inside its SQL literal. For "01-2-345" the row
        ' returns tipdoc 01, Serie F002 (B only for type 03, terminal padded to three digits) and
        ' Corre 0000345. Only sales with estado 99 are picked.
        dsD = CargaDS("select tipdoc,concat(case when tipdoc='03' then 'B' else 'F' end, lpad(id_terminal,3,'0')) Serie, lpad(id_venta,7,'0') Corre  from tbl_ventah where id_terminal=" & Val(Separador(1)) & " and id_venta=" & Val(Separador(2)) & " and tipdoc='" & Separador(0).Replace("'", "''") & "' and estado=99")

        ' Each row becomes one VoidedDocumentsLine, and K gives LineID 1, 2, 3 in query order.
        ' With no matching row, the document holds only the header, signature and supplier blocks.
        For Each Actual As DataRow In dsD.Tables(0).Rows
            K += 1
            lineasBaja += Detalle(K, Actual(0), Actual(1), Actual(2))
        Next

        BajarXML += lineasBaja

        BajarXML += "</VoidedDocuments>"


        ' Replace runs over the whole text, so any | that came from the company name or the
        ' database also becomes a double quote.
        Dim xmls As String = BajarXML.Replace("|", Chr(34))
        ' AppendText creates the file at Ruta if it is missing and otherwise writes at its end, so
        ' two calls with the same path leave two documents in one file.
        Dim sw2 As System.IO.StreamWriter = System.IO.File.AppendText(Ruta)

        sw2.Write(xmls)

        sw2.Flush()

        ' Closing the writer releases the file before firmadoCE is called.
        sw2.Close()

        Dim data As New firmadoCE.firmado

        Dim rp As String = data.SignedXML()

    End Function

    ''' <summary>
    ''' Follows the same build as XMLBajaDataFacturas, with three differences. Caja is a numeric
    ''' cash-box id, ReferenceDate is today instead of FechaEMitida, and the lines cover every
    ''' voided type-01 sale of that box rather than one keyed document. Corre is not read here
    ''' either.
    ''' </summary>
    Function XMLBajaData(Caja As Integer, Corre As String, Ruta As String, Filename As String)

        Dim dsEmpresa As New DataSet
        dsEmpresa = CargaDS("SELECT * FROM TBL_EMPRESA")
        If dsEmpresa.Tables(0).Rows.Count = 1 Then
            NomEmpresa = dsEmpresa.Tables(0).Rows(0).Item(1).ToString
            RucEmpresa = dsEmpresa.Tables(0).Rows(0).Item(0).ToString
            DirEmpresa = dsEmpresa.Tables(0).Rows(0).Item(2).ToString & " " & dsEmpresa.Tables(0).Rows(0).Item(3).ToString
            ComEmpresa = dsEmpresa.Tables(0).Rows(0).Item(4).ToString
            TelEmpresa = dsEmpresa.Tables(0).Rows(0).Item(6).ToString
            EmailEmpresa = dsEmpresa.Tables(0).Rows(0).Item(5).ToString

            EmisionElectronica = dsEmpresa.Tables(0).Rows(0).Item("Electronica").ToString

            CPosEmpresa = dsEmpresa.Tables(0).Rows(0).Item("codpost").ToString
            NumDirEmpresa = dsEmpresa.Tables(0).Rows(0).Item("numdir").ToString
            EmailEmpresa = dsEmpresa.Tables(0).Rows(0).Item("email").ToString


        End If
        dsEmpresa.Dispose()

        Dim BajarXML As String = ""


        BajarXML += "<?xml version=|1.0| encoding=|UTF-8|?>" & vbCrLf

        BajarXML += "<VoidedDocuments xmlns=|urn:sunat:names:specification:ubl:peru:schema:xsd:VoidedDocuments-1| xmlns:cac=|urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2| xmlns:cbc=|urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2| xmlns:ds=|http://www.w3.org/2000/09/xmldsig#| xmlns:ext=|urn:oasis:names:specification:ubl:schema:xsd:CommonExtensionComponents-2| xmlns:sac=|urn:sunat:names:specification:ubl:peru:schema:xsd:SunatAggregateComponents-1| xmlns:xsi=|http://www.w3.org/2001/XMLSchema-instance|>" & vbCrLf
        BajarXML += "<UBLExtensions xmlns=|urn:oasis:names:specification:ubl:schema:xsd:CommonExtensionComponents-2|>" & vbCrLf
        BajarXML += "<UBLExtension>" & vbCrLf
        BajarXML += "<ExtensionContent>" & vbCrLf
        BajarXML += "</ExtensionContent>" & vbCrLf
        BajarXML += "</UBLExtension>" & vbCrLf
        BajarXML += "</UBLExtensions>" & vbCrLf

        BajarXML += "<cbc:UBLVersionID>2.0</cbc:UBLVersionID>" & vbCrLf
        BajarXML += "<cbc:CustomizationID>1.0</cbc:CustomizationID>" & vbCrLf

        Dim ComID As String = Filename.Substring(12, 17)
        BajarXML += "<cbc:ID>" & ComID & "</cbc:ID>" & vbCrLf
        ' ReferenceDate and IssueDate are both today, so the two dates always match in this
        ' variant.
        BajarXML += " <cbc:ReferenceDate>" & Format(Now.Date, "yyyy-MM-dd") & "</cbc:ReferenceDate>" & vbCrLf
        BajarXML += "<cbc:IssueDate>" & Format(Now.Date, "yyyy-MM-dd") & "</cbc:IssueDate>" & vbCrLf

        BajarXML += "<cac:Signature>" & vbCrLf
        BajarXML += " <cbc:ID>" & RucEmpresa & "</cbc:ID>" & vbCrLf
        BajarXML += "<cac:SignatoryParty>" & vbCrLf
        BajarXML += " <cac:PartyIdentification>" & vbCrLf
        BajarXML += " <cbc:ID>" & RucEmpresa & "</cbc:ID>" & vbCrLf
        BajarXML += "</cac:PartyIdentification>" & vbCrLf
        BajarXML += " <cac:PartyName>" & vbCrLf
        BajarXML += " <cbc:Name>" & System.Security.SecurityElement.Escape(NomEmpresa) & "</cbc:Name>" & vbCrLf
        BajarXML += " </cac:PartyName>" & vbCrLf
        BajarXML += "</cac:SignatoryParty>" & vbCrLf
        BajarXML += "<cac:DigitalSignatureAttachment>" & vbCrLf
        BajarXML += "<cac:ExternalReference>" & vbCrLf
        BajarXML += "<cbc:URI>" & RucEmpresa & "</cbc:URI>" & vbCrLf
        BajarXML += "</cac:ExternalReference>" & vbCrLf
        BajarXML += "</cac:DigitalSignatureAttachment>" & vbCrLf
        BajarXML += "</cac:Signature>" & vbCrLf

        BajarXML += "<cac:AccountingSupplierParty>" & vbCrLf
        BajarXML += "<cbc:CustomerAssignedAccountID>" & RucEmpresa & "</cbc:CustomerAssignedAccountID>" & vbCrLf
        BajarXML += "<cbc:AdditionalAccountID>6</cbc:AdditionalAccountID>" & vbCrLf
        BajarXML += " <cac:Party>" & vbCrLf
        BajarXML += " <cac:PartyLegalEntity>" & vbCrLf
        BajarXML += " <cbc:RegistrationName>" & System.Security.SecurityElement.Escape(NomEmpresa) & "</cbc:RegistrationName>" & vbCrLf
        BajarXML += " </cac:PartyLegalEntity>" & vbCrLf
        BajarXML += "</cac:Party>" & vbCrLf
        BajarXML += " </cac:AccountingSupplierParty>" & vbCrLf


        Dim lineasBaja As String = ""

        Dim dsD As New DataSet

        Dim K As Integer = 0

        ' With tipdoc fixed to '01', the CASE never yields B, so each Serie is F plus the terminal
        ' padded to three digits; for example, terminal 7 gives F007. Caja is an Integer, so it
        ' goes into the SQL as plain digits.
        dsD = CargaDS("select tipdoc,concat(case when tipdoc='03' then 'B' else 'F' end, lpad(id_terminal,3,'0')) Serie, lpad(id_venta,7,'0') Corre  from tbl_ventah where id_caja=" & Caja & " and tipdoc='01' and estado=99")

        For Each Actual As DataRow In dsD.Tables(0).Rows
            K += 1
            lineasBaja += Detalle(K, Actual(0), Actual(1), Actual(2))
        Next

        BajarXML += lineasBaja

        BajarXML += "</VoidedDocuments>"


        Dim xmls As String = BajarXML.Replace("|", Chr(34))
        Dim sw2 As System.IO.StreamWriter = System.IO.File.AppendText(Ruta)

        sw2.Write(xmls)

        sw2.Flush()

        sw2.Close()

        Dim data As New firmadoCE.firmado

        Dim rp As String = data.SignedXML()

    End Function
    ''' <summary>
    ''' Returns one VoidedDocumentsLine block for the caller to concatenate. Callers pass the
    ''' tipdoc, Serie and Corre columns in that order. td, sr and cr are placed in the XML as given,
    ''' without escaping.
    ''' </summary>
    Private Function Detalle(ByVal linea As Integer, ByVal td As String, ByVal sr As String, ByVal cr As String) As String
        Dim lineaBaja As String = ""

        lineaBaja += " <sac:VoidedDocumentsLine>" & vbCrLf
        ' linea is the running counter from the caller, so LineID values are consecutive from 1
        ' within one document.
        lineaBaja += "<cbc:LineID>" & linea & "</cbc:LineID>" & vbCrLf
        lineaBaja += " <cbc:DocumentTypeCode>" & td & "</cbc:DocumentTypeCode>" & vbCrLf
        lineaBaja += " <sac:DocumentSerialID>" & sr & "</sac:DocumentSerialID>" & vbCrLf
        lineaBaja += "<sac:DocumentNumberID>" & cr & "</sac:DocumentNumberID>" & vbCrLf
        ' Every voided line carries this same fixed reason text, whatever the document type.
        lineaBaja += " <sac:VoidReasonDescription>ANULACIÓN DE OPERACIÓN</sac:VoidReasonDescription>" & vbCrLf
        lineaBaja += " </sac:VoidedDocumentsLine>" & vbCrLf

        Return lineaBaja
    End Function


End Module
