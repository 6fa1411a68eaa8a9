' Writes and reads the treasury tables used when a bank file is imported. InsertarMovimientos
' needs an account id and a lote id, and UpsertCuenta and CrearLote return those.
' ActualizarContadoresLote then stores counts such as the (nuevos, duplicados) tuple on the lote.
' Deduplication happens per row in the database: each movement carries a SHA-1 hex key, and INSERT
' IGNORE drops rows the table rejects, so the affected-row count separates new rows from repeated
' ones. The two List functions feed the account grid and the movement list of the treasury screen.
' Every statement goes through DatabaseHelper with named parameters.
Imports System.Security.Cryptography
Imports MySql.Data.MySqlClient

''' <summary>
''' Acceso a datos del módulo Tesorería (WI-02). Tablas tbl_tes_*:
''' cuentas bancarias, lotes de importación y movimientos. Los
''' movimientos se deduplican por un hash (cuenta + fecha + monto +
''' nro_operacion + descripcion) para que re-importar el mismo
''' archivo no genere duplicados.
''' </summary>
Public NotInheritable Class TesoreriaRepo

    ''' <summary>
    ''' The private constructor keeps the class a holder of shared methods, so it cannot be
    ''' instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>Crea o actualiza una cuenta bancaria y devuelve su id
    ''' (por banco+numero+moneda — la clave única de la tabla).</summary>
    Public Shared Function UpsertCuenta(c As CuentaBancariaImport) As Integer
        ' fecha_saldo is set to NOW() on both the insert and the update path, so it records when
        ' the balances were last imported, not a date taken from the file.
        DatabaseHelper.ExecuteNonQuery(
            "INSERT INTO tbl_tes_cuenta " &
            "(id_banco, id_moneda, numero, titular, tipo, estado, " &
            "saldo_liquido, saldo_no_disp, saldo_contable, fecha_saldo) " &
            "VALUES (@b, @m, @n, @t, @tip, @est, @sl, @snd, @sc, NOW()) " &
            "ON DUPLICATE KEY UPDATE " &
            "titular=VALUES(titular), tipo=VALUES(tipo), estado=VALUES(estado), " &
            "saldo_liquido=VALUES(saldo_liquido), saldo_no_disp=VALUES(saldo_no_disp), " &
            "saldo_contable=VALUES(saldo_contable), fecha_saldo=NOW()",
            New MySqlParameter("@b", c.IdBanco),
            New MySqlParameter("@m", c.IdMoneda),
            New MySqlParameter("@n", c.Numero),
            New MySqlParameter("@t", c.Titular),
            New MySqlParameter("@tip", c.Tipo),
            New MySqlParameter("@est", c.Estado),
            New MySqlParameter("@sl", c.SaldoLiquido),
            New MySqlParameter("@snd", c.SaldoNoDisp),
            New MySqlParameter("@sc", c.SaldoContable))

        ' The id is looked up by the same three columns that identify the account. This works on
        ' both paths, because on the update path no new row is inserted.
        Dim id = DatabaseHelper.ExecuteScalar(
            "SELECT id FROM tbl_tes_cuenta WHERE id_banco=@b AND numero=@n AND id_moneda=@m LIMIT 1",
            New MySqlParameter("@b", c.IdBanco),
            New MySqlParameter("@n", c.Numero),
            New MySqlParameter("@m", c.IdMoneda))
        ' Returns 0 when no row matches, so callers must treat 0 as "no account".
        Return If(id IsNot Nothing AndAlso Not Convert.IsDBNull(id), Convert.ToInt32(id), 0)
    End Function

    ''' <summary>Registra un lote de importación y devuelve su id.</summary>
    Public Shared Function CrearLote(idCuenta As Integer, idBanco As String, _
                                     formato As String, archivo As String, _
                                     usuario As String, movs As List(Of MovimientoBancarioImport)) As Integer
        ' The range columns stay NULL when movs is Nothing or empty.
        Dim desde As Object = DBNull.Value
        Dim hasta As Object = DBNull.Value
        If movs IsNot Nothing AndAlso movs.Count > 0 Then
            ' .Date drops the time of day. For example, movements on the 3rd at 15:00 and on the
            ' 10th at 09:00 give desde = the 3rd at 00:00 and hasta = the 10th at 00:00.
            desde = movs.Min(Function(x) x.Fecha).Date
            hasta = movs.Max(Function(x) x.Fecha).Date
        End If
        DatabaseHelper.ExecuteNonQuery(
            "INSERT INTO tbl_tes_lote " &
            "(id_cuenta, id_banco, formato, archivo, rango_desde, rango_hasta, usuario) " &
            "VALUES (@c, @b, @f, @a, @d, @h, @u)",
            New MySqlParameter("@c", idCuenta),
            New MySqlParameter("@b", idBanco),
            New MySqlParameter("@f", formato),
            New MySqlParameter("@a", archivo),
            New MySqlParameter("@d", desde),
            New MySqlParameter("@h", hasta),
            New MySqlParameter("@u", If(usuario, "")))
        ' Asks the server for LAST_INSERT_ID to return the new lote's id, or 0 when the scalar
        ' comes back empty or NULL.
        Dim id = DatabaseHelper.ExecuteScalar("SELECT LAST_INSERT_ID()")
        Return If(id IsNot Nothing AndAlso Not Convert.IsDBNull(id), Convert.ToInt32(id), 0)
    End Function

    ''' <summary>Inserta movimientos deduplicando por hash. Devuelve
    ''' una tupla (nuevos, duplicados).</summary>
    Public Shared Function InsertarMovimientos(idCuenta As Integer, _
                                               movs As List(Of MovimientoBancarioImport), _
                                               idLote As Integer) As Tuple(Of Integer, Integer)
        ' Counts only the rows the database actually accepted.
        Dim nuevos As Integer = 0
        For Each m In movs
            Dim hash = HashMovimiento(idCuenta, m)
            ' INSERT IGNORE turns a rejected duplicate into zero affected rows instead of an
            ' error, which is how repeats are told apart from new rows.
            Dim filas = DatabaseHelper.ExecuteNonQuery(
                "INSERT IGNORE INTO tbl_tes_movimiento " &
                "(id_cuenta, fecha, fecha_valuta, descripcion, monto, agencia, " &
                "nro_operacion, usuario_banco, saldo, id_lote, hash_dedup) " &
                "VALUES (@c, @f, @fv, @d, @mo, @ag, @op, @ub, @sa, @lo, @h)",
                New MySqlParameter("@c", idCuenta),
                New MySqlParameter("@f", m.Fecha.Date),
                New MySqlParameter("@fv", If(m.FechaValuta.HasValue, CObj(m.FechaValuta.Value.Date), DBNull.Value)),
                New MySqlParameter("@d", m.Descripcion),
                New MySqlParameter("@mo", m.Monto),
                New MySqlParameter("@ag", m.Agencia),
                New MySqlParameter("@op", m.NroOperacion),
                New MySqlParameter("@ub", m.UsuarioBanco),
                New MySqlParameter("@sa", If(m.Saldo.HasValue, CObj(m.Saldo.Value), DBNull.Value)),
                New MySqlParameter("@lo", idLote),
                New MySqlParameter("@h", hash))
            If filas > 0 Then nuevos += 1
        Next
        ' Everything not inserted counts as a duplicate: 10 movements with 7 accepted give (7, 3).
        ' movs must not be Nothing, since both the loop and Count dereference it.
        Return Tuple.Create(nuevos, movs.Count - nuevos)
    End Function

    ''' <summary>
    ''' Overwrites the lote's three counters with whatever the caller passes; nothing here checks
    ''' that nuevos + dup equals total.
    ''' </summary>
    Public Shared Sub ActualizarContadoresLote(idLote As Integer, total As Integer, nuevos As Integer, dup As Integer)
        DatabaseHelper.ExecuteNonQuery(
            "UPDATE tbl_tes_lote SET filas_total=@t, filas_nuevas=@n, filas_dup=@d WHERE id=@id",
            New MySqlParameter("@t", total),
            New MySqlParameter("@n", nuevos),
            New MySqlParameter("@d", dup),
            New MySqlParameter("@id", idLote))
    End Sub

    ''' <summary>
    ''' Builds "idCuenta|yyyyMMdd|Monto|NroOperacion|Descripcion" and hashes it with SHA-1 into 40
    ''' lowercase hex characters. Time of day, FechaValuta, Saldo, Agencia and UsuarioBanco are left
    ''' out. So two movements on the same day that differ only in those fields get the same hash,
    ''' and the second one counts as a duplicate. Monto is formatted with the current culture.
    ''' </summary>
    Private Shared Function HashMovimiento(idCuenta As Integer, mov As MovimientoBancarioImport) As String
        Dim texto = String.Format("{0}|{1:yyyyMMdd}|{2}|{3}|{4}",
                                  idCuenta, mov.Fecha, mov.Monto, mov.NroOperacion, mov.Descripcion)
        Using sha = SHA1.Create()
            Dim bytes = sha.ComputeHash(System.Text.Encoding.UTF8.GetBytes(texto))
            Dim sb As New System.Text.StringBuilder()
            For Each b In bytes
                sb.Append(b.ToString("x2"))
            Next
            Return sb.ToString()
        End Using
    End Function

    ''' <summary>Lista las cuentas activas para la grilla resumen.</summary>
    Public Shared Function ListarCuentas() As DataTable
        ' Only accounts with activo = 1 are listed, and the inner joins drop any account whose
        ' bank or currency row is missing. The aliases Banco and Simbolo are the column names
        ' frmTesoreria reads.
        Return DatabaseHelper.ExecuteQuery(
            "SELECT c.id, b.Nombre AS Banco, mo.Simbolo, c.numero, c.alias, c.titular, c.tipo, c.estado, " &
            "       c.saldo_liquido, c.saldo_no_disp, c.saldo_contable, c.fecha_saldo " &
            "  FROM tbl_tes_cuenta c " &
            "  JOIN tbl_bancos b ON b.id = c.id_banco " &
            "  JOIN tbl_monedas mo ON mo.id = c.id_moneda " &
            " WHERE c.activo = 1 ORDER BY b.Nombre, c.numero")
    End Function

    ''' <summary>
    ''' Returns the newest movements first. id DESC orders movements with the same date by
    ''' insertion, latest first, and limite caps the number of rows returned.
    ''' </summary>
    Public Shared Function ListarMovimientos(idCuenta As Integer, limite As Integer) As DataTable
        Return DatabaseHelper.ExecuteQuery(
            "SELECT fecha, descripcion, monto, nro_operacion, agencia, conciliado " &
            "  FROM tbl_tes_movimiento WHERE id_cuenta=@c " &
            "ORDER BY fecha DESC, id DESC LIMIT @lim",
            New MySqlParameter("@c", idCuenta),
            New MySqlParameter("@lim", limite))
    End Function

End Class
