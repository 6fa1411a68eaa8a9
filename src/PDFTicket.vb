' Builds a narrow roll-paper PDF receipt for one stored sale, keyed by terminal series,
' correlative number and document-type code, and can then send it to the printer set up for this
' computer. PdfTickets runs separate queries for company, sale header, client, detail lines,
' applied advances, payments and signature data. It stacks the results as successive iTextSharp
' tables on a single very tall page. The nested CustomDashedLineSeparator draws the dashed rule
' held in one shared cell, which is reused between sections of several tables. The file is closed
' before the printer lookup, and the method returns its path.
Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf

Module PDFTicket

    ''' <summary>
    ''' Serie, Correlativo and tipdoc together locate the sale in tbl_ventah and its related tables.
    ''' The Impresora argument is overwritten by the printer found at the end, so that lookup
    ''' decides where the file prints. With Prin False the PDF is only written. Any exception, from
    ''' a query, a type conversion or file access, is shown in a message box, and the function then
    ''' ends without a Return and yields Nothing, so callers must check the result.
    ''' </summary>
    Public Function PdfTickets(ByVal Serie As Integer, ByVal Correlativo As Integer, ByVal tipdoc As String,
                               ByVal Impresora As String, ByVal PaperSizeO As Integer, Optional ByVal Prin As Boolean = True) As String
        Try


            Dim razonsocial As String = ""
            Dim ruc As String = ""
            Dim RUCEmp As String = ""
            Dim direcempresa As String = ""


            Dim tels As String = ""
            Dim moddad As String = ""
            Dim Electronica As Boolean = False

            Dim Ds2 As New DataSet
            ' Company fields are read by column position, and only when the table holds exactly
            ' one row. With zero or several rows every header field stays empty and Electronica
            ' stays False.
            Ds2 = BDTools.CargaDS("SELECT * FROM TBL_EMPRESA ")

            If Ds2.Tables(0).Rows.Count = 1 Then

                razonsocial = Ds2.Tables(0).Rows(0)(1).ToString
                RUCEmp = "R.U.C. " & Ds2.Tables(0).Rows(0)(0).ToString
                direcempresa = Ds2.Tables(0).Rows(0)(2).ToString + vbCrLf + Ds2.Tables(0).Rows(0)(3).ToString
                ruc = Ds2.Tables(0).Rows(0)(4).ToString
                tels = Ds2.Tables(0).Rows(0)(6).ToString
                moddad = Ds2.Tables(0).Rows(0)(5).ToString
                ' The column text is converted implicitly to Boolean. Text that is neither a
                ' boolean word nor a number raises an exception, which ends in the Catch.
                Electronica = Ds2.Tables(0).Rows(0)("Electronica").ToString

            End If
            Ds2.Dispose()

            Dim month As String = ""
            Dim saleCod As String = ""
            Dim TDPDF As String = ""
            ' The word is appended to the document title only when the company row marks
            ' electronic issuing.
            If Electronica Then
                month = "ELECTRÓNICA"
            End If
            Dim cajaauto As String = ""
            ' The type code picks the printed title and the prefix letter of the number. For 07
            ' and 08 the prefix is the first two characters of the sale's comentarios column. 09
            ' gets the prefix T and an empty title, and any other code leaves both empty.
            Select Case tipdoc
                Case "03"
                    TDPDF = "B"
                    saleCod = "BOLETA DE VENTA " & month
                Case "01"
                    TDPDF = "F"
                    saleCod = "FACTURA " & month
                Case "07"
                    saleCod = "NOTA DE CRÉDITO " & month
                    TDPDF = Conexion.BuscarDato("select left(comentarios,2) from tbl_ventah where id_terminal=" & Serie & " and id_venta=" & Correlativo & " and tipdoc='" & tipdoc & "'", 0)
                Case "08"
                    saleCod = "NOTA DE DÉBITO " & month
                    TDPDF = Conexion.BuscarDato("select left(comentarios,2) from tbl_ventah where id_terminal=" & Serie & " and id_venta=" & Correlativo & " and tipdoc='" & tipdoc & "'", 0)
                Case "09"
                    TDPDF = "T"
            End Select
            Dim Dtt As String = saleCod
            ' For tipdoc 03, Serie 1 and Correlativo 45 this gives B001-0000045. Values longer
            ' than the pad width are kept whole.
            Dim NumSalePDF As String = TDPDF & Serie.ToString.PadLeft(3, "0"c) & "-" & Correlativo.ToString.PadLeft(7, "0"c)
            ' Escaped copy of the type code for the queries that quote it as text.
            Dim tipdocSql As String = MySql.Data.MySqlClient.MySqlHelper.EscapeString(tipdoc)


            Dim spacer As Double = 0
            Dim spacer2 As Double = 0
            Dim latodividor As Double = 0
            Dim Ancho As Integer = 20
            Dim Fullalto As Double = 5000

            'Declare a new iTextSharp.text.Document and its corresponding file name

            Dim FileName As String = Declaraciones.RutaEnviadosCliente & Declaraciones.RucdeEmpresa & "-" & tipdoc & "-" & NumSalePDF & ".pdf"
            ' The page is 136.5 points wide and Fullalto points tall. A receipt of normal length
            ' therefore fits on one page instead of breaking, and the unused height stays blank.
            Dim rect As New Rectangle(136.5F, Fullalto)
            ' Margins are zero on the left, right and bottom, with 2 points at the top.
            Dim doc As New Document(rect, 0, 0, 2, 0)
            ' FileMode.Create replaces any existing file of that name.
            Dim fs As New FileStream(FileName, FileMode.Create)
            Dim writer As PdfWriter = PdfWriter.GetInstance(doc, fs)

            'Open the document to ready it for processing
            Dim dest As PdfDestination = New PdfDestination(0, 0.0F, doc.PageSize.Height, 1.0F)

            doc.Open()
            ' The open action puts a viewer at the top edge of page 1 (y = page height) at zoom 1.
            ' It needs the writer, so it follows GetInstance and Open.
            Dim AA As PdfAction = PdfAction.GotoLocalPage(1, dest, writer)

            writer.SetOpenAction(AA)


            Dim img As Image

            ' Header table in 20/30/20/30 proportions. The date and time use its columns as two
            ' label/value pairs, and the other cells span all four.
            Dim table As New PdfPTable(4)
            table.SetWidths({20.0F, 30.0F, 20.0F, 30.0F})

            table.WidthPercentage = 100
            ' The configured logo path is used when set, otherwise a fixed file under the
            ' application folder. When the chosen file does not exist, the header starts with the
            ' company text.
            Dim rout As String = If(String.IsNullOrEmpty(Declaraciones.LogoEmpresaPath), My.Application.Info.DirectoryPath & "\Logos\logog.png", Declaraciones.LogoEmpresaPath)

            If File.Exists(rout) Then
                img = Image.GetInstance(rout)
                ' ScaleToFit keeps the aspect ratio while fitting inside 150 by 50 points.
                img.ScaleToFit(150.0F, 50.0F)
                Dim img1 As New PdfPCell(img)
                img1.Colspan = 4
                img1.HorizontalAlignment = Element.ALIGN_CENTER
                img1.Border = 0
                img1.BorderColorBottom = New BaseColor(System.Drawing.Color.White)
                img1.BorderWidthBottom = 0.8
                table.AddCell(img1)
            End If


            Dim cadterm As String = ""
            Dim ds3 As New DataSet
            ' The terminal description comes from the row with tipdoc '03', whatever the receipt's
            ' type. It is used only when exactly one such row exists; otherwise the line prints
            ' empty.
            ds3 = BDTools.CargaDS("select descripcion from tbl_terminales where tipdoc='03'")
            If ds3.Tables(0).Rows.Count = 1 Then
                cadterm = ds3.Tables(0).Rows(0)(0).ToString
            End If
            ds3.Dispose()

            Dim frascelda1 As New Phrase
            frascelda1.Add(New Chunk(razonsocial & vbCrLf, Declaraciones.FontDeatilTikN))
            frascelda1.Add(New Chunk(ruc & vbCrLf, Declaraciones.FontDeatilTikN))
            frascelda1.Add(New Chunk(RUCEmp & vbCrLf, Declaraciones.FontDeatilTikN))
            frascelda1.Add(New Chunk(direcempresa & vbCrLf, Declaraciones.FontDeatilTikN))
            frascelda1.Add(New Chunk(tels & vbCrLf, Declaraciones.FontDeatilTikN))
            frascelda1.Add(New Chunk(cadterm & vbCrLf, Declaraciones.FontDeatilTikN))

            Dim celda1 As New PdfPCell(frascelda1)
            celda1.Colspan = 4
            celda1.Border = 0
            celda1.HorizontalAlignment = PdfPCell.ALIGN_CENTER
            table.AddCell(celda1)


            ' The single separator built here is wrapped in cell mc. That cell is added as a
            ' full-width rule to this table and several more times to the detail and payment
            ' tables.
            Dim sep As New CustomDashedLineSeparator
            sep.Dash = 2
            sep.Gap = 1
            sep.LineWidth = 0


            Dim chunk1 As New Chunk(sep)
            Dim mc = New PdfPCell(New Phrase(chunk1))
            ' A fixed 1-point leading keeps the separator row very short.
            mc.SetLeading(1, 0)
            mc.Border = 0
            mc.Colspan = 4

            table.AddCell(mc)

            ' Title above number; for type 09 the title line is empty.
            Dim celda2 As New PdfPCell(New Phrase(Dtt & vbCrLf & NumSalePDF, Declaraciones.FontHeaderTik))
            celda2.Colspan = 4
            celda2.Border = 0
            celda2.HorizontalAlignment = PdfPCell.ALIGN_CENTER
            table.AddCell(celda2)

            ' These defaults print when the sale header is not found: today's date, the current
            ' time as a TimeSpan string, soles, and an empty client and payment term.
            Dim FechaEmision As Date = Now.Date
            Dim HoraEmision As String = Now.TimeOfDay.ToString
            Dim CliNum As String = ""
            Dim MonLet As String = "S/"
            Dim MonTip As String = "SOLES"
            Dim Termino As String = ""

            Dim DSValid2 As New DataSet

            ' The sale's date and time are split in SQL, and the client id, currency and payment
            ' condition are read for the lookups below. Everything is used only when exactly one
            ' row matches.
            DSValid2 = BDTools.CargaDS("select cast(fechahora as date) Fecha, Cast(fechahora as time) Hora, id_cliente, Id_moneda, Id_condPago from tbl_ventah where id_terminal=" & Serie & " and id_venta=" & Correlativo & " and tipdoc='" & tipdocSql & "'")

            If DSValid2.Tables(0).Rows.Count = 1 Then
                FechaEmision = DSValid2.Tables(0).Rows(0)(0)
                ' The time is re-rendered in 12-hour form with an AM/PM marker, e.g. 15:04:00
                ' becomes 03:04 PM; the marker text follows the current culture.
                HoraEmision = Format(CDate(DSValid2.Tables(0).Rows(0)(1).ToString()), "hh:mm tt")
                CliNum = DSValid2.Tables(0).Rows(0)(2).ToString
                Dim DSValid3 As New DataSet
                ' Currency description and symbol replace the SOLES and S/ defaults only when
                ' exactly one currency row matches.
                DSValid3 = BDTools.CargaDS("select descripcion,simbolo  from tbl_monedas where id=" & DSValid2.Tables(0).Rows(0)(3) & "")
                If DSValid3.Tables(0).Rows.Count = 1 Then
                    MonTip = DSValid3.Tables(0).Rows(0)(0).ToString
                    MonLet = DSValid3.Tables(0).Rows(0)(1).ToString
                End If
                DSValid3.Dispose()
                Dim DSValid4 As New DataSet
                ' The payment-condition description becomes Termino; with no single match the C.
                ' PAGO value prints empty.
                DSValid4 = BDTools.CargaDS("select id,descripcion from tbl_condpago where id=" & DSValid2.Tables(0).Rows(0).Item("Id_condPago") & "")
                If DSValid4.Tables(0).Rows.Count = 1 Then
                    Termino = DSValid4.Tables(0).Rows(0)(1).ToString
                End If
                DSValid4.Dispose()
            End If
            DSValid2.Dispose()


            Dim frascelda3 As New Phrase

            frascelda3.Add(New Chunk("FECHA", Declaraciones.FontDeatilTikN))
            Dim celda3 As New PdfPCell(frascelda3)
            celda3.Border = 0
            celda3.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            table.AddCell(celda3)

            Dim frascelda4 As New Phrase
            ' The Date is passed where Chunk expects text, so Visual Basic converts it to a
            ' culture-formatted string, which omits a midnight time.
            frascelda4.Add(New Chunk(FechaEmision, Declaraciones.FontHeaderTik))
            Dim celda4 As New PdfPCell(frascelda4)
            celda4.Border = 0
            celda4.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            table.AddCell(celda4)

            Dim frascelda3b As New Phrase
            frascelda3b.Add(New Chunk("HORA", Declaraciones.FontDeatilTikN))
            Dim celda3b As New PdfPCell(frascelda3b)
            celda3b.Border = 0
            celda3b.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            table.AddCell(celda3b)

            Dim frascelda4b As New Phrase
            frascelda4b.Add(New Chunk(HoraEmision.ToUpper, Declaraciones.FontHeaderTik))
            Dim celda4b As New PdfPCell(frascelda4b)
            celda4b.Border = 0
            celda4b.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            table.AddCell(celda4b)

            Dim frascelda5 As New Phrase
            frascelda5.Add(New Chunk("C. PAGO", Declaraciones.FontDeatilTikN))
            Dim celda5 As New PdfPCell(frascelda5)
            celda5.Border = 0
            ' The label and value each span two columns, filling one four-column row.
            celda5.Colspan = 2
            celda5.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            table.AddCell(celda5)


            Dim frascelda6 As New Phrase

            frascelda6.Add(New Chunk(Termino.ToUpper, Declaraciones.FontHeaderTik))
            Dim celda6 As New PdfPCell(frascelda6)
            celda6.Border = 0
            celda6.Colspan = 2
            celda6.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            table.AddCell(celda6)

            ' Only credit notes get the REFERENCIA row. Its text is the sale's comentarios, with
            ' each colon turned into a line break so that each part prints on its own line.
            If tipdoc = "07" Then
                Dim frascelda5r As New Phrase
                frascelda5r.Add(New Chunk("REFERENCIA", Declaraciones.FontDeatilTikN))
                Dim celda5r As New PdfPCell(frascelda5r)
                celda5r.Border = 0
                celda5r.Colspan = 2
                celda5r.HorizontalAlignment = PdfPCell.ALIGN_LEFT
                table.AddCell(celda5r)

                Dim comeNC As String = Conexion.BuscarDato("Select ifnull((select comentarios from tbl_ventah where id_terminal=" & Serie & " and id_venta=" & Correlativo & " and tipdoc='" & tipdoc & "'),'')", 0)
                Dim frascelda6r As New Phrase

                frascelda6r.Add(New Chunk(comeNC.ToUpper.Replace(":", vbCrLf), Declaraciones.FontHeaderTik))
                Dim celda6r As New PdfPCell(frascelda6r)
                celda6r.Border = 0
                celda6r.Colspan = 2
                celda6r.HorizontalAlignment = PdfPCell.ALIGN_LEFT
                table.AddCell(celda6r)

            End If

            Dim cliparent As String = ""
            Dim clidir As String = ""
            Dim clidpto As String = ""
            Dim rs1 As New DataSet
            ' The client is looked up by the id stored on the sale. Distrito is the first
            ' vw_ubigeo row whose id equals the first six characters of the client's id_ubigeo, or
            ' NULL when there is none.
            rs1 = BDTools.CargaDS("select Nombre,Direccion,(select Concat(distrito,'|', provincia,'|', region, '|',pais) from vw_ubigeo where id=left(id_ubigeo,6) LIMIT 1) Distrito, id_tipdoc from tbl_clientes where ruc='" & MySql.Data.MySqlClient.MySqlHelper.EscapeString(CliNum) & "'")
            If rs1.Tables(0).Rows.Count = 1 Then
                cliparent = rs1.Tables(0).Rows(0)(0).ToString
                ' Distrito holds "distrito|provincia|region|pais". With no ubigeo match it splits
                ' into one element, and the address prints without them.
                Dim vec() As String = rs1.Tables(0).Rows(0)(2).ToString.Split("|")
                ' For Distrito 'A|B|C|D' the text ' A B C - C' is appended to the address, and the
                ' fourth part is not printed.
                clidir = rs1.Tables(0).Rows(0)(1).ToString & If(vec.Length >= 4, " " & vec(0).ToString & " " & vec(1).ToString & " " & vec(2).ToString & " - " & vec(2).ToString, "")
                clidpto = rs1.Tables(0).Rows(0)(3).ToString
            End If
            rs1.Dispose()

            Dim pre As String = "CLI. "
            Dim txtruc As String = "COD."
            ' Client document-type codes 6, 1, 4 and 7 select the ID label. Any other code, or a
            ' client not found (empty code), keeps "COD.".
            Select Case Val(clidpto)
                Case 6
                    pre = "CLI. "
                    txtruc = "RUC. "
                Case 1
                    pre = "CLI. "
                    txtruc = "DNI. "
                Case 4
                    pre = "CLI. "
                    txtruc = "C.E. "
                Case 7
                    pre = "CLI. "
                    txtruc = "PAS. "
            End Select

            Dim frascelda7 As New Phrase

            ' Client block order: ID label and number, CLI. and name, then DIR: and the address,
            ' each on its own line.
            frascelda7.Add(New Chunk(txtruc, Declaraciones.FontHeaderTik))
            frascelda7.Add(New Chunk(CliNum & vbCrLf, Declaraciones.FontHeaderTik))
            frascelda7.Add(New Chunk(pre, Declaraciones.FontHeaderTik))
            frascelda7.Add(New Chunk(cliparent & vbCrLf, Declaraciones.FontHeaderTik))
            frascelda7.Add(New Chunk("DIR: ", Declaraciones.FontDeatilTikN))
            frascelda7.Add(New Chunk(clidir & vbCrLf, Declaraciones.FontHeaderTik))
            Dim celda7 As New PdfPCell(frascelda7)
            celda7.Colspan = 4
            celda7.Border = 0
            celda7.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            table.AddCell(celda7)

            'CUADRO DE PRODUCTOS

            doc.Add(table)

            ' Detail table in 30/10/15/15 proportions. Each sale line fills two rows: the article
            ' code with quantity, price and amount, then the trimmed description across all four
            ' columns.
            Dim t As New PdfPTable(4)
            t.SetWidths({30.0F, 10.0F, 15.0F, 15.0F})

            t.WidthPercentage = 100
            t.SpacingAfter = 0
            t.AddCell(mc)

            Dim cab_det1 As New PdfPCell(New Phrase("DESCRIPCIÓN", Declaraciones.FontDeatilTikN))
            cab_det1.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            cab_det1.Border = 0
            t.AddCell(cab_det1)

            Dim cab_det2 As New PdfPCell(New Phrase("CAN.", Declaraciones.FontDeatilTikN))
            cab_det2.HorizontalAlignment = PdfPCell.ALIGN_CENTER
            cab_det2.Border = 0
            t.AddCell(cab_det2)

            Dim cab_det3 As New PdfPCell(New Phrase("PRE.", Declaraciones.FontDeatilTikN))
            cab_det3.HorizontalAlignment = PdfPCell.ALIGN_CENTER
            cab_det3.Border = 0
            t.AddCell(cab_det3)

            Dim cab_det4 As New PdfPCell(New Phrase("IMP.", Declaraciones.FontDeatilTikN))
            cab_det4.HorizontalAlignment = Element.ALIGN_CENTER
            cab_det4.Border = 0
            t.AddCell(cab_det4)

            t.AddCell(mc)

            Dim totLetras As String = ""
            Dim subt As String = ""
            Dim igb As String = ""
            Dim cmas As String = ""
            ' The CASE sorts flag P as 'A', so ordinary lines come first, followed by B, R and V
            ' rows in that order, each ordered by parent sequence and then sequence. The
            ' free-transfer heading below depends on this order to appear once, just before the
            ' first B, R or V row.
            Dim sq As String = "select * from vw_detalleventa where tipdoc='" & tipdocSql & "' and serie=" & Serie & " and documento=" & Correlativo & " AND flag in('P','B','R','V')  ORDER BY CASE WHEN FLAG='P' THEN 'A' ELSE FLAG END ASC, SECU_PADRE,secuencia"
            Dim ff As Boolean = False
            Dim ds As New DataSet
            ds = BDTools.CargaDS(sq)
            If ds.Tables(0).Rows.Count > 0 Then
                ' Totals come only from the first detail row. Venta is rounded to two decimals
                ' through Format before MoneyToText.Enletras turns it into words, so the words
                ' match the printed total, and the currency description is appended. With no
                ' detail rows, the totals and words stay empty.
                totLetras = MoneyToText.Enletras(CDec(Format(CDbl(ds.Tables(0).Rows(0)("Venta")), "#######0.00"))) & " " & MonTip
                ' ###,##0.00 adds group separators and two decimals, e.g. 1234.5 becomes 1,234.50
                ' under a culture that groups with commas.
                subt = Format(CDbl(ds.Tables(0).Rows(0)("SubTotal")), "###,##0.00")
                igb = Format(CDbl(ds.Tables(0).Rows(0)("Impuestos")), "###,##0.00")
                cmas = Format(CDbl(ds.Tables(0).Rows(0)("Venta")), "###,##0.00")

                For Each row As Object In ds.Tables(0).Rows

                    If row.Item("flag").ToString = "B" Or row.Item("flag").ToString = "R" Or row.Item("flag").ToString = "V" Then
                        ' ff ensures the heading and legal note are added only once, however many
                        ' B, R or V rows follow.
                        If Not ff Then

                            Dim celdhs As New Phrase
                            celdhs.Add(New Chunk("BONIFICACION - TRANSFERENCIA GRATUITA" & vbCrLf, Declaraciones.FontDeatilTikN))
                            celdhs.Add(New Chunk("(Art. 2 Núm. 3 del reglamento de ley del IGV)", Declaraciones.FontDeatilTik))

                            Dim cabcarsh As New PdfPCell(celdhs)
                            cabcarsh.HorizontalAlignment = PdfPCell.ALIGN_CENTER
                            cabcarsh.Colspan = 4
                            cabcarsh.Border = 0
                            t.AddCell(cabcarsh)

                            ff = True
                        End If
                    End If
                    Dim celdh0 As New Phrase
                    celdh0.Add(New Chunk(row.Item("id_Articulo").ToString, Declaraciones.FontHeaderTik))

                    Dim cabcar0 As New PdfPCell(celdh0)
                    cabcar0.HorizontalAlignment = PdfPCell.ALIGN_LEFT
                    cabcar0.Border = 0
                    t.AddCell(cabcar0)
                    ' Quantity, price and amount are each parsed as Double and printed
                    ' right-aligned with two decimals; a null value raises an exception.
                    Dim cabcar As New PdfPCell(New Phrase(Format(CDbl(row.Item("Cantidad")), "##,##0.00"), Declaraciones.FontDeatilTik))
                    cabcar.HorizontalAlignment = PdfPCell.ALIGN_RIGHT
                    cabcar.Border = 0
                    t.AddCell(cabcar)

                    cabcar = New PdfPCell(New Phrase(Format(CDbl(row.Item("precio")), "##,##0.00"), Declaraciones.FontDeatilTik))
                    cabcar.HorizontalAlignment = PdfPCell.ALIGN_RIGHT
                    cabcar.Border = 0
                    t.AddCell(cabcar)


                    cabcar = New PdfPCell(New Phrase(Format(CDbl(row.Item("Importe")), "##,##0.00"), Declaraciones.FontDeatilTik))
                    cabcar.HorizontalAlignment = PdfPCell.ALIGN_RIGHT
                    cabcar.Border = 0
                    t.AddCell(cabcar)

                    Dim celdh2 As New Phrase
                    celdh2.Add(New Chunk(row.Item("DESCRIPCION").ToString.Trim, Declaraciones.FontDeatilTik))
                    Dim cabcar2 As New PdfPCell(celdh2)
                    cabcar2.Colspan = 4
                    cabcar2.HorizontalAlignment = PdfPCell.ALIGN_LEFT
                    cabcar2.Border = 0
                    t.AddCell(cabcar2)
                Next
                ' For credit and debit notes, a full-width block after the lines shows the first
                ' row's comentarios, split at colons, followed by its observaciones.
                If tipdoc = "07" Or tipdoc = "08" Then
                    Dim refer As String = ds.Tables(0).Rows(0).Item("comentarios").ToString.Trim.Replace(":", vbCrLf) & vbCrLf & ds.Tables(0).Rows(0).Item("observaciones").ToString
                    Dim cabcar2 As New PdfPCell(New Phrase(refer, Declaraciones.FontDeatilTik))
                    cabcar2.HorizontalAlignment = PdfPCell.ALIGN_LEFT
                    cabcar2.Colspan = 4
                    cabcar2.Border = 0
                    t.AddCell(cabcar2)

                End If
            End If
            'Tabla de Totales ****

            t.AddCell(mc)

            Dim DSAN As New DataSet

            ' Advances applied to this sale. Each label is 'ANTICIPO ' plus B when the advance's
            ' type is '03' (F otherwise), then its document number. The advance is matched on the
            ' part of corr before the first '-'. When no advance matches, CONCAT yields NULL and
            ' the label prints empty.
            DSAN = BDTools.CargaDS("select concat('ANTICIPO ',(select concat(case when td='03' then 'B' ELSE 'F' END,Documento) as doc from tbl_anticipos a where a.corr=SUBSTRING_INDEX(SUBSTRING_INDEX(b.corr, '-', 1), '-', -1))) doc, Monto from tbl_antiaplicados b where id_terminal=" & Serie & " and id_venta=" & Correlativo & " and TD=" & CInt(tipdoc) & "")

            If DSAN.Tables(0).Rows.Count > 0 Then
                For Each row As Object In DSAN.Tables(0).Rows
                    Dim celdh2 As New Phrase

                    celdh2.Add(New Chunk(row.Item("doc").ToString.Trim, Declaraciones.EmailFont))
                    Dim cabcar2 As New PdfPCell(celdh2)
                    cabcar2.HorizontalAlignment = Element.ALIGN_CENTER
                    cabcar2.Border = 0
                    ' A three-column label plus the one-column amount fills a four-column row.
                    cabcar2.Colspan = 3
                    t.AddCell(cabcar2)

                    Dim apliant As String = 0
                    ' The stored amount is grossed up by the tax rate and negated. If FactorIGV
                    ' were 18, a Monto of 100 would print as -118.00.
                    apliant = Format(CDbl(row.Item("monto")) * (1 + Conexion.FactorIGV / 100) * (-1), "##,##0.00")

                    Dim cabcar3 As New PdfPCell(New Phrase(apliant, Declaraciones.NegaFont))
                    cabcar3.HorizontalAlignment = PdfPCell.ALIGN_RIGHT
                    cabcar3.Border = 0

                    t.AddCell(cabcar3)

                Next
            End If
            DSAN.Dispose()
            doc.Add(t)

            Dim cabeceratot As New PdfPTable(4)
            cabeceratot.SetWidths({40.0F, 10.0F, 10.0F, 10.0F})
            cabeceratot.WidthPercentage = 100
            cabeceratot.SpacingAfter = 0


            ' Subtotal and IGV rows print only for types 01, 07 and 08; other types show just the
            ' total.
            If tipdoc = "01" Or tipdoc = "07" Or tipdoc = "08" Then

                Dim celdtx10 As New PdfPCell(New Phrase("SUB TOTAL " & MonLet, Declaraciones.FontDeatilTikN))
                celdtx10.HorizontalAlignment = PdfPCell.ALIGN_RIGHT
                celdtx10.Colspan = 2
                celdtx10.Border = 0
                cabeceratot.AddCell(celdtx10)

                Dim celdtx11 As New PdfPCell(New Phrase(subt, Declaraciones.FontHeaderTik))
                celdtx11.HorizontalAlignment = PdfPCell.ALIGN_RIGHT
                celdtx11.Colspan = 2
                celdtx11.Border = 0
                cabeceratot.AddCell(celdtx11)
                'I.G.V. %

                Dim celdtx12 As New PdfPCell(New Phrase("IGV " & Conexion.FactorIGV & "% " & MonLet, Declaraciones.FontDeatilTikN))
                celdtx12.HorizontalAlignment = PdfPCell.ALIGN_RIGHT
                celdtx12.Colspan = 2
                celdtx12.Border = 0
                cabeceratot.AddCell(celdtx12)

                Dim celdtx13 As New PdfPCell(New Phrase(igb, Declaraciones.FontHeaderTik))
                celdtx13.HorizontalAlignment = PdfPCell.ALIGN_RIGHT
                celdtx13.Colspan = 2
                celdtx13.Border = 0
                cabeceratot.AddCell(celdtx13)
            End If

            ' The total value is cmas from the first detail row and is empty when the sale has no
            ' detail lines.
            Dim celdtot As New PdfPCell(New Phrase("TOTAL " & MonLet, Declaraciones.FontDeatilTikN))
            celdtot.HorizontalAlignment = PdfPCell.ALIGN_RIGHT
            celdtot.Colspan = 2
            celdtot.Border = 0
            cabeceratot.AddCell(celdtot)

            Dim celdhte As New PdfPCell(New Phrase(cmas, Declaraciones.FontHeaderTik))
            celdhte.HorizontalAlignment = PdfPCell.ALIGN_RIGHT
            celdhte.Colspan = 2
            celdhte.Border = 0
            cabeceratot.AddCell(celdhte)


            Dim celdh3b As New Phrase
            ' The total in words follows SON: on the same line, spanning the full width.
            celdh3b.Add(New Chunk("SON:", Declaraciones.FontDeatilTikN))
            celdh3b.Add(New Chunk(totLetras & vbCrLf, Declaraciones.FontHeaderTik))

            Dim cabcarb As New PdfPCell(celdh3b)
            cabcarb.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            cabcarb.Colspan = 4
            cabcarb.Border = 0
            cabeceratot.AddCell(cabcarb)
            doc.Add(cabeceratot)


            ' The payment table is framed by the separator before and after. Its heading and rows
            ' appear only when payments exist.
            Dim cuadrofpag As New PdfPTable(4)
            cuadrofpag.SetWidths({40.0F, 10.0F, 10.0F, 10.0F})
            cuadrofpag.WidthPercentage = 100
            cuadrofpag.SpacingAfter = 0
            cuadrofpag.SpacingBefore = 0
            cuadrofpag.AddCell(mc)
            Dim dpago As New DataSet
            ' Payments are read in sequence order, comparing tipdoc as a number, so '03' matches
            ' 3. Each payment method's name is pulled from tbl_metodos.
            dpago = BDTools.CargaDS("select secuencia,(select descripcion from tbl_metodos where id=id_tpago) referencia, Monto Saldo,Pago Abono , Dinero, Cambio  from  tbl_pagos where id_terminal=" & Serie & " and id_venta=" & Correlativo & " and tipdoc=" & CInt(tipdoc) & " order by secuencia")
            If dpago.Tables(0).Rows.Count > 0 Then
                Dim celdpg1 As New PdfPCell(New Phrase("FORMA DE PAGO", Declaraciones.FontDeatilTikN))
                celdpg1.HorizontalAlignment = PdfPCell.ALIGN_CENTER
                celdpg1.Colspan = 4
                celdpg1.Border = 0
                cuadrofpag.AddCell(celdpg1)
                cuadrofpag.AddCell(mc)

                For Each row In dpago.Tables(0).Rows

                    Dim celdpg2 As New PdfPCell(New Phrase(row.Item("referencia").ToString & " " & MonLet, Declaraciones.FontDeatilTikN))
                    celdpg2.HorizontalAlignment = PdfPCell.ALIGN_RIGHT
                    celdpg2.Colspan = 2
                    celdpg2.Border = 0
                    cuadrofpag.AddCell(celdpg2)
                    ' The printed figure is the Dinero column, not Monto or Pago.
                    Dim dinert As String = Format(CDbl(row.Item("dinero").ToString), "##,##0.00")

                    Dim celdpg3 As New PdfPCell(New Phrase(dinert, Declaraciones.FontHeaderTik))
                    celdpg3.HorizontalAlignment = PdfPCell.ALIGN_RIGHT
                    celdpg3.Colspan = 2
                    celdpg3.Border = 0
                    cuadrofpag.AddCell(celdpg3)
                    ' A VUELTO row is added only when the Cambio amount is greater than zero.
                    If CDbl(row.Item("cambio").ToString) > 0 Then
                        Dim vueltot As String = Format(CDbl(row.Item("cambio").ToString), "##,##0.00")

                        Dim celdpg4 As New PdfPCell(New Phrase("VUELTO " & MonLet, Declaraciones.FontDeatilTikN))
                        celdpg4.HorizontalAlignment = PdfPCell.ALIGN_RIGHT
                        celdpg4.Colspan = 2
                        celdpg4.Border = 0
                        cuadrofpag.AddCell(celdpg4)

                        Dim celdpg5 As New PdfPCell(New Phrase(vueltot, Declaraciones.FontHeaderTik))
                        celdpg5.HorizontalAlignment = PdfPCell.ALIGN_RIGHT
                        celdpg5.Colspan = 2
                        celdpg5.Border = 0
                        cuadrofpag.AddCell(celdpg5)
                    End If
                Next
            End If
            dpago.Dispose()
            cuadrofpag.AddCell(mc)
            doc.Add(cuadrofpag)
            ' Barcode payload prefix: company RUC, type code, a series of F for type 01 (B
            ' otherwise) plus the 3-digit padded terminal, sale number, tax and total rounded to
            ' two decimals, sale date, client document type and client id. Each part ends in '|',
            ' e.g. RUC|01|F001|45|18.00|118.00|date|6|clientid|.
            Dim cabs As String = Declaraciones.RucdeEmpresa & "|" & Conexion.BuscarDato("sELECT concat(tipdoc,'|',concat(case when tipdoc='01' then 'F' else 'B' end, lpad(id_terminal,3,'0')),'|',id_venta,'|', round(Impuestos,2),'|',round(venta,2),'|',cast(fechahora as date),'|',id_tipdoc,'|',a.id_cliente,'|') resumen FROM (TBL_VENTAH a inner join tbl_clientes b on a.id_cliente=b.ruc) WHERE ID_TERMINAL=" & Serie & " AND ID_VENTA=" & Correlativo & " AND TIPDOC='" & tipdocSql & "'", 0)
            ' Stored hash and signature are appended to the payload as hash|firma|, completing the
            ' text encoded in the barcode.
            Dim fir As String = Conexion.BuscarDato("select concat(hash,'|',firma,'|') Resumen from tbl_ventafirmas where tipdoc='" & tipdocSql & "' and id_terminal=" & Serie & " and id_venta=" & Correlativo & "", 0)
            Dim coda As String = cabs & "" & fir
            ' If fir is empty, Split returns one empty element, so Hash(0) still exists and the
            ' Hash line prints blank.
            Dim Hash = fir.Split("|")

            ' One-column footer: the hash line, the PDF417 barcode and the legal notice, in that
            ' order.
            Dim footera As New PdfPTable(1)
            footera.SetWidths({50.0F})
            footera.WidthPercentage = 100

            Dim celdfot As New PdfPCell(New Phrase("Hash:" & Hash(0).ToString, Declaraciones.FontDeatilTik))
            celdfot.HorizontalAlignment = PdfPCell.ALIGN_CENTER
            celdfot.Colspan = 4
            celdfot.Border = 0
            footera.AddCell(celdfot)

            'Código de Barras ********************************
            Dim barcode As New BarcodePDF417
            ' PDF417 settings applied before SetText; ErrorLevel sets the error-correction level
            ' used to encode the payload.
            barcode.Options = 0
            barcode.ErrorLevel = 8
            barcode.SetText(coda)

            Dim bcImage As Image = barcode.GetImage

            ' The barcode image is scaled to 55 percent horizontally and to 50 times YHeight
            ' percent vertically, so each row is taller than a module is wide.
            bcImage.ScalePercent(55.0F, 50.0F * barcode.YHeight)

            Dim cellCB2 As New PdfPCell(bcImage)
            cellCB2.Colspan = 4
            cellCB2.HorizontalAlignment = PdfPCell.ALIGN_CENTER
            cellCB2.Border = 0
            footera.AddCell(cellCB2)

            Dim celddes As New PdfPCell(New Phrase("Esta es una representación impresa del comprobante de pago electrónico.", Declaraciones.FontDeatilTik))
            celddes.HorizontalAlignment = PdfPCell.ALIGN_CENTER
            celddes.Colspan = 4
            celddes.Border = 0
            footera.AddCell(celddes)

            doc.Add(footera)
            doc.Add(cellCB2)

            'Close the document
            doc.Close()
            ' The stream is disposed only after Close has written the complete document.
            fs.Dispose()

            ' The number of copies comes from the printer setup for this series, type and computer
            ' name. IFNULL makes it 1 when no setup row exists.
            Dim nump As Integer = CInt(Conexion.BuscarDato("SELECT IFNULL((SELECT Copias FROM tbl_imprinters INNER JOIN tbl_imppaper ON papel=id WHERE serie=" & Serie & " and td='" & tipdocSql & "' and terminal='" & My.Computer.Name & "'),1)", 0))
            ' The printer name comes from the same setup row and replaces whatever the caller
            ' passed.
            Impresora = Conexion.BuscarDato("SELECT Impresora FROM tbl_imprinters INNER JOIN tbl_imppaper ON papel=id WHERE serie=" & Serie & " and td='" & tipdocSql & "' and terminal='" & My.Computer.Name & "'", 0)

            If Prin Then

                ' Printing receives the finished file, the looked-up printer and copy count, the
                ' type and the series.
                PDFInvocador.printPDF(FileName, Impresora, nump, tipdoc, Serie)

            End If

            Return FileName
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Dotted separator subclass that draws dashes of length Dash separated by the inherited Gap,
    ''' starting at offset Phase.
    ''' </summary>
    Friend Class CustomDashedLineSeparator
        Inherits iTextSharp.text.pdf.draw.DottedLineSeparator
        Public Property Dash As Single
        Public Property Phase As Single
        ''' <summary>
        ''' SaveState and RestoreState keep the line width and dash pattern from affecting later
        ''' drawing. The line spans llx to urx at height y using the inherited LineWidth.
        ''' </summary>
        Public Overrides Sub Draw(ByVal canvas As iTextSharp.text.pdf.PdfContentByte, ByVal llx As Single, ByVal lly As Single, ByVal urx As Single, ByVal ury As Single, ByVal y As Single)
            canvas.SaveState()
            canvas.SetLineWidth(LineWidth)
            canvas.SetLineDash(Dash, Gap, Phase)
            DrawLine(canvas, llx, urx, y)
            canvas.RestoreState()
        End Sub
    End Class

End Module
