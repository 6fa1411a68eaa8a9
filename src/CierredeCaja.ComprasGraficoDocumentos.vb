' Adds sections to a cash-close PDF built with iTextSharp and fills a six-month sales chart. Three
' sections each run their own SQL and draw a table: purchases paid outside petty cash, a summary
' of issued documents, and an audit of voided documents. The chart path is split into three steps
' that must run in order. PrepararDatosParaGraficoCorregido rebuilds the shared table tbl_tempbr.
' ConfigurarGraficoCorregido recreates the series on Ch. CargarDatosEnGraficoCorregido then reads
' tbl_tempbr into those series by name.
Imports iTextSharp.text.pdf
Imports iTextSharp.text

Partial Public Class CierredeCaja

    ''' <summary>
    ''' Draws nothing when the query fails or returns no rows, so the section appears only when
    ''' there is something to show. Any other error is logged and the rest of the report goes on.
    ''' Headings already added to doc stay in place.
    ''' </summary>
    Private Sub AgregarComprasFueraCajaChica(ByRef doc As Document, idCaja As Integer, _
                                             periodo As String, fechaCaja As Date)
        ' Compras del SIRE pagadas fuera de caja chica en el periodo.
        Try
            ' This light grey is the background of the header row and of the TOTAL row.
            Dim gris As New iTextSharp.text.BaseColor(245, 246, 248)
            Dim fTit As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("Helvetica-Bold", 10)
            Dim fCab As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("Helvetica-Bold", 8)
            Dim fFil As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("Helvetica", 8)
            Dim fTot As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("Helvetica-Bold", 8)
            ' «Compra diferida» = el comprobante SUNAT NO fue pagado por caja chica
            ' (no existe un registro CCH con su mismo documento).
            Dim condDiferida As String = "NOT EXISTS (SELECT 1 FROM tbl_cajachicad cd " & _
                "WHERE CONCAT(UPPER(TRIM(SUBSTRING_INDEX(cd.documento,'-',1))),'-'," & _
                "CAST(SUBSTRING_INDEX(cd.documento,'-',-1) AS UNSIGNED)) = " & _
                "CONCAT(UPPER(TRIM(sp.serie_cdp)),'-',CAST(sp.nro_cp_inicial AS UNSIGNED)))"
            Dim ds As DataSet
            Try
                ' fecha_emision is stored as dd/mm/yyyy text and is reformatted to yyyy-mm before
                ' it is compared with periodo, so the caller must pass periodo in that form. The
                ' NOT EXISTS compares both sides after upper-casing and trimming the series and
                ' casting the number to an unsigned integer, which drops leading zeros. For
                ' example, " f001-00045" in cajachicad and serie F001 with number 45 both become
                ' F001-45 and match. Blank provider names become '(sin razón)'. Rows come largest
                ' first, so any cut keeps the biggest amounts.
                ds = BDTools.CargaDS("SELECT IFNULL(NULLIF(TRIM(sp.razon_social_proveedor),''),'(sin razón)') prov, " & _
                             "CONCAT(IFNULL(sp.serie_cdp,''),'-',sp.nro_cp_inicial) doc, " & _
                             "ROUND(sp.total_cp,2) monto " & _
                             "FROM tbl_sire_propuesta_compras sp " & _
                             String.Format("WHERE sp.est_comp='1' AND " & _
                                           "DATE_FORMAT(STR_TO_DATE(sp.fecha_emision,'%d/%m/%Y'),'%Y-%m')='{0}' AND ", periodo) & _
                             condDiferida & _
                             " ORDER BY sp.total_cp DESC")
            Catch
                ' A failed query drops the section without calling RegistrarError, unlike the
                ' outer Catch.
                Exit Sub
            End Try
            ' With no rows, neither the heading nor the table is added.
            If ds Is Nothing OrElse ds.Tables(0).Rows.Count = 0 Then Exit Sub

            ' The total runs over every row, not only the ones drawn later, so the TOTAL row still
            ' covers the rows left out. Val reads the leading numeric part of the text.
            Dim total As Double = 0
            For Each r As DataRow In ds.Tables(0).Rows
                total += Val(Convert.ToString(r("monto")))
            Next

            ' The heading month comes from fechaCaja while the rows are filtered by periodo, so
            ' the two must refer to the same month.
            doc.Add(New Paragraph(String.Format( _
                "Adiciones — compras en SIRE fuera de caja chica ({0:MMMM yyyy})", fechaCaja), _
                fTit) With {.SpacingBefore = 6, .SpacingAfter = 3})
            doc.Add(New Paragraph( _
                "Comprobantes del registro de compras SUNAT (SIRE) que NO pasaron por " & _
                "caja chica —pagados por banco, transferencia o crédito—. Son costos " & _
                "adicionales a lo que manejó el cajero.", _
                iTextSharp.text.FontFactory.GetFont("Helvetica-Oblique", 7, iTextSharp.text.BaseColor.GRAY)) _
                With {.SpacingAfter = 3})

            Dim t As New PdfPTable(3)
            t.WidthPercentage = 100
            ' These relative widths split the page 58/22/20 between provider, document and amount.
            t.SetWidths(New Single() {58, 22, 20})
            CeldaAnalisis(t, "Proveedor", fCab, gris, 0)
            CeldaAnalisis(t, "Documento", fCab, gris, 0)
            CeldaAnalisis(t, "Monto", fCab, gris, 2)

            ' With 15 rows, 12 are drawn, then a row reading "… y 3 comprobante(s) más", and the
            ' TOTAL row still says 15.
            Dim maxFilas As Integer = 12 ' recorte prudencial para que no desborde la hoja
            Dim pintadas As Integer = 0
            For Each r As DataRow In ds.Tables(0).Rows
                If pintadas >= maxFilas Then Exit For
                CeldaAnalisis(t, Convert.ToString(r("prov")), fFil, Nothing, 0)
                CeldaAnalisis(t, Convert.ToString(r("doc")), fFil, Nothing, 0)
                CeldaAnalisis(t, String.Format("S/ {0:N2}", Val(Convert.ToString(r("monto")))), fFil, Nothing, 2)
                pintadas += 1
            Next
            If ds.Tables(0).Rows.Count > maxFilas Then
                ' The two empty cells that follow fill out the three-column row so the TOTAL row
                ' starts in the first column.
                CeldaAnalisis(t, String.Format("… y {0} comprobante(s) más", ds.Tables(0).Rows.Count - maxFilas), _
                              iTextSharp.text.FontFactory.GetFont("Helvetica-Oblique", 8, iTextSharp.text.BaseColor.GRAY), Nothing, 0)
                CeldaAnalisis(t, "", fFil, Nothing, 0)
                CeldaAnalisis(t, "", fFil, Nothing, 2)
            End If
            ' The count here is all rows returned, not the number drawn.
            CeldaAnalisis(t, String.Format("TOTAL {0} comprobante(s) fuera de caja chica", ds.Tables(0).Rows.Count), fTot, gris, 0)
            CeldaAnalisis(t, "", fTot, gris, 0)
            CeldaAnalisis(t, String.Format("S/ {0:N2}", total), fTot, gris, 2)
            t.SpacingAfter = 8
            doc.Add(t)
        Catch ex As Exception
            RegistrarError("AgregarComprasFueraCajaChica", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Adds exactly two cells, so rows stay paired only in a table whose column count is even.
    ''' Passing Nothing for bg keeps the default cell background.
    ''' </summary>
    Private Sub AgregarFilaKpiMes(ByRef t As PdfPTable, etiqueta As String, valor As String, _
                                  fuente As iTextSharp.text.Font, bg As iTextSharp.text.BaseColor)
        ' Fila compacta sin borde (etiqueta a la izquierda, valor a la derecha).
        Dim c1 As New PdfPCell(New Phrase(etiqueta, fuente))
        c1.Border = 0 : c1.PaddingTop = 3 : c1.PaddingBottom = 3 : c1.PaddingLeft = 6
        c1.HorizontalAlignment = Element.ALIGN_LEFT
        If bg IsNot Nothing Then c1.BackgroundColor = bg
        t.AddCell(c1)
        Dim c2 As New PdfPCell(New Phrase(valor, fuente))
        c2.Border = 0 : c2.PaddingTop = 3 : c2.PaddingBottom = 3 : c2.PaddingRight = 6
        c2.HorizontalAlignment = Element.ALIGN_RIGHT
        If bg IsNot Nothing Then c2.BackgroundColor = bg
        t.AddCell(c2)
    End Sub

    ''' <summary>
    ''' Fills tbl_tempbr with monthly totals of three kinds, VBruta, Gastos and VNeta, each keyed by
    ''' MesNum in yyyy-MM form. Before that it also marks pedidos with total 0 and estado up to 2 as
    ''' estado 99. The table is truncated first, so each call replaces whatever an earlier call left
    ''' there.
    ''' </summary>
    Private Sub PrepararDatosParaGraficoCorregido(idCaja As Integer, fechaCaja As Date)
        ' Sales and cash rows are limited to ids up to idCaja and to dates from fechaCaja minus
        ' six months, so up to seven calendar months can show. Gastos joins cash egress movements,
        ' filtered by the CajaSigno and CajaChicaOrigen helpers, with petty-cash lines from
        ' fechaCaja's month only. VBruta leaves out voided sales and clients whose id_condpago is
        ' above 1.
        Try
            ' Limpiar pedidos vacíos
            BDTools.UpdateRegistrosS("update tbl_pedidoh set estado=99 where total=0 and estado<=2")

            ' Limpiar tabla temporal
            BDTools.UpdateRegistrosS("truncate tbl_tempbr")

            ' Insertar ventas brutas
            BDTools.UpdateRegistrosS(String.Format("
                insert into tbl_tempbr 
                select 'VBruta' Tipo, Ejercicio, concat(Ejercicio,' ', Mes) Periodo, Sum(Venta) venta, MesNum 
                from (
                    SELECT year(fechahora) Ejercicio, Ucase(Left(monthname(fechahora),3)) Mes, Venta, 
                           concat(year(fechahora),'-',lpad(Month(FechaHora),2,'0')) MesNum 
                    FROM Tbl_ventah 
                    where id_cliente not in(select ruc from tbl_clientes where id_condpago>1) 
                        and estado<>99 
                        and id_caja<={0} 
                        and cast(fechahora as date) >= DATE_ADD('{1:yyyy-MM-dd}', INTERVAL -6 Month)
                ) t 
                group by Ejercicio, MesNum", idCaja, fechaCaja))

            ' Insertar gastos
            BDTools.UpdateRegistrosS(String.Format("
                insert into tbl_tempbr 
                select 'Gastos' Tipo, Ejercicio, concat(Ejercicio,' ', Mes) Periodo, Sum(Venta) venta, MesNum 
                from (
                    SELECT year(Fecha) Ejercicio, Ucase(Left(monthname(Fecha),3)) Mes, monto Venta, 
                           concat(year(Fecha),'-',lpad(Month(Fecha),2,'0')) MesNum 
                    FROM ((tbl_cajah c inner join tbl_cajad d on c.id=d.id)
                         inner join tbl_metodos m on d.id_medio=m.id)
                    where {0} {1}
                        and c.id<={2}
                        and cast(Fecha as date) >= DATE_ADD('{3:yyyy-MM-dd}', INTERVAL -6 Month) 
                    
                    union all 
                    
                    SELECT year(Fecha) Ejercicio, Ucase(Left(monthname(Fecha),3)) Mes, monto Venta, 
                           concat(year(Fecha),'-',lpad(Month(Fecha),2,'0')) MesNum 
                    FROM (tbl_cajachicah h INNER JOIN tbl_cajachicad d ON h.id=d.id) 
                    WHERE year(fecha)=year('{4:yyyy-MM-dd}') 
                        AND MONTH(fecha)=month('{5:yyyy-MM-dd}')
                ) t 
                group by Ejercicio, MesNum", _
                    CajaSigno.EsEgreso("m"), CajaChicaOrigen.ExcluirEntregas("m"), idCaja, fechaCaja, fechaCaja, fechaCaja))

            ' Insertar ventas netas
            BDTools.UpdateRegistrosS(String.Format("
                insert into tbl_tempbr 
                select 'VNeta' Tipo, Ejercicio, concat(Ejercicio,' ', Mes) Periodo, Sum(Venta) venta, MesNum 
                from (
                    SELECT year(Fecha) Ejercicio, Ucase(Left(monthname(Fecha),3)) Mes, Total Venta, 
                           concat(year(Fecha),'-',lpad(Month(Fecha),2,'0')) MesNum 
                    FROM tbl_cajah 
                    where id<={0} 
                        and cast(Fecha as date) >= DATE_ADD('{1:yyyy-MM-dd}', INTERVAL -6 Month)
                ) t 
                group by Ejercicio, MesNum", idCaja, fechaCaja))

            ' Completar meses faltantes
            BDTools.UpdateRegistrosS("insert into tbl_tempbr Select 'VBruta' Tipo, Ejercicio, Periodo, 0, MesNum from tbl_tempbr where tipo='VNeta' and mesnum not in(select mesnum from tbl_tempbr where tipo='VBruta')")
            ' Fills in months with 0 so every series has the same months. First VBruta takes the
            ' months present in VNeta, then Gastos takes the months present in VBruta. The order
            ' matters, because the second insert also picks up the months the first one added.
            BDTools.UpdateRegistrosS("insert into tbl_tempbr Select 'Gastos' Tipo, Ejercicio, Periodo, 0, MesNum from tbl_tempbr where tipo='VBruta' and mesnum not in(select mesnum from tbl_tempbr where tipo='Gastos')")

        Catch ex As Exception
            ' The wrapper keeps only the inner message text.
            Throw New Exception("Error al preparar datos para gráfico: " & ex.Message)
        End Try
    End Sub

    ' Método corregido para configurar el gráfico
    Private Sub ConfigurarGraficoCorregido()
        ' Limpiar series existentes
        Ch.Series.Clear()
        ' Clearing the titles makes Titles(0) below refer to the title added next.
        Ch.Titles.Clear()

        ' Configurar título
        Dim titulo As System.Windows.Forms.DataVisualization.Charting.Title = Ch.Titles.Add("COMPARATIVO")
        ' "COMPARATIVO" is only the title's name, and the displayed text is set here.
        titulo.Text = "COMPORTAMIENTO DE LAS VENTAS EN LOS ULTIMOS 6 MESES"
        Ch.Titles(0).Alignment = System.Drawing.ContentAlignment.TopCenter

        ' Configurar ejes
        Ch.ChartAreas(0).AxisY.LabelStyle.Enabled = True
        Ch.ChartAreas(0).AxisX.LabelStyle.Enabled = True
        Ch.ChartAreas(0).AxisX.LabelStyle.Font = New System.Drawing.Font("Verdana", 10.0!)
        Ch.ChartAreas(0).AxisY.LabelStyle.Font = New System.Drawing.Font("Verdana", 10.0!)

        ' Configurar serie Ventas Brutas
        Ch.Series.Add("Vta. Bruta")
        Ch.Series("Vta. Bruta").Font = New System.Drawing.Font("Times", 10)
        ' Each Legends.Add creates a legend named after its series, but only Legends(0) gets
        ' docking and alignment.
        Ch.Legends.Add("Vta. Bruta")
        Ch.Legends(0).Docking = System.Windows.Forms.DataVisualization.Charting.Docking.Top
        Ch.Legends(0).Alignment = System.Drawing.StringAlignment.Center
        Ch.Series("Vta. Bruta").BorderWidth = 2
        ' Only the bruta and gastos series get fixed colors, so Vta. Neta takes one from the chart
        ' palette.
        Ch.Series("Vta. Bruta").Color = System.Drawing.Color.Green

        ' Configurar serie Gastos
        Ch.Series.Add("Gastos")
        Ch.Series("Gastos").Font = New System.Drawing.Font("Times", 10)
        Ch.Legends.Add("Gastos")
        Ch.Series("Gastos").BorderWidth = 2
        Ch.Series("Gastos").Color = System.Drawing.Color.Red

        ' Configurar serie Ventas Netas
        Ch.Series.Add("Vta. Neta")
        ' Vta. Neta uses a smaller label font than the other two series.
        Ch.Series("Vta. Neta").Font = New System.Drawing.Font("Times", 5)
        Ch.Legends.Add("Vta. Neta")
        ' No chart type is set here, so each series keeps the type it has by default.
        Ch.Series("Vta. Neta").BorderWidth = 2
    End Sub

    ''' <summary>
    ''' Needs PrepararDatosParaGraficoCorregido to have filled tbl_tempbr and
    ''' ConfigurarGraficoCorregido to have created series with these exact names. Otherwise the
    ''' lookup Ch.Series(nombreSerie) fails. Each Tipo value in tbl_tempbr maps to one series name.
    ''' </summary>
    Private Sub CargarDatosEnGraficoCorregido()
        ' Cargar datos de ventas brutas
        CargarSerieDatosGrafico("VBruta", "Vta. Bruta")

        ' Cargar datos de gastos
        CargarSerieDatosGrafico("Gastos", "Gastos")

        ' Cargar datos de ventas netas
        CargarSerieDatosGrafico("VNeta", "Vta. Neta")
    End Sub
    ''' <summary>
    ''' Points are appended, so the series start empty only when ConfigurarGraficoCorregido ran
    ''' first. If a type has no rows, its series stays empty.
    ''' </summary>
    Private Sub CargarSerieDatosGrafico(tipo As String, nombreSerie As String)
        ' MesNum in yyyy-MM form sorts as text in calendar order, so points come out
        ' chronologically even across a year change.
        Dim sentencia As String = String.Format("SELECT * FROM tbl_tempbr WHERE tipo='{0}' ORDER BY MesNum", tipo)

        Using ds As DataSet = BDTools.CargaDS(sentencia)
            If ds.Tables(0).Rows.Count > 0 Then
                For Each fila As DataRow In ds.Tables(0).Rows
                    ' The X value is the Periodo label, the year plus a three-letter month. The
                    ' single Y value is read through the "Venta" column, which matches the
                    ' lowercase alias because DataRow column lookup ignores case.
                    Ch.Series(nombreSerie).Points.AddXY(fila("Periodo"), {fila("Venta")})
                Next
            End If
        End Using
    End Sub

    Private Sub AgregarResumenDocumentos(ByRef documentoPDF As Document, _
                                                idCaja As Integer, fechaCaja As Date)
        ' A four-column table at half the page width.
        Dim tabla As New PdfPTable(4)
        tabla.WidthPercentage = 50
        tabla.SetWidths(New Single() {100, 75, 50, 50})

        AgregarCeldaTitulo(tabla, "RESUMEN DE DOCUMENTOS EMITIDOS", 4, BaseColor.BLUE)

        Dim fuenteCabecera As iTextSharp.text.Font = _
            iTextSharp.text.FontFactory.GetFont("Helvetica-Bold", 7)
        AgregarCeldaConFormato(tabla, "Tipo de Documento", fuenteCabecera, BaseColor.LightGray, 0, 1)
        AgregarCeldaConFormato(tabla, "Estado", fuenteCabecera, BaseColor.LightGray, 0, 1)
        AgregarCeldaConFormato(tabla, "Cant. Op.", fuenteCabecera, BaseColor.LightGray, 1, 1)
        AgregarCeldaConFormato(tabla, "Total", fuenteCabecera, BaseColor.LightGray, 2, 1)

        ' Groups by tipdoc and by voided or not. Code '03' is labelled BOLETAS DE VENTA and every
        ' other code FACTURAS, so different codes can show under the same label. Each group row
        ' gives its count of documents and the sum of VENTA.
        Dim sentencia As String = String.Format("select case when tipdoc='03' then 'BOLETAS DE VENTA' ELSE 'FACTURAS' END TIPO, " & _
            "case when estado=99 then 'ANULADO' ELSE 'ACTIVO' END ESTADO, " & _
            "count(tipdoc) Op, SUM(VENTA) Total " & _
            "from tbl_ventah where id_caja={0} group by tipdoc, " & _
            "case when estado=99 then 99 ELSE 1 end ORDER BY TIPDOC", idCaja)

        Using ds As DataSet = BDTools.CargaDS(sentencia)
            If ds.Tables(0).Rows.Count > 0 Then
                Dim fuenteDatos As iTextSharp.text.Font = _
                    iTextSharp.text.FontFactory.GetFont("Courier", 6)

                Dim totalVentas As Double = 0
                For Each fila As DataRow In ds.Tables(0).Rows
                    AgregarCeldaConFormato(tabla, fila("TIPO").ToString, fuenteDatos, Nothing, 0, 1)
                    AgregarCeldaConFormato(tabla, fila("ESTADO").ToString, fuenteDatos, Nothing, 0, 1)
                    AgregarCeldaConFormato(tabla, fila("Op").ToString, fuenteDatos, BaseColor.WHITE, 1, 1)
                    ' The Total cell is converted to Double and shown with two decimals and
                    ' thousands separators.
                    AgregarCeldaConFormato(tabla, Format(CType(fila("Total"), Double), "##,##0.00"), fuenteDatos, BaseColor.WHITE, 2, 1)

                    If fila("ESTADO").ToString = "ACTIVO" Then
                        totalVentas += CType(fila("Total"), Double)
                    End If
                Next

                ' This sums VENTA over the caja's documents that are not voided (estado 99), so the
                ' TOTAL VENTA BRUTA row is the sum of the ACTIVO rows above it. IFNULL
                ' gives 0 when the caja has no sales.
                Dim totalGeneral As String = Format(CType(Conexion.BuscarDato( _
                    String.Format("select ifnull((select SUM(VENTA) Total " & _
                                  "from tbl_ventah where id_caja={0} and estado<>99),0)", idCaja), 0), Double), "##,##0.00")

                Dim fuenteTotales As iTextSharp.text.Font = _
                    iTextSharp.text.FontFactory.GetFont("Helvetica-Bold", 7)

                ' The label spans three columns, so the amount falls in the Total column.
                AgregarCeldaConFormato(tabla, "TOTAL VENTA BRUTA", fuenteTotales, BaseColor.WHITE, 0, 3)
                AgregarCeldaConFormato(tabla, totalGeneral, fuenteTotales, BaseColor.WHITE, 2, 1)
            Else
                ' With no documents, one cell spans all four columns in place of data and totals.
                Dim fuenteSinDatos As iTextSharp.text.Font = _
                    iTextSharp.text.FontFactory.GetFont("Courier", 6)
                AgregarCeldaConFormato(tabla, "**** NO HAY DOCUMENTOS EMITIDOS ****", _
                                     fuenteSinDatos, BaseColor.WHITE, 1, 4)
            End If
        End Using

        documentoPDF.Add(tabla)
        ' The blank paragraph leaves space before the next section.
        documentoPDF.Add(New Paragraph(" "))
    End Sub

    ''' <summary>
    ''' Lists voided documents tied to this caja, or with no caja but voided inside its
    ''' open-to-close time span. It ends with a count and amount row plus a cash-only subtotal row.
    ''' For a caja that is still open, NOW() stands in for the close time.
    ''' </summary>
    Private Sub AgregarDocumentosAnulados(ByRef documentoPDF As Document, idCaja As Integer)
        ' Auditoría basada en el registro de anulaciones (tbl_auditoria_anulaciones).
        ' Ventana temporal: apertura (Fecha+Horaa) → cierre (FechaHorac o ahora si sigue).
        Dim rsAp As DataSet = BDTools.CargaDS("SELECT CONCAT(DATE_FORMAT(Fecha,'%Y-%m-%d'), ' ', TIME_FORMAT(Horaa,'%H:%i:%s')) AS apertura, " & _
                                      "       IFNULL(DATE_FORMAT(FechaHorac,'%Y-%m-%d %H:%i:%s'), DATE_FORMAT(NOW(),'%Y-%m-%d %H:%i:%s')) AS cierre " & _
                                      String.Format("  FROM tbl_cajah WHERE id={0}", idCaja))
        Dim apertura As String = "", cierre As String = ""
        If rsAp IsNot Nothing AndAlso rsAp.Tables(0).Rows.Count > 0 Then
            apertura = rsAp.Tables(0).Rows(0)("apertura").ToString()
            cierre = rsAp.Tables(0).Rows(0)("cierre").ToString()
        End If
        ' If the caja row is not found, nothing is added at all, not even the title.
        If apertura.Length = 0 Then Exit Sub  ' no se pudo determinar la ventana

        Dim tabla As New PdfPTable(9)
        tabla.WidthPercentage = 100
        ' Nine relative widths, one for each header cell below.
        tabla.SetWidths(New Single() {18, 14, 6, 14, 32, 16, 16, 10, 20})

        AgregarCeldaTitulo(tabla, "DETALLE DE DOCUMENTOS ANULADOS (auditoría)", 9, BaseColor.ORANGE)

        Dim fuenteCabecera As iTextSharp.text.Font = _
            iTextSharp.text.FontFactory.GetFont("Helvetica-Bold", 7)
        AgregarCeldaConFormato(tabla, "Hora", fuenteCabecera, BaseColor.LightGray, 1, 1)
        AgregarCeldaConFormato(tabla, "Usuario", fuenteCabecera, BaseColor.LightGray, 1, 1)
        AgregarCeldaConFormato(tabla, "Doc", fuenteCabecera, BaseColor.LightGray, 1, 1)
        AgregarCeldaConFormato(tabla, "Serie-N°", fuenteCabecera, BaseColor.LightGray, 1, 1)
        AgregarCeldaConFormato(tabla, "Cliente", fuenteCabecera, BaseColor.LightGray, 0, 1)
        AgregarCeldaConFormato(tabla, "Monto", fuenteCabecera, BaseColor.LightGray, 2, 1)
        AgregarCeldaConFormato(tabla, "Cond. Pago", fuenteCabecera, BaseColor.LightGray, 0, 1)
        AgregarCeldaConFormato(tabla, "Efectivo", fuenteCabecera, BaseColor.LightGray, 1, 1)
        AgregarCeldaConFormato(tabla, "Métodos", fuenteCabecera, BaseColor.LightGray, 0, 1)

        ' Solo las columnas que se pintan, atadas a la caja o a la ventana temporal (apertura→cierre).
        Dim sentencia As String = "SELECT fecha_anulacion, IFNULL(usuario_logueado,'') AS usuario, tipo_doc, " & _
            "       id_terminal_pos, id_venta, IFNULL(nombre_cliente,'') AS cliente, " & _
            "       IFNULL(monto_total,0) AS monto, IFNULL(cond_pago_desc,'') AS condpago, " & _
            "       pago_efectivo, IFNULL(metodos_pago,'') AS metodos " & _
            "  FROM tbl_auditoria_anulaciones " & _
            String.Format(" WHERE (id_caja = {0} ", idCaja) & _
            String.Format("        OR (id_caja IS NULL AND fecha_anulacion BETWEEN '{0}' AND '{1}')) ", apertura, cierre) & _
            " ORDER BY fecha_anulacion"

        Dim fuenteDatos As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("Courier", 6)
        ' Style 1 is bold in iTextSharp, so paid-in-cash marks stand out in red bold.
        Dim fuenteEfec As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("Courier", 6, 1, BaseColor.RED)

        Dim nAnu As Integer = 0 : Dim sumAnu As Double = 0
        Dim nEfec As Integer = 0 : Dim sumEfec As Double = 0

        ' The query matches rows by id_caja. Rows with a null id_caja match when fecha_anulacion
        ' falls in the window, and BETWEEN includes both ends. Results are ordered by void time.
        Using ds As DataSet = BDTools.CargaDS(sentencia)
            If ds IsNot Nothing AndAlso ds.Tables(0).Rows.Count > 0 Then
                For Each fila As DataRow In ds.Tables(0).Rows
                    Dim monto As Double = CDbl(fila("monto"))
                    ' Only a value of 1 counts as paid in cash.
                    Dim pagoEfec As Boolean = CInt(fila("pago_efectivo")) = 1

                    ' Terminal 2 and sale 153 give "002-000153".
                    Dim nroDoc As String = String.Format("{0:000}-{1:000000}", fila("id_terminal_pos"), CInt(fila("id_venta")))
                    Dim tipoDoc As String = TipoDocAbrev(fila("tipo_doc").ToString())

                    AgregarCeldaConFormato(tabla, Format(CDate(fila("fecha_anulacion")), "dd/MM HH:mm"), fuenteDatos, BaseColor.WHITE, 1, 1)
                    AgregarCeldaConFormato(tabla, fila("usuario").ToString(), fuenteDatos, BaseColor.WHITE, 1, 1)
                    AgregarCeldaConFormato(tabla, tipoDoc, fuenteDatos, BaseColor.WHITE, 1, 1)
                    AgregarCeldaConFormato(tabla, nroDoc, fuenteDatos, BaseColor.WHITE, 1, 1)
                    AgregarCeldaConFormato(tabla, fila("cliente").ToString(), fuenteDatos, BaseColor.WHITE, 0, 1)
                    AgregarCeldaConFormato(tabla, Format(monto, "##,##0.00"), fuenteDatos, BaseColor.WHITE, 2, 1)
                    AgregarCeldaConFormato(tabla, fila("condpago").ToString(), fuenteDatos, BaseColor.WHITE, 0, 1)
                    AgregarCeldaConFormato(tabla, If(pagoEfec, "✓ SÍ", "—"), If(pagoEfec, fuenteEfec, fuenteDatos), BaseColor.WHITE, 1, 1)
                    AgregarCeldaConFormato(tabla, fila("metodos").ToString(), fuenteDatos, BaseColor.WHITE, 0, 1)

                    nAnu += 1 : sumAnu += monto
                    ' On a single-line If, both statements after Then run only when pagoEfec is
                    ' true, so the cash count and cash sum move together.
                    If pagoEfec Then nEfec += 1 : sumEfec += monto
                Next
            Else
                ' With no rows, one cell spans all nine columns and the totals block is skipped.
                AgregarCeldaConFormato(tabla, "**** NO HUBO ANULACIONES EN ESTA CAJA ****", fuenteDatos, BaseColor.WHITE, 1, 9)
            End If
        End Using

        If nAnu > 0 Then
            Dim fuenteTotal As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("Helvetica-Bold", 7)
            Dim fuenteEfecT As iTextSharp.text.Font = iTextSharp.text.FontFactory.GetFont("Helvetica-Bold", 7, 1, BaseColor.RED)
            ' Each totals row is a label spanning five columns, the amount under Monto, and three
            ' empty cells, which makes nine.
            AgregarCeldaConFormato(tabla, String.Format("TOTAL ANULACIONES: {0}", nAnu), fuenteTotal, BaseColor.LightGray, 0, 5)
            AgregarCeldaConFormato(tabla, Format(sumAnu, "##,##0.00"), fuenteTotal, BaseColor.LightGray, 2, 1)
            AgregarCeldaConFormato(tabla, "", fuenteTotal, BaseColor.LightGray, 0, 1)
            AgregarCeldaConFormato(tabla, "", fuenteTotal, BaseColor.LightGray, 0, 1)
            AgregarCeldaConFormato(tabla, "", fuenteTotal, BaseColor.LightGray, 0, 1)
            ' The second row repeats the layout for the cash-paid subset.
            AgregarCeldaConFormato(tabla, String.Format("DE LAS CUALES CON EFECTIVO: {0}", nEfec), fuenteEfecT, BaseColor.LightGray, 0, 5)
            AgregarCeldaConFormato(tabla, Format(sumEfec, "##,##0.00"), fuenteEfecT, BaseColor.LightGray, 2, 1)
            AgregarCeldaConFormato(tabla, "", fuenteEfecT, BaseColor.LightGray, 0, 1)
            AgregarCeldaConFormato(tabla, "", fuenteEfecT, BaseColor.LightGray, 0, 1)
            AgregarCeldaConFormato(tabla, "", fuenteEfecT, BaseColor.LightGray, 0, 1)
        End If

        documentoPDF.Add(tabla)
        documentoPDF.Add(New Paragraph(" "))
    End Sub

    ' Tipo de doc abreviado para el reporte de anulaciones.
    Private Function TipoDocAbrev(td As String) As String
        ' The code is upper-cased and trimmed before matching, so " pd" gives PEDIDO and "01"
        ' gives FACTURA.
        Select Case td.ToUpper().Trim()
            Case "PD" : Return "PEDIDO"
            Case "01" : Return "FACTURA"
            Case "03" : Return "BOLETA"
            Case "07" : Return "NC"
            Case "08" : Return "ND"
            ' Unknown codes come back exactly as passed, without the trimming.
            Case Else : Return td
        End Select
    End Function

End Class
