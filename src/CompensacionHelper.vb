''' <summary>
''' Motor de compensación automática Nota de Crédito ↔ Factura.
'''
''' Para una NC que tiene campos doc_mod_serie / doc_mod_numero,
''' intenta registrar automáticamente:
'''   1. Pago "NOTA_CREDITO" en la CxPagar de la factura modificada  → salda la factura
'''   2. Pago "APLICACION_NC" en la CxPagar de la propia NC          → saldo NC queda en cero
'''
''' Garantías:
'''   • Solo actúa si hay una factura coincidente por serie+número que no esté ANULADA ni PAGADA.
'''   • Nunca paga más que el saldo pendiente de la factura.
'''   • Nunca aplica más que el monto de la NC.
'''   • Registra el estado de compensación en tbl_compras_cabecera.comp_estado.
'''   • Es idempotente: detecta si ya fue compensado y no duplica.
'''   • Falla silenciosamente si la migración de columnas aún no se aplicó.
''' </summary>
Module CompensacionHelper

    ''' <summary>
    ''' Module-level cache shared by every call: the column check runs once per process. A failed
    ''' query also caches 2, so a column added later is only seen after a restart.
    ''' </summary>
    Private _docModDisponible  As Byte = 0   ' 0 = sin verificar, 1 = sí, 2 = no
    Private _compEstadoDisponible As Byte = 0 ' 0 = sin verificar, 1 = sí, 2 = no

#Region "Verificación de migración"

    ''' <summary>
    ''' Looks for doc_mod_serie in INFORMATION_SCHEMA.COLUMNS, matching only on table and column
    ''' name, not on schema.
    ''' </summary>
    Private Function DocModDisponible() As Boolean
        If _docModDisponible = 0 Then
            Try
                Dim ds = BDTools.CargaDS(
                    "SELECT COUNT(*) AS n FROM INFORMATION_SCHEMA.COLUMNS " &
                    "WHERE TABLE_NAME='tbl_compras_cabecera' AND COLUMN_NAME='doc_mod_serie'")
                _docModDisponible = If(ds IsNot Nothing AndAlso ds.Tables.Count > 0 AndAlso
                                       ds.Tables(0).Rows.Count > 0 AndAlso
                                       Convert.ToInt32(ds.Tables(0).Rows(0)("n")) > 0, CByte(1), CByte(2))
            Catch
                _docModDisponible = 2
            End Try
        End If
        Return _docModDisponible = 1
    End Function

#End Region

