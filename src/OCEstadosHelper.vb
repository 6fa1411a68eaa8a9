Option Strict On
Option Explicit On

''' <summary>
''' Reglas del flujo de estados de las órdenes de compra y sus recepciones, y la
''' cancelación de OC.
'''
''' El FLUJO de cada OC es:
'''   BORRADOR → PENDIENTE_APROBACION → APROBADA
'''           (VALORIZADA) → EN_PROCESO → RECIBIDA_PARCIAL / RECIBIDA_TOTAL → CERRADA
'''   (CANCELADA se alcanza desde casi todo estado; RECHAZADA, desde PENDIENTE_APROBACION).
'''
''' Con el rediseño, el estado de la OC ya NO se setea a mano: se RECALCULA a
''' partir de sus recepciones y el avance (ver <see cref="RecalcularEstadoOC"/>).
''' Por eso acá ya no hay un "estado destino" que recibe el usuario, sino una
''' referencia con los estados posibles, la validación de transición y la
''' cancelación.
''' </summary>
Public Module OCEstadosHelper

    ' Cadena de estados por orden (el "estado anterior" habilita el siguiente).
    Private ReadOnly _transOC As New Dictionary(Of String, String())
    ''' <summary>
    ''' Keys and targets must stay upper-case because PuedeTransicionar upper-cases both inputs
    ''' before the lookup.
    ''' </summary>
    Private ReadOnly _transRec As New Dictionary(Of String, String())

    ' Estados en los que una orden admite recepciones de mercadería.
    Public ReadOnly EstadosQuePermitenRecepcion() As String

    ''' <summary>
    ''' The module constructor runs before any member is first used, so the maps and
    ''' EstadosQuePermitenRecepcion are filled before any check.
    ''' </summary>
    Sub New()
        ' ─ Estados de la ORDEN ─
        _transOC.Add("BORRADOR",             New String() {"PENDIENTE_APROBACION", "CANCELADA"})
        _transOC.Add("PENDIENTE_APROBACION", New String() {"APROBADA", "RECHAZADA", "CANCELADA"})
        _transOC.Add("RECHAZADA",            New String() {"BORRADOR", "PENDIENTE_APROBACION", "CANCELADA"})
        _transOC.Add("APROBADA",             New String() {"VALORIZADA", "EN_PROCESO", "RECIBIDA_PARCIAL", "RECIBIDA_TOTAL", "CANCELADA"})
        _transOC.Add("VALORIZADA",           New String() {"EN_PROCESO", "RECIBIDA_PARCIAL", "RECIBIDA_TOTAL", "CANCELADA"})
        _transOC.Add("EN_PROCESO",           New String() {"RECIBIDA_PARCIAL", "RECIBIDA_TOTAL", "CANCELADA"})
        ' Estas dos se recalculan solas con las recepciones vigentes,
        ' por eso se admite re-abrir/completar una parcial y avanzar una total.
        _transOC.Add("RECIBIDA_PARCIAL",     New String() {"APROBADA", "EN_PROCESO", "RECIBIDA_PARCIAL", "RECIBIDA_TOTAL", "CERRADA", "CANCELADA"})
        _transOC.Add("RECIBIDA_TOTAL",       New String() {"CERRADA", "CANCELADA"})
        ' Empty target lists make CERRADA and CANCELADA terminal: only re-applying the same state
        ' passes.
        _transOC.Add("CERRADA",              New String() {})
        _transOC.Add("CANCELADA",            New String() {})

        ' ─ Estados de la RECEPCIÓN ─
        _transRec.Add("BORRADOR",     New String() {"REGISTRADA", "RECHAZADA"})
        _transRec.Add("REGISTRADA",   New String() {"VERIFICADA", "RECHAZADA"})
        _transRec.Add("VERIFICADA",   New String() {"CONTABILIZADA", "RECHAZADA"})
        _transRec.Add("CONTABILIZADA", New String() {})
        ' A rejected reception can only return as REGISTRADA, which restarts verification.
        _transRec.Add("RECHAZADA",    New String() {"REGISTRADA"})

        ' MensajeNoPermiteRecepcion and EstadosRecepcionSql list the states in this order.
        EstadosQuePermitenRecepcion = New String() {"APROBADA", "VALORIZADA", "EN_PROCESO", "RECIBIDA_PARCIAL"}
    End Sub

    ''' <summary>
    ''' En el flujo, ¿el estado de una ORDEN admite pasar de "estadoActual" a
    ''' "estadoNuevo"? Misma regla que <see cref="PuedeTransicionarRecepcion"/>;
    ''' la consume <see cref="RecalcularEstadoOC"/> para no forzar un estado que
    ''' salte el flujo cuando las cantidades recibidas lo sugerirían.
    ''' </summary>
    Public Function PuedeTransicionarOC(ByVal estadoActual As String, _
                                        ByVal estadoNuevo As String) As Boolean
        Return PuedeTransicionar(_transOC, estadoActual, estadoNuevo)
    End Function

    ''' <summary>
    ''' En el flujo, ¿el estado de una RECEPCIÓN admite pasar de "estadoActual" a
    ''' "estadoNuevo"? Re-aplicar el mismo estado se considera permitido.
    ''' </summary>
    Public Function PuedeTransicionarRecepcion(ByVal estadoActual As String, _
                                               ByVal estadoNuevo As String) As Boolean
        Return PuedeTransicionar(_transRec, estadoActual, estadoNuevo)
    End Function

    Private Function PuedeTransicionar(ByVal mapa As Dictionary(Of String, String()), _
                                       ByVal estadoActual As String, _
                                       ByVal estadoNuevo As String) As Boolean
        ' Null, surrounding spaces and letter case are normalised, so " aprobada" matches
        ' APROBADA.
        Dim actual As String = (If(estadoActual, "")).Trim().ToUpperInvariant()
        Dim nuevo As String = (If(estadoNuevo, "")).Trim().ToUpperInvariant()

        ' This is checked first, so re-applying a terminal state such as CERRADA is accepted.
        If actual = nuevo Then Return True
        If actual.Length = 0 Then Return True       ' estado no establecido: libre
        If Not mapa.ContainsKey(actual) Then Return True   ' estado desconocido: sin restricción
        ' A known current state with an unknown target is rejected, because the target is in no
        ' list.
        Return mapa(actual).Contains(nuevo)
    End Function

    ''' <summary>
    ''' Mensaje "amigable" para una transición inválida de ORDEN.
    ''' </summary>
    Public Function MensajeTransicionInvalida(ByVal estadoActual As String, _
                                              ByVal estadoNuevo As String) As String
        Return "No se puede pasar de '" & estadoActual & "' a '" & estadoNuevo & "': " & _
               "transición no permitida por el flujo."
    End Function

    ''' <summary>
    ''' ¿El estado dado permite registrar recepciones de mercadería?
    ''' </summary>
    Public Function PermiteRecepcion(ByVal estado As String) As Boolean
        Dim e As String = (If(estado, "")).Trim().ToUpperInvariant()
        ' The input is upper-cased because this is an exact match against the upper-case list.
        Return EstadosQuePermitenRecepcion.Contains(e)
    End Function

    ''' <summary>
    ''' Lista los estados que admiten recepción, lista para armar un WHERE SQL:
    ''' 'APROBADA','VALORIZADA','EN_PROCESO','RECIBIDA_PARCIAL'
    ''' </summary>
    Public Function EstadosRecepcionSql() As String
        ' Each state is wrapped in quotes as it stands; the constructor's states contain no quote
        ' characters.
        Return "'" & String.Join("','", EstadosQuePermitenRecepcion) & "'"
    End Function

    ''' <summary>
    ''' Mensaje amigable cuando se intenta registrar una recepción sobre una orden
    ''' en un estado que no la permite.
    ''' </summary>
    Public Function MensajeNoPermiteRecepcion(ByVal estado As String) As String
        Return "La orden está en estado '" & estado & "' y no admite recepciones." & _
               vbCrLf & "Solo se puede recibir una orden " & _
               String.Join(", ", EstadosQuePermitenRecepcion) & "."
    End Function

    ' =========================================================================
    '  Cancelación de OC
    ' =========================================================================

    ''' <summary>
    ''' Cancela una orden de compra si el flujo lo admite. Da de baja sus
    ''' recepciones (RECHAZADA) y luego pasa la orden a CANCELADA. Si la orden ya
    ''' tiene mercadería ingresada (recepciones VERIFICADA/CONTABILIZADA), solo se
    ''' cancela cuando la base tiene el trigger y el procedimiento que extornan el
    ''' stock. No usa transacción propia, pero verifica cada paso y registra la
    ''' cancelación en la bitácora (tbl_oc_log).
    ''' </summary>
    ''' <returns>Cadena vacía si se canceló OK (o un aviso del extorno), o el mensaje de error.</returns>
    Public Function CancelarOC(ByVal idOC As Integer, _
                               ByVal usuario As String, _
                               Optional ByVal motivo As String = "") As String
        If idOC <= 0 Then Return "Orden no válida."

        ' The state is upper-cased so the checks below ignore case. An empty result is read as a
        ' missing order.
        Dim actual As String = Conexion.BuscarDato( _
            "SELECT estado FROM tbl_oc_ordenes_compra WHERE id_oc = " & idOC.ToString(), 0).Trim().ToUpperInvariant()
        If actual.Length = 0 Then Return "No se encontró la orden."
        ' This is checked before the flow map, which would accept CANCELADA→CANCELADA as a
        ' same-state move and run the whole cancellation again.
        If actual = "CANCELADA" Then Return "La orden ya estaba cancelada."

        ' CERRADA has no targets, so a closed order cannot be cancelled. An unknown state passes.
        If Not PuedeTransicionarOC(actual, "CANCELADA") Then
            Return MensajeTransicionInvalida(actual, "CANCELADA")
        End If

        ' ¿Ya tiene mercadería ingresada?
        Dim vigentes As Integer = 0
        ' If the count does not parse, vigentes stays 0 and the trigger and procedure checks are
        ' skipped.
        Integer.TryParse(Conexion.BuscarDato( _
            "SELECT COUNT(*) FROM tbl_oc_recepciones WHERE id_oc = " & idOC.ToString() & _
            " AND estado_recepcion IN ('VERIFICADA','CONTABILIZADA')", 0), vigentes)
        If vigentes > 0 Then
            ' El extorno del stock lo hace la base: sin el trigger y el procedimiento no se cancela.
            Dim faltantes As New List(Of String)
            ' The count text must be exactly "1" for an object with this name in the current
            ' schema.
            If Conexion.BuscarDato( _
                "SELECT COUNT(*) FROM information_schema.triggers WHERE trigger_schema = DATABASE()" & _
                " AND trigger_name = 'tg_recepcion_contabilizada'", 0).Trim() <> "1" Then
                faltantes.Add("el trigger tg_recepcion_contabilizada")
            End If
            If Conexion.BuscarDato( _
                "SELECT COUNT(*) FROM information_schema.routines WHERE routine_schema = DATABASE()" & _
                " AND routine_name = 'sp_inventario_extorno_recepcion'", 0).Trim() <> "1" Then
                faltantes.Add("el procedimiento sp_inventario_extorno_recepcion")
            End If
            ' Nothing has been written yet, so returning here leaves the order and its receptions
            ' untouched.
            If faltantes.Count > 0 Then
                Return "No se cancela: la orden tiene " & vigentes.ToString() & " recepción(es) con mercadería " & _
                       "ingresada y en esta base falta " & String.Join(" y ", faltantes) & _
                       ". Sin eso el stock quedaría dentro del almacén con la orden cancelada."
            End If
        End If

        ' Cancelar = dar de baja CADA recepción (RECHAZADA) y después la orden.
        ' Se hace en dos escrituras SEPARADAS (una por tabla) y se verifica que
        ' cada una realmente se aplicó antes de darla por buena.
        Try
            ' Receptions are rejected before the order. A failure after this step leaves all
            ' receptions RECHAZADA and the order state unchanged. A retry finds vigentes at 0,
            ' updates no further receptions and cancels the order.
            BDTools.UpdateRegistrosS( _
                "UPDATE tbl_oc_recepciones SET estado_recepcion = 'RECHAZADA'" & _
                " WHERE id_oc = " & idOC.ToString() & " AND estado_recepcion <> 'RECHAZADA'")
        Catch exRec As Exception
            EventLogHelper.LogError("CancelarOC [recepciones]", exRec, "id_oc=" & idOC.ToString())
            Return "No se pudieron dar de baja las recepciones: " & exRec.Message
        End Try

        ' Verificar que realmente no quedó ninguna recepción vigente
        Dim recVivas As Integer = 0
        ' Confirms the update from the table itself. If the count does not parse, recVivas stays 0
        ' and the cancellation continues.
        Integer.TryParse(Conexion.BuscarDato( _
            "SELECT COUNT(*) FROM tbl_oc_recepciones WHERE id_oc = " & idOC.ToString() & _
            " AND estado_recepcion <> 'RECHAZADA'", 0), recVivas)
        If recVivas > 0 Then
            EventLogHelper.LogError("CancelarOC", New Exception("quedaron recepciones vigentes tras la baja"), _
                "id_oc=" & idOC.ToString() & " vivas=" & recVivas.ToString())
            Return "No se canceló: quedaron " & recVivas.ToString() & _
                   " recepción(es) vigentes después de darlas de baja. " & _
                   "La orden se dejó como estaba."
        End If

        ' Las recepciones ya están en RECHAZADA. Ahora cancelar la orden.
        Try
            BDTools.UpdateRegistrosS( _
                "UPDATE tbl_oc_ordenes_compra SET estado = 'CANCELADA'" & _
                " WHERE id_oc = " & idOC.ToString())
        Catch exOC As Exception
            EventLogHelper.LogError("CancelarOC [orden]", exOC, "id_oc=" & idOC.ToString())
            Return "Las recepciones quedaron dadas de baja pero la orden NO se pudo cancelar: " & exOC.Message & _
                   ". Vuelva a intentarlo."
        End Try

        ' Verificación real: el estado efectivamente cambió a CANCELADA
        Dim estadoPost As String = Conexion.BuscarDato( _
            "SELECT estado FROM tbl_oc_ordenes_compra WHERE id_oc = " & idOC.ToString(), 0).Trim().ToUpperInvariant()
        ' The state is re-read after the write because a database trigger may set another value;
        ' any mismatch stops before the log entry.
        If estadoPost <> "CANCELADA" Then
            EventLogHelper.LogError("CancelarOC", New Exception("el estado no quedó en CANCELADA"), _
                "id_oc=" & idOC.ToString() & " quedó=" & estadoPost)
            Return "Las recepciones se dieron de baja pero la orden quedó en " & estadoPost & ". " & _
                   "Revise si un trigger está forzando el estado."
        End If

        ' Bitácora (tolerante a fallos).
        Try
            ' The log entry is written only after the state is confirmed. The empty Catch means a
            ' log failure never changes the result.
            Dim desc As String = "Cancelada desde " & actual
            If motivo.Trim().Length > 0 Then desc &= ". Motivo: " & motivo.Trim()
            If vigentes > 0 Then desc &= ". Se extornaron " & vigentes.ToString() & " recepción(es)"
            ' Backslashes are doubled before quotes because MySQL treats backslash as an escape in
            ' string literals by default. numero_oc is copied through a subquery.
            BDTools.UpdateRegistrosS( _
                "INSERT INTO tbl_oc_log (id_oc, numero_oc, tipo_evento, descripcion, " & _
                "                        valor_anterior, valor_nuevo, usuario) VALUES (" & _
                idOC.ToString() & ", (SELECT numero_oc FROM tbl_oc_ordenes_compra " & _
                "          WHERE id_oc = " & idOC.ToString() & "), 'CAMBIO_ESTADO', " & _
                "'" & desc.Replace("\", "\\").Replace("'", "''") & "', '" & actual & "', 'CANCELADA', " & _
                "'" & usuario.Replace("\", "\\").Replace("'", "''") & "')")
        Catch
        End Try

        ' A successful cancellation with received goods still returns a non-empty notice, so
        ' callers cannot treat every non-empty return as failure.
        If vigentes > 0 Then
            Return "Orden cancelada. Se extornaron " & vigentes.ToString() & _
                   " recepción(es) y su stock volvió al almacén."
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Recalcula el estado de una orden a partir de sus recepciones y su avance,
    ''' en lugar de setearlo a mano. Deriva un estado candidato (dos niveles
    ''' uniformes, parcial/total, calculados de las cantidades):
    '''   - CERRADA          si toda la OC fue recibida y todo verificado;
    '''   - RECIBIDA_TOTAL   si toda la OC fue recibida (aún sin verificar todo);
    '''   - RECIBIDA_PARCIAL si hubo avance sin completar la orden;
    '''   - APROBADA         si no hay avance (vuelve a "listo para recibir").
    ''' Respeta (PuedeTransicionarOC): si la transición actual→candidata no está
    ''' admitida por el flujo, se queda como está (no fuerza un estado que salte
    ''' el flujo). Los estados terminales (CERRADA, CANCELADA) no se recalculan.
    ''' No usa transacción propia; se diseñó para llamarse al final de las
    ''' operaciones que mueven las recepciones o el avance.
    ''' </summary>
    ''' <returns>El estado en vigor tras el recálculo (el nuevo, o el actual
    ''' si no hubo cambio / no se pudo aplicar).</returns>
    Public Function RecalcularEstadoOC(ByVal idOC As Integer, _
                                       Optional ByVal usuario As String = "SISTEMA") As String
        Try
            ' Returns "" for an invalid id, a missing result or any error, which callers can tell
            ' apart from a real state.
            If idOC <= 0 Then Return ""

            ' Avance de la orden y recepciones NO rechazadas (las que aún cuentan).
            Dim ds As DataSet = BDTools.CargaDS( _
                "SELECT (SELECT IFNULL(SUM(cantidad),0) FROM tbl_oc_detalles" & _
                "         WHERE id_oc = " & idOC.ToString() & ") AS solicitado," & _
                "       IFNULL(SUM(dr.cantidad_recibida),0)  AS recibido," & _
                "       IFNULL(SUM(dr.cantidad_rechazada),0) AS rechazado," & _
                "       COUNT(DISTINCT CASE WHEN r.estado_recepcion IN ('VERIFICADA','CONTABILIZADA') THEN r.id_recepcion END) AS verificadas," & _
                "       COUNT(DISTINCT r.id_recepcion)        AS vigentes" & _
                "  FROM tbl_oc_recepciones r" & _
                "  LEFT JOIN tbl_oc_detalles_recepcion dr ON dr.id_recepcion = r.id_recepcion" & _
                " WHERE r.id_oc = " & idOC.ToString() & " AND r.estado_recepcion <> 'RECHAZADA'")
            ' solicitado comes from a subquery, so the join with reception details does not
            ' multiply it. Without GROUP BY, the aggregate still yields one row when there are no
            ' live receptions, with vigentes, recibido and rechazado at 0.
            If ds Is Nothing OrElse ds.Tables(0).Rows.Count = 0 Then Return ""
            Dim row As DataRow = ds.Tables(0).Rows(0)
            Dim solicitado As Decimal = Convert.ToDecimal(row("solicitado"), System.Globalization.CultureInfo.InvariantCulture)
            Dim recibido As Decimal = Convert.ToDecimal(row("recibido"), System.Globalization.CultureInfo.InvariantCulture)
            Dim rechazado As Decimal = Convert.ToDecimal(row("rechazado"), System.Globalization.CultureInfo.InvariantCulture)
            Dim verificadas As Integer = CInt(Val(row("verificadas").ToString()))
            Dim vigentes As Integer = CInt(Val(row("vigentes").ToString()))
            Dim avance As Decimal = recibido + rechazado   ' revisado (aceptado+rechazado)

            Dim actual As String = Conexion.BuscarDato( _
                "SELECT estado FROM tbl_oc_ordenes_compra WHERE id_oc = " & idOC.ToString(), 0) _
                .Trim().ToUpperInvariant()

            ' Estados terminales: no se recalculan.
            If actual = "CERRADA" OrElse actual = "CANCELADA" Then Return actual

            ' Estado candidato según la cantidad revisada en total.
            Dim nuevo As String
            ' Rejected quantities count as progress: 10 ordered, 7 received and 3 rejected gives
            ' avance 10, a full receipt. verificadas counts VERIFICADA and CONTABILIZADA, so any live
            ' reception in another state keeps the candidate at RECIBIDA_TOTAL.
            If vigentes > 0 AndAlso solicitado > 0 AndAlso avance >= solicitado Then
                nuevo = If(verificadas = vigentes, "CERRADA", "RECIBIDA_TOTAL")
            ElseIf avance > 0 Then
                ' This branch is reached only when there is some avance: either the order has no
                ' lines (solicitado 0) or it is not fully covered.
                nuevo = "RECIBIDA_PARCIAL"
            Else
                ' Sin avance (p.ej. se anularon todas las recepciones): vuelve a
                ' "listo para recibir".
                nuevo = "APROBADA"
            End If

            ' The same state returns without writing anything or adding a log entry.
            If nuevo = actual Then Return actual

            ' Solo se aplica el cambio si la transición actual→nuevo está permitida
            ' por el flujo. Si no, se deja como está (p.ej. retroceso de RECIBIDA_TOTAL
            ' a APROBADA no está en el mapa): no se fuerza un estado que salte el flujo.
            If Not PuedeTransicionarOC(actual, nuevo) Then
                ' This is logged at info level, and the current state is returned without any
                ' write. For example, APROBADA→CERRADA is not in the map.
                EventLogHelper.LogInfo("RecalcularEstadoOC", _
                    "OC " & idOC.ToString() & ": " & actual & " → " & nuevo & _
                    " no está permitida; se deja como está.")
                Return actual
            End If

            ' The value returned below is the computed state; it is not re-read after this write.
            BDTools.UpdateRegistrosS( _
                "UPDATE tbl_oc_ordenes_compra SET estado = '" & nuevo & "' WHERE id_oc = " & idOC.ToString())
            ' Bitácora (tolerante a fallos)
            Try
                ' This entry leaves valor_anterior and valor_nuevo unset and puts both states in
                ' descripcion. A log failure is swallowed.
                BDTools.UpdateRegistrosS( _
                    "INSERT INTO tbl_oc_log (id_oc, numero_oc, tipo_evento, descripcion, usuario) VALUES (" & _
                    idOC.ToString() & ", (SELECT numero_oc FROM tbl_oc_ordenes_compra " & _
                    "                        WHERE id_oc = " & idOC.ToString() & ")," & _
                    " 'CAMBIO_ESTADO', 'Recalculo por recepciones: " & actual & " -> " & nuevo & "'," & _
                    " '" & usuario.Replace("\", "\\").Replace("'", "''") & "')")
            Catch
            End Try

            Return nuevo
        Catch ex As Exception
            ' A failure of the state UPDATE also lands here and returns "", even though the order
            ' may be unchanged.
            EventLogHelper.LogError("RecalcularEstadoOC", ex, "id_oc=" & idOC.ToString())
            Return ""
        End Try
    End Function

End Module
