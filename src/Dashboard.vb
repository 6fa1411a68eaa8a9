''' <summary>
''' When the form loads, three labels show this month's sales, this month's purchases and the stock
''' value, and then the sales chart is built. VentasGeneral rebuilds tbl_tempbr as a twelve-month
''' sales table and plots it in month order as the "Venta Bruta" series.
''' </summary>
Public Class Dashboard
    Private Sub Dashboard_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Comparing year-month text keeps only rows from the current calendar month. Ifnull turns
        ' an empty sum into 0, and the format shows 1234.5 as "1,234.50".
        LblventasMonto.Text = Format(CDbl(BuscarDato("select ifnull((SELECT SUM(venta) FROM tbl_ventah WHERE   DATE_FORMAT(fechahora,'%Y-%m')=DATE_FORMAT(CURRENT_DATE,'%Y-%m')),0)", 0)), "##,##0.00")
        LblComprasMonto.Text = Format(CDbl(BuscarDato("select ifnull((SELECT SUM(total) FROM tbl_regcompras WHERE   DATE_FORMAT(femision,'%Y-%m')=DATE_FORMAT(CURRENT_DATE,'%Y-%m')),0)", 0)), "##,##0.00")
        LblInventarioMonto.Text = Format(CDbl(BuscarDato("select ifnull((SELECT SUM(c_total) FROM tbl_stock),0)", 0)), "##,##0.00")
        VentasGeneral()

    End Sub

    Private Sub VentasGeneral()
        Dim comparativoDS As DataSet = New DataSet
        Dim mensualesDS As DataSet

        ' Only the row count of this result is used. If there were no sales in the last year, the
        ' chart is left untouched.
        comparativoDS = CargaDS("select Ejercicio from (SELECT year(fechahora) Ejercicio, Ucase(Left(monthname(fechahora),3)) Mes, Venta FROM Tbl_ventah where cast(fechahora as date) >= DATE_ADD(current_date(), INTERVAL -1 year)) t group by Ejercicio")
        If comparativoDS.Tables(0).Rows.Count > 0 Then
            Ch.Legends.Clear()
            Ch.Series.Clear()
            Ch.Titles.Clear()
            Ch.Titles.Add("COMPARATIVO").Text = "COMPORTAMIENTO DE LAS VENTAS EN LOS ULTIMOS 12 MESES"
            Ch.Titles(0).Alignment = ContentAlignment.TopCenter
            Ch.ChartAreas(0).AxisY.LabelStyle.Enabled = True
            Ch.ChartAreas(0).AxisX.LabelStyle.Enabled = True
            Ch.ChartAreas(0).AxisX.LabelStyle.Font = New Font("Verdana", 10)
            Ch.ChartAreas(0).AxisY.LabelStyle.Font = New Font("Verdana", 10)

            Ch.Series.Add("Venta Bruta")
            Ch.Series("Venta Bruta").Font = New System.Drawing.Font("Times", 10)
            Ch.Legends.Add("Venta Bruta")

            Ch.Legends(0).Alignment = StringAlignment.Center

            Ch.Series("Venta Bruta").IsValueShownAsLabel = True
            Ch.Series("Venta Bruta").BorderWidth = 2
            Ch.Series("Venta Bruta").Color = Color.FromArgb(2, 136, 209)
            mensualesDS = New DataSet

            ' This also sets estado to 99 on tbl_pedidoh rows that have a zero total and an estado
            ' of 2 or less.
            Call UpdateRegistrosS("update tbl_pedidoh set estado=99 where total=0 and estado<=2")
            ' Emptying the work table first stops earlier loads from leaving duplicate months.
            Call UpdateRegistrosS("truncate tbl_tempbr")

            ' The window starts on the first day of the month eleven months back, so it holds the
            ' current month plus the eleven before it, with one row for each year-month MesNum.
            Call UpdateRegistrosS("insert into tbl_tempbr select 'VBruta' Tipo ,  Ejercicio,concat(Ejercicio,' ', Mes) Periodo,Sum(Venta) venta, MesNum from (SELECT year(fechahora) Ejercicio, Ucase(Left(monthname(fechahora),3)) Mes, Venta, concat(year(fechahora),'-',lpad(Month(FechaHora),2,'0')) MesNum FROM Tbl_ventah where  cast(fechahora as date) >= DATE_ADD(DATE_SUB(current_date, INTERVAL DAYOFMONTH(current_date)-1 DAY), INTERVAL -11 month)) t group by Ejercicio ,MesNum")
            ' Months 0 to 11 back that have no sales row yet are added with a venta of 0, so the
            ' chart has no gaps.
            Call UpdateRegistrosS("insert into tbl_tempbr  Select 'VBruta' Tipo,year(d) Ejercicio,concat(year(d),' ',Ucase(Left(monthname(d),3))) Periodo,0,date_format(d,'%Y-%m') MesNum from (select DATE_ADD(current_date, INTERVAL -n month) d from (select 0 n union select 1 union select 2 union select 3 union select 4 union select 5 union select 6 union select 7 union select 8 union select 9 union select 10 union select 11) m) x where date_format(d,'%Y-%m') not in(select mesnum from tbl_tempbr where tipo='VBruta')")

            ' Sorting the MesNum text works because the month is zero-padded, so the points run
            ' from oldest to newest.
            mensualesDS = CargaDS("select * from tbl_tempbr where tipo='VBruta' order by MesNum")
            If mensualesDS.Tables(0).Rows.Count > 0 Then
                For Each mensual In mensualesDS.Tables(0).Rows
                    Ch.Series("Venta Bruta").Points.AddXY(mensual("Periodo"), {mensual("Venta")})
                Next
            End If
            mensualesDS.Dispose()


        End If
        comparativoDS.Dispose()

    End Sub

End Class
