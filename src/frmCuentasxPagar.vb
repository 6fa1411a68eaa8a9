''' <summary>
''' Lists payable purchase documents with their balances, due-date alerts and compensation status,
''' and lets the user record, void and compensate payments against them. Listar builds one grouped
''' SQL query over purchase headers, payments and receivables, fills LstCxP and totals the summary
''' cards. Selecting a row resolves the supplier RUC, decides which toolbar buttons are enabled and
''' loads that document's payments into LstPagos through CargarHistorialPagos. Every action that
''' writes to the database (payment, void, compensation, sync, exchange-rate update) ends by calling
''' Listar again, and most also reload the history, because clearing the list drops the selection.
''' Several handlers read values back from the list by column position, so the order set in
''' ConfigurarColumnas is shared by all of them.
''' </summary>
Friend Class frmCuentasxPagar

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub frmCuentasxPagar_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Try
            ' Visual standards are applied inside their own Try, so a styling failure is only
            ' logged and the columns, filter and list still load.
            OCStandards.AplicarEstandarToolbar(ToolStrip1)
            If PnlBusqueda IsNot Nothing Then OCStandards.AplicarEstandarPanelBusqueda(PnlBusqueda)
        Catch ex As Exception
            EventLogHelper.LogError("Error aplicando estándar visual en frmCuentasxPagar", ex, Nothing)
        End Try
        ConfigurarColumnas()
        cboFiltroAlerta.Items.AddRange({"TODOS", "VENCIDO", "POR VENCER", "VIGENTE", "PENDIENTE", "PARCIAL", "PAGADO", "SIN FECHA"})
        ' Setting SelectedIndex raises cboFiltroAlerta_SelectedIndexChanged, which already runs
        ' Listar once before the explicit call below.
        cboFiltroAlerta.SelectedIndex = 0
        Listar()
    End Sub

    ''' <summary>
    ''' Column positions are shared with other handlers: btnRegistrarPago_Click,
    ''' btnCompensarCxC_Click and LstCxP_SelectedIndexChanged read Saldo at SubItems(10) and
    ''' Documento at SubItems(3), so inserting or reordering a column here shifts what those reads
    ''' return.
    ''' </summary>
    Private Sub ConfigurarColumnas()
        LstCxP.Columns.Clear()
        ' Width 0 hides the ID column, but the item's Text still carries the header id that every
        ' handler converts to Integer as idCompra.
        LstCxP.Columns.Add("ID", 0)
        LstCxP.Columns.Add("Proveedor", 200)
        LstCxP.Columns.Add("Tipo Doc", 130)
        LstCxP.Columns.Add("Documento", 110)
        LstCxP.Columns.Add("F. Emisión", 90)
        LstCxP.Columns.Add("F. Vencimiento", 100)
        LstCxP.Columns.Add("Días venc.", 70)
        LstCxP.Columns.Add("Mon.", 45)
        LstCxP.Columns.Add("Total", 90)
        LstCxP.Columns.Add("Pagado", 90)
        LstCxP.Columns.Add("Saldo", 90)
        LstCxP.Columns.Add("Estado", 75)
        LstCxP.Columns.Add("Alerta", 85)
        LstCxP.Columns.Add("T/C", 60)
        LstCxP.Columns.Add("Eq. PEN", 95)
        LstCxP.Columns.Add("Comp.", 110)

        ' These columns follow the order in which CargarHistorialPagos adds fields, and
        ' btnAnularPago_Click reads Monto at index 2 and Tipo at index 3.
        LstPagos.Columns.Clear()
        LstPagos.Columns.Add("ID", 0)
        LstPagos.Columns.Add("Fecha", 90)
        LstPagos.Columns.Add("Monto", 90)
        LstPagos.Columns.Add("Tipo", 100)
        LstPagos.Columns.Add("Referencia", 140)
        LstPagos.Columns.Add("Caja chica", 70)
        LstPagos.Columns.Add("Usuario", 100)
    End Sub

    Public Sub Listar()
        Try
            Dim filtroAlerta As String = cboFiltroAlerta.Text
            ' Backslashes and single quotes are doubled before the text is pasted into the LIKE
            ' patterns, so a typed quote ends up as two quotes inside the SQL literal.
            Dim buscar As String = txtBuscar.Text.Trim.Replace("\", "\\").Replace("'", "''")

            ' ── Query base ───────────────────────────────────────────────────────────
            ' También recupera tiene_cxcobrar para mostrar alerta cruzada
            ' ruc_proveedor se recupera para usarse como Tag en sub-listado
            ' tipo_doc se selecciona aquí para evitar segunda consulta BD por cada doc 07/08
            ' Columnas de compensación agrupadas via MAX() (documento único tiene un solo registro)
            Dim _compCols As String = If(CompensacionHelper.CompEstadoDisponible(),
                ", MAX(cc.comp_estado) AS comp_estado, MAX(cc.comp_obs) AS comp_obs, MAX(cc.tipo_doc) AS tipo_doc",
                ", NULL AS comp_estado, NULL AS comp_obs, MAX(cc.tipo_doc) AS tipo_doc")
            ' Rows are grouped by supplier name, RUC, serie, numero and currency, so several
            ' header rows for one document show as a single line whose id is the smallest id. The
            ' pag subquery sums payments across every header with the same RUC, serie and numero,
            ' using <=> so two NULL RUCs still match. Estado is PAGADO when total is nonzero and
            ' paid equals it exactly, PARCIAL when total is positive and something is paid,
            ' otherwise PENDIENTE; total 1000 with 400 paid gives PARCIAL and saldo 600.
            Dim baseQuery As String =
                "SELECT MIN(cc.id) AS id," &
                " cc.razon_social," &
                " CONCAT(cc.serie,'-',cc.numero) AS documento," &
                " MIN(cc.fecha_emision) AS fecha_emision," &
                " MIN(cc.fecha_vencimiento) AS fecha_vencimiento," &
                " cc.moneda," &
                " MAX(cc.total) AS total," &
                " DATEDIFF(CURDATE(), MIN(cc.fecha_vencimiento)) AS dias_vencido," &
                " COALESCE(pag.total_pagado, 0) AS total_pagado," &
                " MAX(cc.total) - COALESCE(pag.total_pagado, 0) AS saldo," &
                " MAX(cc.tipo_cambio) AS tipo_cambio," &
                " CASE WHEN MAX(cc.total) <> 0 AND COALESCE(pag.total_pagado, 0) = MAX(cc.total) THEN 'PAGADO'" &
                "      WHEN MAX(cc.total) > 0 AND COALESCE(pag.total_pagado, 0) > 0             THEN 'PARCIAL'" &
                "      ELSE 'PENDIENTE' END AS estado," &
                " CASE WHEN MIN(cc.fecha_vencimiento) IS NULL                                    THEN 'VIGENTE'" &
                "      WHEN MIN(cc.fecha_vencimiento) < CURDATE()                                THEN 'VENCIDO'" &
                "      WHEN MIN(cc.fecha_vencimiento) <= DATE_ADD(CURDATE(), INTERVAL 7 DAY)     THEN 'POR VENCER'" &
                "      ELSE 'VIGENTE' END AS alerta," &
                " CASE WHEN cxc.id_cliente IS NOT NULL THEN 1 ELSE 0 END AS tiene_cxcobrar," &
                " MAX(cc.ruc_proveedor) AS ruc_proveedor," &
                " COALESCE(MAX(t10.descripcion_corta), MAX(cc.tipo_doc)) AS tipo_documento" &
                _compCols &
                " FROM tbl_compras_cabecera cc" &
                " LEFT JOIN tbl_sunat_tabla10 t10 ON t10.codigo = cc.tipo_doc" &
                " LEFT JOIN (" &
                "   SELECT cc2.ruc_proveedor, cc2.serie, cc2.numero, SUM(p.monto) AS total_pagado" &
                "   FROM tbl_compras_pago p" &
                "   INNER JOIN tbl_compras_cabecera cc2 ON cc2.id = p.id_compra" &
                "   GROUP BY cc2.ruc_proveedor, cc2.serie, cc2.numero" &
                " ) pag ON pag.ruc_proveedor <=> cc.ruc_proveedor AND pag.serie = cc.serie AND pag.numero = cc.numero" &
                " LEFT JOIN (" &
                "   SELECT DISTINCT id_cliente COLLATE utf8mb4_unicode_ci AS id_cliente FROM vw_cuentasxcobrar WHERE saldo > 0" &
                " ) cxc ON cxc.id_cliente = cc.ruc_proveedor COLLATE utf8mb4_unicode_ci" &
                " WHERE cc.estado <> 'ANULADO'" &
                " GROUP BY cc.razon_social, cc.ruc_proveedor, cc.serie, cc.numero, cc.moneda"

            ' The search is a HAVING clause on the grouping columns, so it is applied after
            ' grouping; typing a serie or a numero on its own matches, but the joined documento
            ' text is not what gets compared.
            If buscar.Length > 0 Then
                baseQuery &= " HAVING (cc.razon_social LIKE '%" & buscar & "%'" &
                             " OR cc.serie LIKE '%" & buscar & "%'" &
                             " OR cc.numero LIKE '%" & buscar & "%')"
            End If

            ' Wrapping the grouped query as a derived table lets the filter clauses below refer to
            ' the computed aliases saldo, alerta, estado and total by name.
            Dim sql As String = "SELECT * FROM (" & baseQuery & ") t WHERE 1=1"

            ' SQL binds AND tighter than OR, so each alert filter keeps rows that have saldo > 0
            ' and that alert, plus every row with a negative total whatever its alert or saldo;
            ' PAGADO is the one filter that adds no negative-total rows.
            Select Case filtroAlerta
                Case "VENCIDO", "POR VENCER", "VIGENTE"
                    sql &= " AND (saldo > 0 AND alerta = '" & filtroAlerta & "' OR total < 0)"
                Case "PENDIENTE", "PARCIAL"
                    sql &= " AND (estado = '" & filtroAlerta & "' OR total < 0)"
                Case "PAGADO"
                    sql &= " AND estado = 'PAGADO'"
                Case "SIN FECHA"
                    sql &= " AND (fecha_vencimiento IS NULL AND saldo > 0 OR total < 0)"
            End Select

            ' MySQL sorts NULL first in ascending order, so documents without a due date appear at
            ' the top of the list.
            sql &= " ORDER BY fecha_vencimiento ASC"

            Dim ds As DataSet = BDTools.CargaDS(sql)
            LstCxP.Items.Clear()

            ' VENCIDO and POR VENCER add each row's saldo by its alert, Sin fecha adds VIGENTE
            ' rows that have no due date, and the total card adds only positive saldos; all four
            ' add the saldo as stored, not the Eq. PEN value.
            Dim totalVencido As Decimal = 0
            Dim totalPorVencer As Decimal = 0
            Dim totalSinFecha As Decimal = 0
            Dim totalSaldo As Decimal = 0

            If Not ds Is Nothing Then
                If ds.Tables.Count > 0 Then
                    For Each row As DataRow In ds.Tables(0).Rows
                        ' The item text is the group's MIN(id), which later handlers use as
                        ' idCompra for payments, history and compensation.
                        Dim it As New ListViewItem(row("id").ToString)
                        ' Tag = ruc_proveedor para cargar sub-listados con Tag
                        it.Tag = row("ruc_proveedor").ToString.Trim
                        it.SubItems.Add(row("razon_social").ToString)
                        ' Tipo de Documento: descripción corta SUNAT Tabla 10 o, en su defecto, el código
                        it.SubItems.Add(If(IsDBNull(row("tipo_documento")), "", row("tipo_documento").ToString))
                        it.SubItems.Add(row("documento").ToString)
                        it.SubItems.Add(If(IsDBNull(row("fecha_emision")), "", Format(CDate(row("fecha_emision")), "dd/MM/yyyy")))
                        ' A NULL due date is shown as "Sin fecha"; the same NULL makes the SQL
                        ' alert VIGENTE and dias_vencido NULL.
                        it.SubItems.Add(If(IsDBNull(row("fecha_vencimiento")), "Sin fecha", Format(CDate(row("fecha_vencimiento")), "dd/MM/yyyy")))
                        ' dias_vencido is DATEDIFF(today, due date): a document due three days ago
                        ' gives 3 and is shown as "+3", one due in five days gives -5, and a NULL
                        ' due date shows 0. The alert uses the same date: past due is VENCIDO, due
                        ' today or within seven days is POR VENCER, and later or missing is
                        ' VIGENTE.
                        Dim dias As Integer = If(IsDBNull(row("dias_vencido")), 0, Convert.ToInt32(row("dias_vencido")))
                        it.SubItems.Add(If(dias > 0, "+" & dias.ToString, dias.ToString))
                        it.SubItems.Add(row("moneda").ToString)
                        it.SubItems.Add(Format(Convert.ToDecimal(row("total")), "##,##0.00"))
                        it.SubItems.Add(Format(Convert.ToDecimal(row("total_pagado")), "##,##0.00"))
                        ' Saldo is converted once and reused for the Saldo column, the PEN
                        ' equivalent and the card totals.
                        Dim saldo As Decimal = Convert.ToDecimal(row("saldo"))
                        it.SubItems.Add(Format(saldo, "##,##0.00"))
                        it.SubItems.Add(row("estado").ToString)
                        ' Alerta: agrega indicador cruzado si el ruc también está en CxCobrar
                        Dim alerta As String = row("alerta").ToString
                        ' tiene_cxcobrar is 1 when the RUC matches an id_cliente in
                        ' vw_cuentasxcobrar with positive saldo; both sides are compared under
                        ' utf8mb4_unicode_ci so the join does not fail on mixed collations.
                        Dim tieneCobrar As Boolean = Convert.ToInt32(row("tiene_cxcobrar")) = 1
                        Dim alertaDisplay As String = alerta & If(tieneCobrar, "  ⚠ Tiene CxCobrar", "")
                        it.SubItems.Add(alertaDisplay)
                        ' ─── Columnas T/C y Eq. PEN ─────────────────────────────
                        Dim monedaRow As String = row("moneda").ToString
                        Dim tcRow As Decimal = If(IsDBNull(row("tipo_cambio")), 0, Convert.ToDecimal(row("tipo_cambio")))
                        ' The rate is shown only for USD rows with a positive rate, to three
                        ' decimals; other rows leave the T/C cell blank.
                        it.SubItems.Add(If(monedaRow = "USD" AndAlso tcRow > 0, Format(tcRow, "0.000"), ""))
                        ' For USD with a rate, Eq. PEN is saldo times rate, for example saldo
                        ' 100.00 at 3.750 gives 375.00; a USD row without a rate shows its saldo
                        ' unchanged, and non-USD rows leave the column blank.
                        Dim eqPENRow As Decimal = If(monedaRow = "USD" AndAlso tcRow > 0, saldo * tcRow, saldo)
                        it.SubItems.Add(If(monedaRow = "USD", Format(eqPENRow, "##,##0.00"), ""))
                        ' ─── Columna Comp. — visible solo para docs 07/08 ──────
                        Dim tipoDoc As String = If(IsDBNull(row("tipo_doc")), "", row("tipo_doc").ToString.Trim)
                        ' When CompensacionHelper.CompEstadoDisponible returns False the query
                        ' selects NULL for comp_estado and comp_obs, so every 07/08 row then shows
                        ' PENDIENTE and gets no tooltip.
                        Dim compEstRow As String = If(IsDBNull(row("comp_estado")), "", row("comp_estado").ToString.Trim)
                        Dim compObsRow As String = If(IsDBNull(row("comp_obs")), "", row("comp_obs").ToString.Trim)
                        If tipoDoc = "07" OrElse tipoDoc = "08" Then
                            it.SubItems.Add(If(compEstRow = "", "PENDIENTE", compEstRow))
                        Else
                            it.SubItems.Add("")
                        End If
                        ' ─── Sombreado por estado de vencimiento ────────────────────────
                        Select Case alerta
                            Case "VENCIDO"
                                it.BackColor = Color.FromArgb(255, 205, 205)
                                totalVencido += saldo
                            Case "POR VENCER"
                                it.BackColor = Color.FromArgb(255, 243, 200)
                                totalPorVencer += saldo
                            Case "VIGENTE"
                                ' A VIGENTE row counts toward Sin fecha only when it has no due
                                ' date; dated VIGENTE rows reach only the total card.
                                If IsDBNull(row("fecha_vencimiento")) Then totalSinFecha += saldo
                        End Select
                        ' Resaltar en azul si tiene conexión cruzada con CxCobrar
                        If tieneCobrar Then
                            ' Dark blue text marks a supplier that also has receivables with
                            ' balance; the compensation shading below may replace this color.
                            it.ForeColor = Color.DarkBlue
                        End If
                        ' Sombreado adicional para filas 07/08 por estado de compensación
                        If tipoDoc = "07" OrElse tipoDoc = "08" Then
                            Select Case compEstRow
                                Case "COMPENSADO"
                                    it.BackColor = Color.FromArgb(198, 239, 206)
                                    it.ForeColor = Color.FromArgb(0, 97, 0)
                                Case "SIN_REFERENCIA"
                                    it.BackColor = Color.FromArgb(255, 235, 156)   ' ámbar
                                Case "SIN_FACTURA", "FACT_ANULADA", "FACT_PAGADA", "SALDO_CERO"
                                    it.BackColor = Color.FromArgb(255, 199, 206)
                                    it.ForeColor = Color.FromArgb(156, 0, 6)
                                Case "ERROR"
                                    it.BackColor = Color.FromArgb(220, 180, 220)   ' morado claro
                                Case Else
                                    ' PENDIENTE → fondo azul claro
                                    it.BackColor = Color.FromArgb(220, 235, 255)
                            End Select
                            ' The compensation remark becomes the row tooltip only when it is
                            ' non-empty.
                            If compObsRow <> "" Then it.ToolTipText = compObsRow
                        End If
                        ' ─── TOTAL PENDIENTE: acumula solo saldos positivos ─────
                        If saldo > 0 Then totalSaldo += saldo
                        LstCxP.Items.Add(it)
                    Next
                End If
            End If

            ' The cards are written after the loop so they reflect exactly the rows left by the
            ' current filter and search; an empty result sets all four to 0.00.
            lblCardVencidoVal.Text = "S/ " & Format(totalVencido, "##,##0.00")
            lblCardPorVencerVal.Text = "S/ " & Format(totalPorVencer, "##,##0.00")
            lblCardSinFechaVal.Text = "S/ " & Format(totalSinFecha, "##,##0.00")
            lblCardTotalVal.Text = "S/ " & Format(totalSaldo, "##,##0.00")

        Catch ex As Exception
            ' Any query or conversion failure ends here with a message, and the list may already
            ' have been cleared.
            MessageBox.Show("Error al cargar CxPagar: " & ex.Message, "Error",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' Carga el historial de pagos por id_compra del documento seleccionado
    Public Sub CargarHistorialPagos(idCompra As Integer)
        Try
            ' Clearing first means a failed query leaves an empty history instead of the previous
            ' document's payments.
            LstPagos.Items.Clear()
            ' The history lists only payments stored against this exact id. The Pagado column, by
            ' contrast, sums payments over every header row that shares the supplier, serie and numero.
            Dim sql As String = "SELECT id, fecha_pago, monto, tipo_pago, referencia, id_cajachica, usuario" &
                                " FROM tbl_compras_pago" &
                                " WHERE id_compra=" & idCompra &
                                " ORDER BY fecha_pago"
            Dim ds As DataSet = BDTools.CargaDS(sql)
            If Not ds Is Nothing Then
                If ds.Tables.Count > 0 Then
                    For Each row As DataRow In ds.Tables(0).Rows
                        Dim it As New ListViewItem(row("id").ToString)
                        it.SubItems.Add(Format(CDate(row("fecha_pago")), "dd/MM/yyyy"))
                        it.SubItems.Add(Format(Convert.ToDecimal(row("monto")), "##,##0.00"))
                        it.SubItems.Add(row("tipo_pago").ToString)
                        it.SubItems.Add(If(IsDBNull(row("referencia")), "", row("referencia").ToString))
                        it.SubItems.Add(If(IsDBNull(row("id_cajachica")), "", row("id_cajachica").ToString))
                        it.SubItems.Add(If(IsDBNull(row("usuario")), "", row("usuario").ToString))
                        LstPagos.Items.Add(it)
                    Next
                    ' Auto-seleccionar el último pago para habilitar el botón Anular
                    If LstPagos.Items.Count > 0 Then
                        ' Selecting the last item, the latest by fecha_pago, raises
                        ' LstPagos_SelectedIndexChanged, which enables btnAnularPago after
                        ' LstCxP_SelectedIndexChanged has disabled it.
                        LstPagos.Items(LstPagos.Items.Count - 1).Selected = True
                        LstPagos.Items(LstPagos.Items.Count - 1).EnsureVisible()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Error al cargar historial de pagos: " & ex.Message, "Error",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    '─── Botones toolbar ────────────────────────────────────────────────────────

    ' Columnas en la lista CxP (índices base 0):
    ' 0=ID 1=Proveedor 2=Tipo_Doc 3=Documento 4=F_Emisión 5=F_Vencimientos 6=Días_venc
    ' 7=Moneda 8=Total 9=Pagado 10=Saldo

    Private Sub btnRegistrarPago_Click(sender As Object, e As EventArgs) Handles btnRegistrarPago.Click
        ' The handler does nothing without a selected document.
        If LstCxP.SelectedItems.Count = 0 Then Return
        Dim idCompra As Integer = Convert.ToInt32(LstCxP.SelectedItems(0).Text)
        ' Saldo is read back from the displayed text of column 10; the group separators that
        ' Format inserted are removed before parsing, so "1,234.50" becomes 1234.50.
        Dim saldoTexto As String = LstCxP.SelectedItems(0).SubItems(10).Text.Replace(",", "")
        Dim saldoPendiente As Decimal = Convert.ToDecimal(saldoTexto)
        ' The dialog gets the group's smallest header id and the displayed saldo. On OK, Listar
        ' clears the list and its selection, so the history is reloaded explicitly for the same
        ' id.
        Using frm As New frmRegistrarPago(idCompra, saldoPendiente)
            If frm.ShowDialog() = DialogResult.OK Then
                Listar()
                CargarHistorialPagos(idCompra)
            End If
        End Using
    End Sub

    Private Sub btnActualizarCxP_Click(sender As Object, e As EventArgs) Handles btnActualizarCxP.Click
        Listar()
    End Sub

    Private Sub btnSincronizar_Click(sender As Object, e As EventArgs) Handles btnSincronizar.Click
        ' Step 1 rewrites total_pagado and estado on each non-voided header from payments stored
        ' against that exact id, while Listar sums across headers sharing RUC, serie and numero. A
        ' header here is PAGADO once payments reach or pass its total, so total 500 with 500 or
        ' 520 paid is PAGADO, any smaller positive sum is PARCIAL, and none is PENDIENTE.
        Try
            ' Paso 1: Recalcular pagos y estados generales
            BDTools.UpdateRegistrosS("UPDATE tbl_compras_cabecera cc" & _
                " SET cc.total_pagado = COALESCE((SELECT SUM(p.monto) FROM tbl_compras_pago p WHERE p.id_compra = cc.id), 0)," & _
                " cc.estado = CASE" & _
                "   WHEN COALESCE((SELECT SUM(p.monto) FROM tbl_compras_pago p WHERE p.id_compra = cc.id), 0) >= cc.total THEN 'PAGADO'" & _
                "   WHEN COALESCE((SELECT SUM(p.monto) FROM tbl_compras_pago p WHERE p.id_compra = cc.id), 0) > 0 THEN 'PARCIAL'" & _
                "   ELSE 'PENDIENTE' END" & _
                " WHERE cc.estado <> 'ANULADO'")

            ' The message grows only if step 2 reports counts, and it is shown after the list
            ' reload.
            Dim mensaje As String = "Sincronización completada correctamente."

            ' Paso 2: Reprocesar compensaciones NC para todos los RUCs afectados
            Try
                ' The first tuple item is reported as credit notes compensated automatically and
                ' the second as ones left for manual compensation; both lines are added only when
                ' either count is above zero. The inner Try swallows any failure, so a
                ' compensation error neither undoes step 1 nor skips the reload.
                Dim result As (Integer, Integer) = CompensacionHelper.ReprocesarCompensaciones(BDTools._usuarioLogueado)
                If result.Item1 > 0 OrElse result.Item2 > 0 Then
                    mensaje &= String.Format("{0}✔ NC compensadas automáticamente: {1}", Environment.NewLine, result.Item1)
                    mensaje &= String.Format("{0}⚠ NC pendientes de compensación manual: {1}", Environment.NewLine, result.Item2)
                End If
            Catch
                ' Silencioso si la vista/tabla no está disponible
            End Try

            ' The list is reloaded before the message so the user sees the recalculated states
            ' behind it.
            Listar()
            MessageBox.Show(mensaje, "Sincronizar pagos", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("Error al sincronizar: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Each change of filter re-runs the whole grouped query.
    ''' </summary>
    Private Sub cboFiltroAlerta_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboFiltroAlerta.SelectedIndexChanged
        Listar()
    End Sub

    Private Sub txtBuscar_TextChanged(sender As Object, e As EventArgs) Handles txtBuscar.TextChanged
        ' Listar runs on every keystroke, so each character typed sends a new query to the
        ' database.
        Listar()
    End Sub

    '─── Selección en grilla principal ──────────────────────────────────────────

    Private Sub LstCxP_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LstCxP.SelectedIndexChanged
        ' No selection means every action that needs a document stays disabled.
        Dim hayFila As Boolean = LstCxP.SelectedItems.Count > 0
        ' Habilitar "Registrar pago" solo si hay fila seleccionada con saldo pendiente
        Dim hayPendiente As Boolean = hayFila AndAlso _
            Convert.ToDecimal(LstCxP.SelectedItems(0).SubItems(10).Text.Replace(",", "")) > 0
        ' AndAlso stops before SubItems is read when nothing is selected; a zero or negative saldo
        ' leaves payment registration disabled.
        btnRegistrarPago.Enabled = hayPendiente
        ' "Anular pago" se habilita dinámicamente al seleccionar una fila en LstPagos
        btnAnularPago.Enabled = False

        ' Habilitar "Compensar CxC" solo si hay fila pendiente Y el proveedor tiene CxC con saldo
        Dim puedeCompensar As Boolean = False
        ' The RUC is looked up in order: the item's Tag, then the header by id, then a header with
        ' the same serie and numero; the first non-empty value wins.
        If hayPendiente Then
            Try
                Dim tagVal As Object = LstCxP.SelectedItems(0).Tag
                Dim rucProv As String = If(tagVal IsNot Nothing, tagVal.ToString.Trim, "")

                ' Si Tag está vacío, intentar obtenerlo consultando por ID
                If rucProv = "" Then
                    ' Second source: the header row with the selected id, whose RUC may differ
                    ' from the empty value the grouped row carried.
                    Dim idCompra As Integer = Convert.ToInt32(LstCxP.SelectedItems(0).Text)
                    Dim dsRuc As DataSet = BDTools.CargaDS(String.Format(
                        "SELECT ruc_proveedor FROM tbl_compras_cabecera WHERE id = {0} LIMIT 1", _
                        idCompra))

                    If Not dsRuc Is Nothing AndAlso dsRuc.Tables.Count > 0 AndAlso dsRuc.Tables(0).Rows.Count > 0 Then
                        rucProv = dsRuc.Tables(0).Rows(0)("ruc_proveedor").ToString.Trim
                    End If
                End If

                ' Si aún está vacío, buscar por serie y número
                If rucProv = "" Then
                    ' Third source: Documento is split on its first dash and the remaining parts
                    ' are joined back, so "F001-123-A" gives serie "F001" and numero "123-A".
                    Dim columnaDocumento As String = LstCxP.SelectedItems(0).SubItems(3).Text
                    Dim partes As String() = columnaDocumento.Split("-"c)
                    If partes.Length >= 2 Then
                        Dim serie As String = partes(0).Trim()
                        Dim numero As String = String.Join("-", partes.Skip(1)).Trim()
                        Dim dsTmp As DataSet = BDTools.CargaDS(
                            "SELECT ruc_proveedor FROM tbl_compras_cabecera " & _
                            String.Format("WHERE serie='{0}' AND numero='{1}' LIMIT 1", _
                                serie.Replace("'", "''"), numero.Replace("'", "''")))
                        If Not dsTmp Is Nothing AndAlso dsTmp.Tables.Count > 0 AndAlso dsTmp.Tables(0).Rows.Count > 0 Then
                            rucProv = dsTmp.Tables(0).Rows(0)("ruc_proveedor").ToString.Trim()
                        End If
                    End If
                End If

                ' Both receivable sources are counted, and compensation is enabled when either
                ' reports a balance.
                If rucProv <> "" Then
                    ' Primero verificar SI EXISTEN registros en vw_cuentasxcobrar con esta RUC
                    Dim cntVista As Integer = 0
                    Dim cntCab As Integer = 0

                    ' Contar documentos con saldo en la vista
                    Dim dsCntVista As DataSet = BDTools.CargaDS(
                        "SELECT COUNT(*) AS cnt FROM vw_cuentasxcobrar " & _
                        String.Format("WHERE Saldo > 0 AND id_cliente = '{0}'", rucProv.Replace("'", "''")))
                    If Not dsCntVista Is Nothing AndAlso dsCntVista.Tables.Count > 0 AndAlso dsCntVista.Tables(0).Rows.Count > 0 Then
                        cntVista = Convert.ToInt32(dsCntVista.Tables(0).Rows(0)("cnt"))
                    End If

                    ' Contar documentos con saldo distinto de cero en la tabla CxCobrar (sin JOIN a vista)
                    Dim dsCntCab As DataSet = BDTools.CargaDS(
                        "SELECT COUNT(*) AS cnt FROM tbl_cuentasxcobrarh " & _
                        String.Format("WHERE id_cliente = '{0}' AND Saldo <> 0", rucProv.Replace("'", "''")))
                    ' The table count uses Saldo <> 0, so negative balances also count there; the
                    ' tooltip shows both numbers with the RUC for diagnosis.
                    If Not dsCntCab Is Nothing AndAlso dsCntCab.Tables.Count > 0 AndAlso dsCntCab.Tables(0).Rows.Count > 0 Then
                        cntCab = Convert.ToInt32(dsCntCab.Tables(0).Rows(0)("cnt"))
                    End If

                    ' Habilitar si hay CxC con saldo
                    puedeCompensar = (cntVista > 0 OrElse cntCab > 0)

                    ' Mostrar diagnóstico en tooltip
                    btnCompensarCxC.ToolTipText = String.Format(
                        "RUC: {0} | Vista: {1} | Cab: {2}",
                        rucProv, cntVista, cntCab)
                Else
                    ' Reached only after all three lookups return an empty RUC; compensation stays
                    ' disabled.
                    btnCompensarCxC.ToolTipText = "RUC no encontrado (Tag vacío)"
                End If

            Catch ex As Exception
                ' Any failure in the lookups leaves puedeCompensar False and shows the error text
                ' in the tooltip instead.
                btnCompensarCxC.ToolTipText = "Error: " & ex.Message
            End Try
        Else
            ' Without a row with saldo, the tooltip returns to its general description and the
            ' button stays disabled.
            btnCompensarCxC.ToolTipText = "Registrar un comercio compensado: salda deuda de compra contra un documento p" & _
        "endiente de cobro del mismo proveedor"
        End If

        ' The button state is set once, after every branch has decided puedeCompensar.
        btnCompensarCxC.Enabled = puedeCompensar

        ' The history is loaded last, after the buttons are set, so its auto-selection can
        ' re-enable Anular.
        If hayFila Then
            Dim idCompra As Integer = Convert.ToInt32(LstCxP.SelectedItems(0).Text)
            CargarHistorialPagos(idCompra)
        Else
            ' ListView raises this event when the previous item is deselected, so during a row
            ' change this branch briefly clears the history before the new row loads it.
            LstPagos.Items.Clear()
        End If
    End Sub

    '─── Doble clic abre registro de pago ───────────────────────────────────────

    Private Sub LstCxP_DoubleClick(sender As Object, e As EventArgs) Handles LstCxP.DoubleClick
        If LstCxP.SelectedItems.Count = 0 Then Return
        ' The button's click handler is called directly, so a double click runs it whatever the
        ' button's Enabled state is.
        btnRegistrarPago_Click(sender, e)
    End Sub

    '─── Selección en historial de pagos ────────────────────────────────────────

    Private Sub LstPagos_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LstPagos.SelectedIndexChanged
        ' Anular is available whenever a payment is selected, including the auto-selection made by
        ' CargarHistorialPagos.
        btnAnularPago.Enabled = LstPagos.SelectedItems.Count > 0
    End Sub

    '─── Anular pago manual ────────────────────────────────────────────────────

    Private Sub btnAnularPago_Click(sender As Object, e As EventArgs) Handles btnAnularPago.Click
        If LstPagos.SelectedItems.Count = 0 Then Return
        ' Items de LstPagos (vinculados por index):
        ' 0=ID_pago 1=Fecha 2=Monto 3=Tipo 4=Referencia 5=CajaChica 6=Usuario
        Dim idPago As Integer = Convert.ToInt32(LstPagos.SelectedItems(0).Text)
        ' The amount is kept as displayed text and is used only in the confirmation message.
        Dim montoPago As String = LstPagos.SelectedItems(0).SubItems(2).Text
        ' The payment type decides whether the credit-note cascade below runs.
        Dim tipoPago As String = LstPagos.SelectedItems(0).SubItems(3).Text

        If MessageBox.Show(String.Format("¿Anular el pago de S/ {0}? Esta acción recalculará el saldo del documento.", montoPago),
                "Confirmar anulación", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) _
                <> DialogResult.Yes Then Return
        Try
            ' The document id comes from the LstCxP selection, the same id whose history LstPagos
            ' shows.
            Dim idCompra As Integer = Convert.ToInt32(LstCxP.SelectedItems(0).Text)
            ' ── Cascada — si el pago es NOTA CREDITO, revertir la APLICACION NC vinculada ────
            ' Buscar si existe un pago APLICACION NC vinculado a este documento
            If tipoPago = "NOTA CREDITO" Then
                ' The cascade finds the most recent APLICACION NC payment whose referencia text
                ' names this document id; its id_compra is the other document that holds the
                ' matching entry.
                Dim dsNCV As DataSet = BDTools.CargaDS(
                    "SELECT id, id_compra FROM tbl_compras_pago " &
                    String.Format("WHERE tipo_pago='APLICACION NC' AND referencia='Aplicada a doc. ID {0}' ", idCompra) &
                    "ORDER BY id DESC LIMIT 1")
                ' The counterpart payment is deleted and its own document is recalculated before
                ' the visible payment is removed.
                If Not dsNCV Is Nothing AndAlso dsNCV.Tables.Count > 0 AndAlso dsNCV.Tables(0).Rows.Count > 0 Then
                    Dim idNCV As String = dsNCV.Tables(0).Rows(0)("id").ToString
                    Dim idDocOrigen As String = dsNCV.Tables(0).Rows(0)("id_compra").ToString
                    ' Borrar el pago APLICACION NC en el NCV
                    BDTools.UpdateRegistrosS(String.Format(
                        "DELETE FROM tbl_compras_pago WHERE id={0}", idNCV))
                    ' Restaurar estado del NCV
                    BDTools.UpdateRegistrosS(
                        "UPDATE tbl_compras_cabecera " &
                        String.Format("SET total_pagado = COALESCE((SELECT SUM(monto) FROM tbl_compras_pago WHERE id_compra={0}),0), ", idDocOrigen) &
                        "estado = CASE " &
                        String.Format("  WHEN total <> 0 AND COALESCE((SELECT SUM(monto) FROM tbl_compras_pago WHERE id_compra={0}),0) = total THEN 'PAGADO' ", idDocOrigen) &
                        String.Format("  WHEN total > 0 AND COALESCE((SELECT SUM(monto) FROM tbl_compras_pago WHERE id_compra={0}),0) > 0 THEN 'PARCIAL' ", idDocOrigen) &
                        "  ELSE 'PENDIENTE' END " &
                        String.Format("WHERE id={0}", idDocOrigen))
                End If
            End If
            ' ── Borrar el pago visible y recalcular el documento ────────────────────
            BDTools.UpdateRegistrosS(String.Format("DELETE FROM tbl_compras_pago WHERE id={0}", idPago))
            ' After the delete, total_pagado and estado are recomputed from payments stored
            ' against this exact id, using the same PAGADO, PARCIAL and PENDIENTE rules as the
            ' Listar query.
            BDTools.UpdateRegistrosS(
                "UPDATE tbl_compras_cabecera " &
                String.Format("SET total_pagado = COALESCE((SELECT SUM(monto) FROM tbl_compras_pago WHERE id_compra={0}),0), ", idCompra) &
                "estado = CASE " &
                String.Format("  WHEN total <> 0 AND COALESCE((SELECT SUM(monto) FROM tbl_compras_pago WHERE id_compra={0}),0) = total THEN 'PAGADO' ", idCompra) &
                String.Format("  WHEN total > 0 AND COALESCE((SELECT SUM(monto) FROM tbl_compras_pago WHERE id_compra={0}),0) > 0 THEN 'PARCIAL' ", idCompra) &
                "  ELSE 'PENDIENTE' END " &
                String.Format("WHERE id={0}", idCompra))
            ' The reload and history refresh show the new saldo and remove the voided payment from
            ' LstPagos.
            Listar()
            CargarHistorialPagos(idCompra)
        Catch ex As Exception
            MessageBox.Show("Error al anular pago: " & ex.Message, "Error",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    '─── Compensar CxC ─────────────────────────────────────────────────────────

    Private Sub btnCompensarCxC_Click(sender As Object, e As EventArgs) Handles btnCompensarCxC.Click
        ' Saldo and id are read from the selected row, the same way btnRegistrarPago_Click reads
        ' them.
        If LstCxP.SelectedItems.Count = 0 Then Return
        Dim idCompra As Integer = Convert.ToInt32(LstCxP.SelectedItems(0).Text)
        Dim saldoTexto As String = LstCxP.SelectedItems(0).SubItems(10).Text.Replace(",", "")
        Dim saldoPendiente As Decimal = Convert.ToDecimal(saldoTexto)

        ' Obtener RUC del proveedor desde Tag (guardado al cargar el listado)
        Dim rucProv As String = If(LstCxP.SelectedItems(0).Tag IsNot Nothing,
                                   LstCxP.SelectedItems(0).Tag.ToString.Trim, "")
        ' Only the Tag is consulted here; the id and serie-numero lookups done in
        ' LstCxP_SelectedIndexChanged are not repeated.
        If rucProv = "" Then
            MessageBox.Show("No se pudo determinar el RUC del proveedor.", "Error",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' On OK the list and the same document's history are reloaded, because Listar drops the
        ' selection.
        Using frm As New frmCompensarCxC(idCompra, saldoPendiente, rucProv)
            If frm.ShowDialog() = DialogResult.OK Then
                Listar()
                CargarHistorialPagos(idCompra)
            End If
        End Using
    End Sub

    '─── Actualizar T/C SUNAT para todos los documentos USD ───────────

    Private Sub btnActTipoCambio_Click(sender As Object, e As EventArgs) Handles btnActTipoCambio.Click
        Try
            ' The button is disabled and relabeled while rates are fetched, and DoEvents lets it
            ' repaint before the loop blocks the UI thread.
            btnActTipoCambio.Enabled = False
            btnActTipoCambio.Text = "Consultando..."
            Application.DoEvents()

            ' Buscar documentos USD activos sin T/C válido registrado
            Dim ds As DataSet = BDTools.CargaDS(
                "SELECT id, fecha_emision FROM tbl_compras_cabecera " &
                "WHERE moneda='USD' AND (tipo_cambio IS NULL OR tipo_cambio = 0) " &
                "AND estado <> 'ANULADO'")

            ' Returning inside Try still runs Finally, so the button is restored even when there
            ' is nothing to update.
            If ds Is Nothing OrElse ds.Tables.Count = 0 OrElse ds.Tables(0).Rows.Count = 0 Then
                MessageBox.Show("No hay documentos USD sin tipo de cambio.", "T/C SUNAT",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            Dim actualizados As Integer = 0
            Dim conError As Integer = 0
            ' The invariant culture keeps the decimal separator a dot in the SQL text whatever the
            ' user's regional settings are.
            Dim culture As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture

            For Each row As DataRow In ds.Tables(0).Rows
                Dim idDoc As Integer = Convert.ToInt32(row("id"))
                ' Each document's rate is looked up for its own emission date.
                Dim fechaEmision As Date = CDate(row("fecha_emision"))

                ' Obtener T/C: primero de BD local, luego de SUNAT con fallback
                Dim tc As Decimal = SunatHelper.ObtenerTipoCambioConFallback(fechaEmision)

                ' A rate of zero or less counts as a failure and the document is left without a
                ' rate, so the next click tries it again.
                If tc > 0 Then
                    ' The rate is written with four decimals, so 3.75 is stored as 3.7500.
                    BDTools.UpdateRegistrosS(
                        String.Format("UPDATE tbl_compras_cabecera SET tipo_cambio={0} WHERE id={1}",
                                      tc.ToString("0.0000", culture), idDoc))
                    actualizados += 1
                Else
                    conError += 1
                End If
            Next

            ' The list is reloaded so the T/C and Eq. PEN columns show the new rates before the
            ' summary appears.
            Listar()
            Dim msg As String = String.Format("Tipo de cambio actualizado para {0} documento(s).", actualizados)
            If conError > 0 Then
                msg &= String.Format("{0}{1} documento(s) sin respuesta de SUNAT (verifique fecha o conexión).",
                                      Environment.NewLine, conError)
            End If
            ' The warning icon is used whenever at least one document got no rate.
            MessageBox.Show(msg, "T/C SUNAT", MessageBoxButtons.OK,
                            If(conError > 0, MessageBoxIcon.Warning, MessageBoxIcon.Information))

        Catch ex As Exception
            MessageBox.Show("Error al obtener T/C: " & ex.Message, "Error",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Finally restores the button text and state after success, error or early return.
            btnActTipoCambio.Enabled = True
            btnActTipoCambio.Text = "T/C SUNAT (USD)"
        End Try
    End Sub

    Private Sub frmCuentasxPagar_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Dispose runs when the form closes, releasing the form and its controls.
        MyBase.Dispose()
    End Sub

End Class
