' Wraps parameterized MySQL statements on tbl_ccosto with one method per operation: a filtered
' list, a single-row read, an existence count, and insert, update and delete keyed by id. Each
' method builds its SQL text and MySqlParameter values and passes them to the shared
' DatabaseHelper methods, so no connection state is kept between calls.
Imports MySql.Data.MySqlClient

''' <summary>
''' Acceso a datos de tbl_ccosto (centros de costo).
''' </summary>
Public Class CentroCostoRepository

    Private ReadOnly _helper As New DatabaseHelper()

    ''' <summary>Lista centros de costo. Filtro busca en id y Descripcion.</summary>
    Public Function Listar(filtroTexto As String, soloActivos As Boolean) As DataTable
        ' WHERE 1=1 lets each optional filter below be appended as an AND clause, whichever
        ' filters apply.
        Dim sql As String = "SELECT id, Descripcion, Estado " & _
                            "  FROM tbl_ccosto " & _
                            " WHERE 1=1 "
        Dim lst As New List(Of MySqlParameter)()

        If Not String.IsNullOrWhiteSpace(filtroTexto) Then
            sql &= " AND (id LIKE @f OR Descripcion LIKE @f) "
            ' One @f value serves both LIKE comparisons. The text is trimmed and wrapped in %, so
            ' " 01 " becomes "%01%" and matches any id or description that contains 01.
            lst.Add(New MySqlParameter("@f", "%" & filtroTexto.Trim() & "%"))
        End If
        If soloActivos Then
            sql &= " AND Estado = 1 "
        End If
        sql &= " ORDER BY id"

        Return DatabaseHelper.ExecuteQuery(sql, lst.ToArray())
    End Function

    Public Function ObtenerPorId(id As String) As DataRow
        Dim dt = DatabaseHelper.ExecuteQuery(
            "SELECT id, Descripcion, Estado FROM tbl_ccosto WHERE id = @id",
            New MySqlParameter("@id", id))
        ' Returns Nothing when no row matches, so callers must check for it before reading
        ' columns.
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return Nothing
        Return dt.Rows(0)
    End Function

    Public Function Existe(id As String) As Boolean
        Dim r = DatabaseHelper.ExecuteScalar(
            "SELECT COUNT(*) FROM tbl_ccosto WHERE id = @id",
            New MySqlParameter("@id", id))
        ' Convert.ToInt32 turns the COUNT result into an Integer, and any count above zero means
        ' the id is already taken.
        Return Convert.ToInt32(r) > 0
    End Function

    Public Sub Insertar(id As String, descripcion As String, estado As Integer)
        DatabaseHelper.ExecuteNonQuery(
            "INSERT INTO tbl_ccosto (id, Descripcion, Estado) " & _
            "VALUES (@id, @desc, @est)",
            New MySqlParameter("@id", id),
            New MySqlParameter("@desc", descripcion),
            New MySqlParameter("@est", estado))
    End Sub

    Public Sub Actualizar(id As String, descripcion As String, estado As Integer)
        DatabaseHelper.ExecuteNonQuery(
            "UPDATE tbl_ccosto SET Descripcion = @desc, Estado = @est " & _
            "WHERE id = @id",
            New MySqlParameter("@desc", descripcion),
            New MySqlParameter("@est", estado),
            New MySqlParameter("@id", id))
    End Sub

    Public Sub Eliminar(id As String)
        DatabaseHelper.ExecuteNonQuery(
            "DELETE FROM tbl_ccosto WHERE id = @id",
            New MySqlParameter("@id", id))
    End Sub

End Class
