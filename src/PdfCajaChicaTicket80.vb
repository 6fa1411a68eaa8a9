' Generates a petty-cash settlement ticket as an 80 mm wide PDF and returns its path.
' PdfCajaChicaTicket80Gen first reads the company row, the fund header and its currency, then
' calls CargarAsignaciones and CargarDetalle to build lists of AsigRow and DetRow. Only after all
' reads succeed does it size the page, create the file and add the sections top to bottom. The
' layout helpers share the module-level colors and fonts, so each section draws with the same
' palette.
Imports System.IO
Imports System.ComponentModel
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports MySql.Data.MySqlClient

Module PdfCajaChicaTicket80

    ''' <summary>
    ''' PDF de LIQUIDACIÓN de caja chica en formato ticket 80mm.
    ''' Muestra: datos de la empresa, cabecera, montos, saldo anterior (si lo hay),
    ''' asignaciones, detalle de documentos con validación SUNAT, total y firma.
    ''' Los documentos validados en SUNAT llevan check; el resto se muestra sin él.
    ''' </summary>

    Private ReadOnly _anchoMM80 As Single = 226.77F

    ''' <summary>
    ''' Palette shared by all sections: main text, secondary text, separator rule and an alternate
    ''' row shade.
    ''' </summary>
    Private ReadOnly _texto As New BaseColor(38, 50, 56)
    Private ReadOnly _textoSec As New BaseColor(96, 125, 139)
    Private ReadOnly _linea As New BaseColor(207, 216, 220)
    Private ReadOnly _grisFila As New BaseColor(247, 249, 250)

    ''' <summary>
    ''' Fonts built once from the palette and reused by every helper; only amount values get a font
    ''' built per call, because their color varies.
    ''' </summary>
    Private ReadOnly _fTitulo As Font = FontFactory.GetFont("Helvetica-Bold", 9.5F, _texto)
    Private ReadOnly _fSub As Font = FontFactory.GetFont("Helvetica-Bold", 8.0F, _texto)
    Private ReadOnly _fEmp As Font = FontFactory.GetFont("Helvetica-Bold", 8.5F, _texto)
    Private ReadOnly _fEmpInfo As Font = FontFactory.GetFont("Helvetica", 7.0F, _textoSec)
    Private ReadOnly _fEtiqueta As Font = FontFactory.GetFont("Helvetica-Bold", 6.5F, _textoSec)
    Private ReadOnly _fValor As Font = FontFactory.GetFont("Helvetica", 7.5F, _texto)
    Private ReadOnly _fItemDoc As Font = FontFactory.GetFont("Helvetica-Bold", 7.0F, _texto)
    Private ReadOnly _fItemDesc As Font = FontFactory.GetFont("Helvetica", 6.5F, _textoSec)
    Private ReadOnly _fMonto As Font = FontFactory.GetFont("Helvetica-Bold", 7.5F, _texto)
    Private ReadOnly _fPie As Font = FontFactory.GetFont("Helvetica", 6.0F, _textoSec)

    ''' <summary>
    ''' In ZapfDingbats the character "4" draws a check mark, so this green font turns the "4 "
    ''' chunk in the detail loop into the validation check.
    ''' </summary>
    Private ReadOnly _fCheck As Font = FontFactory.GetFont("ZapfDingbats", 7.0F, New BaseColor(46, 125, 50))

    ''' <summary>
    ''' Returns the full path of the written PDF, named after the company RUC and the four-digit
    ''' fund number, for example "...-CC80-0007.pdf". Throws if the fund header is not found or if
    ''' assignments or detail cannot be read.
    ''' </summary>
    Public Function PdfCajaChicaTicket80Gen(idCaja As Integer) As String
        Dim razonSocial As String = ""
        Dim rucEmpresa As String = ""
        Dim direccionEmpresa As String = ""
        Dim telefonoEmpresa As String = ""
        ' Company columns are read by position from SELECT *, so column 0 is the RUC, 1 the legal
        ' name, 2 and 3 the address parts and 6 the phone. Any count other than exactly one row
        ' leaves all four blank.
        Dim dsEmp As DataSet = BDTools.CargaDS("SELECT * FROM TBL_EMPRESA")
        If dsEmp IsNot Nothing AndAlso dsEmp.Tables(0).Rows.Count = 1 Then
            razonSocial = dsEmp.Tables(0).Rows(0)(1).ToString()
            rucEmpresa = "R.U.C. " & dsEmp.Tables(0).Rows(0)(0).ToString()
            direccionEmpresa = dsEmp.Tables(0).Rows(0)(2).ToString & " " & dsEmp.Tables(0).Rows(0)(3).ToString
            telefonoEmpresa = dsEmp.Tables(0).Rows(0)(6).ToString()
        End If
        If dsEmp IsNot Nothing Then dsEmp.Dispose()

        Dim fechaCaja As Date = Now.Date
        Dim gestor As String = ""
        Dim motivo As String = ""
        Dim estado As Integer = 0
        Dim montoEntregado As Decimal = 0D
        Dim montoGastado As Decimal = 0D
        Dim saldoDevolver As Decimal = 0D
        Dim nombreMoneda As String = "SOLES"
        Dim simboloMoneda As String = "S/"

        ' Any row count other than one, zero or duplicates, aborts before any file is created.
        Dim dsCaja As DataSet = BDTools.CargaDS("SELECT Fecha, id_moneda, Gestor, Motivo, estado, MontoEntregado, MontoGastado, SaldoaDevolver " &
                                                "FROM tbl_cajachicah WHERE id=" & idCaja)
        If dsCaja Is Nothing OrElse dsCaja.Tables(0).Rows.Count <> 1 Then
            Throw New Exception("No se encontró la caja chica #" & idCaja)
        End If
        With dsCaja.Tables(0).Rows(0)
            ' Null columns keep their defaults: today's date, estado 0 and zero amounts.
            If Not IsDBNull(.Item("Fecha")) Then fechaCaja = Convert.ToDateTime(.Item("Fecha"))
            gestor = .Item("Gestor").ToString()
            motivo = .Item("Motivo").ToString()
            If Not IsDBNull(.Item("estado")) Then estado = Convert.ToInt32(.Item("estado"))
            If Not IsDBNull(.Item("MontoEntregado")) Then montoEntregado = Convert.ToDecimal(.Item("MontoEntregado"))
            If Not IsDBNull(.Item("MontoGastado")) Then montoGastado = Convert.ToDecimal(.Item("MontoGastado"))
            If Not IsDBNull(.Item("SaldoaDevolver")) Then saldoDevolver = Convert.ToDecimal(.Item("SaldoaDevolver"))
        End With
        ' id_moneda is read from dsCaja's row here, so dsCaja must stay undisposed until this
        ' query is built. A failed lookup keeps SOLES and S/.
        Dim dsMon As DataSet = BDTools.CargaDS("SELECT descripcion, simbolo FROM tbl_monedas WHERE id=" & dsCaja.Tables(0).Rows(0).Item("id_moneda"))
        If dsMon IsNot Nothing AndAlso dsMon.Tables(0).Rows.Count = 1 Then
            nombreMoneda = dsMon.Tables(0).Rows(0)(0).ToString()
            simboloMoneda = dsMon.Tables(0).Rows(0)(1).ToString()
        End If
        If dsMon IsNot Nothing Then dsMon.Dispose()
        dsCaja.Dispose()

        ' Pads to at least four digits: 7 becomes "0007", while 12345 stays "12345".
        Dim numeroCaja As String = idCaja.ToString().PadLeft(4, "0"c)
        Dim estadoNombre As String = CajaChicaEstados.NombreEstado(estado)

        ' Both loaders run before the directory and file are created, so a read error that
        ' propagates leaves nothing on disk.
        Dim asigs As List(Of AsigRow) = CargarAsignaciones(idCaja, gestor)
        Dim dets As List(Of DetRow) = CargarDetalle(idCaja)

        ' Page height is estimated from content: 300 pt of fixed sections, 20 per assignment, 26
        ' per detail row, plus 80 pt for total and signature. With 2 assignments and 5 documents
        ' that gives 300+40+130+80 = 550 pt.
        Dim altoPt As Single = 300.0F + (asigs.Count * 20.0F) + (dets.Count * 26.0F) + 80.0F
        Dim nombreArchivo As String = Declaraciones.RutaEnviadosCliente & Declaraciones.RucdeEmpresa & "-CC80-" & numeroCaja & ".pdf"
        Dim carpeta As String = Path.GetDirectoryName(nombreArchivo)
        If Not String.IsNullOrEmpty(carpeta) AndAlso Not Directory.Exists(carpeta) Then Directory.CreateDirectory(carpeta)

        ' The width is 80 mm at 72 points per inch (80 × 72 / 25.4 ≈ 226.77 pt). Margins are 6 pt
        ' left and right and 8 pt top and bottom.
        Dim pageSize80 As New Rectangle(_anchoMM80, altoPt)
        Dim doc As New Document(pageSize80, 6, 6, 8, 8)
        Dim fs As New FileStream(nombreArchivo, FileMode.Create)
        PdfWriter.GetInstance(doc, fs)
        doc.Open()

        AgregarParrafoCentrado(doc, razonSocial, _fEmp)
        AgregarParrafoCentrado(doc, rucEmpresa, _fEmpInfo)
        AgregarParrafoCentrado(doc, direccionEmpresa, _fEmpInfo)
        If telefonoEmpresa.Trim.Length > 0 Then AgregarParrafoCentrado(doc, "Tel.: " & telefonoEmpresa, _fEmpInfo)

        Separador(doc)

        AgregarParrafoCentrado(doc, "LIQUIDACIÓN DE CAJA CHICA", _fTitulo)
        AgregarParrafoCentrado(doc, "N° " & numeroCaja, _fSub)

        Separador(doc)

        Dim gridDatos As New PdfPTable(2)
        gridDatos.WidthPercentage = 100
        gridDatos.SetWidths(New Single() {32, 68})
        AgregarFila(gridDatos, "FECHA", fechaCaja.ToString("dd/MM/yyyy"))
        AgregarFila(gridDatos, "MONEDA", nombreMoneda.ToUpper())
        AgregarFila(gridDatos, "GESTOR", gestor.ToUpper())
        AgregarFila(gridDatos, "ESTADO", estadoNombre)
        AgregarFila(gridDatos, "MOTIVO", motivo.ToUpper())
        doc.Add(gridDatos)

        Separador(doc)

        Dim gridMontos As New PdfPTable(2)
        gridMontos.WidthPercentage = 100
        gridMontos.SetWidths(New Single() {55, 45})
        ' Only the saldo line is larger and colored: red when negative, green when zero or
        ' positive.
        AgregarLineaMonto(gridMontos, "ENTREGADO (" & simboloMoneda & ")", montoEntregado, _texto)
        AgregarLineaMonto(gridMontos, "GASTADO (" & simboloMoneda & ")", montoGastado, _texto)
        Dim colorSaldo As BaseColor = If(saldoDevolver < 0D, New BaseColor(183, 28, 28), New BaseColor(46, 125, 50))
        AgregarLineaMonto(gridMontos, "SALDO A DEVOLVER (" & simboloMoneda & ")", saldoDevolver, colorSaldo, True)
        doc.Add(gridMontos)

        ' The assignments block appears only when there is a previous balance or at least one
        ' assignment row.
        If asigs.Count > 0 Then
            Separador(doc)
            AgregarParrafoIzq(doc, "ASIGNACIONES", _fEtiqueta)

            Dim gridAs As New PdfPTable(2)
            gridAs.WidthPercentage = 100
            gridAs.SetWidths(New Single() {65, 35})

            For Each a In asigs
                Dim etiqueta = a.Tipo
                If Not String.IsNullOrEmpty(a.Fecha) Then etiqueta &= "  " & a.Fecha
                Dim frase = New Phrase()
                ' The brown bold font is chosen by exact match with the Tipo string
                ' CargarAsignaciones gives the previous-balance row.
                Dim fntItem As Font = If(a.Tipo = "Saldo anterior", FontFactory.GetFont("Helvetica-Bold", 7.5F, New BaseColor(133, 89, 7)), _fItemDoc)
                ' Label and description share one cell, with vbCrLf as the line break. Alignment 2
                ' on the amount cell is right-aligned.
                frase.Add(New Chunk(etiqueta & vbCrLf, fntItem))
                If Not String.IsNullOrEmpty(a.Descripcion) Then
                    frase.Add(New Chunk(a.Descripcion, _fItemDesc))
                End If
                Dim c1 As New PdfPCell(frase)
                c1.Border = 0 : c1.Padding = 2
                gridAs.AddCell(c1)
                Dim c2 As New PdfPCell(New Phrase(Format(a.Monto, "#,##0.00"), _fMonto))
                c2.Border = 0 : c2.HorizontalAlignment = 2 : c2.Padding = 2
                gridAs.AddCell(c2)
            Next
            doc.Add(gridAs)
        End If

        Separador(doc)
        AgregarParrafoIzq(doc, "DETALLE DE GASTOS", _fEtiqueta)

        ' The printed TOTAL is the sum of the detail rows, not the stored MontoGastado. Amounts of
        ' 10.50 and 4.25 print 14.75. It stays 0.00 when there are no rows.
        Dim totalDetalle As Decimal = 0D
        If dets.Count > 0 Then
            Dim gridDet As New PdfPTable(2)
            gridDet.WidthPercentage = 100
            gridDet.SetWidths(New Single() {65, 35})

            For Each d In dets
                totalDetalle += d.Monto

                Dim frase As New Phrase()
                ' Only rows flagged Validado get the check chunk before the document type and
                ' number.
                If d.Validado Then frase.Add(New Chunk("4 ", _fCheck))
                frase.Add(New Chunk(d.Tipo & " " & d.Documento & vbCrLf, _fItemDoc))

                If Not String.IsNullOrEmpty(d.Proveedor) Then
                    frase.Add(New Chunk(d.Proveedor & vbCrLf, _fItemDesc))
                End If
                ' Operation date and reference go on one line joined by a middle dot; the line is
                ' skipped when both are empty.
                Dim meta As New List(Of String)
                If Not String.IsNullOrEmpty(d.FechaOperacion) Then meta.Add("Fec.Op: " & d.FechaOperacion)
                If Not String.IsNullOrEmpty(d.Referencia) Then meta.Add("Ref: " & d.Referencia)
                If meta.Count > 0 Then
                    frase.Add(New Chunk(String.Join("  ·  ", meta) & vbCrLf, _fItemDesc))
                End If
                If Not String.IsNullOrEmpty(d.Descripcion) Then
                    frase.Add(New Chunk(d.Descripcion, _fItemDesc))
                End If
                Dim c1 As New PdfPCell(frase)
                c1.Border = 0 : c1.Padding = 1 : c1.PaddingBottom = 2
                gridDet.AddCell(c1)
                Dim c2 As New PdfPCell(New Phrase(Format(d.Monto, "#,##0.00"), _fMonto))
                c2.Border = 0 : c2.HorizontalAlignment = 2 : c2.Padding = 1
                gridDet.AddCell(c2)
            Next
            doc.Add(gridDet)
        Else
            ' Reached only when the query returned no rows, since read errors already propagated.
            AgregarParrafoCentrado(doc, "Sin documentos de detalle.", _fItemDesc)
        End If

        Separador(doc)

        Dim gridTot As New PdfPTable(2)
        gridTot.WidthPercentage = 100
        gridTot.SetWidths(New Single() {55, 45})
        Dim ctL As New PdfPCell(New Phrase("TOTAL (" & simboloMoneda & ")", _fSub))
        ctL.Border = 0 : ctL.Padding = 3 : ctL.HorizontalAlignment = 0
        gridTot.AddCell(ctL)
        ' Format uses the current culture's separators with two decimals, so 1234.5 prints as
        ' "1,234.50" under a comma-grouping culture.
        Dim ctV As New PdfPCell(New Phrase(Format(totalDetalle, "#,##0.00"), _fSub))
        ctV.Border = 0 : ctV.Padding = 3 : ctV.HorizontalAlignment = 2
        gridTot.AddCell(ctV)
        doc.Add(gridTot)

        Separador(doc)

        Dim espFirma As New Paragraph(" ")
        espFirma.SpacingAfter = 14
        doc.Add(espFirma)
        AgregarParrafoCentrado(doc, "_____________________________", _fValor)
        AgregarParrafoCentrado(doc, "Rendido por: " & gestor.ToUpper(), _fEtiqueta)

        Dim aire As New Paragraph(" ")
        aire.SpacingAfter = 10
        doc.Add(aire)
        AgregarParrafoCentrado(doc, Now.ToString("dd/MM/yyyy HH:mm") & " — RalraLio", _fPie)

        ' Closing the document writes out the PDF before the underlying stream is disposed;
        ' reversing the order would leave an incomplete file.
        doc.Close()
        fs.Dispose()

        Return nombreArchivo
    End Function

    ''' <summary>
    ''' Draws a horizontal rule as a full-width one-cell table 0.6 pt high filled with the line
    ''' color, with 1 pt spacing above and below.
    ''' </summary>
    Private Sub Separador(ByVal doc As Document)
        Dim t As New PdfPTable(1)
        t.WidthPercentage = 100
        t.SpacingBefore = 1
        t.SpacingAfter = 1
        Dim c As New PdfPCell(New Phrase(" ", _fValor))
        c.FixedHeight = 0.6F
        c.BackgroundColor = _linea
        c.Border = 0
        t.AddCell(c)
        doc.Add(t)
    End Sub

    Private Sub AgregarParrafoCentrado(ByVal doc As Document, ByVal texto As String, ByVal fnt As Font)
        Dim p As New Paragraph(texto, fnt)
        p.Alignment = Element.ALIGN_CENTER
        p.SpacingAfter = 1
        doc.Add(p)
    End Sub

    ''' <summary>
    ''' Left-aligned section caption, with 2 pt spacing above to separate it from the preceding
    ''' rule.
    ''' </summary>
    Private Sub AgregarParrafoIzq(ByVal doc As Document, ByVal texto As String, ByVal fnt As Font)
        Dim p As New Paragraph(texto, fnt)
        p.Alignment = Element.ALIGN_LEFT
        p.SpacingBefore = 2
        p.SpacingAfter = 1
        doc.Add(p)
    End Sub

    ''' <summary>
    ''' Adds one label/value pair as two borderless cells; the caller's table must have two columns
    ''' so each call fills exactly one row.
    ''' </summary>
    Private Sub AgregarFila(ByVal grid As PdfPTable, ByVal etiqueta As String, ByVal valor As String)
        Dim cE As New PdfPCell(New Phrase(etiqueta, _fEtiqueta))
        cE.Border = 0 : cE.Padding = 1
        grid.AddCell(cE)
        Dim cV As New PdfPCell(New Phrase(valor, _fValor))
        cV.Border = 0 : cV.Padding = 1
        grid.AddCell(cV)
    End Sub

    ''' <summary>
    ''' Builds the value font on every call so each amount can take its own color. esBold switches
    ''' the label to the subtitle font and the value from 8.5 to 9.5 pt.
    ''' </summary>
    Private Sub AgregarLineaMonto(ByVal t As PdfPTable, ByVal etiqueta As String, ByVal valor As Decimal, ByVal color As BaseColor, Optional ByVal esBold As Boolean = False)
        Dim fEtq As Font = If(esBold, _fSub, _fEtiqueta)
        Dim fVal As Font = FontFactory.GetFont("Helvetica-Bold", If(esBold, 9.5F, 8.5F), color)
        Dim c1 As New PdfPCell(New Phrase(etiqueta, fEtq))
        c1.Border = 0 : c1.Padding = 2
        t.AddCell(c1)
        Dim c2 As New PdfPCell(New Phrase(Format(valor, "#,##0.00"), fVal))
        c2.Border = 0 : c2.HorizontalAlignment = 2 : c2.Padding = 2
        t.AddCell(c2)
    End Sub

    Private Structure AsigRow
        Public Tipo As String
        Public Fecha As String
        Public Descripcion As String
        Public Monto As Decimal
    End Structure

    ''' <summary>
    ''' Returns the previous-balance row first, if any, then the fund's assignments by date and id.
    ''' Errors from the previous-balance query are swallowed, so that row is omitted. Errors reading
    ''' assignments are rethrown to the caller.
    ''' </summary>
    Private Function CargarAsignaciones(ByVal idCaja As Integer, ByVal gestor As String) As List(Of AsigRow)
        Dim res As New List(Of AsigRow)

        Try
            ' Backslashes and single quotes in the gestor name are doubled so the name stays
            ' inside the quoted MySQL literal.
            If Not String.IsNullOrWhiteSpace(gestor) Then
                Dim safe = gestor.Replace("\", "\\").Replace("'", "''")
                ' Adds up SaldoaDevolver over the same gestor's other funds with estado 3,
                ' excluding the current fund. IFNULL turns an empty sum into 0.
                Dim dsSaldo = BDTools.CargaDS(
                      "SELECT IFNULL(SUM(SaldoaDevolver),0) AS saldo, COUNT(*) AS cuenta " &
                      "FROM tbl_cajachicah WHERE Gestor='" & safe & "' AND estado=3 AND id <> " & idCaja)
                If dsSaldo IsNot Nothing AndAlso dsSaldo.Tables(0).Rows.Count = 1 Then
                    Dim tot = If(IsDBNull(dsSaldo.Tables(0).Rows(0)("saldo")), 0D, Convert.ToDecimal(dsSaldo.Tables(0).Rows(0)("saldo")))
                    Dim cnt = If(IsDBNull(dsSaldo.Tables(0).Rows(0)("cuenta")), 0, Convert.ToInt32(dsSaldo.Tables(0).Rows(0)("cuenta")))
                    ' The row is added when any such fund exists, even if balances cancel out.
                    ' Balances of 50 and -50 give total 0 and count 2, so a 0.00 row "De 2 caja(s)
                    ' cerrada(s)" still prints.
                    If tot <> 0D OrElse cnt > 0 Then
                        res.Add(New AsigRow With {.Tipo = "Saldo anterior", .Fecha = "", .Descripcion = String.Format("De {0} caja(s) cerrada(s)", cnt), .Monto = tot})
                    End If
                End If
            End If
        Catch
        End Try

        Try
            ' Runs before reading tbl_cajachica_asignaciones, so the query only follows it.
            CajaChicaOrigen.AsegurarEsquemaAsignaciones()
            ' Rows linked to another fund (id_cajah not null) get the source fund series appended
            ' to their type, for example "tipo (caja serie)".
            Dim dsA As DataSet = BDTools.CargaDS(
                "SELECT fecha, monto, CASE WHEN id_cajah IS NULL THEN tipo " &
                "ELSE CONCAT(tipo, ' (caja ', caja_serie, ')') END AS tipo, descripcion " &
                "FROM tbl_cajachica_asignaciones WHERE id_caja=" & idCaja & " ORDER BY fecha, id")
            ' A null DataSet is turned into an exception, so a failed read is not mistaken for a
            ' fund with no assignments.
            If dsA Is Nothing Then Throw New Exception("No se pudieron leer las asignaciones de la caja chica #" & idCaja)
            If dsA IsNot Nothing AndAlso dsA.Tables.Count > 0 Then
                For Each r As DataRow In dsA.Tables(0).Rows
                    res.Add(New AsigRow With {
                        .Tipo = If(IsDBNull(r("tipo")), "", r("tipo").ToString),
                        .Fecha = If(IsDBNull(r("fecha")), "", Format(Convert.ToDateTime(r("fecha")), "dd/MM/yy HH:mm")),
                        .Descripcion = If(IsDBNull(r("descripcion")), "", r("descripcion").ToString),
                        .Monto = If(IsDBNull(r("monto")), 0D, Convert.ToDecimal(r("monto")))
                    })
                Next
            End If
        Catch
            Throw
        End Try

        Return res
    End Function

    ''' <summary>
    ''' One expense document as shown in the ticket; dates are already formatted strings and empty
    ''' strings mean the field was null.
    ''' </summary>
    Private Structure DetRow
        Public Tipo As String
        Public Documento As String
        Public Proveedor As String
        Public FechaOperacion As String
        Public Referencia As String
        Public Descripcion As String
        Public Monto As Decimal
        Public Validado As Boolean
    End Structure

    ''' <summary>
    ''' Returns the fund's expense documents with type '00' first, then the rest, each group ordered
    ''' by seq.
    ''' </summary>
    Private Function CargarDetalle(ByVal idCaja As Integer) As List(Of DetRow)
        Dim res As New List(Of DetRow)
        ' Any error here is passed to the caller, and the detail prints as "Sin documentos de
        ' detalle." only when the fund has no rows.
        Try

            ' The type shows the tbl_tipcomp description when a match with facturacion 0 or 1
            ' exists, otherwise the raw tipdoc code. The validado expression yields 1 or 0, or
            ' NULL when estado_sunat is null. Since false sorts before true, ORDER BY (d.tipdoc <>
            ' '00') puts '00' documents first.
            Dim sql As String =
        "SELECT COALESCE(t.Descripcion, d.tipdoc) AS tipo, " &
        "       d.documento, d.proveedor, " &
        "       d.fecha_operacion, d.referencia, " &
        "       d.descripcion, d.monto, " &
        "       (d.estado_sunat IN ('1','3')) AS validado " &
        "  FROM tbl_cajachicad d " &
        "  LEFT JOIN tbl_tipcomp t ON t.id = d.tipdoc AND t.facturacion IN (0,1) " &
        " WHERE d.id=" & idCaja & " ORDER BY (d.tipdoc <> '00'), d.seq"
            Dim ds As DataSet = BDTools.CargaDS(sql)
            ' As with assignments, a null DataSet is turned into an exception so a failed read
            ' never prints as an empty detail.
            If ds Is Nothing Then Throw New Exception("No se pudo leer el detalle de la caja chica #" & idCaja)

            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
                For Each r As DataRow In ds.Tables(0).Rows
                    ' Only a validado value of exactly 1 marks the row validated; NULL or 0 leaves
                    ' it unchecked.
                    res.Add(New DetRow With {
                        .Tipo = If(IsDBNull(r("tipo")), "", r("tipo").ToString),
                        .Documento = If(IsDBNull(r("documento")), "", r("documento").ToString),
                        .Proveedor = If(IsDBNull(r("proveedor")), "", r("proveedor").ToString),
                        .FechaOperacion = If(IsDBNull(r("fecha_operacion")), "", Format(Convert.ToDateTime(r("fecha_operacion")), "dd/MM/yyyy")),
                        .Referencia = If(IsDBNull(r("referencia")), "", r("referencia").ToString),
                        .Descripcion = If(IsDBNull(r("descripcion")), "", r("descripcion").ToString),
                        .Monto = If(IsDBNull(r("monto")), 0D, Convert.ToDecimal(r("monto"))),
                        .Validado = Not IsDBNull(r("validado")) AndAlso Convert.ToInt32(r("validado")) = 1
                    })
                Next
            End If
        Catch
            Throw
        End Try
        Return res
    End Function

End Module