#Region "Resultado estructurado"

    ''' <summary>
    ''' CompensarNC sets Estado on every path, to one of SIN_REFERENCIA, ERROR, COMPENSADO,
    ''' SIN_FACTURA, FACT_ANULADA, FACT_PAGADA or SALDO_CERO. Compensado is True only together with
    ''' COMPENSADO.
    ''' </summary>
    Public Class ResultadoCompensacion
        Public Property Compensado As Boolean = False
        Public Property Estado    As String   = "PENDIENTE"   ' se guarda en comp_estado
        Public Property Obs       As String   = ""
    End Class

#End Region

#Region "Compensación unitaria"

    ''' <summary>
    ''' Intenta compensar automáticamente una Nota de Crédito con la factura que modifica.
    ''' </summary>
    Public Function CompensarNC(ByVal idNC As Integer, ByVal usuario As String) As ResultadoCompensacion
        Dim inv As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
        Dim res As New ResultadoCompensacion()

        ' When the columns are missing, the result is returned without calling GuardarEstadoComp.
        If Not DocModDisponible() Then
            res.Estado = "SIN_REFERENCIA" : res.Obs = "Migración pendiente de aplicar"
            Return res
        End If

        Try
            ' ── 1. Datos de la NC ─────────────────────────────────────────────
            Dim dsNC = BDTools.CargaDS(
                "SELECT tipo_doc, serie, numero, total, fecha_emision, " &
                "       doc_mod_serie, doc_mod_numero " &
                $"FROM tbl_compras_cabecera WHERE id={idNC} LIMIT 1")

            If dsNC Is Nothing OrElse dsNC.Tables.Count = 0 OrElse dsNC.Tables(0).Rows.Count = 0 Then
                res.Estado = "ERROR" : res.Obs = "No se encontró el registro de la NC"
                GuardarEstadoComp(idNC, res.Estado, res.Obs)
                Return res
            End If

            Dim filaNC = dsNC.Tables(0).Rows(0)
            ' Math.Abs makes a negatively stored total usable as an amount, e.g. -118.00 becomes
            ' 118.00.
            Dim montoNC As Decimal = Math.Abs(Convert.ToDecimal(filaNC("total")))
            Dim docNC As String = $"{filaNC("serie")}-{filaNC("numero")}"
            Dim serieRef As String = filaNC("doc_mod_serie").ToString().Trim()
            Dim numeroRef As String = filaNC("doc_mod_numero").ToString().Trim()
            Dim fechaNC As String = ""
            ' The date may arrive as a DateTime or as text. Text is parsed with the current
            ' culture. An unreadable date leaves fechaNC empty, and the payment then uses today's
            ' date.
            If Not IsDBNull(filaNC("fecha_emision")) Then
                If TypeOf filaNC("fecha_emision") Is DateTime Then
                    fechaNC = CDate(filaNC("fecha_emision")).ToString("yyyy-MM-dd")
                Else
                    Dim fd As Date
                    If Date.TryParse(filaNC("fecha_emision").ToString(), fd) Then _
                        fechaNC = fd.ToString("yyyy-MM-dd")
                End If
            End If

            If String.IsNullOrEmpty(serieRef) OrElse String.IsNullOrEmpty(numeroRef) Then
                res.Estado = "SIN_REFERENCIA" : res.Obs = "NC sin datos del documento modificado"
                GuardarEstadoComp(idNC, res.Estado, res.Obs)
                Return res
            End If

            Dim docRef As String = $"{serieRef}-{numeroRef}"

            ' ── 2. ¿Ya fue compensada? ────────────────────────────────────────
            Dim dsYa = BDTools.CargaDS(
                "SELECT COUNT(*) AS n FROM tbl_compras_pago " &
                $"WHERE id_compra={idNC} AND tipo_pago='APLICACION_NC'")
            ' This check provides the idempotence: any existing APLICACION_NC payment on this NC
            ' means it is already compensated. No new payment is written; only the stored status
            ' is refreshed.
            If dsYa IsNot Nothing AndAlso dsYa.Tables.Count > 0 AndAlso dsYa.Tables(0).Rows.Count > 0 _
               AndAlso Convert.ToInt32(dsYa.Tables(0).Rows(0)("n")) > 0 Then
                res.Compensado = True : res.Estado = "COMPENSADO" : res.Obs = $"Aplicada a {docRef}"
                GuardarEstadoComp(idNC, res.Estado, res.Obs)
                Return res
            End If

            ' ── 3. Localizar factura original ────────────────────────────────
            Dim dsFact = BDTools.CargaDS(
                "SELECT cc.id, cc.estado, " &
                "       cc.total - COALESCE(SUM(p.monto),0) AS saldo " &
                "FROM tbl_compras_cabecera cc " &
                "LEFT JOIN tbl_compras_pago p ON p.id_compra = cc.id " &
                $"WHERE cc.serie='{serieRef.Replace("'", "''")}' " &
                $"AND cc.numero='{numeroRef.Replace("'", "''")}' " &
                $"AND COALESCE(cc.ruc_proveedor,'')=(SELECT COALESCE(ruc_proveedor,'') FROM tbl_compras_cabecera WHERE id={idNC}) " &
                "GROUP BY cc.id, cc.estado, cc.total LIMIT 1")

            If dsFact Is Nothing OrElse dsFact.Tables.Count = 0 OrElse dsFact.Tables(0).Rows.Count = 0 Then
                res.Estado = "SIN_FACTURA" : res.Obs = $"Factura {docRef} no encontrada en CxPagar"
                GuardarEstadoComp(idNC, res.Estado, res.Obs)
                Return res
            End If

            Dim factFila = dsFact.Tables(0).Rows(0)
            Dim idFact As Integer = Convert.ToInt32(factFila("id"))
            ' The state is upper-cased, so "anulado" and "ANULADO" are treated alike.
            Dim estFact As String = factFila("estado").ToString().ToUpper()
            Dim saldo As Decimal = Convert.ToDecimal(factFila("saldo"))

            If estFact = "ANULADO" Then
                res.Estado = "FACT_ANULADA" : res.Obs = $"Factura {docRef} está ANULADA"
                GuardarEstadoComp(idNC, res.Estado, res.Obs)
                Return res
            End If
            If estFact = "PAGADO" Then
                res.Estado = "FACT_PAGADA" : res.Obs = $"Factura {docRef} ya estaba PAGADA"
                GuardarEstadoComp(idNC, res.Estado, res.Obs)
                Return res
            End If
            ' Catches balances that are already covered or overpaid, e.g. total 100.00 with
            ' payments of 100.00 gives 0.
            If saldo <= 0 Then
                res.Estado = "SALDO_CERO" : res.Obs = $"Factura {docRef} con saldo cero (verificar)"
                GuardarEstadoComp(idNC, res.Estado, res.Obs)
                Return res
            End If

            ' The smaller of the two amounts is applied. For example, NC 118.00 and balance 100.00
            ' apply 100.00. NC 50.00 and balance 100.00 apply 50.00, leaving 50.00 open on the
            ' invoice.
            Dim montoAplicar As Decimal = Math.Min(montoNC, saldo)
            Dim fechaPago As String = If(Not String.IsNullOrEmpty(fechaNC), fechaNC,
                                         Date.Today.ToString("yyyy-MM-dd"))
            Dim usuarioEsc As String = If(usuario, "").Replace("'", "''")

            ' ── 4. Registrar pagos ────────────────────────────────────────────
            BDTools.UpdateRegistrosS(
                "INSERT INTO tbl_compras_pago (id_compra, fecha_pago, monto, tipo_pago, referencia, usuario) " &
                $"VALUES ({idFact}, '{fechaPago}', {montoAplicar.ToString("0.00", inv)}, " &
                $"'NOTA_CREDITO', 'NC {docNC.Replace("'", "''")}', '{usuarioEsc}'), " &
                $"({idNC}, '{fechaPago}', {montoAplicar.ToString("0.00", inv)}, " &
                $"'APLICACION_NC', 'Aplicada a {docRef.Replace("'", "''")} (ID {idFact})', '{usuarioEsc}')")

            res.Compensado = True : res.Estado = "COMPENSADO"
            res.Obs = $"Aplicada a {docRef} por {montoAplicar.ToString("0.00", inv)}"
            GuardarEstadoComp(idNC, res.Estado, res.Obs)

        Catch ex As Exception
            ' Exceptions are not rethrown: the result becomes ERROR with the exception message,
            ' which is also saved to the NC.
            res.Estado = "ERROR" : res.Obs = ex.Message
            GuardarEstadoComp(idNC, res.Estado, res.Obs)
        End Try

        Return res
    End Function

