''' <summary>
''' Aviso WhatsApp por proveedor API: opciones de usuario, resolución de celular y
''' consentimiento del cliente. El envío directo vive en WhatsAppApiCliente.
''' </summary>
Public Module AvisoWhatsApp

    Public Const CFG_MODO As String = "wa_aviso_modo"        ' "manual" | "api"
    Public Const CFG_URL As String = "wa_aviso_url"
    Public Const CFG_CLAVE As String = "wa_aviso_clave"
    Public Const CFG_CABECERA As String = "wa_aviso_cabecera"
    Public Const CFG_PLANTILLA As String = "wa_aviso_plantilla" ' nombre plantilla (opcional)
    Public Const CFG_TIMEOUT As String = "wa_aviso_timeout"   ' segundos

    ' CRM (chats.php): la clave de lectura es distinta a la de envíos.
    Public Const CFG_CHATS_URL As String = "wa_chats_url"
    Public Const CFG_CHATS_CLAVE As String = "wa_chats_clave"
    Public Const CFG_CRM_URL As String = "wa_crm_url"
    Public Const CHATS_URL_DEFECTO As String = "https://crm.example/crm-app/api/chats.php"
    Public Const CRM_URL_DEFECTO As String = "https://crm.example/crm-app/admin/crm_bandeja.php"

    ''' <summary>True si el aviso por API está activado (modo=api).</summary>
    Public Function ModoApiActivo() As Boolean
        ' The comparison ignores case, and any other value, including an empty one, means manual
        ' mode.
        Return String.Equals(CampanaNordavik.LeerCfg(CFG_MODO), "api", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>Carga las opciones de API con valores por defecto coherentes.</summary>
    Public Function LeerOpciones() As OpcionesAvisoApi
        Dim o As New OpcionesAvisoApi()
        o.Url = CampanaNordavik.LeerCfg(CFG_URL)
        o.Clave = CampanaNordavik.LeerCfg(CFG_CLAVE)
        Dim c = CampanaNordavik.LeerCfg(CFG_CABECERA)
        ' An empty setting does not override Cabecera, so the default set by OpcionesAvisoApi
        ' stays.
        If c.Length > 0 Then o.Cabecera = c
        o.Plantilla = CampanaNordavik.LeerCfg(CFG_PLANTILLA)
        Dim t As Integer = 0
        ' A timeout that is not numeric, is zero or is negative leaves the default in place.
        If Integer.TryParse(CampanaNordavik.LeerCfg(CFG_TIMEOUT), t) AndAlso t > 0 Then o.TimeoutSegundos = t
        Return o
    End Function

    ' ===== Con el CRM (chats.php) =====

    ''' <summary>True si el proveedor CRM está configurado (clave no vacía).</summary>
    Public Function CrmConfigurado() As Boolean
        ' Only the read key is checked; a missing chats URL falls back to CHATS_URL_DEFECTO.
        Return CampanaNordavik.LeerCfg(CFG_CHATS_CLAVE).Length > 0
    End Function

    ''' <summary>URL del panel CRM (bandeja). Devuelve "" si no es una URL web válida (http/https).</summary>
    Public Function UrlPanelCrm() As String
        Dim raw = CampanaNordavik.LeerCfg(CFG_CRM_URL)
        If raw.Length = 0 Then raw = CRM_URL_DEFECTO
        Dim u As System.Uri = Nothing
        ' Relative paths and schemes other than http and https are rejected, so callers must
        ' handle the empty result.
        If System.Uri.TryCreate(raw, UriKind.Absolute, u) AndAlso (u.Scheme = "https" OrElse u.Scheme = "http") Then
            Return u.AbsoluteUri
        End If
        Return ""
    End Function

    ' ===== Consentimiento expreso de WhatsApp =====
    ' Si la BD local no tiene las columnas de consentimiento, se considera NO disponible.
    ' Cuando la BD local confirme que las columnas existen, se activa solo.

    Public Enum EstadoConsentimiento
        NoDisponible = -1   ' BD local sin las columnas
        NoConsta = 0        ' hay columnas pero el cliente no ha registrado respuesta
        Acepta = 1
    End Enum

    ''' <summary>
    ''' Only a positive result is cached, and it is tied to a database name. A negative result is
    ''' checked again on every call, so columns added later are picked up without a restart.
    ''' </summary>
    Private _columnasConsentimiento As Boolean? = Nothing
    Private _bdConsentimiento As String = ""

    ''' <summary>True si el blanco tiene las 3 columnas de consentimiento (cacheado por BD).</summary>
    Public Function ConsentimientoDisponible() As Boolean
        Try
            ' The current database is read on every call, so switching databases skips the cached
            ' result.
            Dim bd = Convert.ToString(DatabaseHelper.ExecuteScalar(
                "SELECT DATABASE()"))
            If _columnasConsentimiento.HasValue AndAlso _columnasConsentimiento.Value AndAlso bd = _bdConsentimiento Then Return True

            Dim nCols As Object = DatabaseHelper.ExecuteScalar(
                "SELECT COUNT(*) FROM information_schema.columns" &
                " WHERE table_schema=DATABASE() AND table_name='tbl_clientes'" &
                " AND column_name IN ('acepta_whatsapp','acepta_whatsapp_fecha','acepta_whatsapp_por')")
            ' A null count becomes "" and Val gives 0. All three columns must exist; two is
            ' treated as unavailable.
            Dim ok = (Val("" & nCols) >= 3)
            If ok Then
                _columnasConsentimiento = True
                _bdConsentimiento = bd
            End If
            Return ok
        Catch
            Return False
        End Try
    End Function

    ''' <summary>Consentimiento registrado para el cliente (por RUC).</summary>
    Public Function ObtenerConsentimiento(ruc As String) As EstadoConsentimiento
        If Not ConsentimientoDisponible() Then Return EstadoConsentimiento.NoDisponible
        Try
            Dim v As Object = DatabaseHelper.ExecuteScalar(
                "SELECT acepta_whatsapp FROM tbl_clientes WHERE RUC=@r LIMIT 1",
                MySqlParameterHelper.CreateParameter("@r", ruc))
            ' A missing client or a null column counts as NoConsta.
            If v Is Nothing OrElse IsDBNull(v) Then Return EstadoConsentimiento.NoConsta
            ' Any stored value other than 1, including an explicit 0, also counts as NoConsta.
            Return If(Convert.ToInt32(v) = 1, EstadoConsentimiento.Acepta, EstadoConsentimiento.NoConsta)
        Catch
            ' A failed query reports NoDisponible, not NoConsta.
            Return EstadoConsentimiento.NoDisponible
        End Try
    End Function

    ''' <summary>Detalle humano del consentimiento guardado ("" si no consta).</summary>
    Public Function DetalleConsentimiento(ruc As String) As String
        If Not ConsentimientoDisponible() Then Return ""
        Try
            Dim t = DatabaseHelper.ExecuteQuery(
                "SELECT acepta_whatsapp_fecha, acepta_whatsapp_por FROM tbl_clientes WHERE RUC=@r LIMIT 1",
                MySqlParameterHelper.CreateParameter("@r", ruc))
            ' Without a date nothing is shown, even if acepta_whatsapp_por has a value.
            If t Is Nothing OrElse t.Rows.Count = 0 OrElse IsDBNull(t.Rows(0)("acepta_whatsapp_fecha")) Then Return ""
            Dim f = Convert.ToDateTime(t.Rows(0)("acepta_whatsapp_fecha"))
            Dim p = If(IsDBNull(t.Rows(0)("acepta_whatsapp_por")), "", Convert.ToString(t.Rows(0)("acepta_whatsapp_por")))
            Return "Registrado el " & f.ToString("dd/MM/yyyy HH:mm") & If(p.Length > 0, " por " & p, "")
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>Guarda el consentimiento expreso del cliente.</summary>
    Public Function GuardarConsentimiento(ruc As String, acepta As Boolean, usuario As String) As Boolean
        ' A blank RUC is rejected before touching the database.
        If String.IsNullOrWhiteSpace(ruc) OrElse Not ConsentimientoDisponible() Then Return False
        Try
            Dim n = DatabaseHelper.ExecuteNonQuery(
                "UPDATE tbl_clientes SET acepta_whatsapp=@a, acepta_whatsapp_fecha=NOW(), acepta_whatsapp_por=@u" &
                " WHERE RUC=@r",
                MySqlParameterHelper.CreateParameter("@a", If(acepta, 1, 0)),
                MySqlParameterHelper.CreateParameter("@u", If(usuario, "")),
                MySqlParameterHelper.CreateParameter("@r", ruc))
            ' False when no client has this RUC. Every row sharing the RUC is updated, stamped
            ' with the server's NOW().
            Return n > 0
        Catch ex As Exception
            Try : EventLogHelper.LogError("AvisoWhatsApp.GuardarConsentimiento", ex, "") : Catch : End Try
            Return False
        End Try
    End Function

    ' ===== Resolución del celular (API necesita números) =====

    ''' <summary>Celular E.164 (51XXXXXXXXX) del cliente, o vacío si no hay. Acepta "CEL….." o RUC.</summary>
    Public Function ResolverCelular(idCliente As String) As String
        Dim s = If(idCliente, "").Trim()
        ' A leading "CEL" is dropped before keeping digits. The returned number is "51" followed
        ' by the CelularValido result.
        Dim base = WhatsAppApiCliente.SoloDigitos(If(s.StartsWith("CEL", StringComparison.OrdinalIgnoreCase), s.Substring(3), s))
        Dim cel = WhatsAppApiCliente.CelularValido(base)
        If cel.Length > 0 Then Return "51" & cel

        Try
            ' SELECT * together with Columns.Contains lets this work whether or not telefono_norm
            ' exists.
            Dim t = DatabaseHelper.ExecuteQuery("SELECT * FROM tbl_clientes WHERE RUC=@r LIMIT 1",
                MySqlParameterHelper.CreateParameter("@r", s))
            If t IsNot Nothing AndAlso t.Rows.Count > 0 Then
                If t.Columns.Contains("telefono_norm") Then
                    cel = WhatsAppApiCliente.CelularValido(WhatsAppApiCliente.SoloDigitos(Convert.ToString(t.Rows(0)("telefono_norm"))))
                End If
                ' The free-text Telefonos field is only tried when telefono_norm gave no valid
                ' number.
                If cel.Length = 0 AndAlso t.Columns.Contains("Telefonos") Then
                    cel = WhatsAppApiCliente.ExtraerCelular(Convert.ToString(t.Rows(0)("Telefonos")))
                End If
                If cel.Length > 0 Then Return "51" & cel
            End If
        Catch
        End Try
        ' Database errors and clients with no usable number both end here with "".
        Return ""
    End Function

    ''' <summary>Consulta el CRM (chats.php) con la configuración local. No solapa pantalla.</summary>
    Public Async Function ConsultarResumenChatsAsync() As Task(Of WhatsAppApiCliente.ResumenChats)
        Dim url = CampanaNordavik.LeerCfg(CFG_CHATS_URL)
        If url.Length = 0 Then url = CHATS_URL_DEFECTO
        Return Await WhatsAppApiCliente.ConsultarResumenChatsAsync(url, CampanaNordavik.LeerCfg(CFG_CHATS_CLAVE), 15)
    End Function

    ''' <summary>
    ''' Envía el aviso por la API del CRM. No muestra pantalla; registra el resultado en el
    ''' log de eventos. Devuelve el resultado (Ok + mensaje) para que el llamador informe.
    ''' </summary>
    Public Async Function EnviarAvisoAsync(telefono As String, nombre As String, ticket As String) As Task(Of ResultadoAvisoApi)
        ' Options are reread on every send, so configuration changes apply without a restart.
        Dim r = Await WhatsAppApiCliente.EnviarAsync(LeerOpciones(), telefono, nombre, ticket)
        Try
            Dim tel = If(telefono, "")
            ' Only the last four characters go to the log. For example, "51987654321" is logged as
            ' "***4321"; four characters or fewer become "***".
            Dim telAviso = If(tel.Length > 4, "***" & tel.Substring(tel.Length - 4), "***")
            Dim det = "ticket=" & ticket & " tel=" & telAviso
            If r.Ok Then
                EventLogHelper.LogInfo("Aviso WhatsApp enviado por API", det)
            Else
                EventLogHelper.LogError("AvisoWhatsApp.Enviar", New Exception(r.Detalle), det)
            End If
        Catch
        End Try
        ' The send result is returned even if logging failed.
        Return r
    End Function

End Module
