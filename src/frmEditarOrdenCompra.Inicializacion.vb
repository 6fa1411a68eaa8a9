Imports System.IO
Imports MySql.Data.MySqlClient
Imports RalraLio.MessageBoxEffects
Imports SourceGrid

Partial Public Class frmEditarOrdenCompra

    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ' ── Flags de estado ────────────────────────────────────────────────────
    Private _modoEdicion As Boolean = False
    Private _esNuevo As Boolean = True
    Private _hayCambiosForm As Boolean = False

    ' ── Repositorios ───────────────────────────────────────────────────────

    ' ── Datos de la orden cargada ──────────────────────────────────────────
    Private ReadOnly _docGastoRepo As New DocumentosGastosRepository()

    ' ── Proveedor seleccionado ─────────────────────────────────────────────
    Private _idProveedorSeleccionado As Integer = 0
    ''' <summary>
    ''' Supplier names are looked up without regard to case.
    ''' </summary>
    Private _autoCompleteProveedores As New Dictionary(Of String, Integer)(
        StringComparer.OrdinalIgnoreCase)

    ' ── Iconos del proyecto (carpeta Iconos\...) — cache ──


    ' ── SourceGrid ─────────────────────────────────────────────────────────
    Private _sgDetallesActualizando As Boolean = False

    ' ── Snapshot de encabezados para detectar cambios reales ───────────
    Private _valoresOriginales As New Dictionary(Of String, Object)

    ' ── Detalles eliminados en la sesion actual (se borran al guardar) ───
    Private _detallesEliminados As New List(Of DetalleOrden)

    Private _valorAnteriorCantidad As Decimal = 0
    Private _valorAnteriorPrecio As Decimal = 0
    Private _valorAnteriorIVA As Decimal = 0

    Private _campoEditando As String = ""
    ''' <summary>
    ''' A value of -1 means no grid row is being edited.
    ''' </summary>
    Private _indiceFilaEditando As Integer = -1

    ''' <summary>
    ''' MONEDA_DEFAULT, USD and EUR are the only codes MonedaEsValida accepts.
    ''' </summary>
    Private _monedasValidas As String() = {MONEDA_DEFAULT, "USD", "EUR"}

    Public Sub New()
        InitializeComponent()
        _repositorio = New OrdenCompraRepository()
        _bindingSourceDetalles = New BindingSource()
        InicializarImportacionesUI()
        InicializarRecepcionesUI()
        InicializarTrackingUI()
        InicializarAprobacionesUI()
        InicializarControles()
    End Sub

    Public Sub New(idOC As Integer)
        Me.New()
        ' The chained constructor has already run InicializarControles with _esNuevo still True.
        ' So an order opened by id first gets a generated number and edit mode like a new order,
        ' and CargarOrdenCompra then loads over that.
        _esNuevo = False
        CargarOrdenCompra(idOC)
    End Sub

#Region "Carga de combos"
    Private Sub CargarEstados()
        Try
            ' With no purchase type yet, only states marked 'AMBOS' are listed. The type is
            ' escaped because it is placed inside the SQL filter.
            Dim tipoActual As String = If(LeerTipoCompra().Length > 0, LeerTipoCompra(), "AMBOS")
            AutoCompleteModule.ConfigurarAutoComplete(
                cboEstado, Nothing, "tbl_oc_estados_flujo", "estado",
                New String() {"estado", "tipo_compra"},
                Nothing, Nothing,
                $"tipo_compra IN ('AMBOS','{MySqlHelper.EscapeString(tipoActual)}') ORDER BY orden_flujo",
                1, False, False)
        Catch ex As Exception
            EventLogHelper.LogError("Error al cargar estados", ex, Nothing)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Error al cargar estados: " & ex.Message, MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    Private Function LeerEstado() As String
        ' The Tag, set when an item is picked from the list, takes priority. Text typed without
        ' picking is the fallback.
        If cboEstado.Tag IsNot Nothing AndAlso cboEstado.Tag.ToString().Length > 0 Then
            Return cboEstado.Tag.ToString()
        End If
        Return If(cboEstado.Text, "").Trim()
    End Function

    Private Sub SetEstado(estado As String)
        AutoCompleteModule.EstablecerTextoSilencioso(cboEstado, estado, estado)
    End Sub

    Private Sub CargarTipoCompra()
        Try
            AutoCompleteModule.ConfigurarAutoComplete(
                cboTipoCompra, Nothing, "tbl_oc_tipos_compra", "codigo",
                New String() {"codigo", "descripcion"},
                New Integer() {80, 280}, Nothing,
                "activo = 1 ORDER BY codigo", 1, False, True)
        Catch ex As Exception
            EventLogHelper.LogError("Error al cargar tipos de compra", ex, Nothing)
        End Try
    End Sub

    Private Function LeerTipoCompra() As String
        If cboTipoCompra.Tag IsNot Nothing AndAlso cboTipoCompra.Tag.ToString().Length > 0 Then
            Return cboTipoCompra.Tag.ToString()
        End If
        Return If(cboTipoCompra.Text, "").Trim()
    End Function

    Private Sub SetTipoCompra(codigo As String)
        AutoCompleteModule.EstablecerTextoSilencioso(cboTipoCompra, codigo, codigo)
    End Sub

    Private Sub CargarPrioridades()
        Try
            AutoCompleteModule.ConfigurarAutoComplete(
                cboPrioridad, Nothing, "tbl_oc_prioridades", "codigo",
                New String() {"codigo", "descripcion"},
                New Integer() {80, 280}, Nothing,
                "activo = 1 ORDER BY orden", 1, False, True)
        Catch ex As Exception
            EventLogHelper.LogError("Error al cargar prioridades", ex, Nothing)
        End Try
    End Sub

    Private Function LeerPrioridad() As String
        If cboPrioridad.Tag IsNot Nothing AndAlso cboPrioridad.Tag.ToString().Length > 0 Then
            Return cboPrioridad.Tag.ToString()
        End If
        Return If(cboPrioridad.Text, "").Trim()
    End Function

    Private Sub SetPrioridad(codigo As String)
        AutoCompleteModule.EstablecerTextoSilencioso(cboPrioridad, codigo, codigo)
    End Sub

    Private Sub CargarMonedasAutoComplete()
        Try
            AutoCompleteModule.ConfigurarAutoComplete(
                cboMoneda,
                Nothing,
                "tbl_monedas",
                "iso",
                New String() {"iso", "Descripcion", "simbolo"},
                New Integer() {50, 240, 60},
                Nothing,
                "estado = 1 ORDER BY id",
                1, False, True)
        Catch ex As Exception
            EventLogHelper.LogError("Error al cargar monedas (autocomplete)", ex, Nothing)
        End Try
    End Sub

    Private Function LeerMoneda() As String
        Dim iso As String = ""
        If cboMoneda.Tag IsNot Nothing AndAlso cboMoneda.Tag.ToString().Length > 0 Then
            iso = cboMoneda.Tag.ToString()
        Else
            ' This is the text the user typed when nothing was picked from the list.
            iso = If(cboMoneda.Text, "")        ' ← cae en la sigla directa
        End If
        ' ← NORMALIZAR SIEMPRE
        iso = iso.Trim().ToUpperInvariant()
        ' Si incluye separador (" " o "-") se recorta
        Dim idxSep As Integer = iso.IndexOfAny(New Char() {" "c, "-"c})
        ' The currency is cut only at a separator after the first character. For example, "usd -
        ' dólar" becomes "USD", while " -USD" is left whole.
        If idxSep > 0 Then iso = iso.Substring(0, idxSep).Trim()
        Return iso
    End Function


    Private Function MonedaEsValida(iso As String) As Boolean
        ' The value is normalized the same way as in LeerMoneda, so "usd " matches "USD".
        Return _monedasValidas.Contains(If(iso, "").Trim().ToUpperInvariant())


    End Function

    Private Sub SetMoneda(iso As String)
        AutoCompleteModule.EstablecerTextoSilencioso(cboMoneda, iso, iso)
    End Sub

    Private Sub cboMoneda_Leave(sender As Object, e As EventArgs) Handles cboMoneda.Leave
        SugerirTipoCambio()
    End Sub

    Private Sub dtpFechaEmision_ValueChanged(sender As Object, e As EventArgs) Handles dtpFechaEmision.ValueChanged
        SugerirTipoCambio()     ' ← si cambia la fecha también se resugiere
    End Sub

    Private Sub txtTipoCambio_Leave(sender As Object, e As EventArgs) Handles txtTipoCambio.Leave
        ' A bad rate never raises an error when leaving the field. The totals simply stay as they
        ' were.
        Try
            CalcularTotales()
        Catch
        End Try
    End Sub


    ''' <summary>
    ''' Al cambiar el tipo de compra: recarga el catalogo de estados, ajusta el IVA / Incoterms,
    ''' muestra la pestana Tracking solo para OCs importadas, y reaplica el nuevo IVA
    ''' a los detalles. Al pasar a Importada en una OC nueva sin incoterm, fija el incoterm por defecto.
    ''' </summary>
    Private Sub cboTipoCompra_Leave(sender As Object, e As EventArgs) Handles cboTipoCompra.Leave
        ' The order matters here. CargarIncoterms resets the currency (USD or MONEDA_DEFAULT) and
        ' clears the incoterm. That is why SugerirTipoCambio runs after it, and why the incoterm
        ' check below always finds an empty combo. This runs on every leave, even if the type was
        ' not changed.
        CargarEstados()
        CargarIncoterms()
        RefrescarProveedorPorTipoCompra()
        ActualizarVisibilidadImportaciones()
        ActualizarVisibilidadReferenciaPI()
        ActualizarVisibilidadBotonValorizar()
        ReaplicarIVAPorTipoCompra()
        SugerirTipoCambio()
        Dim esImportada As Boolean = (LeerTipoCompra().ToUpper() = "IMPORTADA")
        ' The default incoterm applies only to new orders. A saved order switched to Importada
        ' keeps the empty incoterm that CargarIncoterms left.
        If esImportada AndAlso _esNuevo AndAlso String.IsNullOrWhiteSpace(cboIncoterm.Text) Then
            SetIncotermPorCodigo(INCOTERM_DEFAULT_CODIGO)
        End If
        If _tabTracking IsNot Nothing Then
            _tabTracking.Visible = esImportada
            ' Tracking is loaded only for orders that already have an id. A new order just shows
            ' the tab.
            If esImportada AndAlso _ordenCompra IsNot Nothing AndAlso _ordenCompra.IdOC > 0 Then
                CargarTracking()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Los precios de una orden se almacenan en la moneda de la orden. Si la
    ''' orden es en moneda extranjera, el precio en soles se convierte con el
    ''' tipo de cambio visible. En ordenes locales no hay conversion.
    ''' </summary>
    Private Function PrecioEnMonedaDeLaOrden(precioLocal As Decimal) As Decimal
        ' Zero and negative prices both come back as 0, so this never produces a negative unit
        ' price.
        If precioLocal <= 0D Then Return 0D
        If Not MonedaEsExtranjera(LeerMoneda()) Then Return precioLocal   ' orden en soles
        Dim tc As Decimal = 0D
        Decimal.TryParse(txtTipoCambio.Text, tc)
        ' A missing, zero, negative or non-numeric rate leaves the price in soles. The user is
        ' warned rather than blocked, so the line can still be entered and corrected by hand.
        If tc <= 0D Then
            ShowMessageToolsTrip(Main.LblMensaje, "El precio sugerido viene en soles y no hay tipo de cambio para convertirlo. Revise el precio unitario.", MessageType.Warning)
            Return precioLocal
        End If
        ' Soles are divided by the visible exchange rate and rounded to 6 decimals. For example,
        ' 370.00 at a rate of 3.7000 gives 100.000000. Rounding happens only once here, so line
        ' totals built from this price keep the extra precision.
        Return Math.Round(precioLocal / tc, 6)
    End Function

    ''' <summary>
    ''' Determina si la moneda de la orden es extranjera (distinta de soles).
    ''' </summary>
    Private Function MonedaEsExtranjera(iso As String) As Boolean
        Dim m As String = If(iso, "").Trim().ToUpperInvariant()
        If m.Length = 0 Then Return False
        ' An empty currency counts as local, so no conversion happens before a currency is chosen.
        ' "S/" and "SOLES" are accepted as local alongside MONEDA_DEFAULT.
        Return m <> MONEDA_DEFAULT AndAlso m <> "S/" AndAlso m <> "SOLES"
    End Function

    ''' <summary>
    ''' Al cambiar la moneda o la fecha de emisión, sugiere un tipo de cambio.
    ''' Si BD ya tiene el TC para esa fecha lo usa (mensaje informativo); si no,
    ''' jala el de la fecha anterior más cercana (arrastre, mensaje de advertencia).
    ''' Solo toca el campo si está vacío o en 1 (prellenado).
    ''' </summary>
    Private Sub SugerirTipoCambio()
        Try
            If Not MonedaEsExtranjera(LeerMoneda()) Then Return

            Dim tcActual As Decimal = 0
            Decimal.TryParse(txtTipoCambio.Text, tcActual)
            ' Only a rate above 1 counts as already entered. An empty, non-numeric, 0 or 1 value
            ' is treated as a prefilled placeholder and gets overwritten.
            If tcActual > 1 Then Return   ' ya hay un TC digitado / parametrizado

            Dim fecha As Date = dtpFechaEmision.Value.Date
            Dim r As TipoCambioService.Resultado = TipoCambioService.Obtener(fecha, TipoCambioService.MONEDA_DOLAR, True)
            ' When the service has no rate for the date or earlier, the field keeps whatever it
            ' had, including a placeholder.
            If Not r.Hay Then Return      ' sin dato: el campo se queda como está

            txtTipoCambio.Text = r.Venta.ToString("N4")
            Dim msgTC = $"Tipo de cambio {r.Descripcion}."
            ' A rate carried over from an earlier date is shown as a warning, and the exact-date
            ' rate as info. This lets the user tell them apart.
            ShowMessageToolsTrip(Main.LblMensaje, msgTC,
                If(r.EsArrastre, MessageType.Warning, MessageType.Info))
        Catch ex As Exception
            EventLogHelper.LogError("frmEditarOrdenCompra.SugerirTipoCambio", ex, Nothing)
        End Try
    End Sub

    ''' <summary>Carga un icono de la carpeta <c>Iconos\</c> por nombre, cacheado en un Dictionary. Devuelve Nothing si no existe.</summary>
    Private Shared Function CargarIcono(nombre As String) As Image
        Dim ico As Image = Nothing
        ' The cache is shared by every instance of the form. A file that does not exist is cached
        ' as Nothing, so the disk is not checked again for that name.
        If _iconos.TryGetValue(nombre, ico) Then Return ico
        Try
            Dim ruta As String = Path.Combine(My.Application.Info.DirectoryPath, "Iconos", nombre)
            If File.Exists(ruta) Then
                ' Copia aislada → no bloquea el archivo en disco.
                Using ms As New MemoryStream(File.ReadAllBytes(ruta))
                    Using src As Image = Image.FromStream(ms)
                        ico = New Bitmap(src)
                    End Using
                End Using
            End If
        Catch
            ico = Nothing
        End Try
        ' Failures are stored too. A missing or unreadable icon always returns Nothing afterward.
        _iconos(nombre) = ico
        Return ico
    End Function

    Private Function IVAQueCorresponde(ivaDelProducto As Decimal) As Decimal
        ' The type is compared trimmed and upper-cased, so "importada" typed by hand still zeroes
        ' the VAT.
        If LeerTipoCompra().Trim().ToUpperInvariant() = "IMPORTADA" Then Return 0D
        If ivaDelProducto > 0D Then Return ivaDelProducto
        Return IGV_GENERAL
    End Function

    ''' <summary>
    ''' Reaplica el % de IVA segun el tipo de compra actual a los detalles cargados.
    ''' Se invoca al cambiar el tipo de compra para que no queden lineas con IVA de
    ''' la compra anterior (OC Local con 0, OC Importada con 18).
    ''' </summary>
    Private Sub ReaplicarIVAPorTipoCompra()
        ' Nothing is loaded yet, or the order has no lines, so there is nothing to reapply.
        If _ordenCompra Is Nothing OrElse _ordenCompra.Detalles Is Nothing Then Return
        If _ordenCompra.Detalles.Count = 0 Then Return

        Dim esImportada As Boolean = (LeerTipoCompra().Trim().ToUpperInvariant() = "IMPORTADA")
        Dim huboCambio As Boolean = False

        For Each det As DetalleOrden In _ordenCompra.Detalles
            ' This uses the same rule as IVAQueCorresponde. Importada forces 0, and a local line
            ' keeps its rate or gets 18 when it has 0. Switching Importada to Local turns every 0%
            ' line into 18%.
            Dim ivaNuevo As Decimal = If(esImportada, 0D, If(det.IVAPorcentaje > 0D, det.IVAPorcentaje, IGV_GENERAL))
            ' Only lines whose rate actually changes are recalculated. The grid and the totals are
            ' refreshed only if at least one line changed.
            If det.IVAPorcentaje <> ivaNuevo Then
                det.IVAPorcentaje = ivaNuevo
                CalcularImportesDetalle(det)
                huboCambio = True
            End If
        Next

        If huboCambio Then
            RefrescarSourceGridDetalles()
            CalcularTotales()
        End If
    End Sub
