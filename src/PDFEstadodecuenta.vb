' Draws the header and footer of every page of a customer account-statement PDF, using
' iTextSharp's page-event interface. The constructor stores the statement date and the client id.
' OnEndPage runs as each page finishes: it reads the company row, the client's documents due on or
' before that date, the client's details and the seller, then writes a header table above the top
' margin and a footer table below the bottom margin. The page total is worked out from the number
' of due documents and kept in TotalPge, and the footer compares it with the current page number
' to choose its notice. The other event handlers are empty, so those events add nothing to the
' page.
Imports iTextSharp.text.pdf
Imports iTextSharp.text
Public Class PDFEstadodecuenta
    Implements IPdfPageEvent

    Public Property v_Vencimiento As String
    Public Property v_Id_cliente As String
    ''' <summary>
    ''' Both values are kept as strings and only used inside OnEndPage. Vencimiento must be a date
    ''' that CDate can parse, because the query converts it to yyyy-MM-dd on every page. Cliente is
    ''' matched against id_cliente in the documents view and against RUC in the client and seller
    ''' queries.
    ''' </summary>
    Public Sub New(Vencimiento As String, Cliente As String)

        v_Vencimiento = Vencimiento
        v_Id_cliente = Cliente

    End Sub

    ''' <summary>
    ''' Makes a value usable inside a single-quoted SQL literal by doubling backslashes and single
    ''' quotes, so O'Brien becomes O''Brien and a\b becomes a\\b. A Nothing value gives an empty
    ''' string, so the quoted literal is just ''. Each query below that embeds the client id passes
    ''' it through here first.
    ''' </summary>
    Private Shared Function TextoSQL(ByVal valor As String) As String
        If valor Is Nothing Then Return ""
        Return valor.Replace("\", "\\").Replace("'", "''")
    End Function


    ''' <summary>
    ''' Left empty: the page header and footer are drawn only when a page ends.
    ''' </summary>
    Public Sub OnStartPage(ByVal writer As PdfWriter, ByVal document As Document) Implements IPdfPageEvent.OnStartPage


    End Sub


    ''' <summary>
    ''' Runs once per finished page, so every query below runs again on every page. The header rows
    ''' are built first and written at an absolute position. Only then is the footer built, because
    ''' its notice depends on TotalPge, which the detail branch may have just set.
    ''' </summary>
    Public Sub OnEndPage(ByVal writer As PdfWriter, ByVal document As Document) Implements IPdfPageEvent.OnEndPage


        Dim ls_nombre_empresa, ls_ruc_empresa, ls_direccion_empresa, ls_telefono_empresa, ls_email_empresa, ls_web_empresa As String
        ls_nombre_empresa = "" : ls_ruc_empresa = "" : ls_direccion_empresa = "" : ls_telefono_empresa = "" : ls_email_empresa = "" : ls_web_empresa = "" : Dim ls_Electronica As Boolean = False
        Dim ds As New DataSet
        ds = CargaDS("SELECT * FROM TBL_EMPRESA ")

        ' The company fields are filled only when the table has exactly one row. With none or
        ' several rows they stay empty, and the header then shows a blank company block.
        If ds.Tables(0).Rows.Count = 1 Then
            ls_nombre_empresa = ds.Tables(0).Rows(0).Item(1).ToString
            ls_ruc_empresa = "R.U.C. " & ds.Tables(0).Rows(0).Item(0).ToString
            ls_direccion_empresa = ds.Tables(0).Rows(0).Item(2).ToString & vbCrLf & ds.Tables(0).Rows(0).Item(3).ToString
            ls_telefono_empresa = ds.Tables(0).Rows(0).Item(4).ToString
            ls_email_empresa = ds.Tables(0).Rows(0).Item(6).ToString
            ls_web_empresa = ds.Tables(0).Rows(0).Item(5).ToString
            ls_Electronica = ds.Tables(0).Rows(0).Item("Electronica").ToString
        End If

        ds.Dispose()


        Dim tableLogoEmpresa As New PdfPTable(2)
        ' PdfPTable.WriteSelectedRows needs an absolute TotalWidth, so the table is sized to the
        ' space between the left and right margins.
        tableLogoEmpresa.TotalWidth = document.PageSize.Width - document.LeftMargin - document.RightMargin
        tableLogoEmpresa.SetWidths(New Single() {30, 70})
        ' When LogoEmpresaPath is empty or Nothing, the logo is loaded from Logos\logo.png under
        ' the application folder.
        Dim logo As Image = Image.GetInstance(If(String.IsNullOrEmpty(LogoEmpresaPath), My.Application.Info.DirectoryPath + "\Logos\logo.png", LogoEmpresaPath))
        ' ScaleToFit keeps the aspect ratio, so the logo fits inside 180 by 60 points. For
        ' example, a 360 by 60 image shrinks to 180 by 30.
        logo.ScaleToFit(180.0F, 60.0F)
        Dim celllogo As New PdfPCell(logo)
        celllogo.HorizontalAlignment = PdfPCell.ALIGN_LEFT
        celllogo.Border = 0
        celllogo.BorderColorBottom = New BaseColor(Drawing.Color.White)
        celllogo.BorderWidthBottom = 0.8
        tableLogoEmpresa.AddCell(celllogo)
        '------------------------------------------------------------------------
        'en la Segunda celda colocamos los datos generales de la empresa	

        Dim Hfr As New Phrase
        Hfr.Add(New Chunk(ls_nombre_empresa & vbCrLf, FontTitle))
        Hfr.Add(New Chunk(ls_telefono_empresa & vbCrLf, Fontheaders))
        Hfr.Add(New Chunk(ls_direccion_empresa & vbCrLf, FontBody))
        Hfr.Add(New Chunk(ls_email_empresa & vbCrLf, FontBody))
        Hfr.Add(New Chunk(ls_web_empresa, FontBody))

        Dim celldatos As New PdfPCell(New Phrase(Hfr))
        celldatos.Border = 0
        celldatos.HorizontalAlignment = PdfPCell.ALIGN_RIGHT

        tableLogoEmpresa.AddCell(celldatos)

        Dim DetalleDoc As New PdfPTable(1)
        DetalleDoc.SetWidths(New Single() {100})
        DetalleDoc.WidthPercentage = 100
        DetalleDoc.SpacingAfter = 0

        ' Selects the client's documents whose due date is on or before the statement date, newest
        ' due date first. Only the number of returned rows is used, to decide whether the client
        ' block is drawn and how many pages to count. Because the date is formatted as yyyy-MM-dd,
        ' the text comparison with vence matches date order.
        Dim v_sql As String = "select tipdoc from vw_cuentasxcobrar where id_cliente='" + TextoSQL(Me.v_Id_cliente) + "' and vence<='" + Format(CDate(Me.v_Vencimiento), "yyyy-MM-dd") + "' order by vence desc,fechaHora desc"


        Dim BanDetalle As Boolean = False
        Dim dsDetalle As New DataSet
        dsDetalle = CargaDS(v_sql)

        ' When the client has no due documents, the client block, the column headings and the page
        ' calculation are all skipped. TotalPge is then not assigned here and keeps whatever value
        ' it already held.
        If dsDetalle.Tables(0).Rows.Count > 0 Then


            ' One-column wrapper with no default border. It holds the client table so the whole
            ' client block can be added to the header as a single cell.
            Dim dcProd As New PdfPTable(1)
            dcProd.TotalWidth = document.PageSize.Width - document.LeftMargin - document.RightMargin
            dcProd.SetWidths(New Single() {100})
            dcProd.DefaultCell.Border = PdfPCell.NO_BORDER
            '------------------------------------------
            Dim detCliProd As New PdfPTable(2)
            ' A label column and a value column in the ratio 20 to 80. The cells that follow are
            ' added in label/value pairs, and each pair fills one row.
            detCliProd.SetWidths(New Single() {20, 80})
            detCliProd.WidthPercentage = 100
            detCliProd.SpacingAfter = 0


            'Definimos las variables necesarias
            Dim ls_CliRaz As String = ""
            Dim ls_CliComer As String = ""
            Dim ls_CliDir As String = ""
            Dim ls_Vendedor As String = ""
            Dim ls_CliRUC As String = ""
            Dim ls_CliComercil As String = ""
            Dim ls_TipMoneda As String = "SOLES"
            Dim ls_TipMonedaSimbolo As String = "S/ "
            Dim ls_Direccion As String = ""
            Dim BanProPri As Integer = 0
            Dim ls_textocelda As String = ""
            'Agregamos la Cabecera: 
            Dim celdaNotabClie As New PdfPCell(New Phrase("ESTADO DE CUENTA AL " & v_Vencimiento, Fontheaders))
            celdaNotabClie.BackgroundColor = TabelHeaderBackGroundColor
            celdaNotabClie.SetLeading(0, 1)
            celdaNotabClie.Colspan = 2
            celdaNotabClie.HorizontalAlignment = Element.ALIGN_CENTER
            celdaNotabClie.Border = PdfPCell.NO_BORDER
            detCliProd.AddCell(celdaNotabClie)
            '--------------

            'Deatlle del Cliente
            Dim ls_Cli_RazSoc As String = "RAZÓN SOCIAL"
            Dim ls_Cod_Cliente As String = "CODIGO"

            Dim dsCliente As New DataSet
            ' The client id is matched against RUC. The fields are filled only when exactly one
            ' client row comes back; otherwise the value cells stay empty while their labels still
            ' appear.
            dsCliente = CargaDS("SELECT RUC,RAZON_SOCIAL,COMERCIAL, Concat(DIRECCION,' ', DISTRITO) Direccion FROM vw_clientes WHERE RUC='" & TextoSQL(Me.v_Id_cliente) & "'")

            'tabla de datos del cliente
            If dsCliente.Tables(0).Rows.Count = 1 Then
                ls_CliRUC = dsCliente.Tables(0).Rows(0).Item(0).ToString
                ls_CliRaz = dsCliente.Tables(0).Rows(0).Item(1).ToString
                ls_CliDir = dsCliente.Tables(0).Rows(0).Item(3).ToString
                ls_CliComercil = dsCliente.Tables(0).Rows(0).Item(2).ToString
            End If

            dsCliente.Dispose()

            ' The seller name comes from the first column of the join between the client-seller
            ' link table and the seller table, filtered by the same RUC.
            ls_Vendedor = BuscarDato("SELECT Nombres  FROM (tbl_cliven c inner join tbl_vendedores v on c.id_vendedor=v.id) WHERE RUC='" & TextoSQL(Me.v_Id_cliente) & "'", 0)


            'De prono a derecha de la primera columna
            Dim celCod As New PdfPCell(New Phrase(ls_Cod_Cliente, FontDocument))
            celCod.SetLeading(0, 1)
            celCod.Border = PdfPCell.NO_BORDER
            celCod.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            detCliProd.AddCell(celCod)

            'De prono a derecha de la segunda columna
            Dim celTRazSoc As New PdfPCell(New Phrase(ls_CliRUC, FontBody))
            celTRazSoc.SetLeading(0, 1)
            celTRazSoc.Border = PdfPCell.NO_BORDER
            celTRazSoc.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            detCliProd.AddCell(celTRazSoc)

            'de prono a inferior
            Dim celRazSoc As New PdfPCell(New Phrase(ls_Cli_RazSoc, FontDocument))
            celRazSoc.SetLeading(0, 1)
            celRazSoc.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            celRazSoc.Border = PdfPCell.NO_BORDER
            detCliProd.AddCell(celRazSoc)
            'de Prono a Derecha en la segunda columna

            'Razon Social espeficíco el  nombre 
            Dim celNomRazSoc As New PdfPCell(New Phrase(ls_CliRaz, FontBody))
            celNomRazSoc.SetLeading(0, 1)
            celNomRazSoc.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            celNomRazSoc.Border = PdfPCell.NO_BORDER
            detCliProd.AddCell(celNomRazSoc)

            'Cliente Nombre Comercial
            Dim celNombrecomerCliete As New PdfPCell(New Phrase("NOMBRE COMERCIAL", FontDocument))
            celNombrecomerCliete.SetLeading(0, 1)
            celNombrecomerCliete.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            celNombrecomerCliete.Border = PdfPCell.NO_BORDER
            detCliProd.AddCell(celNombrecomerCliete)

            'Cliente Nombre comercial especificamos el  nombre 
            Dim celNombrecomerCliete1 As New PdfPCell(New Phrase(ls_CliComercil, FontBody))
            celNombrecomerCliete1.SetLeading(0, 1)
            celNombrecomerCliete1.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            celNombrecomerCliete1.Border = PdfPCell.NO_BORDER
            detCliProd.AddCell(celNombrecomerCliete1)

            'De prono a inferiro
            Dim celeDir As New PdfPCell(New Phrase("DIRECCIÓN", FontDocument))
            celeDir.SetLeading(0, 1)
            celeDir.Border = PdfPCell.NO_BORDER
            celeDir.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            detCliProd.AddCell(celeDir)

            'de prono a derecha en la segunda clumna
            Dim celeDir1 As New PdfPCell(New Phrase(ls_CliDir, FontBody))
            celeDir1.SetLeading(0, 1)
            celeDir1.Border = PdfPCell.NO_BORDER
            celeDir1.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            detCliProd.AddCell(celeDir1)

            'de peonos a inferior	
            Dim celeVen As New PdfPCell(New Phrase("VENDEDOR", FontDocument))
            celeVen.SetLeading(0, 1)
            celeVen.Border = PdfPCell.NO_BORDER
            celeVen.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            detCliProd.AddCell(celeVen)
            'de prono a derecha en la segunda columna
            Dim celNoveden1 As New PdfPCell(New Phrase(ls_Vendedor, FontBody))
            celNoveden1.SetLeading(0, 1)
            celNoveden1.Border = PdfPCell.NO_BORDER
            celNoveden1.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            detCliProd.AddCell(celNoveden1)

            dcProd.AddCell(detCliProd)

            'Terminamos la priner aceldam qeu esta el cliente y nos alnzamso a la siguiente columna
            Dim clid As New PdfPCell(dcProd)
            clid.Border = PdfPCell.NO_BORDER
            clid.Colspan = 3
            clid.HorizontalAlignment = PdfPCell.ALIGN_CENTER
            tableLogoEmpresa.AddCell(clid)


            '****************PARTE DE LOS PRODUCTOS
            'Empezamos con los productos
            Dim celdaListaDetalle As New PdfPTable(8)
            celdaListaDetalle.WidthPercentage = 100
            celdaListaDetalle.SetWidths(New Single() {20, 10, 10, 10, 10, 10, 10, 10})
            celdaListaDetalle.SpacingAfter = 0


            Dim celTitdetProd As New PdfPCell(New Phrase("DOCUMENTOS PENDIENTES", FontDocument))
            celTitdetProd.BackgroundColor = TableDetailBackGroundColor
            celTitdetProd.BorderColor = BorderColor
            celTitdetProd.HorizontalAlignment = PdfPCell.ALIGN_CENTER
            celTitdetProd.Colspan = 8
            celdaListaDetalle.AddCell(celTitdetProd)

            Dim celCab1 As New PdfPCell(New Phrase("Tipo de Documento", FontDocument))
            celCab1.BackgroundColor = TableDetailBackGroundColor
            celCab1.BorderColor = BorderColor
            celCab1.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            celdaListaDetalle.AddCell(celCab1)

            Dim celCab2 As New PdfPCell(New Phrase("Nro. de documento", FontDocument))
            celCab2.BackgroundColor = TableDetailBackGroundColor
            celCab2.BorderColor = BorderColor
            celCab2.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            celdaListaDetalle.AddCell(celCab2)

            Dim celCab3 As New PdfPCell(New Phrase("Fecha de emisión", FontDocument))
            celCab3.BackgroundColor = TableDetailBackGroundColor
            celCab3.BorderColor = BorderColor
            celCab3.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            celdaListaDetalle.AddCell(celCab3)


            Dim celCab4 As New PdfPCell(New Phrase("Fecha de vencimiento", FontDocument))
            celCab4.BackgroundColor = TableDetailBackGroundColor
            celCab4.BorderColor = BorderColor
            celCab4.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            celdaListaDetalle.AddCell(celCab4)

            Dim celmoneda As New PdfPCell(New Phrase("Moneda", FontDocument))
            celmoneda.BackgroundColor = TableDetailBackGroundColor
            celmoneda.BorderColor = BorderColor
            celmoneda.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            celdaListaDetalle.AddCell(celmoneda)

            Dim celtital As New PdfPCell(New Phrase("Total", FontDocument))
            celtital.BackgroundColor = TableDetailBackGroundColor
            celtital.BorderColor = BorderColor
            celtital.HorizontalAlignment = PdfPCell.ALIGN_CENTER
            celdaListaDetalle.AddCell(celtital)

            Dim celabono As New PdfPCell(New Phrase("Abono", FontDocument))
            celabono.BackgroundColor = TableDetailBackGroundColor
            celabono.BorderColor = BorderColor
            celabono.HorizontalAlignment = PdfPCell.ALIGN_CENTER
            celdaListaDetalle.AddCell(celabono)


            Dim celCtsxCob As New PdfPCell(New Phrase("Saldo por cobrar", FontDocument))
            celCtsxCob.BackgroundColor = TableDetailBackGroundColor
            celCtsxCob.BorderColor = BorderColor
            celCtsxCob.HorizontalAlignment = PdfPCell.ALIGN_CENTER
            celdaListaDetalle.AddCell(celCtsxCob)

            ' The heading table is nested as one borderless cell and appended to the header, below
            ' the client block.
            Dim celdetproductos As New PdfPCell(celdaListaDetalle)
            celdetproductos.Border = PdfPCell.NO_BORDER
            celdetproductos.Colspan = 5
            celdetproductos.HorizontalAlignment = PdfPCell.ALIGN_CENTER
            tableLogoEmpresa.AddCell(celdetproductos)


            ' The page total comes from the pending-document count at 60 rows per page, rounded
            ' up. For example, 100 rows gives 100 / 60 = 1.67, so TotalPge is 2. 120 rows gives
            ' 2.0, so TotalPge is 2. 61 rows gives 2, and 1 row gives 1.
            ValorDecimal = dsDetalle.Tables(0).Rows.Count / 60
            ' Int truncates, so ParteEntera is the whole number of full 60-row pages and
            ' ParteDecimal is the remaining fraction.
            ParteEntera = Int(ValorDecimal)
            ParteDecimal = ValorDecimal - ParteEntera

            ' The case where both parts are 0 cannot happen here, because this branch runs only
            ' when at least one row exists.
            If ParteEntera = 0 And ParteDecimal > 0 Then
                TotalPge = 1
            ElseIf ParteEntera > 0 And ParteDecimal > 0 Then
                TotalPge = ParteEntera + 1
            ElseIf ParteEntera > 0 And ParteDecimal = 0 Then
                TotalPge = ParteEntera
            End If

        End If

        dsDetalle.Dispose()

        ' Writes every row (0 to -1) starting at the left margin. The table's top edge is placed
        ' one table height above the top-margin line, so the header ends exactly at that line and
        ' does not overlap the body.
        tableLogoEmpresa.WriteSelectedRows(0, -1, document.LeftMargin, writer.PageSize.GetTop(document.TopMargin) + tableLogoEmpresa.TotalHeight, writer.DirectContent)

        Dim FooterMayor As New PdfPTable(1)
        ' Same absolute width as the header, which WriteSelectedRows needs.
        FooterMayor.TotalWidth = document.PageSize.Width - document.LeftMargin - document.RightMargin
        FooterMayor.SetWidths(New Single() {100})
        FooterMayor.DefaultCell.Border = PdfPCell.NO_BORDER
        FooterMayor.DefaultCell.VerticalAlignment = PdfPCell.ALIGN_BOTTOM

        ' The notice depends on where the page sits against TotalPge. For example, with TotalPge
        ' 3, pages 1 and 2 say the document continues, page 3 says it has ended, and a page 4 gets
        ' an empty notice.
        Dim Aviso As String = ""
        If writer.PageNumber < TotalPge Then
            If TotalPge > writer.PageNumber Then
                Aviso = "El documento continúa en la siguiente página"
            End If
        ElseIf writer.PageNumber = TotalPge Then
            Aviso = "Final de Documento"
        End If

        ' The notice with its top border is added only on pages numbered up to
        ' TotalPge. Later pages get only the spacer and the page number.
        If writer.PageNumber <= TotalPge Then
            If TotalPge >= writer.PageNumber Then
                Dim celAviso As New PdfPCell(New Phrase(Aviso, FontDocument))
                celAviso.Border = PdfPCell.TOP_BORDER
                celAviso.HorizontalAlignment = PdfPCell.ALIGN_RIGHT
                celAviso.BorderColor = BorderColor
                celAviso.Colspan = 3
                FooterMayor.AddCell(celAviso)
            End If
        End If
        ' The blank phrase adds a spacer row between the notice and the page number.
        Dim Esp As New PdfPCell(New Phrase(" ", FontBody))
        Esp.Border = 0
        FooterMayor.AddCell(Esp)


        ' The text takes the form "Página 2 de 3". The leading line break pushes it one line lower
        ' inside its cell.
        Dim celNumPage As New PdfPCell(New Phrase(vbCrLf & "Página " & writer.PageNumber & " de " & TotalPge, FontBody))
        celNumPage.HorizontalAlignment = PdfPCell.ALIGN_RIGHT
        celNumPage.Border = 0
        FooterMayor.AddCell(celNumPage)

        ' The table's top edge is placed one table height below the bottom-margin line, measured
        ' from the page's bottom margin.
        FooterMayor.WriteSelectedRows(0, -1, document.LeftMargin, writer.PageSize.GetBottom(document.BottomMargin) - FooterMayor.TotalHeight, writer.DirectContent)


    End Sub

    ''' <summary>
    ''' Left empty: nothing is added when the document closes.
    ''' </summary>
    Public Sub OnCloseDocument(ByVal writer As PdfWriter, ByVal document As Document) Implements IPdfPageEvent.OnCloseDocument


    End Sub

    ''' <summary>
    ''' Paragraph, chapter, section and generic-tag events are required by IPdfPageEvent but draw
    ''' nothing here.
    ''' </summary>
    Public Sub OnParagraph(ByVal writer As PdfWriter, ByVal document As Document, ByVal paragraphPosition As Single) Implements IPdfPageEvent.OnParagraph


    End Sub

    Public Sub OnParagraphEnd(ByVal writer As PdfWriter, ByVal document As Document, ByVal paragraphPosition As Single) Implements IPdfPageEvent.OnParagraphEnd


    End Sub

    Public Sub OnChapter(ByVal writer As PdfWriter, ByVal document As Document, ByVal paragraphPosition As Single, ByVal title As Paragraph) Implements IPdfPageEvent.OnChapter


    End Sub

    Public Sub OnChapterEnd(ByVal writer As PdfWriter, ByVal document As Document, ByVal paragraphPosition As Single) Implements IPdfPageEvent.OnChapterEnd


    End Sub

    Public Sub OnSection(ByVal writer As PdfWriter, ByVal document As Document, ByVal paragraphPosition As Single, ByVal depth As Integer, ByVal title As Paragraph) Implements IPdfPageEvent.OnSection


    End Sub

    Public Sub OnSectionEnd(ByVal writer As PdfWriter, ByVal document As Document, ByVal paragraphPosition As Single) Implements IPdfPageEvent.OnSectionEnd


    End Sub

    Public Sub OnGenericTag(ByVal writer As PdfWriter, ByVal document As Document, ByVal rect As Rectangle, ByVal text As String) Implements IPdfPageEvent.OnGenericTag


    End Sub

    ''' <summary>
    ''' Left empty: nothing is prepared when the document opens, so all header and footer data is
    ''' read per page in OnEndPage.
    ''' </summary>
    Public Sub OnOpenDocument(ByVal writer As PdfWriter, ByVal document As Document) Implements IPdfPageEvent.OnOpenDocument


    End Sub

End Class
