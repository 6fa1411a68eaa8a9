' Draws the header block of an electronic transport guide (guía de remisión) on each PDF page. The
' class is registered as an iTextSharp page event and built with a series and document number,
' which key every database query it runs. OnEndPage is the only handler with a body. On every call
' it re-reads company, guide, client, carrier, item and SUNAT query data, then nests these into
' one three-column table that it writes at a fixed position near the top of the page. Optional
' columns of the guide detail result are read through LeerCol, so a missing column yields blank
' text instead of an error. As a side effect, OnEndPage writes page-count values to shared fields
' in Declaraciones.
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Imports System.IO.Compression
Imports System.Web


Imports System.Drawing.Printing
Imports Google.Apis.Auth.OAuth2

Imports Google.Apis.Sheets.v4
Imports Google.Apis.Services


Imports Google.Apis.Auth.OAuth2.Flows
Imports Google.Apis.Auth.OAuth2.Responses
Imports Google.Apis.Util.Store
Imports Google.Apis.Core
Imports Google.Apis
Imports Google.Apis.Upload

Imports iTextSharp
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html

Imports Ghostscript.NET
Imports Ghostscript.NET.Rasterizer

Imports HtmlAgilityPack
Imports System.Xml.XPath
Imports System.Windows
Imports MySql.Data.MySqlClient


Imports Microsoft.VisualBasic.ApplicationServices

