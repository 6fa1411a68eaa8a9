Imports MySql.Data.MySqlClient

' Acceso a tbl_sunat_tabla10 (Catálogo 10 de SUNAT, tipos de comprobante) para frmTablaSunat10 y
' frmEditarTabla10.
Public Class Tabla10Repository

    ' Listar con filtro de texto opcional y flag de solo vigentes.
    Public Function Listar(ByVal filtroTexto As String, ByVal soloVigentes As Boolean) As DataTable
        ' WHERE 1=1 allows every optional filter below to be appended with a leading AND.
        Dim sql As String =
            "SELECT codigo, descripcion_corta, descripcion, vigente " &
            "  FROM tbl_sunat_tabla10 WHERE 1=1 "

        Dim params As New List(Of MySqlParameter)

        ' A blank or Nothing filter adds no condition. For example, " 01 " becomes "%01%" and
        ' matches any row with 01 in the code or either description, with @f reused for all three
        ' columns.
        If Not String.IsNullOrWhiteSpace(filtroTexto) Then
            sql &= " AND (codigo LIKE @f OR descripcion_corta LIKE @f OR descripcion LIKE @f) "
            params.Add(New MySqlParameter("@f", "%" & filtroTexto.Trim() & "%"))
        End If

        If soloVigentes Then
            ' With the flag off, rows are returned whatever their vigente value.
            sql &= " AND vigente = 1 "
        End If

        sql &= " ORDER BY codigo"

        Return DatabaseHelper.ExecuteQuery(sql, params.ToArray())
    End Function

    ''' <summary>Devuelve la fila del código, o Nothing si no existe.</summary>
    Public Function ObtenerPorCodigo(ByVal codigo As String) As DataRow
        ' This looks up one row with a parameter. If several rows share the code, only the first
        ' is returned.
        Dim dt = DatabaseHelper.ExecuteQuery(
            "SELECT codigo, descripcion_corta, descripcion, vigente FROM tbl_sunat_tabla10 WHERE codigo = @codigo",
            New MySqlParameter("@codigo", codigo))
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return Nothing
        Return dt.Rows(0)
    End Function

    Public Sub Actualizar(ByVal codigo As String, ByVal descripcion As String, ByVal descripcionCorta As String,
                          ByVal vigente As Integer)
        ' Nothing is returned, so a code that matches no row updates nothing and raises no error.
        DatabaseHelper.ExecuteNonQuery(
            "UPDATE tbl_sunat_tabla10 SET descripcion = @desc, descripcion_corta = @corta, vigente = @vig " &
            " WHERE codigo = @codigo",
            New MySqlParameter("@desc", descripcion),
            New MySqlParameter("@corta", descripcionCorta),
            New MySqlParameter("@vig", vigente),
            New MySqlParameter("@codigo", codigo))
    End Sub

End Class
