' Runs PIN-confirmed supervisor authorizations and records every outcome in
' tbl_autorizaciones_log. Pedir is the entry point: it asks Requiere whether the action type is
' controlled, opens the confirmation dialog only when it is, and always ends by calling Anotar.
' PINs are compared as the lowercase SHA-256 hex from ResumenPin, so Verificar, UsuarioDelPin,
' PinYaUsado and GuardarPinUsuario all depend on that one format. Every database helper first
' calls AsegurarConexion on the shared cnMySQL connection, and each one logs errors and returns a
' neutral value instead of throwing.
Imports System.Security.Cryptography
Imports System.Text
Imports MySql.Data.MySqlClient

''' <summary>
''' Autorizaciones sensibles con PIN. Este módulo pide a un SUPERVISOR que confirme la
''' operación, identificándose con SU PIN propio y con el permiso de la acción otorgado.
''' Cada autorización queda registrada: quién la pidió, quién la autorizó, sobre qué
''' documento y si se concedió.
'''
''' El PIN nunca se guarda en claro: va hasheado (SHA-256) en tbl_usuarios.pin.
''' </summary>
Public Module AutorizacionService

    ''' <summary>
    ''' The code is trimmed and upper-cased only for matching, so " bonificar " gives "Confirmar
    ''' bonificaciones". An unknown code is returned exactly as it was passed in.
    ''' </summary>
    Public Function NombreDeAccion(tipo As String) As String
        Select Case tipo.Trim().ToUpperInvariant()
            Case "ANULARDOCUMENTO" : Return "Anular comprobante"
            Case "ANULARPEDIDO" : Return "Anular pedido"
            Case "ANULARITEMPEDIDO" : Return "Eliminar ítem del pedido"
            Case "EDITARPEDIDO" : Return "Modificar pedido"
            Case "BONIFICAR" : Return "Confirmar bonificaciones"
            Case "CUPON_MANUAL" : Return "Redimir cupón por tecleo"
            Case Else : Return tipo
        End Select
    End Function

    ''' <summary>
    ''' Control is on when Controlar is 1 and Password is non-blank, or when the query fails. A
    ''' missing row or a blank password reads as not required.
    ''' </summary>
    Public Function Requiere(tipo As String) As Boolean
        Try
            ' Escapar doubles backslashes and quotes before the value is concatenated into the
            ' SQL. IFNULL turns missing columns into 0 and '' so the checks below never see
            ' DBNull.
            Dim ds = BDTools.CargaDS("SELECT IFNULL(Controlar,0) AS c, IFNULL(Password,'') AS p " &
                                     "  FROM tbl_passwords WHERE Tipo = '" & Escapar(tipo) & "' LIMIT 1")
            ' CargaDS returns Nothing when the query fails: that also requires the control.
            If ds Is Nothing Then Return True
            ' An empty result means the type is not configured, which is treated as not
            ' controlled. This differs from a failed query, which returns True.
            If ds.Tables.Count = 0 OrElse ds.Tables(0).Rows.Count = 0 Then Return False
            Dim fila = ds.Tables(0).Rows(0)
            ' Both conditions must hold. For example, Controlar=1 with Password "  " trims to
            ' length 0, so the result is False.
            Return Val(fila("c").ToString()) = 1 AndAlso fila("p").ToString().Trim().Length > 0
        Catch ex As Exception
            EventLogHelper.LogError("AutorizacionService.Requiere", ex, tipo)
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Returns True to let the operation proceed. A log entry is written on every path:
    ''' uncontrolled, granted, rejected or failed.
    ''' </summary>
    Public Function Pedir(tipo As String, documento As String, detalle As String) As Boolean
        If Not Requiere(tipo) Then
            Anotar(tipo, "", documento, detalle & "  ·  (control desactivado)", True)
            Return True
        End If
        Try
            Using dlg As New frmAutorizacion(tipo, documento, detalle)
                ' Closing the dialog any way other than OK, or getting OK without Autorizado set,
                ' counts as a rejection.
                Dim ok = (dlg.ShowDialog() = DialogResult.OK AndAlso dlg.Autorizado)
                ' The entry is written whether or not the request was granted. The dialog's
                ' rejection reason is appended to the caller's detail text.
                Anotar(tipo, dlg.SupervisorIdentificado, documento,
                       detalle & dlg.MotivoDelRechazo, ok)
                Return ok
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("AutorizacionService.Pedir", ex, $"{tipo} {documento}")
            Anotar(tipo, "", documento, detalle & "  ·  (falló el diálogo)", False)
            Return False ' ante la duda, NO autorizar
        End Try
    End Function

    ''' <summary>
    ''' Null becomes empty and the input is trimmed before hashing, so " 1234 " and "1234" produce
    ''' the same 64-character lowercase hex. Stored pins must use this exact format to match.
    ''' </summary>
    Public Function ResumenPin(pin As String) As String
        If pin Is Nothing Then pin = ""
        Using sha As SHA256 = SHA256.Create()
            Dim hash() As Byte = sha.ComputeHash(Encoding.UTF8.GetBytes(pin.Trim()))
            Dim sb As New StringBuilder(64)
            For Each b As Byte In hash
                sb.Append(b.ToString("x2"))
            Next
            Return sb.ToString()
        End Using
    End Function

    ''' <summary>Resultado de identificarse un supervisor con su PIN.</summary>
    Public Class Verificacion
        Public Property Usuario As String = ""
        Public Property Nombre As String = ""
        Public Property PinValido As Boolean = False      ' el PIN corresponde a un usuario activo
        Public Property TienePermiso As Boolean = False   ' y ese usuario tiene el permiso otorgado
        Public ReadOnly Property Autoriza As Boolean
            Get
                ' A valid PIN without the AUT_ permission does not authorize.
                Return PinValido AndAlso TienePermiso
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A blank PIN returns an all-False result without querying. On an error, the partly filled
    ''' result is returned after logging.
    ''' </summary>
    Public Function Verificar(tipo As String, pin As String) As Verificacion
        Dim v As New Verificacion
        If String.IsNullOrWhiteSpace(pin) Then Return v
        Try
            AsegurarConexion()
            Using cmd As New MySqlCommand(
                "SELECT u.id, IFNULL(u.Nombres,'') AS nombre, " &
                "       IFNULL((SELECT MAX(c.Permiso) FROM tbl_controlaccess c " &
                "                WHERE c.id_user = u.id AND c.id = @perm), 0) AS permiso " &
                "  FROM tbl_usuarios u " &
                " WHERE u.Estado = 1 AND IFNULL(u.pin,'') <> '' AND u.pin = @h " &
                " LIMIT 1", cnMySQL)
                ' El permiso otorgado se identifica por el nombre de acción.
                ' Así un supervisor con PIN pero SIN el permiso no sirve.
                cmd.Parameters.AddWithValue("@perm", "AUT_" & tipo.Trim().ToUpperInvariant())
                ' Only active users with a non-empty stored pin can match. MAX over
                ' tbl_controlaccess wrapped in IFNULL yields 0 when the user has no permission
                ' row, e.g. for "AUT_BONIFICAR".
                cmd.Parameters.AddWithValue("@h", ResumenPin(pin))
                Using rd = cmd.ExecuteReader()
                    If rd.Read() Then
                        v.PinValido = True
                        v.Usuario = rd.GetString(0)
                        v.Nombre = rd.GetString(1)
                        ' Only a permission value of exactly 1 grants permission; any other number
                        ' leaves TienePermiso False.
                        v.TienePermiso = (rd.GetInt32(2) = 1)
                    End If
                End Using
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("AutorizacionService.Verificar", ex, tipo)
        End Try
        Return v
    End Function

    ''' <summary>
    ''' Matches the PIN the same way Verificar does, but checks no permission. A blank PIN, no match
    ''' and an error all return "".
    ''' </summary>
    Public Function UsuarioDelPin(pin As String) As String
        If String.IsNullOrWhiteSpace(pin) Then Return ""
        Try
            AsegurarConexion()
            Using cmd As New MySqlCommand(
                "SELECT id FROM tbl_usuarios " &
                " WHERE Estado = 1 AND IFNULL(pin,'') <> '' AND pin = @h LIMIT 1", cnMySQL)
                cmd.Parameters.AddWithValue("@h", ResumenPin(pin))
                Dim res = cmd.ExecuteScalar()
                Return If(res IsNot Nothing AndAlso Not IsDBNull(res), res.ToString(), "")
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("AutorizacionService.UsuarioDelPin", ex, Nothing)
            Return ""
        End Try
    End Function

    ' Abre la conexión si está cerrada y le aplica la identidad de la sesión.
    Private Sub AsegurarConexion()
        ' Identity is applied only when this call opens the connection. An already open connection
        ' is assumed to carry it.
        If cnMySQL Is Nothing OrElse cnMySQL.State = ConnectionState.Open Then Return
        cnMySQL.Open()
        IdentidadSesion.Aplicar(cnMySQL)
    End Sub

    ''' <summary>Último error de GuardarPinUsuario, acortado, para mostrarlo en el formulario.
    '''   Vacío si anduvo.</summary>
    Public UltimoErrorPin As String = ""

    Public Function GuardarPinUsuario(idUsuario As String, pin As String) As Boolean
        ' Cleared first so a message from an earlier failed call is not shown after a success.
        UltimoErrorPin = ""
        Try
            AsegurarConexion()
            Using cmd As New MySqlCommand("UPDATE tbl_usuarios SET pin = @p WHERE id = @u", cnMySQL)
                If String.IsNullOrWhiteSpace(pin) Then
                    ' A blank PIN stores NULL, which removes the user from PIN matching because
                    ' the lookups require a non-empty pin.
                    cmd.Parameters.AddWithValue("@p", DBNull.Value)
                Else
                    cmd.Parameters.AddWithValue("@p", ResumenPin(pin))
                End If
                cmd.Parameters.AddWithValue("@u", idUsuario)
                cmd.ExecuteNonQuery()
                Return True
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("AutorizacionService.GuardarPinUsuario", ex, idUsuario)
            Dim msg = If(ex.Message, "")
            ' Kept to at most 160 characters so it fits in the form.
            UltimoErrorPin = If(msg.Length > 160, msg.Substring(0, 160), msg)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the id of another user holding the same hash, excluding idUsuario itself. Inactive
    ''' users are not filtered out here, unlike in Verificar.
    ''' </summary>
    Public Function PinYaUsado(idUsuario As String, pin As String) As String
        If String.IsNullOrWhiteSpace(pin) Then Return ""
        Try
            AsegurarConexion()
            Using cmd As New MySqlCommand(
                "SELECT id FROM tbl_usuarios WHERE pin = @h AND id <> @u LIMIT 1", cnMySQL)
                cmd.Parameters.AddWithValue("@h", ResumenPin(pin))
                cmd.Parameters.AddWithValue("@u", idUsuario)
                Dim res = cmd.ExecuteScalar()
                Return If(res IsNot Nothing AndAlso Not IsDBNull(res), res.ToString(), "")
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("AutorizacionService.PinYaUsado", ex, idUsuario)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Errors are logged and swallowed, so a failed audit insert never interrupts Pedir or other
    ''' callers. The requester column comes from _usuarioLogueado.
    ''' </summary>
    Public Sub Anotar(tipo As String, supervisor As String, documento As String,
                      detalle As String, concedida As Boolean)
        Try
            AsegurarConexion()
            Using cmd As New MySqlCommand(
                "INSERT INTO tbl_autorizaciones_log " &
                " (Tipo, Usuario, Supervisor, Documento, Detalle, Concedida) " &
                " VALUES (@t, @u, @s, @d, @x, @c)", cnMySQL)
                ' Each value is trimmed and cut to its column width: 30, 60, 60, 40 and 255.
                cmd.Parameters.AddWithValue("@t", Recortar(tipo, 30))
                cmd.Parameters.AddWithValue("@u", Recortar(If(_usuarioLogueado, ""), 60))
                cmd.Parameters.AddWithValue("@s", Recortar(If(supervisor, ""), 60))
                cmd.Parameters.AddWithValue("@d", Recortar(If(documento, ""), 40))
                cmd.Parameters.AddWithValue("@x", Recortar(If(detalle, ""), 255))
                cmd.Parameters.AddWithValue("@c", If(concedida, 1, 0))
                cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("AutorizacionService.Anotar", ex, $"{tipo} {documento} concedida={concedida}")
        End Try
    End Sub

    ''' <summary>
    ''' Trims, then cuts. A 300-character detail keeps its first 255 characters, and Nothing becomes
    ''' "".
    ''' </summary>
    Private Function Recortar(t As String, largo As Integer) As String
        If t Is Nothing Then Return ""
        t = t.Trim()
        Return If(t.Length <= largo, t, t.Substring(0, largo))
    End Function

    Private Function Escapar(t As String) As String
        If t Is Nothing Then Return ""
        ' For example, a\b'c becomes a\\b''c, so the value stays inside its quoted SQL literal.
        Return t.Replace("\", "\\").Replace("'", "''")
    End Function

End Module
