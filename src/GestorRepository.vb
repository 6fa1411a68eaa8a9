' Provides list, read, existence, insert, update and delete operations for tbl_gestores, each
' sending parameterized SQL through the shared DatabaseHelper methods. Listar returns a reduced
' set of columns for display, while ObtenerPorId reads every column of one row. The write methods
' turn blank optional text fields into database NULLs.
Imports MySql.Data.MySqlClient

''' <summary>
''' Acceso a datos de tbl_gestores (gestores de cobranza).
''' </summary>
Public Class GestorRepository

    Private ReadOnly _helper As New DatabaseHelper()

    ''' <summary>Lista gestores. Filtro busca en id, Nombres y Email.</summary>
    Public Function Listar(filtroTexto As String, soloActivos As Boolean) As DataTable
        ' Only summary columns are selected here. Direccion and Observaciones are read only
        ' through ObtenerPorId.
        Dim sql As String = "SELECT id, Nombres, Telefono, Email, Estado " & _
                            "  FROM tbl_gestores " & _
                            "WHERE 1=1 "
        Dim lst As New List(Of MySqlParameter)()

        If Not String.IsNullOrWhiteSpace(filtroTexto) Then
            ' The same trimmed, %-wrapped @f value is compared against id, Nombres and Email, so a
            ' filter of "ana" matches a row where any of the three contains it.
            sql &= " AND (id LIKE @f OR Nombres LIKE @f OR Email LIKE @f) "
            lst.Add(New MySqlParameter("@f", "%" & filtroTexto.Trim() & "%"))
        End If
        If soloActivos Then
            sql &= " AND Estado = 1 "
        End If
        ' Results are sorted by name, while the cost-center list sorts by id.
        sql &= " ORDER BY Nombres"

        Return DatabaseHelper.ExecuteQuery(sql, lst.ToArray())
    End Function

    Public Function ObtenerPorId(id As String) As DataRow
        Dim dt = DatabaseHelper.ExecuteQuery(
            "SELECT * FROM tbl_gestores WHERE id = @id",
            New MySqlParameter("@id", id))
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return Nothing
        Return dt.Rows(0)
    End Function

    Public Function Existe(id As String) As Boolean
        Dim r = DatabaseHelper.ExecuteScalar(
            "SELECT COUNT(*) FROM tbl_gestores WHERE id = @id",
            New MySqlParameter("@id", id))
        Return Convert.ToInt32(r) > 0
    End Function

    Public Sub Insertar(id As String, nombres As String, telefono As String,
                        email As String, direccion As String,
                        observaciones As String, estado As Integer)
        Dim sql = "INSERT INTO tbl_gestores " & _
                  "(id, Nombres, Telefono, Email, Direccion, Observaciones, Estado) " & _
                  "VALUES (@id, @nom, @tel, @email, @dir, @obs, @est)"
        DatabaseHelper.ExecuteNonQuery(sql,
            New MySqlParameter("@id", id),
            New MySqlParameter("@nom", nombres),
            New MySqlParameter("@tel", If(String.IsNullOrWhiteSpace(telefono), DBNull.Value, CObj(telefono))),
            New MySqlParameter("@email", If(String.IsNullOrWhiteSpace(email), DBNull.Value, CObj(email))),
            New MySqlParameter("@dir", If(String.IsNullOrWhiteSpace(direccion), DBNull.Value, CObj(direccion))),
            New MySqlParameter("@obs", If(String.IsNullOrWhiteSpace(observaciones), DBNull.Value, CObj(observaciones))),
            New MySqlParameter("@est", estado))
    End Sub

    Public Sub Actualizar(id As String, nombres As String, telefono As String,
                          email As String, direccion As String,
                          observaciones As String, estado As Integer)
        ' Every column except id is overwritten, so a blank optional field passed here clears the
        ' stored value to NULL.
        Dim sql = "UPDATE tbl_gestores SET " & _
                  "Nombres=@nom, Telefono=@tel, Email=@email, Direccion=@dir, " & _
                  "Observaciones=@obs, Estado=@est " & _
                  "WHERE id=@id"
        ' Parameters are matched by name, so their order differing from Insertar has no effect.
        DatabaseHelper.ExecuteNonQuery(sql,
            New MySqlParameter("@nom", nombres),
            New MySqlParameter("@tel", If(String.IsNullOrWhiteSpace(telefono), DBNull.Value, CObj(telefono))),
            New MySqlParameter("@email", If(String.IsNullOrWhiteSpace(email), DBNull.Value, CObj(email))),
            New MySqlParameter("@dir", If(String.IsNullOrWhiteSpace(direccion), DBNull.Value, CObj(direccion))),
            New MySqlParameter("@obs", If(String.IsNullOrWhiteSpace(observaciones), DBNull.Value, CObj(observaciones))),
            New MySqlParameter("@est", estado),
            New MySqlParameter("@id", id))
    End Sub

    Public Sub Eliminar(id As String)
        DatabaseHelper.ExecuteNonQuery(
            "DELETE FROM tbl_gestores WHERE id = @id",
            New MySqlParameter("@id", id))
    End Sub

End Class
