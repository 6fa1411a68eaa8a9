' Reads and maintains movement types in tbl_tipmov, where a row is identified by the pair id and
' Clase. Every lookup, update and delete filters on both values, while Listar returns the table
' with optional filters. Each method runs one parameterized statement through DatabaseHelper's
' shared methods and lets exceptions reach the caller.
Imports MySql.Data.MySqlClient

Public Class TipoMovimientoRepository

    Private ReadOnly _helper As New DatabaseHelper

    ' Listar con filtro de texto opcional y flag de solo activos.
    Public Function Listar(ByVal filtroTexto As String, ByVal soloActivos As Boolean) As DataTable
        ' WHERE 1=1 lets each optional filter below be appended with a leading AND, without
        ' tracking which condition comes first.
        Dim sql As String =
            "SELECT id, Descripcion, Clase, Sunat, Transferencia, Reservado, Guia, " &
            "       ExigeCosto, AfectaPromedio, Estado " &
            "  FROM tbl_tipmov WHERE 1=1 "

        Dim params As New List(Of MySqlParameter)

        ' A filter that is only whitespace is ignored. Otherwise the trimmed text is wrapped in
        ' wildcards, so " 12 " becomes "%12%" and matches anywhere in the description, the id or
        ' the Sunat code.
        If Not String.IsNullOrWhiteSpace(filtroTexto) Then
            sql &= " AND (Descripcion LIKE @f OR id LIKE @f OR Sunat LIKE @f) "
            params.Add(New MySqlParameter("@f", "%" & filtroTexto.Trim() & "%"))
        End If

        If soloActivos Then
            sql &= " AND Estado = 1 "
        End If

        ' Rows are ordered by id and then Clase, which keeps the classes of one id together.
        sql &= " ORDER BY id, Clase"

        Return DatabaseHelper.ExecuteQuery(sql, params.ToArray())
    End Function

    Public Function ObtenerPorId(ByVal id As Integer, ByVal clase As String) As DataRow
        Dim dt = DatabaseHelper.ExecuteQuery(
            "SELECT * FROM tbl_tipmov WHERE id = @id AND Clase = @clase",
            New MySqlParameter("@id", id),
            New MySqlParameter("@clase", clase))
        ' Nothing is returned when no row has that id and class, so callers must check the result
        ' before reading columns.
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return Nothing
        Return dt.Rows(0)
    End Function

    Public Function Existe(ByVal id As Integer, ByVal clase As String) As Boolean
        Dim countTM As Object = DatabaseHelper.ExecuteScalar(
            "SELECT COUNT(*) FROM tbl_tipmov WHERE id = @id AND Clase = @clase",
            New MySqlParameter("@id", id),
            New MySqlParameter("@clase", clase))
        ' COUNT(*) always yields one value, so a missing pair gives 0 and False.
        Return Convert.ToInt32(countTM) > 0
    End Function

    Public Sub Insertar(ByVal id As Integer, ByVal descripcion As String, ByVal clase As String,
                        ByVal sunat As String,
                        ByVal transferencia As Integer, ByVal reservado As Integer, ByVal guia As Integer,
                        ByVal exigeCosto As Integer, ByVal afectaPromedio As Integer, ByVal estado As Integer)
        ' Parameters are bound by name, so their order here does not need to follow the column
        ' list.
        DatabaseHelper.ExecuteNonQuery(
            "INSERT INTO tbl_tipmov (id, Descripcion, Sunat, Clase, Transferencia, Reservado, Guia," &
            "                         ExigeCosto, AfectaPromedio, Estado) " &
            "VALUES (@id, @desc, @sunat, @clase, @transf, @res, @guia, @exige, @afprom, @est)",
            New MySqlParameter("@id", id),
            New MySqlParameter("@desc", descripcion),
            New MySqlParameter("@sunat", sunat),
            New MySqlParameter("@clase", clase),
            New MySqlParameter("@transf", transferencia),
            New MySqlParameter("@res", reservado),
            New MySqlParameter("@guia", guia),
            New MySqlParameter("@exige", exigeCosto),
            New MySqlParameter("@afprom", afectaPromedio),
            New MySqlParameter("@est", estado))
    End Sub

    Public Sub Actualizar(ByVal id As Integer, ByVal clase As String, ByVal descripcion As String,
                          ByVal sunat As String, ByVal transferencia As Integer, ByVal reservado As Integer,
                          ByVal guia As Integer, ByVal exigeCosto As Integer,
                          ByVal afectaPromedio As Integer, ByVal estado As Integer)
        ' id and Clase appear only in the WHERE clause, so an update cannot change a row's key,
        ' and a pair with no row updates nothing.
        DatabaseHelper.ExecuteNonQuery(
            "UPDATE tbl_tipmov SET Descripcion=@desc, Sunat=@sunat, Transferencia=@transf,  " &
            " Reservado=@res, Guia=@guia, ExigeCosto=@exige, AfectaPromedio=@afprom, Estado=@est " &
            " WHERE id=@id AND Clase=@clase",
            New MySqlParameter("@desc", descripcion),
            New MySqlParameter("@sunat", sunat),
            New MySqlParameter("@transf", transferencia),
            New MySqlParameter("@res", reservado),
            New MySqlParameter("@guia", guia),
            New MySqlParameter("@exige", exigeCosto),
            New MySqlParameter("@afprom", afectaPromedio),
            New MySqlParameter("@est", estado),
            New MySqlParameter("@id", id),
            New MySqlParameter("@clase", clase))
    End Sub

    Public Sub Eliminar(ByVal id As Integer, ByVal clase As String)
        ' Only the row with this exact id and class is deleted; other classes under the same id
        ' remain.
        DatabaseHelper.ExecuteNonQuery(
            "DELETE FROM tbl_tipmov WHERE id = @id AND Clase = @clase",
            New MySqlParameter("@id", id),
            New MySqlParameter("@clase", clase))
    End Sub

End Class
