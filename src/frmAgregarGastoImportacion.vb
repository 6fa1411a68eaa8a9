''' <summary>
''' Dialog that collects one import-cost entry (concept, type, amount, currency, exchange rate,
''' local amount, date, supplier, invoice, status, notes), either as a new entry or loaded for
''' editing from DocumentosGastosRepository by IdGastoEditar. Fields can also be filled from a
''' purchase header in tbl_compras_cabecera picked through SelectorCompraCxP, which sets
''' IdCompraVinculada and runs a duplicate-link check through OCIntegridadHelper. Editing the
''' amount, rate or currency recalculates the local amount. On save the form validates, repeats the
''' duplicate check, warns about an invoice number with no link, then copies the controls into the
''' public properties and closes with OK. To edit, a caller sets IdGastoEditar and then calls
''' CargarDatosParaEdicion after construction.
''' </summary>
Public Class frmAgregarGastoImportacion

    ''' <summary>
    ''' These result properties are filled only by btnGuardar_Click, just before it closes with
    ''' DialogResult.OK, so a caller should read them only after ShowDialog returns OK.
    ''' </summary>
    Public Property Concepto As String
    Public Property TipoGasto As String
    Public Property Monto As Decimal
    Public Property Moneda As String
    Public Property TipoCambio As Decimal?
    Public Property MontoLocal As Decimal?
    Public Property FechaGasto As Date
    Public Property ProveedorGasto As String
    Public Property NumeroFacturaGasto As String
    Public Property EstadoGasto As String
    Public Property Observaciones As String

    ' ID de la compra (cuenta por pagar) de donde se “tira” el gasto
    Public Property IdCompraVinculada As Integer = 0

    ''' <summary>
    ''' Each pair maps display text (Key, shown in cmbTipo) to the internal code (Value). The code
    ''' is what TipoGasto returns and what edit mode matches against the tipo_gasto column.
    ''' </summary>
    Private ReadOnly _tiposGasto As New List(Of KeyValuePair(Of String, String)) From {
        New KeyValuePair(Of String, String)("Flete internacional", "FLETE_INTERNACIONAL"),
        New KeyValuePair(Of String, String)("Flete nacional", "FLETE_NACIONAL"),
        New KeyValuePair(Of String, String)("Seguro de carga", "SEGURO"),
        New KeyValuePair(Of String, String)("Agente aduanal", "AGENTE_ADUANAL"),
        New KeyValuePair(Of String, String)("Almacenaje", "ALMACENAJE"),
        New KeyValuePair(Of String, String)("Maniobras portuarias", "MANIOBRAS"),
        New KeyValuePair(Of String, String)("Aranceles e impuestos", "IMPUESTOS"),
        New KeyValuePair(Of String, String)("Honorarios profesionales", "HONORARIOS"),
        New KeyValuePair(Of String, String)("Otros", "OTROS")
    }

    ' ================================================================
    '  MODO EDICIÓN
    ' ================================================================
    Public Property IdGastoEditar As Integer = 0

    ''' <summary>
    ''' This must run after the constructor, because the combos are filled by InicializarValores.
    ''' Setting txtMonto, cmbMoneda and txtTC here fires RecalcularMontoLocal. The stored monto_mxn
    ''' is written after them, so it replaces the recalculated value; if it is null, the
    ''' recalculated figure stays.
    ''' </summary>
    Public Sub CargarDatosParaEdicion()
        If IdGastoEditar <= 0 Then Exit Sub
        Try
            Dim repo = New DocumentosGastosRepository()
            Dim dr As DataRow = repo.ObtenerGastoPorId(IdGastoEditar)
            If dr Is Nothing Then Exit Sub

            ' Concepto
            txtConcepto.Text = If(dr.IsNull("concepto"), "", dr("concepto").ToString())

            ' Tipo de gasto (ValueMember = clave interna)
            Dim tipoKey As String = If(dr.IsNull("tipo_gasto"), "", dr("tipo_gasto").ToString())
            ' The first item whose code matches is selected. An unknown or null type leaves the
            ' index 0 that InicializarValores set.
            For i = 0 To cmbTipo.Items.Count - 1
                Dim par = CType(cmbTipo.Items(i), KeyValuePair(Of String, String))
                If par.Value = tipoKey Then
                    cmbTipo.SelectedIndex = i : Exit For
                End If
            Next

            ' Monto
            If Not dr.IsNull("monto") Then txtMonto.Text = Convert.ToDecimal(dr("monto")).ToString("0.00")

            ' Moneda
            Dim monedaStr As String = If(dr.IsNull("moneda"), "USD", dr("moneda").ToString())
            ' If the stored currency is not among the four list entries, the current selection
            ' (USD from InicializarValores) stays unchanged.
            For i2 = 0 To cmbMoneda.Items.Count - 1
                If cmbMoneda.Items(i2).ToString() = monedaStr Then
                    cmbMoneda.SelectedIndex = i2 : Exit For
                End If
            Next

            ' Tipo de cambio
            If Not dr.IsNull("tipo_cambio") Then txtTC.Text = Convert.ToDecimal(dr("tipo_cambio")).ToString("0.0000")

            ' Monto local
            If Not dr.IsNull("monto_mxn") Then txtMontoLocal.Text = Convert.ToDecimal(dr("monto_mxn")).ToString("0.00")

            ' Fecha
            If Not dr.IsNull("fecha_gasto") Then dtpFecha.Value = Convert.ToDateTime(dr("fecha_gasto"))

            ' Proveedor
            If Not dr.IsNull("proveedor_gasto") Then txtProveedor.Text = dr("proveedor_gasto").ToString()

            ' Número de factura
            If Not dr.IsNull("numero_factura_gasto") Then txtNumFact.Text = dr("numero_factura_gasto").ToString()

            ' Estado
            Dim estadoStr As String = If(dr.IsNull("estado_gasto"), "PENDIENTE", dr("estado_gasto").ToString())
            ' A status that is not listed leaves PENDIENTE selected.
            For i3 = 0 To cmbEstado.Items.Count - 1
                If cmbEstado.Items(i3).ToString() = estadoStr Then cmbEstado.SelectedIndex = i3 : Exit For
            Next

            ' Observaciones
            If Not dr.IsNull("observaciones") Then txtObs.Text = dr("observaciones").ToString()

            ' The title changes only after every field has loaded without error.
            Me.Text = $"Editar gasto #{IdGastoEditar}"
            lblTitulo.Text = "Editar Gasto"

        Catch ex As Exception
            ' Errors are logged and shown, and saving is disabled. The form stays open, may be
            ' partly filled, and keeps the "new" title because the title is changed last.
            EventLogHelper.LogError("CargarDatosParaEdicion(Gasto)", ex, $"id={IdGastoEditar}")
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                $"Error al cargar el gasto: {ex.Message}",
                MessageBoxEffects.MessageType.ErrorType)
            btnGuardar.Enabled = False
        End Try
    End Sub


    ''' <summary>
    ''' The selector is disposed when the block ends. Fields are loaded only when the dialog returns
    ''' OK and a positive purchase id was chosen.
    ''' </summary>
    Private Sub btnBuscarCxP_Click(sender As Object, e As EventArgs)
        Using selector As New SelectorCompraCxP(0)
            If selector.ShowDialog(Me) = DialogResult.OK AndAlso
               selector.IdCompraSeleccionada > 0 Then
                CargarDatosDesdeCompra(selector.IdCompraSeleccionada)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' This overwrites supplier, invoice number, amount, and usually date, currency and rate with
    ''' the purchase header's values; only the concept is protected. It then links the purchase and
    ''' warns about duplicates without blocking.
    ''' </summary>
    Private Sub CargarDatosDesdeCompra(idCompra As Integer)
        Try
            Dim sql As String =
            "SELECT tipo_doc, serie, numero, fecha_emision, ruc_proveedor, " &
            "       razon_social, total, moneda, tipo_cambio " &
            "  FROM tbl_compras_cabecera " &
            "WHERE id=@id LIMIT 1"

            ' The query is parameterized with the integer id, and LIMIT 1 means at most one header
            ' row is read.
            Dim dt = DatabaseHelper.ExecuteQuery(sql, MySqlParameterHelper.CreateIntParameter("@id", idCompra))
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                    "No se encontró la compra seleccionada.", MessageBoxEffects.MessageType.Warning)
                Exit Sub
            End If

            Dim dr = dt.Rows(0)

            ' Solo copiamos el concepto base si está vacío
            ' (evitar pisar lo que ya escribió el usuario).
            If String.IsNullOrWhiteSpace(txtConcepto.Text) Then
                txtConcepto.Text = $"Factura {dr("tipo_doc")}-{dr("serie")}-{dr("numero")} ({dr("razon_social")})"
            End If

            txtProveedor.Text = dr("razon_social").ToString()
            ' The invoice number uses the same tipo_doc-serie-numero pattern as the default
            ' concept.
            txtNumFact.Text = $"{dr("tipo_doc")}-{dr("serie")}-{dr("numero")}"

            If Not IsDBNull(dr("fecha_emision")) Then
                dtpFecha.Value = Convert.ToDateTime(dr("fecha_emision"))
            End If

            ' Para el gasto, el monto que cuenta (generalmente) es el total.
            ' Si la factura está en moneda extranjera también seteamos la moneda y TC.
            txtMonto.Text = Convert.ToDecimal(dr("total")).ToString("N2")

            Dim moneda = dr("moneda").ToString()
            ' A purchase in a currency missing from the list keeps the previous currency
            ' selection.
            If cmbMoneda.Items.Contains(moneda) Then
                cmbMoneda.SelectedItem = moneda
            End If

            If Not IsDBNull(dr("tipo_cambio")) Then
                Dim tc = Convert.ToDecimal(dr("tipo_cambio"))
                ' A zero or negative rate is ignored, so txtTC keeps whatever it already held.
                If tc > 0 Then txtTC.Text = tc.ToString("N4")
            End If

            ' IdCompraVinculada is set only on success, and it is what btnGuardar_Click checks to
            ' decide between the re-check and the unlinked-invoice prompt.
            Me.IdCompraVinculada = idCompra
            ' This is called explicitly so the local amount reflects the final amount, currency
            ' and rate, even if no TextChanged event fired.
            RecalcularMontoLocal(Nothing, Nothing)

            ' ── VERIFICACIÓN DE DUPLICIDAD ──
            ' Informamos al usuario si ya hay un gasto vinculado a esta
            ' misma compra. No bloqueamos: pueden existir escenarios
            ' intencionales; el diálogo es la defensa.
            Dim r = OCIntegridadHelper.VerificarDuplicidadCompra(idCompra, Me.IdGastoEditar)
            If r.HayDuplicidad Then
                MessageBox.Show(r.Mensaje & vbCrLf & vbCrLf &
                                "Si continúa, el mismo importe podría contarse dos veces en el costo/contabilidad.",
                                "Posible doble registro",
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                "Gasto vinculado a la factura de CxP.",
                MessageBoxEffects.MessageType.Success)

        Catch ex As Exception
            EventLogHelper.LogError("CargarDatosDesdeCompra (Gasto)", ex, idCompra.ToString())
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                $"Error al cargar la compra: {ex.Message}",
                MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub


    ''' <summary>
    ''' The label is placed at x=15 and is 125 wide, right-aligned. It ends at x=140, just left of
    ''' the x=145 column that SetField uses, so each label sits beside its field on the same row y.
    ''' </summary>
    Private Sub SetLabel(lbl As Label, texto As String, y As Integer)
        lbl.AutoSize = False
        lbl.TextAlign = ContentAlignment.MiddleRight
        lbl.Location = New Point(15, y)
        lbl.Size = New Size(125, 23)
        lbl.Text = texto
    End Sub

    Private Sub SetField(ctrl As Control, y As Integer)
        ctrl.Location = New Point(145, y)
        ctrl.Size = New Size(380, 23)
    End Sub

    ' ================================================================
    '  LÓGICA
    ' ================================================================
    Private Sub InicializarValores()
        ' DisplayMember and ValueMember are set before DataSource, so the bound list shows the Key
        ' text and SelectedValue yields the code.
        cmbTipo.DisplayMember = "Key"
        cmbTipo.ValueMember = "Value"
        cmbTipo.DataSource = _tiposGasto
        cmbTipo.SelectedIndex = 0

        cmbMoneda.Items.AddRange({"USD", "PEN", "MXN", "EUR"})
        cmbMoneda.SelectedItem = "USD"

        cmbEstado.Items.AddRange({"PENDIENTE", "PAGADO", "CANCELADO"})
        cmbEstado.SelectedItem = "PENDIENTE"

        ' The initial values are set before the constructor attaches handlers, so
        ' RecalcularMontoLocal does not run here and the local amount starts empty.
        dtpFecha.Value = Date.Now
    End Sub

    ''' <summary>
    ''' Local amount = amount × rate. An unparseable amount counts as 0, and a missing or invalid
    ''' rate counts as 1. Example: 100 with rate 3.75 gives 375.00. With PEN selected the rate is
    ''' ignored, so 100 gives 100.00.
    ''' </summary>
    Private Sub RecalcularMontoLocal(sender As Object, e As EventArgs)
        Dim montoExterior As Decimal = 0D
        Dim tc As Decimal = 1D

        Decimal.TryParse(txtMonto.Text, montoExterior)
        ' This reset is needed because a failed TryParse writes 0 into tc, which would zero the
        ' local amount.
        If Not Decimal.TryParse(txtTC.Text, tc) Then tc = 1D

        Dim montoLocal = montoExterior * tc
        ' Si la moneda externa es USD/EUR el "monto local" tradicional es S/ pero
        ' para facilitar el llenado, dejamos que si cmbMoneda = PEN, el monto local = monto exterior
        If cmbMoneda.SelectedItem IsNot Nothing AndAlso cmbMoneda.SelectedItem.ToString() = "PEN" Then
            montoLocal = montoExterior
        End If

        txtMontoLocal.Text = montoLocal.ToString("N2")
    End Sub

    ''' <summary>
    ''' Steps run in order: validation, the duplicate re-check for a linked purchase, the
    ''' unlinked-invoice prompt, and only then the copy into the properties. Any early Return leaves
    ''' the dialog open with nothing committed.
    ''' </summary>
    Private Sub btnGuardar_Click(sender As Object, e As EventArgs)
        If Not Validar() Then Return

        ' ── VERIFICACIÓN DE DUPLICIDAD (al guardar) ──
        ' Re-chequeamos por si cambió el estado desde que se previsualizó.
        If Me.IdCompraVinculada > 0 Then
            Dim r = OCIntegridadHelper.VerificarDuplicidadCompra(Me.IdCompraVinculada, Me.IdGastoEditar)
            If r.HayDuplicidad Then
                If MessageBox.Show(r.Mensaje & vbCrLf & vbCrLf &
                                   "¿Registrar el gasto de todas formas?",
                                   "Confirmar posible doble registro",
                                   MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> DialogResult.Yes Then
                    Return
                End If
            End If
        End If

        ' ── VALIDACIÓN DESDE EL LADO DEL GASTO ──
        ' Si el usuario ya escribió el número de factura pero no la vinculó
        ' a una CxP, el gasto quedará invisible para el reporte contable
        ' (compras/SIRE). Ofrecemos vincular antes de cerrar.
        If Me.IdCompraVinculada = 0 AndAlso Not String.IsNullOrWhiteSpace(txtNumFact.Text) Then
            Dim resp = MessageBox.Show(
                "Este gasto tiene número de factura pero no está vinculado a Cuentas por Pagar." & vbCrLf & vbCrLf &
                "No aparecerá en el registro de compras (contabilidad / SIRE)." & vbCrLf & vbCrLf &
                "¿Desea vincularlo ahora? (Sí = abrir 'Buscar en CxP', No = guardar sin vincular)",
                "Gasto sin vínculo contable",
                MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning)
            ' Choosing Yes opens the purchase selector and returns without saving, so the user
            ' must press Save again after linking. Choosing No falls through and saves with
            ' IdCompraVinculada at 0.
            If resp = DialogResult.Cancel Then Return
            If resp = DialogResult.Yes Then
                btnBuscarCxP_Click(Nothing, Nothing)
                Return
            End If
        End If

        Concepto = txtConcepto.Text.Trim()
        ' SelectedValue is the internal code, for example FLETE_INTERNACIONAL, not the display
        ' text.
        TipoGasto = CStr(cmbTipo.SelectedValue)
        ' Validar has already ensured the text parses to a value above zero, so the 0 fallback is
        ' not reached from this path.
        Monto = If(Decimal.TryParse(txtMonto.Text, Nothing), Decimal.Parse(txtMonto.Text), 0D)
        Moneda = cmbMoneda.SelectedItem.ToString()

        Dim tcValor As Decimal
        ' A blank, unparseable or non-positive rate does not assign the property; on a new form
        ' TipoCambio stays Nothing.
        If Decimal.TryParse(txtTC.Text, tcValor) AndAlso tcValor > 0 Then TipoCambio = tcValor

        Dim montoLocalValor As Decimal
        If Decimal.TryParse(txtMontoLocal.Text, montoLocalValor) Then MontoLocal = montoLocalValor

        ' The time part is dropped, so only the calendar date is returned.
        FechaGasto = dtpFecha.Value.Date
        ProveedorGasto = txtProveedor.Text.Trim()
        NumeroFacturaGasto = txtNumFact.Text.Trim()
        EstadoGasto = cmbEstado.SelectedItem.ToString()
        Observaciones = txtObs.Text.Trim()

        DialogResult = DialogResult.OK
        Close()
    End Sub

    ''' <summary>
    ''' Only the concept and a positive, parseable amount are required. On the first failure a
    ''' warning is shown on the main status label and focus moves to the offending field.
    ''' </summary>
    Private Function Validar() As Boolean
        If String.IsNullOrWhiteSpace(txtConcepto.Text) Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                "Ingrese un concepto para el gasto.",
                MessageBoxEffects.MessageType.Warning)
            txtConcepto.Focus()
            Return False
        End If

        Dim mon As Decimal
        If Not Decimal.TryParse(txtMonto.Text, mon) OrElse mon <= 0 Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                "Ingrese un monto válido mayor que cero.",
                MessageBoxEffects.MessageType.Warning)
            txtMonto.Focus()
            Return False
        End If

        Return True
    End Function

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs)
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    ''' <summary>
    ''' Escape follows the same path as Cancel, closing with DialogResult.Cancel.
    ''' </summary>
    Private Sub frm_KeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Escape Then btnCancelar_Click(Nothing, Nothing)
    End Sub

    Public Sub New()
        InitializeComponent()
        ' This needs the controls created by InitializeComponent, and it runs before the handlers
        ' below are attached.
        InicializarValores()
        ' Enlazar eventos
        AddHandler txtMonto.TextChanged, AddressOf RecalcularMontoLocal
        ' Amount, rate and currency changes all feed the same recalculation, so the local amount
        ' follows any of them.
        AddHandler txtTC.TextChanged, AddressOf RecalcularMontoLocal
        AddHandler cmbMoneda.SelectedIndexChanged, AddressOf RecalcularMontoLocal
        AddHandler btnGuardar.Click, AddressOf btnGuardar_Click
        AddHandler btnCancelar.Click, AddressOf btnCancelar_Click
        AddHandler btnBuscarCxP.Click, AddressOf btnBuscarCxP_Click
        AddHandler KeyDown, AddressOf frm_KeyDown
    End Sub

End Class