#End Region

#Region "Carga de estados flujo"

    ' Catalogo de estados del flujo (tbl_oc_estados_flujo). Cache de una sola
    ' consulta por instancia; se usa para resolver permisos de edicion y
    ' aprobacion tanto para Local como para Importada en base a datos.

    ''' <summary>Devuelve la fila del catalogo de estados que corresponde al
    ''' (estado, tipo_compra) actual. Prioriza la fila con tipo_compra = tipoCompra
    ''' y cae a la fila con tipo_compra = 'AMBOS'. Si no
    ''' hay parametrizacion en BD, devuelve Nothing.</summary>
    Private Function ObtenerEstadoFlujo(estado As String, tipoCompra As String) As DataRow
        Try
            ' The catalogue is read once per form instance. If that read fails, the field stays
            ' Nothing and the next call tries again.
            If _catalogoEstados Is Nothing Then
                Using cn As New MySqlConnection(BDTools.cnString)
                    cn.Open()
                    Using da As New MySqlDataAdapter("SELECT * FROM tbl_oc_estados_flujo", cn)
                        Dim dt As New DataTable()
                        da.Fill(dt)
                        _catalogoEstados = dt
                    End Using
                End Using
            End If
            Dim fallBackAmbos As DataRow = Nothing
            For Each row As DataRow In _catalogoEstados.Rows
                If Not String.Equals(Convert.ToString(row("estado")).Trim(), estado, StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim tCompra As String = Convert.ToString(row("tipo_compra")).Trim()
                ' A row for the exact purchase type wins as soon as it is found. An 'AMBOS' row is
                ' used only if no exact row exists.
                If String.Equals(tCompra, tipoCompra, StringComparison.OrdinalIgnoreCase) Then Return row
                If String.Equals(tCompra, "AMBOS", StringComparison.OrdinalIgnoreCase) Then fallBackAmbos = row
            Next
            If fallBackAmbos IsNot Nothing Then Return fallBackAmbos
        Catch
        End Try
        Return Nothing
    End Function

    ''' <summary>Resuelve si el estado actual permite edicion del detalle leyendo
    ''' la columna permite_edicion de tbl_oc_estados_flujo. Si no hay fila
    ''' (estado nuevo sin parametrizar) o el valor es NULL, devuelve True (no
    ''' bloquear por defecto).</summary>
    Private Function PermiteEdicionEstado(estado As String, tipoCompra As String) As Boolean
        Dim row As DataRow = ObtenerEstadoFlujo(estado, tipoCompra)
        ' A missing row or NULL allows editing, while the approval check below defaults to not
        ' required. Both defaults avoid blocking the user.
        If row Is Nothing OrElse row.IsNull("permite_edicion") Then Return True
        Return Convert.ToBoolean(row("permite_edicion"))
    End Function

    ''' <summary>True si el usuario actual tiene un rol de acceso total.</summary>
    Private Function UsuarioEsAccesoTotal() As Boolean
        Try
            ' Any failure in the role check counts as not having the role.
            Return MenuSecurityHelper.UsuarioActualTieneRol(New String() {"ADMIN", "GERENCIA"})
        Catch
            Return False
        End Try
    End Function

    ''' <summary>True si el usuario actual tiene un rol que puede editar ordenes de compra.</summary>
    Private Function UsuarioPuedeEditarOC() As Boolean
        Try
            Return MenuSecurityHelper.UsuarioActualTieneRol(New String() {"COMPRAS", "JEFE_COMPRAS", "ABASTECIMIENTO"})
        Catch
            Return False
        End Try
    End Function

    ''' <summary>Indica si el estado actual de la orden permite editarla. Las
    ''' ordenes nuevas o sin estado siempre son editables.</summary>
    Private Function EstadoActualEsEditable() As Boolean
        ' New orders, and orders without a state, skip the catalogue lookup entirely.
        If _esNuevo Then Return True
        If _ordenCompra Is Nothing OrElse String.IsNullOrEmpty(_ordenCompra.Estado) Then Return True
        Return PermiteEdicionEstado(_ordenCompra.Estado, _ordenCompra.TipoCompra)
    End Function

    ''' <summary>Resuelve si el estado dispara el bloqueo de aprobacion. Igual
    ''' que PermiteEdicionEstado pero por requiere_aprobacion. Sin fila, NULL o
    ''' 0 => False (no bloquear).</summary>
    Private Function RequiereAprobacionEstado(estado As String, tipoCompra As String) As Boolean
        Dim row As DataRow = ObtenerEstadoFlujo(estado, tipoCompra)
        If row Is Nothing OrElse row.IsNull("requiere_aprobacion") Then Return False
        Return Convert.ToBoolean(row("requiere_aprobacion"))
    End Function
#End Region

#Region "Referencia PI (importadas)"

    Private Sub CrearCampoReferenciaPI()
        ' Creating the field is idempotent. A second call would otherwise add a duplicate label
        ' and text box to the panel.
        If _txtReferenciaPI IsNot Nothing Then Return

        Dim wTipo As Integer = 204
        Dim wLbl As Integer = 92
        cboTipoCompra.Size = New System.Drawing.Size(wTipo, cboTipoCompra.Height)
        ' With a type combo 204 wide, the label starts at 140 + 204 + 12 = 356. The box starts at
        ' 356 + 92 = 448 and is 204 - 92 = 112 wide.
        Dim xPI As Integer = 140 + wTipo + 12
        _lblReferenciaPI = New Label() With {
            .Text = "PI / Contenedor:",
            .AutoSize = True,
            .Location = New System.Drawing.Point(xPI, cboTipoCompra.Top + 4)
        }
        _txtReferenciaPI = New TextBox() With {
            .Location = New System.Drawing.Point(xPI + wLbl, cboTipoCompra.Top),
            .Size = New System.Drawing.Size(wTipo - wLbl, 23),
            .MaxLength = 60,
            .Name = "txtReferenciaPI"
        }
        Dim tt As New ToolTip()
        tt.SetToolTip(_txtReferenciaPI,
            "Referencia del contenedor. Es la misma con la que la mercadería se carga al almacén," & vbCrLf &
            "y por la que se agrupan los reportes de importación.")

        PanelProveedor.Controls.Add(_lblReferenciaPI)
        PanelProveedor.Controls.Add(_txtReferenciaPI)
        _lblReferenciaPI.BringToFront()
        _txtReferenciaPI.BringToFront()

        ' The control is created at runtime, so its change handler has to be attached here by
        ' hand.
        AddHandler _txtReferenciaPI.TextChanged, AddressOf HeaderCampoCambio

        ' Layout and tab order run after the field exists, because the tab order includes
        ' _txtReferenciaPI.
        AlinearEncabezadoDerecho()
        OrdenarTabulacionEncabezado()
    End Sub

    ''' <summary>
    ''' Asigna el TabIndex de los controles del encabezado siguiendo el flujo
    ''' visual (Proveedor -> Fechas -> Estado). Sin esto, el TabIndex queda
    ''' donde estaba el lbl/cbo originales y brinca al rebotar varias veces
    ''' entre paneles.
    ''' </summary>
    Private Sub OrdenarTabulacionEncabezado()
        Try
            ' Orden de paneles
            Me.PanelProveedor.TabIndex = 0
            Me.PanelFechas.TabIndex = 1
            Me.PanelEstado.TabIndex = 2
            ' === 1. Panel proveedor: tipo / referencia / proveedor / incoterm / moneda ===
            Dim campoIzq() As Control = {cboTipoCompra, _txtReferenciaPI, txtIdProveedor,
                                         cboIncoterm, cboMoneda}
            For t As Integer = 0 To campoIzq.Length - 1
                ' Controls that are Nothing are skipped but keep their slot, so the TabIndex
                ' values can have gaps.
                If campoIzq(t) IsNot Nothing Then campoIzq(t).TabIndex = t
            Next
            ' === 2. Panel fechas: emision / entrega / plazo ===
            Me.dtpFechaEmision.TabIndex = 0
            Me.dtpFechaEntrega.TabIndex = 1
            Me.lblplazo.TabIndex = 2
            ' === 3. Panel estado: estado / prioridad ===
            Me.cboEstado.TabIndex = 0
            Me.cboPrioridad.TabIndex = 1
        Catch ex As Exception
            EventLogHelper.LogError("frmEditarOrdenCompra.OrdenarTabulacionEncabezado", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Alinea etiquetas y campos del encabezado (Fechas, Plazo, Estado, Prioridad)
    ''' sin tocar el diseñador: pone las etiquetas con AutoSize=False y
    ''' TextAlign=MiddleRight dentro de un ancho fijo, para que su borde derecho
    ''' quede en la misma X en todas las filas, y fija la X de los campos.
    ''' </summary>
    Private Sub AlinearEncabezadoDerecho()
        Try
            ' Etiqueta del plazo con su unidad.
            Label1.Text = "Plazo (días):"
            Label3.Text = "Fecha entrega:"
            ' Fila 1: Fecha Emisión <-> Estado
            ColocarFila(Label8, dtpFechaEmision, 8)   ' fila 1 del panel
            ColocarFila(Label3, dtpFechaEntrega, 36)   ' fila 2 del panel
            ColocarFila(Label1, lblplazo, 64)   ' fila 3 del panel
            ColocarFila(Label2, cboEstado, 8)  ' fila 1 del panel
            ColocarFila(Label7, cboPrioridad, 36)   ' fila 2 del panel
        Catch ex As Exception
            EventLogHelper.LogError("frmEditarOrdenCompra.AlinearEncabezadoDerecho", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' With the defaults, every label ends at x = 4 + 100 = 104, and every field starts 4 px later
    ''' at 108. Labels get a fixed height of 23, while fields keep their own height.
    ''' </summary>
    Private Sub ColocarFila(etiqueta As Label, campo As Control, y As Integer,
                            Optional xEtiqueta As Integer = 4,
                            Optional anchoEtiqueta As Integer = 100,
                            Optional xCampo As Integer = 108,
                            Optional anchoCampo As Integer = 200)
        If etiqueta IsNot Nothing Then
            etiqueta.AutoSize = False
            etiqueta.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            etiqueta.SetBounds(xEtiqueta, y, anchoEtiqueta, 23)
        End If
        If campo IsNot Nothing Then campo.SetBounds(xCampo, y, anchoCampo, campo.Height)
    End Sub

    Private Sub ActualizarVisibilidadReferenciaPI()
        If _txtReferenciaPI Is Nothing Then Return
        Dim esImportada As Boolean = (LeerTipoCompra().ToUpperInvariant() = "IMPORTADA")
        _txtReferenciaPI.Visible = esImportada
        _lblReferenciaPI.Visible = esImportada
    End Sub

#End Region

#Region "Inicializacion de controles"

    Private Sub InicializarControles()
        ' The PI field must exist before the type is set and the incoterms are loaded, because
        ' those steps toggle its visibility.
        CrearCampoReferenciaPI()
        CargarTipoCompra()
        CargarPrioridades()
        CargarMonedasAutoComplete()
        CargarEstados()
        ConfigurarGridDetalles()

        ' Setting the date may raise ValueChanged and with it SugerirTipoCambio. This happens
        ' before the default currency is set below.
        dtpFechaEmision.Value = DateTime.Now
        dtpFechaEntrega.Value = DateTime.Now.AddDays(30)
        txtUsuario.Text = BDTools._usuarioLogueado

        SetEstado("BORRADOR")
        SetTipoCompra("IMPORTADA")
        SetPrioridad("MEDIA")
        SetMoneda("USD")

        ' Cargar incoterms antes de setear el valor, y con tipo de compra activo
        CargarIncoterms()
        If LeerTipoCompra().ToUpper() = "IMPORTADA" Then
            SetIncotermPorCodigo(INCOTERM_DEFAULT_CODIGO)
        End If

        ConfigurarAutoCompleteProveedor()

        If _esNuevo Then
            txtNumeroOC.Text = GenerarNumeroOC()
            cboTipoCompra.Focus()
            HabilitarEdicion(True)
        Else
            HabilitarEdicion(False)
        End If

        CargarDocumentosYGastos()
    End Sub
#End Region


#Region "Incoterms"

    Private Sub CargarIncoterms()
        Try
            Dim tipo As String = If(LeerTipoCompra().Length > 0, LeerTipoCompra(), "IMPORTADA")

            If tipo = "IMPORTADA" Then
                Label12.Text = "Incoterms"
                SetMoneda("USD")

                ' Diferentes campos de búsqueda según el contexto
                AutoCompleteModule.ConfigurarAutoComplete(
                    cboIncoterm, Nothing, "tbl_oc_incoterms", "codigo_incoterm",
                    New String() {"id_incoterm", "codigo_incoterm", "descripcion"},
                    New Integer() {50, 80, 250}, Nothing,
                    "activo = 1 ORDER BY codigo_incoterm", 1, False, True)
            Else
                Label12.Text = "Condiciones de pago"
                SetMoneda(MONEDA_DEFAULT)

                AutoCompleteModule.ConfigurarAutoComplete(
                    cboIncoterm, Nothing, "tbl_condpago", "Descripcion",
                    New String() {"id", "Descripcion"},
                    Nothing,
                    Nothing, "estado = 1 AND cuentasxpagar=1 ORDER BY id", 1, False, True)
            End If

            ' The combo switches between incoterm ids and payment-term ids. A leftover Tag would
            ' point into the other table, so both the id and the text are cleared. After this,
            ' LeerIdIncoterm returns 0.
            cboIncoterm.Tag = Nothing
            AutoCompleteModule.EstablecerTextoSilencioso(cboIncoterm, "", Nothing)

        Catch ex As Exception
            EventLogHelper.LogError("Error al cargar incoterms/condiciones", ex, Nothing)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error al cargar incoterms: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' Lee el id del incoterm/condición seleccionado. Lee del Tag poblado por
    ''' ConfigurarAutoComplete. Devuelve 0 si el control no tiene valor seleccionado.
    ''' </summary>
    Private Function LeerIdIncoterm() As Integer
        If cboIncoterm.Tag Is Nothing Then Return 0
        Dim id As Integer
        If Integer.TryParse(cboIncoterm.Tag.ToString(), id) Then Return id
        Return 0
    End Function

    ''' <summary>Resuelve el id del incoterm por su código (ej: "EXW") y lo fija en el combo.</summary>
    Private Sub SetIncotermPorCodigo(codigo As String)
        If String.IsNullOrWhiteSpace(codigo) Then Return
        Try
            Dim idObj = Conexion.BuscarDato($"SELECT id_incoterm FROM tbl_oc_incoterms WHERE codigo_incoterm='{MySqlHelper.EscapeString(codigo)}' AND activo=1 LIMIT 1", 0)
            If idObj Is Nothing Then Return
            Dim idInco As Integer
            If Integer.TryParse(idObj.ToString(), idInco) Then SetIncoterm(idInco)
        Catch ex As Exception
            EventLogHelper.LogError("SetIncotermPorCodigo", ex, codigo)
        End Try
    End Sub

    Private Sub SetIncoterm(id As Integer)
        If id <= 0 Then
            AutoCompleteModule.EstablecerTextoSilencioso(cboIncoterm, "", Nothing)
            Return
        End If
        Try
            ' The id is looked up in the table that matches the current purchase type. It must be
            ' the same table CargarIncoterms loaded, or the id resolves to the wrong row.
            Dim tipo As String = If(LeerTipoCompra().Length > 0, LeerTipoCompra(), "IMPORTADA")
            Dim resultado As Object
            If tipo = "IMPORTADA" Then
                resultado = Conexion.BuscarDato($"SELECT codigo_incoterm FROM tbl_oc_incoterms WHERE id_incoterm={id}", 0)
            Else
                resultado = Conexion.BuscarDato($"SELECT Descripcion FROM tbl_condpago WHERE id={id}", 0)
            End If

            ' If the id has no row, the combo shows empty text but still carries the id in its
            ' Tag.
            AutoCompleteModule.EstablecerTextoSilencioso(cboIncoterm, If(resultado Is Nothing, "", resultado.ToString()), id)
        Catch
            AutoCompleteModule.EstablecerTextoSilencioso(cboIncoterm, "", Nothing)
        End Try
    End Sub

