Imports System.Windows.Forms
Imports MySql.Data.MySqlClient

''' <summary>
''' Reemisión en LOCAL (sin API).
''' No permite reemitir un comprobante aceptado por SUNAT, ya anulado o
''' todavía en proceso de envío, salvo que su envío lleve estancado varios días
''' y el operador lo haya verificado recientemente en SUNAT sin obtener CDR
''' (esta excepción no aplica a boletas, 03).
''' </summary>
Public Module ReemisionLocal
    ''' <summary>
    ''' 96 h = 4 days. The messages hardcode 4 and show days as horas \ 24, so change them
    ''' together with this value.
    ''' </summary>
    Private Const HORAS_ENVIO_ESTANCADO As Integer = 96
    ' Tras consultar el estado en SUNAT (aunque no devuelva resultado), se puede
    ' liberar el documento para reemitir dentro de esta ventana.
    Private Const MINUTOS_VERIFICACION_VIGENTE As Integer = 120
    ''' <summary>
    ''' Process memory only: the entries are lost when the application restarts. Keys are
    ''' "tipo|serie|numero".
    ''' </summary>
    Private ReadOnly _verificadosSinCdr As New Collections.Concurrent.ConcurrentDictionary(Of String, Date)

    Private Function EscaparSql(valor As String) As String
        Return MySqlHelper.EscapeString(If(valor, ""))
    End Function

    ''' <summary>
    ''' Each value comes from the newest row (highest id) for the document. The &amp; "" turns a
    ''' Nothing result into "", and UCase lets the Contains checks ignore case.
    ''' </summary>
    Private Sub LeerEstados(tipo As String, serie As Integer, numero As Integer,
                            ByRef estComp As String, ByRef estEnvio As String, ByRef firmado As String)
        Dim tipoSql = EscaparSql(tipo)
        estComp = UCase(Conexion.BuscarDato(
                  "SELECT IFNULL(estado_comprobante,'') FROM tbl_monitor_sunat_pe WHERE tipo_documento='" & tipoSql &
                  "' AND serie=" & serie & " AND numero=" & numero & " ORDER BY id DESC LIMIT 1", 0) & "")
        estEnvio = UCase(Conexion.BuscarDato(
                   "SELECT IFNULL(estado_envio_sunat,'') FROM tbl_monitor_sunat_pe WHERE tipo_documento='" & tipoSql &
                   "' AND serie=" & serie & " AND numero=" & numero & " ORDER BY id DESC LIMIT 1", 0) & "")
        firmado = UCase(Conexion.BuscarDato(
                  "SELECT IFNULL(estado_firmado,'') FROM tbl_monitor_sunat_pe WHERE tipo_documento='" & tipoSql &
                  "' AND serie=" & serie & " AND numero=" & numero & " ORDER BY id DESC LIMIT 1", 0) & "")
    End Sub

    ''' <summary>El envío quedó cerrado por error o rechazo.</summary>
    Private Function EnvioTerminalNoAceptado(estEnvio As String) As Boolean
        ' These are substring checks: "RECHAZAD" matches RECHAZADO as well as RECHAZADA.
        Return estEnvio.Contains("ERROR") OrElse estEnvio.Contains("RECHAZAD")
    End Function

    ''' <summary>Registra que el operador consultó el estado del documento en SUNAT
    ''' (con o sin resultado), liberándolo aunque SUNAT no devuelva CDR.</summary>
    Public Sub MarcarVerificadoSinCdr(tipo As String, serie As Integer, numero As Integer)
        ' A repeated call overwrites the timestamp and restarts the window. UtcNow keeps the
        ' window independent of local clock changes.
        _verificadosSinCdr(tipo & "|" & CStr(serie) & "|" & CStr(numero)) = Date.UtcNow
    End Sub

    Private Function VerificadoSinCdrVigente(tipo As String, serie As Integer, numero As Integer) As Boolean
        Dim t As Date
        ' Example: marked at 10:00 UTC, this stays true until 12:00 UTC, with the 120-minute
        ' limit inclusive.
        Return _verificadosSinCdr.TryGetValue(
                   tipo & "|" & CStr(serie) & "|" & CStr(numero), t) AndAlso
               (Date.UtcNow - t).TotalMinutes <= MINUTOS_VERIFICACION_VIGENTE
    End Function

    ''' <summary>
    ''' Detalle de por qué un comprobante "En proceso de envío" no se puede
    ''' liberar para reemitir. Devuelve "" si no hay motivo o si no se pudo
    ''' determinar.
    ''' </summary>
    Public Function RazonEnvioNoEstancado(tipo As String, serie As Integer, numero As Integer) As String
        ' These checks follow EnvioEstancado in the same order and report the first one that
        ' fails. Keep both in step when the rules change.
        Try
            ' Campos en orden: horas_desde_emision | estado_envio | ya_aceptado | codigo_sunat
            Dim sql = "SELECT CONCAT_WS(CHAR(1), " &
                      "  IFNULL(CASE WHEN m.fecha_emision IS NULL THEN NULL " &
                      "ELSE TIMESTAMPDIFF(HOUR, m.fecha_emision, NOW()) END, ''), " &
                      "  UPPER(IFNULL(m.estado_envio_sunat,'')), " &
                      "  (SELECT COUNT(*) FROM tbl_monitor_sunat_pe x " &
                      "    WHERE x.tipo_documento=m.tipo_documento AND x.serie=m.serie AND x.numero=m.numero " &
                      "      AND (UPPER(IFNULL(x.estado_comprobante,'')) IN ('ACEPTADO','OBSERVADO') " &
                      "        OR UPPER(IFNULL(x.estado_envio_sunat,'')) IN ('ACEPTADO','OBSERVADO') " &
                      "        OR IFNULL(x.codigo_respuesta_sunat,'')<>'' " &
                      "        OR IFNULL(x.cdr_respuesta_base64,'')<>'' OR IFNULL(x.ruta_cdr_zip,'')<>'' OR IFNULL(x.ruta_cdr_xml,'')<>'')), " &
                      "  IFNULL(m.codigo_respuesta_sunat,'')) " &
                      "FROM tbl_monitor_sunat_pe m " &
                      "WHERE m.tipo_documento='" & EscaparSql(tipo) & "' AND m.serie=" & serie & " AND m.numero=" & numero &
                      " ORDER BY m.id DESC LIMIT 1"
            Dim txt = Conexion.BuscarDato(sql, 0) & ""
            ' No monitor row for the document yields empty text.
            If txt.Length = 0 Then Return "Motivo: no se pudo leer el historial de envío de este documento."
            Dim p = txt.Split(ChrW(1))
            If p.Length < 4 Then Return "Motivo: no se pudo leer el historial de envío de este documento."
            Dim horas As Integer
            ' A NULL fecha_emision arrives as an empty field and fails TryParse.
            If Not Integer.TryParse(p(0).Trim(), horas) Then Return "Motivo: el documento no tiene una fecha de emisión válida registrada."
            Dim estado = p(1).Trim()
            If estado <> "PENDIENTE" AndAlso estado <> "ENVIADO" AndAlso estado <> "ESPERANDO" Then
                Return "Motivo: el estado de envío es " & estado & " (solo se libera si sigue PENDIENTE, ENVIADO o ESPERANDO)."
            End If
            Dim yaAceptado = p(2).Trim()
            ' The count covers every row of the document, not just the newest, so any earlier
            ' response or CDR prevents release.
            If yaAceptado <> "0" Then
                Dim codigo = p(3).Trim()
                Return "Motivo: hay un registro de este documento con respuesta o CDR de SUNAT" & If(codigo.Length > 0, " (código " & codigo & ")", "") & "."
            End If
            If horas < HORAS_ENVIO_ESTANCADO Then
                Return String.Format("Este documento se emitió hace {0} h. Solo se podrá reemitir cuando pasen {1} días desde su emisión sin respuesta de SUNAT.", horas, 4)
            End If
            If tipo = "03" Then
                Return "Las boletas en proceso de envío no se pueden liberar desde aquí: revisa su resumen diario con tu contador o espera a que quede en ERROR o RECHAZADO."
            End If
            If Not VerificadoSinCdrVigente(tipo, serie, numero) Then
                Return "Falta verificar en SUNAT: en el Monitor SUNAT selecciona el documento y pulsa «Consultar estado en SUNAT» (o «Actualizar estados seleccionados»). Si SUNAT responde que no lo tiene, vuelve a pulsar «Anular y reemitir»."
            End If
            Return ""
        Catch
            Return ""
        End Try
    End Function

    Private Function DiagnosticoMonitor(tipo As String, serie As Integer, numero As Integer) As String
        Try
            Return Conexion.BuscarDato(
                "SELECT CONCAT_WS(' | ', CONCAT('emision=', IFNULL(fecha_emision,'-')), " &
                "CONCAT('act=', IFNULL(fecha_actualizacion,'-')), " &
                "CONCAT('resp=', IFNULL(fecha_respuesta,'-')), " &
                "CONCAT('envio=', IFNULL(fecha_envio_sunat,'-')), " &
                "CONCAT('reg=', IFNULL(fecha_registro,'-')), " &
                "CONCAT('intento=', IFNULL(intento_envio,'-'), '/', IFNULL(maximo_intentos,'-')), " &
                "CONCAT('cod=', IFNULL(codigo_respuesta_sunat,'')), " &
                "CONCAT('obs=', LEFT(IFNULL(observaciones,''),200))) " &
                "FROM tbl_monitor_sunat_pe WHERE tipo_documento='" & EscaparSql(tipo) & "' AND serie=" & serie &
                " AND numero=" & numero & " ORDER BY id DESC LIMIT 1", 0) & ""
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' True si el envío quedó estancado (sin respuesta de SUNAT) desde hace al
    ''' menos 4 días y el documento ya se verificó recientemente en SUNAT sin
    ''' obtener CDR. No aplica a boletas. Es un caso atípico: el correlativo
    ''' podría quedar duplicado si el envío sí llegó. Devuelve además el detalle.
    ''' </summary>
    Public Function EnvioEstancado(tipo As String, serie As Integer, numero As Integer,
                                   ByRef detalle As String) As Boolean
        detalle = ""
        ' Boletas are never released, and this is decided before any query.
        If tipo = "03" Then Return False
        Try
            Dim sql = "SELECT CONCAT_WS(CHAR(1), " &
                      "  IFNULL(CASE WHEN m.fecha_emision IS NULL THEN NULL " &
                      "ELSE TIMESTAMPDIFF(HOUR, m.fecha_emision, NOW()) END, ''), " &
                      "  UPPER(IFNULL(m.estado_envio_sunat,'')), " &
                      "  (SELECT COUNT(*) FROM tbl_monitor_sunat_pe x " &
                      "    WHERE x.tipo_documento=m.tipo_documento AND x.serie=m.serie AND x.numero=m.numero " &
                      "      AND (UPPER(IFNULL(x.estado_comprobante,'')) IN ('ACEPTADO','OBSERVADO') " &
                      "        OR UPPER(IFNULL(x.estado_envio_sunat,'')) IN ('ACEPTADO','OBSERVADO') " &
                      "        OR IFNULL(x.codigo_respuesta_sunat,'')<>'' " &
                      "        OR IFNULL(x.cdr_respuesta_base64,'')<>'' OR IFNULL(x.ruta_cdr_zip,'')<>'' OR IFNULL(x.ruta_cdr_xml,'')<>'')), " &
                      "  LEFT(IFNULL(m.observaciones,''),400)) " &
                      "FROM tbl_monitor_sunat_pe m " &
                      "WHERE m.tipo_documento='" & EscaparSql(tipo) & "' AND m.serie=" & serie & " AND m.numero=" & numero &
                      " ORDER BY m.id DESC LIMIT 1"
            Dim txt = Conexion.BuscarDato(sql, 0) & ""
            ' From here on, any unreadable field or failed check returns False, which keeps
            ' the document blocked in MotivoBloqueoReemision.
            If txt.Length = 0 Then Return False
            Dim p = txt.Split(ChrW(1))
            If p.Length < 4 Then Return False
            Dim horas As Integer
            If Not Integer.TryParse(p(0).Trim(), horas) Then Return False
            ' Example: 95 h after emission this returns False; from 96 h on, the remaining
            ' checks decide.
            If horas < HORAS_ENVIO_ESTANCADO Then Return False
            Dim estado = p(1).Trim()
            If estado <> "PENDIENTE" AndAlso estado <> "ENVIADO" AndAlso estado <> "ESPERANDO" Then Return False
            If p(2).Trim() <> "0" Then Return False
            If Not VerificadoSinCdrVigente(tipo, serie, numero) Then Return False
            Dim obs = p(3).Trim()
            ' Only the text after the last "|" in observaciones is kept, capped at 160
            ' characters. Example: "a | b" gives "b".
            Dim ultima = obs.LastIndexOf("|"c)
            If ultima >= 0 Then obs = obs.Substring(ultima + 1).Trim()
            If obs.Length > 160 Then obs = obs.Substring(0, 160)
            ' Integer division: 100 h shows as 4 day(s).
            detalle = String.Format("se emitió hace {0} día(s) y SUNAT no ha respondido", horas \ 24) &
                      If(obs.Length > 0, String.Format(" (último mensaje: «{0}»).", obs), ".")
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Advertencia mostrada al operador cuando un envío lleva estancado al menos
    ''' 4 días desde su emisión sin respuesta de SUNAT y ya se verificó en SUNAT
    ''' sin CDR. Devuelve el texto de la confirmación, o "" si no aplica (o si
    ''' el envío ya cerró en ERROR/RECHAZADO).
    ''' </summary>
    Public Function AdvertenciaEnvioEstancado(tipo As String, serie As Integer, numero As Integer) As String
        Dim estComp As String = "", estEnvio As String = "", firmado As String = ""
        LeerEstados(tipo, serie, numero, estComp, estEnvio, firmado)
        ' A send closed in ERROR or RECHAZADO is not blocked by MotivoBloqueoReemision, so no
        ' warning is needed.
        If EnvioTerminalNoAceptado(estEnvio) Then Return ""

        Dim detalle As String = ""
        If Not EnvioEstancado(tipo, serie, numero, detalle) Then Return ""
        ' A telemetry failure must not suppress the confirmation text.
        Try
            TelemetriaHelper.Reportar("INFO", "Reemision.PermitidaConAviso",
                String.Format("{0} {1}-{2} se permite reemitir (envío {3} trabado, verificado en SUNAT)",
                              tipo, serie, numero, estEnvio), detalle)
        Catch
        End Try
        Return "Este comprobante figura EN PROCESO de envío (" & estEnvio & "), pero " & detalle & vbCrLf & vbCrLf &
               "Acabas de consultar a SUNAT y NO devolvió el comprobante ni su CDR." & vbCrLf &
               "Si de todos modos SUNAT lo hubiera aceptado, al reemitir quedaría DUPLICADO, con el original en cero sin baja." & vbCrLf & vbCrLf &
               "¿Confirmas la anulación y reemisión?"
    End Function

    ''' <summary>
    ''' Devuelve el motivo por el que NO se debe reemitir el comprobante, o ""
    ''' si la reemisión es segura y se puede continuar.
    ''' </summary>
    Public Function MotivoBloqueoReemision(tipo As String, serie As Integer, numero As Integer) As String
        ' Types other than these are rejected before any query runs.
        If tipo <> "01" AndAlso tipo <> "03" AndAlso tipo <> "07" AndAlso tipo <> "08" Then
            Return "Solo se pueden reemitir facturas (01), boletas (03) y notas de crédito/débito (07/08)."
        End If

        Dim estComp As String = "", estEnvio As String = "", firmado As String = ""
        LeerEstados(tipo, serie, numero, estComp, estEnvio, firmado)

        ' Un comprobante fue aceptado por SUNAT si alguna fila así lo marca,
        ' o si el estado actual (o de envío) ya es ACEPTADO/OBSERVADO.
        Dim aceptadoHist As Boolean = False
        ' If this query fails, the reissue is blocked because acceptance cannot be ruled out.
        Try
            Dim s = Conexion.BuscarDato(
                "SELECT COUNT(*) FROM tbl_monitor_sunat_pe WHERE tipo_documento='" & EscaparSql(tipo) &
                "' AND serie=" & serie & " AND numero=" & numero &
                " AND (UPPER(IFNULL(estado_comprobante,'')) IN ('ACEPTADO','OBSERVADO')" &
                " OR UPPER(IFNULL(estado_envio_sunat,'')) IN ('ACEPTADO','OBSERVADO'))", 0) & ""
            ' COUNT(*) always gives a row, so "" means BuscarDato swallowed a failed query.
            If s.Length = 0 Then Throw New InvalidOperationException("historial no leído")
            aceptadoHist = Val(s) > 0
        Catch
            Return "No se pudo leer el historial de este comprobante para confirmar si SUNAT lo aceptó. Vuelva a intentar más tarde."
        End Try

        ' Acceptance is checked first, so an accepted document gets the credit-note message
        ' even when it also reads ANULADO.
        If aceptadoHist OrElse
           estComp.Contains("ACEPTADO") OrElse estEnvio.Contains("ACEPTADO") OrElse estComp.Contains("OBSERVADO") OrElse
           estEnvio.Contains("OBSERVADO") Then
            Return "Este comprobante fue ACEPTADO por SUNAT (con o sin observaciones). No se puede reemitir localmente; corresponde una nota de crédito."
        End If

        If estComp.Contains("ANULADO") OrElse estEnvio.Contains("ANULADO") Then
            Return "Este comprobante ya figura ANULADO."
        End If

        Dim detalleEnvio As String = ""
        ' The document is blocked only when the newest row looks in process and is not closed
        ' in ERROR/RECHAZADO. EnvioEstancado runs last because of the short-circuit. estComp
        ' is not checked for ESPERAND.
        If Not EnvioTerminalNoAceptado(estEnvio) AndAlso
           (estEnvio.Contains("PENDIENTE") OrElse estEnvio.Contains("ENVIAD") OrElse estEnvio.Contains("ESPERAND") OrElse
            estComp.Contains("PENDIENTE") OrElse estComp.Contains("ENVIAD")) AndAlso
           Not EnvioEstancado(tipo, serie, numero, detalleEnvio) Then
            ' This extra query and the diagnostic run only on the blocking path.
            Dim razon = RazonEnvioNoEstancado(tipo, serie, numero)
            Try
                TelemetriaHelper.Reportar("BLOQUEO", "Reemision.EnProceso",
                    String.Format("{0} {1}-{2} bloqueado: envío {3}, comprobante {4}", tipo, serie, numero, estEnvio, estComp),
                    "firmado=" & firmado & Chr(10) & razon & Chr(10) & DiagnosticoMonitor(tipo, serie, numero))
            Catch
            End Try
            Return "El documento está EN PROCESO de envío a SUNAT (" & estEnvio & ")." & vbCrLf &
                   "Si lo reemite ahora y SUNAT lo acepta después, quedaría DUPLICADO." & vbCrLf & vbCrLf &
                   "Espere a que el envío quede en ERROR o RECHAZADO y vuelva a intentar." & If(razon.Length > 0, vbCrLf & vbCrLf & razon, "")
        End If

        ' This is also reached when the monitor has no row for the document, since every state
        ' then reads as "".
        Return ""
    End Function

    ''' <summary>
    ''' True si el comprobante no figura FIRMADO y su envío no cerró en
    ''' ERROR/RECHAZADO; en ese caso conviene pedir al operador una
    ''' confirmación adicional antes de reemitir.
    ''' </summary>
    Public Function RequiereConfirmacionAtipica(tipo As String, serie As Integer, numero As Integer) As Boolean
        Dim estComp As String = "", estEnvio As String = "", firmado As String = ""
        LeerEstados(tipo, serie, numero, estComp, estEnvio, firmado)
        ' An empty firmado, as when there is no monitor row, also counts as not signed.
        Return firmado <> "FIRMADO" AndAlso Not EnvioTerminalNoAceptado(estEnvio)
    End Function

    ''' <summary>Ejecuta el SP que anula localmente el comprobante y lo reemite con
    ''' un número nuevo. Devuelve el número del documento nuevo (0 si el SP no
    ''' devuelve resultado).</summary>
    Public Function EjecutarReemision(tipo As String, serie As Integer, numero As Integer, usuario As String) As Integer
        ' Notes 07/08 use their own procedure; 01 and 03 share the other one.
        Dim sp = If(tipo = "07" OrElse tipo = "08", "sp_anular_local_reemitir_nota", "sp_anular_local_reemplazar")
        Dim ds = EjecutarConsultaPropagandoError("call " & sp & "('" & EscaparSql(tipo) & "'," & serie & "," & numero & ",'" & EscaparSql(usuario) & "')")
        If ds IsNot Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
            ' Expects a DocNuevo column in the first result table. Val turns a non-numeric
            ' value into 0.
            Return CInt(Val(ds.Tables(0).Rows(0)("DocNuevo").ToString()))
        End If
        Return 0
    End Function

    ''' <summary>
    ''' There is no Try here: database errors reach the caller of EjecutarReemision.
    ''' </summary>
    Private Function EjecutarConsultaPropagandoError(sql As String) As DataSet
        Dim ds As New DataSet()
        If cnMySQL.State <> ConnectionState.Open Then
            ' Session identity is applied only when this method opens the connection; an
            ' already open connection is used as it is.
            cnMySQL.Open()
            IdentidadSesion.Aplicar(cnMySQL)
        End If
        Using da As New MySqlDataAdapter(sql, cnMySQL)
            da.Fill(ds)
        End Using
        Return ds
    End Function
End Module
