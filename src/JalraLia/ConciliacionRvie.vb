' Reconciles the period's vouchers in tbl_monitor_sunat_pe against SUNAT's proposal in
' tbl_sire_propuesta_ventas, and keeps a follow-up note per row in tbl_conciliacion_rvie. Ejecutar
' runs the single query that ConstruirSql builds: local rows left-joined to SUNAT, SUNAT-only rows
' appended by UNION ALL, and notes attached by period, type, series and number. Resumen counts
' that result by Resultado, and GuardarNota upserts the notes. The notes table must exist before
' Ejecutar or GuardarNota run, and AsegurarTabla creates it when missing. SincronizarEstados
' matches vouchers the same way (type, prefix plus three-digit series, numeric number, period) to
' count mismatches and to move PENDIENTE rows to ACEPTADO, and ArmarMensaje turns the counts into
' text.
Imports MySql.Data.MySqlClient

Namespace JalraLia
    ''' <summary>
    ''' Conciliacion entre los comprobantes del sistema y la PROPUESTA DE
    ''' COMPROBANTES DE VENTA (RVIE) que SUNAT arma para el periodo.
    '''
    ''' Por cada comprobante del periodo se busca su par en el otro lado y se
    ''' comparan TOTAL y estado. El resultado es una tabla ordenada por
    ''' severidad, con la nota de seguimiento de cada fila.
    ''' </summary>
    Public Module ConciliacionRvie

        ''' <summary>
        ''' The SQL in ConstruirSql writes these labels as literal text, so changing a constant
        ''' without changing the query breaks comparisons against the Severidad column.
        ''' </summary>
        Public Const SEV_CRITICO As String = "CRITICO"
        Public Const SEV_ALTO As String = "ALTO"
        Public Const SEV_MEDIO As String = "MEDIO"
        Public Const SEV_OK As String = "OK"

        ''' <summary>
        ''' Cruza el inventario local contra la propuesta del periodo. El
        ''' UNION ALL trae los comprobantes que faltan en el sistema.
        ''' </summary>
        Public Function Ejecutar(periodo As String) As DataTable
            ' Returns an empty DataTable when CargaDS yields Nothing or no tables, so callers such
            ' as Resumen get zero rows rather than Nothing.
            Dim ds = BDTools.CargaDS(ConstruirSql(periodo))
            If ds Is Nothing OrElse ds.Tables.Count = 0 Then Return New DataTable()
            Return ds.Tables(0)
        End Function

        ''' <summary>
        ''' Guarda la nota de trabajo de una fila (inserta o actualiza por la
        ''' llave periodo, tipo, serie y numero).
        ''' </summary>
        Public Function GuardarNota(periodo As String, tipo As String, serie As String,
                                    numero As Integer, motivo As String, observacion As String,
                                    estadoConciliacion As String) As Boolean
            Try
                ' The upsert relies on the primary key (periodo, tipo, serie, numero) from
                ' AsegurarTabla. A second save for the same voucher overwrites motivo,
                ' observacion, estado and usuario instead of adding a row.
                Dim insertSql As String = "INSERT INTO tbl_conciliacion_rvie " &
                                          " (periodo, tipo, serie, numero, motivo, observacion, estado_conciliacion, usuario) " &
                                          " VALUES (@per, @tipo, @serie, @num, @motivo, @obs, @estado, @usuario)" &
                                          " ON DUPLICATE KEY UPDATE " &
                                          " motivo = VALUES(motivo), observacion = VALUES(observacion), " &
                                          " estado_conciliacion = VALUES(estado_conciliacion), usuario = VALUES(usuario)"
                ' A Nothing motivo or observacion is stored as SQL NULL. An empty or Nothing
                ' estado becomes PENDIENTE, and any other value has to be one of the four ENUM
                ' values declared in AsegurarTabla.
                Dim insertParams() As MySqlParameter = {
                    New MySqlParameter("@per", periodo),
                    New MySqlParameter("@tipo", tipo),
                    New MySqlParameter("@serie", serie),
                    New MySqlParameter("@num", numero),
                    New MySqlParameter("@motivo", If(motivo Is Nothing, DBNull.Value, CObj(motivo))),
                    New MySqlParameter("@obs", If(observacion Is Nothing, DBNull.Value, CObj(observacion))),
                    New MySqlParameter("@estado", If(String.IsNullOrEmpty(estadoConciliacion), "PENDIENTE", estadoConciliacion)),
                    New MySqlParameter("@usuario", BDTools._usuarioLogueado)
                }
                DatabaseHelper.ExecuteNonQuery(insertSql, insertParams)
                ' True only means the statement ran without throwing; the number of affected rows
                ' is not checked.
                Return True
            Catch ex As Exception
                ' The log context carries the voucher key, for example a period, type 01, series
                ' F001 and number 45 appear as period then 01-F001-45, while the caller only sees
                ' False.
                EventLogHelper.LogError("ConciliacionRvie.GuardarNota", ex, $"{periodo} {tipo}-{serie}-{numero}")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Crea la tabla de notas si no existe.
        ''' </summary>
        Public Sub AsegurarTabla()
            Try
                ' serie must fit the local prefix plus three-digit series built in ConstruirSql
                ' within 10 characters. Because the key includes periodo, the same voucher can
                ' hold a separate note in each period.
                Dim createSql As String =
                    "CREATE TABLE IF NOT EXISTS `tbl_conciliacion_rvie` (" &
                        "`periodo` VARCHAR(6) NOT NULL," &
                        "`tipo` VARCHAR(2) NOT NULL," &
                        "`serie` VARCHAR(10) NOT NULL," &
                        "`numero` INT UNSIGNED NOT NULL," &
                        "`motivo` VARCHAR(80) NULL," &
                        "`observacion` TEXT NULL," &
                        "`estado_conciliacion` ENUM('PENDIENTE','REVISADO','AJUSTADO','IGNORADO') NOT NULL DEFAULT 'PENDIENTE'," &
                        "`usuario` VARCHAR(20) NULL," &
                        "`fecha_actualizacion` DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP ON UPDATE CURRENT_TIMESTAMP," &
                        "PRIMARY KEY (`periodo`,`tipo`,`serie`,`numero`)," &
                        "INDEX `idx_estado` (`estado_conciliacion`)" &
                    ") ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;"
                DatabaseHelper.ExecuteNonQuery(createSql, New MySqlParameter() {})
            Catch ex As Exception
                ' Errors are only logged, so the caller cannot tell whether the table exists
                ' afterwards.
                EventLogHelper.LogError("ConciliacionRvie.AsegurarTabla", ex, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Conteo por resultado para los indicadores.
        ''' </summary>
        Public Function Resumen(dt As DataTable) As Dictionary(Of String, Integer)
            ' All four counters start at zero, so the indicators are complete even for a Nothing
            ' or empty table. For rows OK, OK and SOLO_SUNAT the result is OK=2, DIF_IMPORTE=0,
            ' SOLO_LOCAL=0, SOLO_SUNAT=1.
            Dim conteo As New Dictionary(Of String, Integer) From {
                {SEV_OK, 0}, {"DIF_IMPORTE", 0}, {"SOLO_LOCAL", 0}, {"SOLO_SUNAT", 0}
            }
            If dt Is Nothing Then Return conteo
            For Each row As DataRow In dt.Rows
                Dim r As String = Convert.ToString(row("Resultado"))
                ' Resultado values outside the four preset keys are ignored rather than added.
                If conteo.ContainsKey(r) Then conteo(r) += 1
            Next
            Return conteo
        End Function

        ''' <summary>
        ''' Arma el SQL: la propuesta de SUNAT, el inventario local, el cruce en
        ''' ambos sentidos y, por LEFT JOIN, el estado de seguimiento de cada
        ''' fila por la llave natural.
        '''
        ''' El numero de SUNAT se convierte a UNSIGNED: trae ceros a la izquierda.
        ''' </summary>
        Private Function ConstruirSql(periodo As String) As String
            ' Keeps only digits because the period is pasted into the SQL text further down. A
            ' Nothing period becomes empty, and the length is not checked here, unlike in
            ' SincronizarEstados.
            periodo = New String((periodo & "").Where(Function(ch) Char.IsDigit(ch)).ToArray())
            Dim fromSunat As String = String.Format("  FROM tbl_sire_propuesta_ventas WHERE periodo = '{0}'", periodo)
            ' CAST to UNSIGNED lets a value such as '00000123' match local number 123. Each
            ' subquery string is inlined twice into the final SQL, once per UNION branch, so an
            ' edit to either changes both sides of the cross.
            Dim sunat As String =
                "SELECT CONVERT(tipo_cp USING utf8mb4) COLLATE utf8mb4_unicode_ci AS tipo, " &
                "       CONVERT(serie_cdp USING utf8mb4) COLLATE utf8mb4_unicode_ci AS serie, " &
                "       CAST(nro_cp_inicial AS UNSIGNED) AS numero, total_cp, igv_ipm " &
                fromSunat

            ' La serie local se arma con el prefijo y la serie de 3 digitos para
            ' compararla con serie_cdp de SUNAT. Las columnas de texto se llevan
            ' a utf8mb4_unicode_ci para que el cruce no falle por collation.
            Dim local As String =
                "SELECT CONVERT(m.tipo_documento USING utf8mb4) COLLATE utf8mb4_unicode_ci AS tipo, " &
                "       CONVERT(CONCAT(m.prefijo, LPAD(m.serie,3,'0')) USING utf8mb4) COLLATE utf8mb4_unicode_ci AS serie, " &
                "       m.numero AS numero, " &
                "       CASE WHEN m.tipo_documento <> '07' THEN v.Venta ELSE v.Venta * -1 END AS total_local, " &
                "       v.Impuestos AS igv_local, " &
                "       CONVERT(m.estado_comprobante USING utf8mb4) COLLATE utf8mb4_unicode_ci AS estado_local, " &
                "       CONVERT(m.estado_baja USING utf8mb4) COLLATE utf8mb4_unicode_ci AS estado_baja, " &
                "       v.Estado AS estado_ventah, DATEDIFF(CURDATE(), m.fecha_emision) AS dias_emision " &
                "  FROM tbl_monitor_sunat_pe m " &
                "  JOIN tbl_ventah v ON v.TipDoc = m.tipo_documento AND v.id_terminal = m.serie AND v.id_venta = m.numero " &
                $" WHERE m.fecha_emision BETWEEN STR_TO_DATE('{periodo}01','%Y%m%d') AND LAST_DAY(STR_TO_DATE('{periodo}01','%Y%m%d'))"

            ' Local rows come only from monitor entries with a matching tbl_ventah sale dated
            ' between the first day and LAST_DAY of the month, with type 07 totals negated. Totals
            ' are compared by absolute value with a 0.10 tolerance: SUNAT 100.00 against local
            ' 99.85 gives 0.15, which makes the row DIF_IMPORTE and ALTO, or CRITICO when the sale
            ' has state 99 or estado_baja is not NINGUNO. The Motivo and Severidad CASEs follow
            ' the same order and first match wins, so they must be edited together. The SUNAT-only
            ' branch must keep the same 12 columns in the same order, since UNION ALL matches by
            ' position. Rows without a note show PENDIENTE and an empty observation, and FIELD
            ' sorts CRITICO first.
            Return "SELECT x.*, " &
                   "       IFNULL(c.estado_conciliacion,'PENDIENTE') AS EstadoConciliacion, " &
                   "       IFNULL(c.observacion,'') AS Observacion " &
                   "FROM (" &
                   "   SELECT " &
                   "    CASE WHEN r.numero IS NULL THEN 'SOLO_LOCAL' " &
                   "         WHEN ABS(ABS(r.total_cp)-ABS(l.total_local)) > 0.10 THEN 'DIF_IMPORTE' " &
                   "         ELSE 'OK' END AS Resultado, " &
                   "    CASE " &
                   "      WHEN r.numero IS NOT NULL AND ABS(ABS(r.total_cp)-ABS(l.total_local)) > 0.10 " &
                   "           AND (l.estado_ventah = 99 OR l.estado_baja <> 'NINGUNO') " &
                   "        THEN 'Anulado local pero vigente en SUNAT' " &
                   "      WHEN r.numero IS NOT NULL AND ABS(ABS(r.total_cp)-ABS(l.total_local)) > 0.10 " &
                   "        THEN 'Diferencia de importe' " &
                   "      WHEN r.numero IS NULL AND l.estado_local = 'RECHAZADO' THEN 'Rechazado por SUNAT (correcto)' " &
                   "      WHEN r.numero IS NULL AND (l.estado_local = 'ANULADO' OR l.estado_baja = 'ACEPTADO') THEN 'Anulado (correcto)' " &
                   "      WHEN r.numero IS NULL AND l.estado_baja = 'SOLICITADA' AND l.dias_emision > 7 THEN 'Baja solicitada fuera de plazo' " &
                   "      WHEN r.numero IS NULL AND l.estado_local = 'PENDIENTE' THEN 'Pendiente de aceptación' " &
                   "      WHEN r.numero IS NULL THEN 'Solo en el sistema' " &
                   "      ELSE 'Conforme' END AS Motivo, " &
                   "    CASE " &
                   "      WHEN r.numero IS NOT NULL AND ABS(ABS(r.total_cp)-ABS(l.total_local)) > 0.10 " &
                   "           AND (l.estado_ventah = 99 OR l.estado_baja <> 'NINGUNO') THEN 'CRITICO' " &
                   "      WHEN r.numero IS NOT NULL AND ABS(ABS(r.total_cp)-ABS(l.total_local)) > 0.10 THEN 'ALTO' " &
                   "      WHEN r.numero IS NULL AND l.estado_local IN ('RECHAZADO','ANULADO') THEN 'OK' " &
                   "      WHEN r.numero IS NULL AND l.estado_baja = 'ACEPTADO' THEN 'OK' " &
                   "      WHEN r.numero IS NULL AND l.estado_baja = 'SOLICITADA' AND l.dias_emision > 7 THEN 'ALTO' " &
                   "      WHEN r.numero IS NULL THEN 'MEDIO' " &
                   "      ELSE 'OK' END AS Severidad, " &
                   "    l.tipo AS Tipo, l.serie AS Serie, l.numero AS Numero, " &
                   "    r.total_cp AS TotalSUNAT, l.total_local AS TotalLocal, " &
                   "    ROUND(IFNULL(ABS(r.total_cp),0)-IFNULL(ABS(l.total_local),0),2) AS DifImporte, " &
                   "    l.estado_local AS EstadoLocal, l.estado_baja AS EstadoBaja, l.dias_emision AS DiasEmision " &
                   $"  FROM ({local}) l LEFT JOIN ({sunat}) r USING(tipo,serie,numero) " &
                   "  UNION ALL " &
                   "  SELECT 'SOLO_SUNAT', 'Falta en el sistema', 'CRITICO', " &
                   "    r.tipo, r.serie, r.numero, r.total_cp, NULL, ROUND(ABS(r.total_cp),2), NULL, NULL, NULL " &
                   $"  FROM ({sunat}) r LEFT JOIN ({local}) l USING(tipo,serie,numero) WHERE l.numero IS NULL " &
                   ") x LEFT JOIN tbl_conciliacion_rvie c " &
                   $"  ON c.periodo = '{periodo}' AND c.tipo = x.Tipo AND c.serie = x.Serie AND c.numero = x.Numero " &
                   "ORDER BY FIELD(x.Severidad,'CRITICO','ALTO','MEDIO','OK'), x.Tipo, x.Serie, x.Numero"
        End Function

        ''' <summary>
        ''' Actualizados holds the rows that would be promoted in a simulation, or the value
        ''' returned by the UPDATE otherwise. Mensaje holds either the summary or the error text.
        ''' </summary>
        Public Class ResultadoSincronizacion
            Public Property Actualizados As Integer = 0
            Public Property Contradicciones As Integer = 0
            Public Property SinRespaldo As Integer = 0
            Public Property Mensaje As String = ""
        End Class

        ''' <summary>
        ''' Concilia estados del periodo contra la propuesta RVIE:
        ''' - Los PENDIENTE que SUNAT ya registra pasan a ACEPTADO en un solo
        '''   UPDATE con JOIN.
        ''' - Se cuentan los RECHAZADOS que SUNAT sigue listando y los ACEPTADOS
        '''   que SUNAT no lista; esos no se modifican.
        ''' Con soloSimular no se escribe nada.
        ''' </summary>
        Public Function SincronizarEstados(periodo As String, Optional soloSimular As Boolean = False) As ResultadoSincronizacion
            Dim resultado As New ResultadoSincronizacion
            Try
                Dim per As String = (periodo & "").Trim()
                ' Requires exactly six characters after Trim but not that they are digits. On
                ' failure only Mensaje is set and every counter stays at zero.
                If per.Length <> 6 Then
                    resultado.Mensaje = "Período inválido."
                    Return resultado
                End If

                Dim pPer = MySqlParameterHelper.CreateParameter("@per", per)
                ' Counts RECHAZADO vouchers of the month that the proposal lists for the company
                ' whose id comes first from tbl_empresa. These rows are reported but never
                ' modified.
                resultado.Contradicciones = ContarEscalar(
                    "SELECT COUNT(*) " &
                    "  FROM tbl_monitor_sunat_pe m " &
                    "  JOIN tbl_sire_propuesta_ventas p " &
                    "    ON p.tipo_cp   = m.tipo_documento " &
                    "   AND p.serie_cdp = CONCAT(m.prefijo, LPAD(m.serie,3,'0')) " &
                    "   AND CAST(p.nro_cp_inicial AS UNSIGNED) = m.numero " &
                    "   AND p.periodo   = @per " &
                    "   AND p.ruc_empresa = (SELECT id FROM tbl_empresa LIMIT 1) " &
                    " WHERE " &
                    " m.fecha_emision BETWEEN STR_TO_DATE(CONCAT(@per,'01'),'%Y%m%d') " &
                    "                     AND LAST_DAY(STR_TO_DATE(CONCAT(@per,'01'),'%Y%m%d'))" &
                    "   AND m.estado_comprobante = 'RECHAZADO'", per)

                ' Counts ACEPTADO vouchers with no proposal row under the same match rule, using
                ' NOT EXISTS.
                resultado.SinRespaldo = ContarEscalar(
                    "SELECT COUNT(*) FROM tbl_monitor_sunat_pe m " &
                    " WHERE " &
                    " m.fecha_emision BETWEEN STR_TO_DATE(CONCAT(@per,'01'),'%Y%m%d') " &
                    "                     AND LAST_DAY(STR_TO_DATE(CONCAT(@per,'01'),'%Y%m%d'))" &
                    "   AND m.estado_comprobante = 'ACEPTADO'" &
                    "   AND NOT EXISTS (SELECT 1 FROM tbl_sire_propuesta_ventas p " &
                    "                    WHERE p.tipo_cp = m.tipo_documento " &
                    "                      AND p.serie_cdp = CONCAT(m.prefijo, LPAD(m.serie,3,'0')) " &
                    "                      AND CAST(p.nro_cp_inicial AS UNSIGNED) = m.numero " &
                    "                      AND p.periodo = @per " &
                    "                      AND p.ruc_empresa = (SELECT id FROM tbl_empresa LIMIT 1))", per)

                ' COUNT(*) here counts joined pairs. It agrees with the UPDATE's count only when
                ' each voucher matches a single proposal row.
                Dim pendientes As Integer = ContarEscalar(
                    "SELECT COUNT(*) " &
                    "  FROM tbl_monitor_sunat_pe m " &
                    "  JOIN tbl_sire_propuesta_ventas p " &
                    "    ON p.tipo_cp   = m.tipo_documento " &
                    "   AND p.serie_cdp = CONCAT(m.prefijo, LPAD(m.serie,3,'0')) " &
                    "   AND CAST(p.nro_cp_inicial AS UNSIGNED) = m.numero " &
                    "   AND p.periodo   = @per " &
                    "   AND p.ruc_empresa = (SELECT id FROM tbl_empresa LIMIT 1) " &
                    " WHERE " &
                    " m.fecha_emision BETWEEN STR_TO_DATE(CONCAT(@per,'01'),'%Y%m%d') " &
                    "                     AND LAST_DAY(STR_TO_DATE(CONCAT(@per,'01'),'%Y%m%d'))" &
                    "   AND m.estado_comprobante = 'PENDIENTE'", per)

                ' A simulation reports the candidates as Actualizados and returns before any
                ' write.
                If soloSimular Then
                    resultado.Actualizados = pendientes
                    resultado.Mensaje = ArmarMensaje(resultado, per, True)
                    Return resultado
                End If

                ' The UPDATE runs only when at least one PENDIENTE voucher has a match.
                If pendientes > 0 Then
                    ' Uses the same join and month filter as the counts. A fecha_respuesta that is
                    ' already set is kept, the confirmation note is appended after existing
                    ' observaciones, and the user is IFNULL(@app_user, USER()) cut to 50
                    ' characters.
                    Dim sqlUpd As String =
                        "UPDATE tbl_monitor_sunat_pe m " &
                        "  JOIN tbl_sire_propuesta_ventas p " &
                        "    ON p.tipo_cp   = m.tipo_documento " &
                        "   AND p.serie_cdp = CONCAT(m.prefijo, LPAD(m.serie,3,'0')) " &
                        "   AND CAST(p.nro_cp_inicial AS UNSIGNED) = m.numero " &
                        "   AND p.periodo   = @per " &
                        "   AND p.ruc_empresa = (SELECT id FROM tbl_empresa LIMIT 1)" &
                        "   SET m.estado_comprobante   = 'ACEPTADO', " &
                        "       m.estado_respuesta     = 'PROCESADO', " &
                        "       m.fecha_respuesta      = IFNULL(m.fecha_respuesta, NOW()), " &
                        "       m.observaciones        = CONCAT(IFNULL(m.observaciones,'')," &
                        "            ' | Confirmado por propuesta RVIE ', @per, ' el ', DATE_FORMAT(NOW(),'%d/%m/%Y')," &
                        "            ' (SUNAT lo registra; sin CDR local)')," &
                        "       m.usuario_actualizacion = LEFT(IFNULL(@app_user, USER()), 50)," &
                        "       m.fecha_actualizacion   = NOW() " &
                        " WHERE " &
                        " m.fecha_emision BETWEEN STR_TO_DATE(CONCAT(@per,'01'),'%Y%m%d') " &
                        "                     AND LAST_DAY(STR_TO_DATE(CONCAT(@per,'01'),'%Y%m%d'))" &
                        "   AND m.estado_comprobante = 'PENDIENTE'"
                    resultado.Actualizados = DatabaseHelper.ExecuteNonQuery(sqlUpd, {MySqlParameterHelper.CreateParameter("@per", per)})
                End If

                resultado.Mensaje = ArmarMensaje(resultado, per, False)
            Catch ex As Exception
                EventLogHelper.LogError("ConciliacionRvie.SincronizarEstados", ex, periodo)
                ' Counts filled in before the exception stay in the result next to the error
                ' message.
                resultado.Mensaje = "No se pudo sincronizar: " & ex.Message
            End Try
            Return resultado
        End Function

        ''' <summary>
        ''' A Nothing or DBNull scalar is returned as 0, so a failed lookup and an empty count look
        ''' the same.
        ''' </summary>
        Private Function ContarEscalar(sql As String, per As String) As Integer
            Dim v = DatabaseHelper.ExecuteScalar(sql, {MySqlParameterHelper.CreateParameter("@per", per)})
            If v Is Nothing OrElse IsDBNull(v) Then Return 0
            Return Convert.ToInt32(v)
        End Function

        ''' <summary>
        ''' The header depends on the simulation flag, and the promoted count is always printed,
        ''' even at zero. The lines for contradictions and for vouchers without backing appear only
        ''' when their counts are above zero, and the closing note is always added.
        ''' </summary>
        Private Function ArmarMensaje(r As ResultadoSincronizacion, per As String, simulado As Boolean) As String
            Dim s As New Text.StringBuilder
            s.AppendLine(If(simulado,
                            $"Simulación del período {per} (no se escribió nada):",
                            $"Sincronización del período {per}:"))
            s.AppendLine()
            s.AppendLine($"  · {r.Actualizados} comprobante(s) pasaron de PENDIENTE a ACEPTADO " &
                         "porque SUNAT ya los registra en su propuesta.")
            If r.Contradicciones > 0 Then
                s.AppendLine($"  · {r.Contradicciones} figuran como RECHAZADOS acá y SIN EMBARGO SUNAT los lista.")
                s.AppendLine("    No se tocaron: revíselos a mano, puede haber una reemisión de por medio.")
            End If
            If r.SinRespaldo > 0 Then
                s.AppendLine($"  · {r.SinRespaldo} figuran ACEPTADOS acá pero SUNAT no los lista.")
                s.AppendLine("    Puede ser del cierre del período; si persiste, ese comprobante no llegó.")
            End If
            s.AppendLine()
            s.AppendLine("Los que SUNAT todavía no registra se dejan pendientes a propósito:")
            s.AppendLine("la ausencia en la propuesta no prueba un rechazo.")
            Return s.ToString()
        End Function

    End Module
End Namespace
