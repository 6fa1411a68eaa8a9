Public Class ProveedorRepository

    Private ReadOnly _helper As New DatabaseHelper()

    Public Function Listar(ByVal filtroTexto As String, ByVal soloActivos As Boolean) As DataTable
        Dim sql As String = "SELECT id_proveedor, codigo_proveedor, nombre, rfc, tipo_proveedor, " &
                            "       direccion, telefono, email, activo " &
                            "  FROM tbl_oc_proveedores WHERE 1=1 "
        Dim params As New List(Of MySql.Data.MySqlClient.MySqlParameter)

        If Not String.IsNullOrWhiteSpace(filtroTexto) Then
            ' @f is used in all three LIKE conditions, so the text is searched in the RUC, the
            ' name and the code.
            sql &= " AND (rfc LIKE @f OR nombre LIKE @f OR codigo_proveedor LIKE @f) "
            params.Add(New MySql.Data.MySqlClient.MySqlParameter("@f", "%" & filtroTexto.Trim() & "%"))
        End If

        If soloActivos Then sql &= " AND activo = 1 "
        sql &= " ORDER BY nombre"
        Return DatabaseHelper.ExecuteQuery(sql, params.ToArray())
    End Function

    Public Function ExistePorRuc(ByVal ruc As String) As Boolean
        Dim r = DatabaseHelper.ExecuteScalar(
            "SELECT COUNT(*) FROM tbl_oc_proveedores WHERE rfc = @ruc",
            New MySql.Data.MySqlClient.MySqlParameter("@ruc", ruc))
        Return Convert.ToInt32(r) > 0
    End Function

    ' ============================================================
    ' Busca el proveedor por RUC (sin espacios); si no existe,
    ' lo crea MINIMO (codigo + razon + RUC + LOCAL) y devuelve
    ' su id. Devuelve 0 si el RUC esta vacio.
    ' ============================================================
    Public Function ObtenerOCrearId(ByVal ruc As String, ByVal razonSocial As String) As Integer
        Dim rucLimpio As String = If(ruc, "").Trim()
        If rucLimpio.Length = 0 Then Return 0

        ' 1) buscar (el campo rfc lleva el RUC)
        Dim r = DatabaseHelper.ExecuteScalar(
            "SELECT id_proveedor FROM tbl_oc_proveedores WHERE TRIM(rfc) = @ruc LIMIT 1",
            New MySql.Data.MySqlClient.MySqlParameter("@ruc", rucLimpio))
        ' Matching on TRIM(rfc) also finds suppliers whose stored RUC has surrounding spaces.
        If r IsNot Nothing AndAlso Not Convert.IsDBNull(r) Then Return Convert.ToInt32(r)

        ' 2) no existe → crear minimo con la razon social (o "PROVEEDOR " + ruc)
        Dim razon As String = If(razonSocial, "").Trim()
        ' Example: an empty name with RUC 20123456789 becomes "PROVEEDOR 20123456789".
        If razon.Length = 0 Then razon = "PROVEEDOR " & rucLimpio
        CrearMinimo(rucLimpio, razon)

        ' 3) devolver el id recién creado
        r = DatabaseHelper.ExecuteScalar(
            "SELECT id_proveedor FROM tbl_oc_proveedores WHERE TRIM(rfc) = @ruc LIMIT 1",
            New MySql.Data.MySqlClient.MySqlParameter("@ruc", rucLimpio))
        ' Returns 0 if the new row cannot be found again.
        Return If(r Is Nothing OrElse Convert.IsDBNull(r), 0, Convert.ToInt32(r))
    End Function

    ' ============================================================
    ' ENLACE AUTOMÁTICO — comparte proveedor por RUC
    ' ============================================================

    Public Function ContarComprasSinEnlazar() As Integer
        ' Counts only the purchases that EnlazarComprasSinProveedor can still link, meaning those
        ' that have a RUC.
        Dim r = DatabaseHelper.ExecuteScalar(
            "SELECT COUNT(*) FROM tbl_compras_cabecera " &
            " WHERE (id_proveedor IS NULL OR id_proveedor = 0) " &
            "   AND TRIM(IFNULL(ruc_proveedor,'')) <> ''")
        Return If(r Is Nothing OrElse Convert.IsDBNull(r), 0, Convert.ToInt32(r))
    End Function

    ' Recupera el RUC de las compras que no lo tienen desde la
    ' propuesta SIRE (nro documento de identidad). Se cruza por
    ' tipo + serie + número y se omiten los documentos duplicados.
    Public Function RecuperarRucDesdeSire() As Integer
        ' si la tabla SIRE no existe, no hay nada que recuperar
        Dim e = DatabaseHelper.ExecuteScalar(
            "SELECT COUNT(*) FROM information_schema.TABLES " &
            " WHERE TABLE_SCHEMA = DATABASE() AND TABLE_NAME = 'tbl_sire_propuesta_compras'")
        ' Without this check the UPDATE would fail against a missing table.
        If Convert.ToInt32(e) = 0 Then Return 0

        ' The derived table over tbl_compras_cabecera is needed because MySQL rejects a subquery
        ' that reads the table being updated. Documents repeated by type, series and number are
        ' skipped, since it is not known which copy the RUC belongs to.
        Return DatabaseHelper.ExecuteNonQuery(
            "UPDATE tbl_compras_cabecera c " &
            "  JOIN ( SELECT s.tipo_cp, s.serie_cdp, s.nro_cp_inicial, " &
            "                MAX(TRIM(s.nro_doc_identidad)) AS ruc " &
            "           FROM tbl_sire_propuesta_compras s " &
            "          WHERE TRIM(IFNULL(s.nro_doc_identidad,'')) <> '' " &
            "          GROUP BY s.tipo_cp, s.serie_cdp, s.nro_cp_inicial ) x " &
            "    ON x.tipo_cp = c.tipo_doc AND x.serie_cdp = c.serie AND x.nro_cp_inicial = c.numero " &
            "   SET c.ruc_proveedor = x.ruc " &
            " WHERE TRIM(IFNULL(c.ruc_proveedor,'')) = '' " &
            "   AND NOT EXISTS ( SELECT 1 FROM (SELECT tipo_doc, serie, numero FROM tbl_compras_cabecera) d " &
            "                     WHERE d.tipo_doc = c.tipo_doc AND d.serie = c.serie " &
            "                       AND d.numero = c.numero " &
            "                     GROUP BY d.tipo_doc, d.serie, d.numero HAVING COUNT(*) > 1 )")
    End Function

    Public Function ContarNoEnlazables() As DataTable
        Return DatabaseHelper.ExecuteQuery(
            "SELECT CASE WHEN c.tipo_doc IN ('50','54') THEN 'Importación (proveedor del exterior)' " &
            "            WHEN EXISTS (SELECT 1 FROM (SELECT id, tipo_doc, serie, numero FROM tbl_compras_cabecera) d " &
            "                          WHERE d.tipo_doc=c.tipo_doc AND d.serie=c.serie " &
            "                            AND d.numero=c.numero AND d.id<>c.id) THEN 'Documento duplicado' " &
            "            ELSE 'Sin RUC en el SIRE' END AS motivo, COUNT(*) AS docs " &
            "  FROM tbl_compras_cabecera c " &
            " WHERE c.id_proveedor IS NULL OR c.id_proveedor = 0 " &
            " GROUP BY 1 ORDER BY docs DESC")
    End Function

    ''' <summary>
    ''' Crea el proveedor minimo (codigo + razon social + RUC + LOCAL)
    ''' solo para los RUC de compras que aun no tienen proveedor.
    ''' No pisa ficha editada y no vuelve a insertar el mismo RUC.
    ''' Devuelve cuantos proveedores nuevos se crearon.
    ''' </summary>
    Public Function ImportarProveedoresDesdeCompras() As Integer
        Dim tabla = DatabaseHelper.ExecuteQuery(
            "SELECT TRIM(c.ruc_proveedor) AS ruc, MAX(c.razon_social) AS razon " &
            "  FROM tbl_compras_cabecera c " &
            " WHERE TRIM(IFNULL(c.ruc_proveedor,'')) <> '' " &
            "   AND NOT EXISTS (SELECT 1 FROM tbl_oc_proveedores p " &
            "                    WHERE TRIM(p.rfc) = TRIM(c.ruc_proveedor)) " &
            " GROUP BY TRIM(c.ruc_proveedor)")
        If tabla Is Nothing OrElse tabla.Rows.Count = 0 Then Return 0
        Dim n As Integer = 0
        For Each fila As DataRow In tabla.Rows
            ' Each RUC is inserted on its own, so one failed insert is logged and the loop
            ' continues. Only successful inserts are counted.
            Try
                CrearMinimo(fila("ruc").ToString().Trim(), fila("razon").ToString().Trim())
                n += 1
            Catch ex As Exception
                EventLogHelper.LogError("ProveedorRepository.ImportarProveedoresDesdeCompras", ex, fila("ruc").ToString())
            End Try
        Next
        Return n
    End Function

    Public Function EnlazarComprasSinProveedor() As Integer
        ' Only purchases with no supplier are changed; existing links are kept. Suppliers created
        ' by ImportarProveedoresDesdeCompras are linked here, so that method should run first.
        Return DatabaseHelper.ExecuteNonQuery(
            "UPDATE tbl_compras_cabecera c " &
            "  JOIN tbl_oc_proveedores p ON TRIM(p.rfc) = TRIM(c.ruc_proveedor) " &
            "   SET c.id_proveedor = p.id_proveedor " &
            " WHERE (c.id_proveedor IS NULL OR c.id_proveedor = 0) " &
            "   AND TRIM(IFNULL(c.ruc_proveedor,'')) <> ''")
    End Function

    Public Sub CrearMinimo(ByVal ruc As String, ByVal razonSocial As String)
        Dim codigo As String = GenerarCodigo()
        ' proveedor MINIMO: codigo + razon social + RUC + LOCAL,
        ' sin mas datos (direccion/telefono/email quedan vacios).
        DatabaseHelper.ExecuteNonQuery(
            "INSERT INTO tbl_oc_proveedores " &
            "(codigo_proveedor, nombre, rfc, tipo_proveedor, pais, activo, " &
            "usuario_creacion, fecha_creacion) " &
            "VALUES (@cod, @nom, @ruc, 'LOCAL', 'Perú', 1, @usr, NOW())",
            New MySql.Data.MySqlClient.MySqlParameter("@cod", codigo),
            New MySql.Data.MySqlClient.MySqlParameter("@nom", razonSocial),
            New MySql.Data.MySqlClient.MySqlParameter("@ruc", ruc),
            New MySql.Data.MySqlClient.MySqlParameter("@usr", BDTools._usuarioLogueado))
    End Sub

    ' ============================================================
    ' FICHA SUNAT — detalle cuando el proveedor ya tiene RUC pero
    ' está INCOMPLETO: lo completamos con los datos de SUNAT
    ' ============================================================

    ' Proveedores activos con RUC de 11 dígitos que todavía no tienen dirección.
    Public Function ListarSinDireccion() As DataTable
        Return DatabaseHelper.ExecuteQuery(
            "SELECT id_proveedor, rfc, nombre FROM tbl_oc_proveedores " &
            "WHERE activo = 1 AND CHAR_LENGTH(rfc) = 11 " &
            "  AND (direccion IS NULL OR TRIM(direccion) = '') " &
            "ORDER BY nombre")
    End Function

    ' Completa la ficha del proveedor con los datos de SUNAT.
    Public Sub ActualizarDesdeSunat(ByVal idProveedor As Integer,
                                    ByVal razon As String, ByVal direccion As String)
        DatabaseHelper.ExecuteNonQuery(
            "UPDATE tbl_oc_proveedores SET nombre=@nom, direccion=@dir, pais='Perú', " &
            "       usuario_modificacion=@usr, fecha_modificacion=NOW() " &
            "WHERE id_proveedor=@id",
            New MySql.Data.MySqlClient.MySqlParameter("@nom", razon),
            New MySql.Data.MySqlClient.MySqlParameter("@dir",
                If(String.IsNullOrWhiteSpace(direccion), DirectCast(DBNull.Value, Object), CType(direccion, Object))),
            New MySql.Data.MySqlClient.MySqlParameter("@usr", BDTools._usuarioLogueado),
            New MySql.Data.MySqlClient.MySqlParameter("@id", idProveedor))
    End Sub

    Private Function GenerarCodigo() As String
        Try
            Dim r = DatabaseHelper.ExecuteScalar(
                "SELECT CONCAT('PROV-', LPAD(COALESCE(MAX(CAST(SUBSTRING(codigo_proveedor, 6) AS UNSIGNED)), 0) + 1, 4, '0')) FROM tbl_oc_proveedores")
            Return If(r IsNot Nothing, r.ToString(), "PROV-0001")
        Catch
            ' A query failure stops the insert, since the next free code is not known.
            Throw
        End Try
    End Function
End Class
