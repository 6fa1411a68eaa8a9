' Builds the petty-cash settlement report for one box as an A4 portrait PDF and returns the path
' of the file it wrote. PdfCajaChicaA4Gen first reads the company row, the box header and its
' currency, which fail softly to defaults, except a missing header, which throws before any file
' is opened. It then writes the document in order: field block, three total cards, the optional
' assignments section, the expense detail table and the signature row. The nested page-event class
' draws the logo and company header, the title with number, and the footer on every page. The
' module-level colors and fonts are shared by the module helpers and by that class.
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.IO

Module PdfCajaChicaA4

    ''' <summary>
    ''' Palette shared by the body helpers and by the page-event class; every cell and rule takes
    ''' its color from these fields.
    ''' </summary>
    Private ReadOnly _texto     As New BaseColor(38, 50, 56)
    Private ReadOnly _textoSec  As New BaseColor(96, 125, 139)
    Private ReadOnly _linea     As New BaseColor(207, 216, 220)
    Private ReadOnly _grisFila  As New BaseColor(247, 249, 250)
    Private ReadOnly _cabFondo  As New BaseColor(55, 71, 79)
    Private ReadOnly _saldoBg   As New BaseColor(253, 246, 227)
    Private ReadOnly _saldoTxt  As New BaseColor(133, 89, 7)
    Private ReadOnly _verde     As New BaseColor(46, 125, 50)
    Private ReadOnly _rojo      As New BaseColor(183, 28, 28)

    ''' <summary>
    ''' Module fields initialize in declaration order, so the palette above must stay declared
    ''' before these fonts that use it; each font is built once and reused for every report.
    ''' </summary>
    Private ReadOnly _fTitulo       As Font = iTextSharp.text.FontFactory.GetFont("Helvetica-Bold", 14, _texto)
    Private ReadOnly _fSub          As Font = iTextSharp.text.FontFactory.GetFont("Helvetica-Bold", 9.5F, _texto)
    Private ReadOnly _fSeccion      As Font = iTextSharp.text.FontFactory.GetFont("Helvetica-Bold", 9, _textoSec)
    Private ReadOnly _fEtiqueta     As Font = iTextSharp.text.FontFactory.GetFont("Helvetica-Bold", 7, _textoSec)
    Private ReadOnly _fValor        As Font = iTextSharp.text.FontFactory.GetFont("Helvetica", 9, _texto)
    Private ReadOnly _fEmpresa      As Font = iTextSharp.text.FontFactory.GetFont("Helvetica-Bold", 10, _texto)
    Private ReadOnly _fEmpresaInfo  As Font = iTextSharp.text.FontFactory.GetFont("Helvetica", 8, _textoSec)
    Private ReadOnly _fCabTabla     As Font = iTextSharp.text.FontFactory.GetFont("Helvetica-Bold", 7.5F, BaseColor.WHITE)
    Private ReadOnly _fCelda        As Font = iTextSharp.text.FontFactory.GetFont("Helvetica", 8, _texto)
    Private ReadOnly _fCeldaMonto   As Font = iTextSharp.text.FontFactory.GetFont("Helvetica", 8, _texto)
    Private ReadOnly _fTarjetaLbl   As Font = iTextSharp.text.FontFactory.GetFont("Helvetica-Bold", 7, _textoSec)
    Private ReadOnly _fTarjetaVal   As Font = iTextSharp.text.FontFactory.GetFont("Helvetica-Bold", 16, _texto)
    Private ReadOnly _fPie          As Font = iTextSharp.text.FontFactory.GetFont("Helvetica", 7, New BaseColor(144, 164, 174))

    ''' <summary>
    ''' Genera un PDF A4 vertical de la caja chica (header estilo FA4 + bloques)
    ''' y lo deja en RutaEnviadosCliente. Devuelve la ruta del PDF generado.
    ''' </summary>
    Public Function PdfCajaChicaA4Gen(ByVal idCaja As Integer) As String

        '====== EMPRESA ======
        Dim nomEmpresa As String = ""
        Dim rucEmpresa As String = ""
        Dim dirEmpresa As String = ""
        Dim telEmpresa As String = ""

        ' Company data is read by column position (1 name, 0 RUC, 2 and 3 address parts, 6 phone),
        ' so it depends on the table's column order. Unless exactly one row comes back, all four
        ' values stay empty strings and the header prints blank lines.
        Dim dsEmp As DataSet = BDTools.CargaDS("SELECT * FROM TBL_EMPRESA")
        If dsEmp IsNot Nothing AndAlso dsEmp.Tables(0).Rows.Count = 1 Then
            nomEmpresa = dsEmp.Tables(0).Rows(0).Item(1).ToString()
            rucEmpresa = "R.U.C. " & dsEmp.Tables(0).Rows(0).Item(0).ToString()
            dirEmpresa = dsEmp.Tables(0).Rows(0).Item(2).ToString() & " " & dsEmp.Tables(0).Rows(0).Item(3).ToString()
            telEmpresa = dsEmp.Tables(0).Rows(0).Item(6).ToString()
        End If
        If dsEmp IsNot Nothing Then dsEmp.Dispose()

        '====== CABECERA DE LA CAJA (tbl_cajachicah) ======
        Dim fechaCaja  As Date = Now.Date
        Dim gestor     As String = ""
        Dim motivo     As String = ""
        Dim estado     As Integer = 0
        Dim montoEnt   As Decimal = 0D
        Dim montoGas   As Decimal = 0D
        Dim saldoDev   As Decimal = 0D
        Dim monDes     As String = "SOLES"
        Dim monSim     As String = "S/"

        ' A missing id, or more than one match, throws here, before the output directory or file
        ' stream is touched, so no partial PDF is left behind.
        Dim dsC As DataSet = BDTools.CargaDS("SELECT Fecha, id_moneda, Gestor, Motivo, estado, MontoEntregado, MontoGastado, SaldoaDevolver FROM tbl_cajachicah WHERE id=" & idCaja)
        If dsC Is Nothing OrElse dsC.Tables(0).Rows.Count <> 1 Then
            Throw New Exception("No se encontró la caja chica #" & idCaja)
        End If
        With dsC.Tables(0).Rows(0)
            ' Null columns keep the defaults above; Gestor and Motivo go through ToString, which
            ' turns a DBNull into an empty string.
            If Not IsDBNull(.Item("Fecha")) Then fechaCaja = Convert.ToDateTime(.Item("Fecha"))
            gestor = .Item("Gestor").ToString()
            motivo = .Item("Motivo").ToString()
            If Not IsDBNull(.Item("estado")) Then estado = Convert.ToInt32(.Item("estado"))
            If Not IsDBNull(.Item("MontoEntregado")) Then montoEnt = Convert.ToDecimal(.Item("MontoEntregado"))
            If Not IsDBNull(.Item("MontoGastado")) Then montoGas = Convert.ToDecimal(.Item("MontoGastado"))
            If Not IsDBNull(.Item("SaldoaDevolver")) Then saldoDev = Convert.ToDecimal(.Item("SaldoaDevolver"))
        End With
        ' Moneda (descripción + símbolo para las tarjetas)
        Dim dsMon As DataSet = BDTools.CargaDS("SELECT descripcion, simbolo FROM tbl_monedas WHERE id=" & dsC.Tables(0).Rows(0).Item("id_moneda"))
        If dsMon IsNot Nothing AndAlso dsMon.Tables(0).Rows.Count = 1 Then
            monDes = dsMon.Tables(0).Rows(0).Item(0).ToString()
            monSim = dsMon.Tables(0).Rows(0).Item(1).ToString()
        End If
        If dsMon IsNot Nothing Then dsMon.Dispose()
        dsC.Dispose()

        Dim estadoTxt As String = ObtenerEstadoTexto(estado)

        '====== NOMBRE / RUTA DEL ARCHIVO ======
        Dim numeroDoc As String = idCaja.ToString().PadLeft(4, "0"c)
        ' The pieces are concatenated directly, so any directory separator must already be the
        ' last character of RutaEnviadosCliente. For id 7 the name ends in "-CCA4-0007.pdf".
        Dim archivoPdf As String = Declaraciones.RutaEnviadosCliente & Declaraciones.RucdeEmpresa & "-CCA4-" & numeroDoc & ".pdf"
        Dim dirPdf As String = System.IO.Path.GetDirectoryName(archivoPdf)
        If Not String.IsNullOrEmpty(dirPdf) AndAlso Not Directory.Exists(dirPdf) Then
            Directory.CreateDirectory(dirPdf)
        End If

        '====== DOCUMENTO Y WRITER ======
        Dim doc As New Document(PageSize.A4, 36, 36, 110, 50)
        ' FileMode.Create overwrites an earlier PDF of the same box, so regenerating replaces it.
        Dim fs As New FileStream(archivoPdf, FileMode.Create)
        Dim writer As PdfWriter = PdfWriter.GetInstance(doc, fs)
        ' Falls back to Logos\logo.png beside the executable when no logo path is configured; the
        ' page event skips the image if the file does not exist.
        Dim rutaLogo As String = If(String.IsNullOrEmpty(Declaraciones.LogoEmpresaPath), My.Application.Info.DirectoryPath & "\Logos\logo.png", Declaraciones.LogoEmpresaPath)

        ' The handler is attached before the document opens and before any content, so every page,
        ' the first included, gets the header and footer when it ends.
        writer.PageEvent = New CajaChicaPageEvents() With {
            .NomEmpresa = nomEmpresa, .RucEmpresa = rucEmpresa, .DirEmpresa = dirEmpresa,
            .TelEmpresa = telEmpresa, .RutaLogo = rutaLogo,
            .Titulo = "LIQUIDACIÓN DE CAJA CHICA", .NumeroDoc = numeroDoc
        }

        ' Content can only be added after Open.
        doc.Open()

        '====== BLOQUE FA4: campos de cabecera con subrayado ======
        Dim t As New PdfPTable(4)
        t.WidthPercentage = 100
        t.SetWidths({14.0F, 36.0F, 14.0F, 36.0F})
        t.SpacingAfter = 8

        AgregarCampo(t, "FECHA", fechaCaja.ToString("dd/MM/yyyy"))
        AgregarCampo(t, "MONEDA", monDes.ToUpper())
        AgregarCampo(t, "GESTOR", gestor.ToUpper())
        AgregarCampo(t, "ESTADO", estadoTxt)

        ' Motivo ocupando 3 columnas
        AgregarEtiqueta(t, "MOTIVO")
        Dim cMot As New PdfPCell(New Phrase(motivo.ToUpper(), _fValor))
        cMot.Colspan = 3
        cMot.Border = PdfPCell.BOTTOM_BORDER
        cMot.BorderColorBottom = _linea
        cMot.PaddingBottom = 4
        t.AddCell(cMot)

        doc.Add(t)

        '====== TARJETAS DE TOTALES ======
        Dim tT As New PdfPTable(3)
        tT.WidthPercentage = 100
        tT.SetWidths({33.0F, 33.0F, 33.0F})
        tT.SpacingBefore = 4
        tT.SpacingAfter = 12

        AgregarTarjeta(tT, "ENTREGADO (" & monSim & ")", montoEnt, _texto)
        AgregarTarjeta(tT, "GASTADO (" & monSim & ")", montoGas, _texto)
        ' Only a negative balance turns red, e.g. -15.50; zero and positive balances print green.
        Dim colSaldo As BaseColor = If(saldoDev < 0, _rojo, _verde)
        AgregarTarjeta(tT, "SALDO A DEVOLVER (" & monSim & ")", saldoDev, colSaldo)

        doc.Add(tT)

        '====== SECCIÓN: ASIGNACIONES E INCREMENTOS ======
        AgregarSeccionAsignaciones(doc, idCaja, gestor, monSim)

        '====== SECCIÓN: DETALLE DE GASTOS ======
        Dim pSeccion As New Paragraph("DETALLE DE GASTOS", _fSeccion)
        pSeccion.SpacingBefore = 2
        pSeccion.SpacingAfter = 4
        doc.Add(pSeccion)

        ' Six columns whose widths add up to 100; HeaderRows = 1 repeats the dark header row at
        ' the top of each page when the table breaks across pages.
        Dim tGastos As New PdfPTable(6)
        tGastos.WidthPercentage = 100
        tGastos.SetWidths({3.0F, 22.0F, 28.0F, 14.0F, 22.0F, 11.0F})
        tGastos.HeaderRows = 1

        For Each h As String In {"#", "TIPO / DOCUMENTO", "PROVEEDOR", "C. COSTO", "FEC. OP. / REFERENCIA", "MONTO"}
            Dim c As New PdfPCell(New Phrase(h, _fCabTabla))
            c.BackgroundColor = _cabFondo
            ' MONTO is right-aligned to line up with the amounts, # is centered, and every other
            ' header is left-aligned.
            c.HorizontalAlignment = If(h = "MONTO", PdfPCell.ALIGN_RIGHT, If(h = "#", PdfPCell.ALIGN_CENTER, PdfPCell.ALIGN_LEFT))
            c.Padding = 5
            c.Border = 0
            tGastos.AddCell(c)
        Next

        ' Detalle de gastos (fecha_operacion = fecha REAL del gasto, referencia = nro documento)
        Dim sqlDet As String = "SELECT d.seq, COALESCE(t.Descripcion, d.tipdoc) AS tipo, d.documento, d.proveedor, d.ceco, " &
                                "       d.fecha_operacion, d.referencia, d.descripcion, d.monto, " &
                                "       (d.estado_sunat IN ('1','3')) AS validado " &
                                "FROM tbl_cajachicad d LEFT JOIN tbl_tipcomp t ON t.id = d.tipdoc AND t.facturacion IN (0,1) " &
                                "WHERE d.id=" & idCaja & " ORDER BY (d.tipdoc <> '00'), d.seq"
        Dim dsD As DataSet = BDTools.CargaDS(sqlDet)

        ' totalGastado is summed here from the printed rows; rf numbers the rows and drives the
        ' zebra striping.
        Dim totalGastado As Decimal = 0D
        Dim rf As Integer = 0
        Dim fntTipo As Font = iTextSharp.text.FontFactory.GetFont("Helvetica-Bold", 7, _textoSec)
        Dim fntObs As Font = iTextSharp.text.FontFactory.GetFont("Helvetica", 8, _texto)
        ' Green ZapfDingbats font used only for the mark placed before the type of validated
        ' documents.
        Dim fntOk As Font = iTextSharp.text.FontFactory.GetFont("ZapfDingbats", 8, New BaseColor(46, 125, 50))

        If dsD IsNot Nothing AndAlso dsD.Tables(0).Rows.Count > 0 Then
            For Each rows As DataRow In dsD.Tables(0).Rows
                rf += 1
                ' Odd rows are white and even rows grey. The optional description row reuses the
                ' same color, so it reads as part of its entry.
                Dim bgc As BaseColor = If(rf Mod 2 = 0, _grisFila, BaseColor.WHITE)
                ' A null amount counts as 0.00, but the row is still numbered and printed.
                Dim mtoG As Decimal = If(IsDBNull(rows.Item("monto")), 0D, Convert.ToDecimal(rows.Item("monto")))
                totalGastado += mtoG

                ' Fecha real del gasto (fecha_operacion)
                Dim fechaOp As String = If(IsDBNull(rows.Item("fecha_operacion")), "", Format(Convert.ToDateTime(rows.Item("fecha_operacion")), "dd/MM/yyyy"))
                Dim refDoc As String = If(IsDBNull(rows.Item("referencia")), "", rows.Item("referencia").ToString())
                Dim tipDoc As String = If(IsDBNull(rows.Item("tipo")), "", rows.Item("tipo").ToString())
                Dim docGrid As String = If(IsDBNull(rows.Item("documento")), "", rows.Item("documento").ToString())
                Dim desc As String = If(IsDBNull(rows.Item("descripcion")), "", rows.Item("descripcion").ToString()).Trim()
                ' A null validado, which a null estado_sunat produces, counts as not validated.
                Dim validado As Boolean = (Not IsDBNull(rows.Item("validado")) AndAlso Convert.ToInt32(rows.Item("validado")) = 1)

                AgregarCelda(tGastos, rf.ToString(), bgc, PdfPCell.ALIGN_CENTER)

                ' Tipo (+ check verde si validado) / Documento
                Dim ptD As New Phrase()
                If validado Then
                    ptD.Add(New Chunk("4 ", fntOk))
                End If
                ptD.Add(New Chunk(tipDoc, fntTipo))
                ' The document number goes on a second line only when it is non-empty.
                If docGrid.Length > 0 Then ptD.Add(New Chunk(ControlChars.NewLine & docGrid, fntObs))
                Dim cTipDoc As New PdfPCell(ptD)
                cTipDoc.BackgroundColor = bgc : cTipDoc.Border = 0 : cTipDoc.HorizontalAlignment = PdfPCell.ALIGN_LEFT
                ' Leading is 2.5 points fixed plus 1.1 times the font size, so 8-point text gets
                ' 2.5 + 8.8 = 11.3-point lines.
                cTipDoc.Padding = 5 : cTipDoc.SetLeading(2.5F, 1.1F)
                tGastos.AddCell(cTipDoc)

                ' Supplier and cost center go through ToString directly, so nulls print as empty
                ' cells.
                AgregarCelda(tGastos, rows.Item("proveedor").ToString(), bgc, PdfPCell.ALIGN_LEFT)
                AgregarCelda(tGastos, rows.Item("ceco").ToString(), bgc, PdfPCell.ALIGN_LEFT)

                ' Fecha REAL del gasto (fecha_operacion) con referencia debajo
                Dim ptO As New Phrase()
                ' A dash stands in for a missing operation date; the reference line is added only
                ' when there is one.
                ptO.Add(New Chunk(If(fechaOp.Length > 0, fechaOp, "—"), fntObs))
                If refDoc.Length > 0 Then
                    ptO.Add(New Chunk(ControlChars.NewLine & "Ref: ", fntTipo))
                    ptO.Add(New Chunk(refDoc, fntObs))
                End If
                Dim cFechaRef As New PdfPCell(ptO)
                cFechaRef.BackgroundColor = bgc : cFechaRef.Border = 0 : cFechaRef.HorizontalAlignment = PdfPCell.ALIGN_LEFT
                cFechaRef.Padding = 5 : cFechaRef.SetLeading(2.5F, 1.1F)
                tGastos.AddCell(cFechaRef)

                ' Format with "#,##0.00" follows the current culture, e.g. 1234.5 gives "1,234.50"
                ' under comma grouping.
                Dim cMto As New PdfPCell(New Phrase(Format(mtoG, "#,##0.00"), _fCeldaMonto))
                cMto.BackgroundColor = bgc : cMto.HorizontalAlignment = PdfPCell.ALIGN_RIGHT : cMto.Padding = 5 : cMto.Border = 0
                tGastos.AddCell(cMto)

                ' Fila adicional con la descripcion/motivo del gasto (si la tiene)
                If desc.Length > 0 Then
                    Dim pd As New Phrase()
                    pd.Add(New Chunk("Descripción:  ", fntTipo))
                    pd.Add(New Chunk(desc, fntObs))
                    Dim cDesc As New PdfPCell(pd)
                    cDesc.Colspan = 6
                    cDesc.BackgroundColor = bgc : cDesc.Border = 0
                    cDesc.PaddingLeft = 16 : cDesc.PaddingRight = 8 : cDesc.PaddingTop = 0 : cDesc.PaddingBottom = 5
                    cDesc.HorizontalAlignment = PdfPCell.ALIGN_LEFT
                    tGastos.AddCell(cDesc)
                End If
            Next
        Else
            Dim cv As New PdfPCell(New Phrase("Sin documentos de detalle.", _fCelda))
            cv.Colspan = 6 : cv.HorizontalAlignment = PdfPCell.ALIGN_CENTER : cv.Padding = 8
            tGastos.AddCell(cv)
        End If

        ' The label spans five columns so the total lands under MONTO. Only a 1.2-point top border
        ' is drawn, separating the total from the rows.
        Dim cTotLbl As New PdfPCell(New Phrase("TOTAL  (" & monSim & ")", _fSub))
        cTotLbl.Colspan = 5 : cTotLbl.HorizontalAlignment = PdfPCell.ALIGN_RIGHT : cTotLbl.Padding = 6
        cTotLbl.BackgroundColor = New BaseColor(236, 239, 241) : cTotLbl.BorderColor = _linea
        cTotLbl.BorderWidthTop = 1.2F : cTotLbl.BorderWidthBottom = 0 : cTotLbl.BorderWidthLeft = 0 : cTotLbl.BorderWidthRight = 0
        tGastos.AddCell(cTotLbl)

        Dim cTotTot As New PdfPCell(New Phrase(Format(totalGastado, "#,##0.00"), _fSub))
        cTotTot.HorizontalAlignment = PdfPCell.ALIGN_RIGHT : cTotTot.Padding = 6
        cTotTot.BackgroundColor = New BaseColor(236, 239, 241) : cTotTot.BorderColor = _linea
        cTotTot.BorderWidthTop = 1.2F : cTotTot.BorderWidthBottom = 0 : cTotTot.BorderWidthLeft = 0 : cTotTot.BorderWidthRight = 0
        tGastos.AddCell(cTotTot)

        ' The table already holds the formatted text, so the DataSet can be disposed once it is
        ' added.
        doc.Add(tGastos)
        If dsD IsNot Nothing Then dsD.Dispose()

        '====== FIRMAS ======
        Dim tFirmas As New PdfPTable(2)
        tFirmas.WidthPercentage = 80
        tFirmas.HorizontalAlignment = 1
        tFirmas.SpacingBefore = 45
        tFirmas.SetWidths({50.0F, 50.0F})
        tFirmas.AddCell(CeldaFirma("RENDIDO POR (GESTOR)"))
        tFirmas.AddCell(CeldaFirma("APROBADO POR"))
        doc.Add(tFirmas)

        ' Close writes the remaining content and the PDF structure to the stream, so the stream is
        ' disposed only after it.
        doc.Close()
        fs.Dispose()

        Return archivoPdf

    End Function

    ' Mapea el código de estado a texto legible
    Private Function ObtenerEstadoTexto(ByVal estado As Integer) As String
        Return CajaChicaEstados.NombreEstado(estado)
    End Function

    '──────────────────────────────────────────────────────────────────────────
    '  HELPERS PRIVADOS
    '──────────────────────────────────────────────────────────────────────────

    ' Etiqueta pequeña sola (para el motivo)
    Private Sub AgregarEtiqueta(ByVal t As PdfPTable, ByVal etiqueta As String)
        Dim cE As New PdfPCell(New Phrase(etiqueta, _fEtiqueta))
        cE.Border = 0 : cE.PaddingTop = 5 : cE.PaddingBottom = 1
        t.AddCell(cE)
    End Sub

    ' Campo del bloque: etiqueta arriba + valor con línea inferior (subrayado del FA4)
    Private Sub AgregarCampo(ByVal t As PdfPTable, ByVal etiqueta As String, ByVal valor As String)
        AgregarEtiqueta(t, etiqueta)
        Dim cV As New PdfPCell(New Phrase(valor, _fValor))
        cV.Border = PdfPCell.BOTTOM_BORDER
        cV.BorderColorBottom = _linea
        cV.PaddingBottom = 4 : cV.PaddingTop = 5
        t.AddCell(cV)
    End Sub

    ' Tarjeta de total con más aire entre etiqueta y monto
    Private Sub AgregarTarjeta(ByVal t As PdfPTable, ByVal etiqueta As String,
                               ByVal valor As Decimal, ByVal colorMonto As BaseColor)
        Dim fMonto As Font = iTextSharp.text.FontFactory.GetFont("Helvetica-Bold", 16, colorMonto)
        Dim p As New Phrase()
        p.Add(New Chunk(etiqueta & ControlChars.NewLine, _fTarjetaLbl))
        p.Add(New Chunk(Format(valor, "#,##0.00"), fMonto))
        Dim c As New PdfPCell(p)
        c.BackgroundColor = BaseColor.WHITE : c.BorderColor = _linea : c.BorderWidth = 0.8F
        c.HorizontalAlignment = PdfPCell.ALIGN_LEFT
        c.PaddingTop = 8 : c.PaddingBottom = 10 : c.PaddingLeft = 12 : c.PaddingRight = 12
        ' Leading of 2 plus 1.2 times the font size gives the 16-point amount 2 + 19.2 =
        ' 21.2-point lines, opening space below the small label.
        c.SetLeading(2.0F, 1.2F)
        t.AddCell(c)
    End Sub

    ' Celda genérica para la tabla de detalle
    Private Sub AgregarCelda(ByVal t As PdfPTable, ByVal texto As String, ByVal bg As BaseColor, ByVal alineacion As Integer)
        Dim c As New PdfPCell(New Phrase(texto, _fCelda))
        c.BackgroundColor = bg : c.HorizontalAlignment = alineacion : c.Padding = 5 : c.Border = 0
        t.AddCell(c)
    End Sub

    ' Celda de firma
    Private Function CeldaFirma(ByVal texto As String) As PdfPCell
        Dim p As New Phrase()
        p.Add(New Chunk("_____________________________" & vbCrLf, _fValor))
        p.Add(New Chunk(texto, _fEtiqueta))
        Dim c As New PdfPCell(p)
        c.Border = 0 : c.HorizontalAlignment = PdfPCell.ALIGN_CENTER : c.PaddingTop = 6
        Return c
    End Function

    ' Sección "Asignaciones e incrementos" + fila de saldo anterior arrastrado del gestor
    Private Sub AgregarSeccionAsignaciones(ByVal doc As Document, ByVal idCaja As Integer, ByVal gestor As String, ByVal monSim As String)

        ' Filas del libro: (Fecha, Tipo, Descripción, Usuario, Monto)
        ' "Saldo anterior" arriba, calculado de las cajas cerradas del gestor; luego las asignaciones, ordenadas por fecha.
        Dim filas As New List(Of Tuple(Of String, String, String, String, Decimal))

        Try
            If Not String.IsNullOrWhiteSpace(gestor) Then
                ' Single quotes in the name are doubled so it can sit inside the quoted SQL
                ' literal.
                Dim esc As String = gestor.Replace("'", "''")
                ' Adds SaldoaDevolver over the manager's other boxes with estado 3, leaving out
                ' the current box. IFNULL turns the empty sum into 0 when none match.
                Dim sqlFA As String =
                    "SELECT IFNULL(SUM(SaldoaDevolver),0) AS saldo, " &
                    "       COUNT(*) AS cuenta " &
                    "  FROM tbl_cajachicah " &
                    " WHERE Gestor='" & esc & "' " &
                    "   AND estado=3 AND id <> " & idCaja
                Dim dsFA As DataSet = BDTools.CargaDS(sqlFA)
                If dsFA IsNot Nothing AndAlso dsFA.Tables.Count > 0 AndAlso dsFA.Tables(0).Rows.Count > 0 Then
                    Dim rw As DataRow = dsFA.Tables(0).Rows(0)
                    Dim saldo As Decimal = If(IsDBNull(rw("saldo")), 0D, Convert.ToDecimal(rw("saldo")))
                    Dim cuenta As Integer = If(IsDBNull(rw("cuenta")), 0, Convert.ToInt32(rw("cuenta")))
                    ' Example: two matching boxes with balances 20.00 and -5.00 give saldo 15.00
                    ' and cuenta 2, so the row reads "Arrastrado de 2 caja(s) cerrada(s) del
                    ' gestor". With no matches, both values are zero and no row is added.
                    If saldo <> 0D OrElse cuenta > 0 Then
                        filas.Add(Tuple.Create("—", "Saldo anterior",
                            $"Arrastrado de {cuenta} caja(s) cerrada(s) del gestor", "—", saldo))
                    End If
                End If
            End If
        Catch ex As Exception
            EventLogHelper.LogError("PdfCajaChicaA4: error calculando saldo anterior", ex, Nothing)
        End Try

        ' Las demás filas provienen de tbl_cajachica_asignaciones (ordenadas por fecha)
        Try
            ' Runs inside the same Try as the query, so an exception from it is logged and the
            ' assignment rows are skipped.
            CajaChicaOrigen.AsegurarEsquemaAsignaciones()
            ' When id_cajah is set, the type gets the source box series appended in parentheses.
            ' Ordering by fecha and then id keeps the order stable for entries with the same
            ' timestamp.
            Dim sqlAs As String = "SELECT fecha, monto, " &
                                  "       CASE WHEN id_cajah IS NULL THEN tipo ELSE CONCAT(tipo, ' (caja nro ', caja_serie, ')') END AS tipo, " &
                                  "       descripcion, usuario " &
                                  "  FROM tbl_cajachica_asignaciones " &
                                  " WHERE id_caja = " & idCaja & " ORDER BY fecha, id"
            Dim dsAs As DataSet = BDTools.CargaDS(sqlAs)
            If dsAs IsNot Nothing AndAlso dsAs.Tables.Count > 0 Then
                For Each r As DataRow In dsAs.Tables(0).Rows
                    ' Assignment dates keep hours and minutes, unlike the detail dates; a null
                    ' date prints empty.
                    Dim sFecha As String = If(IsDBNull(r.Item("fecha")), "", Format(Convert.ToDateTime(r.Item("fecha")), "dd/MM/yyyy HH:mm"))
                    Dim mto As Decimal = If(IsDBNull(r.Item("monto")), 0D, Convert.ToDecimal(r.Item("monto")))
                    Dim tip As String = If(IsDBNull(r.Item("tipo")), "", r.Item("tipo").ToString())
                    Dim dsc As String = If(IsDBNull(r.Item("descripcion")), "", r.Item("descripcion").ToString())
                    Dim usr As String = If(IsDBNull(r.Item("usuario")), "", r.Item("usuario").ToString())
                    filas.Add(Tuple.Create(sFecha, tip, dsc, usr, mto))
                Next
            End If
        Catch ex As Exception
            EventLogHelper.LogError("PdfCajaChicaA4: error leyendo asignaciones", ex, Nothing)
        End Try

        ' Nothing at all is written, not even the section title, when neither source produced a
        ' row.
        If filas.Count = 0 Then Return

        '──────────────────────────────────────────────────────────────────
        Dim pSec As New Paragraph("ASIGNACIONES E INCREMENTOS", _fSeccion)
        pSec.SpacingBefore = 2
        pSec.SpacingAfter = 4
        doc.Add(pSec)

        ' Five columns adding up to 100, with the header repeated on page breaks. MONTO is found
        ' with StartsWith because its header text includes the currency symbol.
        Dim tAs As New PdfPTable(5)
        tAs.WidthPercentage = 100
        tAs.SetWidths({16.0F, 14.0F, 46.0F, 12.0F, 12.0F})
        tAs.HeaderRows = 1
        For Each h As String In {"FECHA", "TIPO", "DESCRIPCIÓN", "USUARIO", "MONTO  (" & monSim & ")"}
            Dim c As New PdfPCell(New Phrase(h, _fCabTabla))
            c.BackgroundColor = _cabFondo
            c.HorizontalAlignment = If(h.StartsWith("MONTO"), PdfPCell.ALIGN_RIGHT, PdfPCell.ALIGN_LEFT)
            c.Padding = 5 : c.Border = 0
            tAs.AddCell(c)
        Next

        Dim totalAs As Decimal = 0D
        Dim n As Integer = 0
        For Each f In filas
            n += 1
            ' The carried-over row is recognized only by its Tipo text, and that row alone gets
            ' the highlight colors.
            Dim esSaldoAnt As Boolean = (f.Item2 = "Saldo anterior")
            ' n counts the carried-over row too, so the first assignment after it is row 2 and is
            ' striped grey.
            Dim bgc As BaseColor = If(esSaldoAnt, _saldoBg, If(n Mod 2 = 0, _grisFila, BaseColor.WHITE))
            ' The total includes the carried-over balance: 15.00 carried plus an assignment of
            ' 200.00 gives 215.00.
            totalAs += f.Item5

            ' Fonts for the highlighted row: regular text, bold type and bold amount, all in the
            ' highlight text color. Other rows use the plain cell font for every column.
            Dim fntTxt As Font = If(esSaldoAnt, iTextSharp.text.FontFactory.GetFont("Helvetica", 8, _saldoTxt), _fCelda)
            Dim fntB As Font = If(esSaldoAnt, iTextSharp.text.FontFactory.GetFont("Helvetica-Bold", 8, _saldoTxt), _fCelda)
            Dim fntM As Font = If(esSaldoAnt, iTextSharp.text.FontFactory.GetFont("Helvetica-Bold", 8, _saldoTxt), _fCelda)

            CeldaTexto(tAs, f.Item1, bgc, PdfPCell.ALIGN_LEFT, fntTxt)
            CeldaTexto(tAs, f.Item2, bgc, PdfPCell.ALIGN_LEFT, fntB)
            CeldaTexto(tAs, f.Item3, bgc, PdfPCell.ALIGN_LEFT, fntTxt)
            CeldaTexto(tAs, f.Item4, bgc, PdfPCell.ALIGN_LEFT, fntTxt)
            CeldaTexto(tAs, Format(f.Item5, "#,##0.00"), bgc, PdfPCell.ALIGN_RIGHT, fntM)
        Next

        ' Total
        Dim cLbl As New PdfPCell(New Phrase("TOTAL  (" & monSim & ")", _fSub))
        cLbl.Colspan = 4 : cLbl.HorizontalAlignment = PdfPCell.ALIGN_RIGHT : cLbl.Padding = 6
        cLbl.BackgroundColor = New BaseColor(236, 239, 241) : cLbl.BorderColor = _linea
        cLbl.BorderWidthTop = 1.2F : cLbl.BorderWidthBottom = 0 : cLbl.BorderWidthLeft = 0 : cLbl.BorderWidthRight = 0
        tAs.AddCell(cLbl)

        Dim cVal As New PdfPCell(New Phrase(Format(totalAs, "#,##0.00"), _fSub))
        cVal.HorizontalAlignment = PdfPCell.ALIGN_RIGHT : cVal.Padding = 6
        cVal.BackgroundColor = New BaseColor(236, 239, 241) : cVal.BorderColor = _linea
        cVal.BorderWidthTop = 1.2F : cVal.BorderWidthBottom = 0 : cVal.BorderWidthLeft = 0 : cVal.BorderWidthRight = 0
        tAs.AddCell(cVal)

        doc.Add(tAs)

        ' Pequeño espacio antes del detalle de gastos
        Dim pEsp As New Paragraph(" ")
        pEsp.SpacingAfter = 8
        doc.Add(pEsp)
    End Sub

    ' Celda de texto simple (detalle de asignaciones, con soporte de fuente propia)
    Private Sub CeldaTexto(ByVal t As PdfPTable, ByVal texto As String, ByVal bg As BaseColor, ByVal alineacion As Integer, ByVal fnt As Font)
        Dim c As New PdfPCell(New Phrase(texto, fnt))
        c.BackgroundColor = bg : c.HorizontalAlignment = alineacion : c.Padding = 5 : c.Border = 0
        t.AddCell(c)
    End Sub

    '──────────────────────────────────────────────────────────────────────────
    '  EVENTO DE PDF: cabecera del FA4 clásico (izq. logo; der. empresa) + título, número y pie
    '──────────────────────────────────────────────────────────────────────────
    Private Class CajaChicaPageEvents : Inherits PdfPageEventHelper

        ''' <summary>
        ''' Set once by PdfCajaChicaA4Gen before the document opens and read on every page end;
        ''' empty values just print empty lines.
        ''' </summary>
        Public Property NomEmpresa As String
        Public Property RucEmpresa As String
        Public Property DirEmpresa As String
        Public Property TelEmpresa As String
        Public Property RutaLogo As String
        Public Property Titulo As String
        Public Property NumeroDoc As String

        ''' <summary>
        ''' Runs as each page finishes and draws at absolute coordinates from the page size, on top
        ''' of the content laid out inside the margins.
        ''' </summary>
        Public Overrides Sub OnEndPage(ByVal writer As PdfWriter, ByVal document As Document)
            Dim cb As PdfContentByte = writer.DirectContent

            Dim headerTable As New PdfPTable(2)
            ' A table written with WriteSelectedRows needs an absolute width; for A4 that is 595 -
            ' 36 - 36 = 523 points, split 30/70 between logo and company block.
            headerTable.TotalWidth = document.PageSize.Width - document.LeftMargin - document.RightMargin
            headerTable.SetWidths({30.0F, 70.0F})

            ' ── Columna izquierda: logo ──
            Dim cellIzq As PdfPCell
            ' ScaleToFit keeps the aspect ratio within 110 by 50 points. A missing or unreadable
            ' logo leaves an empty borderless cell, so the header still renders.
            If System.IO.File.Exists(RutaLogo) Then
                Try
                    Dim logo = iTextSharp.text.Image.GetInstance(RutaLogo)
                    logo.ScaleToFit(110, 50)
                    cellIzq = New PdfPCell(logo)
                Catch
                    cellIzq = New PdfPCell(New Phrase(""))
                End Try
            Else
                cellIzq = New PdfPCell(New Phrase(""))
            End If
            cellIzq.Border = PdfPCell.NO_BORDER
            cellIzq.VerticalAlignment = PdfPCell.ALIGN_MIDDLE
            headerTable.AddCell(cellIzq)

            ' ── Columna derecha: bloque de empresa ──
            Dim pEmp As New Phrase()
            ' Name, RUC and address always take a line each; the phone line is added only when
            ' TelEmpresa is not blank.
            pEmp.Add(New Chunk(NomEmpresa & ControlChars.NewLine, _fEmpresa))
            pEmp.Add(New Chunk(RucEmpresa & ControlChars.NewLine, _fEmpresaInfo))
            pEmp.Add(New Chunk(DirEmpresa & ControlChars.NewLine, _fEmpresaInfo))
            If Not String.IsNullOrWhiteSpace(TelEmpresa) Then
                pEmp.Add(New Chunk("Tel.: " & TelEmpresa, _fEmpresaInfo))
            End If
            Dim cellDer As New PdfPCell(pEmp)
            cellDer.Border = PdfPCell.NO_BORDER
            cellDer.HorizontalAlignment = PdfPCell.ALIGN_RIGHT
            cellDer.VerticalAlignment = PdfPCell.ALIGN_MIDDLE
            headerTable.AddCell(cellDer)

            ' Writes every row (0 to -1) with its top-left corner 20 points below the page top, at
            ' y = 842 - 20 = 822 on A4.
            headerTable.WriteSelectedRows(0, -1, document.LeftMargin, document.PageSize.Height - 20, cb)

            ' ── Línea + título a la izquierda + número a la derecha ──
            cb.SetColorStroke(_texto)
            cb.SetLineWidth(1.0F)
            ' The rule sits at 842 - 75 = 767 and the title and number baselines 18 points lower,
            ' at 749, both above the 732 where the 110-point top margin starts the content.
            Dim yLinea As Single = document.PageSize.Height - 75
            cb.MoveTo(document.LeftMargin, yLinea)
            cb.LineTo(document.PageSize.Width - document.RightMargin, yLinea)
            cb.Stroke()

            ColumnText.ShowTextAligned(cb, Element.ALIGN_LEFT,
                New Phrase(Titulo, _fTitulo), document.LeftMargin, yLinea - 18, 0)
            ColumnText.ShowTextAligned(cb, Element.ALIGN_RIGHT,
                New Phrase("N°  " & NumeroDoc, iTextSharp.text.FontFactory.GetFont("Helvetica", 11, _textoSec)),
                document.PageSize.Width - document.RightMargin, yLinea - 18, 0)

            ' ── Pie ──
            Dim yPie As Single = document.BottomMargin - 12
            cb.SetColorStroke(_linea)
            cb.SetLineWidth(0.6F)
            cb.MoveTo(document.LeftMargin, yPie + 18)
            cb.LineTo(document.PageSize.Width - document.RightMargin, yPie + 18)
            cb.Stroke()

            ' Now is read on every page end, so the timestamp is taken when each page closes; a
            ' fixed label follows it.
            ColumnText.ShowTextAligned(cb, Element.ALIGN_LEFT,
                New Phrase("Generado el " & Now.ToString("dd/MM/yyyy HH:mm") & " — RalraLio", _fPie),
                document.LeftMargin, yPie, 0)
            ' Prints only the current page number; no total page count is kept.
            ColumnText.ShowTextAligned(cb, Element.ALIGN_RIGHT,
                New Phrase("Página " & writer.PageNumber, _fPie),
                document.PageSize.Width - document.RightMargin, yPie, 0)
        End Sub
    End Class

End Module