''' <summary>
''' Implements every IPdfPageEvent member. Only OnEndPage does any work; the other handlers are
''' empty.
''' </summary>
Public Class HeaderGuiasPageEvent
    Implements iTextSharp.text.pdf.IPdfPageEvent

    ''' <summary>
    ''' Series of the guide. It is concatenated straight into the SQL filters as id_terminal or
    ''' Serie, and it is also printed padded to three digits in the guide code.
    ''' </summary>
    Public Property Serie As Integer
    ''' <summary>
    ''' Correlative number of the guide. It is matched as id_venta or documento in the queries, and
    ''' it is printed padded to seven digits.
    ''' </summary>
    Public Property Documento As Integer

    ''' <summary>
    ''' Both values are fixed at construction, so one instance renders the header for exactly one
    ''' guide. The same series and document are used on every page of the PDF.
    ''' </summary>
    Public Sub New(ByVal Ser As Integer, ByVal Doc As Integer)
        MyBase.New()
        Serie = Ser
        Documento = Doc
    End Sub

    Public Sub OnStartPage(writer As PdfWriter, document As Document) Implements iTextSharp.text.pdf.IPdfPageEvent.OnStartPage
    End Sub


    ''' <summary>
    ''' Runs at the end of each page. It queries the database on every call and writes the finished
    ''' header with WriteSelectedRows. Because of this, each page repeats the whole header,
    ''' including every detail row of the guide.
    ''' </summary>
    Public Sub OnEndPage(ByVal writer As iTextSharp.text.pdf.PdfWriter, ByVal document As iTextSharp.text.Document) Implements iTextSharp.text.pdf.IPdfPageEvent.OnEndPage


        ' These stay blank when TBL_EMPRESA does not hold exactly one row, and the header still
        ' renders with empty company text.
        Dim Empresa$ = ""
        Dim Web$ = ""
        Dim Ruc$ = ""
        Dim DirFiscal$ = ""
        Dim wherestr$ = ""
        Dim Telefono$ = ""

        Dim Electronica As Boolean = False
        Dim dspEmpresa As New DataSet
        ' Columns are read by position, so the column order of TBL_EMPRESA matters. Position 0 is
        ' the RUC, 1 is the name, 2 and 3 are the two address lines, 4 is the second header line,
        ' 5 is the web text and 6 is the phone.
        dspEmpresa = BDTools.CargaDS("SELECT * FROM TBL_EMPRESA ")
        If dspEmpresa.Tables(0).Rows.Count = 1 Then
            Empresa = dspEmpresa.Tables(0).Rows(0)(1).ToString
            Ruc = "R.U.C. " + dspEmpresa.Tables(0).Rows(0)(0).ToString
            DirFiscal = dspEmpresa.Tables(0).Rows(0)(2).ToString + vbCrLf + dspEmpresa.Tables(0).Rows(0)(3).ToString
            wherestr = dspEmpresa.Tables(0).Rows(0)(4).ToString
            Telefono = dspEmpresa.Tables(0).Rows(0)(6).ToString
            Web = dspEmpresa.Tables(0).Rows(0)(5).ToString
            ' The Electronica column is converted from its string form to Boolean by VB
            ' conversion. The conversion throws if the text is neither a boolean word nor a
            ' number.
            Electronica = dspEmpresa.Tables(0).Rows(0).Item("Electronica").ToString
        End If

        dspEmpresa.Dispose()

        ' Outer header table with relative column widths 20:50:30: logo, company data, then the
        ' RUC and guide-code box. TotalWidth must be set before WriteSelectedRows, because that
        ' call needs an absolute width.
        Dim table As New PdfPTable(3)
        table.TotalWidth = document.PageSize.Width - document.LeftMargin - document.RightMargin
        table.SetWidths(New Single() {20.0F, 50.0F, 30.0F})

        '----LOGO EMPRESAL--------------------------------------
        Dim img As Image = Image.GetInstance(If(String.IsNullOrEmpty(Declaraciones.LogoEmpresaPath), My.Application.Info.DirectoryPath & "\Logos\logo.png", Declaraciones.LogoEmpresaPath))
        ' Uses the configured logo path when it is set; otherwise it uses Logos\logo.png under the
        ' application folder. ScaleToFit keeps the aspect ratio inside a 180 by 60 point box.
        img.ScaleToFit(180, 60)

        '----LOGO EMPRESAL--------------------------------------
        Dim c1 = New PdfPCell(img) With {
        .HorizontalAlignment = 0,
        .Border = 0,
        .BorderColorBottom = New BaseColor(System.Drawing.Color.White),
        .BorderWidthBottom = 0.8F
       }
        ' First cell of the outer table. It has no border; the bottom border settings have no
        ' visible effect because Border is 0.
        table.AddCell(c1)

        '----DATOS DE LA EMPRESA--------------------------------------
        Dim colTxt = New Phrase()
        ' Company block lines: name in the title font, the fourth column in the header font, then
        ' address, phone and web in body font. Each line ends with a CRLF except the last.
        colTxt.Add(New Chunk((Empresa & vbCrLf), Declaraciones.FontTitle))
        colTxt.Add(New Chunk((wherestr & vbCrLf), Declaraciones.Fontheaders))
        colTxt.Add(New Chunk((DirFiscal & vbCrLf), Declaraciones.FontBody))
        colTxt.Add(New Chunk((Telefono & vbCrLf), Declaraciones.FontBody))
        colTxt.Add(New Chunk(Web, Declaraciones.FontBody))

        c1 = New PdfPCell(New Phrase(colTxt)) With {
        .Border = 0,
        .HorizontalAlignment = 1
    }
        table.AddCell(c1)


        ' One-column box stacked in the third outer column. It holds the RUC cell and, when detail
        ' rows exist, the document-type and code cell.
        Dim table1 As New PdfPTable(1)
        table1.SetWidths(New Single() {30.0F})
        table1.WidthPercentage = 100
        table1.SpacingAfter = 0

        Dim c2 = New PdfPCell(New Phrase(Ruc, Declaraciones.FontTitle)) With {
         .BackgroundColor = Declaraciones.TabelHeaderBackGroundColor,
         .HorizontalAlignment = 1,
         .VerticalAlignment = Element.ALIGN_MIDDLE,
         .Border = 0
         }
        table1.AddCell(c2)

        Dim qry$
        ' Guide detail view, ordered by secuencia. The first row also supplies the guide-level
        ' fields used later: Tramo2, Motivo, oc, id_almacen, FechaPartida, dir_Entrega,
        ' id_cliente, driver, vehicle and LeerCol columns.
        qry = "select * from vw_detalleguias where serie=" & Serie & " and documento=" & Documento & " ORDER BY secuencia"
        Dim esOnline As Boolean = False
        Dim dst As New DataSet
        dst = BDTools.CargaDS(qry)
        Dim Tramo2 As String = ""
        ' Everything from the guide code down to the item table is built only when the view
        ' returns rows. With no rows, only the company cells, the closing border row and the
        ' transfer/QR block are added.
        If dst.Tables(0).Rows.Count > 0 Then
            Tramo2 = dst.Tables(0).Rows(0).Item("Tramo2").ToString()

            '----NOMBRE DEL DOCUMENTO
            Dim TpDoc$
            TpDoc = "GUIA DE REMISIÓN ELECTRÓNICA"
            Dim Title1$
            Dim Title2$
            Title1 = ""
            Title2 = ""
            Dim HeadCode$
            HeadCode = TpDoc
            ' Builds the printed guide code. For example, Serie 1 and Documento 45 give
            ' "T001-0000045". PadLeft never truncates, so a five-digit series prints all five
            ' digits.
            Dim CodigoSunat = "T" + Serie.ToString.PadLeft(3, "0"c) + "-" + Documento.ToString.PadLeft(7, "0"c)
            Dim ColTxt1 = New Phrase()
            ColTxt1.Add(New Chunk((vbCrLf & HeadCode & vbCrLf), Declaraciones.Fontheaders))
            ColTxt1.Add(New Chunk(CodigoSunat & vbCrLf, Declaraciones.Fontheaders))
            c2 = New PdfPCell(New Phrase(ColTxt1)) With {
                .Border = 0,
                .HorizontalAlignment = 1,
                .VerticalAlignment = Element.ALIGN_MIDDLE
            }

            table1.AddCell(c2)

            ' A PdfPTable added as a cell fills one column of the outer table. Here the RUC box
            ' lands in the 30-width column.
            table.AddCell(table1)

            ' Two-column band with 50:30 widths: recipient and route on the left, guide data on
            ' the right.
            Dim table2 As New PdfPTable(2)
            table2.TotalWidth = document.PageSize.Width - document.LeftMargin - document.RightMargin
            table2.SetWidths(New Single() {50, 30})

            table2.DefaultCell.Border = 0

            ' Label/value grid with 10:55 widths. Every label cell is followed by its value cell,
            ' which keeps the two columns paired.
            Dim table21 As New PdfPTable(2)
            table21.SetWidths(New Single() {10, 55})
            table21.WidthPercentage = 100
            table21.SpacingAfter = 0

            '---INFORMACION DEL CLIENTE----
            Dim nomcliente$ = ""
            Dim ruccliente$ = ""
            Dim direccliente$ = ""
            Dim TelefonoCliente$ = ""
            Dim fecha$ = ""
            Dim oc$ = ""
            Dim motivo$ = ""
            Dim reftd = 0
            ' The IFNULL around the subselect returns an empty string when the guide header row is
            ' missing, so referencia is never null.
            Dim referencia$ = Conexion.BuscarDato("Select ifnull((select comentarios from tbl_guiash where id_terminal=" & Serie & " and id_venta=" & Documento & "),'')", 0)
            Dim dspcliente As New DataSet
            ' Joins the guide header to its client by RUC. The client fields are filled only when
            ' exactly one row matches; otherwise name, document, address, phone and date print
            ' blank and reftd stays 0.
            dspcliente = BDTools.CargaDS("SELECT ruc,nombre,direccion,id_ubigeo,contacto,telefonos,cast(FechaHora as date) Fecha,TIME_FORMAT(fechahora, '%h:%i %p') Hora, id_moneda,p.Id_condPago,email,ID_TIPDOC FROM (tbl_guiash p INNER JOIN TBL_CLIENTES  c ON p.id_cliente=c.ruc) where  id_terminal=" & Serie & " and id_venta=" & Documento & "")
            If dspcliente.Tables(0).Rows.Count = 1 Then
                nomcliente = dspcliente.Tables(0).Rows(0)(1).ToString
                ruccliente = dspcliente.Tables(0).Rows(0)(0).ToString
                ' Document-type code of the client. It picks the labels in the Select Case below.
                reftd = dspcliente.Tables(0).Rows(0)("id_tipdoc")
                ' Looks up the ubigeo description after removing spaces from the code and escaping
                ' it. The result starts with a space, so the address becomes "Street -  District
                ' Province Region Country" with a double space after the dash.
                Dim ubigeo = Conexion.BuscarDato("select concat(' ',distrito,' ',provincia,' ',region,' ',pais) codpos from vw_ubigeo where id='" & MySqlHelper.EscapeString(dspcliente.Tables(0).Rows(0)(3).ToString.Replace(" ", "")) & "'", 0)
                direccliente = dspcliente.Tables(0).Rows(0)(2).ToString + " - " + ubigeo
                ' Assembled here but not added to any cell below.
                TelefonoCliente = "Teléfono: " & dspcliente.Tables(0).Rows(0).Item("telefonos").ToString + " / " & "Email: " & dspcliente.Tables(0).Rows(0).Item("email").ToString
                ' Date with a three-letter month from the current culture, followed by the 12-hour
                ' time already formatted by MySQL as hh:mm AM/PM.
                fecha = Format(dspcliente.Tables(0).Rows(0).Item("Fecha"), "dd/MMM/yyyy") & " " & dspcliente.Tables(0).Rows(0).Item("Hora").ToString

            End If

            dspcliente.Dispose()

            ' The reason is printed in upper case. A blank or whitespace-only value prints as
            ' "VENTA".
            motivo = dst.Tables(0).Rows(0)("Motivo").ToString.ToUpper
            If motivo.Trim.Length = 0 Then motivo = "VENTA"
            oc = dst.Tables(0).Rows(0)("oc").ToString.ToUpper

            Dim c3 = New PdfPCell(New Phrase("INFORMACIÓN DEL DESTINATARIO", Declaraciones.FontDocument)) With {
           .BackgroundColor = Declaraciones.TabelHeaderBackGroundColor,
           .Colspan = 2,
           .HorizontalAlignment = 0,
           .Border = 0
           }

            c3.SetLeading(0, 1)
            table21.AddCell(c3)


            Dim datolabelpersona As String = "CLIENTE"
            Dim etiquetaDocumento As String = "CÓDIGO"
            ' Codes 6, 1, 4 and 7 switch the labels to RUC, DNI, foreign-resident card and
            ' passport. Any other code, including the 0 left when the client lookup fails, keeps
            ' "CLIENTE" and "CÓDIGO".
            Select Case reftd
                Case 6
                    datolabelpersona = "CLIENTE"
                    etiquetaDocumento = "R.U.C."

                Case 1
                    datolabelpersona = "NOMBRE"
                    etiquetaDocumento = "D.N.I."

                Case 4
                    datolabelpersona = "NOMBRE"
                    etiquetaDocumento = "C.E."

                Case 7
                    datolabelpersona = "NOMBRE"
                    etiquetaDocumento = "PASAPORTE"

            End Select


            Dim c4 = New PdfPCell(New Phrase(datolabelpersona, Declaraciones.FontDocument)) With {
        .HorizontalAlignment = 0,
        .Border = 0
    }
            c4.SetLeading(0, 1)
            table21.AddCell(c4)

            c4 = New PdfPCell(New Phrase(nomcliente, Declaraciones.FontBody)) With {
        .HorizontalAlignment = 0,
        .Border = 0
    }
            c4.SetLeading(0, 1)
            table21.AddCell(c4)

            Dim c6 = New PdfPCell(New Phrase(etiquetaDocumento, Declaraciones.FontDocument)) With {
            .HorizontalAlignment = 0,
            .Border = 0
           }
            c6.SetLeading(0, 1)
            table21.AddCell(c6)

            c6 = New PdfPCell(New Phrase(ruccliente, Declaraciones.FontBody)) With {
            .HorizontalAlignment = 0,
            .Border = 0
           }
            c6.SetLeading(0, 1)
            table21.AddCell(c6)

            Dim cb8 = New PdfPCell(New Phrase("DIRECCIÓN", Declaraciones.FontDocument)) With {
           .HorizontalAlignment = 0,
           .Border = 0
             }
            cb8.SetLeading(0, 1)

            table21.AddCell(cb8)

            cb8 = New PdfPCell(New Phrase(direccliente, Declaraciones.FontBody)) With {
           .HorizontalAlignment = 0,
           .Border = 0
            }
            cb8.SetLeading(0, 1)
            table21.AddCell(cb8)





            Dim c6a = New PdfPCell(New Phrase("PARTIDA", Declaraciones.FontDocument)) With {
              .BackgroundColor = Declaraciones.TabelHeaderBackGroundColor,
              .Colspan = 3,
              .HorizontalAlignment = 0,
              .Border = 0
              }
            c6a.SetLeading(0, 1)
            table21.AddCell(c6a)


            Dim c6aa = New PdfPCell(New Phrase("DIRECCION", Declaraciones.FontDocument)) With {
           .HorizontalAlignment = 0,
           .Border = 0
             }
            c6aa.SetLeading(0, 1)

            table21.AddCell(c6aa)

            ' Departure address is the warehouse of the first detail row. The id is concatenated
            ' unquoted, so it must be numeric.
            Dim DireccionAlmacen = Conexion.BuscarDato("select direccion from tbl_almacenes where id=" & dst.Tables(0).Rows(0).Item("id_almacen") & " ", 0)

            Dim CC = New PdfPCell(New Phrase(DireccionAlmacen, Declaraciones.FontBody)) With {
               .HorizontalAlignment = 0,
               .Border = 0
                     }
            CC.SetLeading(0, 1)
            table21.AddCell(CC)

            Dim c7 = New PdfPCell(New Phrase("FECHA", Declaraciones.FontDocument)) With {
            .HorizontalAlignment = 0,
            .Border = 0
           }
            c7.SetLeading(0, 1)
            table21.AddCell(c7)

            ' CDate throws if FechaPartida is null or not a date, and that exception aborts the
            ' whole page event.
            Dim c7a = New PdfPCell(New Phrase(Format(CDate(dst.Tables(0).Rows(0).Item("FechaPartida")), "dd/MM/yyyy"), Declaraciones.FontBody)) With {
       .HorizontalAlignment = 0,
       .Border = 0
      }
            c7a.SetLeading(0, 1)

            table21.AddCell(c7a)


            Dim c8a = New PdfPCell(New Phrase("LLEGADA", Declaraciones.FontDocument)) With {
                 .BackgroundColor = Declaraciones.TabelHeaderBackGroundColor,
                 .Colspan = 3,
                 .HorizontalAlignment = 0,
                 .Border = 0
       }
            c8a.SetLeading(0, 1)
            table21.AddCell(c8a)

            Dim c8aa = New PdfPCell(New Phrase("DIRECCION", Declaraciones.FontDocument)) With {
           .HorizontalAlignment = 0,
           .Border = 0
             }
            c8aa.SetLeading(0, 1)

            table21.AddCell(c8aa)


            Dim dst2 As New DataSet

            ' A positive dir_Entrega selects a stored delivery address of the client. Zero or a
            ' negative value falls back to the client's main address joined with district,
            ' province and region.
            If dst.Tables(0).Rows(0).Item("dir_Entrega") > 0 Then
                dst2 = BDTools.CargaDS("select * from tbl_cliedireciones where id_cliente='" & MySqlHelper.EscapeString((dst.Tables(0).Rows(0).Item("id_cliente")).ToString) & "' and id_direccion=" & dst.Tables(0).Rows(0).Item("dir_Entrega") & "")
                ' When the delivery-address lookup does not return exactly one row, no value cell
                ' is added after the DIRECCION label.
                If dst2.Tables(0).Rows.Count = 1 Then
                    Dim CL = New PdfPCell(New Phrase(dst2.Tables(0).Rows(0).Item("DIRECCION").ToString, Declaraciones.FontBody)) With {
               .HorizontalAlignment = 0,
               .Border = 0
                     }
                    CL.SetLeading(0, 1)
                    table21.AddCell(CL)
                End If
            Else
                Dim Clientedire$
                Clientedire = Conexion.BuscarDato("SELECT concat(Direccion,' - ',Distrito,' - ',Provincia,' - ', Region) dir FROM vw_clientes WHERE ruc='" & MySqlHelper.EscapeString(dst.Tables(0).Rows(0).Item("id_cliente").ToString) & "'", 0)
                Dim CL = New PdfPCell(New Phrase(Clientedire, Declaraciones.FontBody)) With {
                    .HorizontalAlignment = 0,
                    .Border = 0
                          }
                CL.SetLeading(0, 1)
                table21.AddCell(CL)
            End If

            ' dst2 is created with New at its declaration, so this Dispose has an object even when
            ' the else branch ran and never loaded it.
            dst2.Dispose()

            ' Right half of the band: a guide-data grid with 13:25 widths holding issue date,
            ' reason, purchase order and reference.
            Dim tableespecie As New PdfPTable(2)
            tableespecie.SetWidths(New Single() {13, 25})
            tableespecie.WidthPercentage = 100
            tableespecie.SpacingAfter = 0


            Dim CE = New PdfPCell(New Phrase("DATOS DE LA GUÍA", Declaraciones.FontDocument)) With {
                 .BackgroundColor = Declaraciones.TabelHeaderBackGroundColor,
                 .Colspan = 2,
                 .HorizontalAlignment = 1,
                 .Border = 0
       }
            CE.SetLeading(0, 1)
            tableespecie.AddCell(CE)

            Dim DEa = New PdfPCell(New Phrase("EMISIÓN", Declaraciones.FontDocument)) With {
        .HorizontalAlignment = 0,
        .Border = 0
           }
            DEa.SetLeading(0, 1)
            tableespecie.AddCell(DEa)

            DEa = New PdfPCell(New Phrase(fecha, Declaraciones.FontBody)) With {
        .HorizontalAlignment = 0,
        .Border = 0
       }
            DEa.SetLeading(0, 1)
            tableespecie.AddCell(DEa)

            CE = New PdfPCell(New Phrase("MOTIVO", Declaraciones.FontDocument)) With {
          .HorizontalAlignment = 0,
          .Border = 0
             }
            CE.SetLeading(0, 1)
            tableespecie.AddCell(CE)

            CE = New PdfPCell(New Phrase(motivo, Declaraciones.FontBody)) With {
        .HorizontalAlignment = 0,
        .Border = 0
       }
            CE.SetLeading(0, 1)
            tableespecie.AddCell(CE)

            CE = New PdfPCell(New Phrase("O/C", Declaraciones.FontDocument)) With {
          .HorizontalAlignment = 0,
          .Border = 0
             }
            CE.SetLeading(0, 1)
            tableespecie.AddCell(CE)

            CE = New PdfPCell(New Phrase(oc, Declaraciones.FontBody)) With {
        .HorizontalAlignment = 0,
        .Border = 0
       }
            CE.SetLeading(0, 1)
            tableespecie.AddCell(CE)

            CE = New PdfPCell(New Phrase("REFERENCIA", Declaraciones.FontDocument)) With {
          .HorizontalAlignment = 0,
          .Border = 0
                 }
            CE.SetLeading(0, 1)
            tableespecie.AddCell(CE)

            CE = New PdfPCell(New Phrase(referencia, Declaraciones.FontBody)) With {
        .HorizontalAlignment = 0,
        .Border = 0
           }
            CE.SetLeading(0, 1)
            tableespecie.AddCell(CE)


            '-----ENSABLANDO TABLAS----------
            table2.AddCell(table21)
            ' table21 and tableespecie fill the two columns of table2. The document-name cell c2
            ' is added after them and starts a new row of table2.
            table2.AddCell(tableespecie)
            table2.AddCell(c2)
            ' The band spans all three outer columns, so it sits below the logo/company/RUC row.
            Dim cab1 = New PdfPCell(table2) With {
   .Border = 0,
   .Colspan = 3,
   .HorizontalAlignment = 1
}
            table.AddCell(cab1)



            '=================TRANSPORTISTA Y UNIDAD DE TRANSPORTE======================================


            Dim table3 As New PdfPTable(4)
            ' Four columns at 20:30:20:30. Each nested sub-table spans two, which places carrier
            ' and vehicle side by side.
            table3.SetWidths(New Single() {20, 30, 20, 30})

            table3.WidthPercentage = 100

            table3.SpacingAfter = 0

            Dim table_detaTransportista As New PdfPTable(2)
            table_detaTransportista.SetWidths(New Single() {25, 75})
            table_detaTransportista.WidthPercentage = 100
            table_detaTransportista.SpacingAfter = 0

            Dim c9a = New PdfPCell(New Phrase("TRANSPORTISTA", Declaraciones.FontDocument)) With {
           .BackgroundColor = Declaraciones.TabelHeaderBackGroundColor,
           .Colspan = 2,
           .HorizontalAlignment = 0,
           .Border = 0
           }

            c9a.SetLeading(0, 1)
            table_detaTransportista.AddCell(c9a)

            Dim c9aa = New PdfPCell(New Phrase("Conductor", Declaraciones.FontDocument)) With {
           .HorizontalAlignment = 0,
           .Border = 0
         }
            c9aa.SetLeading(0, 1)
            table_detaTransportista.AddCell(c9aa)

            ' Driver name, licence, vehicle description, plate and registration are all read from
            ' the first detail row only.
            Dim c9aa1 = New PdfPCell(New Phrase(dst.Tables(0).Rows(0).Item("nombres").ToString + " " + (dst.Tables(0).Rows(0).Item("Apellidos").ToString), Declaraciones.FontBody)) With {
.HorizontalAlignment = 0,
.Border = 0
}

            c9aa1.SetLeading(0, 1)
            table_detaTransportista.AddCell(c9aa1)

            Dim c9aaa = New PdfPCell(New Phrase("Licencia", Declaraciones.FontDocument)) With {
           .HorizontalAlignment = 0,
           .Border = 0
         }
            c9aaa.SetLeading(0, 1)
            table_detaTransportista.AddCell(c9aaa)

            Dim c9aaa1 = New PdfPCell(New Phrase((dst.Tables(0).Rows(0).Item("licencia")).ToString, Declaraciones.FontBody)) With {
        .HorizontalAlignment = 0,
        .Border = 0
      }

            c9aaa1.SetLeading(0, 1)
            table_detaTransportista.AddCell(c9aaa1)

            Dim getdataDetalleTranspor As New PdfPCell(table_detaTransportista) With {
                              .Border = 0,
                              .Colspan = 2,
                              .HorizontalAlignment = 1
                          }

            table3.AddCell(getdataDetalleTranspor)


            ' Tabla de Unidad

            Dim table_detaTransporte As New PdfPTable(2)
            table_detaTransporte.SetWidths(New Single() {25, 75})
            table_detaTransporte.WidthPercentage = 100
            table_detaTransporte.SpacingAfter = 0

            Dim c10a = New PdfPCell(New Phrase("UNIDAD DE TRANSPORTE", Declaraciones.FontDocument)) With {
          .BackgroundColor = Declaraciones.TabelHeaderBackGroundColor,
          .Colspan = 2,
          .HorizontalAlignment = 0,
          .Border = 0
          }

            c10a.SetLeading(0, 1)
            table_detaTransporte.AddCell(c10a)

            Dim c10aa = New PdfPCell(New Phrase("MOVIL", Declaraciones.FontDocument)) With {
        .HorizontalAlignment = 0,
        .Border = 0
}
            c10aa.SetLeading(0, 1)
            table_detaTransporte.AddCell(c10aa)

            Dim c10aa1 = New PdfPCell(New Phrase(dst.Tables(0).Rows(0).Item("caracteristicas").ToString, Declaraciones.FontBody)) With {
             .HorizontalAlignment = 0,
             .Border = 0
         }

            c10aa1.SetLeading(0, 1)
            table_detaTransporte.AddCell(c10aa1)

            Dim c10aaa = New PdfPCell(New Phrase("PLACA", Declaraciones.FontDocument)) With {
       .HorizontalAlignment = 0,
       .Border = 0
     }
            c10aaa.SetLeading(0, 1)
            table_detaTransporte.AddCell(c10aaa)

            Dim c10aaa1 = New PdfPCell(New Phrase(dst.Tables(0).Rows(0).Item("placa").ToString, Declaraciones.FontBody)) With {
         .HorizontalAlignment = 0,
         .Border = 0
             }

            c10aaa1.SetLeading(0, 1)
            table_detaTransporte.AddCell(c10aaa1)

            Dim c10aaaa = New PdfPCell(New Phrase("REGISTRO", Declaraciones.FontDocument)) With {
         .HorizontalAlignment = 0,
         .Border = 0
             }
            c10aaaa.SetLeading(0, 1)
            table_detaTransporte.AddCell(c10aaaa)

            Dim c10aaaa1 = New PdfPCell(New Phrase((dst.Tables(0).Rows(0).Item("registro")).ToString, Declaraciones.FontBody)) With {
        .HorizontalAlignment = 0,
        .Border = 0
            }

            c10aaaa1.SetLeading(0, 1)
            table_detaTransporte.AddCell(c10aaaa1)

            getdataDetalleTranspor = New PdfPCell(table_detaTransporte) With {
                               .Border = 0,
                               .Colspan = 2,
                               .HorizontalAlignment = 1
                           }

            table3.AddCell(getdataDetalleTranspor)
            '-----ENSABLANDO TABLAS----------
            Dim cd = New PdfPCell(table3) With {
          .Border = 0,
          .Colspan = 4,
          .HorizontalAlignment = 1
}
            ' Carrier/vehicle band spanning the full outer width, placed after the recipient band.
            table.AddCell(cd)


            '----DETALLE DE PRODUCTOS Y CANTIDAD

            '--CABECERA DE LA TABLA


            Dim tabledetal As New PdfPTable(4)
            ' Item table with relative widths 25:70:10:20 for code, description, unit and
            ' quantity.
            tabledetal.WidthPercentage = 100
            tabledetal.SetWidths(New Single() {25, 70, 10, 20})
            tabledetal.SpacingAfter = 0


            ' Title cell spanning the item table's columns. The four column header cells follow it
            ' on the next row.
            Dim cimp1 = New PdfPCell(New Phrase("DETALLE DE LA GUÍA", Declaraciones.Fontheaders)) With {
     .BackgroundColor = Declaraciones.TableDetailBackGroundColor,
     .BorderColor = Declaraciones.BorderColor,
     .HorizontalAlignment = 1,
     .Colspan = 7
}
            tabledetal.AddCell(cimp1)

            cimp1 = New PdfPCell(New Phrase("CÓDIGO", Declaraciones.FontDocument)) With {
                .BackgroundColor = Declaraciones.TableDetailBackGroundColor,
                .BorderColor = Declaraciones.BorderColor,
                .HorizontalAlignment = 1
                }

            tabledetal.AddCell(cimp1)
            cimp1 = New PdfPCell(New Phrase("DESCRIPCIÓN", Declaraciones.FontDocument)) With {
                 .BackgroundColor = Declaraciones.TableDetailBackGroundColor,
                 .BorderColor = Declaraciones.BorderColor,
                .HorizontalAlignment = 0
                }

            tabledetal.AddCell(cimp1)


            cimp1 = New PdfPCell(New Phrase("UM", Declaraciones.FontDocument)) With {
                 .BackgroundColor = Declaraciones.TableDetailBackGroundColor,
                 .BorderColor = Declaraciones.BorderColor,
                .HorizontalAlignment = 1
                }


            tabledetal.AddCell(cimp1)


            cimp1 = New PdfPCell(New Phrase("CANTIDAD", Declaraciones.FontDocument)) With {
                .BackgroundColor = Declaraciones.TableDetailBackGroundColor,
                .BorderColor = Declaraciones.BorderColor,
                .HorizontalAlignment = 1
                }

            tabledetal.AddCell(cimp1)


            ' Page count from the detail rows: rows / 60, then rounded up. Examples: 100
            ' rows gives 100/60 = 1.67, so 2 pages. 60 rows gives exactly 1.0, so 1 page. 61 rows
            ' gives 1.02, so 2 pages. 121 rows gives 2.02, so 3 pages. 1 row gives 0.02, so 1
            ' page. These are shared fields, rewritten on every page end.
            Declaraciones.ValorDecimal = dst.Tables(0).Rows.Count() / 60
            Declaraciones.ParteEntera = Int(Declaraciones.ValorDecimal)

            Declaraciones.ParteDecimal = Declaraciones.ValorDecimal - Declaraciones.ParteEntera

            If Declaraciones.ParteEntera = 0 And Declaraciones.ParteDecimal > 0 Then Declaraciones.TotalPge = 1
            If Declaraciones.ParteEntera > 0 And Declaraciones.ParteDecimal > 0 Then Declaraciones.TotalPge = Declaraciones.ParteEntera + 1
            If Declaraciones.ParteEntera > 0 And Declaraciones.ParteDecimal = 0 Then Declaraciones.TotalPge = Declaraciones.ParteEntera

            Dim PageNo As Integer = 1

            ' One table row per detail record, in secuencia order. Every cell draws only left and
            ' right borders, so the rows read as one continuous grid without horizontal rules.
            For Each dr In dst.Tables(0).Rows

                Dim row1 = New PdfPCell(New Phrase(dr("id_Articulo").ToString(), Declaraciones.FontBody)) With {
                   .HorizontalAlignment = 1
                  }
                row1.PaddingLeft = 10
                row1.BorderColor = Declaraciones.BorderColor
                row1.Border = Rectangle.LEFT_BORDER + Rectangle.RIGHT_BORDER
                tabledetal.AddCell(row1)

                Dim phraserow2 As New Phrase
                Dim row2 As PdfPCell
                phraserow2.Add(New Chunk(dr("DESCRIPCION").ToString().Trim, Declaraciones.FontBody))
                ' Comment text is appended below the description, in the email font, only when the
                ' article code is exactly "000000A" and the comment is not blank.
                If dr("comentarios").ToString().Trim.Length > 0 And dr("id_Articulo").ToString() = "000000A" Then
                    phraserow2.Add(New Chunk(vbCrLf & dr("comentarios").ToString().Trim, Declaraciones.EmailFont))

                End If
                row2 = New PdfPCell(phraserow2) With {
                     .HorizontalAlignment = 0
                      }
                row2.PaddingLeft = 10
                row2.BorderColor = Declaraciones.BorderColor
                row2.Border = Rectangle.LEFT_BORDER + Rectangle.RIGHT_BORDER
                tabledetal.AddCell(row2)

                Dim row5 = New PdfPCell(New Phrase(dr("umedida").ToString().Trim, Declaraciones.FontBody)) With {
                  .HorizontalAlignment = 1
                }
                row5.PaddingLeft = 10
                row5.BorderColor = Declaraciones.BorderColor
                row5.Border = Rectangle.LEFT_BORDER + Rectangle.RIGHT_BORDER
                tabledetal.AddCell(row5)

                ' Quantity uses a thousands separator and two decimals, then is left-padded to six
                ' characters. For example, 5 becomes "5.00" and then "  5.00", while 1234.5
                ' becomes "1,234.50" with no padding. The separators follow the current culture.
                Dim row6 = New PdfPCell(New Phrase(Format(CDbl(dr("Cantidad")), "##,##0.00").Trim.PadLeft(6, " "c), Declaraciones.FontBody)) With {
                .HorizontalAlignment = 2
                }
                row6.PaddingLeft = 10
                row6.BorderColor = Declaraciones.BorderColor
                row6.Border = Rectangle.LEFT_BORDER + Rectangle.RIGHT_BORDER
                tabledetal.AddCell(row6)

                PageNo = PageNo + 1
            Next

            ' The finished item table spans the outer table as a single cell, so all detail rows
            ' are drawn inside the header block.
            Dim cimp16 = New PdfPCell(tabledetal) With {
            .Border = 0,
            .Colspan = 4,
            .HorizontalAlignment = 1
        }
            table.AddCell(cimp16)
        End If


        '----Leyendas Electronicas
        Dim rowilegal1 = New PdfPCell(New Phrase("", Declaraciones.FontBody)) With {
       .HorizontalAlignment = 2,
       .Colspan = 4,
       .BorderColor = Declaraciones.BorderColor,
       .Border = Rectangle.TOP_BORDER
   }

        ' An empty row with only a top border, added whether or not detail rows exist. It draws
        ' the horizontal rule under the item grid.
        table.AddCell(rowilegal1)


        '----TABLA INFERIOR
        Dim urlquery$ = Conexion.BuscarDato("SELECT COALESCE(" +
                    $"(SELECT urlquery FROM tbl_monitor_sunat_gre WHERE Serie={Serie} AND Correlativo={Documento} AND Code='0' AND IFNULL(urlquery,'')<>'' LIMIT 1)," +
                    $"(SELECT urlquery FROM tbl_monitor_gre WHERE Serie={Serie} AND Correlativo={Documento} AND code='0' AND IFNULL(urlquery,'')<>'' LIMIT 1),'')", 0)
        ' Tabla 1x2: 58% izq (datos del traslado) | 42% der (QR).
        Dim tablecierre As New PdfPTable(2)
        ' Closing band at 58:42: transfer data on the left and the SUNAT QR code on the right.
        tablecierre.WidthPercentage = 100
        tablecierre.SetWidths(New Single() {58, 42})

        ' ---- COLUMNA IZQUIERDA: Bloque "DATOS DEL TRASLADO" ----
        ' Tramos de transporte publico en tbl_guia_tramos. Sin tramos, la modalidad sale de TransportModeCode.
        Dim ds1 As DataSet = Nothing
        ' Public-transport legs. A failed query is swallowed and leaves ds1 as Nothing, so
        ' tieneTramos becomes False and the code falls back to TransportModeCode.
        Try
            ds1 = BDTools.CargaDS("SELECT razon_transp, ruc_transp, punto_partida, punto_llegada, fecha_traslado " &
                                  "FROM tbl_guia_tramos " &
                                  "WHERE id_terminal=" & Serie & " AND id_venta=" & Documento &
                                  " AND modalidad='01' ORDER BY orden")
        Catch
        End Try
        Dim tieneTramos As Boolean = (ds1 IsNot Nothing AndAlso ds1.Tables.Count > 0 AndAlso ds1.Tables(0).Rows.Count > 0)
        ' The transfer is treated as public when any modalidad '01' leg exists or when the guide's
        ' TransportModeCode equals "01". Any other value, including a blank one from LeerCol,
        ' counts as private.
        Dim modoPublico As Boolean = tieneTramos OrElse (LeerCol(dst, "TransportModeCode") = "01")
        Dim modalidadLabel As String = If(modoPublico, "Público", "Privado")

        Dim leftTxt = New Phrase()
        leftTxt.Add(New Chunk("Datos del traslado:" & vbLf, Declaraciones.FontDocument))
        leftTxt.Add(New Chunk("Modalidad de Traslado: " & modalidadLabel & vbLf, Declaraciones.FontBody))
        If modoPublico Then
            ' Indicadores fijos para Publico.
            leftTxt.Add(New Chunk("Indicador de transbordo programado: NO" & vbLf, Declaraciones.FontBody))
            leftTxt.Add(New Chunk("Indicador de traslado en vehículos de categoría M1 o L: NO" & vbLf, Declaraciones.FontBody))
            leftTxt.Add(New Chunk("Indicador de retorno de vehículo con envases o embalajes vacíos: NO" & vbLf, Declaraciones.FontBody))
            leftTxt.Add(New Chunk("Indicador para registrar vehículos y conductores del transportista: NO" & vbLf & vbLf, Declaraciones.FontBody))

            leftTxt.Add(New Chunk("Datos del transportista:" & vbLf, Declaraciones.FontDocument))
            ' Legs take priority. The single carrier line from the guide columns is used only when
            ' there are no legs and the mode code is "01".
            If tieneTramos Then
                ' Recorre tramos Publico. Cada fila: razon_transp (- "RUC " + ruc_transp) + linea "punto_partida  ->  punto_llegada" + (fecha).
                For Each drt As DataRow In ds1.Tables(0).Rows
                    ' Both values are trimmed. The " - RUC" suffix appears only when the RUC is
                    ' not empty.
                    Dim razonT$ = drt("razon_transp").ToString().Trim()
                    Dim rucT$ = drt("ruc_transp").ToString().Trim()
                    ' Nombre + (RUC si existe)
                    leftTxt.Add(New Chunk(razonT & If(rucT.Length > 0, " - RUC " & rucT, "") & vbLf, Declaraciones.FontBody))
                    ' Linea de ruta "punto_partida  ->  punto_llegada" + (fecha) si esta disponible
                    Dim rutaT$ = (drt("punto_partida").ToString().Trim() & "  ->  " & drt("punto_llegada").ToString().Trim()).Trim(" "c, "-"c, ">"c)
                    ' A date that cannot be parsed leaves fechaT blank instead of failing the
                    ' page, and the route line is then printed without a date.
                    Dim fechaT$ = ""
                    Try
                        If drt("fecha_traslado").ToString().Length > 0 Then fechaT = Format(CDate(drt("fecha_traslado")), "dd/MM/yyyy")
                    Catch
                    End Try
                    ' The trim of spaces, dashes and arrow characters removes the arrow when one
                    ' end is blank. For example, partida "Lima" with an empty llegada prints
                    ' "Lima", and both ends empty prints no line. The same trim also strips
                    ' leading or trailing dashes from the point names themselves.
                    If rutaT.Length > 0 Then
                        leftTxt.Add(New Chunk(rutaT & If(fechaT.Length > 0, "   (" & fechaT & ")", "") & vbLf, Declaraciones.FontBody))
                    End If
                Next
            ElseIf LeerCol(dst, "TransportModeCode") = "01" Then
                ' Publico sin tramos detallados: un unico renglon con nombre + RUC de transportista.
                Dim tcodePublico$ = LeerCol(dst, "RucTransportista").Trim()
                Dim tnamePublico$ = LeerCol(dst, "RazonSocialTransportista").Trim()
                ' Nothing is printed when both the name and the RUC are blank.
                If tnamePublico.Length > 0 OrElse tcodePublico.Length > 0 Then
                    leftTxt.Add(New Chunk(tnamePublico & If(tcodePublico.Length > 0, " - RUC " & tcodePublico, "") & vbLf, Declaraciones.FontBody))
                End If
            End If
        End If
        ' Bloque "Recibe la mercadería" (Privado y Publico).
        ' Se toma del ultimo tramo que tenga recoge_nombre no vacio.
        Dim rcNombre$ = ""
        ' Receiver data comes from the highest-orden leg that has a name, regardless of modality.
        ' Any query error is swallowed and leaves these blank.
        Dim rcDoc$ = ""
        Dim rcTelefono$ = ""
        Try
            Dim dsR As DataSet = BDTools.CargaDS("SELECT recoge_nombre, recoge_doc, recoge_telefono " &
                                                 "FROM tbl_guia_tramos " &
                                                 "WHERE id_terminal=" & Serie & " AND id_venta=" & Documento &
                                                 " AND IFNULL(recoge_nombre,'')<>'' " &
                                                 "ORDER BY orden DESC LIMIT 1")
            If dsR IsNot Nothing AndAlso dsR.Tables.Count > 0 AndAlso dsR.Tables(0).Rows.Count = 1 Then
                rcNombre = dsR.Tables(0).Rows(0)("recoge_nombre").ToString().Trim()
                rcDoc = dsR.Tables(0).Rows(0)("recoge_doc").ToString().Trim()
                rcTelefono = dsR.Tables(0).Rows(0)("recoge_telefono").ToString().Trim()
            End If
        Catch
        End Try
        ' Fallback al bloque superior (LeerCol usa dst, plano) si los tramos no traen recibe.
        If rcNombre.Length = 0 AndAlso rcDoc.Length = 0 AndAlso rcTelefono.Length = 0 Then
            rcNombre = LeerCol(dst, "RecogeNombre").Trim()
            rcDoc = LeerCol(dst, "RecogeDoc").Trim()
            rcTelefono = LeerCol(dst, "RecogeTelefono").Trim()
        End If
        ' Solo se emite si algun dato fue llenado.
        If (rcNombre.Length > 0 OrElse rcDoc.Length > 0 OrElse rcTelefono.Length > 0) Then
            leftTxt.Add(New Chunk(vbLf & "Recibe la mercadería:" & vbLf, Declaraciones.FontDocument))
            If rcNombre.Length > 0 Then
                leftTxt.Add(New Chunk(rcNombre & vbLf, Declaraciones.FontBody))
            End If
            Dim rcLinea$ = ""
            If rcDoc.Length > 0 Then rcLinea &= "Doc.: " & rcDoc
            ' Document and phone share one line separated by three spaces, for example "Doc.:
            ' 12345678   Tel.: 999". When one of them is blank, only the other is printed.
            If rcTelefono.Length > 0 Then rcLinea &= If(rcLinea.Length > 0, "   ", "") & "Tel.: " & rcTelefono
            If rcLinea.Length > 0 Then
                leftTxt.Add(New Chunk(rcLinea & vbLf, Declaraciones.FontBody))
            End If
        End If
        ' Tramo2 va al pie de la columna izquierda, con salto de linea.
        If Tramo2 IsNot Nothing AndAlso Tramo2.Trim().Length > 0 Then
            ' Tramo2 is filled only when detail rows exist, so this trailing line is absent
            ' otherwise.
            leftTxt.Add(New Chunk(vbLf & Tramo2, Declaraciones.FontTitle))
        End If

        Dim CL1 = New PdfPCell(leftTxt) With {
        .Border = 0,
        .HorizontalAlignment = 0,
        .VerticalAlignment = Element.ALIGN_TOP,
        .PaddingTop = 6
       }
        tablecierre.AddCell(CL1)


        ' ---- COLUMNA DERECHA: QR vigente Sunat (unica fuente). Fallback: vacio ----
        Dim CL2 As PdfPCell
        ' urlquery takes the first non-empty query URL with code '0' from tbl_monitor_sunat_gre,
        ' then from tbl_monitor_gre, and is '' when neither has one. A blank value leaves the QR
        ' cell empty.
        If urlquery.Trim().Length > 0 Then
            ' QR code sized 150 by 150. The cell's fixed height of 160 keeps the closing band the
            ' same height whether or not a code is present.
            Dim qrcode As New BarcodeQRCode(urlquery, 150, 150, Nothing)
            Dim code As iTextSharp.text.Image = qrcode.GetImage()
            CL2 = New PdfPCell(code)
        Else
            ' Fallback simple si no hay URL de Sunat disponible (doc no transmitido aun)
            CL2 = New PdfPCell(New Phrase("", Declaraciones.FontBody))
        End If
        CL2.Border = 0
        CL2.HorizontalAlignment = 2
        CL2.VerticalAlignment = Element.ALIGN_MIDDLE
        CL2.FixedHeight = 160
        tablecierre.AddCell(CL2)

        ' The closing band spans the full width as the last row of the outer table.
        Dim cd1 = New PdfPCell(tablecierre) With {
          .Border = 0,
          .Colspan = 4
}
        table.AddCell(cd1)
        ' dst is disposed only here, after the last LeerCol call that reads it.
        dst.Dispose()

        ' Writes every row to the page's direct content. The table's top edge is placed 135 points
        ' above the top-margin line, and the rows then flow downward from there, so the body's
        ' margins decide what the header overlaps.
        table.WriteSelectedRows(0, -1, document.LeftMargin, writer.PageSize.GetTop(document.TopMargin) + 135, writer.DirectContent)
    End Sub


    ''' <summary>
    ''' Empty handlers kept to satisfy the interface. No work happens at document open, close,
    ''' paragraphs, chapters, sections or generic tags.
    ''' </summary>
    Public Sub OnCloseDocument(ByVal writer As iTextSharp.text.pdf.PdfWriter, ByVal document As iTextSharp.text.Document) Implements iTextSharp.text.pdf.IPdfPageEvent.OnCloseDocument
    End Sub

    Public Sub OnParagraph(ByVal writer As iTextSharp.text.pdf.PdfWriter, ByVal document As iTextSharp.text.Document, ByVal paragraphPosition As Single) Implements iTextSharp.text.pdf.IPdfPageEvent.OnParagraph
    End Sub

    Public Sub OnParagraphEnd(ByVal writer As iTextSharp.text.pdf.PdfWriter, ByVal document As iTextSharp.text.Document, ByVal paragraphPosition As Single) Implements iTextSharp.text.pdf.IPdfPageEvent.OnParagraphEnd
    End Sub

    Public Sub OnChapter(ByVal writer As iTextSharp.text.pdf.PdfWriter, ByVal document As iTextSharp.text.Document, ByVal paragraphPosition As Single, ByVal title As iTextSharp.text.Paragraph) Implements iTextSharp.text.pdf.IPdfPageEvent.OnChapter
    End Sub

    Public Sub OnChapterEnd(ByVal writer As iTextSharp.text.pdf.PdfWriter, ByVal document As iTextSharp.text.Document, ByVal paragraphPosition As Single) Implements iTextSharp.text.pdf.IPdfPageEvent.OnChapterEnd
    End Sub

    Public Sub OnSection(ByVal writer As iTextSharp.text.pdf.PdfWriter, ByVal document As iTextSharp.text.Document, ByVal paragraphPosition As Single, ByVal depth As Integer, ByVal title As iTextSharp.text.Paragraph) Implements iTextSharp.text.pdf.IPdfPageEvent.OnSection
    End Sub

    Public Sub OnSectionEnd(ByVal writer As iTextSharp.text.pdf.PdfWriter, ByVal document As iTextSharp.text.Document, ByVal paragraphPosition As Single) Implements iTextSharp.text.pdf.IPdfPageEvent.OnSectionEnd
    End Sub

    Public Sub OnGenericTag(ByVal writer As iTextSharp.text.pdf.PdfWriter, ByVal document As iTextSharp.text.Document, ByVal rect As iTextSharp.text.Rectangle, ByVal text As String) Implements iTextSharp.text.pdf.IPdfPageEvent.OnGenericTag
    End Sub

    Public Sub OnOpenDocument(ByVal writer As iTextSharp.text.pdf.PdfWriter, ByVal document As iTextSharp.text.Document) Implements iTextSharp.text.pdf.IPdfPageEvent.OnOpenDocument
    End Sub

    ' Lector seguro de columnas del dataset vw_detalleguias (devuelve "" si no existe o es NULL)
    Private Function LeerCol(ByVal ds As DataSet, ByVal name As String) As String
        Try
            ' Reads the given column from the first row only. A missing column, an empty table or
            ' a Nothing dataset returns "", and a DBNull value converts to "" through ToString.
            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 AndAlso ds.Tables(0).Columns.Contains(name) Then
                Return ds.Tables(0).Rows(0)(name).ToString()
            End If
        Catch
        End Try
        ' Also reached after any exception, which the empty Catch swallows.
        Return ""
    End Function


End Class
