''' <summary>
''' Runs sp_alistar_pedidos_por_demanda for the day picked in TxtDesde, passed as yyyy-MM-dd, then
''' closes the form, which disposes itself once closed.
''' </summary>
Public Class PlanificadorGenerarLista
    Private Sub PlanificadorGenerarLista_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()

    End Sub

    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        Dim fecha_dia As String = $"CALL sp_alistar_pedidos_por_demanda('{Format(TxtDesde.Value, "yyyy-MM-dd")}')"
        BDTools.UpdateRegistrosC(fecha_dia)
        Me.Close()


    End Sub
End Class
