Imports System.ComponentModel
Imports RalraLio.MessageBoxEffects

Partial Public Class frmEditarOrdenCompra

#Region "Eventos del formulario"

    Private Sub frmEditarOrdenCompra_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Los atajos de teclado del formulario necesitan ver las teclas antes que los controles.
        Me.KeyPreview = True
        ' Una orden nueva arranca con un objeto vacío cuyas líneas son las mismas que muestra el grid.
        If _ordenCompra Is Nothing Then
            _ordenCompra = New OrdenCompraH With {.Estado = "BORRADOR"}
            CargarDetalles()
        End If
        AsegurarBotonValorizar()
        ActualizarVisibilidadBotonValorizar()
        ActualizarVisibilidadReferenciaPI()
        ActualizarVisibilidadImportaciones()
        ActualizarVisibilidadTracking()
        ActualizarTotalesStatus()
        Me.Text = If(_esNuevo, "Nueva Orden de Compra", "Orden de Compra " & _ordenCompra.NumeroOC)
    End Sub

    Private Sub frmEditarOrdenCompra_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Solo se pregunta cuando el usuario cierra con cambios sin guardar.
        If e.CloseReason <> CloseReason.UserClosing OrElse Not _modoEdicion OrElse Not _hayCambiosForm Then Return
        If MessageBox.Show(Me, "Hay cambios sin guardar en la orden de compra. ¿Desea cerrar y descartarlos?",
                           "Cerrar orden de compra", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
            e.Cancel = True
        End If
    End Sub

    Private Sub frmEditarOrdenCompra_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Los atajos actúan solo mientras su botón está habilitado, igual que la barra.
        Select Case True
            Case e.Control AndAlso (e.KeyCode = Keys.S OrElse e.KeyCode = Keys.G)
                If btnGuardar.Enabled Then btnGuardar_Click(sender, e) : e.Handled = True
            Case e.Control AndAlso e.KeyCode = Keys.N
                If btnNuevo.Enabled Then btnNuevo_Click(sender, e) : e.Handled = True
            Case e.Control AndAlso e.KeyCode = Keys.E
                If btnEditar.Enabled Then btnEditar_Click(sender, e) : e.Handled = True
            Case e.KeyCode = Keys.F5
                If btnCalcularTotales.Enabled Then btnCalcularTotales_Click(sender, e) : e.Handled = True
        End Select
    End Sub

#End Region

#Region "Barra de herramientas"

    Private Sub btnNuevo_Click(sender As Object, e As EventArgs) Handles btnNuevo.Click
        If _modoEdicion AndAlso _hayCambiosForm AndAlso
           MessageBox.Show(Me, "Hay cambios sin guardar. ¿Desea descartarlos y empezar una orden nueva?",
                           "Nueva orden de compra", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return

        _esNuevo = True
        _ordenCompra = New OrdenCompraH With {.Estado = "BORRADOR"}
        _datosOriginales = Nothing
        _detallesEliminados.Clear()
        _idProveedorSeleccionado = 0
        txtIdOC.Text = ""
        txtObservaciones.Text = ""
        txtTipoCambio.Text = "1.0000"
        If _txtReferenciaPI IsNot Nothing Then _txtReferenciaPI.Text = ""
        txtIdProveedor.Tag = Nothing
        EstablecerTextoSilencioso(txtIdProveedor, "", Nothing)
        lblProveedor.Text = ""
        lvHistorial.Items.Clear()
        InicializarControles()
        CargarDetalles()
        CalcularTotales()
        GuardarValoresOriginales()
        _hayCambiosForm = False
        ActualizarVisibilidadBotonValorizar()
        ActualizarVisibilidadBotonAprobacion()
        Me.Text = "Nueva Orden de Compra"
    End Sub

    Private Sub btnEditar_Click(sender As Object, e As EventArgs) Handles btnEditar.Click
        If _ordenCompra Is Nothing OrElse _esNuevo Then Return
        If Not (UsuarioPuedeEditarOC() OrElse UsuarioEsAccesoTotal()) Then
            ShowMessageToolsTrip(Main.LblMensaje, "Su usuario no tiene un rol que permita editar órdenes de compra.", MessageType.Warning)
            Return
        End If
        ' El rol de acceso total puede corregir una orden aunque su estado ya no admita edición.
        If Not EstadoActualEsEditable() AndAlso Not UsuarioEsAccesoTotal() Then
            ShowMessageToolsTrip(Main.LblMensaje, $"La orden {_ordenCompra.NumeroOC} está en estado {_ordenCompra.Estado} y no admite edición.", MessageType.Warning)
            Return
        End If
        GuardarValoresOriginales()
        _hayCambiosForm = False
        HabilitarEdicion(True)
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        If _hayCambiosForm AndAlso
           MessageBox.Show(Me, "¿Descartar los cambios hechos a la orden de compra?", "Cancelar edición",
                           MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        _hayCambiosForm = False
        If _esNuevo Then
            ' Una orden que nunca se guardó no tiene a qué volver.
            Me.Close()
        Else
            ' Se vuelve a leer la orden guardada: encabezado, líneas y totales quedan como estaban.
            _detallesEliminados.Clear()
            CargarOrdenCompra(_ordenCompra.IdOC)
        End If
    End Sub

    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        If Not _modoEdicion Then Return
        Try
            ResolverProveedorEscrito()
            CalcularTotales()
            If Not ValidarDatosOrden() Then Return

            Dim tipo As String = LeerTipoCompra()
            Dim estadoAnterior As String = If(_esNuevo OrElse _datosOriginales Is Nothing, "BORRADOR", If(_datosOriginales.Estado, "BORRADOR")).ToUpperInvariant()
            Dim estadoNuevo As String = If(LeerEstado().Length > 0, LeerEstado(), estadoAnterior).ToUpperInvariant()
            If estadoNuevo <> estadoAnterior AndAlso Not OCEstadosHelper.PuedeTransicionarOC(estadoAnterior, estadoNuevo) Then
                ShowMessageToolsTrip(Main.LblMensaje, OCEstadosHelper.MensajeTransicionInvalida(estadoAnterior, estadoNuevo), MessageType.Warning)
                Return
            End If
            ' Un estado que dispara la aprobación no se escribe a mano: la orden se guarda con su
            ' estado anterior y las solicitudes de aprobación la pasan a PENDIENTE_APROBACION.
            Dim enviarAprobacion As Boolean = estadoNuevo <> estadoAnterior AndAlso RequiereAprobacionEstado(estadoNuevo, tipo)

            ' Un número ya usado por otra orden se reemplaza por el siguiente libre.
            If _esNuevo AndAlso _repositorio.VerificarNumeroOCExistente(txtNumeroOC.Text.Trim()) Then
                txtNumeroOC.Text = GenerarNumeroOC()
            End If

            Dim valoresAntes As New Dictionary(Of String, Object)(_valoresOriginales)
            ObtenerDatosFormulario(If(enviarAprobacion, estadoAnterior, estadoNuevo))
            Dim eraNueva As Boolean = _esNuevo
            Dim agregados = _ordenCompra.Detalles.Where(Function(d) d.IdDetalle <= 0).ToList()

            Dim idOC As Integer = _repositorio.GuardarOrdenCompra(_ordenCompra)
            _ordenCompra.IdOC = idOC
            _esNuevo = False

            ' Bitácora de la orden (tbl_oc_log).
            If eraNueva Then
                AuditoriaHelper.RegistrarCreacionOC(_ordenCompra)
            Else
                Dim valoresAhora = LeerValoresEncabezado()
                For Each kv In valoresAntes
                    If kv.Key = "Estado" Then Continue For
                    Dim ahora As Object = Nothing
                    valoresAhora.TryGetValue(kv.Key, ahora)
                    If Not Object.Equals(kv.Value, ahora) Then
                        AuditoriaHelper.RegistrarModificacionCampo(idOC, _ordenCompra.NumeroOC, kv.Key, kv.Value, ahora)
                    End If
                Next
                For Each det In agregados
                    AuditoriaHelper.RegistrarAdicionDetalle(idOC, _ordenCompra.NumeroOC, det)
                Next
                For Each det In _detallesEliminados
                    AuditoriaHelper.RegistrarEliminacionDetalleConMotivo(idOC, _ordenCompra.NumeroOC, det, "Línea quitada al editar la orden")
                Next
                If estadoNuevo <> estadoAnterior AndAlso Not enviarAprobacion Then
                    AuditoriaHelper.RegistrarCambioEstado(idOC, _ordenCompra.NumeroOC, estadoAnterior, estadoNuevo, "Cambio manual desde la orden")
                End If
            End If
            _detallesEliminados.Clear()

            Dim mensaje As String = $"Orden {_ordenCompra.NumeroOC} guardada."
            If enviarAprobacion Then
                Try
                    AprobacionHelper.CrearSolicitudesAprobacion(idOC, _ordenCompra.NumeroOC, tipo,
                        _ordenCompra.Total.GetValueOrDefault(), BDTools._usuarioLogueado)
                    mensaje = $"Orden {_ordenCompra.NumeroOC} guardada y enviada a aprobación."
                Catch exAprob As Exception
                    ' La orden ya quedó guardada en su estado anterior; solo el envío falló.
                    EventLogHelper.LogError("frmEditarOrdenCompra.EnviarAprobacion", exAprob, _ordenCompra.NumeroOC)
                    MessageBox.Show(Me, exAprob.Message, "No se pudo enviar a aprobación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End Try
            End If

            _hayCambiosForm = False
            CargarOrdenCompra(idOC)
            Me.Text = "Orden de Compra " & _ordenCompra.NumeroOC
            ShowMessageToolsTrip(Main.LblMensaje, mensaje, MessageType.Hability)
        Catch ex As Exception
            EventLogHelper.LogError("frmEditarOrdenCompra.btnGuardar_Click", ex, _ordenCompra?.NumeroOC)
            ShowMessageToolsTrip(Main.LblMensaje, $"No se pudo guardar la orden: {ex.Message}", MessageType.ErrorType)
        End Try
    End Sub

    Private Sub btnBuscarProveedor_Click(sender As Object, e As EventArgs) Handles btnBuscarProveedor.Click
        ' Abre la lista de proveedores del autocompletado con lo que haya escrito.
        txtIdProveedor.Focus()
        AutoCompleteModule.MostrarSugerencias(txtIdProveedor)
    End Sub

    Private Sub btnAgregarProveedor_Click(sender As Object, e As EventArgs) Handles btnAgregarProveedor.Click
        Using frm As New frmEditarProveedor()
            If frm.ShowDialog(Me) <> DialogResult.OK OrElse frm.IdProveedorGuardado <= 0 Then Return
            ' El catálogo del autocompletado se relee para que incluya al proveedor nuevo.
            AutoCompleteModule.InvalidarCache("tbl_oc_proveedores", FiltroProveedorPorTipo())
            ConfigurarAutoCompleteProveedor()
            SeleccionarProveedor(frm.IdProveedorGuardado, frm.NombreProveedorGuardado)
        End Using
    End Sub

    Private Sub btnAgregarProducto_Click(sender As Object, e As EventArgs) Handles btnAgregarProducto.Click
        If Not _modoEdicion Then Return
        Using dlg As New frmBuscarProducto()
            If dlg.ShowDialog(Me) <> DialogResult.OK OrElse dlg.ProductoSeleccionado Is Nothing Then Return
            Dim producto As Producto = dlg.ProductoSeleccionado
            Dim detalle As New DetalleOrden With {
                .IdOC = If(_ordenCompra IsNot Nothing, _ordenCompra.IdOC, 0),
                .IdProducto = CInt(Val(producto.IdProducto)),
                .CodigoProducto = producto.Codigo,
                .Descripcion = producto.Descripcion,
                .UnidadMedida = producto.UnidadMedida,
                .Cantidad = 1D,
                .PrecioUnitario = PrecioEnMonedaDeLaOrden(producto.PrecioCompra.GetValueOrDefault()),
                .IVAPorcentaje = IVAQueCorresponde(producto.IVAPorcentaje),
                .PartidaPresupuestal = producto.PartidaPresupuestal
            }
            CalcularImportesDetalle(detalle)
            ' La lista del grid es la misma que las líneas de la orden (ver CargarDetalles).
            ObtenerListaDetalles().Add(detalle)
            RefrescarSourceGridDetalles()
            CalcularTotales()
        End Using
    End Sub

    Private Sub btnCalcularTotales_Click(sender As Object, e As EventArgs) Handles btnCalcularTotales.Click
        For Each det In ObtenerListaDetalles()
            CalcularImportesDetalle(det)
        Next
        RefrescarSourceGridDetalles()
        CalcularTotales()
    End Sub

#End Region

#Region "Encabezado"

    Private Sub dtpFechaEntrega_ValueChanged(sender As Object, e As EventArgs) Handles dtpFechaEntrega.ValueChanged
        ' El plazo se muestra en días entre la emisión y la entrega estimada.
        lblplazo.Text = (dtpFechaEntrega.Value.Date - dtpFechaEmision.Value.Date).Days.ToString()
        HeaderCampoCambio(sender, e)
    End Sub

    Private Sub txtIdProveedor_TextChanged(sender As Object, e As EventArgs) Handles txtIdProveedor.TextChanged
        HeaderCampoCambio(sender, e)
    End Sub

    Private Sub txtIdProveedor_Leave(sender As Object, e As EventArgs) Handles txtIdProveedor.Leave
        ResolverProveedorEscrito()
    End Sub

    Private Sub txtIdProveedor_KeyDown(sender As Object, e As KeyEventArgs) Handles txtIdProveedor.KeyDown
        ' Enter, flechas y Escape los atiende el autocompletado; F3 abre la búsqueda.
        If e.KeyCode = Keys.F3 Then
            btnBuscarProveedor_Click(sender, e)
            e.Handled = True
        End If
    End Sub

    Private Sub txtTipoCambio_Validating(sender As Object, e As CancelEventArgs) Handles txtTipoCambio.Validating
        If Not _modoEdicion Then Return
        Dim tc As Decimal
        If Not Decimal.TryParse(txtTipoCambio.Text, tc) OrElse tc <= 0D Then
            ShowMessageToolsTrip(Main.LblMensaje, "El tipo de cambio debe ser un número mayor que cero.", MessageType.Warning)
            e.Cancel = True
            Return
        End If
        txtTipoCambio.Text = tc.ToString("N4")
    End Sub

    ''' <summary>
    ''' Marca la orden con cambios cuando un campo del encabezado deja de valer lo que valía al
    ''' cargarla o al empezar a editarla. Fuera del modo edición no marca nada.
    ''' </summary>
    Private Sub HeaderCampoCambio(sender As Object, e As EventArgs) Handles cboTipoCompra.TextChanged, cboIncoterm.TextChanged,
        cboMoneda.TextChanged, cboEstado.TextChanged, cboPrioridad.TextChanged, dtpFechaEmision.ValueChanged,
        txtTipoCambio.TextChanged, txtObservaciones.TextChanged
        ' El estado elegido de la lista llega solo como texto: un Tag que ya no coincide con él quedó
        ' del estado anterior y LeerEstado lo tomaría primero.
        If sender Is cboEstado AndAlso cboEstado.Tag IsNot Nothing AndAlso
           Not String.Equals(cboEstado.Tag.ToString(), cboEstado.Text.Trim(), StringComparison.OrdinalIgnoreCase) Then cboEstado.Tag = Nothing
        If Not _modoEdicion OrElse _hayCambiosForm Then Return
        Dim actuales = LeerValoresEncabezado()
        For Each kv In actuales
            Dim original As Object = Nothing
            _valoresOriginales.TryGetValue(kv.Key, original)
            If Not Object.Equals(kv.Value, original) Then
                _hayCambiosForm = True
                Return
            End If
        Next
    End Sub

    ''' <summary>Valores del encabezado, por nombre de campo, tal como se auditan.</summary>
    Private Function LeerValoresEncabezado() As Dictionary(Of String, Object)
        Return New Dictionary(Of String, Object) From {
            {"TipoCompra", LeerTipoCompra()},
            {"ReferenciaPI", If(_txtReferenciaPI Is Nothing, "", _txtReferenciaPI.Text.Trim())},
            {"Proveedor", txtIdProveedor.Text.Trim()},
            {"Incoterm", cboIncoterm.Text.Trim()},
            {"Moneda", LeerMoneda()},
            {"FechaEmision", dtpFechaEmision.Value.Date},
            {"FechaEntrega", dtpFechaEntrega.Value.Date},
            {"Estado", LeerEstado()},
            {"Prioridad", LeerPrioridad()},
            {"TipoCambio", txtTipoCambio.Text.Trim()},
            {"Observaciones", txtObservaciones.Text.Trim()}
        }
    End Function

    Private Sub GuardarValoresOriginales()
        _valoresOriginales = LeerValoresEncabezado()
    End Sub

    Private Function GenerarNumeroOC() As String
        Return _repositorio.ObtenerSiguienteNumeroOC()
    End Function

    ''' <summary>
    ''' Encabezado, líneas y botones pasan a editables (True) o a solo lectura (False). Las celdas
    ''' del grid fijan su modo al construirse, por eso el grid se reconstruye.
    ''' </summary>
    Private Sub HabilitarEdicion(habilitar As Boolean)
        _modoEdicion = habilitar
        For Each txt As TextBox In {cboTipoCompra, txtIdProveedor, cboIncoterm, cboMoneda, cboEstado, cboPrioridad, txtTipoCambio, txtObservaciones, _txtReferenciaPI}
            If txt IsNot Nothing Then txt.ReadOnly = Not habilitar
        Next
        dtpFechaEmision.Enabled = habilitar
        dtpFechaEntrega.Enabled = habilitar
        btnGuardar.Enabled = habilitar
        btnCancelar.Enabled = habilitar
        btnEditar.Enabled = Not habilitar AndAlso Not _esNuevo
        btnNuevo.Enabled = Not habilitar OrElse _esNuevo
        btnBuscarProveedor.Enabled = habilitar
        btnAgregarProveedor.Enabled = habilitar
        btnAgregarProducto.Enabled = habilitar
        btnCalcularTotales.Enabled = habilitar
        RefrescarSourceGridDetalles()
    End Sub

    ''' <summary>Lee el encabezado del formulario hacia _ordenCompra; las líneas son las del grid.</summary>
    Private Sub ObtenerDatosFormulario(estado As String)
        If _ordenCompra Is Nothing Then _ordenCompra = New OrdenCompraH()
        Dim usuario As String = BDTools._usuarioLogueado
        Dim esImportada As Boolean = LeerTipoCompra().ToUpperInvariant() = "IMPORTADA"
        Dim idIncoterm As Integer = LeerIdIncoterm()
        Dim tc As Decimal = 1D
        Decimal.TryParse(txtTipoCambio.Text, tc)
        With _ordenCompra
            .NumeroOC = txtNumeroOC.Text.Trim()
            .TipoCompra = LeerTipoCompra()
            .FechaEmision = dtpFechaEmision.Value
            .FechaEntregaEstimada = dtpFechaEntrega.Value.Date
            .PlazoEntregaDias = (dtpFechaEntrega.Value.Date - dtpFechaEmision.Value.Date).Days
            .IdProveedor = _idProveedorSeleccionado
            ' El mismo combo guarda el incoterm (importadas) o la condición de pago (locales).
            .IdIncoterm = If(esImportada AndAlso idIncoterm > 0, CType(idIncoterm, Integer?), Nothing)
            .IdCondicionPago = If(Not esImportada AndAlso idIncoterm > 0, CType(idIncoterm, Integer?), Nothing)
            .Incoterm = If(esImportada, cboIncoterm.Text.Trim(), Nothing)
            .Moneda = LeerMoneda()
            .TipoCambio = tc
            .Estado = estado
            .Prioridad = LeerPrioridad()
            .Observaciones = txtObservaciones.Text.Trim()
            .ReferenciaPI = If(_txtReferenciaPI Is Nothing, "", _txtReferenciaPI.Text.Trim())
            If String.IsNullOrEmpty(.UsuarioCreacion) Then .UsuarioCreacion = usuario
            .UsuarioModificacion = usuario
            .Detalles = ObtenerListaDetalles().ToList()
        End With
        _bindingSourceDetalles.DataSource = New BindingList(Of DetalleOrden)(_ordenCompra.Detalles)
    End Sub

    Private Function ValidarDatosOrden() As Boolean
        Dim aviso As String = Nothing
        Dim tc As Decimal
        Dim lista = ObtenerListaDetalles()
        If LeerTipoCompra().Length = 0 Then
            aviso = "Indique el tipo de compra."
        ElseIf _idProveedorSeleccionado <= 0 Then
            aviso = "Seleccione un proveedor de la lista."
            txtIdProveedor.Focus()
        ElseIf Not MonedaEsValida(LeerMoneda()) Then
            aviso = $"La moneda '{LeerMoneda()}' no es válida. Use {String.Join(", ", _monedasValidas)}."
        ElseIf Not Decimal.TryParse(txtTipoCambio.Text, tc) OrElse tc <= 0D Then
            aviso = "El tipo de cambio debe ser un número mayor que cero."
        ElseIf dtpFechaEntrega.Value.Date < dtpFechaEmision.Value.Date Then
            aviso = "La fecha de entrega no puede ser anterior a la fecha de emisión."
        ElseIf lista.Count = 0 Then
            aviso = "Agregue al menos un producto a la orden."
        Else
            For i As Integer = 0 To lista.Count - 1
                If lista(i).Cantidad <= 0D OrElse lista(i).PrecioUnitario < 0D Then
                    aviso = $"La línea {i + 1} ({lista(i).CodigoProducto}) debe tener cantidad mayor que cero y precio no negativo."
                    Exit For
                End If
            Next
        End If
        If aviso Is Nothing Then Return True
        ShowMessageToolsTrip(Main.LblMensaje, aviso, MessageType.Warning)
        Return False
    End Function

#End Region

#Region "Proveedor"

    ''' <summary>Filtro del catálogo de proveedores según el tipo de compra del encabezado.</summary>
    Private Function FiltroProveedorPorTipo() As String
        Dim tipoProveedor As String = If(LeerTipoCompra().ToUpperInvariant() = "IMPORTADA", "INTERNACIONAL", "LOCAL")
        Return $"activo = 1 AND tipo_proveedor = '{tipoProveedor}' ORDER BY nombre"
    End Function

    ''' <summary>
    ''' Autocompletado del proveedor: el texto muestra el nombre y el Tag guarda el id. El
    ''' diccionario nombre → id resuelve lo que el usuario escribe sin elegir de la lista.
    ''' </summary>
    Private Sub ConfigurarAutoCompleteProveedor()
        Try
            AutoCompleteModule.ConfigurarAutoComplete(
                txtIdProveedor, lblProveedor, "tbl_oc_proveedores", "nombre",
                New String() {"id_proveedor", "nombre", "rfc", "codigo_proveedor"},
                New Integer() {50, 260, 110, 90}, Nothing,
                FiltroProveedorPorTipo(), 1, False, True)
            _autoCompleteProveedores.Clear()
            Dim tipoProveedor As String = If(LeerTipoCompra().ToUpperInvariant() = "IMPORTADA", "INTERNACIONAL", "LOCAL")
            For Each row As DataRow In _repositorio.ObtenerProveedores(True).Rows
                If Not String.Equals(Convert.ToString(row("tipo_proveedor")), tipoProveedor, StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim nombre As String = Convert.ToString(row("nombre")).Trim()
                If nombre.Length > 0 AndAlso Not _autoCompleteProveedores.ContainsKey(nombre) Then
                    _autoCompleteProveedores.Add(nombre, Convert.ToInt32(row("id_proveedor")))
                End If
            Next
        Catch ex As Exception
            EventLogHelper.LogError("frmEditarOrdenCompra.ConfigurarAutoCompleteProveedor", ex, Nothing)
        End Try
    End Sub

    ''' <summary>Al cambiar el tipo de compra la lista ofrece solo los proveedores de ese tipo.</summary>
    Private Sub RefrescarProveedorPorTipoCompra()
        ConfigurarAutoCompleteProveedor()
    End Sub

    Private Sub SeleccionarProveedor(idProveedor As Integer, nombre As String)
        _idProveedorSeleccionado = idProveedor
        EstablecerTextoSilencioso(txtIdProveedor, nombre, idProveedor)
        lblProveedor.Text = nombre
        HeaderCampoCambio(txtIdProveedor, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Fija el proveedor a partir del texto: el nombre exacto de la lista, el id escrito, o el
    ''' que ya estaba elegido si el texto sigue siendo su nombre. Otro texto deja la orden sin
    ''' proveedor.
    ''' </summary>
    Private Sub ResolverProveedorEscrito()
        If Not _modoEdicion Then Return
        Dim texto As String = txtIdProveedor.Text.Trim()
        Dim id As Integer = 0
        If texto.Length = 0 Then
            _idProveedorSeleccionado = 0
            lblProveedor.Text = ""
            Return
        End If
        If _autoCompleteProveedores.TryGetValue(texto, id) Then
            SeleccionarProveedor(id, texto)
            Return
        End If
        Dim idTag As Integer
        If txtIdProveedor.Tag IsNot Nothing AndAlso Integer.TryParse(txtIdProveedor.Tag.ToString(), idTag) AndAlso idTag > 0 Then id = idTag
        If id = 0 Then Integer.TryParse(texto, id)
        Dim proveedor As Proveedores = If(id > 0, _repositorio.ObtenerProveedorPorId(id), Nothing)
        If proveedor IsNot Nothing AndAlso (texto = id.ToString() OrElse String.Equals(proveedor.Nombre.Trim(), texto, StringComparison.OrdinalIgnoreCase)) Then
            SeleccionarProveedor(proveedor.IdProveedor, proveedor.Nombre)
            Return
        End If
        ' Texto que no es un proveedor: la orden queda sin proveedor y Guardar lo pide.
        _idProveedorSeleccionado = 0
    End Sub

#End Region

#Region "Detalles y totales"

    ''' <summary>
    ''' Une el grid a las líneas de la orden: la BindingList envuelve la misma lista, así que
    ''' agregar o quitar en el grid cambia _ordenCompra.Detalles.
    ''' </summary>
    Private Sub CargarDetalles()
        If _ordenCompra Is Nothing Then Return
        If _ordenCompra.Detalles Is Nothing Then _ordenCompra.Detalles = New List(Of DetalleOrden)()
        _bindingSourceDetalles.DataSource = New BindingList(Of DetalleOrden)(_ordenCompra.Detalles)
        RefrescarSourceGridDetalles()
    End Sub

    ''' <summary>
    ''' Importe = cantidad × precio; IVA = importe × % / 100; total = importe + IVA (la misma
    ''' fórmula con que el repositorio graba la línea). Con cantidad por caja, también el número
    ''' de cajas.
    ''' </summary>
    Private Sub CalcularImportesDetalle(detalle As DetalleOrden)
        If detalle Is Nothing Then Return
        Dim importe As Decimal = detalle.Cantidad * detalle.PrecioUnitario
        Dim ivaImporte As Decimal = importe * (detalle.IVAPorcentaje / 100D)
        detalle.Importe = importe
        detalle.IVAImporte = ivaImporte
        detalle.TotalLinea = importe + ivaImporte
        If detalle.CantidadPorCaja.HasValue AndAlso detalle.CantidadPorCaja.Value > 0D Then
            detalle.NumCajas = Math.Round(detalle.Cantidad / detalle.CantidadPorCaja.Value, 2)
        Else
            detalle.NumCajas = Nothing
        End If
        If _modoEdicion Then _hayCambiosForm = True
    End Sub

    ''' <summary>Suma las líneas del grid en subtotal, IVA y total de la orden.</summary>
    Private Sub CalcularTotales()
        Dim subtotal As Decimal = 0D, iva As Decimal = 0D
        For Each det In ObtenerListaDetalles()
            If Not det.TotalLinea.HasValue Then CalcularImportesDetalle(det)
            subtotal += det.Importe.GetValueOrDefault()
            iva += det.IVAImporte.GetValueOrDefault()
        Next
        Dim total As Decimal = subtotal + iva
        txtSubtotal.Text = subtotal.ToString("N2")
        txtIVA.Text = iva.ToString("N2")
        txtTotal.Text = total.ToString("N2")
        If _ordenCompra IsNot Nothing Then
            _ordenCompra.Subtotal = subtotal
            _ordenCompra.IVA = iva
            _ordenCompra.Total = total
        End If
        ActualizarTotalesStatus()
    End Sub

    ''' <summary>Totales en la barra de estado; en moneda extranjera, también su valor en soles.</summary>
    Private Sub ActualizarTotalesStatus()
        Dim moneda As String = LeerMoneda()
        LblSubtotal.Text = $"Subtotal: {moneda} {txtSubtotal.Text}"
        LblIVA.Text = $"IGV: {moneda} {txtIVA.Text}"
        Dim total, tc As Decimal
        Decimal.TryParse(txtTotal.Text, total)
        LblTotal.Text = $"Total: {moneda} {total:N2}"
        If MonedaEsExtranjera(moneda) AndAlso Decimal.TryParse(txtTipoCambio.Text, tc) AndAlso tc > 0D Then
            LblTotal.Text &= $"  (≈ {MONEDA_DEFAULT} {total * tc:N2})"
        End If
    End Sub

#End Region

#Region "Historial, visibilidad y aprobación"

    Private Sub ConfigurarListViewHistorial()
        lvHistorial.Clear()
        lvHistorial.View = View.Details
        lvHistorial.FullRowSelect = True
        lvHistorial.GridLines = True
        lvHistorial.Columns.Add("Fecha", 130)
        lvHistorial.Columns.Add("Nivel", 50, HorizontalAlignment.Center)
        lvHistorial.Columns.Add("Aprobador", 120)
        lvHistorial.Columns.Add("Estado anterior", 130)
        lvHistorial.Columns.Add("Estado nuevo", 130)
        lvHistorial.Columns.Add("Usuario", 110)
        lvHistorial.Columns.Add("Comentarios", 360)
    End Sub

    Private Sub CargarHistorial(dt As DataTable)
        lvHistorial.Items.Clear()
        If dt Is Nothing Then Return
        For Each row As DataRow In dt.Rows
            Dim fecha As String = If(row.IsNull("fecha_accion"), "", Convert.ToDateTime(row("fecha_accion")).ToString("dd/MM/yyyy HH:mm"))
            Dim item As New ListViewItem(fecha)
            item.SubItems.Add(Convert.ToString(row("nivel_aprobacion")))
            item.SubItems.Add(Convert.ToString(row("usuario_aprobador")))
            item.SubItems.Add(Convert.ToString(row("estado_anterior")))
            item.SubItems.Add(Convert.ToString(row("estado_nuevo")))
            item.SubItems.Add(Convert.ToString(row("usuario_accion")))
            item.SubItems.Add(Convert.ToString(row("comentarios")))
            lvHistorial.Items.Add(item)
        Next
    End Sub

    ''' <summary>Deja constancia en la bitácora de la orden de que el usuario la abrió.</summary>
    Private Sub RegistrarConsultaOC()
        If _ordenCompra Is Nothing OrElse _ordenCompra.IdOC <= 0 Then Return
        AuditoriaHelper.RegistrarEvento(_ordenCompra.IdOC, _ordenCompra.NumeroOC, AuditoriaHelper.TipoEvento.CONSULTA,
            Nothing, Nothing, Nothing, $"Orden de compra consultada por {BDTools._usuarioLogueado}", Nothing)
    End Sub

    Private Function EsImportada() As Boolean
        Return LeerTipoCompra().ToUpperInvariant() = "IMPORTADA"
    End Function

    ''' <summary>La pestaña Tracking es solo de compras importadas; se carga si la orden ya existe.</summary>
    Private Sub ActualizarVisibilidadTracking()
        If _tabTracking Is Nothing Then Return
        _tabTracking.Visible = EsImportada()
        If EsImportada() AndAlso _ordenCompra IsNot Nothing AndAlso _ordenCompra.IdOC > 0 Then CargarTracking()
    End Sub

    ''' <summary>Los documentos y gastos de importación se muestran solo en compras importadas.</summary>
    Private Sub ActualizarVisibilidadImportaciones()
        If TabPage5 Is Nothing Then Return
        TabPage5.Visible = EsImportada()
    End Sub

    ''' <summary>
    ''' Abre el diálogo de aprobación sobre el nivel pendiente del usuario. Sí aprueba, No
    ''' rechaza; luego se relee la orden con su nuevo estado.
    ''' </summary>
    Private Sub BtnProcesarAprobacion_Click(sender As Object, e As EventArgs)
        Dim idAprobacion As Integer = ObtenerIdAprobacionPendienteUsuario()
        If idAprobacion <= 0 Then
            ShowMessageToolsTrip(Main.LblMensaje, "No tiene aprobaciones pendientes sobre esta orden.", MessageType.Warning)
            ActualizarVisibilidadBotonAprobacion()
            Return
        End If
        Dim r As DialogResult = MessageBox.Show(Me,
            $"Orden {_ordenCompra.NumeroOC}:{vbCrLf}{vbCrLf}Sí  → Aprobar{vbCrLf}No  → Rechazar",
            "Procesar aprobación", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
        If r = DialogResult.Cancel Then Return
        Dim accion = If(r = DialogResult.Yes, frmProcesarAprobacion.TipoAccion.Aprobar, frmProcesarAprobacion.TipoAccion.Rechazar)
        Using frm As New frmProcesarAprobacion(idAprobacion, accion)
            If frm.ShowDialog(Me) = DialogResult.OK Then CargarOrdenCompra(_ordenCompra.IdOC)
        End Using
    End Sub

#End Region

#Region "Estados inline de documentos y gastos"

    Private Sub CambiarEstadoDocumentoInline(idDocumento As Integer, nuevoEstado As String,
                                             cell As SourceGrid.Cells.Cell, view As SourceGrid.Cells.Views.Cell)
        Try
            If String.Equals(If(cell.Value, "").ToString(), nuevoEstado, StringComparison.OrdinalIgnoreCase) Then Return
            _docGastoRepo.ActualizarEstadoDocumento(idDocumento, nuevoEstado, BDTools._usuarioLogueado)
            cell.Value = nuevoEstado
            view.BackColor = ColorEstadoDocumento(nuevoEstado)
            ShowMessageToolsTrip(Main.LblMensaje, $"Estado del documento actualizado a {nuevoEstado}.", MessageType.Hability)
        Catch ex As Exception
            EventLogHelper.LogError("CambiarEstadoDocumentoInline", ex, $"id={idDocumento} estado={nuevoEstado}")
            ShowMessageToolsTrip(Main.LblMensaje, $"No se pudo cambiar estado: {ex.Message}", MessageType.ErrorType)
        End Try
    End Sub

    Private Sub CambiarEstadoGastoInline(idGasto As Integer, nuevoEstado As String,
                                         cell As SourceGrid.Cells.Cell, view As SourceGrid.Cells.Views.Cell)
        Try
            If String.Equals(If(cell.Value, "").ToString(), nuevoEstado, StringComparison.OrdinalIgnoreCase) Then Return
            _docGastoRepo.ActualizarEstadoGasto(idGasto, nuevoEstado)
            cell.Value = nuevoEstado
            view.BackColor = ColorEstadoGasto(nuevoEstado)
            ShowMessageToolsTrip(Main.LblMensaje, $"Estado del gasto actualizado a {nuevoEstado}.", MessageType.Hability)
        Catch ex As Exception
            EventLogHelper.LogError("CambiarEstadoGastoInline", ex, $"id={idGasto} estado={nuevoEstado}")
            ShowMessageToolsTrip(Main.LblMensaje, $"No se pudo cambiar estado: {ex.Message}", MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>Tamaño de la celda (columna, fila) del grid de gastos, para un control dentro de ella.</summary>
    Private Function ObtenerTamanoCombo(columna As Integer, fila As Integer) As Size
        If _gridGastos Is Nothing OrElse columna < 0 OrElse columna >= _gridGastos.ColumnsCount OrElse
           fila < 0 OrElse fila >= _gridGastos.RowsCount Then Return New Size(120, 22)
        Return New Size(Math.Max(40, _gridGastos.Columns(columna).Width - 2), Math.Max(18, _gridGastos.Rows(fila).Height - 2))
    End Function

    ''' <summary>Coloca el control sobre la celda del grid de gastos que lo contiene.</summary>
    Private Sub LayoutAbsolute(ctrl As Control, cell As SourceGrid.Cells.Cell)
        If _gridGastos Is Nothing OrElse ctrl Is Nothing OrElse cell Is Nothing Then Return
        For r As Integer = 0 To _gridGastos.RowsCount - 1
            For c As Integer = 0 To _gridGastos.ColumnsCount - 1
                If _gridGastos(r, c) Is cell Then
                    Dim x As Integer = 0, y As Integer = 0
                    For i As Integer = 0 To c - 1 : x += _gridGastos.Columns(i).Width : Next
                    For i As Integer = 0 To r - 1 : y += _gridGastos.Rows(i).Height : Next
                    ctrl.Location = New Point(x + 1, y + 1)
                    If ctrl.Parent IsNot _gridGastos Then _gridGastos.Controls.Add(ctrl)
                    ctrl.BringToFront()
                    Return
                End If
            Next
        Next
    End Sub

#End Region

End Class