#End Region

#Region "Estado en BD"

    ''' <summary>
    ''' Uses the same tri-state cache as DocModDisponible, here for comp_estado. It is public so
    ''' callers can check for the column.
    ''' </summary>
    Public Function CompEstadoDisponible() As Boolean
        If _compEstadoDisponible = 0 Then
            Try
                Dim ds = BDTools.CargaDS(
                    "SELECT COUNT(*) AS n FROM INFORMATION_SCHEMA.COLUMNS " &
                    "WHERE TABLE_NAME='tbl_compras_cabecera' AND COLUMN_NAME='comp_estado'")
                _compEstadoDisponible = If(ds IsNot Nothing AndAlso ds.Tables.Count > 0 AndAlso
                                           ds.Tables(0).Rows.Count > 0 AndAlso
                                           Convert.ToInt32(ds.Tables(0).Rows(0)("n")) > 0, CByte(1), CByte(2))
            Catch
                _compEstadoDisponible = 2
            End Try
        End If
        Return _compEstadoDisponible = 1
    End Function

    Private Sub GuardarEstadoComp(ByVal idNC As Integer, ByVal estado As String, ByVal obs As String)
        ' Does nothing when the column is absent, and swallows its own errors, so saving the
        ' status never changes the result CompensarNC returns. Only obs is escaped; estado comes
        ' from the fixed codes set in CompensarNC.
        If Not CompEstadoDisponible() Then Return
        Try
            Dim obsEsc As String = obs.Replace("'", "''")
            BDTools.UpdateRegistrosS(
                $"UPDATE tbl_compras_cabecera SET comp_estado='{estado}', comp_obs='{obsEsc}' " &
                $"WHERE id={idNC}")
        Catch
        End Try
    End Sub

#End Region

#Region "Reproceso masivo"

    ''' <summary>Reintenta la compensación de todas las NCs pendientes/fallidas.</summary>
    Public Function ReprocesarCompensaciones(ByVal usuario As String) As (Compensados As Integer, Fallidos As Integer)
        Dim nOk As Integer = 0
        Dim nFail As Integer = 0

        Dim sql As String
        ' Type '07' rows that are not ANULADO are selected. When comp_estado exists, rows already
        ' marked COMPENSADO are excluded. Without the column, every NC is retried, and
        ' already-compensated ones return COMPENSADO through step 2 and count as successes.
        If CompEstadoDisponible() Then
            sql = "SELECT id FROM tbl_compras_cabecera " &
                  "WHERE tipo_doc = '07' AND (comp_estado IS NULL OR comp_estado <> 'COMPENSADO') " &
                  "AND estado <> 'ANULADO'"
        Else
            sql = "SELECT id FROM tbl_compras_cabecera " &
                  "WHERE tipo_doc = '07' AND estado <> 'ANULADO'"
        End If

        Dim ds = BDTools.CargaDS(sql)
        ' A missing result set yields (0, 0).
        If ds Is Nothing OrElse ds.Tables.Count = 0 Then Return (0, 0)

        For Each fila As DataRow In ds.Tables(0).Rows
            Dim res = CompensarNC(Convert.ToInt32(fila("id")), usuario)
            ' Any result other than COMPENSADO counts as failed, including SIN_REFERENCIA and
            ' FACT_PAGADA.
            If res.Compensado Then nOk += 1 Else nFail += 1
        Next

        Return (nOk, nFail)
    End Function

#End Region

End Module
