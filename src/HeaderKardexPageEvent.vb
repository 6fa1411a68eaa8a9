' Draws a repeating header and footer on every page of an inventory-movement PDF for one warehouse
' and one article. OnEndPage does all the work each time a page closes. It reloads the company
' data, the article, the warehouse label and the movement rows from the database. It then writes a
' header table above the top margin and a footer below the bottom margin directly onto the page.
' The header holds the logo, the company block, the article block and the two-row column headings
' of the movement table. The movement row count, at 60 rows per page, sets TotalPge, which the
' footer reads later in the same call to print "Página n de N". The two identifiers set in the
' constructor drive every query, and the other interface handlers are empty.
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Drawing.Color
Imports System.Drawing.Brushes

Public Class HeaderKardexPageEvent
    Implements IPdfPageEvent
    ''' <summary>
    ''' Warehouse id used in both the movement query and the warehouse-label query on every page.
    ''' </summary>
    Public Property v_Id_almacen As Integer
    ''' <summary>
    ''' Article id, escaped by doubling backslashes and single quotes before it is placed in the
    ''' movement and article SQL strings.
    ''' </summary>
    Public Property v_Id_articulo As String

    ''' <summary>
    ''' The warehouse id arrives as text and is converted implicitly to the Integer property, so it
    ''' must be numeric text or construction fails with a cast error.
    ''' </summary>
    Public Sub New(id_Almacen As String, Articulo As String)
        v_Id_almacen = id_Almacen
        v_Id_articulo = Articulo
    End Sub

    ''' <summary>
    ''' Left empty: nothing is drawn when a page starts, because header and footer are both written
    ''' once the page content is known in OnEndPage.
    ''' </summary>
    Sub OnStartPage(writer As iTextSharp.text.pdf.PdfWriter, document As iTextSharp.text.Document) Implements iTextSharp.text.pdf.IPdfPageEvent.OnStartPage

    End Sub

    ''' <summary>
    ''' Runs once per finished page and rebuilds the whole header and footer from fresh queries each
    ''' time, so every page shows the same header and only the page number changes.
    ''' </summary>
    Sub OnEndPage(writer As iTextSharp.text.pdf.PdfWriter, document As iTextSharp.text.Document) Implements iTextSharp.text.pdf.IPdfPageEvent.OnEndPage
        Dim EmpresaNombreComercial As String = ""
        Dim EmpresaNombreLegal As String = ""
        Dim EmpresaRUC As String = ""
        Dim EmpresaDireccion As String = ""
        Dim EmpresaTelefono As String = ""
        Dim EmpresaEmail As String = ""
        Dim EmpresaEmisorElectronica As Boolean = False
        Dim dsEmpresa As New DataSet
        dsEmpresa = BDTools.CargaDS("SELECT * FROM TBL_EMPRESA ")
        ' Company fields are filled only when TBL_EMPRESA holds exactly one row; with zero or
        ' several rows they stay empty and the company block prints as blank lines.
        If dsEmpresa.Tables(0).Rows.Count = 1 Then
            ' Columns are read by position: 0 is the tax number, 1 the trade name, 2 and 3 the two
            ' address lines, 4 the legal name, 5 the email and 6 the phone, so reordering the
            ' table's columns changes the header.
            EmpresaNombreComercial = dsEmpresa.Tables(0).Rows(0)(1).ToString
            EmpresaRUC = "R.U.C. " + dsEmpresa.Tables(0).Rows(0)(0).ToString
            EmpresaDireccion = dsEmpresa.Tables(0).Rows(0)(2).ToString + vbNewLine + dsEmpresa.Tables(0).Rows(0)(3).ToString
            EmpresaNombreLegal = dsEmpresa.Tables(0).Rows(0)(4).ToString
            EmpresaTelefono = dsEmpresa.Tables(0).Rows(0)(6).ToString
            EmpresaEmail = dsEmpresa.Tables(0).Rows(0)(5).ToString
            ' The "Electronica" value goes through its string form into a Boolean, so it must read
            ' as True/False or a number, or the conversion throws.
            EmpresaEmisorElectronica = dsEmpresa.Tables(0).Rows(0).Item("Electronica").ToString
        End If
        dsEmpresa.Dispose()

        ' Header
        Dim headerTabla As New PdfPTable(2)
        ' A total width is required because the table is placed with WriteSelectedRows rather than
        ' added to the document flow.
        headerTabla.TotalWidth = document.PageSize.Width - document.LeftMargin - document.RightMargin
        headerTabla.SetWidths({30.0F, 70.0F})

        ' A configured logo path takes priority; when it is empty, logo.png in a Logos folder
        ' beside the executable is used, and the file must exist for GetInstance to load it.
        Dim RutaArchivo As String = If(String.IsNullOrEmpty(Declaraciones.LogoEmpresaPath), My.Application.Info.DirectoryPath & "\Logos\logo.png", Declaraciones.LogoEmpresaPath)
        Dim logo = Image.GetInstance(RutaArchivo)
        ' Scales the logo proportionally to fit inside a 180 by 60 point box.
        logo.ScaleToFit(180.0F, 60)

        Dim logoCelllayout1 As PdfPCell = New PdfPCell(logo) With {
            .HorizontalAlignment = Element.ALIGN_LEFT,
            .Border = 0,
            .BorderColorBottom = New BaseColor(System.Drawing.Color.White),
            .BorderWidthBottom = 0.8F
        }
        headerTabla.AddCell(logoCelllayout1)

        ' Chunks carry separate fonts: trade name as title, legal name as header, then address,
        ' phone and email in body font, each ending in a line break except the last.
        Dim phrase As Phrase = New Phrase()
        phrase.Add(New Chunk(EmpresaNombreComercial + vbNewLine, Declaraciones.FontTitle))
        phrase.Add(New Chunk(EmpresaNombreLegal + vbNewLine, Declaraciones.Fontheaders))
        phrase.Add(New Chunk(EmpresaDireccion + vbNewLine, Declaraciones.FontBody))
        phrase.Add(New Chunk(EmpresaTelefono + vbNewLine, Declaraciones.FontBody))
        phrase.Add(New Chunk(EmpresaEmail, Declaraciones.FontBody))

        ' The company block sits in the wider 70 column and is right-aligned against the page
        ' margin.
        Dim headerleft As PdfPCell = New PdfPCell(New Phrase(phrase)) With {
            .Border = 0,
            .HorizontalAlignment = Element.ALIGN_RIGHT
        }
        headerTabla.AddCell(headerleft)

        'Adicionando tablas

        Dim tablaKardex As PdfPTable = New PdfPTable(1)
        tablaKardex.SetWidths({100})
        tablaKardex.WidthPercentage = 100.0F
        tablaKardex.SpacingAfter = 0.0F

        'recorro nuevamente el dataset para crear tabla de datos
        Dim Consulta As String = "select * from vw_inventad where id_almacen='" & v_Id_almacen & "' and id_articulo='" & Replace(Replace(v_Id_articulo, "\", "\\"), "'", "''") & "' order by Fecha,Hora"

        ' The movement rows are ordered by Fecha then Hora and are used here only for their count,
        ' which decides whether the article block and column headings appear and sets the page
        ' total.
        Dim dsdetalleKardex As New DataSet
        Dim pdfTableDetalleKardex As PdfPTable
        Dim MovimientosEncontrados As Boolean = False
        dsdetalleKardex = BDTools.CargaDS(Consulta)
        ' With no movements, the header contains only logo and company data, and TotalPge is not
        ' reassigned in this call.
        If dsdetalleKardex.Tables(0).Rows.Count > 0 Then
            Dim TablaDetalle As PdfPTable = New PdfPTable(1) With {
                .TotalWidth = document.PageSize.Width - document.LeftMargin - document.RightMargin
            }

            TablaDetalle.SetWidths({100})
            TablaDetalle.DefaultCell.Border = 0

            ' Two-column label/value grid at 20/80 relative widths, starting with a title row that
            ' spans both columns.
            Dim tablaEncabezado As PdfPTable = New PdfPTable(2)
            tablaEncabezado.SetWidths({20, 80})
            tablaEncabezado.WidthPercentage = 100.0F
            tablaEncabezado.SpacingAfter = 0.0F

            Dim DesArticulo As String = ""
            Dim IdArticulo As String = ""
            Dim DesUmedidaArticulo As String = ""
            Dim TituloClienteDoc As String = ""
            Dim NumeroClienteDoc As String = ""
            Dim MonedaDoc As String = "SOLES"
            Dim SimbolomonedaDoc As String = "S/ "
            Dim ObservacionesDoc As String = ""
            Dim TC As Integer = 0
            Dim FechaDocumento As String = ""

            Dim celltitle As PdfPCell = New PdfPCell(New Phrase("MOVIMIENTOS DE INVENTARIO", Declaraciones.FontDocument)) With {
                .BackgroundColor = Declaraciones.TabelHeaderBackGroundColor
            }
            celltitle.SetLeading(0.0F, 1.0F)
            celltitle.Colspan = 2
            celltitle.HorizontalAlignment = Element.ALIGN_CENTER
            celltitle.Border = 0

            tablaEncabezado.AddCell(celltitle)

            Dim labelArticuloNombre As String = "DESCRIPCIÓN"
            Dim labelArticuloCodigo As String = "CÓDIGO"

            Dim dsitem As New DataSet

            ' Uses the same escaping as the movement query, so the article is matched by the same
            ' literal; if the lookup does not return exactly one row, code, description and unit
            ' print empty.
            dsitem = BDTools.CargaDS("SELECT id,Descripcion,UMedida FROM vw_articulos WHERE id='" & Replace(Replace(v_Id_articulo, "\", "\\"), "'", "''") & "'")
            If dsitem.Tables(0).Rows.Count = 1 Then
                IdArticulo = dsitem.Tables(0).Rows(0)(0).ToString
                DesArticulo = dsitem.Tables(0).Rows(0)(1).ToString
                DesUmedidaArticulo = dsitem.Tables(0).Rows(0)(2).ToString

            End If
            dsitem.Dispose()

            Dim cellDesAlmacen As PdfPCell = New PdfPCell(New Phrase("ALMACEN", Declaraciones.FontDocument))
            cellDesAlmacen.SetLeading(0.0F, 1.0F)
            cellDesAlmacen.Border = 0
            cellDesAlmacen.HorizontalAlignment = Element.ALIGN_LEFT
            tablaEncabezado.AddCell(cellDesAlmacen)

            ' The label is looked up by v_Id_almacen, the same warehouse used for the movement
            ' query.
            Dim DescAlmacen As String = Conexion.BuscarDato("SELECT concat(id,' ', Descripcion) Almacen FROM tbl_almacenes WHERE id=" & CStr(v_Id_almacen) & "", 0)
            ' Shows the id-and-description text returned by the query's first column for the
            ' warehouse.
            Dim cellAlmacendescripcion As PdfPCell = New PdfPCell(New Phrase(DescAlmacen, Declaraciones.FontBody))
            cellAlmacendescripcion.SetLeading(0.0F, 1.0F)
            cellAlmacendescripcion.Border = 0
            cellAlmacendescripcion.HorizontalAlignment = Element.ALIGN_LEFT
            tablaEncabezado.AddCell(cellAlmacendescripcion)

            Dim cellarticuloCodigo As PdfPCell = New PdfPCell(New Phrase(labelArticuloCodigo, Declaraciones.FontDocument))
            cellarticuloCodigo.SetLeading(0.0F, 1.0F)
            cellarticuloCodigo.Border = 0
            cellarticuloCodigo.HorizontalAlignment = Element.ALIGN_LEFT
            tablaEncabezado.AddCell(cellarticuloCodigo)

            Dim cellarticuloCodValor As PdfPCell = New PdfPCell(New Phrase(IdArticulo, Declaraciones.FontBody))
            cellarticuloCodValor.SetLeading(0.0F, 1.0F)
            cellarticuloCodValor.Border = 0
            cellarticuloCodValor.HorizontalAlignment = Element.ALIGN_LEFT
            tablaEncabezado.AddCell(cellarticuloCodValor)

            Dim cellarticulonombre As PdfPCell = New PdfPCell(New Phrase(labelArticuloNombre, Declaraciones.FontDocument))
            cellarticulonombre.SetLeading(0.0F, 1.0F)
            cellarticulonombre.HorizontalAlignment = Element.ALIGN_LEFT
            cellarticulonombre.Border = 0
            tablaEncabezado.AddCell(cellarticulonombre)

            Dim cellarticulonombreValor As PdfPCell = New PdfPCell(New Phrase(DesArticulo, Declaraciones.FontBody))
            cellarticulonombreValor.SetLeading(0.0F, 1.0F)
            cellarticulonombreValor.HorizontalAlignment = Element.ALIGN_LEFT
            cellarticulonombreValor.Border = 0
            tablaEncabezado.AddCell(cellarticulonombreValor)

            Dim cellarticuludArticulo As PdfPCell = New PdfPCell(New Phrase("U/M.", Declaraciones.FontDocument))
            cellarticuludArticulo.SetLeading(0.0F, 1.0F)
            cellarticuludArticulo.Border = 0
            cellarticuludArticulo.HorizontalAlignment = Element.ALIGN_LEFT
            tablaEncabezado.AddCell(cellarticuludArticulo)

            Dim cellarticuludArticuloValor As PdfPCell = New PdfPCell(New Phrase(DesUmedidaArticulo, Declaraciones.FontBody))
            cellarticuludArticuloValor.SetLeading(0.0F, 1.0F)
            cellarticuludArticuloValor.Border = 0
            cellarticuludArticuloValor.HorizontalAlignment = Element.ALIGN_LEFT
            tablaEncabezado.AddCell(cellarticuludArticuloValor)

            ' The label grid is nested inside TablaDetalle so that it takes TablaDetalle's full
            ' width when placed in the header.
            TablaDetalle.AddCell(tablaEncabezado)

            Dim IntermediaTable As PdfPCell = New PdfPCell(TablaDetalle) With {
            .Border = 0,
            .Colspan = 3,
            .HorizontalAlignment = Element.ALIGN_CENTER
            }

            ' Adds the article block to headerTabla after the logo and company cells, so it
            ' renders below them.
            headerTabla.AddCell(IntermediaTable)

            ' Twelve columns: six describing the movement, then three quantities and three
            ' amounts, with widths given as relative weights.
            pdfTableDetalleKardex = New PdfPTable(12)
            pdfTableDetalleKardex.WidthPercentage = 100.0F
            pdfTableDetalleKardex.SetWidths({10, 14, 17, 13, 15, 7, 10, 10, 10, 10, 10, 10})
            pdfTableDetalleKardex.SpacingAfter = 0.0F

            ' The first heading row spans 6 + 3 + 3 = 12 cells: an empty cap over the movement
            ' columns, then CANTIDADES and VALORES over their three columns each.
            Dim CellVacio As PdfPCell = New PdfPCell(New Phrase("", Declaraciones.Fontheaders)) With {
                .BackgroundColor = Declaraciones.TableDetailBackGroundColor,
                .BorderColor = Declaraciones.BorderColor,
                .HorizontalAlignment = Element.ALIGN_CENTER,
                .Colspan = 6
            }
            pdfTableDetalleKardex.AddCell(CellVacio)

            Dim CellCantidades As PdfPCell = New PdfPCell(New Phrase("CANTIDADES", Declaraciones.Fontheaders)) With {
                .BackgroundColor = Declaraciones.TableDetailBackGroundColor,
                .BorderColor = Declaraciones.BorderColor,
                .HorizontalAlignment = Element.ALIGN_CENTER,
                .Colspan = 3
            }
            pdfTableDetalleKardex.AddCell(CellCantidades)

            Dim CellValores As PdfPCell = New PdfPCell(New Phrase("VALORES", Declaraciones.Fontheaders)) With {
                .BackgroundColor = Declaraciones.TableDetailBackGroundColor,
                .BorderColor = Declaraciones.BorderColor,
                .HorizontalAlignment = Element.ALIGN_CENTER,
                .Colspan = 3
            }
            pdfTableDetalleKardex.AddCell(CellValores)

            ' The second heading row has one label per column, in the same order as the widths
            ' above.
            Dim CellParametroClase As PdfPCell = New PdfPCell(New Phrase("CLASE", Declaraciones.FontDocument)) With {
                .BackgroundColor = Declaraciones.TableDetailBackGroundColor,
                .BorderColor = Declaraciones.BorderColor,
                .HorizontalAlignment = Element.ALIGN_LEFT
            }
            pdfTableDetalleKardex.AddCell(CellParametroClase)

            Dim CellParametroFecha As PdfPCell = New PdfPCell(New Phrase("FECHA/HORA", Declaraciones.FontDocument)) With {
                .BackgroundColor = Declaraciones.TableDetailBackGroundColor,
                .BorderColor = Declaraciones.BorderColor,
                .HorizontalAlignment = Element.ALIGN_LEFT
            }
            pdfTableDetalleKardex.AddCell(CellParametroFecha)

            Dim CellParametroRef1 As PdfPCell = New PdfPCell(New Phrase("Ref: 1", Declaraciones.FontDocument)) With {
                .BackgroundColor = Declaraciones.TableDetailBackGroundColor,
                .BorderColor = Declaraciones.BorderColor,
                .HorizontalAlignment = Element.ALIGN_LEFT
            }
            pdfTableDetalleKardex.AddCell(CellParametroRef1)

            Dim CellParametroRef2 As PdfPCell = New PdfPCell(New Phrase("Ref: 2", Declaraciones.FontDocument)) With {
                .BackgroundColor = Declaraciones.TableDetailBackGroundColor,
                .BorderColor = Declaraciones.BorderColor,
                .HorizontalAlignment = Element.ALIGN_LEFT
            }
            pdfTableDetalleKardex.AddCell(CellParametroRef2)

            Dim CellParametroTipMov As PdfPCell = New PdfPCell(New Phrase("Tip. Mov.", Declaraciones.FontDocument)) With {
                .BackgroundColor = Declaraciones.TableDetailBackGroundColor,
                .BorderColor = Declaraciones.BorderColor,
                .HorizontalAlignment = Element.ALIGN_LEFT
            }
            pdfTableDetalleKardex.AddCell(CellParametroTipMov)

            Dim CellParamCostoUnitario As PdfPCell = New PdfPCell(New Phrase("C_UNIT.", Declaraciones.FontDocument)) With {
                .BackgroundColor = Declaraciones.TableDetailBackGroundColor,
                .BorderColor = Declaraciones.BorderColor,
                .HorizontalAlignment = Element.ALIGN_LEFT
            }
            pdfTableDetalleKardex.AddCell(CellParamCostoUnitario)

            ' Quantity labels INGRESO, SALIDA, SALDO; the next three cells repeat them for the
            ' amount group.
            Dim CellParamCantidadIngreso As PdfPCell = New PdfPCell(New Phrase("INGRESO", Declaraciones.FontDocument)) With {
                .BackgroundColor = Declaraciones.TableDetailBackGroundColor,
                .BorderColor = Declaraciones.BorderColor,
                .HorizontalAlignment = Element.ALIGN_LEFT
            }
            pdfTableDetalleKardex.AddCell(CellParamCantidadIngreso)

            Dim CellParamCantidadSalida As PdfPCell = New PdfPCell(New Phrase("SALIDA", Declaraciones.FontDocument)) With {
                .BackgroundColor = Declaraciones.TableDetailBackGroundColor,
                .BorderColor = Declaraciones.BorderColor,
                .HorizontalAlignment = Element.ALIGN_LEFT
            }
            pdfTableDetalleKardex.AddCell(CellParamCantidadSalida)

            Dim CellParamCantidadSaldo As PdfPCell = New PdfPCell(New Phrase("SALDO", Declaraciones.FontDocument)) With {
                .BackgroundColor = Declaraciones.TableDetailBackGroundColor,
                .BorderColor = Declaraciones.BorderColor,
                .HorizontalAlignment = Element.ALIGN_LEFT
            }
            pdfTableDetalleKardex.AddCell(CellParamCantidadSaldo)

            Dim CellParamMontoIngreso As PdfPCell = New PdfPCell(New Phrase("INGRESO", Declaraciones.FontDocument)) With {
                .BackgroundColor = Declaraciones.TableDetailBackGroundColor,
                .BorderColor = Declaraciones.BorderColor,
                .HorizontalAlignment = Element.ALIGN_LEFT
            }
            pdfTableDetalleKardex.AddCell(CellParamMontoIngreso)

            Dim CellParamMontoSalida As PdfPCell = New PdfPCell(New Phrase("SALIDA", Declaraciones.FontDocument)) With {
                .BackgroundColor = Declaraciones.TableDetailBackGroundColor,
                .BorderColor = Declaraciones.BorderColor,
                .HorizontalAlignment = Element.ALIGN_LEFT
            }
            pdfTableDetalleKardex.AddCell(CellParamMontoSalida)

            Dim CellParamMontoSaldo As PdfPCell = New PdfPCell(New Phrase("SALDO", Declaraciones.FontDocument)) With {
                .BackgroundColor = Declaraciones.TableDetailBackGroundColor,
                .BorderColor = Declaraciones.BorderColor,
                .HorizontalAlignment = Element.ALIGN_LEFT
            }
            pdfTableDetalleKardex.AddCell(CellParamMontoSaldo)

            ' The column headings are nested into headerTabla, so they repeat at the top of every
            ' page as part of the header.
            Dim IntermediaDetaTableKardex As PdfPCell = New PdfPCell(pdfTableDetalleKardex) With {
                .Border = 0,
                .Colspan = 3,
                .HorizontalAlignment = Element.ALIGN_CENTER
            }

            headerTabla.AddCell(IntermediaDetaTableKardex)

            ' Page count assumes 60 movement rows per page, computed from rows / 60 and rounded
            ' up. With 150 rows, 150 / 60 = 2.5, so ParteEntera is 2 and TotalPge becomes 3. With
            ' 120 rows, 120 / 60 = 2.0, so TotalPge is 2. With 121 rows it is 3, and with a single
            ' row it is 1.
            ValorDecimal = (dsdetalleKardex.Tables(0).Rows.Count) / 60
            ' Splits the rows-per-page ratio so the three tests below can round up whenever any
            ' rows are left over.
            ParteEntera = Int(ValorDecimal) ' sacamos la parte entera, si existe
            ParteDecimal = ValorDecimal - ParteEntera ' ahora la parte decimal

            ' Covers 1 to 59 rows, where the ratio is below one, giving a single page.
            If ParteEntera = 0 And ParteDecimal > 0 Then
                TotalPge = 1
            End If
            If ParteEntera > 0 And ParteDecimal > 0 Then
                TotalPge = ParteEntera + 1
            End If
            If ParteEntera > 0 And ParteDecimal = 0 Then
                TotalPge = ParteEntera
            End If
            ' Set here, but nothing in this method reads it later.
            MovimientosEncontrados = True
        End If
        dsdetalleKardex.Dispose()

        ' Rows 0 to -1 means all rows, and the y position is the top-margin line plus 113 points,
        ' so the header is drawn up into the top margin area above the body content.
        headerTabla.WriteSelectedRows(0, -1, document.LeftMargin, writer.PageSize.GetTop(document.TopMargin) + 113, writer.DirectContent)

        ' The footer also needs an explicit total width because it is placed with
        ' WriteSelectedRows.
        Dim footer As PdfPTable = New PdfPTable(1) With {
            .TotalWidth = document.PageSize.Width - document.LeftMargin - document.RightMargin
        }

        footer.SetWidths({100})
        footer.DefaultCell.Border = 0

        footer.DefaultCell.VerticalAlignment = Element.ALIGN_BOTTOM

        Dim CadenaContinuaPieDePagina As String = ""
        ' Both halves of this test are the same comparison; the continuation text applies only
        ' while the current page number is below TotalPge, for example pages 1 and 2 of 3.
        If (writer.PageNumber < TotalPge) AndAlso TotalPge > writer.PageNumber Then
            CadenaContinuaPieDePagina = "El documento continúa en la siguiente página"
        Else
            If writer.PageNumber = TotalPge Then
                CadenaContinuaPieDePagina = "Final de Documento"
            End If
        End If

        ' The continuation cell is added only on pages before TotalPge; Border = 1 gives it a top
        ' rule.
        If (writer.PageNumber < TotalPge) AndAlso TotalPge > writer.PageNumber Then
            Dim totalpage As PdfPCell = New PdfPCell(New Phrase(CadenaContinuaPieDePagina, Declaraciones.FontDocument)) With {
                .Border = 1,
                .HorizontalAlignment = Element.ALIGN_RIGHT,
                .BorderColor = Declaraciones.BorderColor,
                .Colspan = 3
            }
            footer.AddCell(totalpage)
        End If

        ' A blank spacer row keeps the page count separated from the continuation line.
        Dim blank1 As PdfPCell = New PdfPCell(New Phrase(" ", Declaraciones.FontBody)) With {
            .Border = 0
        }
        footer.AddCell(blank1)

        ' The leading line break pushes the text one line lower inside its cell, and the total is
        ' whatever TotalPge holds after this page's calculation.
        Dim pagedetalle As PdfPCell = New PdfPCell(New Phrase(vbNewLine + "Página " & writer.PageNumber & " de " & TotalPge, Declaraciones.FontBody)) With {
            .HorizontalAlignment = Element.ALIGN_RIGHT,
            .Border = 0
        }
        footer.AddCell(pagedetalle)
        ' Drawn 20 points below the bottom-margin line, so the footer sits in the bottom margin
        ' and does not overlap body content.
        footer.WriteSelectedRows(0, -1, document.LeftMargin, writer.PageSize.GetBottom(document.BottomMargin) - 20.0F, writer.DirectContent)

    End Sub

    ''' <summary>
    ''' Required by IPdfPageEvent and left empty, like the paragraph, chapter, section, tag and
    ''' open-document handlers below, so those events produce no output.
    ''' </summary>
    Sub OnCloseDocument(writer As iTextSharp.text.pdf.PdfWriter, document As iTextSharp.text.Document) Implements iTextSharp.text.pdf.IPdfPageEvent.OnCloseDocument

    End Sub

    Sub OnParagraph(writer As iTextSharp.text.pdf.PdfWriter, document As iTextSharp.text.Document, paragraphPosition As Single) Implements iTextSharp.text.pdf.IPdfPageEvent.OnParagraph

    End Sub

    Sub OnParagraphEnd(writer As iTextSharp.text.pdf.PdfWriter, document As iTextSharp.text.Document, paragraphPosition As Single) Implements iTextSharp.text.pdf.IPdfPageEvent.OnParagraphEnd

    End Sub

    Sub OnChapter(writer As iTextSharp.text.pdf.PdfWriter, document As iTextSharp.text.Document, paragraphPosition As Single, title As iTextSharp.text.Paragraph) Implements iTextSharp.text.pdf.IPdfPageEvent.OnChapter

    End Sub

    Sub OnChapterEnd(writer As iTextSharp.text.pdf.PdfWriter, document As iTextSharp.text.Document, paragraphPosition As Single) Implements iTextSharp.text.pdf.IPdfPageEvent.OnChapterEnd

    End Sub

    Sub OnSection(writer As iTextSharp.text.pdf.PdfWriter, document As iTextSharp.text.Document, paragraphPosition As Single, depth As Integer, title As iTextSharp.text.Paragraph) Implements iTextSharp.text.pdf.IPdfPageEvent.OnSection

    End Sub

    Sub OnSectionEnd(writer As iTextSharp.text.pdf.PdfWriter, document As iTextSharp.text.Document, paragraphPosition As Single) Implements iTextSharp.text.pdf.IPdfPageEvent.OnSectionEnd

    End Sub

    Sub OnGenericTag(writer As iTextSharp.text.pdf.PdfWriter, document As iTextSharp.text.Document, rect As iTextSharp.text.Rectangle, text As String) Implements iTextSharp.text.pdf.IPdfPageEvent.OnGenericTag

    End Sub

    Sub OnOpenDocument(writer As iTextSharp.text.pdf.PdfWriter, document As iTextSharp.text.Document) Implements iTextSharp.text.pdf.IPdfPageEvent.OnOpenDocument

    End Sub
End Class
