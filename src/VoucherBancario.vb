' Draws a fixed header and footer on every page of a bank movement voucher PDF, by acting as an
' iTextSharp page event handler. The constructor stores the voucher number, and only OnEndPage
' draws anything; all other interface handlers are empty. On each page end it reads the single
' company row and builds a three-column header (logo, company text, RUC and padded voucher
' number). When the voucher query returns rows, it adds a full-width block with movement and
' account data and a table with one line per document. Next it writes the header above the top
' margin and a footer with a continuation note and "Página n de TotalPge", using the shared
' RalraLio.Declaraciones.TotalPge value as the page count.
Imports iTextSharp.text
Imports iTextSharp.text.pdf

Public Class VoucherBancario
    Implements IPdfPageEvent

    ''' <summary>
    ''' Voucher number read again at every page end, both as the number printed in the header and as
    ''' the filter of the movement query, so a change after construction affects every page still to
    ''' be closed.
    ''' </summary>
    Public Property Dato1 As Int32
    ''' <summary>
    ''' The given voucher is copied into Dato1, the only state the handler keeps between pages.
    ''' </summary>
    Public Sub New(ByVal Voucher As Integer)
        Dato1 = Voucher
    End Sub

    ''' <summary>
    ''' Left empty, so nothing is drawn before the page body; all drawing happens in OnEndPage,
    ''' after the body is laid out.
    ''' </summary>
    Public Sub OnStartPage(writer As PdfWriter, document As Document) Implements IPdfPageEvent.OnStartPage

    End Sub
    ''' <summary>
    ''' Runs once for every finished page, so both database reads and the logo load repeat on each
    ''' page, and each page gets the same header and a footer that depends on writer.PageNumber.
    ''' </summary>
    Public Sub OnEndPage(writer As PdfWriter, document As Document) Implements IPdfPageEvent.OnEndPage

        ' The empty defaults let the header chunks still be built, with blank text, when the
        ' company row is not found.
        Dim CompanyName As String = ""
        Dim CompanySlogan As String = ""
        Dim CompanyRif As String = ""
        Dim CompanyAddress As String = ""
        Dim CompanyTelephone As String = ""
        Dim CompanyMail As String = ""
        Dim SUNAT As Boolean = False
        Dim DsEmpresa As New DataSet
        ' Fields are taken by column position, not by name: 0 is the RUC, 1 the name, 2 and 3 two
        ' address lines, 4 the phone, 5 the slogan and 6 the mail.
        DsEmpresa = BDTools.CargaDS("SELECT * FROM TBL_EMPRESA ")
        ' Only a result of exactly one row fills the fields; zero rows or several rows leave every
        ' header text blank.
        If DsEmpresa.Tables(0).Rows.Count = 1 Then
            CompanyName = DsEmpresa.Tables(0).Rows(0)(1).ToString
            CompanyRif = "R.U.C. " & DsEmpresa.Tables(0).Rows(0)(0).ToString
            ' The two address columns are joined with a carriage return and line feed, so the
            ' address prints as two lines in the company cell.
            CompanyAddress = DsEmpresa.Tables(0).Rows(0)(2).ToString & Chr(13) + Chr(10) & DsEmpresa.Tables(0).Rows(0)(3).ToString
            CompanyTelephone = DsEmpresa.Tables(0).Rows(0)(4).ToString
            CompanyMail = DsEmpresa.Tables(0).Rows(0)(6).ToString
            CompanySlogan = DsEmpresa.Tables(0).Rows(0)(5).ToString
            ' The "Electronica" column is converted through its string form, so a value that CBool
            ' cannot read as a boolean raises an exception inside the page event.
            SUNAT = CBool(DsEmpresa.Tables(0).Rows(0).Item("Electronica").ToString)

        End If
        ' Every value needed later has already been copied into strings, so the DataSet can be
        ' released before the drawing starts.
        DsEmpresa.Dispose()
        '''''''''''''''''''''''
        '' LOGO Y DEMAS DATOS EN EL HEADER
        ''''''''''''''''''''''''

        Dim TblPrincipal As New PdfPTable(3)
        ' WriteSelectedRows needs an absolute width, so the table is sized to the space between
        ' the margins; the widths 20/50/30 are relative, e.g. a 523-point width gives columns of
        ' about 104.6, 261.5 and 156.9 points.
        TblPrincipal.TotalWidth = document.PageSize.Width - document.LeftMargin - document.RightMargin

        '' Indicamos el ancho de cada columna en la tabla
        TblPrincipal.SetWidths(New Single() {20, 50, 30})

        ' Instanciamos un objeto Imagen desde la ruta de archivo física
        ''''''''''''
        ''''''LOGO
        '''''''''''''

        Dim Logo As PdfPCell

        ' A null or empty configured logo path falls back to Logos\logo.png under the application
        ' folder.
        Dim LogoImagen As Image = Image.GetInstance(If(String.IsNullOrEmpty(RalraLio.Declaraciones.LogoEmpresaPath), My.Application.Info.DirectoryPath + "\Logos\logo.png", RalraLio.Declaraciones.LogoEmpresaPath))
        ' ScaleToFit keeps the aspect ratio inside a 180 by 60 point box, e.g. a 600 by 300 image
        ' becomes 120 by 60.
        LogoImagen.ScaleToFit(180.0F, 60.0F)

        '' Obtenemos una celda desde una imagen ajustada al tamaño indicado
        Logo = New PdfPCell(LogoImagen)
        Logo.HorizontalAlignment = Element.ALIGN_LEFT
        Logo.Border = Rectangle.NO_BORDER
        Logo.BorderColorBottom = iTextSharp.text.BaseColor.WHITE
        Logo.BorderWidthBottom = 0.8F
        TblPrincipal.AddCell(Logo)

        '' Creamos una celda para el texto libre de membrete
        Dim CELLL As PdfPCell
        Dim ParrafoEmpresa As New Phrase
        ' Each chunk ends with a line break so the name, phone, address, mail and slogan stack as
        ' separate centred lines; the slogan is last and needs none.
        ParrafoEmpresa.Add(New Chunk(CompanyName & vbNewLine, RalraLio.Declaraciones.FontTitle))
        ParrafoEmpresa.Add(New Chunk(CompanyTelephone & vbNewLine, RalraLio.Declaraciones.Fontheaders))
        ParrafoEmpresa.Add(New Chunk(CompanyAddress & vbNewLine, RalraLio.Declaraciones.FontBody))
        ParrafoEmpresa.Add(New Chunk(CompanyMail & vbNewLine, RalraLio.Declaraciones.FontBody))
        ParrafoEmpresa.Add(New Chunk(CompanySlogan, RalraLio.Declaraciones.FontBody))
        ' The whole stacked phrase becomes the middle cell of the first header row.
        CELLL = New PdfPCell(New Phrase(ParrafoEmpresa))
        '' Eliminamos el borde de la celda creada
        '' Alineamos el texto libre al centro
        CELLL.Border = Rectangle.NO_BORDER
        CELLL.HorizontalAlignment = Element.ALIGN_CENTER
        TblPrincipal.AddCell(CELLL)

        '''''''''''''''''''''''''''
        '''' DATOS DE LA TABLA
        '''''''''''''''''''''''''''
        Dim Cell22 As PdfPCell

        '' Creamos un nuevo objeto tabla 
        Dim TblDatos As New PdfPTable(1)
        ' A single relative width in a one-column table just gives that column the full table
        ' width.
        TblDatos.SetWidths(New Single() {30})

        '' Hacemos que el tamaño de la tabla ocupe el 100% del tamaño del PDF
        TblDatos.WidthPercentage = 100
        '' Eliminamos el espacio después de la tabla
        TblDatos.SpacingAfter = 0

        '' A continuación asignamos el contenido de la celda 
        Cell22 = New PdfPCell(New Phrase(CompanyRif, RalraLio.Declaraciones.FontTitle))
        '' Establecemos un color de fondo (backcolor) para el texto
        Cell22.BackgroundColor = RalraLio.Declaraciones.TabelHeaderBackGroundColor
        '' Alineamos el texto al centro
        Cell22.HorizontalAlignment = Element.ALIGN_CENTER
        ' Middle vertical alignment centres the RUC text within the row height of the shaded band.
        Cell22.VerticalAlignment = Element.ALIGN_MIDDLE
        '' Eliminamos el borde de la celda
        Cell22.Border = Rectangle.NO_BORDER
        '' Finalmente indicamos la celda adicional en la tabla
        TblDatos.AddCell(Cell22)


        ''Seccion de Codigo
        Dim ParrafoNumeroDocument, NumeroDocument As String

        ' Fixed caption printed above the voucher number in the third header column.
        ParrafoNumeroDocument = "MOVIMIENTO EN BANCOS "

        ' Left-padding with zeros to seven characters: voucher 42 prints as 0000042, while a
        ' number of seven or more digits prints unchanged.
        NumeroDocument = Dato1.ToString.PadLeft(7, "0")

        ''Cargamos los datos del documento
        Dim ParrafoNumero As New Phrase
        ' The leading line break puts a blank line between the RUC band and the caption.
        ParrafoNumero.Add(New Chunk(vbNewLine & ParrafoNumeroDocument & vbNewLine, RalraLio.Declaraciones.Fontheaders))
        ParrafoNumero.Add(New Chunk(NumeroDocument & vbNewLine, RalraLio.Declaraciones.Fontheaders))
        Dim CellNumeroDocument As New PdfPCell(New Phrase(ParrafoNumero))

        '' Eliminamos el borde de la celda
        CellNumeroDocument.Border = Rectangle.NO_BORDER
        '' Alineamos el texto al centro
        CellNumeroDocument.HorizontalAlignment = Element.ALIGN_CENTER
        ' Middle vertical alignment centres the caption and number block in its cell.
        CellNumeroDocument.VerticalAlignment = Element.ALIGN_MIDDLE

        '' Finalmente indicamos la celda adicional en la tabla
        TblDatos.AddCell(CellNumeroDocument)

        ' The nested one-column table becomes the third cell, which completes the first row of the
        ' three-column header.
        TblPrincipal.AddCell(TblDatos)

        ''''''''''''''''''''
        '''DATOS CLIENTE 
        '''''''''''''
        Dim TblDatosCliente As New PdfPTable(2)

        ' This table is also given an absolute width; its 50/30 widths split it into 62.5% for
        ' movement data and 37.5% for account data.
        TblDatosCliente.TotalWidth = document.PageSize.Width - document.LeftMargin - document.RightMargin
        TblDatosCliente.SetWidths(New Single() {50, 30})
        'Eliminamos el borde de toda la tabla
        TblDatosCliente.DefaultCell.Border = Rectangle.NO_BORDER

        ' Label and value pairs: each row takes one label cell and one value cell, so cells must
        ' keep being added in pairs.
        Dim TblDatosCliente0 As New PdfPTable(2)
        TblDatosCliente0.SetWidths(New Single() {10, 55})
        TblDatosCliente0.WidthPercentage = 100
        TblDatosCliente0.SpacingAfter = 0

        Dim DSDatosDocumento As New DataSet
        ' Every row returned belongs to this voucher; the first row supplies the header fields
        ' below and all rows feed the detail lines.
        DSDatosDocumento = BDTools.CargaDS("SELECT * FROM vw_cuentasxcobrarabonos WHERE VOUCHER=" & Dato1 & " ")

        ' With no rows, the movement block and the detail table are skipped entirely, and the page
        ' shows only the first header row and the closing line.
        If DSDatosDocumento.Tables(0).Rows.Count > 0 Then

            Dim CellInfoMovimientoBanco = New PdfPCell(New Phrase("INFORMACIÓN DEL MOVIMIENTO DE BANCO", RalraLio.Declaraciones.FontDocument))
            CellInfoMovimientoBanco.BackgroundColor = RalraLio.Declaraciones.TabelHeaderBackGroundColor
            CellInfoMovimientoBanco.SetLeading(0, 1)
            ' Spanning both columns makes the title a full-width shaded bar above the label and
            ' value pairs.
            CellInfoMovimientoBanco.Colspan = 2
            CellInfoMovimientoBanco.HorizontalAlignment = Element.ALIGN_CENTER
            CellInfoMovimientoBanco.Border = Rectangle.NO_BORDER
            TblDatosCliente0.AddCell(CellInfoMovimientoBanco)


            'CUENTA POR COBRAR
            Dim CellRucString As String = "RUC"
            Dim CellRSString As String = "Razón Social"

            Dim CellRucString0, CellRucValor As PdfPCell
            CellRucString0 = New PdfPCell(New Phrase(CellRucString, RalraLio.Declaraciones.FontDocument))
            CellRucString0.SetLeading(0, 1)
            CellRucString0.HorizontalAlignment = Element.ALIGN_LEFT
            CellRucString0.Border = Rectangle.NO_BORDER
            TblDatosCliente0.AddCell(CellRucString0)

            ' RUC of the first row, shown as the value beside its label.
            CellRucValor = New PdfPCell(New Phrase(DSDatosDocumento.Tables(0).Rows(0).Item("RUC").ToString, RalraLio.Declaraciones.FontBody))
            CellRucValor.SetLeading(0, 1)
            CellRucValor.HorizontalAlignment = Element.ALIGN_LEFT
            CellRucValor.Border = Rectangle.NO_BORDER
            TblDatosCliente0.AddCell(CellRucValor)

            Dim CellRsString0 As PdfPCell
            CellRsString0 = New PdfPCell(New Phrase(CellRSString, RalraLio.Declaraciones.FontDocument))
            CellRsString0.SetLeading(0, 1)
            CellRsString0.Border = Rectangle.NO_BORDER
            CellRsString0.HorizontalAlignment = Element.ALIGN_LEFT
            TblDatosCliente0.AddCell(CellRsString0)

            Dim CellRsString02 As PdfPCell
            ' Business name of the first row, shown beside its label.
            CellRsString02 = New PdfPCell(New Phrase(DSDatosDocumento.Tables(0).Rows(0).Item("RazonSocial").ToString, RalraLio.Declaraciones.FontBody))
            CellRsString02.SetLeading(0, 1)
            CellRsString02.Border = Rectangle.NO_BORDER
            CellRsString02.HorizontalAlignment = Element.ALIGN_LEFT
            TblDatosCliente0.AddCell(CellRsString02)

            Dim CellFormaPago0, CellFormaPago As PdfPCell
            CellFormaPago0 = New PdfPCell(New Phrase("Forma de pago", RalraLio.Declaraciones.FontDocument))
            CellFormaPago0.SetLeading(0, 1)
            CellFormaPago0.Border = Rectangle.NO_BORDER
            CellFormaPago0.HorizontalAlignment = Element.ALIGN_LEFT
            TblDatosCliente0.AddCell(CellFormaPago0)

            ' The payment description is looked up by the first row's tippag value in tbl_metodos,
            ' which costs one more query per page.
            Dim DescPago As String = RalraLio.Conexion.BuscarDato("select descripcion from tbl_metodos where id=" & DSDatosDocumento.Tables(0).Rows(0).Item("tippag") & "", 0)
            CellFormaPago = New PdfPCell(New Phrase(DescPago, RalraLio.Declaraciones.FontBody))
            CellFormaPago.SetLeading(0, 1)
            CellFormaPago.Border = Rectangle.NO_BORDER
            CellFormaPago.HorizontalAlignment = Element.ALIGN_LEFT
            TblDatosCliente0.AddCell(CellFormaPago)

            Dim CellVoucher0, CellVoucher As PdfPCell
            CellVoucher0 = New PdfPCell(New Phrase("Voucher de banco", RalraLio.Declaraciones.FontDocument))
            CellVoucher0.SetLeading(0, 1)
            CellVoucher0.Border = Rectangle.NO_BORDER
            CellVoucher0.HorizontalAlignment = Element.ALIGN_LEFT
            TblDatosCliente0.AddCell(CellVoucher0)

            ' The "referencia" column fills the value shown for "Voucher de banco".
            CellVoucher = New PdfPCell(New Phrase(DSDatosDocumento.Tables(0).Rows(0).Item("referencia").ToString, RalraLio.Declaraciones.FontBody))
            CellVoucher.SetLeading(0, 1)
            CellVoucher.Border = Rectangle.NO_BORDER
            CellVoucher.HorizontalAlignment = Element.ALIGN_LEFT
            TblDatosCliente0.AddCell(CellVoucher)

            ' The movement table fills the left cell of the two-column block.
            TblDatosCliente.AddCell(TblDatosCliente0)

            '''''''
            ''''''DATOS CUENTA POR COBRAR
            '''''
            Dim TblDatosCliente1 As New PdfPTable(2)
            ' Relative widths 13/25 give the labels about 34% and the values about 66% of the
            ' right cell.
            TblDatosCliente1.SetWidths(New Single() {13, 25})
            TblDatosCliente1.WidthPercentage = 100
            TblDatosCliente1.SpacingAfter = 0

            Dim CellInfoCuentaPorCobrar = New PdfPCell(New Phrase("DATOS DEL MOVIMIENTO", RalraLio.Declaraciones.FontDocument))
            CellInfoCuentaPorCobrar.BackgroundColor = RalraLio.Declaraciones.TabelHeaderBackGroundColor
            CellInfoCuentaPorCobrar.SetLeading(0, 1)
            ' Spanning both columns makes the title a full-width bar, as in the left block.
            CellInfoCuentaPorCobrar.Colspan = 2
            CellInfoCuentaPorCobrar.HorizontalAlignment = Element.ALIGN_CENTER
            CellInfoCuentaPorCobrar.Border = Rectangle.NO_BORDER
            TblDatosCliente1.AddCell(CellInfoCuentaPorCobrar)

            Dim Cell2711, Cell301 As PdfPCell

            Cell2711 = New PdfPCell(New Phrase("FECHA DE EMISIÓN", RalraLio.Declaraciones.FontDocument))
            Cell2711.SetLeading(0, 1)
            Cell2711.HorizontalAlignment = Element.ALIGN_LEFT
            Cell2711.Border = Rectangle.NO_BORDER
            TblDatosCliente1.AddCell(Cell2711)

            ' The date is formatted day first, with two-digit day and month and a four-digit year,
            ' e.g. day 5 of month 3 prints as 05/03/ followed by the year.
            Cell301 = New PdfPCell(New Phrase(Format(DSDatosDocumento.Tables(0).Rows(0).Item("Fecha"), "dd/MM/yyyy"), RalraLio.Declaraciones.FontBody))
            Cell301.SetLeading(0, 1)
            Cell301.Border = Rectangle.NO_BORDER
            Cell301.HorizontalAlignment = Element.ALIGN_LEFT
            TblDatosCliente1.AddCell(Cell301)

            Dim CellCuenta0, CellCuenta As PdfPCell
            CellCuenta0 = New PdfPCell(New Phrase("CUENTA", RalraLio.Declaraciones.FontDocument))
            CellCuenta0.SetLeading(0, 1)
            CellCuenta0.HorizontalAlignment = Element.ALIGN_LEFT
            CellCuenta0.Border = Rectangle.NO_BORDER
            TblDatosCliente1.AddCell(CellCuenta0)

            ' Account value from the first row; the page shows no other account.
            CellCuenta = New PdfPCell(New Phrase(DSDatosDocumento.Tables(0).Rows(0).Item("cuenta").ToString, RalraLio.Declaraciones.FontBody))
            CellCuenta.SetLeading(0, 1)
            CellCuenta.Border = Rectangle.NO_BORDER
            CellCuenta.HorizontalAlignment = Element.ALIGN_LEFT
            TblDatosCliente1.AddCell(CellCuenta)

            Dim CellMoneda0, CellMoneda As PdfPCell
            CellMoneda0 = New PdfPCell(New Phrase("MONEDA", RalraLio.Declaraciones.FontDocument))
            CellMoneda0.SetLeading(0, 1)
            CellMoneda0.HorizontalAlignment = Element.ALIGN_LEFT
            CellMoneda0.Border = Rectangle.NO_BORDER
            TblDatosCliente1.AddCell(CellMoneda0)

            ' Currency name and symbol are joined with a spaced hyphen, giving for example "X -
            ' Y".
            CellMoneda = New PdfPCell(New Phrase(DSDatosDocumento.Tables(0).Rows(0).Item("moneda").ToString & " - " & DSDatosDocumento.Tables(0).Rows(0).Item("Simbolo").ToString, RalraLio.Declaraciones.FontBody))
            CellMoneda.SetLeading(0, 1)
            CellMoneda.Border = Rectangle.NO_BORDER
            CellMoneda.HorizontalAlignment = Element.ALIGN_LEFT
            TblDatosCliente1.AddCell(CellMoneda)

            Dim CellBanco0, Cell283 As PdfPCell
            CellBanco0 = New PdfPCell(New Phrase("Banco", RalraLio.Declaraciones.FontDocument))
            CellBanco0.SetLeading(0, 1)
            CellBanco0.HorizontalAlignment = Element.ALIGN_LEFT
            CellBanco0.Border = Rectangle.NO_BORDER
            TblDatosCliente1.AddCell(CellBanco0)

            ' Bank name from the first row completes the last label and value pair.
            Cell283 = New PdfPCell(New Phrase(DSDatosDocumento.Tables(0).Rows(0).Item("Banco").ToString, RalraLio.Declaraciones.FontBody))
            Cell283.SetLeading(0, 1)
            Cell283.Border = Rectangle.NO_BORDER
            Cell283.HorizontalAlignment = Element.ALIGN_LEFT
            TblDatosCliente1.AddCell(Cell283)

            ' The account table fills the right cell, which completes the single row of the
            ' two-column block.
            TblDatosCliente.AddCell(TblDatosCliente1)

            Dim CellSecondColumn As New PdfPCell(TblDatosCliente)
            CellSecondColumn.Border = Rectangle.NO_BORDER
            ' A colspan of 3 makes the whole movement block the second row of the header, across
            ' all three columns.
            CellSecondColumn.Colspan = 3
            CellSecondColumn.HorizontalAlignment = Element.ALIGN_CENTER
            TblPrincipal.AddCell(CellSecondColumn)

            Dim TblCuerpoDocumento As New PdfPTable(3)
            ' The detail table takes half the width of its cell, and its 12/20/10 widths divide
            ' that half among type, document and amount.
            TblCuerpoDocumento.WidthPercentage = 50
            TblCuerpoDocumento.SetWidths(New Single() {12, 20, 10})
            TblCuerpoDocumento.SpacingAfter = 0

            Dim Cell37 As New PdfPCell(New Phrase("DETALLE DEL DOCUMENTOS QUE COMPONEN EL MOVIMIENTO", RalraLio.Declaraciones.Fontheaders))
            Cell37.BackgroundColor = RalraLio.Declaraciones.TableDetailBackGroundColor
            Cell37.BorderColor = RalraLio.Declaraciones.BorderColor
            Cell37.HorizontalAlignment = Element.ALIGN_CENTER
            Cell37.Colspan = 6
            TblCuerpoDocumento.AddCell(Cell37)

            Dim CellTipo37, Doc, Monto As PdfPCell
            CellTipo37 = New PdfPCell(New Phrase("TIPO", RalraLio.Declaraciones.FontDocument))
            CellTipo37.BackgroundColor = RalraLio.Declaraciones.TableDetailBackGroundColor
            CellTipo37.BorderColor = RalraLio.Declaraciones.BorderColor
            CellTipo37.HorizontalAlignment = Element.ALIGN_CENTER
            ' Column captions come as three cells per row, in the same order as the cells of each
            ' detail line.
            TblCuerpoDocumento.AddCell(CellTipo37)

            Doc = New PdfPCell(New Phrase("DOCUMENTO", RalraLio.Declaraciones.FontDocument))
            Doc.BackgroundColor = RalraLio.Declaraciones.TableDetailBackGroundColor
            Doc.BorderColor = RalraLio.Declaraciones.BorderColor
            Doc.HorizontalAlignment = Element.ALIGN_LEFT
            TblCuerpoDocumento.AddCell(Doc)


            Monto = New PdfPCell(New Phrase(("MONTO"), RalraLio.Declaraciones.FontDocument))
            Monto.BackgroundColor = RalraLio.Declaraciones.TableDetailBackGroundColor
            Monto.BorderColor = RalraLio.Declaraciones.BorderColor
            Monto.HorizontalAlignment = Element.ALIGN_CENTER
            TblCuerpoDocumento.AddCell(Monto)


            ' Each voucher row adds exactly three cells (type, number, amount), which keeps every
            ' line aligned with the three columns.
            For Each item In DSDatosDocumento.Tables(0).Rows

                CellTipo37 = New PdfPCell(New Phrase(item("TIPDOC").ToString, RalraLio.Declaraciones.FontBody))
                CellTipo37.HorizontalAlignment = Element.ALIGN_CENTER
                CellTipo37.PaddingLeft = 10
                CellTipo37.BorderColor = RalraLio.Declaraciones.BorderColor
                ' A border value of 12 is LEFT (4) plus RIGHT (8), so only vertical lines are
                ' drawn, with no rules between detail lines.
                CellTipo37.Border = 12
                TblCuerpoDocumento.AddCell(CellTipo37)

                ' Series and number are trimmed and then zero-padded to 3 and 7 characters, e.g.
                ' series "1" and number "245" become 001-0000245.
                Doc = New PdfPCell(New Phrase(item("Serie").ToString.Trim.PadLeft(3, "0") & "-" & item("documento").ToString.Trim.PadLeft(7, "0"), RalraLio.Declaraciones.FontBody))
                Doc.HorizontalAlignment = Element.ALIGN_CENTER
                Doc.PaddingLeft = 10
                Doc.BorderColor = RalraLio.Declaraciones.BorderColor
                Doc.Border = 12
                TblCuerpoDocumento.AddCell(Doc)


                ' The amount goes through a double and the "##,##0.00" mask, e.g. 1234.5 gives
                ' 1,234.50 with the current culture's separators, and the padding only touches
                ' results shorter than six characters, such as 0.00.
                Monto = New PdfPCell(New Phrase(Format(CDbl(item("Monto")), "##,##0.00").Trim.PadLeft(6, " "), RalraLio.Declaraciones.FontBody))
                Monto.HorizontalAlignment = Element.ALIGN_RIGHT
                Monto.PaddingLeft = 10
                Monto.BorderColor = RalraLio.Declaraciones.BorderColor
                ' As in the other detail cells, only the left and right edges are drawn, so the
                ' columns stay joined from line to line.
                Monto.Border = 12
                TblCuerpoDocumento.AddCell(Monto)


            Next

            '''''''''''''''''''''''''
            ''' DETALLE
            '''''''''''''''''''''''''
            Dim CellSecondColumnTOT As New PdfPCell(TblCuerpoDocumento)
            CellSecondColumnTOT.Border = Rectangle.NO_BORDER
            CellSecondColumnTOT.Colspan = 3
            CellSecondColumnTOT.HorizontalAlignment = Element.ALIGN_CENTER
            ' The detail table becomes the third full-width row of the header.
            TblPrincipal.AddCell(CellSecondColumnTOT)

        End If


        Dim Cell50 As PdfPCell

        ''''''''''''''''''''''''
        '''COMENTARIOS
        '''''''''''''''''''''''
        Cell50 = New PdfPCell(New Phrase(" ", RalraLio.Declaraciones.FontBody))
        ' This blank cell closes the header and is added whether or not the voucher returned rows.
        Cell50.HorizontalAlignment = Element.ALIGN_RIGHT
        Cell50.Colspan = 4
        Cell50.BorderColor = RalraLio.Declaraciones.BorderColor
        ' A border value of 1 is the TOP edge only, so the blank cell draws a single horizontal
        ' line under the header block.
        Cell50.Border = 1
        TblPrincipal.AddCell(Cell50)

        'CREAMOS EL  HEADER EN EL DOCUMENTO
        ''''''''''''''''''

        '' Escribimos el membrete directamente sobre el contenido de la página

        DSDatosDocumento.Dispose()

        ' Rows 0 to -1 write every row; the top edge is placed 135 points above the line where the
        ' top margin ends, e.g. a page 842 high with a 200 point top margin starts the header at
        ' 777 and draws downward from there.
        TblPrincipal.WriteSelectedRows(0, -1, document.LeftMargin, writer.PageSize.GetTop(document.TopMargin) + 135, writer.DirectContent)
        '
        '''''ESTO SE VA EN EL PIE DE PAGINA
        '
        Dim FOOTER As New PdfPTable(3)

        '' Indicamos los anchos de las columnas de la tabla

        FOOTER.TotalWidth = document.PageSize.Width - document.LeftMargin - document.RightMargin
        ' Relative widths 20/70/10 leave the narrow last column for the page counter.
        FOOTER.SetWidths(New Single() {20, 70, 10})
        'Eliminamos el borde de la tabla
        FOOTER.DefaultCell.Border = Rectangle.NO_BORDER
        ' Cells added as PdfPCell objects use their own settings, so these defaults affect only
        ' cells the table builds from its DefaultCell.
        FOOTER.DefaultCell.VerticalAlignment = Element.ALIGN_BOTTOM

        ' Stays empty when TotalPge is zero or lower than the current page number.
        Dim DocCont As String = ""

        ' Pages before TotalPge get the continuation text, and the page equal to TotalPge gets the
        ' end text.
        If (writer.PageNumber < RalraLio.Declaraciones.TotalPge AndAlso RalraLio.Declaraciones.TotalPge > writer.PageNumber) Then
            DocCont = "El documento continúa en la siguiente página"
        ElseIf writer.PageNumber = RalraLio.Declaraciones.TotalPge Then
            DocCont = "Final de Documento"

        End If

        ' Only pages before TotalPge receive the full-width message row, e.g. with TotalPge 3,
        ' pages 1 and 2 show it and page 3 does not.
        If (writer.PageNumber < RalraLio.Declaraciones.TotalPge AndAlso RalraLio.Declaraciones.TotalPge > writer.PageNumber) Then
            Dim CellNNNT As New PdfPCell(New Phrase(DocCont, RalraLio.Declaraciones.FontDocument))
            ' A border value of 1 is the top edge only, drawing a rule above the continuation
            ' message.
            CellNNNT.Border = 1
            CellNNNT.HorizontalAlignment = Element.ALIGN_RIGHT
            CellNNNT.BorderColor = RalraLio.Declaraciones.BorderColor
            CellNNNT.Colspan = 3
            FOOTER.AddCell(CellNNNT)
        End If

        ' Blank cell with no border that fills the first two footer columns, so the counter lands
        ' in the narrow third column.
        Dim CellFirma As New PdfPCell(New Phrase(" ", RalraLio.Declaraciones.FontBody))
        CellFirma.Border = 0
        FOOTER.AddCell(CellFirma)
        FOOTER.AddCell(CellFirma)


        ' The leading line break and the negative top padding set the counter's height within the
        ' row, e.g. "Página 2 de 5" on page 2 when TotalPge is 5.
        Dim Cell48 As New PdfPCell(New Phrase(vbNewLine & "Página " & writer.PageNumber & " de " & RalraLio.Declaraciones.TotalPge, RalraLio.Declaraciones.FontBody))
        Cell48.HorizontalAlignment = Element.ALIGN_RIGHT
        Cell48.PaddingTop = -7
        Cell48.Border = 0
        FOOTER.AddCell(Cell48)

        ' The footer's top edge is placed 2 points above the line where the bottom margin begins,
        ' so its rows extend downward into the bottom margin.
        FOOTER.WriteSelectedRows(0, -1, document.LeftMargin, writer.PageSize.GetBottom(document.BottomMargin) + 2, writer.DirectContent)

    End Sub


    ''' <summary>
    ''' Empty, so closing the document adds nothing; the page count comes from TotalPge, not from
    ''' this event.
    ''' </summary>
    Public Sub OnCloseDocument(writer As PdfWriter, document As Document) Implements IPdfPageEvent.OnCloseDocument

    End Sub

    ''' <summary>
    ''' Paragraph events are ignored; the handler reacts only to page ends.
    ''' </summary>
    Public Sub OnParagraph(writer As PdfWriter, document As Document, paragraphPosition As Single) Implements IPdfPageEvent.OnParagraph

    End Sub

    Public Sub OnParagraphEnd(writer As PdfWriter, document As Document, paragraphPosition As Single) Implements IPdfPageEvent.OnParagraphEnd
    End Sub

    Public Sub OnChapter(writer As PdfWriter, document As Document, paragraphPosition As Single, title As Paragraph) Implements IPdfPageEvent.OnChapter
    End Sub

    Public Sub OnChapterEnd(writer As PdfWriter, document As Document, paragraphPosition As Single) Implements IPdfPageEvent.OnChapterEnd
    End Sub

    Public Sub OnSection(writer As PdfWriter, document As Document, paragraphPosition As Single, depth As Integer, title As Paragraph) Implements IPdfPageEvent.OnSection
    End Sub

    Public Sub OnSectionEnd(writer As PdfWriter, document As Document, paragraphPosition As Single) Implements IPdfPageEvent.OnSectionEnd
    End Sub

    ''' <summary>
    ''' Generic tags set on chunks in the body trigger no drawing here.
    ''' </summary>
    Public Sub OnGenericTag(writer As PdfWriter, document As Document, rect As Rectangle, text As String) Implements IPdfPageEvent.OnGenericTag
    End Sub

    ''' <summary>
    ''' Empty, so opening the document does no setup; all header and footer data is read at each
    ''' page end instead.
    ''' </summary>
    Public Sub OnOpenDocument(writer As PdfWriter, document As Document) Implements IPdfPageEvent.OnOpenDocument
    End Sub

End Class
