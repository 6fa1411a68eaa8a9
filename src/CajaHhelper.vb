Imports MySql.Data.MySqlClient

''' <summary>
''' Saldo de una caja de gastos (tbl_c_chica_h) según sus movimientos en tbl_c_chica, en céntimos:
''' ingresos G − egresos E − lo entregado. Se recalcula después de cada asignación.
''' </summary>
Public Module CajaHhelper

    ''' <summary>Recalcula y guarda en tbl_c_chica_h.saldo el saldo de la caja de gastos idCajah.</summary>
    Public Sub ActualizarSaldoEnTiempoReal(idCajah As Integer)
        DatabaseHelper.ExecuteNonQuery(
            "UPDATE tbl_c_chica_h SET saldo = (" &
            "SELECT IFNULL(SUM(CASE WHEN tipo = 'G' THEN importe WHEN tipo = 'E' THEN -importe ELSE 0 END), 0) - IFNULL(SUM(entregado), 0) " &
            "FROM tbl_c_chica WHERE idcajah = @id) WHERE id = @id",
            New MySqlParameter("@id", idCajah))
    End Sub

End Module
