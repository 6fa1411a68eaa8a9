Imports System.Globalization

Public Class TipoCambio
    Private Sub TipoCambio_Load(ByVal sender As System.Object, ByVal e As EventArgs) Handles MyBase.Load
    End Sub


    Private Sub CmdGuardar_Click(sender As Object, e As EventArgs) Handles CmdGuardar.Click
        Dim FechaDatosValidos As String

        ' Only the year and month are fixed here; the padded day completes the date, e.g. "7"
        ' becomes "07" to give yyyy-MM-07.
        FechaDatosValidos = Format(Now.Date, "yyyy-MM-")

        For index = 0 To dgvTC.RowCount - 1
            If dgvTC.Item(0, index).Value IsNot Nothing Then
                Dim diaValor As Integer
                Dim compraValor As Decimal
                Dim ventaValor As Decimal
                ' Rows whose day, buy or sell value fails to parse are skipped without notice. The
                ' day must be plain digits, and rates use a point as the decimal separator,
                ' whatever the user's culture.
                If Not Integer.TryParse(dgvTC.Item(0, index).Value.ToString.Trim, NumberStyles.None, CultureInfo.InvariantCulture, diaValor) OrElse
                   Not Decimal.TryParse(Convert.ToString(dgvTC.Item(1, index).Value).Trim, NumberStyles.AllowDecimalPoint Or NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, compraValor) OrElse
                   Not Decimal.TryParse(Convert.ToString(dgvTC.Item(2, index).Value).Trim, NumberStyles.AllowDecimalPoint Or NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, ventaValor) Then
                    Continue For
                End If
                ' Days already stored for currency 2 are left untouched, so existing rates are
                ' never overwritten and saving twice inserts nothing new.
                If Not Conexion.VerificarRegistro("select fecha from tbl_tc where id_moneda=2 and fecha='" & FechaDatosValidos & dgvTC.Item(0, index).Value.ToString.Trim.PadLeft(2, "0"c) & "'") Then
                    BDTools.UpdateRegistrosS("insert into tbl_tc (id_moneda, Fecha, Compra, Venta, origen, usuario_registro, fecha_registro) values(2,'" & FechaDatosValidos & dgvTC.Item(0, index).Value.ToString.Trim.PadLeft(2, "0"c) & "'," & compraValor.ToString(CultureInfo.InvariantCulture) & "," & ventaValor.ToString(CultureInfo.InvariantCulture) & ",'MANUAL'," & IdentidadSesion.UsuarioParaSql() & ",now())")
                End If
            End If
        Next

        ' Shown even when every row was skipped or already stored.
        MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Tipo de cambio guardado correctamente.", MessageBoxEffects.MessageType.Success)
    End Sub

    Private Sub btnImport_Click(sender As Object, e As EventArgs) Handles btnImport.Click
        Dim startDate As Date = Convert.ToDateTime("2019-11-30")
        Dim endDate As Date = Convert.ToDateTime("2019-11-15")

        ' Variable para iterar a través de cada día.
        Dim loopDate As Date = startDate

        Dim weekdaysInRange As New List(Of Date)

        ' Iterar desde startDate hasta endDate (inclusive).
        While loopDate <= endDate
            If Weekday(loopDate, FirstDayOfWeek.Sunday) < 6 Then
                weekdaysInRange.Add(loopDate)
            End If

            ' Avanzar un día.
            loopDate = loopDate.AddDays(1)
        End While

    End Sub
End Class
