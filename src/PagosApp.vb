' Lists payment records from the vw_pagosr view in a grid, exports the same query to Excel, and
' prints a landscape PDF summary with one row per sale. FiltroPagos turns the till box, the
' terminal value and the payment-type option into a WHERE clause. The grid search and the Excel
' export both append that clause to the same select. The PDF path opens the shared document, lets
' HeaderReportPDF write the title block and the two-level column headings, and rebuilds the
' vw_pagosf view. It then adds one row per sale and a grand-total row, closes the file and hands
' it to the viewer. The heading's 14 leaf columns and the body table's 14 widths must stay
' aligned, so a column change means editing both methods.
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Public Class PagosApp
    ''' <summary>
    ''' Shared iTextSharp document. btnPDF_Click creates and opens it for each print,
    ''' HeaderReportPDF adds its heading table to it, and btnPDF_Click then adds the body and closes
    ''' it, so HeaderReportPDF only works between those two steps.
    ''' </summary>
    Dim doc As Document
    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        Buscar()
    End Sub
    ''' <summary>
    ''' Builds the WHERE clause for the grid search and the Excel export, joining each active
    ''' condition with AND. Example: till box "5", Lblterminal 3 and optTodos unchecked give " Where
    ''' caja in(5) AND id_terminal in (3)AND id in (1,2)". With the box blank, Lblterminal 0 and
    ''' optTodos checked, it returns an empty string and the select runs unfiltered.
    ''' </summary>
    Private Function FiltroPagos() As String
        Dim sql As String = ""
        ' CInt raises an exception when the box holds text that is not a number, so a non-numeric
        ' till stops the search before any query runs.
        If Len(Trim(TxtCaja.Text)) > 0 Then
            sql = sql & IIf(Len(sql.Trim) > 0, "AND", "") & " caja in(" & CInt(TxtCaja.Text) & ") "
        End If
        ' A terminal value of zero or less adds no condition, so every terminal is included.
        If Lblterminal > 0 Then
            sql = sql & IIf(Len(sql.Trim) > 0, "AND", "") & " id_terminal in (" & Lblterminal & ")"
        End If
        ' With the all-payments option off, only payment ids 1 and 2 are kept; the PDF view sums
        ' these as Efectivo and Transferencia.
        If optTodos.Checked = False Then
            sql = sql & IIf(Len(sql.Trim) > 0, "AND", "") & " id in (1,2)"
        End If
        If Len(Trim(sql)) > 0 Then
            sql = " Where " & sql
        End If
        Return sql
    End Function
    ''' <summary>
    ''' Runs the payment select with the current filter and refills grdDetalle from the first table
    ''' of the result. The grid's column order differs from the select: Fecha (item 11) goes into
    ''' grid column 4, followed by Metodo and the amounts. Grid columns 6, 7 and 8 therefore hold
    ''' Saldo, Dinero and Pago.
    ''' </summary>
    Sub Buscar()
        Dim FiltroBase = FiltroPagos()
        Dim sql As String = ""
        ' Monto is returned under the alias Saldo. Columns are read by position, so the order of
        ' this list decides which value lands in each grid column.
        sql = "select tipdoc,id_terminal,id_venta,Secuencia,Metodo,Monto Saldo,Dinero,Pago,Cambio,Referencia,Simbolo, Fecha from vw_pagosr " & FiltroBase & ""
        Dim ds = New DataSet
        ds = CargaDS(sql)
        ' Clearing first means each search replaces the rows instead of appending to them.
        grdDetalle.Rows.Clear()
        For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
            ' Amounts become strings with at least two integer digits and two decimals, e.g.
            ' 1234.5 becomes "1,234.50" and 5 becomes "05.00". CDate and CDbl raise an exception
            ' if a date or amount comes back null.
            grdDetalle.Rows.Add(ds.Tables(0).Rows(i).Item(0).ToString(), ds.Tables(0).Rows(i).Item(1), ds.Tables(0).Rows(i).Item(2), ds.Tables(0).Rows(i).Item(3), Format(CDate(ds.Tables(0).Rows(i).Item(11)), "dd/MM/yyyy"), ds.Tables(0).Rows(i).Item(4).ToString(), Format(CDbl(ds.Tables(0).Rows(i).Item(5)), "##,#00.00"), Format(CDbl(ds.Tables(0).Rows(i).Item(6)), "##,#00.00"), Format(CDbl(ds.Tables(0).Rows(i).Item(7)), "##,#00.00"), Format(CDbl(ds.Tables(0).Rows(i).Item(8)), "##,#00.00"), ds.Tables(0).Rows(i).Item(9).ToString(), ds.Tables(0).Rows(i).Item(10).ToString())
            ' The export buttons are enabled only when at least one row is added; an empty result
            ' leaves them as they were.
            btnExcel.Enabled = True
            btnPDF.Enabled = True
        Next
        ' Right-aligns the Saldo, Dinero and Pago columns.
        grdDetalle.Columns(6).DefaultCellStyle.Format = "N2"
        grdDetalle.Columns(6).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        grdDetalle.Columns(7).DefaultCellStyle.Format = "N2"
        grdDetalle.Columns(7).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        grdDetalle.Columns(8).DefaultCellStyle.Format = "N2"
        grdDetalle.Columns(8).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
    End Sub

    Private Sub grdDetalle_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles grdDetalle.CellContentClick

    End Sub

    Private Sub grdDetalle_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles grdDetalle.CellEndEdit

    End Sub

    ''' <summary>
    ''' Exports the same select the grid uses, rebuilt from the current filter rather than read from
    ''' the grid. It reflects the controls at click time even if no search was run after they
    ''' changed.
    ''' </summary>
    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click
        Dim sql As String = "select tipdoc,id_terminal,id_venta,Secuencia,Metodo,Monto Saldo,Dinero,Pago,Cambio,Referencia,Simbolo, Fecha from vw_pagosr " & FiltroPagos()

        ' A fresh GUID in the file name gives each export its own file under RutaSunatTempo.
        Dim dest As String = RutaSunatTempo & "\ResumenPagos-" & GenerateGUID() & ".xlsx"
        ExportarDataSet(sql, dest, True)

    End Sub
    ''' <summary>
    ''' Builds the payment summary PDF: opens the document, writes the heading, and rebuilds
    ''' vw_pagosf. It then adds one 14-cell row per sale and an 11-cell total row, closes the file
    ''' and opens it in the viewer. The all-payments option is not read here, so every payment type
    ''' is shown.
    ''' </summary>
    Private Sub btnPDF_Click(sender As Object, e As EventArgs) Handles btnPDF.Click
        Dim guid As String = System.Guid.NewGuid.ToString()

        Dim sPath = Ruta & "\" & guid & ".pdf"
        ' A4 rotated to landscape, with 1-point margins on each side, so the table spans nearly
        ' the whole page.
        doc = New Document(PageSize.A4.Rotate, 1, 1, 1, 1)
        Dim fs As New System.IO.FileStream(sPath, System.IO.FileMode.Create)
        ' The writer is bound to the file stream; the content is written out when doc.Close runs
        ' below, and the stream is released only after that.
        Dim pdfwrite As PdfWriter = PdfWriter.GetInstance(doc, fs)
        doc.Open()
        ' Must follow doc.Open and come before the body table, so the heading is written first.
        HeaderReportPDF()
        ' The view is dropped and recreated on every print, with the till number written into its
        ' WHERE clause. The later selects therefore see only that till; a blank till box keeps every
        ' till, as the grid search does.
        UpdateRegistrosE("DROP VIEW vw_pagosf;")

        ' Defines one row per sale, grouped on terminal, sale and document type, from the sale
        ' header left-joined to its payments. Sales without payments still appear, with every
        ' amount at 0. Each payment column sums pago for one id from 1 to 8. Forma joins the first
        ' reference of each id with spaces, or shows *ANULADO* for state 99. Documento pads the
        ' terminal to 3 digits and the sale to 7, e.g. type 03, terminal 2, sale 15 gives "03
        ' 002-0000015".
        Dim sql As String = "CREATE ALGORITHM = UNDEFINED VIEW vw_pagosf " &
                            "AS SELECT cast(fechahora as date) Fecha,cliente,id_cliente,concat(v.tipdoc,' ',lpad(v.id_terminal,3,'0'),'-',lpad(v.id_venta,7,'0')) Documento,Venta,ifnull((select sum(pago) from vw_pagosr x where id in(1) and x.id_terminal=p.id_terminal and x.id_venta=p.id_venta and x.tipdoc=p.tipdoc),0) Efectivo,ifnull((select sum(pago) from vw_pagosr x where id in(2) and x.id_terminal=p.id_terminal and x.id_venta=p.id_venta and x.tipdoc=p.tipdoc),0) Transferencia,ifnull((select sum(pago) from vw_pagosr x where id in(3) and x.id_terminal=p.id_terminal and x.id_venta=p.id_venta and x.tipdoc=p.tipdoc),0) Visad,ifnull((select sum(pago) from vw_pagosr x where id in(4) and x.id_terminal=p.id_terminal and x.id_venta=p.id_venta and x.tipdoc=p.tipdoc),0) Visac,ifnull((select sum(pago) from vw_pagosr x where id in(5) and x.id_terminal=p.id_terminal and x.id_venta=p.id_venta and x.tipdoc=p.tipdoc),0) Masterd,ifnull((select sum(pago) from vw_pagosr x where id in(6) and x.id_terminal=p.id_terminal and x.id_venta=p.id_venta and x.tipdoc=p.tipdoc),0) Masterc,ifnull((select sum(pago) from vw_pagosr x where id in(7) and x.id_terminal=p.id_terminal and x.id_venta=p.id_venta and x.tipdoc=p.tipdoc),0) diners,ifnull((select sum(pago) from vw_pagosr x where id in(8) and x.id_terminal=p.id_terminal and x.id_venta=p.id_venta and x.tipdoc=p.tipdoc),0) amex,CASE WHEN ESTADO=99 THEN '*ANULADO*' ELSE concat(ifnull((select referencia from vw_pagosr x where id in(1) and x.id_terminal=p.id_terminal and x.id_venta=p.id_venta and x.tipdoc=p.tipdoc limit 1),''),' '," &
                            "ifnull((select referencia from vw_pagosr x where id in(2) and x.id_terminal=p.id_terminal and x.id_venta=p.id_venta and x.tipdoc=p.tipdoc limit 1),''),' '," &
                            "ifnull((select referencia from vw_pagosr x where id in(3) and x.id_terminal=p.id_terminal and x.id_venta=p.id_venta and x.tipdoc=p.tipdoc limit 1),''),' '," &
                            "ifnull((select referencia from vw_pagosr x where id in(4) and x.id_terminal=p.id_terminal and x.id_venta=p.id_venta and x.tipdoc=p.tipdoc limit 1),''),' '," &
                            "ifnull((select referencia from vw_pagosr x where id in(5) and x.id_terminal=p.id_terminal and x.id_venta=p.id_venta and x.tipdoc=p.tipdoc limit 1),'')," &
                            "' ' ," &
                            "ifnull((select referencia from vw_pagosr x where id in(6) and x.id_terminal=p.id_terminal and x.id_venta=p.id_venta and x.tipdoc=p.tipdoc limit 1),'')," &
                            "' '," &
                            "ifnull((select referencia from vw_pagosr x where id in(7) and x.id_terminal=p.id_terminal and x.id_venta=p.id_venta and x.tipdoc=p.tipdoc limit 1),'')," &
                            "' '," &
                            "ifnull((select referencia from vw_pagosr x where id in(8) and x.id_terminal=p.id_terminal and x.id_venta=p.id_venta and x.tipdoc=p.tipdoc limit 1),'')" &
                            " )END forma, V.ID_TERMINAL Serie, id_caja Caja FROM (TBL_VENTAH v LEFT JOIN tbl_pagos p on v.id_terminal=p.id_terminal and v.id_venta=p.id_venta and v.tipdoc=p.tipdoc)" &
                            If(Len(Trim(TxtCaja.Text)) > 0, " where id_caja=" & CInt(TxtCaja.Text), "") &
                            " group by v.id_terminal,v.id_venta, v.tipdoc " &
                            " order by v.tipdoc, v.id_terminal,v.id_venta"
        ' The view must exist before the two selects below read from it.
        UpdateRegistrosS(sql)
        ' Widths 11, 40, 13, 15, 15 and then nine of 15 match the heading table's 11, 40, 13, 15,
        ' 15, 30 and 105, since 30 is two columns of 15 and 105 is seven. Changing a width here or
        ' in HeaderReportPDF misaligns the columns.
        Dim tblHeader As PdfPTable = New PdfPTable(14)
        tblHeader.SetWidths(New Single() {11, 40, 13, 15, 15, 15, 15, 15, 15, 15, 15, 15, 15, 15})
        tblHeader.WidthPercentage = 100
        tblHeader.SpacingAfter = 0

        ' Filters vw_pagosf by its own aliases Caja and Serie, not by vw_pagosr's column names;
        ' the till condition repeats the one already written into the view.
        Dim filtro = ""

        If Len(Trim(TxtCaja.Text)) > 0 Then
            filtro = filtro & IIf(Len(filtro.Trim) > 0, "AND", "") & " caja in(" & CInt(TxtCaja.Text) & ") "
        End If
        If Lblterminal > 0 Then
            filtro = filtro & IIf(Len(filtro.Trim) > 0, "AND", "") & " serie in (" & Lblterminal & ")"
        End If
        If Len(Trim(filtro)) > 0 Then
            filtro = " Where " & filtro
        End If



        Dim dsC As New DataSet
        ' The 14 selected columns fill exactly one table row per sale; adding or removing one
        ' shifts every following row.
        dsC = CargaDS("select Fecha,cliente,id_cliente,Documento,Venta,Efectivo,transferencia,Visad,Visac,masterd,Masterc,diners,amex,Forma from vw_pagosf " & filtro)
        Dim cellHeader As PdfPCell
        If dsC.Tables(0).Rows.Count > 0 Then
            For Each row In dsC.Tables(0).Rows
                For Each col In dsC.Tables(0).Columns
                    ' The format is chosen by the runtime type of the value, not by column name:
                    ' strings left-aligned, decimals right-aligned, dates as dd/MM/yyyy.
                    Select Case row(col).GetType.Name
                        Case "String"
                            cellHeader = New PdfPCell(New Phrase(row(col).ToString().Trim(), FontBody))
                            cellHeader.HorizontalAlignment = 0
                        Case "Decimal"
                            ' For a voided sale the amounts print blank, while its Forma cell
                            ' still shows *ANULADO*.
                            If row("Forma").ToString = "*ANULADO*" Then
                                cellHeader = New PdfPCell(New Phrase("", FontBody))
                            Else
                                ' A zero amount, including a payment type the sale never used,
                                ' prints as "-" instead of "00.00".
                                If row(col) = 0 Then
                                    cellHeader = New PdfPCell(New Phrase("-", FontBody))
                                Else
                                    cellHeader = New PdfPCell(New Phrase(Format(row(col), "##,#00.00"), FontBody))
                                End If
                                cellHeader.HorizontalAlignment = 2
                            End If
                        Case "DateTime"
                            cellHeader = New PdfPCell(New Phrase(Format(row(col), "dd/MM/yyyy"), FontBody))
                            cellHeader.HorizontalAlignment = 0

                    End Select
                    tblHeader.AddCell(cellHeader)
                Next
            Next
        End If
        dsC.Dispose()

        'Hacemos la parte de los totales

        Dim dsR As New DataSet
        ' With no GROUP BY this returns a single row of 11 columns. The sums cover every row of
        ' the view, including voided sales whose amounts print blank above. Total adds the eight
        ' payment columns, so it can differ from Venta.
        dsR = CargaDS("select 'TOTAL GENERAL' Resumen,SUM(Venta) Venta,sum(Efectivo) Efectivo, sum(transferencia) transferencia,Sum(Visad) Visad,Sum(Visac) Visac,Sum(Masterd) Masterd,Sum(Masterc) Masterc,sum(diners)dinners,sum(amex) amex, SUM(efectivo+transferencia+visad+visac+masterd+masterc+diners+amex) Total from vw_pagosf " & filtro)

        Dim celltotales As PdfPCell
        If dsR.Tables(0).Rows.Count > 0 Then
            For Each row In dsR.Tables(0).Rows
                For Each col In dsR.Tables(0).Columns
                    Select Case row(col).GetType.Name
                        Case "String"
                            celltotales = New PdfPCell(New Phrase(row(col).ToString, FontDocument))
                            celltotales.HorizontalAlignment = 0
                        Case "Decimal"
                            celltotales = New PdfPCell(New Phrase(Format(row(col), "##,#00.00"), FontDocument))
                            celltotales.HorizontalAlignment = 2
                        Case "DateTime"
                            celltotales = New PdfPCell(New Phrase(Format(row(col), "dd/MM/yyyy"), FontDocument))
                            celltotales.HorizontalAlignment = 0
                    End Select
                    celltotales.BackgroundColor = TabelHeaderBackGroundColor
                    ' Resumen spans 4 columns, Fecha to Documento, so 4 plus the 10 amount cells
                    ' fill the 14 columns. Venta falls under IMPORTE, the eight payment sums under
                    ' their headings and Total under REFERENCIA.
                    If col.ToString = "Resumen" Then celltotales.Colspan = 4

                    tblHeader.AddCell(celltotales)
                Next
            Next
        End If
        dsC.Dispose()



        ' The whole body goes in as one table, after the heading HeaderReportPDF already added.
        doc.Add(tblHeader)
        doc.Close()
        fs.Dispose()
        ' The viewer opens the file by path, so the document must be closed and its stream
        ' released first.
        FormReportPDFViewer.MostrarPDF(sPath, "Reporte de pagos", Main.DockPanel)
    End Sub
    ''' <summary>
    ''' Escribe el encabezado de los reportes
    ''' </summary>
    Private Sub HeaderReportPDF()
        ' Seven columns. Each label row is one label cell plus a value cell spanning 6. The last
        ' heading row holds five labels, then two nested tables in columns 6 and 7 with widths 30
        ' and 105.
        Dim tblHeader As PdfPTable = New PdfPTable(7)
        tblHeader.SetWidths(New Single() {11, 40, 13, 15, 15, 30, 105})
        tblHeader.WidthPercentage = 100

        'Título
        Dim cellHeader As PdfPCell = New PdfPCell(New Phrase("CONTROL DE COBRANZAS", FontTitle))
        cellHeader.Colspan = 7
        cellHeader.Border = 0
        cellHeader.HorizontalAlignment = 1
        tblHeader.AddCell(cellHeader)
        'Caja y fecha
        cellHeader = New PdfPCell(New Phrase("CAJA Nro.", FontDocument))

        cellHeader.Border = 0
        cellHeader.HorizontalAlignment = 0
        tblHeader.AddCell(cellHeader)
        '
        cellHeader = New PdfPCell(New Phrase(TxtCaja.Text.PadLeft(2, "0"c), FontDocument))
        cellHeader.Colspan = 6
        cellHeader.Border = 0
        cellHeader.HorizontalAlignment = 0
        tblHeader.AddCell(cellHeader)
        'Rango
        cellHeader = New PdfPCell(New Phrase("RANGO", FontDocument))

        cellHeader.Border = 0
        cellHeader.HorizontalAlignment = 0
        tblHeader.AddCell(cellHeader)
        '
        Dim ds1 = New DataSet
        ' Kept as the range text when the date lookup finds no data.
        Dim rango = "No se han encontrado datos con los parametros indicados"
        ' MIN and MAX always return one row, holding nulls when nothing matches. The IsDBNull
        ' check is what detects "no data". Terminal 0 covers every terminal, as in the grid search.
        ds1 = CargaDS("SELECT min(Fecha) Minima, Max(Fecha) Maxima FROM vw_pagosr WHERE " & If(Len(Trim(TxtCaja.Text)) > 0, "caja=" & CInt(TxtCaja.Text) & " and ", "") & If(Lblterminal > 0, "id_terminal in (" & Lblterminal & ")", "1=1"))
        If ds1.Tables(0).Rows.Count = 1 AndAlso Not IsDBNull(ds1.Tables(0).Rows(0).Item(0)) Then
            ' Dates here use dd-MM-yyyy, while the grid and the table body use dd/MM/yyyy.
            rango = "Desde el " & Format(CDate(ds1.Tables(0).Rows(0).Item(0)), "dd-MM-yyyy") & " al " & Format(CDate(ds1.Tables(0).Rows(0).Item(1)), "dd-MM-yyyy")
        End If
        ds1.Dispose()
        cellHeader = New PdfPCell(New Phrase(rango, FontDocument))
        cellHeader.Colspan = 6
        cellHeader.Border = 0
        cellHeader.HorizontalAlignment = 0
        tblHeader.AddCell(cellHeader)
        'TIENDA
        Dim Tienda As String = BuscarDato("SELECT IFNULL((SELECT CONCAT(lpad(id,3,'0'),' - ', DESCRIPCION) Tienda FROM tbl_terminales where id=" & Lblterminal & " and tipdoc='03'),'')", 0)
        cellHeader = New PdfPCell(New Phrase("TIENDA", FontDocument))
        cellHeader.Border = 0
        cellHeader.HorizontalAlignment = 0
        tblHeader.AddCell(cellHeader)
        '
        cellHeader = New PdfPCell(New Phrase(Tienda, FontDocument))
        cellHeader.Colspan = 6
        cellHeader.Border = 0
        cellHeader.HorizontalAlignment = 0
        tblHeader.AddCell(cellHeader)
        'Fila 1
        cellHeader = New PdfPCell(New Phrase("FECHA", FontDocument))
        cellHeader.BackgroundColor = TabelHeaderBackGroundColor
        cellHeader.HorizontalAlignment = 1
        tblHeader.AddCell(cellHeader)

        cellHeader = New PdfPCell(New Phrase("CLIENTE", FontDocument))
        cellHeader.BackgroundColor = TabelHeaderBackGroundColor
        cellHeader.HorizontalAlignment = 1
        tblHeader.AddCell(cellHeader)

        cellHeader = New PdfPCell(New Phrase("DNI / RUC", FontDocument))
        cellHeader.BackgroundColor = TabelHeaderBackGroundColor
        cellHeader.HorizontalAlignment = 1
        tblHeader.AddCell(cellHeader)

        cellHeader = New PdfPCell(New Phrase("DOCUMENTO", FontDocument))
        cellHeader.BackgroundColor = TabelHeaderBackGroundColor
        cellHeader.HorizontalAlignment = 1
        tblHeader.AddCell(cellHeader)

        cellHeader = New PdfPCell(New Phrase("IMPORTE", FontDocument))
        cellHeader.BackgroundColor = TabelHeaderBackGroundColor
        cellHeader.HorizontalAlignment = 1
        tblHeader.AddCell(cellHeader)

        ' Nested two-column table: a spanning OPERACIONES EN BANCOS title over EFECTIVO and
        ' TRANSFER. It sits as one cell in heading column 6, so its labels line up with body
        ' columns 6 and 7.
        Dim tblDetDoc As PdfPTable = New PdfPTable(2)
        tblDetDoc.SetWidths(New Single() {15, 15})
        tblDetDoc.WidthPercentage = 100
        tblDetDoc.SpacingAfter = 0

        Dim Detcell As PdfPCell = New PdfPCell(New Phrase("OPERACIONES EN BANCOS", FontDocument))
        Detcell.Colspan = 2
        Detcell.BackgroundColor = TabelHeaderBackGroundColor
        Detcell.HorizontalAlignment = 1
        tblDetDoc.AddCell(Detcell)

        Detcell = New PdfPCell(New Phrase("EFECTIVO", FontDocument))
        Detcell.BackgroundColor = TabelHeaderBackGroundColor
        Detcell.HorizontalAlignment = 1
        tblDetDoc.AddCell(Detcell)

        Detcell = New PdfPCell(New Phrase("TRANSFER.", FontDocument))
        Detcell.BackgroundColor = TabelHeaderBackGroundColor
        Detcell.HorizontalAlignment = 1
        tblDetDoc.AddCell(Detcell)

        tblHeader.AddCell(tblDetDoc)

        ' Seven-column nested table with its own spanning title over six card labels and
        ' REFERENCIA. It sits in heading column 7, above body columns 8 to 14, which end with the
        ' Forma references.
        Dim tblDetTarj As PdfPTable = New PdfPTable(7)
        tblDetTarj.SetWidths(New Single() {15, 15, 15, 15, 15, 15, 15})
        tblDetTarj.WidthPercentage = 100
        tblDetTarj.SpacingAfter = 0

        Dim DetcellTarj As PdfPCell = New PdfPCell(New Phrase("TARJETAS DE CRÉDITO", FontDocument))
        DetcellTarj.BackgroundColor = TabelHeaderBackGroundColor
        DetcellTarj.Colspan = 7
        DetcellTarj.HorizontalAlignment = 1
        tblDetTarj.AddCell(DetcellTarj)

        DetcellTarj = New PdfPCell(New Phrase("VISA DÉB.", FontDocument))
        DetcellTarj.BackgroundColor = TabelHeaderBackGroundColor
        DetcellTarj.HorizontalAlignment = 1
        tblDetTarj.AddCell(DetcellTarj)

        DetcellTarj = New PdfPCell(New Phrase("VISA CRÉD.", FontDocument))
        DetcellTarj.BackgroundColor = TabelHeaderBackGroundColor
        DetcellTarj.HorizontalAlignment = 1
        tblDetTarj.AddCell(DetcellTarj)

        DetcellTarj = New PdfPCell(New Phrase("MASTER DÉB.", FontDocument))
        DetcellTarj.BackgroundColor = TabelHeaderBackGroundColor
        DetcellTarj.HorizontalAlignment = 1
        tblDetTarj.AddCell(DetcellTarj)

        DetcellTarj = New PdfPCell(New Phrase("MASTER CRED.", FontDocument))
        DetcellTarj.BackgroundColor = TabelHeaderBackGroundColor
        DetcellTarj.HorizontalAlignment = 1
        tblDetTarj.AddCell(DetcellTarj)

        'Diners, American
        DetcellTarj = New PdfPCell(New Phrase("DINERS", FontDocument))
        DetcellTarj.BackgroundColor = TabelHeaderBackGroundColor
        DetcellTarj.HorizontalAlignment = 1
        tblDetTarj.AddCell(DetcellTarj)

        DetcellTarj = New PdfPCell(New Phrase("AMERICAN", FontDocument))
        DetcellTarj.BackgroundColor = TabelHeaderBackGroundColor
        DetcellTarj.HorizontalAlignment = 1
        tblDetTarj.AddCell(DetcellTarj)
        DetcellTarj = New PdfPCell(New Phrase("REFERENCIA", FontDocument))
        DetcellTarj.BackgroundColor = TabelHeaderBackGroundColor
        DetcellTarj.HorizontalAlignment = 1
        tblDetTarj.AddCell(DetcellTarj)
        tblHeader.AddCell(tblDetTarj)

        ' The heading table is added once, ahead of the body table.
        doc.Add(tblHeader)
    End Sub
End Class
