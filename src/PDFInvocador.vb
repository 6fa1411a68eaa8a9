Imports System.Collections.Generic
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Data
Imports System.Data.SqlClient
Imports System.Management
Imports System.Drawing.Printing
Imports System.IO
Imports RalraLio.Eprint
Imports System.Security.Cryptography
Imports System.Net.Http
Imports Newtonsoft.Json
Imports Ghostscript.NET
Imports Ghostscript.NET.Processor
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Web
''' <summary>
''' Builds the application's PDF documents with iTextSharp: sales documents, a stock movement
''' ledger, commission and receivables listings, account statements, and several documents whose
''' body is left to their page event. Each generator sets the shared font variables first, because
''' every cell built afterwards reads them, then attaches a page-event object to the PdfWriter
''' before opening the document and adds a detail table filled from BuscarDato or CargaDS queries.
''' The listing generators store a page count in the shared TotalPge before adding their table.
''' PdfFacturas is the most guarded path: it checks that detail exists, picks a writable file name
''' through RutaEscribible, releases the file in a Finally block and prints through the in-process
''' Ghostscript printPDF. Two further routines print by launching an external program and waiting
''' for it.
''' </summary>
Module PDFInvocador

    ''' <summary>
    ''' Devuelve una ruta en la que se pueda escribir el PDF. Si la ruta
    ''' canónica está libre la usa; si está bloqueada (archivo abierto en
    ''' otra aplicación), prueba variantes "Base~1.pdf", "Base~2.pdf" ... hasta
    ''' encontrar una libre. Así nunca se intenta sobrescribir un archivo
    ''' tomado por otro proceso.
    ''' </summary>
    Private Function RutaEscribible(rutaDeseada As String) As String
        ' When the canonical name is free, any writable "~N" copies left by earlier runs that
        ' found it locked are deleted first, so only the current PDF remains beside it.
        If SePuedeEscribir(rutaDeseada) Then
            LimpiarVariantes(rutaDeseada)
            Return rutaDeseada
        End If
        ' La canónica está en uso: buscar una variante libre.
        Dim dir As String = IO.Path.GetDirectoryName(rutaDeseada)
        Dim baseName As String = IO.Path.GetFileNameWithoutExtension(rutaDeseada)
        Dim ext As String = IO.Path.GetExtension(rutaDeseada)
        ' Up to 20 numbered names are tried in order. For example, with C:\out\X.pdf locked,
        ' C:\out\X~1.pdf is checked first, then X~2.pdf, and the first free one is returned
        ' without deleting anything. After that, the name gets the first six hex digits of a new
        ' GUID and is returned without being probed.
        For i As Integer = 1 To 20
            Dim candidata As String = IO.Path.Combine(dir, String.Format("{0}~{1}{2}", baseName, i, ext))
            If SePuedeEscribir(candidata) Then Return candidata
        Next
        ' Como último recurso, un nombre con sufijo GUID (siempre libre).
        Return IO.Path.Combine(dir, String.Format("{0}~{1}{2}", baseName, Guid.NewGuid().ToString("N").Substring(0, 6), ext))
    End Function

    ''' <summary>
    ''' A missing file counts as writable. An existing file is opened for exclusive write with
    ''' FileShare.None, which fails while another process holds it open. FileMode.Open does not
    ''' truncate, so the probe leaves the contents untouched. Any exception from that open, such as
    ''' denied access, yields False.
    ''' </summary>
    Private Function SePuedeEscribir(ruta As String) As Boolean
        Try
            If Not File.Exists(ruta) Then Return True
            Using fs As New FileStream(ruta, FileMode.Open, FileAccess.Write, FileShare.None)
            End Using
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The search pattern always ends in .pdf, whatever the canonical extension is. A variant still
    ''' held by another program fails to delete and is silently kept. A failure to list the
    ''' directory is also swallowed, so cleanup never stops PDF generation.
    ''' </summary>
    Private Sub LimpiarVariantes(rutaCanonica As String)
        ' Borra archivos escribibles de generaciones anteriores tipo "Base~N.pdf".
        Try
            Dim dir As String = IO.Path.GetDirectoryName(rutaCanonica)
            Dim baseName As String = IO.Path.GetFileNameWithoutExtension(rutaCanonica)
            For Each f As String In Directory.GetFiles(dir, baseName + "~*.pdf")
                Try
                    File.Delete(f)
                Catch
                End Try
            Next
        Catch
        End Try
    End Sub

    ' Escapa un valor de texto para usarlo dentro de comillas simples en una consulta.
    Private Function TextoSql(ByVal valor As String) As String
        ' Nothing becomes an empty string so the quoted literal stays well formed. Backslashes and
        ' single quotes are each doubled; for example O'Ne\il becomes O''Ne\\il. Doubling
        ' backslashes matters for database engines that treat a backslash as an escape inside
        ' string literals.
        If valor Is Nothing Then Return ""
        Return valor.Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Generates the PDF for one sales document identified by type code, series and number,
    ''' optionally prints it, and returns the path actually written. It returns an empty string when
    ''' the print view has no detail lines or any step throws. With Prin False only the file is
    ''' built.
    ''' </summary>
    Public Function PdfFacturas(ByVal TipDocumento As String, ByVal Serie As Integer, ByVal Documento As Integer, ByVal Ruta As String, Optional ByVal Prin As Boolean = True) As String
        Try
            Dim Tipdoc As String = TipDocumento
            Dim Ser As Integer = Serie
            Dim Doc As Integer = Documento

            Dim strTipoFac As String = ""
            Dim strSerie As String = ""
            ' The series letter goes in front of the number in the file name. Type 03 gives B and
            ' 01 gives F. Types 07 and 08 take the first character of the sale's comentarios
            ' column. Any other type code leaves the letter empty.
            Select Case Tipdoc
                Case "03" ' BOLETA
                    strSerie = "B"
                Case "01" ' FACTURA
                    strSerie = "F"
                Case "07" ' NOTA DE CREDITO
                    strSerie = BuscarDato("select left(comentarios,1) from tbl_ventah where id_terminal=" + CStr(Ser) + " and id_venta=" + CStr(Doc) + " and tipdoc='" + TextoSql(Tipdoc) + "'", 0)
                Case "08" ' NOTA DE DEBITO
                    strSerie = BuscarDato("select left(comentarios,1) from tbl_ventah where id_terminal=" + CStr(Ser) + " and id_venta=" + CStr(Doc) + " and tipdoc='" + TextoSql(Tipdoc) + "'", 0)
            End Select

            ' Font size comes from this terminal's printer configuration for the series and type,
            ' defaulting to 6 when there is none. Titles and headers use size+2 and the red
            ' highlight size+4, so a configured 8 yields 10pt titles and a 12pt highlight.
            Dim Tamaño As Integer = BuscarDato("SELECT IFNULL((SELECT fuente FROM tbl_imprinters INNER JOIN tbl_imppaper ON papel=id WHERE SERIE=" + Serie.ToString + " AND td='" + TextoSql(Tipdoc) + "' and terminal='" + My.Computer.Name + "'),6)", 0)
            FontTitle = FontFactory.GetFont("VERDANA", Tamaño + 2, Font.BOLD, BaseColor.BLACK)
            Fontheaders = FontFactory.GetFont("VERDANA", Tamaño + 2, Font.BOLD, BaseColor.BLACK)
            FontDocument = FontFactory.GetFont("VERDANA", Tamaño, Font.BOLD, BaseColor.BLACK)
            FontBody = FontFactory.GetFont("VERDANA", Tamaño)
            FontResalt = FontFactory.GetFont("VERDANA", Tamaño + 4, Font.BOLD, BaseColor.RED)

            ' These are shared colours read by cells built later. BorderColor is also used by the
            ' other generators in this module.
            TabelHeaderBackGroundColor = New BaseColor(240, 240, 240)
            TableDetailBackGroundColor = New BaseColor(220, 220, 220)
            BorderColor = BaseColor.BLACK

            ' Series is padded to 3 digits and the number to 7. For example, type 01, series 5,
            ' number 123 gives Ruta\<RucdeEmpresa>-01-F005-0000123.pdf.
            Dim nombre As String = Ruta + "\" + RucdeEmpresa + "-" + Tipdoc + "-" + strSerie + Ser.ToString().PadLeft(3, "0") + "-" + Doc.ToString().PadLeft(7, "0") + ".pdf"
            ' cantLineas receives the parsed line count. Generation stops only when the text
            ' parses to exactly zero, so a non-numeric result lets it continue.
            Dim cantLineas As Integer = 0

            ' Antes de imprimir validar que el documento tenga lienas con estado P/B/R/V
            ' porque si tiene lineas con estado undefined no se imprime
            Dim strCantidadLineas As String = BuscarDato("SELECT COUNT(*) FROM vw_detalleventa WHERE tipdoc='" + TextoSql(Tipdoc) + "' AND serie=" + Serie.ToString() + " AND documento=" + Documento.ToString() + " AND flag IN('P','B','R','V')", 0)

            ' Si ha llegado acá sin detalle, la venta existe en cabecera pero la
            ' vista de impresión no devuelve líneas (filtro de flag, o detalle perdido).
            ' Se reporta y se sale sin generar un PDF vacío.
            If Integer.TryParse(strCantidadLineas, cantLineas) AndAlso cantLineas = 0 Then
                ' This label, e.g. F005-0000123, matches the series/number part of the file name
                ' and is used in both the log entry and the user message.
                Dim strComprobante As String = strSerie + Ser.ToString().PadLeft(3, "0") + "-" + Doc.ToString().PadLeft(7, "0")
                EventLogHelper.LogError("PdfFacturas: sin detalle",
                    New Exception(String.Format("vw_detalleventa no devuelve filas para td={0} ser={1} doc={2}. ", Tipdoc, Ser, Doc) +
                                  "Revisar si el comprobante está anulado, si perdió su detalle, o si las líneas tienen un flag fuera de P/B/R/V."),
                    strComprobante)
                MsgBox(String.Format("El comprobante {0} no tiene detalle disponible para imprimir.", strComprobante) + vbCrLf + vbCrLf +
                       "No se generó el PDF. El detalle existe en la venta pero la vista de impresión no lo devuelve; suele ser el estado de las líneas (flag).",
                       MsgBoxStyle.Exclamation, "NANO Invoice")
                Return ""
            End If

            ' Elegir una ruta en la que se pueda escribir. Si el PDF canónico ya
            ' está abierto en otra aplicación, se usa una variante de nombre.
            nombre = RutaEscribible(nombre)

            ' El Finally garantiza que el archivo se libere aunque iTextSharp
            ' tire una excepción en medio del render.
            Dim doc_pdf As Document = Nothing
            Dim wri As PdfWriter = Nothing
            Dim rawStream As FileStream = Nothing
            Try
                ' FileMode.Create overwrites any file at the chosen path. The raw stream is kept
                ' in its own variable so the Finally block can dispose it even if the writer was
                ' never created.
                rawStream = New FileStream(nombre, FileMode.Create, FileAccess.Write)
                Dim ML As Single = HeaderFooterPageEvent.MARGEN_IZQUIERDO
                Dim MR As Single = HeaderFooterPageEvent.MARGEN_DERECHO
                Dim MT As Single = HeaderFooterPageEvent.MARGEN_ARRIBA  ' arriba: espacio mínimo reservado para el encabezado
                ' This is the usable width of an A4 page (595pt) between the side margins. The
                ' same width is passed to the footer and final-block calls so they are measured at
                ' the body's width.
                Dim anchoContenido As Single = PageSize.A4.Width - ML - MR

                ' ── Pre-medido del encabezado ─────────────────────────────
                ' Se renderiza el encabezado en un documento de prueba y, si
                ' resulta más alto que el margen superior, se usa su altura.
                Try
                    ' A throwaway event instance renders into a memory stream only to learn the
                    ' header height. The real document gets its own fresh instance below.
                    Dim evt0 As New HeaderFooterPageEvent(Tipdoc, Ser, Doc)
                    Using msMedicion As New MemoryStream()
                        ' The trial document uses the same side margins and bottom margin as the
                        ' real one, so the header is laid out at the same width.
                        Dim dM As New Document(PageSize.A4, ML, MR, HeaderFooterPageEvent.MARGEN_ARRIBA, evt0.AltoDelPie(anchoContenido))
                        Dim wM As PdfWriter = PdfWriter.GetInstance(dM, msMedicion)
                        wM.PageEvent = evt0
                        dM.Open()
                        ' A document with no content produces no page, so a blank paragraph is
                        ' added to force one page through the page event.
                        dM.Add(New Paragraph(" "))
                        dM.Close()
                    End Using
                    ' The measured height can only enlarge the top margin. With a 150pt default
                    ' and a 180pt header, 180 is used; a 120pt header keeps 150.
                    If evt0.AlturaEncabezado > MT Then MT = evt0.AlturaEncabezado
                Catch ex As Exception
                    ' A measuring failure is only logged, and the document is still built with the
                    ' default top margin.
                    EventLogHelper.LogInfo("PdfFacturas", "no se pudo medir el encabezado: " + ex.Message)
                End Try

                ' ── Margen inferior según el alto del pie ─────────────────
                Dim evt As New HeaderFooterPageEvent(Tipdoc, Ser, Doc)
                ' The bottom margin is the footer height the event reports at the content width,
                ' so body rows stop above that area.
                Dim MB As Single = evt.AltoDelPie(anchoContenido)

                doc_pdf = New Document(PageSize.A4, ML, MR, MT, MB)

                ' The writer is created and its PageEvent assigned before Open, so the event also
                ' receives the first page's events.
                wri = PdfWriter.GetInstance(doc_pdf, rawStream)
                wri.PageEvent = evt

                doc_pdf.Open()

                ' Cuerpo del documento.
                Dim tblCuerpo As PdfPTable = evt.CuerpoDelDocumento()
                ' When the event returns no body table, a blank paragraph keeps the document
                ' non-empty so closing it does not fail for lack of pages.
                If tblCuerpo IsNot Nothing Then
                    doc_pdf.Add(tblCuerpo)
                Else
                    doc_pdf.Add(New Paragraph(" "))
                End If

                ' Bloque final: se escribe al pie de la hoja con WriteSelectedRows.
                ' Si la posición actual no le deja lugar (con 10pt de margen),
                ' se pasa a una página nueva.
                Dim tblPie As PdfPTable = evt.BloqueFinal(anchoContenido)
                If tblPie IsNot Nothing Then
                    ' yBase is the block's top edge, because WriteSelectedRows draws rows downward
                    ' from the given y. The block therefore spans from BASE_BLOQUE_FINAL up to
                    ' BASE_BLOQUE_FINAL plus its height.
                    Dim altoBloque As Single = tblPie.TotalHeight
                    Dim yBase As Single = HeaderFooterPageEvent.BASE_BLOQUE_FINAL + altoBloque
                    Dim yActual As Single = wri.GetVerticalPosition(True)
                    ' Example: with a base of 40 and a 120pt block, yBase is 160. A body ending at
                    ' y=165 gives 165 < 170 and forces a new page; ending at y=300 lets the block
                    ' share the page. The blank paragraph is needed because iTextSharp ignores
                    ' NewPage on a page with no content.
                    If yActual < (yBase + 10) Then
                        doc_pdf.NewPage()
                        doc_pdf.Add(New Paragraph(" "))
                    End If
                    ' The block is drawn on the direct canvas at the left margin, so it does not
                    ' advance the document flow. That is why the free space was checked by hand
                    ' above.
                    tblPie.WriteSelectedRows(0, -1, doc_pdf.LeftMargin, yBase, wri.DirectContent)
                End If

                ' Closing the document flushes the PDF. The Finally below then only releases
                ' whatever this left open.
                doc_pdf.Close()
            Finally
                ' Libera el archivo aunque iTextSharp falle.
                Try
                    ' Each release step has its own Try, so a failure in one still lets the file
                    ' handle be disposed. IsOpen avoids closing a document that was already closed
                    ' above.
                    If doc_pdf IsNot Nothing AndAlso doc_pdf.IsOpen() Then doc_pdf.Close()
                Catch
                End Try
                Try
                    If wri IsNot Nothing Then wri.Close()
                Catch
                End Try
                Try
                    If rawStream IsNot Nothing Then rawStream.Dispose()
                Catch
                End Try
            End Try
            ' Copies default to 1 when this terminal has no configuration for the series and type.
            ' The printer name has no default here and is resolved inside printPDF.
            Dim numeroCopias As Integer = BuscarDato("SELECT IFNULL((SELECT Copias FROM tbl_imprinters INNER JOIN tbl_imppaper ON papel=id WHERE serie=" + Serie.ToString + " and td='" + TextoSql(TipDocumento) + "' and terminal='" + My.Computer.Name + "'),1)", 0)
            Dim col As String = BuscarDato("SELECT Impresora FROM tbl_imprinters INNER JOIN tbl_imppaper ON papel=id WHERE serie=" + Serie.ToString + " and td='" + TextoSql(TipDocumento) + "' and terminal='" + My.Computer.Name + "'", 0)

            ' En lugar de mostrar el PDF, enviamos a imprimir
            If Prin = True Then
                ' Type and series are passed on so the printer resolver can use them. nombre may
                ' be a ~N variant, so the printed file is the one just written.
                printPDF(nombre, col, numeroCopias, TipDocumento, Serie)
            End If

            ' Callers get the path actually written, which may differ from the canonical name
            ' built above.
            Return nombre
        Catch ex As Exception
            ' Any failure, including one while printing, is logged with the document key, shown to
            ' the user and turned into an empty string.
            EventLogHelper.LogError("PdfFacturas", ex,
                String.Format("td={0} ser={1} doc={2}", TipDocumento, Serie, Documento))
            MsgBox("Error en PdfFacturas: " & ex.Message)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Imprime un PDF vía Ghostscript. La impresora de destino la resuelve
    ''' ImpresoraHelper.ResolverImpresora; si no devuelve ninguna, no se imprime.
    ''' </summary>
    Public Sub printPDF(DocName As String, Impresora As String, Copias As Integer, Optional td As String = "", Optional serie As Integer = 0)
        Dim prtr As String = ImpresoraHelper.ResolverImpresora(Impresora, td, serie, My.Computer.Name, "Imprimir documento")
        If String.IsNullOrWhiteSpace(prtr) Then Return

        Dim archivo As String = DocName

        Using proc As New GhostscriptProcessor()
            Dim args = New List(Of String)

            ' Ghostscript's API ignores the first argument as the program name, so this
            ' placeholder fills that slot and the real switches begin with -dPrinted.
            args.Add("-empty") '(-empty param output nothing)
            args.Add("-dPrinted")
            ' -dBATCH and -dNOPAUSE make the run end after the file without waiting for input
            ' between pages, and -dQUIET suppresses banner output.
            args.Add("-dBATCH")
            args.Add("-dNOPAUSE")
            args.Add("-dQUIET")
            args.Add("-sPAPERSIZE=A4")
            args.Add("-dNOSAFER")
            args.Add("-dNumCopies=" & Copias)
            args.Add("-dTextAlphaBits=4")
            args.Add("-dGraphicsAlphaBits=4")
            args.Add("-r600")
            args.Add("-dInterpolateImages=true")
            ' The mswinpr2 device writes to a Windows printer. %printer% followed by the resolved
            ' name selects it without showing a print dialog, and the copy count is passed to that
            ' device.
            args.Add("-sDEVICE=mswinpr2")
            args.Add("-sOutputFile=%printer%" + prtr)
            ' -f ends option parsing, so the following path is read as the input file even if it
            ' begins with a dash.
            args.Add("-f")
            args.Add(archivo)

            ' Ghostscript runs inside this process through the library rather than as a separate
            ' executable, and the Using block disposes the processor after the job.
            proc.StartProcessing(args.ToArray(), Nothing)
        End Using
    End Sub

    ''' <summary>
    ''' Builds a stock movement ledger for one article in one warehouse, with running quantity and
    ''' value balances, and returns the new file path. On any error it shows the message and returns
    ''' Nothing.
    ''' </summary>
    Public Function PdfKardex(ByVal Almacen As Integer, ByVal Articulo As String, ByVal Ruta As String) As String
        Try
            Dim IdAlmacen As Integer = Almacen
            Dim IdArticulo As String = Articulo
            Dim Tamaño As Integer = 6

            FontTitle = FontFactory.GetFont("VERDANA", 7, Font.BOLD, BaseColor.BLACK)
            Fontheaders = FontFactory.GetFont("VERDANA", 7, Font.BOLD, BaseColor.BLACK)
            FontDocument = FontFactory.GetFont("VERDANA", 5, Font.BOLD, BaseColor.BLACK)
            FontBody = FontFactory.GetFont("VERDANA", 5)

            Dim identificador As Guid = Guid.NewGuid()

            ' Slashes are removed from the article id so it cannot split the path into subfolders.
            ' A new GUID gives every run a distinct file, e.g. <RucdeEmpresa>-AB12-003-<guid>.pdf
            ' for article AB/12 in warehouse 3.
            Dim nombre As String = Ruta + "\" + RucdeEmpresa + "-" + IdArticulo.Replace("/", "") + "-" + IdAlmacen.ToString().PadLeft(3, "0") + "-" + identificador.ToString + ".pdf"

            'Iniciando documento
            Dim doc_pdf As New Document(PageSize.A4, 40.0F, 10.0F, 150.0F, 90.0F)
            Dim fs As New FileStream(nombre, FileMode.Create, FileAccess.Write)
            Dim wri As PdfWriter = PdfWriter.GetInstance(doc_pdf, fs)
            ' The warehouse and article go to HeaderKardexPageEvent. The document's 150pt top and
            ' 90pt bottom margins keep the detail table clear of those bands.
            wri.PageEvent = New HeaderKardexPageEvent(IdAlmacen, IdArticulo)
            doc_pdf.Open()

            'Creand tabla 
            Dim TablaDetalle As New PdfPTable(12)
            'Configuaracion de columnas 
            TablaDetalle.WidthPercentage = 100.0F
            ' There are twelve relative widths, one per column returned by the query below, in the
            ' same order. Changing the SELECT list means changing this array and the column count
            ' together.
            TablaDetalle.SetWidths(New Single() {10.0F, 14.0F, 17.0F, 13.0F, 15.0F, 7.0F, 10.0F, 10.0F, 10.0F, 10.0F, 10.0F, 10.0F})
            TablaDetalle.SpacingAfter = 0.0F

            Dim _cell As PdfPCell
            ' c_Saldo and v_Saldo come back as 0.0 placeholders so each row has cells for them;
            ' their values are computed row by row below. Ingreso rows fill the in columns and
            ' Salida rows the out columns, with the other side returned as 0.
            Dim varSQL As String = "select concat(ClaseMov,'-', Voucher) Clasemov, CONCAT(Fecha,' ', Hora) Fecha,Referencia1,Referencia2, left(TipMov,18) Referencia3,Costo,Case when ClaseMov='Ingreso' then Cantidad ELSE 0 END c_Ingreso,Case when ClaseMov='Salida' then Cantidad ELSE 0 END c_Salida,0.0 c_Saldo,Case when ClaseMov='Ingreso' then Total ELSE 0 END v_Ingreso,Case when ClaseMov='Salida' then Total ELSE 0 END v_Salida,0.0 v_Saldo from vw_inventad where id_almacen='" + IdAlmacen.ToString + "' and id_articulo='" + TextoSql(IdArticulo) + "' order by Fecha,Hora"
            Dim tickets As Boolean = False
            Dim dsReporte As New DataSet
            dsReporte = CargaDS(varSQL)

            If dsReporte.Tables(0).Rows.Count > 0 Then
                Dim cont As Integer = 0

                ' Pages are counted at 60 rows each and rounded up. 130 rows give 2.1667, i.e. 2
                ' whole pages plus a fraction, so TotalPge is 3. 120 rows give exactly 2, and 45
                ' rows give 1.
                ValorDecimal = dsReporte.Tables(0).Rows.Count / 60
                ParteEntera = Int(ValorDecimal)
                ParteDecimal = ValorDecimal - ParteEntera

                If ParteEntera = 0 And ParteDecimal > 0 Then
                    TotalPge = 1
                End If

                If ParteEntera > 0 And ParteDecimal > 0 Then
                    TotalPge = ParteEntera + 1
                End If

                If ParteEntera > 0 And ParteDecimal = 0 Then
                    TotalPge = ParteEntera
                End If

                Dim Saldo As Double = 0

                Dim vSaldo As Double = 0

                For Each Fila As DataRow In dsReporte.Tables(0).Rows
                    If cont = 60 Then cont = 0
                    For Each Columna As DataColumn In dsReporte.Tables(0).Columns
                        ' DBNull and empty strings both render as an empty left-aligned cell,
                        ' since DBNull converts to an empty string.
                        If Fila(Columna).ToString = "" Then
                            _cell = New PdfPCell(New Phrase("", FontBody))
                            _cell.HorizontalAlignment = 0
                        Else
                            ' The format is chosen by the value's runtime type: text left-aligned
                            ' and trimmed, decimals right-aligned, dates as dd/MM/yyyy.
                            Select Case Fila(Columna).GetType().Name
                                Case "String"
                                    _cell = New PdfPCell(New Phrase(Fila(Columna).ToString.Trim, FontBody))
                                    _cell.HorizontalAlignment = 0
                                Case "Decimal"
                                    If Columna.Caption = "c_Saldo" Then
                                        ' ClaseMov holds movement and voucher joined by a hyphen,
                                        ' e.g. Ingreso-1045, so the part before the first hyphen
                                        ' gives the movement type. The balance accumulates across
                                        ' rows in date order: in 10, out 4, in 3 shows 10.00,
                                        ' 6.00, 9.00.
                                        Dim cadena() As String = Fila("ClaseMov").ToString.Split("-")
                                        If cadena(0) = "Ingreso" Then
                                            Saldo = Saldo + Fila("c_Ingreso")
                                        Else
                                            Saldo = Saldo - Fila("c_Salida")
                                        End If

                                        _cell = New PdfPCell(New Phrase(Format(Saldo, "##,#00.00"), FontBody))
                                    Else
                                        If Columna.Caption = "v_Saldo" Then
                                            ' The value balance is the current quantity balance
                                            ' times this row's cost, not a running sum. It relies
                                            ' on c_Saldo coming before v_Saldo in the SELECT, so
                                            ' Saldo already includes this row. A balance of 6 at
                                            ' cost 2.5 shows 15.00.
                                            vSaldo = Saldo * Fila("Costo")
                                            _cell = New PdfPCell(New Phrase(Format(vSaldo, "##,#00.00"), FontBody))
                                        Else
                                            If Columna.Caption = "Costo" Then
                                                ' Cost shows five decimals and other amounts two.
                                                ' The pattern ##,#00.00 groups thousands and keeps
                                                ' two integer digits, so 5 prints 05.00 and 1234.5
                                                ' prints 1,234.50.
                                                _cell = New PdfPCell(New Phrase(Format(Fila("Costo"), "##,#00.00000"), FontBody))
                                            Else
                                                ' A zero in the remaining amount columns is left
                                                ' blank, so an Ingreso row shows nothing under the
                                                ' Salida columns and vice versa.
                                                If Fila(Columna) = 0 Then
                                                    _cell = New PdfPCell(New Phrase("", FontBody))
                                                Else
                                                    _cell = New PdfPCell(New Phrase(Format(Fila(Columna), "##,#00.00"), FontBody))
                                                End If
                                            End If
                                        End If
                                    End If
                                    _cell.HorizontalAlignment = 2

                                Case "DateTime"
                                    _cell = New PdfPCell(New Phrase(Format(Fila(Columna), "dd/MM/yyyy"), FontBody))
                                    _cell.HorizontalAlignment = 0
                            End Select
                        End If
                        ' Every cell takes the shared BorderColor before it joins the table.
                        _cell.BorderColor = BorderColor
                        TablaDetalle.AddCell(_cell)
                    Next
                    cont = cont + 1
                Next

            End If

            dsReporte.Dispose()

            ' The whole table is added once after the loop, and iTextSharp splits it across pages
            ' within the document margins.
            doc_pdf.Add(TablaDetalle)

            ' The document is closed before the stream is disposed, so the PDF is complete on
            ' disk.
            doc_pdf.Close()
            fs.Dispose()

            Return nombre

        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Try
        End Try

    End Function

    ''' <summary>
    ''' Builds a seller's commission listing from the source named by Vista, filtered by seller and
    ''' by the condition text in Fechas. It returns the new file path, or Nothing after showing an
    ''' error.
    ''' </summary>
    Public Function PdfComisionesVendedores(ByVal Fechas As String, ByVal Vendedor As String, ByVal Ruta As String, ByVal Vista As String, ByVal Campo As String) As String

        Try
            Dim dates As String = Fechas
            Dim Vende As String = Vendedor
            Dim Tamaño As Integer = 6

            FontTitle = FontFactory.GetFont("VERDANA", 8, Font.BOLD, BaseColor.BLACK)
            Fontheaders = FontFactory.GetFont("VERDANA", 8, Font.BOLD, BaseColor.BLACK)
            FontDocument = FontFactory.GetFont("VERDANA", 6, Font.BOLD, BaseColor.BLACK)
            FontBody = FontFactory.GetFont("VERDANA", 6)

            ' The file name is the time elapsed since midnight in ticks, written in hex. One
            ' second after midnight is 10,000,000 ticks, which gives Comisiones_989680.pdf.
            Dim startTime As DateTime = New DateTime(Now.Year, Now.Month, Now.Day)
            Dim Ticks As Long = startTime.Ticks
            Dim EndTime As DateTime = DateTime.Now
            Dim ticksDelDia As Long = EndTime.Ticks - Ticks
            Dim ticksHex As String = ticksDelDia.ToString("x")

            Dim nombre As String = Ruta + "\Comisiones_" + ticksHex + ".pdf"

            'Iniciando documento
            Dim doc_pdf As New Document(PageSize.A4, 40.0F, 10.0F, 130.0F, 90.0F)
            Dim fs As New FileStream(nombre, FileMode.Create, FileAccess.Write)
            Dim wri As PdfWriter = PdfWriter.GetInstance(doc_pdf, fs)
            ' The date condition, seller, source name and Campo are all passed to the
            ' PDFComisiones page event.
            wri.PageEvent = New PDFComisiones(dates, Vende, Vista, Campo)
            doc_pdf.Open()

            'Creand tabla 
            Dim TablaDetalle As New PdfPTable(7)
            'Configuaracion de columnas 
            TablaDetalle.WidthPercentage = 100.0F
            ' Seven widths match the seven columns of the SELECT below, in order.
            TablaDetalle.SetWidths(New Single() {20.0F, 10.0F, 10.0F, 10.0F, 10.0F, 50.0F, 40.0F})
            TablaDetalle.SpacingAfter = 0.0F

            Dim _cell As PdfPCell
            ' Fechas is appended as a complete condition after AND, and Vista is inserted as the
            ' source name. Callers must therefore pass ready-to-use SQL text for both; only the
            ' seller id goes through TextoSql.
            Dim varSQL As String = "SELECT Documento,Emitido ,Moneda,ValorVenta,Comision, Cliente,Comentarios from " + Vista + " WHERE id_vendedor='" + TextoSql(Vende) + "' and " + dates

            Dim tickets As Boolean = False
            Dim dsReporte As New DataSet
            dsReporte = CargaDS(varSQL)

            If dsReporte.Tables(0).Rows.Count > 0 Then
                Dim cont As Integer = 0

                ' Same 60-rows-per-page rounding as the stock ledger, stored in the shared
                ' TotalPge.
                ValorDecimal = dsReporte.Tables(0).Rows.Count / 60
                ParteEntera = Int(ValorDecimal)
                ParteDecimal = ValorDecimal - ParteEntera

                If ParteEntera = 0 And ParteDecimal > 0 Then
                    TotalPge = 1
                End If

                If ParteEntera > 0 And ParteDecimal > 0 Then
                    TotalPge = ParteEntera + 1
                End If

                If ParteEntera > 0 And ParteDecimal = 0 Then
                    TotalPge = ParteEntera
                End If

                Dim TotCom As Double = 0

                Dim pTotCom As Double = 0

                For Each Fila As DataRow In dsReporte.Tables(0).Rows
                    If cont = 60 Then cont = 0
                    For Each Columna As DataColumn In dsReporte.Tables(0).Columns
                        If Fila(Columna).ToString = "" Then
                            _cell = New PdfPCell(New Phrase("", FontBody))
                            _cell.HorizontalAlignment = 0
                        Else
                            ' Unlike the ledger, every decimal is printed as is, zeros included,
                            ' and there are no computed columns.
                            Select Case Fila(Columna).GetType().Name
                                Case "String"
                                    Dim Comentarios As String = Fila(Columna).ToString.Trim
                                    _cell = New PdfPCell(New Phrase(Comentarios, FontBody))
                                    _cell.HorizontalAlignment = 0
                                Case "Decimal"
                                    _cell = New PdfPCell(New Phrase(Format(Fila(Columna), "##,#00.00"), FontBody))
                                    _cell.HorizontalAlignment = 2
                                Case "DateTime"
                                    _cell = New PdfPCell(New Phrase(Format(Fila(Columna), "dd/MM/yyyy"), FontBody))
                                    _cell.HorizontalAlignment = 0
                            End Select
                        End If
                        _cell.BorderColor = BorderColor
                        TablaDetalle.AddCell(_cell)
                    Next
                    cont = cont + 1
                Next
            End If
            dsReporte.Dispose()

            doc_pdf.Add(TablaDetalle)

            doc_pdf.Close()
            fs.Dispose()

            Return nombre

        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Try
        End Try

    End Function

    ''' <summary>
    ''' Lists a seller's open receivables grouped by client. A subtotal row follows each client's
    ''' documents and a seller total closes the table. Returns the file path, or Nothing after an
    ''' error.
    ''' </summary>
    Public Function PdfCobraVendedor(ByVal Vendedor As String, ByVal Ruta As String) As String

        Try
            Dim Vende As String = Vendedor
            Dim Tamaño As Integer = 6

            FontTitle = FontFactory.GetFont("VERDANA", 8, Font.BOLD, BaseColor.BLACK)
            Fontheaders = FontFactory.GetFont("VERDANA", 8, Font.BOLD, BaseColor.BLACK)
            FontDocument = FontFactory.GetFont("VERDANA", 6, Font.BOLD, BaseColor.BLACK)
            FontBody = FontFactory.GetFont("VERDANA", 6)

            ' The seller id is part of the name, so a rerun for the same seller replaces the
            ' previous file.
            Dim nombre As String = Ruta + "\Cuentas_por_cobrar_de_" + Vende + ".pdf"

            'Iniciando documento
            Dim doc_pdf As New Document(PageSize.A4, 40.0F, 10.0F, 100.0F, 90.0F)
            Dim fs As New FileStream(nombre, FileMode.Create, FileAccess.Write)
            Dim wri As PdfWriter = PdfWriter.GetInstance(doc_pdf, fs)
            wri.PageEvent = New PdfCobrarVendedor(Vende)
            doc_pdf.Open()

            'Creand tabla 
            Dim TablaDetalle As New PdfPTable(10)
            'Configuaracion de columnas 
            TablaDetalle.WidthPercentage = 100.0F
            ' Ten widths match the ten selected columns. Subtotal and total rows use a 9-column
            ' span plus one value cell, which fills exactly one table row.
            TablaDetalle.SetWidths(New Single() {30.0F, 20.0F, 10.0F, 10.0F, 10.0F, 10.0F, 10.0F, 10.0F, 10.0F, 10.0F})
            TablaDetalle.SpacingAfter = 0.0F
            ' Ordering by client is what makes the grouping work, because a subtotal is emitted
            ' whenever the client id changes from the previous row.
            Dim varSQL As String = "SELECT concat(id_cliente,'-',RazonSocial) Cliente,TipoVenta, tipdoc,concat(lpad(Serie,3,'0'),'-',lpad(Documento,7,'0'))  Documento,Cast(FechaHora AS DATE) Emision,Vence,Moneda,Total,Abono, Saldo from vw_cuentasxcobrar WHERE saldo >0 and vendedor='" + TextoSql(Vende) + "' ORDER BY vendedor,id_Cliente,Vence, tipdoc,serie,documento"
            Dim tickets As Boolean = False
            Dim dsReporte As New DataSet
            dsReporte = CargaDS(varSQL)

            Dim _cell As PdfPCell
            If dsReporte.Tables(0).Rows.Count > 0 Then
                Dim cont As Integer = 0

                ValorDecimal = dsReporte.Tables(0).Rows.Count / 60
                ParteEntera = Int(ValorDecimal)
                ParteDecimal = ValorDecimal - ParteEntera

                If ParteEntera = 0 And ParteDecimal > 0 Then
                    TotalPge = 1
                End If

                If ParteEntera > 0 And ParteDecimal > 0 Then
                    TotalPge = ParteEntera + 1
                End If

                If ParteEntera > 0 And ParteDecimal = 0 Then
                    TotalPge = ParteEntera
                End If

                Dim Abono As Double = 0

                Dim cAbono As Double = 0

                Dim Clie As String = ""
                Dim cont_cli As Integer = 1

                Dim totCobrar As Double

                For Each Fila As DataRow In dsReporte.Tables(0).Rows
                    ' Column 0 is id-RazonSocial, so the piece before the first hyphen is the
                    ' client id used for grouping.
                    Dim cadena() = Fila(0).ToString.Split("-")
                    ' Clie is empty only before the first row, so no subtotal comes before the
                    ' first client. Rows for clients 10, 10, 12 produce subtotal(10) before the
                    ' first 12 row, and subtotal(12) after the loop.
                    If Clie.Length > 0 Then
                        If Clie <> cadena(0).ToString Then
                            Dim val As PdfPCell = New PdfPCell(New Phrase("", FontDocument))
                            val.BackgroundColor = TableDetailBackGroundColor
                            val.SetLeading(0, 1)
                            val.Colspan = 9
                            val.Border = 0
                            val.HorizontalAlignment = 2
                            TablaDetalle.AddCell(val)
                            ' The subtotal is queried again from the view for this client and
                            ' seller rather than summed from the printed rows.
                            totCobrar = BuscarDato("SELECT sum(Saldo) Saldo from vw_cuentasxcobrar WHERE ID_CLIENTE='" + TextoSql(Clie) + "' AND vendedor='" + TextoSql(Vende) + "' AND saldo<>0", 0)
                            Dim val3 As PdfPCell = New PdfPCell(New Phrase(Format(totCobrar, "###,#00.00"), FontDocument))
                            val3.BackgroundColor = TableDetailBackGroundColor
                            val3.SetLeading(0, 1)
                            val3.Border = 0
                            val3.HorizontalAlignment = 2
                            TablaDetalle.AddCell(val3)

                        End If
                    End If
                    If cont = 60 Then cont = 0
                    For Each Columna As DataColumn In dsReporte.Tables(0).Columns
                        If Fila(Columna).ToString = "" Then
                            _cell = New PdfPCell(New Phrase("", FontBody))
                            _cell.HorizontalAlignment = 0
                        Else
                            Select Case Fila(Columna).GetType().Name
                                Case "String"
                                    If Columna.Caption = "Cliente" Then
                                        Dim nombre_cliente() As String = Fila(Columna).ToString.Trim.Split("-")
                                        ' The cell shows the piece after the first hyphen, which
                                        ' is the name part of id-RazonSocial.
                                        _cell = New PdfPCell(New Phrase(nombre_cliente(1), FontBody))
                                        _cell.HorizontalAlignment = 0
                                    Else
                                        Dim data = Fila(Columna).ToString.Trim
                                        _cell = New PdfPCell(New Phrase(data, FontBody))
                                        _cell.HorizontalAlignment = 0
                                    End If
                                Case "Decimal"
                                    _cell = New PdfPCell(New Phrase(Format(Fila(Columna), "##,#00.00"), FontBody))
                                    _cell.HorizontalAlignment = 2
                                Case "DateTime"
                                    _cell = New PdfPCell(New Phrase(Format(Fila(Columna), "dd/MM/yyyy"), FontBody))
                                    _cell.HorizontalAlignment = 0
                            End Select
                        End If
                        _cell.BorderColor = BorderColor
                        TablaDetalle.AddCell(_cell)
                    Next
                    cont = cont + 1
                    ' This row's client is remembered so the next row can detect a change.
                    Clie = cadena(0).ToString
                Next

                ' The last client never meets a change inside the loop, so its subtotal is written
                ' here.
                Dim val1 As PdfPCell = New PdfPCell(New Phrase("", FontDocument))
                val1.BackgroundColor = TableDetailBackGroundColor
                val1.SetLeading(0, 1)
                val1.Colspan = 9
                val1.Border = 0
                val1.HorizontalAlignment = 2
                TablaDetalle.AddCell(val1)
                totCobrar = BuscarDato("SELECT sum(Saldo) Saldo from vw_cuentasxcobrar WHERE ID_CLIENTE='" + TextoSql(Clie) + "' AND vendedor='" + TextoSql(Vende) + "' AND saldo<>0", 0)
                Dim val2 As PdfPCell = New PdfPCell(New Phrase(Format(totCobrar, "###,#00.00"), FontDocument))
                val2.BackgroundColor = TableDetailBackGroundColor
                val2.SetLeading(0, 1)
                val2.Border = 0
                val2.HorizontalAlignment = 2
                TablaDetalle.AddCell(val2)
            End If
            dsReporte.Dispose()

            ' The TOTAL row is added even when the query returned no rows, so an empty listing
            ' still shows the seller's total from the view.
            Dim valTotal As PdfPCell = New PdfPCell(New Phrase("TOTAL", Fontheaders))
            valTotal.SetLeading(0, 1)
            valTotal.Colspan = 9
            valTotal.Border = 0
            valTotal.HorizontalAlignment = 2
            TablaDetalle.AddCell(valTotal)
            Dim tot_cobrar As Double = BuscarDato("SELECT sum(Saldo) Saldo from vw_cuentasxcobrar WHERE Vendedor='" + TextoSql(Vende) + "' AND saldo<>0", 0)
            Dim valTotalSaldo As PdfPCell = New PdfPCell(New Phrase(Format(tot_cobrar, "###,#00.00"), Fontheaders))
            valTotalSaldo.SetLeading(0, 1)
            valTotalSaldo.Border = 0
            valTotalSaldo.HorizontalAlignment = 2
            TablaDetalle.AddCell(valTotalSaldo)

            doc_pdf.Add(TablaDetalle)

            doc_pdf.Close()
            fs.Dispose()

            Return nombre

        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Try
        End Try
    End Function

    ''' <summary>
    ''' Builds a client's account statement of open documents due on or before the given date, with
    ''' a final total. Returns the file path, or Nothing after an error.
    ''' </summary>
    Public Function PdfEstadoCuenta(ByVal Vencimiento As String, ByVal Cliente As String, ByVal Ruta As String) As String

        Try
            ' CDate parses the text with the current culture. The date is formatted back as
            ' yyyy-MM-dd for both queries below.
            Dim dates As Date = CDate(Vencimiento)
            Dim IdCliente As String = Cliente
            Dim Tamaño As Integer = 6

            FontTitle = FontFactory.GetFont("VERDANA", 8, Font.BOLD, BaseColor.BLACK)
            Fontheaders = FontFactory.GetFont("VERDANA", 8, Font.BOLD, BaseColor.BLACK)
            FontDocument = FontFactory.GetFont("VERDANA", 6, Font.BOLD, BaseColor.BLACK)
            FontBody = FontFactory.GetFont("VERDANA", 6)

            ' The name uses today's date as dd-MM-yyyy and the client id padded to 3, so a second
            ' statement for the same client on the same day replaces the first.
            Dim nombre As String = Ruta + "\Estado_de_cuenta_al_" + Format(Now(), "dd-MM-yyyy") + "-" + IdCliente.PadLeft(3, "0") + ".pdf"

            'Iniciando documento
            Dim doc_pdf As New Document(PageSize.A4, 40.0F, 10.0F, 150.0F, 90.0F)
            Dim fs As New FileStream(nombre, FileMode.Create, FileAccess.Write)
            Dim wri As PdfWriter = PdfWriter.GetInstance(doc_pdf, fs)
            wri.PageEvent = New PDFEstadodecuenta(dates, IdCliente)
            doc_pdf.Open()

            'Creand tabla 
            Dim TablaDetalle As New PdfPTable(8)
            'Configuaracion de columnas 
            TablaDetalle.WidthPercentage = 100.0F
            TablaDetalle.SetWidths(New Single() {20.0F, 10.0F, 10.0F, 10.0F, 10.0F, 10.0F, 10.0F, 10.0F})
            TablaDetalle.SpacingAfter = 0.0F
            Dim varSQL As String = "SELECT tipdoc,concat(lpad(Serie,3,'0'),'-',lpad(Documento,7,'0'))  Documento,Cast(FechaHora AS DATE) Emision,Vence,Moneda,Total,Abono, Saldo from vw_cuentasxcobrar WHERE vence<='" + Format(dates, "yyyy-MM-dd") + "' AND id_cliente='" + TextoSql(IdCliente) + "' AND saldo >0 ORDER BY vence,fechahora"
            Dim tickets As Boolean = False
            Dim dsReporte As New DataSet
            dsReporte = CargaDS(varSQL)

            Dim _cell As PdfPCell
            If dsReporte.Tables(0).Rows.Count > 0 Then
                Dim cont As Integer = 0

                ValorDecimal = dsReporte.Tables(0).Rows.Count / 60
                ParteEntera = Int(ValorDecimal)
                ParteDecimal = ValorDecimal - ParteEntera

                If ParteEntera = 0 And ParteDecimal > 0 Then
                    TotalPge = 1
                End If

                If ParteEntera > 0 And ParteDecimal > 0 Then
                    TotalPge = ParteEntera + 1
                End If

                If ParteEntera > 0 And ParteDecimal = 0 Then
                    TotalPge = ParteEntera
                End If

                Dim Abono As Double = 0

                Dim cAbono As Double = 0

                For Each Fila As DataRow In dsReporte.Tables(0).Rows
                    If cont = 60 Then cont = 0
                    For Each Columna As DataColumn In dsReporte.Tables(0).Columns
                        If Fila(Columna).ToString = "" Then
                            _cell = New PdfPCell(New Phrase("", FontBody))
                            _cell.HorizontalAlignment = 0
                        Else
                            Select Case Fila(Columna).GetType().Name
                                Case "String"
                                    Dim data = Fila(Columna).ToString.Trim
                                    ' DataColumn.ToString gives the column name, compared
                                    ' case-insensitively with TipDoc. That column's code is
                                    ' replaced by its description from tbl_tipcomp.
                                    If String.Equals(Columna.ToString, "TipDoc", StringComparison.OrdinalIgnoreCase) Then
                                        data = BuscarDato("select descripcion from tbl_tipcomp where id='" + TextoSql(Fila(Columna).ToString.Trim) + "' and facturacion=1", 0)
                                    End If
                                    _cell = New PdfPCell(New Phrase(data, FontBody))
                                    _cell.HorizontalAlignment = 0
                                Case "Decimal"
                                    _cell = New PdfPCell(New Phrase(Format(Fila(Columna), "##,#00.00"), FontBody))
                                    _cell.HorizontalAlignment = 2
                                Case "DateTime"
                                    _cell = New PdfPCell(New Phrase(Format(Fila(Columna), "dd/MM/yyyy"), FontBody))
                                    _cell.HorizontalAlignment = 0
                            End Select
                        End If
                        _cell.BorderColor = BorderColor
                        TablaDetalle.AddCell(_cell)
                    Next
                    cont = cont + 1
                Next

            End If
            dsReporte.Dispose()

            Dim val As PdfPCell = New PdfPCell(New Phrase("TOTAL", Fontheaders))
            val.SetLeading(0, 1)
            ' Seven spanned columns plus the total cell fill one row of the 8-column table.
            val.Colspan = 7
            val.Border = 0
            val.HorizontalAlignment = 2
            TablaDetalle.AddCell(val)
            ' The total uses the same due-date and client filters as the listed rows.
            Dim tot_cobrar As Double = BuscarDato("SELECT sum(Saldo) Saldo from vw_cuentasxcobrar WHERE vence<='" + Format(dates, "yyyy-MM-dd") + "' AND id_cliente='" + TextoSql(IdCliente) + "' AND saldo<>0", 0)
            Dim val2 As PdfPCell = New PdfPCell(New Phrase(Format(tot_cobrar, "###,#00.00"), Fontheaders))
            val2.SetLeading(0, 1)
            val2.Border = 0
            val2.HorizontalAlignment = 2
            TablaDetalle.AddCell(val2)

            doc_pdf.Add(TablaDetalle)

            doc_pdf.Close()
            fs.Dispose()

            Return nombre

        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Try
        End Try
    End Function

    ''' <summary>
    ''' Builds the document for an order series and number. The method itself adds only one empty,
    ''' borderless cell spanning all seven columns, which gives the document content so it can
    ''' close; the rest is left to HeaderPedidoPageEvent. There is no Try, so errors reach the
    ''' caller.
    ''' </summary>
    Public Function PdfPedido(ByVal Serie As Integer, ByVal Documento As Integer, ByVal Ruta As String) As String
        Dim Ser As Integer = Serie
        Dim Doc As Integer = Documento

        ' Font size comes from this terminal's configuration for type PD and this series,
        ' defaulting to 6.
        Dim Tamaño As Integer = BuscarDato("SELECT IFNULL((SELECT fuente FROM tbl_imprinters INNER JOIN tbl_imppaper ON papel=id WHERE serie=" + Serie.ToString + " and td='PD' and terminal='" + My.Computer.Name + "'),6)", 0)
        FontTitle = FontFactory.GetFont("VERDANA", Tamaño + 2, Font.BOLD, BaseColor.BLACK)
        Fontheaders = FontFactory.GetFont("VERDANA", Tamaño + 2, Font.BOLD, BaseColor.BLACK)
        FontDocument = FontFactory.GetFont("VERDANA", Tamaño, Font.BOLD, BaseColor.BLACK)
        FontBody = FontFactory.GetFont("VERDANA", Tamaño)

        ' There is no type prefix: series 2, number 45 gives <RucdeEmpresa>-002-0000045.pdf.
        Dim nombre As String = Ruta + "\" + RucdeEmpresa + "-" + Ser.ToString().PadLeft(3, "0") + "-" + Doc.ToString().PadLeft(7, "0") + ".pdf"

        'Iniciando documento
        Dim doc_pdf As New Document(PageSize.A4, 40.0F, 10.0F, 150.0F, 90.0F)
        Dim fs As New FileStream(nombre, FileMode.Create, FileAccess.Write)
        Dim wri As PdfWriter = PdfWriter.GetInstance(doc_pdf, fs)
        wri.PageEvent = New HeaderPedidoPageEvent(Ser, Doc)
        doc_pdf.Open()

        'Creand tabla 
        Dim TablaDetalle As New PdfPTable(7)
        'Configuaracion de columnas 
        TablaDetalle.WidthPercentage = 100.0F
        TablaDetalle.SetWidths(New Single() {12.0F, 60.0F, 10.0F, 10.0F, 10.0F, 10.0F, 10.0F})

        Dim cell As PdfPCell = New PdfPCell(New Phrase("", FontBody))
        cell.HorizontalAlignment = 2
        cell.PaddingLeft = 10
        cell.Colspan = 7
        cell.BorderColor = BorderColor
        cell.Border = 0
        TablaDetalle.AddCell(cell)

        doc_pdf.Add(TablaDetalle)
        doc_pdf.Close()
        fs.Dispose()

        Return nombre
    End Function

    ''' <summary>
    ''' Builds the type-09 document and prints it unless Prin is False. As with orders, it adds one
    ''' empty spanning cell and leaves the page content to HeaderGuiasPageEvent.
    ''' </summary>
    Public Function PdfGuia(ByVal Serie As Integer, ByVal Documento As Integer, ByVal Ruta As String, Optional Prin As Boolean = True) As String
        Dim Ser As Integer = Serie
        Dim Doc As Integer = Documento

        ' The configuration lookup filters only by type 09 and terminal, not by series, and LIMIT
        ' 1 takes a single row when several match.
        Dim Tamaño As Integer = BuscarDato("SELECT IFNULL((SELECT fuente FROM tbl_imprinters INNER JOIN tbl_imppaper ON papel=id WHERE td='09' and terminal='" + My.Computer.Name + "' LIMIT 1),6)", 0)
        FontTitle = FontFactory.GetFont("VERDANA", Tamaño + 2, Font.BOLD, BaseColor.BLACK)
        Fontheaders = FontFactory.GetFont("VERDANA", Tamaño + 2, Font.BOLD, BaseColor.BLACK)
        FontDocument = FontFactory.GetFont("VERDANA", Tamaño, Font.BOLD, BaseColor.BLACK)
        FontBody = FontFactory.GetFont("VERDANA", Tamaño)

        ' The prefix -09-G is fixed: series 1, number 300 gives
        ' <RucdeEmpresa>-09-G001-0000300.pdf.
        Dim nombre As String = Ruta + "\" + RucdeEmpresa + "-09-G" + Ser.ToString().PadLeft(3, "0") + "-" + Doc.ToString().PadLeft(7, "0") + ".pdf"

        'Iniciando documento
        Dim doc_pdf As New Document(PageSize.A4, 40.0F, 10.0F, 150.0F, 90.0F)
        Dim fs As New FileStream(nombre, FileMode.Create, FileAccess.Write)
        Dim wri As PdfWriter = PdfWriter.GetInstance(doc_pdf, fs)
        wri.PageEvent = New HeaderGuiasPageEvent(Ser, Doc)
        doc_pdf.Open()

        'Creand tabla 
        Dim TablaDetalle As New PdfPTable(4)
        'Configuaracion de columnas 
        TablaDetalle.WidthPercentage = 100.0F
        TablaDetalle.SetWidths(New Single() {25.0F, 60.0F, 20.0F, 20.0F})

        Dim cell As PdfPCell = New PdfPCell(New Phrase("", FontBody))
        cell.HorizontalAlignment = 2
        cell.PaddingLeft = 10
        cell.Colspan = 4
        cell.BorderColor = BorderColor
        cell.Border = 0
        TablaDetalle.AddCell(cell)

        doc_pdf.Add(TablaDetalle)
        doc_pdf.Close()
        fs.Dispose()

        Dim numeroCopias As Integer = BuscarDato("SELECT IFNULL((SELECT Copias FROM tbl_imprinters INNER JOIN tbl_imppaper ON papel=id WHERE td='09' and terminal='" + My.Computer.Name + "' LIMIT 1),1)", 0)
        ' This assigns the shared Impresora variable. printPDF is called without type or series,
        ' so the resolver receives the optional parameter defaults.
        Impresora = BuscarDato("SELECT Impresora FROM tbl_imprinters INNER JOIN tbl_imppaper ON papel=id WHERE td='09' and terminal='" + My.Computer.Name + "' LIMIT 1", 0)

        If Prin = True Then
            printPDF(nombre, Impresora, numeroCopias)
        End If

        Return nombre
    End Function

    ''' <summary>
    ''' Builds a file named from type, warehouse and voucher, e.g. type X, warehouse 4, voucher 12
    ''' gives X-004-0000012.pdf. The folder is the shared Ruta, since there is no path parameter,
    ''' and HeaderVarios also receives the current time as text.
    ''' </summary>
    Public Function PdfVale(ByVal Almacen As Integer, ByVal Voucher As Integer, ByVal Tipo As String) As String
        Dim Alm As Integer = Almacen
        Dim Vou As Integer = Voucher

        Dim tipdoc As String = Tipo

        FontTitle = FontFactory.GetFont("VERDANA", 8, Font.BOLD, BaseColor.BLACK)
        Fontheaders = FontFactory.GetFont("VERDANA", 8, Font.BOLD, BaseColor.BLACK)
        FontDocument = FontFactory.GetFont("VERDANA", 6, Font.BOLD, BaseColor.BLACK)
        FontBody = FontFactory.GetFont("VERDANA", 6)

        Dim nombre As String = Ruta + "\" + tipdoc + "-" + Alm.ToString().PadLeft(3, "0") + "-" + Vou.ToString().PadLeft(7, "0") + ".pdf"

        'Iniciando documento
        Dim doc_pdf As New Document(PageSize.A4, 40.0F, 10.0F, 150.0F, 90.0F)
        Dim fs As New FileStream(nombre, FileMode.Create, FileAccess.Write)
        Dim wri As PdfWriter = PdfWriter.GetInstance(doc_pdf, fs)
        wri.PageEvent = New HeaderVarios(tipdoc, Alm, Vou, Now.ToString)
        doc_pdf.Open()

        'Creand tabla 
        Dim TablaDetalle As New PdfPTable(4)
        'Configuaracion de columnas 
        TablaDetalle.WidthPercentage = 100.0F
        TablaDetalle.SetWidths(New Single() {25.0F, 60.0F, 20.0F, 20.0F})

        Dim cell As PdfPCell = New PdfPCell(New Phrase("", FontBody))
        cell.HorizontalAlignment = 2
        cell.PaddingLeft = 10
        cell.Colspan = 4
        cell.BorderColor = BorderColor
        cell.Border = 0
        TablaDetalle.AddCell(cell)

        doc_pdf.Add(TablaDetalle)
        doc_pdf.Close()
        fs.Dispose()

        Return nombre
    End Function

    ''' <summary>
    ''' Builds a file named only by the 7-digit number in the folder Ruta, e.g. 42 gives
    ''' 0000042.pdf. VoucherBancario receives the same number.
    ''' </summary>
    Public Function PdfVoucher(ByVal Voucher As Integer, ByVal Ruta As String) As String
        Dim Doc As Integer = Voucher

        FontTitle = FontFactory.GetFont("VERDANA", 8, Font.BOLD, BaseColor.BLACK)
        Fontheaders = FontFactory.GetFont("VERDANA", 8, Font.BOLD, BaseColor.BLACK)
        FontDocument = FontFactory.GetFont("VERDANA", 6, Font.BOLD, BaseColor.BLACK)
        FontBody = FontFactory.GetFont("VERDANA", 6)

        Dim nombre As String = Ruta + "\" + Doc.ToString().PadLeft(7, "0") + ".pdf"

        'Iniciando documento
        Dim doc_pdf As New Document(PageSize.A4, 40.0F, 10.0F, 150.0F, 90.0F)
        Dim fs As New FileStream(nombre, FileMode.Create, FileAccess.Write)
        Dim wri As PdfWriter = PdfWriter.GetInstance(doc_pdf, fs)
        wri.PageEvent = New VoucherBancario(Doc)
        doc_pdf.Open()

        'Creand tabla 
        Dim TablaDetalle As New PdfPTable(4)
        'Configuaracion de columnas 
        TablaDetalle.WidthPercentage = 100.0F
        TablaDetalle.SetWidths(New Single() {12.0F, 60.0F, 10.0F, 10.0F})

        Dim cell As PdfPCell = New PdfPCell(New Phrase("", FontBody))
        cell.HorizontalAlignment = 2
        cell.PaddingLeft = 10
        cell.Colspan = 4
        cell.BorderColor = BorderColor
        cell.Border = 0
        TablaDetalle.AddCell(cell)

        doc_pdf.Add(TablaDetalle)
        doc_pdf.Close()
        fs.Dispose()

        Return nombre
    End Function

    ''' <summary>
    ''' Prints by launching the reader registered under the App Paths key with print switches. It
    ''' gives the reader seven seconds, then closes or kills it and waits for exit. Errors are only
    ''' written to the console.
    ''' </summary>
    Private Sub SendPrintJobTick(ByVal fileName As String, ByVal Impresora As String, ByVal Copias As Integer)
        Try
            ' Localizamos el ejecutable de AcrobatReader  
            Dim rkApp As RegistryKey = Registry.LocalMachine.OpenSubKey("Software").OpenSubKey("Microsoft").OpenSubKey("Windows").OpenSubKey("CurrentVersion").OpenSubKey("App Paths").OpenSubKey("AcroRd32.exe")
            ' The key's default value holds the executable's full path. A missing key makes
            ' OpenSubKey return Nothing, the next call throws, and the Catch turns that into a
            ' console message.
            Dim acrobat As String = rkApp.GetValue(String.Empty).ToString()
            ' Creamos una nueva instancia para iniciar el proceso  
            Dim info As System.Diagnostics.ProcessStartInfo = New System.Diagnostics.ProcessStartInfo()
            info.Verb = "print"
            info.FileName = acrobat
            info.Arguments = String.Format("/s /o /h /p /t ""{0}"" ""{1}""", fileName, Impresora)
            info.WindowStyle = ProcessWindowStyle.Hidden
            ' With UseShellExecute False the executable starts directly and the Verb setting plays
            ' no part; the arguments carry the print request.
            info.UseShellExecute = False

            ' Creamos el proceso y le pasamos la información  
            Dim p As Process = New Process()
            p.StartInfo = info

            ' Lanzamos el proceso  
            p.Start()

            ' WaitForInputIdle returns once the started program is ready for input, and only then
            ' does the fixed seven-second delay begin.
            p.WaitForInputIdle()
            ' Forzamos el cierre de la ventana  
            ' Si no, se quedará abierto el acrobat y se irá a otro escritorio en lugar de a la impresora  
            Threading.Thread.Sleep(7000)

            ' CloseMainWindow returns False when there is no main window or the close request
            ' cannot be sent, and in that case the process is killed.
            If Not p.CloseMainWindow() Then
                p.Kill()
            End If
            ' Esperamos por el final del proceso de impresión.  
            p.WaitForExit()

            p.Close()
        Catch ex As Exception
            ' Si hay que avisar de algo, avisamos, pero no hacemos nada raro  
            Console.WriteLine("Error sending print job. " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' This printPDF overload is told apart by its parameter order (copies, printer, file). It runs
    ''' the Ghostscript console executable from a fixed install path as a child process and returns
    ''' True when that process exits with code 0.
    ''' </summary>
    Function printPDF(ByVal numberOfCopies As Integer, ByVal printerName As String, ByVal pdfFileName As String) As Boolean
        Dim GHOSTSCRIPT As String = "C:\Program Files (x86)\gs\gs9.50\bin\gswin32c.exe"

        'the command-line args for ghostscript
        Dim startInfo As New ProcessStartInfo
        ' The printer name and file path are quoted so spaces survive. -dNoCancel hides the
        ' device's cancel dialog and -q keeps output quiet.
        startInfo.Arguments = " -dPrinted -dNoCancel=true -dBATCH -dNOPAUSE -dNOSAFER -q -dNumCopies=" & Convert.ToString(numberOfCopies) & " -sDEVICE=mswinpr2 ""-sOutputFile=%printer%" & printerName & """ """ & pdfFileName & """"
        startInfo.FileName = GHOSTSCRIPT
        startInfo.UseShellExecute = False
        startInfo.RedirectStandardError = True
        startInfo.RedirectStandardOutput = True

        Dim processObj As Process = Process.Start(startInfo)
        ' Standard error is read to its end before standard output, and both are echoed to the
        ' console. This blocks until the child closes its error stream.
        Console.WriteLine(processObj.StandardError.ReadToEnd & processObj.StandardOutput.ReadToEnd)
        ' The wait lasts at most 30 seconds, and a process still running after that is killed.
        processObj.WaitForExit(30000)

        If Not processObj.HasExited Then
            processObj.Kill()
        End If

        ' Ghostscript exits with 0 on success, so any other code makes the result False.
        Return processObj.ExitCode = 0 '  =0 if success, otherwise it is the "error level"

    End Function

End Module