#End Region


#Region "SourceGrid Detalles - Configuracion"

    Private Sub ConfigurarGridDetalles()
        ' The grid starts with an empty list. Lines arrive when an order is loaded or added.
        _bindingSourceDetalles.DataSource = New System.ComponentModel.BindingList(Of DetalleOrden)()

        SourceGridStyleHelper.AplicarEstiloBase(sgDetalles, False)
        CrearEncabezadosSourceGridDetalles()
        RefrescarSourceGridDetalles()
    End Sub

    ''' <summary>
    ''' Ajusta el ancho de cada columna del grid de detalles al contenido más
    ''' largo de sus celdas, para que el texto quede completo sin compactarse
    ''' (cada columna mantiene un ancho mínimo para el encabezado). Se llama
    ''' al refrescar el grid.
    ''' </summary>
    Private Sub AjustarAnchoColumnasDetalles()
        ' Each width is min(ceiling, max(minimum, widest text + 22)). For example, a price column
        ' whose widest text is 150 px gets max(100, 172) = 172, which is under the 190 ceiling. A
        ' description 500 px wide is capped at 460.
        If sgDetalles Is Nothing OrElse sgDetalles.ColumnsCount = 0 Then Return

        Dim minPorCol As New Dictionary(Of Integer, Integer) From {
            {0, 100}, {1, 220}, {2, 85}, {3, 90}, {4, 70}, {5, 100}, {6, 65}, {7, 110}, {8, 46}
        }

        Dim fuente As Drawing.Font = If(sgDetalles.Font, Me.Font)
        For col As Integer = 0 To sgDetalles.ColumnsCount - 1
            ' Contenido más largo de la columna (fila 0 = encabezado).
            Dim maxAncho As Integer = 0
            ' Row 0 is the header, so header text also sets a lower bound on the width.
            For fila As Integer = 0 To sgDetalles.RowsCount - 1
                Dim celda As SourceGrid.Cells.ICell = sgDetalles(fila, col)
                If celda Is Nothing Then Continue For
                Dim txt As String = Convert.ToString(celda.Value)
                If String.IsNullOrEmpty(txt) Then Continue For
                Dim w As Integer = TextRenderer.MeasureText(txt, fuente).Width
                If w > maxAncho Then maxAncho = w
            Next

            Dim minW As Integer = 80
            minPorCol.TryGetValue(col, minW)
            ' Techo: ancho máximo de la columna (la descripción admite más).
            ' Piso: el mínimo de la columna.
            Dim techo As Integer = If(col = COL_DESCRIPCION, 460, 190)
            ' +22: padding y separador para que el texto no quede pegado al borde.
            sgDetalles.Columns(col).Width = Math.Min(techo, Math.Max(minW, maxAncho + 22))
        Next

        ' Stretching is turned off so the computed widths are not overwritten to fill the grid.
        sgDetalles.AutoStretchColumnsToFitWidth = False
    End Sub

    Private Sub CrearEncabezadosSourceGridDetalles()
        ' Redim leaves only the header row. Data rows are added by RefrescarSourceGridDetalles.
        ' The ninth column has an empty header.
        sgDetalles.Redim(1, TOTAL_COLUMNAS)
        sgDetalles.FixedRows = 1
        sgDetalles.FixedColumns = 0

        Dim headerView As SourceGrid.Cells.Views.ColumnHeader = SourceGridStyleHelper.ObtenerHeaderView()
        sgDetalles.Rows(0).Height = 28

        Dim headers As String() = {
            "Producto", "Descripción", "Cant. x caja", "Unidades",
            "Unidad", "Precio Unit.", "% IVA", "Total Línea", ""
        }

        For i As Integer = 0 To headers.Length - 1
            Dim headerCell As New SourceGrid.Cells.ColumnHeader(headers(i))
            headerCell.View = headerView
            ' Clicking a header never reorders the rows.
            headerCell.AutomaticSortEnabled = False
            sgDetalles(0, i) = headerCell
        Next

        sgDetalles.Columns(COL_PRODUCTO).Width = 110
        sgDetalles.Columns(COL_DESCRIPCION).Width = 280
        sgDetalles.Columns(COL_CANT_CAJA).Width = 85
        sgDetalles.Columns(COL_CANTIDAD).Width = 90
        sgDetalles.Columns(COL_UNIDAD).Width = 80
        sgDetalles.Columns(COL_PRECIO).Width = 110
        sgDetalles.Columns(COL_IVA).Width = 70
        sgDetalles.Columns(COL_TOTAL).Width = 110
        sgDetalles.Columns(COL_ELIMINAR).Width = 90
    End Sub

#End Region


End Class
