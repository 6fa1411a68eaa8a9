' Builds a petty-cash settlement ticket as a narrow PDF from database rows, saves it under
' RutaEnviadosCliente, and can send it to the printer set up for this terminal. PdfCajaTickets
' reads the company row, then the header row for the given serie and its currency, then that
' serie's detail lines. It stacks three iText tables on one tall page: the header with the
' amounts, the detail lines, and the total. CustomDashedLineSeparator draws the dashed rules used
' between those tables. The code also reads shared values (RucdeEmpresa, LogoEmpresaPath and the
' ticket fonts) and calls the helpers CargaDS, BuscarDato and printPDF.
Imports iTextSharp.text.pdf
Imports iTextSharp.text
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.IO
Imports System.Linq
Imports System.Threading
Imports Newtonsoft.Json
Imports System.Web
Imports Microsoft.Win32



Module PdfCChicaTicket

    ''' <summary>
    ''' Returns the path of the written PDF, or Nothing after an error message box. When Prin is
    ''' False it only builds the file. The printer name that is passed in is replaced by the one
    ''' looked up for this computer before printing.
    ''' </summary>
    Public Function PdfCajaTickets(Serie As Integer, Impresora As String, PaperSizeO As Integer, Optional Prin As Boolean = True) As String
        Try


            Dim RazonSocialEmpresa As String = ""
            Dim DireccionEmpresa As String = ""
            Dim RucEmpresa As String = ""
            Dim Correo As String = ""
            Dim Sitioweb As String = ""
            Dim Telefono As String = ""
            Dim IsElectronic = False
            Dim ds As New DataSet
            ' The company data is used only when exactly one row comes back, and its columns are
            ' read by position: 0 RUC, 1 name, 2 and 3 address lines, 4 phone, 5 website, 6 email.
            ' Zero or several rows leave every field blank and IsElectronic False.
            ds = CargaDS("SELECT * FROM TBL_EMPRESA ")
            If ds.Tables(0).Rows.Count = 1 Then
                RazonSocialEmpresa = ds.Tables(0).Rows(0).Item(1).ToString
                RucEmpresa = "R.U.C. " + ds.Tables(0).Rows(0).Item(0).ToString
                DireccionEmpresa = ds.Tables(0).Rows(0).Item(2).ToString + vbCrLf + ds.Tables(0).Rows(0).Item(3).ToString
                Telefono = ds.Tables(0).Rows(0).Item(4).ToString
                Correo = ds.Tables(0).Rows(0).Item(6).ToString
                Sitioweb = ds.Tables(0).Rows(0).Item(5).ToString
                IsElectronic = CBool(ds.Tables(0).Rows(0).Item("Electronica").ToString)
            End If
            ds.Dispose()

            Dim Ident As String = ""
            Ident = "LIQUIDACIÓN DE CAJA CHICA "
            Dim TituloCbr As String = Ident

            ' PadLeft only pads and never truncates, so serie 7 gives "0007" and serie 12345 stays
            ' "12345".
            Dim Documento As String = Serie.ToString.PadLeft(4, "0"c)
            Dim SubT As Double = 0
            Dim Total As Double = 0
            Dim ColSpan As Integer = 20
            Dim wi As Double = 5000
            ' FileMode.Create overwrites an earlier PDF of the same serie; for example, serie 7
            ' always writes "...-0007.pdf". The stream is closed after Doc.Close.
            Dim Filepath As String = RutaEnviadosCliente + RucdeEmpresa + "-" + Documento + ".pdf"
            ' The page is 136.5 points wide (about 48 mm) and 5000 points tall, so the whole
            ' ticket fits on a single page. The margins are 0 left, 0 right, 2 top and 0 bottom.
            Dim pagesize As New iTextSharp.text.Rectangle(136.5F, CSng(wi))

            Dim Doc As New iTextSharp.text.Document(pagesize, 0, 0, 2, 0)
            Dim fs As New FileStream(Filepath, FileMode.Create)
            Dim writer As PdfWriter = PdfWriter.GetInstance(Doc, fs)
            ' The open action is attached after Doc.Open. It jumps to the top of page 1 at 100%
            ' zoom, so a viewer opens at the start of the tall page instead of fitting it to the
            ' window.
            Dim destination As New PdfDestination(PdfDestination.XYZ, 0, Doc.PageSize.Height, 1.0F)
            Doc.Open()
            Dim action As PdfAction = PdfAction.GotoLocalPage(1, destination, writer)
            writer.SetOpenAction(action)
            ' Column widths are relative, 30+30+20+30 = 110, so the first column gets 30/110 of
            ' 136.5, about 37 points. iText does not draw an unfinished last row, so every row
            ' here fills all 4 columns: full-width cells span 4, label and value rows span 1+3,
            ' and amount rows span 2+2.
            Dim Table = New PdfPTable(4)
            Table.SetWidths({30.0F, 30.0F, 20.0F, 30.0F})

            Table.WidthPercentage = 100

            ' With no LogoEmpresaPath set, the code uses Logos\logo.png beside the executable. If
            ' the file does not exist, the logo row is left out without any error.
            Dim FilenameLogo = If(String.IsNullOrEmpty(LogoEmpresaPath),
                      My.Application.Info.DirectoryPath & "\Logos\logo.png",
                      LogoEmpresaPath)
            If File.Exists(FilenameLogo) Then
                Dim img As iTextSharp.text.Image = iTextSharp.text.Image.GetInstance(FilenameLogo)
                ' ScaleToFit keeps the aspect ratio, so a 600×100 image becomes 120×20 points.
                img.ScaleToFit(120, 40)

                ' Crear la celda del logo, haciendo que ocupe el ancho de la tabla
                Dim logoCell As New PdfPCell(img)
                logoCell.Colspan = 4 ' Hace que el logo ocupe todas las columnas de la tabla
                logoCell.HorizontalAlignment = Element.ALIGN_CENTER ' Centra el logo horizontalmente
                logoCell.Border = 0

                logoCell.BorderColorBottom = New BaseColor(Color.White) ' Color de la línea
                logoCell.BorderWidthBottom = 0.8F ' Grosor de la línea

                ' Añadir la celda al documento
                Table.AddCell(logoCell)
            End If


            Dim terminalTicket As String = ""
            Dim dta = New DataSet
            dta = CargaDS("select descripcion from tbl_terminales where tipdoc='03'")
            If dta.Tables(0).Rows.Count = 1 Then
                terminalTicket = dta.Tables(0).Rows(0).Item(0).ToString
            End If
            dta.Dispose()
            ' The company block is printed in this order: name, phone, RUC, the two address lines,
            ' then email, one line each.
            Dim gDatosEmp As New iTextSharp.text.Phrase
            gDatosEmp.Add(New Chunk(RazonSocialEmpresa + vbCrLf, FontDeatilTikN))
            gDatosEmp.Add(New Chunk(Telefono + vbCrLf, FontDeatilTikN))
            gDatosEmp.Add(New Chunk(RucEmpresa + vbCrLf, FontDeatilTikN))
            gDatosEmp.Add(New Chunk(DireccionEmpresa + vbCrLf, FontDeatilTikN))
            gDatosEmp.Add(New Chunk(Correo + vbCrLf, FontDeatilTikN))

            Dim cellEmp As iTextSharp.text.pdf.PdfPCell = New iTextSharp.text.pdf.PdfPCell(gDatosEmp)
            cellEmp.Colspan = 4
            cellEmp.Border = 0
            cellEmp.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER
            Table.AddCell(cellEmp)

            ' The rule is 2 points of dash and 1 point of gap. A line width of 0 asks the PDF
            ' renderer for its thinnest possible line. The same cell1 is added as a full-width
            ' rule in this table and three times in the detail table.
            Dim Separa As CustomDashedLineSeparator = New CustomDashedLineSeparator
            Separa.Dash = 2
            Separa.Gap = 1
            Separa.LineWidth = 0
            Dim linea As iTextSharp.text.Chunk = New iTextSharp.text.Chunk(Separa)
            Dim cell1 As iTextSharp.text.pdf.PdfPCell = New iTextSharp.text.pdf.PdfPCell(New iTextSharp.text.Phrase(linea))
            ' A fixed leading of 1 point with no font-based factor keeps the rule row thin,
            ' instead of as tall as a text line.
            cell1.SetLeading(1, 0)
            cell1.Border = 0
            cell1.Colspan = 4

            Table.AddCell(cell1)
            ' The title goes on the first line and the padded serie number on the second.
            Dim cellDes1 As iTextSharp.text.pdf.PdfPCell = New iTextSharp.text.pdf.PdfPCell(New iTextSharp.text.Phrase(TituloCbr + vbCrLf + Documento, FontHeaderTik))
            cellDes1.Colspan = 4
            cellDes1.Border = 0
            cellDes1.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER
            Table.AddCell(cellDes1)
            ' These defaults are printed when no header row matches the serie: today's date, zero
            ' amounts, and the "S/" / "SOLES" currency.
            Dim lFechaEmision = Now.Date
            Dim lresponsable = ""
            Dim lmotivo = ""
            Dim lentrega = 0.0
            Dim lgastos = 0.0
            Dim lsaldo = 0.0
            Dim lsimbolo = "S/"
            Dim lmoneda = "SOLES"

            Dim dp = New DataSet
            ' The header is used only when exactly one row has id equal to Serie.
            dp = CargaDS("select Fecha,Id_moneda, Gestor, Motivo, Montoentregado, MontoGastado, Saldoadevolver from tbl_cajachicah where id=" & Serie & "")
            If dp.Tables(0).Rows.Count = 1 Then
                lFechaEmision = CDate(dp.Tables(0).Rows(0).Item("Fecha"))
                lresponsable = dp.Tables(0).Rows(0).Item("Gestor").ToString
                lmotivo = dp.Tables(0).Rows(0).Item("Motivo").ToString
                lentrega = CDbl(dp.Tables(0).Rows(0).Item("MontoEntregado"))
                lgastos = CDbl(dp.Tables(0).Rows(0).Item("MontoGastado"))
                lsaldo = CDbl(dp.Tables(0).Rows(0).Item("SaldoaDevolver"))
                Dim da = New DataSet
                ' The currency is looked up only for a matched header. A currency id without
                ' exactly one row keeps the default symbol and name.
                da = CargaDS("select descripcion,simbolo  from tbl_monedas where id=" & dp.Tables(0).Rows(0).Item("id_moneda") & "")
                If da.Tables(0).Rows.Count = 1 Then
                    lmoneda = da.Tables(0).Rows(0).Item(0).ToString
                    lsimbolo = da.Tables(0).Rows(0).Item(1).ToString
                End If
                da.Dispose()
            End If
            dp.Dispose()
            Dim gFecha As New iTextSharp.text.Phrase
            gFecha.Add(New Chunk("FECHA", FontDeatilTikN))
            Dim cellFecha As iTextSharp.text.pdf.PdfPCell = New iTextSharp.text.pdf.PdfPCell(gFecha)
            cellFecha.Border = 0
            cellFecha.Colspan = 1
            cellFecha.HorizontalAlignment = iTextSharp.text.Element.ALIGN_LEFT
            Table.AddCell(cellFecha)

            Dim gFecha1 As New iTextSharp.text.Phrase
            ' CStr on a Date uses the current culture and drops the time part when it is midnight.
            ' So a Fecha stored at 00:00 shows only the date, while one with a time shows both.
            gFecha1.Add(New Chunk(CStr(lFechaEmision), FontHeaderTik))
            Dim txtFecha As iTextSharp.text.pdf.PdfPCell = New iTextSharp.text.pdf.PdfPCell(gFecha1)
            txtFecha.Border = 0
            txtFecha.Colspan = 3
            txtFecha.HorizontalAlignment = iTextSharp.text.Element.ALIGN_LEFT
            Table.AddCell(txtFecha)

            Dim gMoneda As New iTextSharp.text.Phrase
            gMoneda.Add(New Chunk("MONEDA", FontDeatilTikN))
            Dim cellMoneda As iTextSharp.text.pdf.PdfPCell = New iTextSharp.text.pdf.PdfPCell(gMoneda)
            cellMoneda.Border = 0
            cellMoneda.Colspan = 1
            cellMoneda.HorizontalAlignment = iTextSharp.text.Element.ALIGN_LEFT
            Table.AddCell(cellMoneda)
            Dim gMonedaValor As New iTextSharp.text.Phrase
            gMonedaValor.Add(New Chunk(lmoneda.ToUpper(), FontHeaderTik))
            Dim txtMoneda As iTextSharp.text.pdf.PdfPCell = New iTextSharp.text.pdf.PdfPCell(gMonedaValor)
            txtMoneda.Border = 0
            txtMoneda.Colspan = 3
            txtMoneda.HorizontalAlignment = iTextSharp.text.Element.ALIGN_LEFT
            Table.AddCell(txtMoneda)
            Dim gGestor As New iTextSharp.text.Phrase
            gGestor.Add(New Chunk("GESTOR", FontDeatilTikN))
            Dim cellGestor As iTextSharp.text.pdf.PdfPCell = New iTextSharp.text.pdf.PdfPCell(gGestor)
            cellGestor.Border = 0
            cellGestor.Colspan = 1
            cellGestor.HorizontalAlignment = iTextSharp.text.Element.ALIGN_LEFT
            Table.AddCell(cellGestor)
            Dim gGestorValor As New iTextSharp.text.Phrase
            gGestorValor.Add(New Chunk(lresponsable.ToUpper(), FontHeaderTik))
            Dim txtGestor As iTextSharp.text.pdf.PdfPCell = New iTextSharp.text.pdf.PdfPCell(gGestorValor)
            txtGestor.Border = 0
            txtGestor.Colspan = 3
            txtGestor.HorizontalAlignment = iTextSharp.text.Element.ALIGN_LEFT
            Table.AddCell(txtGestor)
            Dim gMotivo As New iTextSharp.text.Phrase
            gMotivo.Add(New Chunk("MOTIVO", FontDeatilTikN))
            Dim cellMotivo As iTextSharp.text.pdf.PdfPCell = New iTextSharp.text.pdf.PdfPCell(gMotivo)
            cellMotivo.Border = 0
            cellMotivo.Colspan = 1
            cellMotivo.HorizontalAlignment = iTextSharp.text.Element.ALIGN_LEFT
            Table.AddCell(cellMotivo)
            Dim gMotivoValor As New iTextSharp.text.Phrase
            gMotivoValor.Add(New Chunk(lmotivo.ToUpper(), FontHeaderTik))
            Dim txtMotivo As iTextSharp.text.pdf.PdfPCell = New iTextSharp.text.pdf.PdfPCell(gMotivoValor)
            txtMotivo.Border = 0
            txtMotivo.Colspan = 3
            txtMotivo.HorizontalAlignment = iTextSharp.text.Element.ALIGN_LEFT
            Table.AddCell(txtMotivo)

            ' The amount rows put a right-aligned label in two columns and the value in the other
            ' two, so the numbers line up at the right edge.
            Dim lst As New iTextSharp.text.Phrase
            lst.Add(New Chunk("ENTREGADO", FontDeatilTikN))
            Dim celllst As iTextSharp.text.pdf.PdfPCell = New iTextSharp.text.pdf.PdfPCell(lst)
            celllst.Border = 0
            celllst.Colspan = 2
            celllst.HorizontalAlignment = iTextSharp.text.Element.ALIGN_RIGHT
            Table.AddCell(celllst)
            Dim dlst As New iTextSharp.text.Phrase
            ' "##,##0.00" always shows two decimals, using the current culture's separators:
            ' 1234.5 gives "1,234.50" and 0 gives "0.00".
            dlst.Add(New Chunk(Format(lentrega, "##,##0.00"), FontHeaderTik))
            Dim celldlst As iTextSharp.text.pdf.PdfPCell = New iTextSharp.text.pdf.PdfPCell(dlst)
            celldlst.Border = 0
            celldlst.Colspan = 2
            celldlst.HorizontalAlignment = iTextSharp.text.Element.ALIGN_RIGHT
            Table.AddCell(celldlst)


            Dim lst1 As New iTextSharp.text.Phrase
            lst1.Add(New Chunk("GASTADO", FontDeatilTikN))
            Dim celllst1 As iTextSharp.text.pdf.PdfPCell = New iTextSharp.text.pdf.PdfPCell(lst1)
            celllst1.Border = 0
            celllst1.Colspan = 2
            celllst1.HorizontalAlignment = iTextSharp.text.Element.ALIGN_RIGHT
            Table.AddCell(celllst1)
            Dim dlst1 As New iTextSharp.text.Phrase
            dlst1.Add(New Chunk(Format(lgastos, "##,##0.00"), FontHeaderTik))
            Dim celldlst1 As iTextSharp.text.pdf.PdfPCell = New iTextSharp.text.pdf.PdfPCell(dlst1)
            celldlst1.Border = 0
            celldlst1.Colspan = 2
            celldlst1.HorizontalAlignment = iTextSharp.text.Element.ALIGN_RIGHT
            Table.AddCell(celldlst1)


            Dim lst11 As New iTextSharp.text.Phrase
            lst11.Add(New Chunk("SALDO", FontDeatilTikN))
            Dim celllst11 As iTextSharp.text.pdf.PdfPCell = New iTextSharp.text.pdf.PdfPCell(lst11)
            celllst11.Border = 0
            celllst11.Colspan = 2
            celllst11.HorizontalAlignment = iTextSharp.text.Element.ALIGN_RIGHT
            Table.AddCell(celllst11)
            Dim dlst11 As New iTextSharp.text.Phrase
            dlst11.Add(New Chunk(Format(lsaldo, "##,##0.00"), FontHeaderTik))
            Dim celldlst11 As iTextSharp.text.pdf.PdfPCell = New iTextSharp.text.pdf.PdfPCell(dlst11)
            celldlst11.Border = 0
            celldlst11.Colspan = 2
            celldlst11.HorizontalAlignment = iTextSharp.text.Element.ALIGN_RIGHT
            Table.AddCell(celldlst11)

            ' Each table is added to Doc once it is built, and tables added in order stack down
            ' the page.
            Doc.Add(Table)

            ' Widths 50+20+10+45 = 125 give the reference column 40% of the width. The description
            ' cells span the last two columns, 55/125 = 44%.
            Dim tablet = New PdfPTable(4)
            tablet.SetWidths({50.0F, 20.0F, 10.0F, 45.0F})

            tablet.WidthPercentage = 100
            tablet.SpacingAfter = 0
            ' The header is framed as rule, then REFER. (1) + MONTO (1) + DESCRIPCIÓN (2), then
            ' rule, and each row fills the 4 columns.
            tablet.AddCell(cell1)
            Dim cellDes As iTextSharp.text.pdf.PdfPCell = New iTextSharp.text.pdf.PdfPCell(New iTextSharp.text.Phrase("REFER.", FontDeatilTikN))
            cellDes.HorizontalAlignment = iTextSharp.text.Element.ALIGN_LEFT
            cellDes.Border = 0
            tablet.AddCell(cellDes)

            Dim celad As iTextSharp.text.pdf.PdfPCell = New iTextSharp.text.pdf.PdfPCell(New iTextSharp.text.Phrase("MONTO", FontDeatilTikN))
            celad.HorizontalAlignment = iTextSharp.text.Element.ALIGN_CENTER

            celad.Border = 0
            tablet.AddCell(celad)

            Dim celdes As iTextSharp.text.pdf.PdfPCell = New iTextSharp.text.pdf.PdfPCell(New iTextSharp.text.Phrase("DESCRIPCIÓN", FontDeatilTikN))
            celdes.HorizontalAlignment = iTextSharp.text.Element.ALIGN_LEFT
            celdes.Colspan = 2
            celdes.Border = 0
            tablet.AddCell(celdes)
            tablet.AddCell(cell1)

            ' CONCAT joins type and number with a hyphen: tipdoc "01" with documento "F001-25"
            ' gives "01-F001-25". Lines come in ascending seq order.
            Dim curSql As String = "select CONCAT(tipdoc,'-',documento) Documento, Monto, Descripcion from tbl_cajachicad where id=" + Serie.ToString + " order by seq"
            Dim Fetransf As Boolean = False
            Dim dw = New DataSet
            dw = CargaDS(curSql)
            ' With no detail rows, the table keeps only its header between rules and the closing
            ' rule below.
            If dw.Tables(0).Rows.Count > 0 Then
                For Each dr In dw.Tables(0).Rows
                    Dim celldces = New iTextSharp.text.Phrase
                    celldces.Add(New Chunk(dr("documento").ToString(), FontHeaderTik))
                    Dim cellco As iTextSharp.text.pdf.PdfPCell = New iTextSharp.text.pdf.PdfPCell(celldces)
                    cellco.HorizontalAlignment = iTextSharp.text.Element.ALIGN_LEFT
                    cellco.Border = 0
                    tablet.AddCell(cellco)

                    ' CDbl throws on a DBNull Monto, which ends the whole function in the Catch
                    ' block.
                    Dim celdesno As iTextSharp.text.pdf.PdfPCell = New iTextSharp.text.pdf.PdfPCell(New iTextSharp.text.Phrase(Format(CDbl(dr("Monto")), "##,##0.00"), Fontdeatiltik))
                    celdesno.HorizontalAlignment = iTextSharp.text.Element.ALIGN_RIGHT
                    celdesno.Border = 0
                    tablet.AddCell(celdesno)

                    Dim celdesn1 = New iTextSharp.text.Phrase
                    ' The description is trimmed so stored leading or trailing spaces don't shift
                    ' the left-aligned text.
                    Dim detailc As String = dr("DESCRIPCION").ToString.Trim
                    celdesn1.Add(New Chunk(detailc, Fontdeatiltik))
                    Dim celldesn As iTextSharp.text.pdf.PdfPCell = New iTextSharp.text.pdf.PdfPCell(celdesn1)
                    celldesn.Colspan = 2
                    celldesn.HorizontalAlignment = iTextSharp.text.Element.ALIGN_LEFT
                    celldesn.Border = 0
                    tablet.AddCell(celldesn)
                Next
            End If

            ' This closing rule separates the detail lines from the total.
            tablet.AddCell(cell1)
            Doc.Add(tablet)


            ' The total row has a label in column 1, the value in column 2 and an empty cell
            ' spanning columns 3 and 4.
            Dim Tablep = New PdfPTable(4)
            Tablep.SetWidths({50.0F, 20.0F, 15.0F, 15.0F})

            Tablep.WidthPercentage = 100
            Tablep.SpacingAfter = 0

            Dim celldr As iTextSharp.text.pdf.PdfPCell = New iTextSharp.text.pdf.PdfPCell(New iTextSharp.text.Phrase("TOTAL " + lsimbolo, FontDeatilTikN))
            celldr.HorizontalAlignment = iTextSharp.text.Element.ALIGN_RIGHT
            celldr.Border = 0
            Tablep.AddCell(celldr)

            ' CStr prints the raw number with no fixed decimals or grouping: 1234.5 shows as
            ' "1234.5" and 1234 as "1234".
            Dim cellt As iTextSharp.text.pdf.PdfPCell = New iTextSharp.text.pdf.PdfPCell(New iTextSharp.text.Phrase(CStr(lgastos), FontHeaderTik))
            cellt.HorizontalAlignment = iTextSharp.text.Element.ALIGN_RIGHT
            cellt.Border = 0
            Tablep.AddCell(cellt)

            Dim celdrn1 = New iTextSharp.text.Phrase
            ' This blank two-column cell completes the 4-column row. Without it the total row
            ' would hold only 2 of 4 cells and iText would not draw it.
            celdrn1.Add(New Chunk("", FontDeatilTikN))
            Dim celldrn As iTextSharp.text.pdf.PdfPCell = New iTextSharp.text.pdf.PdfPCell(celdrn1)
            celldrn.HorizontalAlignment = iTextSharp.text.Element.ALIGN_LEFT
            celldrn.Colspan = 2
            celldrn.Border = 0
            Tablep.AddCell(celldrn)
            Doc.Add(Tablep)
            ' Doc.Close finishes writing the PDF through the writer. The stream is then disposed
            ' so the finished file is released before printPDF opens it.
            Doc.Close()
            fs.Dispose()


            ' Backslashes and single quotes in the machine name are doubled so the name stays
            ' inside the SQL string literal. The row is chosen by serie 1, document type '03' and
            ' this terminal.
            Impresora = BuscarDato("SELECT Impresora FROM tbl_imprinters INNER JOIN tbl_imppaper ON papel=id WHERE serie=1 and td='03' and terminal='" & My.Computer.Name.Replace("\", "\\").Replace("'", "''") & "'", 0)

            If Prin Then
                ' Printing happens only after the file is complete and closed, and the path is
                ' returned whether or not it was printed.
                printPDF(Filepath, Impresora, 1, "", 0)
            End If

            Return Filepath

        Catch ex As Exception
            ' Any failure (database, file in use, image load) shows its message and falls through
            ' to Return Nothing, so callers must check for Nothing.
            MsgBox(ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Reads the Acrobat Reader executable path from the default value of its App Paths registry
    ''' key. If any key in the chain is missing, OpenSubKey returns Nothing, the next call throws,
    ''' and the error is written to the console.
    ''' </summary>
    Private Sub SendPrintJob(fileName As String, Impresora As String)
        Try

            Dim strAcroRead32Path As String

            strAcroRead32Path = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software").
                                OpenSubKey("Microsoft").
                                OpenSubKey("Windows").
                                OpenSubKey("CurrentVersion").
                                OpenSubKey("App Paths").
                                OpenSubKey("AcroRd32.exe").GetValue(String.Empty).ToString()


        Catch ex As Exception
            Console.WriteLine("Error sending print job. " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Launches Acrobat Reader hidden to print fileName on the printer Impresora, waits a fixed
    ''' time, then closes it. Any failure, including a missing registry key, is caught and only
    ''' written to the console.
    ''' </summary>
    Private Sub SendPrintJobTick(fileName As String, Impresora As String)
        Try

            Dim strAcroRead32Path As String

            strAcroRead32Path = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software").
                                OpenSubKey("Microsoft").
                                OpenSubKey("Windows").
                                OpenSubKey("CurrentVersion").
                                OpenSubKey("App Paths").
                                OpenSubKey("AcroRd32.exe").GetValue(String.Empty).ToString()

            Dim info As New ProcessStartInfo()
            info.Verb = "print"
            info.FileName = strAcroRead32Path
            ' File and printer are each wrapped in quotes so paths or printer names with spaces
            ' stay single arguments.
            info.Arguments = String.Format("/s /o /h /p /t ""{0}"" ""{1}""", fileName, Impresora)
            info.WindowStyle = ProcessWindowStyle.Hidden
            info.CreateNoWindow = True
            info.UseShellExecute = False

            Dim p As New Process()
            p.StartInfo = info
            p.Start()

            ' After the reader is ready for input, the 4-second pause gives it time to send the
            ' job before it is closed. CloseMainWindow returns False when there is no main window
            ' to close, and then the process is killed.
            p.WaitForInputIdle()
            System.Threading.Thread.Sleep(4000)
            If False = p.CloseMainWindow() Then
                p.Kill()
            End If
            ' WaitForExit blocks until the reader has really ended, and Close then releases the
            ' process handle.
            p.WaitForExit()
            p.Close()


        Catch ex As Exception
            Console.WriteLine("Error sending print job. " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' A line separator that draws a dashed line with a set dash length, gap and phase. The
    ''' inherited class places the line and supplies Gap and LineWidth.
    ''' </summary>
    Friend Class CustomDashedLineSeparator
        Inherits iTextSharp.text.pdf.draw.DottedLineSeparator

        Public Property Dash As Single
        Public Property Phase As Single

        ''' <summary>
        ''' Draws one horizontal line at height y between llx and urx, using the inherited DrawLine
        ''' for placement.
        ''' </summary>
        Public Overrides Sub Draw(canvas As PdfContentByte, llx As Single, lly As Single, urx As Single, ury As Single, y As Single)
            canvas.SaveState()
            canvas.SetLineWidth(LineWidth)
            ' With Dash 2 and Gap 1, two points are stroked and one is skipped, repeating. Phase
            ' stays 0 unless set, so the pattern starts with a full dash.
            canvas.SetLineDash(Dash, Gap, Phase)
            DrawLine(canvas, llx, urx, y)
            ' Restoring the saved state keeps the dash pattern and line width from affecting
            ' anything drawn later on the canvas.
            canvas.RestoreState()
        End Sub

    End Class
End Module
