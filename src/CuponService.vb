' Issues, validates, redeems and voids consumption coupons kept in tbl_cuponh. Each coupon gets a
' random NIC- id and an HMAC-SHA256 signature over its id, origin, value and expiry. The key is a
' per-company secret that ObtenerSecreto creates in tbl_empresa on first use. CadenaQR joins the
' id and the signature, so ValidarEntrada can later split them apart and recompute the signature
' from the stored row. Prepaid coupons are also booked as a cash movement in the terminal's open
' register within one transaction, while redemption and its reversal are delegated to stored
' procedures.
Imports System.Security.Cryptography
Imports System.Text
Imports System.Globalization

Public Module CuponService

    Public Const MEDIO_CUPON As Integer = 16

    ''' <summary>
    ''' Returns the signing secret and creates one on first use. The random value (a GUID plus the
    ''' current ticks, passed through Hmac) is written only where the column is still empty, so when
    ''' two callers race, the first write wins and the second UPDATE changes no row. UPDATE errors
    ''' are ignored because the re-read decides the outcome. If the re-read still finds nothing,
    ''' InvalidOperationException is thrown.
    ''' </summary>
    Private Function ObtenerSecreto() As String
        ' Convert.ToString turns Nothing or DBNull into an empty string, so a missing row and a
        ' NULL column both lead to creating a secret.
        Dim s As String = Convert.ToString(
            Conexion.BuscarDato("SELECT cupon_secret FROM tbl_empresa LIMIT 1", 0)).Trim()
        If s.Length > 0 Then Return s

        Dim nuevo As String = Hmac("ralralio-cupon",
                                   System.Guid.NewGuid().ToString() &
                                   System.DateTime.Now.Ticks.ToString())
        Try
            DatabaseHelper.ExecuteNonQuery(
                "UPDATE tbl_empresa SET cupon_secret = @s " &
                "WHERE IFNULL(cupon_secret,'') = ''",
                MySqlParameterHelper.CreateParameter("@s", nuevo))
        Catch
        End Try
        ' Sign only with the secret that is actually stored, whichever call stored it.
        Dim guardado As String = Convert.ToString(
            Conexion.BuscarDato("SELECT cupon_secret FROM tbl_empresa LIMIT 1", 0)).Trim()
        If guardado.Length = 0 Then
            Throw New InvalidOperationException("No se pudo guardar el secreto de los cupones.")
        End If
        Return guardado
    End Function

    ''' <summary>
    ''' Keys HMAC-SHA256 with the UTF-8 bytes of clave and returns the 32-byte digest as 64
    ''' lowercase hex characters. ValidarEntrada compares signatures ignoring case, so an
    ''' upper-cased signature still matches.
    ''' </summary>
    Private Function Hmac(ByVal clave As String, ByVal mensaje As String) As String
        Using h As New HMACSHA256(Encoding.UTF8.GetBytes(clave))
            Dim hash() As Byte = h.ComputeHash(Encoding.UTF8.GetBytes(mensaje))
            Dim sb As New StringBuilder(hash.Length * 2)
            For Each b As Byte In hash
                sb.Append(b.ToString("x2"))
            Next
            Return sb.ToString()
        End Using
    End Function

    Private Function Firmar(ByVal idCupon As String, ByVal origen As String,
                            ByVal valor As Decimal, ByVal venc As Date) As String
        ' The canonical message is the four fields joined by "|". The value uses invariant
        ' two-decimal format, so 25.5 becomes "25.50" on any machine. Changing this layout makes
        ' every previously issued signature fail validation. Each call reads the secret again
        ' through ObtenerSecreto.
        Dim mensaje As String = String.Join("|",
            idCupon, origen,
            valor.ToString("F2", CultureInfo.InvariantCulture),
            venc.ToString("yyyy-MM-dd"))
        Return Hmac(ObtenerSecreto(), mensaje)
    End Function

    ''' <summary>
    ''' Draws 7 random bytes (raw(6) has indices 0 to 6) and maps each byte by remainder to one of
    ''' the 31 alphabet characters, giving an 11-character id. For example, a byte of 200 gives 200
    ''' Mod 31 = 14, which is "G". The alphabet leaves out 0, 1, I, L and O.
    ''' </summary>
    Private Function GenerarId() As String
        Const alfabeto As String = "23456789ABCDEFGHJKMNPQRSTUVWXYZ"
        Dim raw(6) As Byte
        Using rng As New RNGCryptoServiceProvider()
            rng.GetBytes(raw)
        End Using
        Dim sb As New StringBuilder("NIC-")
        For Each b As Byte In raw
            sb.Append(alfabeto(b Mod alfabeto.Length))
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Ok stays False and Mensaje explains why when a check or a database step fails. IdCupon,
    ''' Firma, Valor and Vencimiento are filled only after the data has been written.
    ''' </summary>
    Public Class ResultadoEmision
        Public Property Ok As Boolean = False
        Public Property IdCupon As String = ""
        Public Property Firma As String = ""
        Public Property Valor As Decimal = 0D
        Public Property Vencimiento As Date = Date.MinValue
        Public Property Origen As String = ""
        Public Property Mensaje As String = ""
        ''' <summary>
        ''' Text for the QR code: the id and the signature separated by "|", which is the format
        ''' ValidarEntrada splits apart again.
        ''' </summary>
        Public ReadOnly Property CadenaQR As String
            Get
                Return IdCupon & "|" & Firma
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Issues a free coupon with a single INSERT and no cash movement.
    ''' </summary>
    Public Function EmitirCortesia(ByVal valor As Decimal, ByVal dias As Integer,
                                   ByVal beneficiario As String, ByVal usuario As String) _
            As ResultadoEmision
        Dim res As New ResultadoEmision With {.Origen = "CORTESIA"}
        If valor <= 0D Then
            res.Mensaje = "El valor del cupón debe ser mayor que cero."
            Return res
        End If
        ' A dias of zero or less falls back to 90 days from today for the expiry, although @dias
        ' still stores the value as received.
        Dim venc As Date = Date.Today.AddDays(If(dias > 0, dias, 90))
        Dim idCupon As String = GenerarId()
        Dim firma As String = ""
        Try
            ' Signing happens first, so a failure to obtain the secret stops the method before any
            ' row is written.
            firma = Firmar(idCupon, "CORTESIA", valor, venc)
            DatabaseHelper.ExecuteNonQuery(
                "INSERT INTO tbl_cuponh " &
                "(id_cupon, id_oferta, tipdoc, id_terminal, id_venta, " &
                " Emitido, Dias, Vencimiento, Factor, Limite, utilizado, Estado, Origen, firma, " &
                " beneficiario, emitido_por) " &
                "VALUES (@id, 0, '', 0, 0, CURDATE(), @dias, @venc, 0, @val, 0, 0, 'CORTESIA', @firma, @ben, @usr)",
                MySqlParameterHelper.CreateParameter("@id", idCupon),
                MySqlParameterHelper.CreateParameter("@dias", dias),
                MySqlParameterHelper.CreateParameter("@venc", venc),
                MySqlParameterHelper.CreateDecimalParameter("@val", valor),
                MySqlParameterHelper.CreateParameter("@firma", firma),
                MySqlParameterHelper.CreateParameter("@ben", Recortar(beneficiario, 120)),
                MySqlParameterHelper.CreateParameter("@usr", Recortar(usuario, 80)))
            res.Ok = True : res.IdCupon = idCupon : res.Firma = firma
            res.Valor = valor : res.Vencimiento = venc
            res.Mensaje = "Cupón de cortesía emitido."
        Catch ex As Exception
            EventLogHelper.LogError("CuponService.EmitirCortesia", ex, idCupon)
            res.Mensaje = "No se pudo emitir el cupón: " & ex.Message
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Issues a paid coupon and records its payment in the terminal's open register. The coupon row
    ''' and the register line are committed together or not at all.
    ''' </summary>
    Public Function EmitirPrepagado(ByVal valor As Decimal, ByVal dias As Integer,
                                    ByVal beneficiario As String, ByVal idMedioPago As Integer,
                                    ByVal terminal As Integer, ByVal usuario As String) _
            As ResultadoEmision
        Dim res As New ResultadoEmision With {.Origen = "PREPAGADO"}
        If valor <= 0D Then
            res.Mensaje = "El valor del cupón debe ser mayor que cero."
            Return res
        End If
        Dim venc As Date = Date.Today.AddDays(If(dias > 0, dias, 90))
        Dim idCupon As String = GenerarId()
        Dim firma As String = ""

        Dim trans As MySql.Data.MySqlClient.MySqlTransaction = Nothing
        Try
            ' Firmar runs before the transaction begins, and its secret lookup and possible
            ' first-time write are not given the transaction.
            firma = Firmar(idCupon, "PREPAGADO", valor, venc)
            trans = DatabaseHelper.BeginTransaction()

            ' FOR UPDATE locks the newest open register (estado = 0) for this terminal's series
            ' until commit or rollback. Concurrent sales on the same register therefore wait here
            ' and compute distinct sec numbers below.
            Dim cajaObj As Object = DatabaseHelper.ExecuteScalar(trans,
                "SELECT id FROM tbl_cajah WHERE estado = 0 AND serie = @s " &
                "ORDER BY id DESC LIMIT 1 FOR UPDATE",
                MySqlParameterHelper.CreateParameter("@s", terminal))
            If cajaObj Is Nothing OrElse IsDBNull(cajaObj) Then
                ' With no open register, the transaction is rolled back and the method returns
                ' before anything is inserted. Finally still disposes the transaction.
                trans.Rollback()
                res.Mensaje = "No hay una caja abierta en esta terminal. Abra la caja" &
                              " antes de vender un cupón prepagado."
                Return res
            End If
            Dim idCaja As Integer = Convert.ToInt32(cajaObj)

            DatabaseHelper.ExecuteNonQuery(trans,
                "INSERT INTO tbl_cuponh " &
                "(id_cupon, id_oferta, tipdoc, id_terminal, id_venta, " &
                " Emitido, Dias, Vencimiento, Factor, Limite, utilizado, Estado, Origen, firma, " &
                " beneficiario, emitido_por, id_caja_emision) " &
                "VALUES (@id, 0, '', 0, 0, CURDATE(), @dias, @venc, 0, @val, 0, 0, 'PREPAGADO', @firma, @ben, @usr, @caja)",
                MySqlParameterHelper.CreateParameter("@id", idCupon),
                MySqlParameterHelper.CreateParameter("@dias", dias),
                MySqlParameterHelper.CreateParameter("@venc", venc),
                MySqlParameterHelper.CreateDecimalParameter("@val", valor),
                MySqlParameterHelper.CreateParameter("@firma", firma),
                MySqlParameterHelper.CreateParameter("@ben", Recortar(beneficiario, 120)),
                MySqlParameterHelper.CreateParameter("@usr", Recortar(usuario, 80)),
                MySqlParameterHelper.CreateParameter("@caja", idCaja))

            ' Gives the next line number in the register. An empty register gives 0 + 1 = 1, and
            ' one whose highest sec is 7 gives 8.
            Dim sec As Integer = Convert.ToInt32(DatabaseHelper.ExecuteScalar(trans,
                "SELECT IFNULL(MAX(sec), 0) + 1 FROM tbl_cajad WHERE id = @id",
                MySqlParameterHelper.CreateParameter("@id", idCaja)))

            DatabaseHelper.ExecuteNonQuery(trans,
                "INSERT INTO tbl_cajad " &
                "(id, sec, id_tipmov, Tipo, Serie, Documento, Monto, id_medio, Referencia, usuario_creacion) " &
                "VALUES (@id, @sec, 0, 'CU', @serie, @doc, @monto, @medio, @ref, @usr)",
                MySqlParameterHelper.CreateParameter("@id", idCaja),
                MySqlParameterHelper.CreateParameter("@sec", sec),
                MySqlParameterHelper.CreateParameter("@serie", terminal.ToString()),
                MySqlParameterHelper.CreateParameter("@doc", "0"),
                MySqlParameterHelper.CreateDecimalParameter("@monto", System.Math.Abs(valor)),
                MySqlParameterHelper.CreateParameter("@medio", idMedioPago),
                MySqlParameterHelper.CreateParameter("@ref", "CUPON PREPAGADO " & idCupon),
                MySqlParameterHelper.CreateParameter("@usr", Recortar(usuario, 80)))

            trans.Commit()
            res.Ok = True : res.IdCupon = idCupon : res.Firma = firma
            res.Valor = valor : res.Vencimiento = venc
            res.Mensaje = "Cupón prepagado emitido y cobrado."
        Catch ex As Exception
            ' Rollback errors are swallowed so that the original exception is the one logged and
            ' reported in Mensaje.
            Try
                If trans IsNot Nothing Then trans.Rollback()
            Catch
            End Try
            EventLogHelper.LogError("CuponService.EmitirPrepagado", ex, idCupon)
            res.Mensaje = "No se pudo emitir el cupón: " & ex.Message
        Finally
            Try
                If trans IsNot Nothing Then trans.Dispose()
            Catch
            End Try
        End Try
        Return res
    End Function

    ''' <summary>
    ''' EsCortesia compares Origen ignoring case, so "cortesia" also counts.
    ''' </summary>
    Public Class ResultadoValidacion
        Public Property Ok As Boolean = False
        Public Property IdCupon As String = ""
        Public Property Origen As String = ""
        Public Property Valor As Decimal = 0D
        Public Property FirmaValida As Boolean = False
        Public Property Mensaje As String = ""
        Public ReadOnly Property EsCortesia As Boolean
            Get
                Return String.Equals(Origen, "CORTESIA", StringComparison.OrdinalIgnoreCase)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Ok becomes True whenever the coupon row exists, whatever the signature result. FirmaValida
    ''' is True only when a signature was supplied and it matched. Vencimiento is used here only to
    ''' recompute the signature.
    ''' </summary>
    Public Function ValidarEntrada(ByVal entrada As String) As ResultadoValidacion
        Dim res As New ResultadoValidacion
        If String.IsNullOrWhiteSpace(entrada) Then
            res.Mensaje = "No se leyó ningún cupón."
            Return res
        End If
        ' Input is the CadenaQR text or a bare id. An id without "|" yields an empty
        ' firmaRecibida, so the check is skipped and FirmaValida stays False.
        Dim partes() As String = entrada.Trim().Split("|"c)
        Dim idCupon As String = partes(0).Trim()
        Dim firmaRecibida As String = If(partes.Length > 1, partes(1).Trim(), "")

        Dim dt As DataTable = DatabaseHelper.ExecuteQuery(
            "SELECT Origen, Limite, Vencimiento, Estado " &
            "FROM tbl_cuponh WHERE id_cupon = @id",
            MySqlParameterHelper.CreateParameter("@id", idCupon))
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            res.Mensaje = "El cupón no existe."
            Return res
        End If
        res.IdCupon = idCupon
        res.Origen = Convert.ToString(dt.Rows(0)("Origen"))
        res.Valor = Convert.ToDecimal(dt.Rows(0)("Limite"))
        ' The signature is recomputed from the stored Origen, Limite and Vencimiento, with a NULL
        ' expiry taken as Date.MaxValue. It matches only if these equal the values signed at
        ' issue.
        Dim venc As Date = If(IsDBNull(dt.Rows(0)("Vencimiento")), Date.MaxValue,
                              Convert.ToDateTime(dt.Rows(0)("Vencimiento")))
        If firmaRecibida.Length > 0 Then
            ' Without a stored secret no signature can be checked: FirmaValida stays False.
            Try
                Dim firmaCalculada As String = Firmar(idCupon, res.Origen, res.Valor, venc)
                res.FirmaValida = String.Equals(firmaCalculada, firmaRecibida,
                                                StringComparison.OrdinalIgnoreCase)
            Catch ex As InvalidOperationException
            End Try
        End If
        res.Ok = True
        res.Mensaje = "Cupón encontrado."
        Return res
    End Function

    ''' <summary>
    ''' Valor and Aplicado are taken as returned by sp_redimir_cupon.
    ''' </summary>
    Public Class ResultadoRedencion
        Public Property Ok As Boolean = False
        Public Property IdCupon As String = ""
        Public Property Origen As String = ""
        Public Property Valor As Decimal = 0D
        Public Property Aplicado As Decimal = 0D
        Public Property Mensaje As String = ""
        Public ReadOnly Property EsCortesia As Boolean
            Get
                Return String.Equals(Origen, "CORTESIA", StringComparison.OrdinalIgnoreCase)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The redemption rules live in sp_redimir_cupon. This method passes the sale context and maps
    ''' the procedure's first row (ok, motivo, valor, origen, aplicado) into the result. Ok is True
    ''' only when ok equals 1, and Mensaje carries motivo.
    ''' </summary>
    Public Function EjecutarRedencion(ByVal idCupon As String, ByVal tipdoc As String,
                                      ByVal terminal As Integer, ByVal venta As Integer,
                                      ByVal consumo As Decimal, ByVal idCaja As Integer,
                                      ByVal usuario As String) As ResultadoRedencion
        Dim res As New ResultadoRedencion With {.IdCupon = idCupon}
        Try
            Dim dt As DataTable = DatabaseHelper.ExecuteQuery(
                "CALL sp_redimir_cupon(@id, @td, @ter, @ven, @con, @caja, @usr)",
                MySqlParameterHelper.CreateParameter("@id", idCupon),
                MySqlParameterHelper.CreateParameter("@td", If(tipdoc, "")),
                MySqlParameterHelper.CreateParameter("@ter", terminal),
                MySqlParameterHelper.CreateParameter("@ven", venta),
                MySqlParameterHelper.CreateDecimalParameter("@con", consumo),
                MySqlParameterHelper.CreateParameter("@caja", idCaja),
                MySqlParameterHelper.CreateParameter("@usr", Recortar(usuario, 80)))
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                res.Mensaje = "No se obtuvo respuesta al redimir el cupón."
                Return res
            End If
            Dim r As DataRow = dt.Rows(0)
            res.Ok = Convert.ToInt32(r("ok")) = 1
            res.Mensaje = Convert.ToString(r("motivo"))
            res.Valor = Convert.ToDecimal(r("valor"))
            res.Origen = Convert.ToString(r("origen"))
            res.Aplicado = Convert.ToDecimal(r("aplicado"))
        Catch ex As Exception
            EventLogHelper.LogError("CuponService.EjecutarRedencion", ex, idCupon)
            res.Mensaje = "No se pudo redimir el cupón: " & ex.Message
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Reverses a redemption for the given terminal and sale through sp_anular_redencion_cupon. It
    ''' returns True only when the procedure's first row has ok = 1. An empty result or any
    ''' exception gives False, and exceptions are also logged.
    ''' </summary>
    Public Function AnularRedencion(ByVal idCupon As String, ByVal terminal As Integer,
                                    ByVal venta As Integer, ByVal usuario As String) As Boolean
        Try
            Dim dt As DataTable = DatabaseHelper.ExecuteQuery(
                "CALL sp_anular_redencion_cupon(@id, @ter, @ven, @usr)",
                MySqlParameterHelper.CreateParameter("@id", idCupon),
                MySqlParameterHelper.CreateParameter("@ter", terminal),
                MySqlParameterHelper.CreateParameter("@ven", venta),
                MySqlParameterHelper.CreateParameter("@usr", Recortar(usuario, 80)))
            Return dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso
                   Convert.ToInt32(dt.Rows(0)("ok")) = 1
        Catch ex As Exception
            EventLogHelper.LogError("CuponService.AnularRedencion", ex, idCupon)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Nothing becomes "", surrounding spaces are removed, and the text is then cut to n
    ''' characters. A 130-character name passed with n = 120 keeps its first 120.
    ''' </summary>
    Private Function Recortar(ByVal s As String, ByVal n As Integer) As String
        If s Is Nothing Then Return ""
        s = s.Trim()
        If s.Length > n Then s = s.Substring(0, n)
        Return s
    End Function

End Module
