' Dialog opened by ExploraComisiones ("Calcular"): (re)computes the commission lines (tbl_comisiones) of the
' sales issued in a date range, from each sold line's value before tax and its article's commission rate.
Imports MySql.Data.MySqlClient

Public Class frmCalcularComisiones

    Private Sub frmCalcularComisiones_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        TxtDesde.Value = New DateTime(Now.Year, Now.Month, 1)
        TxtHasta.Value = Now.Date
        Try : HtmlString.FormBaccolor(Me) : Catch : End Try
    End Sub

    ''' <summary>
    ''' Replaces the commission lines of the range with one line per sold item (Flag P) of the invoices and
    ''' receipts not voided (Estado 99) whose article has a commission rate. Returns the lines written.
    ''' </summary>
    Public Shared Function Calcular(Desde As Date, Hasta As Date) As Integer
        If Desde.Date > Hasta.Date Then Throw New ArgumentException("La fecha inicial es mayor que la final.")
        Return DatabaseHelper.RunInTransaction(Function(tx As MySqlTransaction)
            DatabaseHelper.ExecuteNonQuery(tx, "DELETE FROM tbl_comisiones WHERE FechaComision >= @desde AND FechaComision < @hasta",
                MySqlParameterHelper.CreateDateParameter("@desde", Desde.Date),
                MySqlParameterHelper.CreateDateParameter("@hasta", Hasta.Date.AddDays(1)))
            Return DatabaseHelper.ExecuteNonQuery(tx,
                "INSERT INTO tbl_comisiones (TipDoc, id_terminal, id_venta, Secuencia, id_vendedor, FechaComision, id_articulo, ValorVenta, Porcentaje, Comision, Usuario, FechaCalculo) " &
                "SELECT d.TipDoc, d.id_terminal, d.id_venta, d.Secuencia, h.id_vendedor, h.Fecha, d.id_articulo, d.Subtotal, a.comision, ROUND(d.Subtotal * a.comision / 100, 2), @usuario, NOW() " &
                "FROM tbl_ventah h JOIN tbl_ventad d ON d.TipDoc = h.TipDoc AND d.id_terminal = h.id_terminal AND d.id_venta = h.id_venta " &
                "JOIN tbl_articulos a ON a.id = d.id_articulo " &
                "WHERE h.TipDoc IN ('01','03') AND h.Estado <> 99 AND d.Flag = 'P' AND a.comision > 0 AND IFNULL(h.id_vendedor, '') <> '' " &
                "AND h.Fecha >= @desde AND h.Fecha < @hasta",
                MySqlParameterHelper.CreateDateParameter("@desde", Desde.Date),
                MySqlParameterHelper.CreateDateParameter("@hasta", Hasta.Date.AddDays(1)),
                MySqlParameterHelper.CreateStringParameter("@usuario", BDTools._usuarioLogueado))
        End Function)
    End Function

    Private Sub btnCalcular_Click(sender As Object, e As EventArgs) Handles btnCalcular.Click
        If TxtDesde.Value.Date > TxtHasta.Value.Date Then
            MessageBox.Show("La fecha inicial es mayor que la final.", "Comisiones", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Try
            Cursor.Current = Cursors.WaitCursor
            Dim n As Integer = Calcular(TxtDesde.Value, TxtHasta.Value)
            LblResultado.Text = n & " línea(s) de comisión calculadas."
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Comisiones", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    Private Sub btnCerrar_Click(sender As Object, e As EventArgs) Handles btnCerrar.Click
        Me.Close()
    End Sub

End Class
