' Sends approval requests for order lines (price cuts, gifts, deletions, cancellations) to a web
' endpoint and records each one in tbl_autorizaciones. The endpoint's base URL is read once from
' tbl_links and cached until RecargarConfig clears the flag. A request whose web call succeeds is
' stored with the remote id and via WEB; otherwise it is stored with a NULL id and via LOCAL. The
' DocumentoEmis.tm timer is enabled only when a web request succeeds. ResolverSolicitud writes the
' final state and applies its effect on the order, and ValidarAprobadorLocal checks database
' credentials plus a role.
Imports Newtonsoft.Json

Module AutorizacionesPedido

    ''' <summary>
    ''' Request type codes stored in tbl_autorizaciones.tipo. ResolverSolicitud matches them after
    ''' Trim and ToUpper, and the detail query in SolicitarAutorizacionesPedido produces REBAJA and
    ''' REGALO itself.
    ''' </summary>
    Public Const TIPO_REBAJA As String = "REBAJA"
    Public Const TIPO_REGALO As String = "REGALO"
    Public Const TIPO_ELIMINACION As String = "ELIMINACION"
    Public Const TIPO_ANULACION As String = "ANULACION"


    ''' <summary>
    ''' Cache flag. The URL is queried at most once until RecargarConfig resets it.
    ''' </summary>
    Private _urlCargada As Boolean = False
    Private _urlRequestAutoriza As String = ""

    Public Function UrlRequestAutoriza() As String
        If Not _urlCargada Then
            Try
                ' If(..., "") turns a Nothing result into an empty string. ORDER BY Link DESC
                ' LIMIT 1 picks one row when several are named UrlRequestAutoriza.
                _urlRequestAutoriza = If(Conexion.BuscarDato("SELECT ifnull(Link,'') FROM tbl_links WHERE Nombre='UrlRequestAutoriza' ORDER BY Link DESC LIMIT 1", 0), "").ToString.Trim()
            Catch
                _urlRequestAutoriza = ""
            End Try
            ' Set even when the URL is empty or the query failed. That empty result stays cached,
            ' so web calls remain off until RecargarConfig is called.
            _urlCargada = True
        End If
        Return _urlRequestAutoriza
    End Function

    Public Sub RecargarConfig()
        _urlCargada = False
    End Sub

    ''' <summary>
    ''' True only when ValidaPre in the first tbl_empresa row equals 1. A query error counts as
    ''' disabled.
    ''' </summary>
    Public Function AutorizacionesActivas() As Boolean
        Try
            Return Val(Conexion.BuscarDato("SELECT ifnull(ValidaPre,0) FROM tbl_empresa LIMIT 1", 0)) = 1
        Catch
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Returns Nothing when no URL is configured or when the call or JSON parse fails, and the
    ''' failure is logged. Callers treat Nothing as the signal to register the request locally only.
    ''' </summary>
    Private Function CrearSolicitudWeb(Serie As String, Pedido As String, Articulo As String, Sec As String, Cant As String, Remite As String, PrecioL As String, PrecioS As String, Titulo As String, NomRemite As String) As AuthCreateResp
        Try
            Dim url = UrlRequestAutoriza()
            If url.Length = 0 Then Return Nothing

            ' Every value is percent-encoded, so "001 - Caja" is sent as "001%20-%20Caja". entorno
            ' is always 2.
            Dim qs = $"{url}/public/?action=crear" &
                     $"&Serie={Uri.EscapeDataString(Serie)}" &
                     $"&Pedido={Uri.EscapeDataString(Pedido)}" &
                     $"&Articulo={Uri.EscapeDataString(Articulo)}" &
                     $"&Sec={Uri.EscapeDataString(Sec)}" &
                     $"&Cantidad={Uri.EscapeDataString(Cant)}" &
                     $"&Solicita={Uri.EscapeDataString(Remite)}" &
                     $"&PrecioL={Uri.EscapeDataString(PrecioL)}" &
                     $"&PrecioS={Uri.EscapeDataString(PrecioS)}" &
                     $"&Titulo={Uri.EscapeDataString(Titulo)}" &
                     $"&Nomremi={Uri.EscapeDataString(NomRemite)}" &
                     "&entorno=2"

            Using cli As New System.Net.WebClient()
                ' UTF-8 decoding keeps accented characters in the JSON response intact.
                cli.Encoding = System.Text.Encoding.UTF8
                cli.Headers.Add("User-Agent", "RalraLio/1.0")
                Dim json = cli.DownloadString(qs)
                Return JsonConvert.DeserializeObject(Of AuthCreateResp)(json)
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("AutorizacionesPedido.CrearSolicitudWeb", ex, Nothing)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Polls a request's state by its remote id. It returns Nothing in the same cases as
    ''' CrearSolicitudWeb.
    ''' </summary>
    Public Function ConsultarEstadoWeb(idApi As Integer) As AuthStateResp
        Try
            Dim url = UrlRequestAutoriza()
            If url.Length = 0 Then Return Nothing

            Using cli As New System.Net.WebClient()
                cli.Encoding = System.Text.Encoding.UTF8
                cli.Headers.Add("User-Agent", "RalraLio/1.0")
                Dim json = cli.DownloadString($"{url}/public/?action=estado&id={idApi}")
                Return JsonConvert.DeserializeObject(Of AuthStateResp)(json)
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("AutorizacionesPedido.ConsultarEstadoWeb", ex, Nothing)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Upserts one request row. If idApi is greater than 0 it stores WEB with that id; any other
    ''' value stores LOCAL with NULL. On a duplicate key the row goes back to Pendiente, and
    ''' autorizado and fecha_resolucion are cleared, so a resolved line can be requested again.
    ''' Quantities and prices use invariant culture, so 12.5 is written as 12.5, not 12,5.
    ''' </summary>
    Private Sub RegistrarSolicitudLocal(serie As Integer, pedido As Integer, sec As Integer, idApi As Integer, tipo As String, titulo As String, cant As Double, precio As Double)
        Dim idVal As String = If(idApi > 0, idApi.ToString(), "NULL")
        Dim viaVal As String = If(idApi > 0, "WEB", "LOCAL")
        BDTools.UpdateRegistrosS(
            "INSERT INTO tbl_autorizaciones (Serie, Pedido, Sec, id, tipo, via, Estado, Comentario, Cantidad, Precio, solicitante) " &
            $"VALUES ({serie}, {pedido}, {sec}, {idVal}, '{tipo}', '{viaVal}', 'Pendiente', '{titulo.Replace("\", "\\").Replace("'", "''")}', " &
            $"{cant.ToString(Globalization.CultureInfo.InvariantCulture)}, {precio.ToString(Globalization.CultureInfo.InvariantCulture)}, '{BDTools._usuarioLogueado.Replace("'", "''")}') " &
            "ON DUPLICATE KEY UPDATE Estado='Pendiente', autorizado=NULL, id=" & idVal & ", tipo='" & tipo & "', via='" & viaVal & "', " &
            "Comentario='" & titulo.Replace("\", "\\").Replace("'", "''") & "', Cantidad=" & cant.ToString(Globalization.CultureInfo.InvariantCulture) & ", " &
            "Precio=" & precio.ToString(Globalization.CultureInfo.InvariantCulture) & ", fecha_resolucion=NULL"
        )
    End Sub

    ''' <summary>
    ''' Registers one request per active line (estado=1) of the order that has no Pendiente or
    ''' Autorizado request. Lines are matched by the text key "serie-pedido-sec", so a Denegado line
    ''' is picked up again. Returns how many lines were registered, whether by web or locally.
    ''' </summary>
    Public Function SolicitarAutorizacionesPedido(serie As Integer, pedido As Integer) As Integer
        Dim n = 0

        ' A line with flag 'V' becomes a REGALO; any other flag becomes a REBAJA. When the line
        ' has no comment, the title is built from the type and the article. SerieDesc pads the
        ' terminal id, so terminal 7 named Caja gives "007 - Caja".
        Dim ObtenerDet As DataSet = BDTools.CargaDS($"select id_venta, concat(id_articulo,' - ',a.descripcion) Articulo, secuencia, cantidad, PrecioO, Precio, case when d.Comentarios is null then concat(CASE WHEN flag='V' THEN 'REGALO ADICIONAL' ELSE 'REBAJA DE PRECIO' END,' ',id_articulo,' - ',a.descripcion) ELSE d.comentarios end Com, CASE WHEN flag='V' THEN 'REGALO' ELSE 'REBAJA' END tipo, t.descripcion Remite, concat(lpad(d.id_terminal,3,'0'),' - ',t.descripcion) SerieDesc from ((tbl_pedidod d inner join tbl_articulos a on d.id_articulo=a.id) inner join tbl_terminales t on d.id_terminal=t.id and t.tipdoc='03') where d.estado=1 and cast(concat_ws('-',d.id_terminal,d.id_venta,d.Secuencia) as char(40)) not in (select cast(concat_ws('-',serie,pedido,sec) as char(40)) from tbl_autorizaciones where Estado='Pendiente' OR Estado='Autorizado') " &
            $"and d.id_terminal={serie} and d.id_venta={pedido}")

        ' No matching lines means nothing to request, so the result is 0.
        If ObtenerDet Is Nothing OrElse ObtenerDet.Tables.Count = 0 OrElse ObtenerDet.Tables(0).Rows.Count = 0 Then Return 0

        ' Sender address from tbl_email; empty when no EMISOR row exists.
        Dim remitente As String = If(Conexion.BuscarDato("SELECT EMAIL FROM tbl_email WHERE TIPO='EMISOR' LIMIT 1", 0), "").ToString()
        Dim exitoWeb As Boolean = False

        For Each rd As DataRow In ObtenerDet.Tables(0).Rows
            ' Val yields 0 for non-numeric text instead of throwing.
            Dim sec As Integer = CInt(Val(rd("secuencia").ToString()))
            Dim cant As Double = Val(rd("cantidad").ToString())
            Dim pLista As Double = Val(rd("PrecioO").ToString())
            Dim pFinal As Double = Val(rd("Precio").ToString())
            Dim titulo As String = rd("Com").ToString()
            Dim tipo As String = rd("tipo").ToString()

            Dim resp = CrearSolicitudWeb(rd("SerieDesc").ToString(), pedido.ToString(), rd("Articulo").ToString(), sec.ToString(), cant.ToString(Globalization.CultureInfo.InvariantCulture), remitente, pLista.ToString(Globalization.CultureInfo.InvariantCulture), pFinal.ToString(Globalization.CultureInfo.InvariantCulture), titulo, rd("Remite").ToString())

            ' A web request counts as successful only when there is a response, success is true
            ' and data is present. Otherwise the line is still recorded locally.
            If resp IsNot Nothing AndAlso resp.success AndAlso resp.data IsNot Nothing Then
                RegistrarSolicitudLocal(serie, pedido, sec, resp.data.id, tipo, titulo, cant, pFinal)
                exitoWeb = True
            Else
                RegistrarSolicitudLocal(serie, pedido, sec, 0, tipo, titulo, cant, pFinal)
            End If
            n += 1
        Next

        ObtenerDet.Dispose()
        ' The timer starts only when at least one web request was created.
        If exitoWeb Then DocumentoEmis.tm.Enabled = True
        Return n
    End Function

    ''' <summary>
    ''' Requests approval for a single line of any type. The same price is sent as both list and
    ''' final price. The terminal label falls back to the bare serie number when no tipdoc '03'
    ''' terminal matches. Returns True whether the request went through the web or was only stored
    ''' locally.
    ''' </summary>
    Public Function SolicitarAccion(tipo As String, serie As Integer, pedido As Integer, sec As Integer, descripcion As String, cant As Double, precio As Double) As Boolean
        Dim remitente As String = If(Conexion.BuscarDato("SELECT EMAIL FROM tbl_email WHERE TIPO='EMISOR' LIMIT 1", 0), "").ToString()
        Dim terminal As String = If(Conexion.BuscarDato($"SELECT concat(lpad(id,3,'0'),' - ',descripcion) FROM tbl_terminales WHERE id={serie} AND tipdoc='03'", 0), serie.ToString()).ToString()

        ' For example, ELIMINACION with description "Item" gives "ELIMINACION: Item".
        Dim titulo As String = tipo & ": " & descripcion

        Dim resp = CrearSolicitudWeb(terminal, pedido.ToString(), descripcion, sec.ToString(), cant.ToString(Globalization.CultureInfo.InvariantCulture), remitente, precio.ToString(Globalization.CultureInfo.InvariantCulture), precio.ToString(Globalization.CultureInfo.InvariantCulture), titulo, BDTools._usuarioLogueado)

        If resp IsNot Nothing AndAlso resp.success AndAlso resp.data IsNot Nothing Then
            RegistrarSolicitudLocal(serie, pedido, sec, resp.data.id, tipo, titulo, cant, precio)
            DocumentoEmis.tm.Enabled = True
        Else
            RegistrarSolicitudLocal(serie, pedido, sec, 0, tipo, titulo, cant, precio)
        End If

        Return True
    End Function

    Public Sub ResolverSolicitud(serie As Integer, pedido As Integer, sec As Integer, tipo As String, nuevoEstado As String, autorizadoPor As String)
        ' Any state other than these two is ignored and nothing is written.
        If nuevoEstado <> "Autorizado" AndAlso nuevoEstado <> "Denegado" Then Return

        ' Matches by serie, pedido and sec only, whatever the stored tipo is.
        BDTools.UpdateRegistrosS($"UPDATE tbl_autorizaciones SET Estado='{nuevoEstado}', autorizado='{autorizadoPor.Replace("\", "\\").Replace("'", "''")}', fecha_resolucion=NOW() WHERE Serie={serie} AND Pedido={pedido} AND Sec={sec}")

        Select Case tipo.Trim().ToUpper()
            Case TIPO_ELIMINACION
                ' Si fue eliminacion autorizada, la ejecutamos de una vez
                If nuevoEstado = "Autorizado" Then
                    DocumentoEmis.EjecutarEliminacionAutorizada(serie, pedido, sec)
                Else
                    ' A denied deletion sets the line's estado to 0.
                    BDTools.UpdateRegistrosS($"UPDATE tbl_pedidod SET estado=0 WHERE id_terminal={serie} AND id_venta={pedido} AND secuencia={sec}")
                End If
            Case TIPO_ANULACION
                ' A denied cancellation changes only the request row.
                If nuevoEstado = "Autorizado" Then DocumentoEmis.EjecutarAnulacionAutorizada(serie, pedido)
            Case Else
                ' REBAJA, REGALO and any unknown type set the line's estado to 2 when authorized
                ' and 3 when denied.
                Dim et = If(nuevoEstado = "Autorizado", 2, 3)
                BDTools.UpdateRegistrosS($"UPDATE tbl_pedidod SET estado={et} WHERE id_terminal={serie} AND id_venta={pedido} AND secuencia={sec}")
        End Select

        ' Audit entry, for example "Autorización REBAJA Denegado pedido 3-120 sec 2 por ana".
        BDTools.UpdateRegistrosS("insert into tbl_eventos (Evento) values('Autorización " & tipo & " " & nuevoEstado & " pedido " & serie & "-" & pedido & " sec " & sec & " por " & autorizadoPor.Replace("\", "\\").Replace("'", "''") & "')")
    End Sub

    Public Function HayPendientes(serie As Integer, pedido As Integer) As Boolean
        ' True when at least one Pendiente row exists for the order.
        Return Val(Conexion.BuscarDato($"SELECT COUNT(*) FROM tbl_autorizaciones WHERE Estado='Pendiente' AND Serie={serie} AND Pedido={pedido}", 0)) > 0
    End Function

    ''' <summary>
    ''' Checks two things in order. First, a mysql.user row must match the user and the MySQL
    ''' Password() hash of the key. Second, the tbl_usuarios role must be Administrador, Gerencia or
    ''' admin, compared case-insensitively. Each failure sets its own message and returns False, as
    ''' does any exception.
    ''' </summary>
    Public Function ValidarAprobadorLocal(usuario As String, clave As String, ByRef mensajeError As String) As Boolean
        mensajeError = ""
        Try
            Dim usr As String = usuario.Trim().Replace("\", "\\").Replace("'", "''")
            Dim exists As Integer = CInt(Val(Conexion.BuscarDato("select count(*) from mysql.user where user='" & usr & "' and password=Password('" & clave.Replace("\", "\\").Replace("'", "''") & "')", 0)))
            If exists = 0 Then
                mensajeError = "Usuario o clave incorrectos."
                Return False
            End If
            Dim rol As String = If(Conexion.BuscarDato("SELECT IFNULL(Rol,'') FROM tbl_usuarios WHERE id='" & usr & "'", 0), "").ToString().Trim()
            If Not rol.Equals("Administrador", StringComparison.OrdinalIgnoreCase) AndAlso Not rol.Equals("Gerencia", StringComparison.OrdinalIgnoreCase) AndAlso Not rol.Equals("admin", StringComparison.OrdinalIgnoreCase) Then
                mensajeError = "El usuario no tiene rol Administrador/Gerencia."
                Return False
            End If
            Return True
        Catch ex As Exception
            mensajeError = "Error validando credenciales: " & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shape of the action=crear JSON response. Only success and data.id are read in this module.
    ''' </summary>
    Public Class AuthCreateResp
        Public Property success As Boolean
        Public Property message As String
        Public Property data As AuthCreateData
    End Class
    Public Class AuthCreateData
        Public Property id As Integer
        Public Property terminal As String
        Public Property solicitud As AuthSolicitud
        Public Property emails_enviados As List(Of EmailEnviado)
        Public Property nota As String
    End Class
    Public Class AuthSolicitud
        Public Property pedido As String
        Public Property estado As String
    End Class
    Public Class EmailEnviado
        Public Property destinatario As String
        Public Property success As String
    End Class

    ''' <summary>
    ''' Shape of the action=estado JSON response returned by ConsultarEstadoWeb.
    ''' </summary>
    Public Class AuthStateResp
        Public Property success As Boolean
        Public Property message As String
        Public Property data As AuthStateData
    End Class
    Public Class AuthStateData
        Public Property id As Integer
        Public Property estado As String
        Public Property autorizado As String
    End Class

End Module
