''' <summary>
''' Order-entry form that resolves a customer from the typed document number, numbers a new order
''' from its terminal series, and writes the header to tbl_pedidoh with an insert-or-update on every
''' header save, while line items are listed from tbl_pedidod and edited through the PedidoItem
''' dialog. Transport data has two parts: the chosen vehicle derives the modality and carrier of leg
''' 1 into private fields, and extra legs kept in the in-memory _tramos list are rewritten to
''' tbl_pedido_tramos, with the first one also mirrored into header columns. Schema checks against
''' information_schema are cached in two flags, so transport features switch off when columns or
''' tables are missing. CargaDocumento fills every control from a stored order while _cargando is
''' set, so the TextChanged handlers neither clear the customer nor start a new order. Field checks
''' run before a number is generated (IniciaPedido) and again before each header save
''' (GuardaHeaderPedido).
''' </summary>
Public Class Pedido

    ''' <summary>
    ''' True only while CargaDocumento fills controls; the series and customer TextChanged handlers
    ''' exit early on it, so loading a stored order does not clear the customer or trigger
    ''' IniciaPedido.
    ''' </summary>
    Private _cargando As Boolean = False
    Private LblTransporteInfo As System.Windows.Forms.Label

    ' Estado de la derivación vehículo → transporte/modalidad (tramo 1 del Pedido)
    Private _modalidadDerivada As String = "02"   ' "01" público / "02" privado
    ''' <summary>
    ''' Copied into the header's id_transp_emp only when the derived modality is "01"; with "02" the
    ''' header stores NULL instead.
    ''' </summary>
    Private _idTranspEmpDeriv As Integer = 0      ' empresa del vehículo (solo informativo)
    ''' <summary>
    ''' Upper-cased carrier type from tbl_transp_empresas, set to "P" when the type is blank or
    ''' derivation is unavailable; only "T" and "A" lead to modality "01".
    ''' </summary>
    Private _tipoTranspDeriv As String = "P"
    ''' <summary>
    ''' Shown in LblTransporteInfo for the public modality; when it is empty the label falls back to
    ''' a generic carrier text.
    ''' </summary>
    Private _rsTranspDeriv As String = ""         ' razón social del transportista

    ' Tramos / transbordos del traslado (además del tramo 1).
    Private _tramos As New List(Of Tramo)
    ''' <summary>
    ''' These controls are built in code by ConfigurarTransporteUI, so they stay Nothing until it
    ''' runs; RefrescarTramos and the leg edit and delete handlers check for Nothing before using
    ''' them.
    ''' </summary>
    Private LblTramosTit As System.Windows.Forms.Label
    Private LvTramos As System.Windows.Forms.ListView
    Private BtnTramoAdd As System.Windows.Forms.Button
    Private BtnTramoEdit As System.Windows.Forms.Button
    Private BtnTramoDel As System.Windows.Forms.Button

    ' Flags (de information_schema) para saber qué columnas/tablas están disponibles
    Private _flagDeriv As Integer = -1
    ''' <summary>
    ''' Both flags use -1 for not checked yet, 0 for missing and 1 for present;
    ''' EvaluarEsquemaTransporte fills them once per form instance and never re-queries.
    ''' </summary>
    Private _flagTablaTramos As Integer = -1

    Private Sub TxtRucCliente_GotFocus(sender As Object, e As EventArgs) Handles TxtRucCliente.GotFocus
        ' Records this box as the shared RecControl whenever it receives focus.
        RecControl = TxtRucCliente
    End Sub
    Private Sub TxtRucCliente_KeyDown(sender As Object, e As KeyEventArgs) Handles TxtRucCliente.KeyDown
        ' F1 or F2 opens the Buscar dialog tagged "Cliente" with LastControl pointing at this box;
        ' Enter looks the trimmed text up directly and does nothing when the box is blank.
        If e.KeyCode = Keys.F1 OrElse e.KeyCode = Keys.F2 Then
            LastControl = TxtRucCliente
            Buscar.Tag = "Cliente"
            Buscar.ShowDialog()
        End If
        If e.KeyCode = Keys.Enter Then
            If TxtRucCliente.Text.Trim.Length > 0 Then
                BuscarCliente(TxtRucCliente.Text.Trim)
            End If
        End If
    End Sub
    Private Sub TxtRucCliente_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxtRucCliente.KeyPress
        ' Verificar si la letra ingresada es una letra minúscula
        If Char.IsLower(e.KeyChar) Then
            ' Convertir la letra a mayúscula y asignarla al campo de texto
            TxtRucCliente.SelectedText = Char.ToUpper(e.KeyChar)
            e.Handled = True
        End If
    End Sub
    Private Function ValidaDocumentosVencidos() As Boolean
        ' Counts this customer's receivable rows with estado=9; any count above zero blocks the
        ' order, while a null or non-numeric result parses to 0 and lets it through.
        Dim Bloqueo As Object = Conexion.BuscarDato("SELECT COUNT(id_venta) docsblok FROM tbl_cuentasxcobrarh where estado=9 AND id_cliente='" & SqlTexto(TxtRucCliente.Text) & "'", 0)
        Dim Cuenta As Integer = 0
        Integer.TryParse(If(Bloqueo Is Nothing, "", Bloqueo.ToString()), Cuenta)
        Return Cuenta > 0
    End Function
    Private Function ValidarLimiteCredito() As Boolean
        ' Returns True only when the first row of vw_creditoutilizado for this customer has Estado
        ' exactly "Bloqueado"; no dataset or no row returns False, so customers without credit
        ' data are never blocked here.
        Dim ds = BDTools.CargaDS(String.Format("SELECT * from vw_creditoutilizado WHERE id_cliente='{0}'", SqlTexto(TxtRucCliente.Text)))
        If ds Is Nothing OrElse ds.Tables.Count = 0 OrElse ds.Tables(0).Rows.Count = 0 Then
            ds?.Dispose()
            Return False
        End If
        Dim bloqueo As Boolean = (ds.Tables(0).Rows(0)("Estado").ToString() = "Bloqueado")
        ds.Dispose()
        Return bloqueo
    End Function
    Private Sub TxtRucCliente_TextChanged(sender As Object, e As EventArgs) Handles TxtRucCliente.TextChanged
        ' Only an emptied box clears the customer display; partial edits leave the previously
        ' loaded customer shown until Enter or an autocomplete pick reloads it.
        If _cargando Then Exit Sub
        If TxtRucCliente.Text.Trim.Length = 0 Then
            LimpiarCliente()
        End If
    End Sub
    Private Sub LimpiarCliente()
        ' Resets the customer display: both labels blanked and greyed, payment condition and price
        ' list set to value 0, vendor cleared, and the address-lookup button disabled until an
        ' 11-character document is loaded.
        LblRs.Text = ""
        LblRs.BackColor = Color.LightGray
        LblRs.ForeColor = Color.DimGray

        LblDir.BackColor = Color.LightGray
        LblDir.ForeColor = Color.DimGray
        LblDir.Text = ""

        DtCondPago.SelectedValue = 0
        dtlistaprec.SelectedValue = 0
        CargarVendedor("")

        btnSunatDir.Enabled = False
    End Sub
    ''' <summary>
    ''' Requires exactly one tbl_clientes match. On a match it rebinds the address autocomplete to
    ''' this customer, prefills the address when only one exists, runs the blocking checks while the
    ''' box is editable, fills labels and combos, may switch the document type to Factura, and
    ''' finally calls IniciaPedido to number and save the order.
    ''' </summary>
    Private Sub BuscarCliente(ruc As String)
        ' Buscar si el cliente existe. Si existe, completamos con los datos almacenados.
        Dim rucSql As String = SqlTexto(ruc)
        Dim ds = BDTools.CargaDS(String.Format(
            "SELECT Nombre, Direccion, id_condpago, id_listaprecios, id_tipdoc, id_ubigeo " &
            "FROM tbl_clientes WHERE ruc='{0}'", rucSql))

        ' Duplicate ruc rows fall into the Else branch like an unknown code, but there only a
        ' clean zero-row result shows the warning.
        If ds IsNot Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count = 1 Then
            ' Clearing first means an early exit from the blocking checks below leaves blank
            ' labels, which GuardaHeaderPedido and ValidarCamposPedido then reject because LblRs
            ' is empty.
            LimpiarCliente()

            ' Configurar el autocomplete para que filtre por el cliente seleccionado
            ConfigurarAutoComplete(TxtDir, Nothing, "vw_cliedirecciones_zona", "Descripcion",
                                   {"id_direccion", "Direccion"}, Nothing, Nothing,
                                   $"id_cliente='{rucSql}'", 1, False, True)

            ' Limpiar el textbox sin disparar consultas
            EstablecerTextoSilencioso(TxtDir, "", Nothing)

            ' Si solo hay una dirección, poblarla automática
            TxtDir.Tag = Nothing

            ' Only addresses with id_direccion >= 0 are counted. With exactly one, its id goes
            ' into TxtDir.Tag, which EjecutarUpsertCabecera saves as dirEntrega, and its "tipo -
            ' direccion" text into the box; with two or more the Tag stays Nothing and the header
            ' saves NULL until the user picks one.
            Dim dsDirWhere As System.Data.DataSet = BDTools.CargaDS(
                "SELECT id_direccion, CONCAT(tipo, ' - ', direccion) AS dir FROM vw_cliedirecciones_zona " &
                $"WHERE id_cliente='{rucSql}' AND id_direccion >= 0")

            If dsDirWhere IsNot Nothing AndAlso dsDirWhere.Tables.Count > 0 AndAlso dsDirWhere.Tables(0).Rows.Count = 1 Then
                TxtDir.Tag = dsDirWhere.Tables(0).Rows(0)("id_direccion").ToString()
                EstablecerTextoSilencioso(TxtDir, dsDirWhere.Tables(0).Rows(0)("dir").ToString(), Nothing)
            End If
            dsDirWhere?.Dispose()

            ' The blocking checks run only while the customer box is enabled. The credit-limit
            ' exit keeps the typed code, whereas the overdue-documents exit also blanks the box.
            If TxtRucCliente.Enabled Then
                If ValidarLimiteCredito() Then
                    MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Cliente bloqueado: Cliente ha alcanzado el límite de crédito.", MessageBoxEffects.MessageType.ErrorType)
                    Exit Sub
                End If
                If ValidaDocumentosVencidos() Then
                    EstablecerTextoSilencioso(TxtRucCliente, "", Nothing)
                    MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "El cliente tiene bloqueo por documentos vencidos. Abone o contacte a su administrador. Mientras tanto, no se podrá hacer pedidos para este cliente.", MessageBoxEffects.MessageType.ErrorType)
                    Exit Sub
                End If
            End If

            Dim row = ds.Tables(0).Rows(0)
            ' The address label becomes "Direccion, Distrito - Provincia - Region - Pais", e.g.
            ' "Av. Sol 120" with its ubigeo parts gives "Av. Sol 120, D - P - R - C".
            Dim Ubigeo As String = BuscarDato($"SELECT CONCAT(Distrito, ' - ', Provincia, ' - ', Region, ' - ', Pais) Ubigeo FROM vw_ubigeo WHERE id='{SqlTexto(row("id_ubigeo").ToString())}'", 0)

            TxtRucCliente.Tag = row("id_tipdoc").ToString()
            LblRs.Text = row("Nombre").ToString()
            LblRs.BackColor = Color.Yellow
            LblRs.ForeColor = Color.Black
            LblDir.BackColor = Color.Yellow
            LblDir.ForeColor = Color.Black
            LblDir.Text = $"{row("Direccion")}, {Ubigeo}"
            ' Address lookup is offered only for 11-character documents, matching
            ' btnSunatDir_Click, which also queries only at that length.
            btnSunatDir.Enabled = ruc.Length = 11

            DtCondPago.SelectedValue = row("id_condpago")
            ' A stored price list of "1" is replaced by the default from tbl_default id=1 (Val
            ' then CInt, so a non-numeric default becomes 0); any other list id is used as stored,
            ' e.g. customer list 1 with default "4" selects list 4.
            dtlistaprec.SelectedValue = If(row("id_listaprecios").ToString = "1", CInt(Val(BuscarDato("SELECT dato FROM tbl_default WHERE id=1", 0))), row("id_listaprecios"))

            ' Cargar vendedor asignado al cliente en TBL_CLIVEN
            CargarVendedor(BuscarDato($"SELECT IFNULL((SELECT ID_VENDEDOR FROM TBL_CLIVEN WHERE RUC='{rucSql}'),'')", 0))

            ' Validacion facturación electrónica
            If DocumentoEmis.EsRucContribuyente(ruc) Then
                ' For customers with a contributor RUC, an unset type or "03" is switched to "01";
                ' any other preset type is kept. The empty Catch means a failed lookup simply
                ' leaves the current type.
                Dim TipComp As String = IdTipDoc()
                If String.IsNullOrEmpty(TipComp) OrElse TipComp = "03" Then
                    ' Si por defecto las búsquedas de cliente con RUC se establecen como factura
                    Try
                        Dim TipoFacturaDesc As String = BuscarDato("SELECT descripcion FROM tbl_tipcomp WHERE id='01' LIMIT 1", 0)
                        If Not String.IsNullOrWhiteSpace(TipoFacturaDesc) Then
                            EstablecerTextoSilencioso(CboTipDoc, TipoFacturaDesc, "01")
                            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Cliente con RUC: se cambió el tipo a Factura automáticamente.",
                                           MessageBoxEffects.MessageType.Warning)
                        End If
                    Catch
                    End Try
                End If
            End If

            ' IniciaPedido validates, numbers and saves the header; CmdNuevo is enabled afterwards
            ' whether or not that succeeded.
            IniciaPedido()
            CmdNuevo.Enabled = True
        Else
            LimpiarCliente()
            ' A null dataset, i.e. a failed query, clears the display without any message.
            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count = 0 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"No se encontró ningún cliente con el código '{ruc}'. Verifique el número o use F1 para buscar.",
                               MessageBoxEffects.MessageType.Warning)
            End If
        End If
        ds?.Dispose()
    End Sub

    Private Sub CmdNuevo_Click(sender As Object, e As EventArgs) Handles CmdNuevo.Click
        NuevoItem()
    End Sub
    Private Sub PrepararCuadroItemNuevo()
        ' Tag and caption of the shared PedidoItem dialog select new-item mode; Editar sets
        ' "Editar" and "Modificar" on the same dialog, so every entry point must set both before
        ' ShowDialog.
        PedidoItem.Tag = "Nuevo"
        PedidoItem.CmdAceptar.Text = "Guardar"
    End Sub


    Private Sub NuevoItem()
        ' The header is validated and saved before adding an item so detail rows have a
        ' tbl_pedidoh row for SqlDetallePedido to join; the warehouse is then locked, Bonifica set
        ' to "P" and the list reloaded before the dialog opens.
        PrepararCuadroItemNuevo()
        If GuardaHeaderPedido() Then
            DtAlm.Enabled = False
            Conexion.Bonifica = "P"
            Cargar()
            PedidoItem.ShowDialog()
        End If
    End Sub
    Private Sub Pedido_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Recuperar la descripción del terminal si el formulario se abrió con una serie valida desde Main
        If Not String.IsNullOrWhiteSpace(TxtSerie.Text) AndAlso String.IsNullOrWhiteSpace(LblDescripcionSerie.Text) Then
            Dim descripcion = BuscarDato($"SELECT Descripcion FROM tbl_terminales WHERE Id={SafeIntStr(TxtSerie.Text)}", 0)
            LblDescripcionSerie.Text = If(descripcion IsNot Nothing, descripcion, "")
            LblDescripcionSerie.BackColor = If(String.IsNullOrWhiteSpace(LblDescripcionSerie.Text), Color.LightGray, Color.Yellow)
            LblDescripcionSerie.ForeColor = If(String.IsNullOrWhiteSpace(LblDescripcionSerie.Text), Color.DimGray, Color.Black)
        End If
        TxtSerie.Focus()
        TxtComEntrega_TextChanged(Nothing, Nothing)
    End Sub
    Private Sub Pedido_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Insert adds an item only while CmdNuevo is enabled; F2 opens the customer search from
        ' anywhere in the form.
        If e.KeyCode = Keys.Insert And CmdNuevo.Enabled = True Then
            NuevoItem()
        End If
        If e.KeyCode = Keys.F2 Then
            LastControl = TxtRucCliente
            Buscar.Tag = "Cliente"
            Buscar.ShowDialog()
        End If
    End Sub

    ' ---------- UI de transporte: vehículo deriva modalidad; tramos listados debajo ----------
    Private Sub ConfigurarTransporteUI()
        ' LblTransporteInfo doubles as the already-built marker, so repeated CargarCombos calls
        ' from Load and from each CargaDocumento add these controls to TabPage2 only once.
        If LblTransporteInfo IsNot Nothing Then Exit Sub
        If TabPage2 Is Nothing Then Exit Sub

        ' Enlace visual vehículo → modalidad (solo en el tramo 1)
        Dim lblLink As New Label() With {
            .Text = "Modalidad (tramo 1):",
            .AutoSize = True,
            .Location = New Point(650, 35)
        }
        ' Controls use fixed pixel positions beside the designer controls on TabPage2; moving
        ' those designer controls needs matching coordinates here.
        LblTransporteInfo = New Label() With {
            .AutoSize = False,
            .Location = New Point(800, 31),
            .Size = New Size(300, 22),
            .TextAlign = ContentAlignment.MiddleLeft,
            .Font = New Font("Segoe UI Semibold", 8.5!, FontStyle.Bold),
            .Name = "LblTransporteInfo",
            .Text = "Elige un vehículo para definir la modalidad."
        }
        TabPage2.Controls.Add(lblLink)
        TabPage2.Controls.Add(LblTransporteInfo)

        ' Grilla de Tramos / transbordos (tramo 1 = el del vehículo · tramos siguientes = transbordos)
        LblTramosTit = New Label() With {
            .Text = "Tramos / transbordos (además del tramo 1):",
            .AutoSize = True,
            .Location = New Point(151, 165),
            .Font = New Font("Segoe UI", 9.0!, FontStyle.Bold)
        }
        ' Single-select, full-row list whose row index is used directly as the index into _tramos
        ' by the edit and delete handlers, so rows must always be built in list order.
        LvTramos = New ListView() With {
            .Location = New Point(151, 185),
            .Size = New Size(830, 232),
            .View = View.Details,
            .FullRowSelect = True,
            .GridLines = True,
            .HideSelection = False,
            .MultiSelect = False,
            .Name = "LvTramos"
        }
        ' Column order matches the SubItems added in RefrescarTramos: number, modality,
        ' responsible, plate, driver, route.
        LvTramos.Columns.Add("#", 30)
        LvTramos.Columns.Add("Modalidad", 90)
        LvTramos.Columns.Add("Responsable", 240)
        LvTramos.Columns.Add("Placa", 70)
        LvTramos.Columns.Add("Chofer", 150)
        LvTramos.Columns.Add("Partida → Llegada", 240)

        BtnTramoAdd = New Button() With {.Text = "➕ Agregar", .Location = New Point(991, 185), .Size = New Size(120, 28), .Name = "BtnTramoAdd"}
        BtnTramoEdit = New Button() With {.Text = "✏️ Editar", .Location = New Point(991, 219), .Size = New Size(120, 28), .Name = "BtnTramoEdit"}
        BtnTramoDel = New Button() With {.Text = "🗑️ Eliminar", .Location = New Point(991, 253), .Size = New Size(120, 28), .Name = "BtnTramoDel"}

        TabPage2.Controls.Add(LblTramosTit)
        TabPage2.Controls.Add(LvTramos)
        TabPage2.Controls.Add(BtnTramoAdd)
        TabPage2.Controls.Add(BtnTramoEdit)
        TabPage2.Controls.Add(BtnTramoDel)

        ' Handlers are attached once here because this method exits early on later calls;
        ' double-click shares the edit handler.
        AddHandler BtnTramoAdd.Click, AddressOf TramoAgregar_Click
        AddHandler BtnTramoEdit.Click, AddressOf TramoEditar_Click
        AddHandler BtnTramoDel.Click, AddressOf TramoEliminar_Click
        AddHandler LvTramos.DoubleClick, AddressOf TramoEditar_Click
        ' Deshabilitar los botones de tramos si la tabla no existe
        Dim esquemaOk As Boolean = TablaTramosDisponible()
        BtnTramoAdd.Enabled = esquemaOk
        BtnTramoEdit.Enabled = esquemaOk
        BtnTramoDel.Enabled = esquemaOk
        If Not esquemaOk Then LblTramosTit.Text = "Tramos / transbordos (actualiza el esquema para habilitar)"

        ' Initial fill, using whatever derivation state and legs already exist when the UI is
        ' first built.
        ActualizarInfoTransporte()
        RefrescarTramos()
    End Sub

    Private Sub EvaluarEsquemaTransporte()
        ' Runs one query with three information_schema counts and caches the result. Flags drop to
        ' 0 before querying, so a failed query is not retried and the form behaves as if both
        ' features were missing. Derivation needs tbl_movilidades.id_transp_emp and
        ' tbl_transp_empresas.tipo; the legs table is judged only by its ruc_transp column.
        If _flagDeriv >= 0 Then Exit Sub
        _flagDeriv = 0 : _flagTablaTramos = 0
        Try
            Dim ds As DataSet = BDTools.CargaDS(
                "SELECT (SELECT COUNT(*) FROM information_schema.COLUMNS " &
                "WHERE TABLE_SCHEMA=DATABASE() AND TABLE_NAME='tbl_movilidades' AND COLUMN_NAME='id_transp_emp') AS c1, " &
                "(SELECT COUNT(*) FROM information_schema.COLUMNS " &
                "WHERE TABLE_SCHEMA=DATABASE() AND TABLE_NAME='tbl_transp_empresas' AND COLUMN_NAME='tipo') AS c2, " &
                "(SELECT COUNT(*) FROM information_schema.COLUMNS " &
                "WHERE TABLE_SCHEMA=DATABASE() AND TABLE_NAME='tbl_pedido_tramos' AND COLUMN_NAME='ruc_transp') AS c3")
            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count = 1 Then
                Dim r = ds.Tables(0).Rows(0)
                ' A count of "1" means the column exists in the current database.
                If r("c1").ToString() = "1" AndAlso r("c2").ToString() = "1" Then _flagDeriv = 1
                If r("c3").ToString() = "1" Then _flagTablaTramos = 1
            End If
        Catch
        End Try
    End Sub

    Private Function DerivacionDisponible() As Boolean
        EvaluarEsquemaTransporte()
        Return _flagDeriv = 1
    End Function

    Private Function TablaTramosDisponible() As Boolean
        EvaluarEsquemaTransporte()
        Return _flagTablaTramos = 1
    End Function

    Private Function ModalidadSeleccionada() As String
        ' Returns the cached derived value without re-deriving; call DerivarTransporteDeVehiculo
        ' first if the vehicle may have changed.
        Return _modalidadDerivada
    End Function

    Private Sub DerivarTransporteDeVehiculo()
        ' Default
        _modalidadDerivada = "02"
        _idTranspEmpDeriv = 0
        _tipoTranspDeriv = "P"
        _rsTranspDeriv = ""

        If Not DerivacionDisponible() Then
            ActualizarInfoTransporte()
            Exit Sub
        End If

        Dim idMov As Integer = 0
        ' A missing or non-numeric Tag leaves idMov at 0, which skips the query and keeps the
        ' private defaults.
        If TxtCamion IsNot Nothing AndAlso TxtCamion.Tag IsNot Nothing Then Integer.TryParse(TxtCamion.Tag.ToString(), idMov)

        If idMov > 0 Then
            Try
                Dim ds As DataSet = BDTools.CargaDS(
                    "SELECT m.id_transp_emp AS ite, COALESCE(t.tipo,'') AS tipo, COALESCE(t.RazonSocial,'') AS rs " &
                    "FROM tbl_movilidades m LEFT JOIN tbl_transp_empresas t ON t.id=m.id_transp_emp " &
                    "WHERE m.id=" & idMov & " LIMIT 1")
                If ds IsNot Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count = 1 Then
                    Dim r = ds.Tables(0).Rows(0)
                    ' The carrier id is taken only when present and non-empty; a non-numeric value
                    ' leaves it at 0.
                    If Not IsDBNull(r("ite")) AndAlso r("ite").ToString() <> "" Then
                        Integer.TryParse(r("ite").ToString(), _idTranspEmpDeriv)
                    End If
                    Dim tipoTexto = r("tipo").ToString().Trim().ToUpper()
                    _tipoTranspDeriv = If(tipoTexto = "", "P", tipoTexto)
                    _rsTranspDeriv = r("rs").ToString()
                    ' Tipo T o A = Público (01); cualquier otro = Privado (02)
                    _modalidadDerivada = If(tipoTexto = "T" OrElse tipoTexto = "A", "01", "02")
                End If
            Catch
            End Try
        End If

        ActualizarInfoTransporte()
    End Sub

    Private Sub AutocompletarChoferDeVehiculo()
        ' Si el vehículo tiene un chofer asignado, completar el chofer
        Dim idMov As Integer = 0
        If TxtCamion IsNot Nothing AndAlso TxtCamion.Tag IsNot Nothing Then Integer.TryParse(TxtCamion.Tag.ToString(), idMov)
        If idMov <= 0 Then Exit Sub
        Try
            Dim choferId As String = Conexion.BuscarDato("SELECT IFNULL(id_chofer,0) FROM tbl_movilidades WHERE id=" & idMov & " LIMIT 1", 0)
            If Not String.IsNullOrWhiteSpace(choferId) AndAlso choferId <> "0" Then
                CargarValorAutoComplete(TxtChofer, choferId, "SELECT Nombres FROM tbl_transportistas WHERE id=")
            End If
        Catch
        End Try
    End Sub

    Private Sub ActualizarInfoTransporte()
        ' Does nothing until ConfigurarTransporteUI has created the label; without a vehicle it
        ' shows a neutral hint, otherwise it reflects the last derived modality.
        If LblTransporteInfo Is Nothing Then Exit Sub
        Dim idMov As Integer = 0
        If TxtCamion IsNot Nothing AndAlso TxtCamion.Tag IsNot Nothing Then Integer.TryParse(TxtCamion.Tag.ToString(), idMov)
        If idMov <= 0 Then
            LblTransporteInfo.Text = "Elige un vehículo para definir la modalidad."
            LblTransporteInfo.BackColor = Color.FromArgb(245, 245, 245)
            LblTransporteInfo.ForeColor = Color.DimGray
            Exit Sub
        End If
        If _modalidadDerivada = "01" Then
            LblTransporteInfo.Text = "🚚 Público (01) · " & If(_rsTranspDeriv <> "", _rsTranspDeriv, "transportista del vehículo")
            LblTransporteInfo.BackColor = Color.FromArgb(255, 244, 220)
            LblTransporteInfo.ForeColor = Color.FromArgb(133, 79, 11)
        Else
            LblTransporteInfo.Text = "🏠 Privado (02) · vehículo propio"
            LblTransporteInfo.BackColor = Color.FromArgb(225, 245, 238)
            LblTransporteInfo.ForeColor = Color.FromArgb(15, 110, 86)
        End If
    End Sub

    Private Sub RefrescarTramos()
        ' Rebuilds the list from _tramos. Numbering starts at 2 because leg 1 is the header's own
        ' vehicle: i begins at 1 and is incremented before use, so the first extra leg shows "2",
        ' matching orden in GuardarTramos. Route text is "A → B" with both points, "→ B" with only
        ' arrival and "A" with only departure.
        If LvTramos Is Nothing Then Exit Sub
        LvTramos.BeginUpdate()
        LvTramos.Items.Clear()
        Dim i = 1
        For Each t In _tramos
            i += 1
            Dim p = (If(t.PuntoPartida, "")).Trim()
            Dim l = (If(t.PuntoLlegada, "")).Trim()
            Dim ruta = p
            If l.Length > 0 Then
                ruta = If(p.Length > 0, p & " → " & l, "→ " & l)
            End If
            Dim it As New ListViewItem(i.ToString())
            it.SubItems.Add(t.ModalidadTexto())
            it.SubItems.Add(t.ResponsableTexto())
            it.SubItems.Add(If(t.Placa, ""))
            it.SubItems.Add(If(t.ChoferNombre, ""))
            it.SubItems.Add(ruta)
            LvTramos.Items.Add(it)
        Next
        LvTramos.EndUpdate()
    End Sub

    Private Sub TramoAgregar_Click(sender As Object, e As EventArgs)
        ' The result is appended only on OK with a non-null Resultado, and Using disposes the
        ' dialog; the change lives in memory until the next header save calls GuardarTramos.
        Using dlg As New RalraLio.TramoEditor()
            If dlg.ShowDialog(Me) = DialogResult.OK AndAlso dlg.Resultado IsNot Nothing Then
                _tramos.Add(dlg.Resultado)
                RefrescarTramos()
            End If
        End Using
    End Sub

    Private Sub TramoEditar_Click(sender As Object, e As EventArgs)
        ' The range check guards against a list row with no matching _tramos element; on OK the
        ' whole element is replaced by the dialog's result.
        If LvTramos Is Nothing OrElse LvTramos.SelectedItems.Count = 0 Then Exit Sub
        Dim idx As Integer = LvTramos.SelectedItems(0).Index
        If idx < 0 OrElse idx >= _tramos.Count Then Exit Sub
        Using dlg As New RalraLio.TramoEditor()
            dlg.CargarTramo(_tramos(idx))
            If dlg.ShowDialog(Me) = DialogResult.OK AndAlso dlg.Resultado IsNot Nothing Then
                _tramos(idx) = dlg.Resultado
                RefrescarTramos()
            End If
        End Using
    End Sub

    Private Sub TramoEliminar_Click(sender As Object, e As EventArgs)
        ' After confirmation the leg is removed only from memory; the database rows are rewritten
        ' on the next header save.
        If LvTramos Is Nothing OrElse LvTramos.SelectedItems.Count = 0 Then Exit Sub
        Dim idx As Integer = LvTramos.SelectedItems(0).Index
        If idx < 0 OrElse idx >= _tramos.Count Then Exit Sub
        If MessageBox.Show("¿Eliminar este tramo?", "Tramos", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
        _tramos.RemoveAt(idx)
        RefrescarTramos()
    End Sub

    Private Sub CargarCombos()
        ' Loads header combos and autocomplete sources, then builds the transport UI. It runs from
        ' Load for a blank customer and again from every CargaDocumento, so everything configured
        ' here must tolerate repeated calls.
        Conexion.Cargar_Combo(DtCondPago, "Select id, Descripcion from tbl_condpago where estado=1")
        ConfigurarAutoComplete(DtAlm, Nothing, "tbl_almacenes", "Descripcion",
         {"id", "Descripcion"}, Nothing, Nothing, "estado=1", 1, False, True)

        ConfigurarAutoComplete(CboTipDoc, Nothing, "tbl_tipcomp", "Descripcion",
                              {"id", "Descripcion"}, Nothing, Nothing, "facturacion=2", 1, False, True)

        ConfigurarAutoComplete(dtvendedor, Nothing, "tbl_vendedores", "Nombres",
                               {"id", "Nombres"}, Nothing, Nothing,
                               "estado=1 ORDER BY Nombres", 1, False, True)

        ' 4. Listas de precios
        Conexion.Cargar_Combo(dtlistaprec, "Select id, Descripcion from tbl_listapreciosh where estado=1")

        ' 5. Monedas
        Conexion.Cargar_Combo(dtmoneda, "Select id, Descripcion from tbl_monedas where estado=1")

        ' 6. Movilidad y Transportista (Logística)
        ConfigurarAutoComplete(TxtCamion, Nothing, "tbl_movilidades", "Descripcion",
                               {"id", "Placa"}, Nothing, Nothing, "estado=1", 1, False, True)
        ' Vehicle and driver boxes keep the selected id for EjecutarUpsertCabecera, which reads
        ' them back from their Tag.
        ConfigurarAutoComplete(TxtChofer, Nothing, "tbl_transportistas", "Descripcion",
                       {"id", "Nombres"}, Nothing, Nothing, "estado=1", 1, False, True)

        ConfigurarTransporteUI()
    End Sub
    Private Sub Pedido_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' 2. Configuración UI rápida
        LstDetalle.Dock = DockStyle.Fill

        ' 2b. Botones de flujo documentario (🔗 Ver flujo + 📄 Replicar pedido)
        AgregarBotonFlujoPedido()
        AgregarBotonReplicarPedido()

        ' 3. Carga inicial pesada (SOLO EN LOAD)
        If TxtRucCliente.Text.Trim.Length = 0 Then
            Bloqueos(False)
            CargarCombos()
            CargarTipDoc("")
            CargarVendedor("")
            CargarAlmacen("")
        End If

        ' 7. AutoComplete del Cliente y Serie
        ConfigurarAutoComplete(TxtRucCliente, LblRs,
                               "tbl_clientes", "Nombre",
                               {"ruc", "Nombre"},
                               Nothing, Nothing, "estado=1", 3, False, False)

        'Selector de serie
        ConfigurarAutoComplete(TxtSerie, LblDescripcionSerie,
                               "tbl_terminales", "Descripcion",
                               {"Id", "Descripcion"},
                               Nothing, Nothing, "Estado=1 and tipdoc='PD'", 4, False, False)

        ' Suscribir el evento para manejar selecciones
        AddHandler ItemSeleccionado, AddressOf AutoComplete_ItemSeleccionado

        ' Tooltip sobre el tipo de pedido (CboTipDoc)
        InicializarTooltipTipoPedido()

        ' Recuperar la descripción del terminal
        If Not String.IsNullOrWhiteSpace(TxtSerie.Text) Then
            ' Same description fill as in Pedido_Shown, here without checking whether the label
            ' already has text.
            Dim descripcion = BuscarDato($"SELECT Descripcion FROM tbl_terminales WHERE Id={SafeIntStr(TxtSerie.Text)}", 0)
            LblDescripcionSerie.Text = If(descripcion IsNot Nothing, descripcion, "")
            LblDescripcionSerie.BackColor = If(String.IsNullOrWhiteSpace(LblDescripcionSerie.Text), Color.LightGray, Color.Yellow)
            LblDescripcionSerie.ForeColor = If(String.IsNullOrWhiteSpace(LblDescripcionSerie.Text), Color.DimGray, Color.Black)
        End If
    End Sub
    Public Sub Cargar()
        ' Fills LstDetalle from SqlDetallePedido, with the extra margin columns for managers. When
        ' items exist it enables item commands and recomputes totals; with none, buttons and
        ' totals are left unchanged.
        ModListview.ListViewLS(LstDetalle, SqlDetallePedido(Edocument.AcesoGerente()), False, "", 0, -1)
        If LstDetalle.Items.Count > 0 Then
            Bloqueos(True)
            Totaliza()
        End If
    End Sub

    Private Function SqlDetallePedido(esGerente As Boolean) As String
        ' Builds the detail query for the current series and number; non-numeric values become 0
        ' through SafeIntStr, giving an empty list. The margin table is LEFT JOINed, so items
        ' without margin rows still appear. Column order matters: Editar reads SubItems 1, 2, 4
        ' and 10 (quantity, article, price, Flag) and EliminarItem uses the Item text and SubItem
        ' 2.
        Dim Desde = "FROM (((tbl_pedidod v INNER JOIN tbl_pedidoh h ON v.id_terminal=h.id_terminal AND v.id_venta=h.id_venta) " &
                    "INNER JOIN tbl_articulos a ON id_articulo=id) " &
                    "LEFT JOIN tbl_pedidomargen m ON v.id_terminal=m.id_terminal AND v.id_venta=m.id_venta AND v.Secuencia=m.seq) " &
                    $"WHERE v.id_terminal={SafeIntStr(TxtSerie.Text)} AND v.id_venta={SafeIntStr(TxtNumero.Text)} ORDER BY secuencia"
        Dim Basico = "SELECT v.Secuencia Item, FORMAT(v.cantidad,2) Cantidad, id_Articulo, Descripcion, " &
                     "v.Precio Precio, v.Subtotal, CONCAT(FORMAT(v.Porc_Descuento,2),'%') F_Dcto, " &
                     "FORMAT((v.descuentos*-1),2) Dcto, v.Impuestos, FORMAT(v.Venta,2) Total, " &
                     "Flag, Compromiso RP, CASE WHEN inventario=1 THEN 'SI' ELSE 'NO' END CI, " &
                     "CAST(Last_Price(id_Articulo, id_cliente) AS DECIMAL(20,5)) Ultimo_Precio"
        ' Managers get price without tax, cost, margin and margin percentage; both variants end
        ' with the constant column X.
        If esGerente Then
            Return Basico &
                   ", m.precio Pre_s_IGV, m.costo Costo, m.Margen Utilidad, " &
                   "CAST(CONCAT(ROUND((m.Factor*100),2),'%') AS CHAR(20)) Por_Util, 'X' X " & Desde
        Else
            Return Basico & ", 'X' X " & Desde
        End If
    End Function
    Public Sub Totaliza()
        Dim Gerente = Edocument.AcesoGerente()
        ' Managers read vw_regpedidorenta with margin and factor, others vw_regpedido. Exactly one
        ' row fills the totals with two decimals; any other outcome zeroes every total and calls
        ' Bloqueos(False) but re-enables CmdNuevo so items can still be added.
        Dim Sql As String = If(Gerente,
            $"SELECT SubTotal, Impuestos, Descuentos, Total, Estado, IFNULL(Margen,0) Margen, Factor FROM vw_regpedidorenta WHERE serie={SafeIntStr(TxtSerie.Text)} AND pedido={SafeIntStr(TxtNumero.Text)}",
            $"SELECT SubTotal, Impuestos, Descuentos, Total, Estado FROM vw_regpedido WHERE serie={SafeIntStr(TxtSerie.Text)} AND pedido={SafeIntStr(TxtNumero.Text)}")
        Dim Datos = BDTools.CargaDS(Sql)
        If Datos IsNot Nothing AndAlso Datos.Tables.Count > 0 AndAlso Datos.Tables(0).Rows.Count = 1 Then
            Dim Reg = Datos.Tables(0).Rows(0)
            LblSub.Text = FormatNumber(CDbl(Reg.Item("SubTotal").ToString), 2)
            LblIgv.Text = FormatNumber(CDbl(Reg.Item("Impuestos").ToString), 2)
            LblDesc.Text = FormatNumber(CDbl(Reg.Item("Descuentos").ToString), 2)
            LblTotal.Text = FormatNumber(CDbl(Reg.Item("Total").ToString), 2)
            If Gerente Then
                LblUtilidad.Text = FormatNumber(CDbl(Reg.Item("Margen").ToString), 2)
                ' The factor is shown as stored, without number formatting.
                LblFactor.Text = Reg.Item("Factor").ToString
            Else
                LblUtilidad.Text = "0,00"
                LblFactor.Text = "0"
            End If
        Else
            LblSub.Text = FormatNumber(0, 2)
            LblIgv.Text = FormatNumber(0, 2)
            LblDesc.Text = FormatNumber(0, 2)
            LblTotal.Text = FormatNumber(0, 2)
            LblUtilidad.Text = FormatNumber(0, 2)
            LblFactor.Text = ""
            Bloqueos(False)
            CmdNuevo.Enabled = True
        End If
        Datos?.Dispose()
    End Sub
    Private Sub Bloqueos(Opcion As Boolean)
        ' Toggles all item-level commands together, CmdNuevo included, so callers that need
        ' CmdNuevo enabled set it again afterwards.
        CmdNuevo.Enabled = Opcion
        btnAddCliente.Enabled = Opcion
        CmdBonificar.Enabled = Opcion
        CmdModificarItem.Enabled = Opcion
        CmdEliminaritem.Enabled = Opcion
        CmdDescuento.Enabled = Opcion
    End Sub
    Private Sub CmdBonificar_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles CmdBonificar.MenuItemActivated
        ' A bonus item sets Bonifica to "B" and opens the item dialog in new-item mode, without
        ' saving the header first as NuevoItem does.
        Conexion.Bonifica = "B"
        PrepararCuadroItemNuevo()
        PedidoItem.ShowDialog()
    End Sub

    Private Sub LstDetalle_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles LstDetalle.MouseDoubleClick
        Editar()
    End Sub

    Private Sub Editar()
        ' Requires a selected line and an enabled CboTipDoc. The dialog receives available stock
        ' plus the line's current quantity as its ceiling, so the existing quantity still counts
        ' when re-editing: stock 5 and a line of 3 give 8.
        If LstDetalle.SelectedItems.Count = 0 Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Seleccione un item para modificar.", MessageBoxEffects.MessageType.ErrorType)
            Exit Sub
        End If
        If Not CboTipDoc.Enabled Then
            ' Valida si el tipo de documento permite editar
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No es posible realizar adiciones o modificaciones en este pedido.", MessageBoxEffects.MessageType.ErrorType)
            Exit Sub
        End If
        PedidoItem.Tag = "Editar"
        PedidoItem.CmdAceptar.Text = "Modificar"
        PedidoItem.LblPrecio.Enabled = True
        ' The article code is escaped only for the stock query; the dialog receives the raw list
        ' text.
        Dim art = SqlTexto(LstDetalle.SelectedItems(0).SubItems(2).Text)
        Dim almId As Integer = 0
        ' A missing warehouse Tag leaves id 0, and IFNULL then returns 0 stock rather than no
        ' value.
        If DtAlm.Tag IsNot Nothing Then Integer.TryParse(DtAlm.Tag.ToString(), almId)
        Dim stock As Double = 0
        Double.TryParse(BuscarDato(
            $"SELECT IFNULL((SELECT Stock_Dispo FROM tbl_stock WHERE id_almacen={almId} AND id_articulo='{art}'),0)", 0), stock)
        Dim cant As Double = 0
        Double.TryParse(LstDetalle.SelectedItems(0).SubItems(1).Text, cant)
        Dim stockAComparar As String = (stock + cant).ToString()
        PedidoItem.CargarParaEdicion(LstDetalle.SelectedItems(0).SubItems(2).Text, LstDetalle.SelectedItems(0).SubItems(1).Text, LstDetalle.SelectedItems(0).SubItems(4).Text, LstDetalle.SelectedItems(0).SubItems(10).Text, stockAComparar)
        PedidoItem.ShowDialog()
    End Sub
    Public Sub CargaDocumento(Terminal As Integer, Documento As Integer)
        ' 4. Cargar combos antes de cargar el documento
        CargarCombos()
        ' Set only after CargarCombos and cleared after the whole fill, so the series and customer
        ' TextChanged handlers skip IniciaPedido and LimpiarCliente while values are written.
        _cargando = True
        Dim Query = BDTools.CargaDS("select tipdoc,id_terminal,id_venta,FechaDespacho,id_Cliente,id_almacen,Id_CondPago,SubTotal,Descuentos,Impuestos,Venta,estado,Cliente,id_vendedor,id_moneda,id_listaprecios,Comentarios,FechaPartida,dirEntrega,Tramo2,id_chofer,id_camion,OC,modalidad_traslado,id_transp_emp,transbordo,id_transp_emp2,agencia_direccion,recoge_nombre,recoge_doc,recoge_telefono from tbl_pedidoh where id_terminal=" & Terminal & " and id_venta=" & Documento & " ")
        If Query IsNot Nothing AndAlso Query.Tables.Count > 0 AndAlso Query.Tables(0).Rows.Count = 1 Then
            Dim Dato = Query.Tables(0).Rows(0)
            CargarTipDoc(Dato("tipdoc").ToString())
            EstablecerTextoSilencioso(TxtSerie, Dato("id_terminal").ToString(), Nothing)
            TxtNumero.Text = Dato("id_venta").ToString()

            ' Recuperar la descripción del terminal
            LblDescripcionSerie.Text = BuscarDato($"SELECT Descripcion FROM tbl_terminales WHERE Id={SafeIntStr(TxtSerie.Text)}", 0)
            LblDescripcionSerie.BackColor = If(String.IsNullOrWhiteSpace(LblDescripcionSerie.Text), Color.LightGray, Color.Yellow)
            LblDescripcionSerie.ForeColor = If(String.IsNullOrWhiteSpace(LblDescripcionSerie.Text), Color.DimGray, Color.Black)

            Dim FDesp As String = Dato("FechaDespacho").ToString
            ' An empty dispatch date unchecks the picker; otherwise only the date part is kept.
            If FDesp.Length = 0 Then
                TxtDesde.Checked = False
            Else
                TxtDesde.Checked = True
                TxtDesde.Value = CDate(Format(CDate(FDesp), "dd/MM/yyyy"))
            End If
            ' Mostrar estado del pedido con badge visual
            Dim estadoPedido As String = Dato("estado").ToString
            MostrarEstadoPedido(estadoPedido)

            ' Bloqueos a los pedidos que están en proceso de facturación/guiado/finalizado
            Dim Confirmado As Integer = 0
            ' A count of 1 locks the order: the tab with TabIndex 0 and every toolbar item are
            ' disabled except the one tagged "replicar", so a locked order can still be copied.
            Confirmado = CInt(BuscarDato("select count(id_venta) from tbl_pedidoh where id_terminal=" & SafeIntStr(TxtSerie.Text) & " and id_venta=" & SafeIntStr(TxtNumero.Text) & " and compromisos IN('Pendiente','Finalizado','Guiado')", 0))

            If Confirmado = 1 Then
                For Each TS As TabPage In TabControl.TabPages
                    If TS.TabIndex = 0 Then TS.Enabled = False
                Next
                For Each TB As ToolStripItem In ToolStrip.Items
                    If Convert.ToString(TB.Tag) = "replicar" Then
                        ' dejar el botón Replicar habilitado
                    Else
                        TB.Enabled = False
                    End If
                Next
            Else
                ' Re-enables everything, undoing a lock left by a previously loaded order in the
                ' same form.
                For Each TS As TabPage In TabControl.TabPages
                    If TS.TabIndex = 0 Then TS.Enabled = True
                Next
                For Each TB As ToolStripItem In ToolStrip.Items
                    TB.Enabled = True
                Next
            End If

            EstablecerTextoSilencioso(TxtRucCliente, Dato("id_Cliente").ToString, Nothing)
            LblRs.Text = Dato("Cliente").ToString()
            LblRs.BackColor = If(String.IsNullOrWhiteSpace(LblRs.Text), Color.LightGray, Color.Yellow)
            LblRs.ForeColor = If(String.IsNullOrWhiteSpace(LblRs.Text), Color.DimGray, Color.Black)

            ' Configurar el autocomplete para que filtre por el cliente seleccionado
            ConfigurarAutoComplete(TxtDir, Nothing, "vw_cliedirecciones_zona", "Direccion",
                                   {"id_direccion", "Direccion"}, Nothing, Nothing,
                                    $"id_cliente='{SqlTexto(TxtRucCliente.Text)}'", 1, False, True)

            ' Any tbl_cliconpago row for this customer turns the payment-condition label red.
            DtCondPago.SelectedValue = Dato("Id_CondPago")
            Dim RC As Integer = 0
            RC = CInt(BuscarDato("SELECT COUNT(RUC) RUC FROM tbl_cliconpago WHERE  RUC='" & SqlTexto(TxtRucCliente.Text) & "'", 0))
            If RC > 0 Then
                LblCondPago.ForeColor = Color.Red
            End If
            CargarAlmacen(Dato("id_almacen").ToString())
            ' Totals come from the stored header first; Cargar later recomputes them through
            ' Totaliza when the order has items.
            LblSub.Text = Format(CDbl(Dato("SubTotal").ToString), "##,##0.00")
            LblDesc.Text = Format(CDbl(Dato("Descuentos").ToString), "##,##0.00")
            LblIgv.Text = Format(CDbl(Dato("Impuestos").ToString), "##,##0.00")
            LblTotal.Text = Format(CDbl(Dato("Venta").ToString), "##,##0.00")
            CargarVendedor(Dato("id_vendedor").ToString())
            dtmoneda.SelectedValue = Dato("id_moneda")
            dtlistaprec.SelectedValue = Dato("id_listaprecios")
            TxtComent.Text = Dato("Comentarios").ToString

            Dim FPart As String = Dato("FechaPartida").ToString
            If FPart.Length = 0 Then
                TxtFechaPartida.Checked = False
            Else
                TxtFechaPartida.Checked = True
                TxtFechaPartida.Value = CDate(Format(CDate(FPart), "dd/MM/yyyy"))
            End If
            ' The stored address id is resolved to its "tipo - direccion" text among this
            ' customer's addresses.
            CargarValorAutoComplete(TxtDir, Dato("dirEntrega").ToString(), $"SELECT CONCAT(tipo, ' - ', direccion) FROM vw_cliedirecciones_zona WHERE id_cliente='{SqlTexto(Dato("id_Cliente").ToString())}' and  id_direccion=")
            TxtComEntrega.Text = Dato("Tramo2").ToString()
            ' Vehicle and driver are restored from stored ids, so the derivation below reads the
            ' saved vehicle from TxtCamion.Tag.
            CargarValorAutoComplete(TxtCamion, Dato("id_camion").ToString(), "SELECT Placa FROM tbl_movilidades WHERE id=")
            CargarValorAutoComplete(TxtChofer, Dato("id_chofer").ToString(), "SELECT Nombres FROM tbl_transportistas WHERE id=")
            ' Derivar transporte/modalidad con el tramo 1 y leer tramos (lista tbl_pedido_tramos)
            DerivarTransporteDeVehiculo()
            ' The header row is passed so legs can be rebuilt from the transbordo columns when the
            ' legs table holds none.
            CargarTramos(Terminal, Documento, Dato)

            TxtOC.Text = Dato("OC").ToString
            ' Price list and currency become read-only for a loaded order.
            dtlistaprec.Enabled = False
            dtmoneda.Enabled = False
            Cargar()
        End If
        Query.Dispose()
        _cargando = False

        ' Mostrar información del cliente selecionado
        If Not String.IsNullOrWhiteSpace(TxtRucCliente.Text) Then
            ' The address label comes from the customer master record, not from the order's
            ' delivery address.
            Dim Ubigeo As String = BuscarDato($"SELECT CONCAT(Distrito, ' - ', Provincia, ' - ', Region, ' - ', Pais) FROM vw_ubigeo WHERE id=(SELECT id_ubigeo FROM tbl_clientes WHERE ruc='{SqlTexto(TxtRucCliente.Text)}')", 0)
            Dim DirClie As String = BuscarDato($"SELECT Direccion FROM tbl_clientes WHERE ruc='{SqlTexto(TxtRucCliente.Text)}'", 0)
            LblDir.Text = If(String.IsNullOrWhiteSpace(DirClie), "", $"{DirClie}, {Ubigeo}")
            LblDir.BackColor = If(String.IsNullOrWhiteSpace(LblDir.Text), Color.LightGray, Color.Yellow)
            LblDir.ForeColor = If(String.IsNullOrWhiteSpace(LblDir.Text), Color.DimGray, Color.Black)
        End If
    End Sub
    Private Sub CmdModificarItem_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles CmdModificarItem.MenuItemActivated
        Editar()
    End Sub
    Private Sub CmdEditar_Click(sender As Object, e As EventArgs)
        Editar()
    End Sub
    Private Sub CmdEliminaritem_MenuItemActivated(sender As Object, e As Qios.DevSuite.Components.QMenuEventArgs) Handles CmdEliminaritem.MenuItemActivated
        EliminarItem()
    End Sub
    Private Sub EliminarItem()
        ' After confirmation it deletes every stock-commitment row for that article in this order
        ' (the filter has no sequence), then the detail row by its sequence, removes the list row
        ' and refreshes totals before relisting.
        If LstDetalle.SelectedItems.Count = 0 Then Exit Sub
        ' Agregar mensaje de confirmación
        Dim Mens As DialogResult = MessageBox.Show("¿Desea eliminar el ítem?", "Confirmar eliminación", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If Mens = DialogResult.Yes Then
            ' Si el usuario confirma, proceder con la eliminación
            BDTools.UpdateRegistrosS("delete from tbl_compromisostock where id_terminal=" & SafeIntStr(TxtSerie.Text) & " and id_correlativo=" & SafeIntStr(TxtNumero.Text) & " and tipdoc='" & SqlTexto(IdTipDoc()) & "' and id_articulo='" & SqlTexto(LstDetalle.SelectedItems(0).SubItems(2).Text) & "'")
            BDTools.UpdateRegistrosC("delete from tbl_pedidod where id_terminal=" & SafeIntStr(TxtSerie.Text) & " and id_venta=" & SafeIntStr(TxtNumero.Text) & " and secuencia=" & SafeIntStr(LstDetalle.SelectedItems(0).Text) & "")
            LstDetalle.SelectedItems(0).Remove()
            Totaliza()
            Cargar()
        End If
    End Sub


    ''' <summary>
    ''' Checks in order: series, customer code, vendor, vendor permission for type and series,
    ''' resolved customer name and assigned number; the first failure shows a message, focuses the
    ''' control and returns False. On success it writes header and legs, then stores the payment
    ''' condition. Callers are NuevoItem, btnSave and FormClosing.
    ''' </summary>
    Public Function GuardaHeaderPedido() As Boolean
        If String.IsNullOrWhiteSpace(TxtSerie.Text) Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Ingrese una serie.", MessageBoxEffects.MessageType.ErrorType)
            TxtSerie.Focus()
            Return False
        End If

        If String.IsNullOrWhiteSpace(TxtRucCliente.Text) Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Ingrese el código o documento del cliente.", MessageBoxEffects.MessageType.ErrorType)
            TxtRucCliente.Focus()
            Return False
        End If

        If String.IsNullOrEmpty(IdVendedor) Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Debe asignar un vendedor al pedido antes de guardar.", MessageBoxEffects.MessageType.ErrorType)
            dtvendedor.Focus()
            Return False
        End If

        If Not PermisosVenta.PuedeUsarTipo(IdVendedor, IdTipDoc) Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "El vendedor no tiene permiso para usar ese tipo de documento.", MessageBoxEffects.MessageType.ErrorType)
            CboTipDoc.Focus()
            Return False
        End If

        ' The series permission is only checked when the series text is numeric.
        If IsNumeric(TxtSerie.Text) AndAlso Not PermisosVenta.PuedeUsarSerie(IdVendedor, CInt(TxtSerie.Text)) Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "El vendedor no tiene permiso para usar esa serie.", MessageBoxEffects.MessageType.ErrorType)
            TxtSerie.Focus()
            Return False
        End If

        If String.IsNullOrWhiteSpace(LblRs.Text) Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"El documento '{TxtRucCliente.Text}' no corresponde a ningún cliente registrado.", MessageBoxEffects.MessageType.ErrorType)
            TxtRucCliente.Focus()
            Return False
        End If

        ' Verificar que el documento fue generado antes de guardar
        If Not IsNumeric(TxtNumero.Text) OrElse CInt(TxtNumero.Text) = 0 Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "El número de pedido no fue asignado. Use 'Nuevo' para generar uno automáticamente.",
                           MessageBoxEffects.MessageType.ErrorType)
            TxtNumero.Focus()
            Return False
        End If

        ' Also rewrites the legs through GuardarTramos.
        EjecutarUpsertCabecera()

        ' Registrar la condición de pago del cliente (tbl_cliconpago) si no existe y actualizarla en el maestro de clientes (tbl_clientes)
        Dim RUCReg As String = SqlTexto(TxtRucCliente.Text)
        ' INSERT IGNORE adds the customer and condition pair only when no key conflicts; the next
        ' statement always overwrites id_condpago on the customer master with the current
        ' selection.
        BDTools.UpdateRegistrosS($"INSERT IGNORE INTO tbl_cliconpago (RUC, id_conpag) VALUES ('{RUCReg}', {DtCondPago.SelectedValue});")
        BDTools.UpdateRegistrosS($"UPDATE tbl_clientes SET id_condpago = {DtCondPago.SelectedValue} WHERE RUC = '{RUCReg}';")

        CmdNuevo.Enabled = True
        Return True
    End Function


    Private Sub TxtDato1_TextChanged(sender As Object, e As EventArgs) Handles TxtSerie.TextChanged
        ' A series change starts a new order only when the form's Tag is "Nuevo" and no load is in
        ' progress.
        If _cargando Then Exit Sub
        If Me.Tag = "Nuevo" Then IniciaPedido()
    End Sub

    Private Sub TxtDato1_Leave(sender As Object, e As EventArgs) Handles TxtSerie.Leave
        ' A blank series clears the description. Otherwise the description is looked up only when
        ' empty, and only among active terminals of type PD; the colours then follow whether text
        ' was found.
        If String.IsNullOrWhiteSpace(TxtSerie.Text) Then
            LblDescripcionSerie.Text = ""
            LblDescripcionSerie.BackColor = Color.LightGray
            LblDescripcionSerie.ForeColor = Color.DimGray
            Exit Sub
        End If
        If String.IsNullOrWhiteSpace(LblDescripcionSerie.Text) Then
            Dim descripcion = BuscarDato($"SELECT Descripcion FROM tbl_terminales WHERE Id={SafeIntStr(TxtSerie.Text)} AND Estado=1 AND tipdoc='PD'", 0)
            LblDescripcionSerie.Text = If(descripcion IsNot Nothing, descripcion, "")
        End If
        LblDescripcionSerie.BackColor = If(String.IsNullOrWhiteSpace(LblDescripcionSerie.Text), Color.LightGray, Color.Yellow)
        LblDescripcionSerie.ForeColor = If(String.IsNullOrWhiteSpace(LblDescripcionSerie.Text), Color.DimGray, Color.Black)
    End Sub

    Private Sub IniciaPedido()
        ' Validates, locks item commands, then numbers the order and writes the header at once, so
        ' the order exists in the database as soon as a customer is resolved.
        If Not ValidarCamposPedido() Then Exit Sub
        Bloqueos(False)
        If GenerarNumeroPedido() Then EjecutarUpsertCabecera()
    End Sub

    Private Function GenerarNumeroPedido() As Boolean
        Dim serie As Integer
        ' A non-numeric series returns False, and an already filled number is kept without
        ' touching the database. Otherwise the terminal's correlativo is resynced to MAX(id_venta)
        ' and the next number proposed: highest stored order 57 gives correlativo 57 and number
        ' 58. Returns False when the series is not a PD terminal.
        If Not Integer.TryParse(TxtSerie.Text, serie) Then Return False
        If Not String.IsNullOrWhiteSpace(TxtNumero.Text) Then Return True

        ' IFNULL gives 0 for a terminal with no orders, so its first number becomes 1.
        BDTools.UpdateRegistrosS($"UPDATE tbl_terminales SET correlativo = (SELECT IFNULL(MAX(id_venta), 0) FROM tbl_pedidoh WHERE id_terminal = {serie}) WHERE id = {serie} AND TIPDOC = 'PD';")

        Dim ds = BDTools.CargaDS($"SELECT id, Correlativo, id_almacen FROM tbl_terminales WHERE tipdoc = 'PD' AND id = {serie}")
        If ds Is Nothing OrElse ds.Tables(0).Rows.Count = 0 Then
            Return False
        End If
        Dim correlativo = CInt(ds.Tables(0).Rows(0)("Correlativo")) + 1
        TxtNumero.Text = correlativo.ToString
        ' The terminal's own warehouse becomes the order's warehouse.
        CargarAlmacen(ds.Tables(0).Rows(0)("id_almacen").ToString())
        ds.Dispose()
        CmdNuevo.Enabled = True
        btnAddCliente.Enabled = True
        TxtSerie.BackColor = Color.White
        TxtNumero.BackColor = Color.White
        Return True
    End Function

    Private Sub EjecutarUpsertCabecera()
        ' Callers ensure both texts are integers: GuardaHeaderPedido checks the number, and
        ' IniciaPedido runs this only after GenerarNumeroPedido parsed the series.
        Dim terminal = CInt(TxtSerie.Text)
        Dim documento = CInt(TxtNumero.Text)

        Dim ruc = SqlTexto(TxtRucCliente.Text)
        Dim nombre = SqlTexto(LblRs.Text.ToUpper)
        Dim almacenId As Integer = 0
        Integer.TryParse(IdAlmacen(), almacenId)
        Dim tipDocId As Integer = 0
        Integer.TryParse(IdTipDoc(), tipDocId)
        ' The type id is parsed and left-padded to two digits: "1" becomes "01"; a non-numeric
        ' type becomes "00".
        Dim tipdoc As String = tipDocId.ToString.PadLeft(2, "0"c)
        Dim listaPrecios As Integer = If(dtlistaprec.SelectedValue Is Nothing, 0, CInt(dtlistaprec.SelectedValue))

        Dim vendedor As String = IdVendedor()
        Dim vendedorId = If(String.IsNullOrEmpty(vendedor), "0", SqlTexto(vendedor))

        ' Fechas: nunca aceptar un inicio de traslado en el pasado (se ajusta a hoy).
        Dim FDES = TxtDesde.Value.ToString("yyyy-MM-dd")
        ' A past start-of-transfer date is silently moved to today with a notice, whereas a past
        ' dispatch date is rejected in ValidarCamposPedido.
        If TxtFechaPartida.Value.Date < Date.Today Then
            TxtFechaPartida.Value = Date.Today
            MsgBox("El inicio de traslado no puede ser anterior a hoy; se ajustó a la fecha de hoy.", vbInformation, "RalraLio")
        End If
        Dim FPart = TxtFechaPartida.Value.ToString("yyyy-MM-dd")

        Dim moneda As Integer = If(dtmoneda.SelectedValue Is Nothing, 0, CInt(dtmoneda.SelectedValue))
        ' A customer code starting with "ND" forces payment condition 989 regardless of the combo.
        Dim conpag As Integer = If(Microsoft.VisualBasic.Left(TxtRucCliente.Text, 2) = "ND", 989, If(DtCondPago.SelectedValue Is Nothing, 0, CInt(DtCondPago.SelectedValue)))

        Dim OC = SqlTexto(TxtOC.Text)
        Dim Obser = SqlTexto(TxtComent.Text.ToUpper)

        ' The delivery address goes in raw as its Tag id or the literal NULL; vehicle and driver
        ' default to 0 without a Tag.
        Dim dirEntrega = If(TxtDir.Tag IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(TxtDir.Tag.ToString()), TxtDir.Tag.ToString(), "NULL")
        Dim idCam = If(TxtCamion.Tag IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(TxtCamion.Tag.ToString()), CInt(TxtCamion.Tag), 0)
        Dim idChof = If(TxtChofer.Tag IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(TxtChofer.Tag.ToString()), CInt(TxtChofer.Tag), 0)
        Dim Tramo2 = SqlTexto(TxtComEntrega.Text.ToUpper)

        ' Sincronizar la derivación vehículo → transporte/modalidad con el tramo 1
        DerivarTransporteDeVehiculo()
        ' Derivation runs again so the saved modality matches the vehicle currently in
        ' TxtCamion.Tag.
        Dim mod01 As String = _modalidadDerivada
        ' The carrier id is stored only for public modality; private saves NULL.
        Dim iteTramo1 As Integer = If(mod01 = "01", _idTranspEmpDeriv, 0)
        Dim iteSql As String = If(iteTramo1 > 0, iteTramo1.ToString(), "NULL")

        ' Columnas de transbordo → primer tramo adicional de la lista.
        Dim t1 As Tramo = If(_tramos.Count > 0, _tramos(0), Nothing)
        ' The first extra leg is mirrored into the header's transbordo, id_transp_emp2,
        ' agencia_direccion and recoge_ columns, which CargarTramos reads back when the legs table
        ' is empty; later legs exist only in tbl_pedido_tramos.
        Dim has1 As Integer = If(t1 Is Nothing, 0, 1)
        Dim ite1 As Integer = If(t1 Is Nothing, 0, t1.IdTranspEmp)
        Dim ite1Sql As String = If(ite1 > 0, ite1.ToString(), "NULL")
        Dim dest1 As String = If(t1 Is Nothing, "", SqlTexto((If(t1.PuntoLlegada, "")).Trim()))
        Dim recoN1 As String = If(t1 Is Nothing, "", SqlTexto((If(t1.RecogeNombre, "")).Trim()))
        Dim recoD1 As String = If(t1 Is Nothing, "", SqlTexto((If(t1.RecogeDoc, "")).Trim()))
        Dim recoT1 As String = If(t1 Is Nothing, "", SqlTexto((If(t1.RecogeTelefono, "")).Trim()))

        ' ===================================================================================== '
        ' --------------- Grabar o actualizar el header del pedido          ------------------- '
        ' ===================================================================================== '
        BDTools.UpdateRegistrosS($"
            INSERT INTO tbl_pedidoh (
                id_terminal, id_venta, id_cliente, Cliente, id_usuario, id_almacen, Estado, TipDoc,
                Id_listaprecios, id_vendedor, diferido, fechadespacho, id_moneda, Id_condPago,
                oc, comentarios, dirEntrega, id_camion, id_chofer, modalidad_traslado, id_transp_emp,
                transbordo, id_transp_emp2, agencia_direccion, recoge_nombre, recoge_doc, recoge_telefono
            ) VALUES (
                {terminal}, {documento}, '{ruc}', '{nombre}', {IdentidadSesion.UsuarioParaSql()}, {almacenId}, 3, '{tipdoc}',
                {listaPrecios}, '{vendedorId}', 1, '{FDES}', {moneda}, {conpag},
                '{OC}', '{Obser}', {dirEntrega}, {idCam}, {idChof}, '{mod01}', {iteSql},
                {has1}, {ite1Sql}, '{dest1}', '{recoN1}', '{recoD1}', '{recoT1}'
            )
            ON DUPLICATE KEY UPDATE
                id_almacen = {almacenId}, ID_CLIENTE = '{ruc}', TipDoc = '{tipdoc}', CLIENTE = '{nombre}',
                dirEntrega = {dirEntrega}, Tramo2 = '{Tramo2}',
                fechadespacho = '{FDES}', fechapartida = '{FPart}',
                id_camion = {idCam}, id_chofer = {idChof},
                modalidad_traslado = '{mod01}', id_transp_emp = {iteSql},
                transbordo = {has1}, id_transp_emp2 = {ite1Sql}, agencia_direccion = '{dest1}',
                recoge_nombre = '{recoN1}', recoge_doc = '{recoD1}', recoge_telefono = '{recoT1}', id_vendedor = '{vendedorId}',
                diferido = 1, ID_LISTAPRECIOS = {listaPrecios}, Id_condPago = {conpag},
                id_moneda = {moneda}, oc = '{OC}', comentarios = '{Obser}';")

        ' Legs are written after the header so they always follow the latest header save.
        GuardarTramos(terminal, documento)
    End Sub

    ' ---------- Tramos (lista tbl_pedido_tramos) ----------
    Private Sub GuardarTramos(terminal As Integer, documento As Integer)
        ' Skips entirely without the legs table. Otherwise deletes this order's legs and
        ' re-inserts the in-memory list with orden from 2 upward; Nothing strings become NULL and
        ' zero ids become NULL. The empty Catch ends the rewrite silently on any error.
        If Not TablaTramosDisponible() Then Exit Sub
        Try
            BDTools.UpdateRegistrosS("DELETE FROM tbl_pedido_tramos WHERE id_terminal=" & terminal & " AND id_venta=" & documento)
            Dim orden As Integer = 1
            For Each t In _tramos
                orden += 1
                ' Date.MinValue marks an unset date and is saved as today.
                Dim fec As String = If(t.FechaTraslado = Date.MinValue, Date.Today, t.FechaTraslado).ToString("yyyy-MM-dd")
                Dim sql As String =
                    "INSERT INTO tbl_pedido_tramos " &
                    "(id_terminal, id_venta, orden, modalidad, id_transp_emp, ruc_transp, razon_transp, " &
                    " id_camion, placa, id_chofer, chofer_nombre, chofer_doc, chofer_licencia, " &
                    " punto_partida, punto_llegada, fecha_traslado, recoge_nombre, recoge_doc, recoge_telefono) VALUES (" &
                    terminal & ", " & documento & ", " & orden & ", '" & SqlTexto(t.Modalidad) & "', " &
                    TramoNz(t.IdTranspEmp) & ", " & TramoQ(t.RucTransp) & ", " & TramoQ(t.RazonTransp) & ", " &
                    TramoNz(t.IdCamion) & ", " & TramoQ(t.Placa) & ", " &
                    TramoNz(t.IdChofer) & ", " & TramoQ(t.ChoferNombre) & ", " & TramoQ(t.ChoferDoc) & ", " & TramoQ(t.ChoferLicencia) & ", " &
                    TramoQ(t.PuntoPartida) & ", " & TramoQ(t.PuntoLlegada) & ", '" & fec & "', " &
                    TramoQ(t.RecogeNombre) & ", " & TramoQ(t.RecogeDoc) & ", " & TramoQ(t.RecogeTelefono) & ")"
                BDTools.UpdateRegistrosS(sql)
            Next
        Catch
        End Try
    End Sub

    Private Sub CargarTramos(terminal As Integer, documento As Integer, fCarga As DataRow)
        ' Clears the list and reads legs ordered by orden, using ColStr and SafeIntCol so absent
        ' columns or nulls fall back to defaults (orden 2, modality "02"). hayTabla becomes True
        ' only when at least one row was read.
        _tramos.Clear()
        Dim hayTabla As Boolean = False
        Try
            Dim ds As DataSet = If(TablaTramosDisponible(),
                BDTools.CargaDS("SELECT * FROM tbl_pedido_tramos WHERE id_terminal=" & terminal & " AND id_venta=" & documento & " ORDER BY orden"), Nothing)
            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
                For Each r As DataRow In ds.Tables(0).Rows
                    Dim t As New Tramo
                    t.Orden = SafeIntCol(r, "orden", 2)
                    t.Modalidad = ColStr(r, "modalidad", "02")
                    t.IdTranspEmp = SafeIntCol(r, "id_transp_emp", 0)
                    t.RucTransp = ColStr(r, "ruc_transp", "")
                    t.RazonTransp = ColStr(r, "razon_transp", "")
                    t.IdCamion = SafeIntCol(r, "id_camion", 0)
                    t.Placa = ColStr(r, "placa", "")
                    t.IdChofer = SafeIntCol(r, "id_chofer", 0)
                    t.ChoferNombre = ColStr(r, "chofer_nombre", "")
                    t.ChoferDoc = ColStr(r, "chofer_doc", "")
                    t.ChoferLicencia = ColStr(r, "chofer_licencia", "")
                    t.PuntoPartida = ColStr(r, "punto_partida", "")
                    t.PuntoLlegada = ColStr(r, "punto_llegada", "")
                    Dim fd As Date
                    ' An unparseable or missing date leaves FechaTraslado at its default, which
                    ' GuardarTramos saves as today.
                    If Date.TryParse(ColStr(r, "fecha_traslado", ""), fd) Then t.FechaTraslado = fd
                    t.RecogeNombre = ColStr(r, "recoge_nombre", "")
                    t.RecogeDoc = ColStr(r, "recoge_doc", "")
                    t.RecogeTelefono = ColStr(r, "recoge_telefono", "")
                    _tramos.Add(t)
                    hayTabla = True
                Next
            End If
        Catch
        End Try

        ' Si no hay filas en la tabla de tramos, reconstruir el transbordo desde las columnas de tbl_pedidoh
        If Not hayTabla Then
            Try
                ' Without legs rows, a header with transbordo "1" yields one public leg 2 built
                ' from the header columns, with RUC and name looked up for a nonzero carrier id.
                If fCarga("transbordo").ToString().Trim() = "1" Then
                    Dim t2 As New Tramo With {.Orden = 2, .Modalidad = "01"}
                    Dim ite2 As String = fCarga("id_transp_emp2").ToString().Trim()
                    If ite2.Length > 0 AndAlso ite2 <> "0" Then
                        Integer.TryParse(ite2, t2.IdTranspEmp)
                        Dim ds2 As DataSet = BDTools.CargaDS("SELECT RUC, RazonSocial FROM tbl_transp_empresas WHERE id=" & t2.IdTranspEmp & " LIMIT 1")
                        If ds2 IsNot Nothing AndAlso ds2.Tables.Count > 0 AndAlso ds2.Tables(0).Rows.Count = 1 Then
                            t2.RucTransp = ds2.Tables(0).Rows(0)("RUC").ToString()
                            t2.RazonTransp = ds2.Tables(0).Rows(0)("RazonSocial").ToString()
                        End If
                    End If
                    t2.PuntoLlegada = fCarga("agencia_direccion").ToString()
                    t2.RecogeNombre = fCarga("recoge_nombre").ToString()
                    t2.RecogeDoc = fCarga("recoge_doc").ToString()
                    t2.RecogeTelefono = fCarga("recoge_telefono").ToString()
                    _tramos.Add(t2)
                End If
            Catch
            End Try
        End If
        ' Refreshes on every path, so the list always matches _tramos after a load.
        RefrescarTramos()
    End Sub

    Private Function ColStr(row As DataRow, col As String, def As String) As String
        Try
            ' Returns the default when the column is absent, the value is DBNull, or access
            ' throws, e.g. a table without "placa" gives "".
            If row.Table.Columns.Contains(col) AndAlso Not IsDBNull(row(col)) Then Return row(col).ToString()
        Catch
        End Try
        Return def
    End Function

    Private Function SafeIntCol(row As DataRow, col As String, def As Integer) As Integer
        Dim v As Integer
        ' Any text that does not parse as an integer, including null, gives the default: "7" gives
        ' 7, "abc" gives def.
        If Integer.TryParse(ColStr(row, col, ""), v) Then Return v
        Return def
    End Function

    ' Literales SQL para INSERT de tramos
    Private Function TramoQ(s As String) As String
        ' Nothing becomes the unquoted NULL literal; "" becomes ''; O'Brien becomes 'O''Brien'.
        If s Is Nothing Then Return "NULL"
        Return "'" & SqlTexto(s) & "'"
    End Function
    ''' <summary>
    ''' Backslashes are doubled and single quotes doubled, so a\'b becomes a\\''b; Nothing becomes
    ''' an empty string.
    ''' </summary>
    Private Function SqlTexto(s As String) As String
        Return If(s, "").Replace("\", "\\").Replace("'", "''")
    End Function
    Private Function TramoNz(n As Integer) As String
        ' Zero or negative ids become NULL.
        Return If(n > 0, n.ToString(), "NULL")
    End Function

    Private Sub MostrarEstadoPedido(estado As String)
        ' Matching trims and lower-cases first; several synonyms share a badge, numeric "1" and
        ' "2" map to Pendiente and Finalizado, blank shows "Nuevo", and anything else is shown
        ' verbatim.
        Select Case estado.Trim.ToLower
            Case "pendiente"
                LblEstadoPedido.Text = "Pendiente"
                LblEstadoPedido.BackColor = Color.FromArgb(255, 250, 220)
                LblEstadoPedido.ForeColor = Color.DarkGoldenrod
            Case "finalizado", "completado", "aprobado", "aceptado", "correcto"
                LblEstadoPedido.Text = "Finalizado"
                LblEstadoPedido.BackColor = Color.FromArgb(230, 245, 230)
                LblEstadoPedido.ForeColor = Color.DarkGreen
            Case "anulado", "cancelado", "rechazado"
                LblEstadoPedido.Text = "Anulado"
                LblEstadoPedido.BackColor = Color.FromArgb(255, 230, 230)
                LblEstadoPedido.ForeColor = Color.DarkRed
            Case "guiado", "guíado"
                LblEstadoPedido.Text = "Guiado"
                LblEstadoPedido.BackColor = Color.FromArgb(220, 240, 255)
                LblEstadoPedido.ForeColor = Color.DarkBlue
            Case "1", "2"
                LblEstadoPedido.Text = If(estado.Trim.ToLower = "1", "Pendiente", "Finalizado")
                LblEstadoPedido.BackColor = Color.FromArgb(220, 240, 255)
                LblEstadoPedido.ForeColor = Color.DarkBlue
            Case ""
                LblEstadoPedido.Text = "Nuevo"
                LblEstadoPedido.BackColor = Color.FromArgb(248, 248, 248)
                LblEstadoPedido.ForeColor = SystemColors.ControlText
            Case Else
                LblEstadoPedido.Text = estado.Trim
                LblEstadoPedido.BackColor = Color.FromArgb(248, 248, 248)
                LblEstadoPedido.ForeColor = SystemColors.ControlText
        End Select
    End Sub

    Private Sub MostrarError(msg As String)
        MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, msg, MessageBoxEffects.MessageType.ErrorType)
    End Sub

    ''' <summary>
    ''' Valida los campos mínimos obligatorios antes de iniciar un pedido (grabar cabecera).
    ''' Se invoca desde IniciaPedido antes de generar el número correlativo.
    ''' </summary>
    Private Function ValidarCamposPedido() As Boolean
        ' 1. Serie (terminal): obligatorio para emitir
        If String.IsNullOrWhiteSpace(TxtSerie.Text) Then
            MostrarError("Debe ingresar o seleccionar la serie (terminal) antes de guardar.")
            TxtSerie.Focus()
            Return False
        End If

        ' 2. Tipo de documento: obligatorio
        Dim tipDoc As String = IdTipDoc()
        ' IdTipDoc treats a Tag of "0" as no selection, so that case also fails here.
        If String.IsNullOrEmpty(tipDoc) Then
            MostrarError("Debe seleccionar el tipo de documento (Factura, Boleta, Guía, etc.).")
            CboTipDoc.Focus()
            Return False
        End If

        ' 3. Almacén: obligatorio
        If String.IsNullOrEmpty(IdAlmacen()) Then
            MostrarError("Debe seleccionar el almacén de origen del pedido.")
            DtAlm.Focus()
            Return False
        End If

        ' 4. Vendedor: obligatorio (control de permisos por tipo y serie)
        If String.IsNullOrEmpty(IdVendedor()) Then
            MostrarError("Debe asignar un vendedor al pedido antes de guardar.")
            dtvendedor.Focus()
            Return False
        End If

        ' 5. Cliente: RUC/DNI y razón social sin vacío
        If String.IsNullOrWhiteSpace(TxtRucCliente.Text) OrElse
           String.IsNullOrWhiteSpace(LblRs.Text) Then
            MostrarError("Debe seleccionar un cliente válido. Ingrese el RUC o DNI y espere que se cargue la razón social.")
            TxtRucCliente.Focus()
            Return False
        End If

        ' 6. Validar documento del cliente según requiere_ruc del tipo de comprobante
        Dim reqRucVal As Integer = 0
        ' requiere_ruc is read among facturacion=2 types; a missing row or NULL gives 0 and skips
        ' the digit check. With 1, only an 11-digit, all-numeric document passes, so an 8-digit
        ' DNI is rejected.
        Integer.TryParse(
            BuscarDato($"SELECT IFNULL(requiere_ruc,0) FROM tbl_tipcomp WHERE id='{SqlTexto(tipDoc)}' AND facturacion=2 LIMIT 1", 0),
            reqRucVal)
        If reqRucVal = 1 Then
            ' requiere RUC de 11 dígitos numéricos
            If Not (TxtRucCliente.Text.Trim().Length = 11 AndAlso TxtRucCliente.Text.Trim().All(Function(c) Char.IsDigit(c))) Then
                MostrarError($"El tipo '{CboTipDoc.Text}' requiere un cliente con RUC de 11 dígitos. El documento ingresado tiene {TxtRucCliente.Text.Trim().Length} dígitos.")
                TxtRucCliente.Focus()
                Return False
            End If
        End If

        ' The check also runs the other way: a contributor RUC cannot get type "03". BuscarCliente
        ' already switches such customers to "01", so this catches types changed by hand
        ' afterwards.
        If DocumentoEmis.EsRucContribuyente(TxtRucCliente.Text.Trim()) Then
            ' Bloquear emisión de boletas a clientes con RUC de empresa
            If tipDoc = "03" Then
                MostrarError($"El cliente tiene RUC ({TxtRucCliente.Text.Trim()}): no se puede asignar Boleta. Cambie el tipo a Factura.")
                CboTipDoc.Focus()
                Return False
            End If
        End If

        ' 7. Fecha de despacho: no puede ser anterior a hoy
        If TxtDesde.Value.Date < Today Then
            ' Only the dispatch date is rejected here; the start-of-transfer date is corrected
            ' during the save instead.
            MostrarError($"La fecha de despacho ({TxtDesde.Value.Date:dd/MM/yyyy}) no puede ser anterior a hoy ({Today:dd/MM/yyyy}).")
            TxtDesde.Focus()
            Return False
        End If

        Return True
    End Function

    Private Sub LstDetalle_KeyDown(sender As Object, e As KeyEventArgs) Handles LstDetalle.KeyDown
        ' Delete in the detail list goes through the same confirmation as the menu command.
        If e.KeyCode = Keys.Delete Then EliminarItem()
    End Sub

    Private Sub btnVendedor_Click(sender As Object, e As EventArgs)
        Vendedor.ShowDialog()
    End Sub

    Private Sub LabelLinkCliente_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LabelLinkCliente.LinkClicked
        ' Same customer search as F1/F2 in the customer box.
        LastControl = TxtRucCliente
        Buscar.Tag = "Cliente"
        Buscar.ShowDialog()
    End Sub
    Private Sub Pedido_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Saves only while CmdNuevo is enabled; the save result is ignored, so a failed check
        ' shows its message but does not cancel closing.
        If Not CmdNuevo.Enabled Then Exit Sub
        GuardaHeaderPedido()
        Me.Dispose()
    End Sub
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        GuardaHeaderPedido()
    End Sub

    Private Sub btnSunatDir_Click(sender As Object, e As EventArgs) Handles btnSunatDir.Click
        ' Disabled during the lookup; only 11-character documents are queried, and "Error" from
        ' ObtenerRazonSocial means no data. DoEvents lets the status text paint before the slow
        ' scrape. The address autocomplete is rebound to this document on every path.
        btnSunatDir.Enabled = False
        Dim scraper As New SunatScraper
        Dim numeroDoc As String = TxtRucCliente.Text
        If numeroDoc.Trim.Length = 11 Then
            Dim RazonSocial As String = Declaraciones.ObtenerRazonSocial(numeroDoc)
            Main.LblMensaje.Text = $"Procesando direcciones de {RazonSocial}"
            My.Application.DoEvents()
            If RazonSocial <> "Error" Then
                ' Obtener los establecimientos anexos desde SUNAT
                Dim establecimientos As List(Of Dictionary(Of String, String)) = scraper.ObtenerEstablecimientosAnexos(numeroDoc, RazonSocial)
                ' Procesar y guardar establecimientos
                Declaraciones.ProcesarEstablecimientos(numeroDoc, establecimientos)
            Else
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"No se pudo obtener direcciones de {RazonSocial}", MessageBoxEffects.MessageType.ErrorType)
            End If
        End If

        ' Listar las direcciones encontradas
        ConfigurarAutoComplete(TxtDir, Nothing, "vw_cliedirecciones_zona", "Direccion",
                              {"id_direccion", "Direccion"}, Nothing, Nothing,
                              $"id_cliente='{SqlTexto(numeroDoc)}'", 1, False, True)

        btnSunatDir.Enabled = True

    End Sub

    Private Sub btnAddCliente_Click(sender As Object, e As EventArgs) Handles btnAddCliente.Click
        ' The typed code is handed to the customer form before it opens.
        Cliente.Cargar(TxtRucCliente.Text)
        Cliente.ShowDialog()
    End Sub

    Private Sub AutoComplete_ItemSeleccionado(sender As TextBox, e As AutoCompleteEventArgs)

        ' Si el textbox que disparó el evento es el del cliente, recargar el cliente
        If sender Is TxtRucCliente Then
            Dim ruc As String = ""
            If e.Valores IsNot Nothing Then
                If e.Valores.ContainsKey("ruc") Then ruc = e.Valores("ruc")
            End If
            If Not String.IsNullOrWhiteSpace(ruc) Then BuscarCliente(ruc)
        End If

        ' Si el autocomplete elegido fue el vehículo, derivar modalidad/transporte y
        ' completar el chofer del vehículo.
        If sender Is TxtCamion Then
            DerivarTransporteDeVehiculo()
            AutocompletarChoferDeVehiculo()
        End If

        EnfocarSiguienteDespuesAutoComplete(sender)
    End Sub

    ''' <summary>
    ''' Enfoca el siguiente control habilitado del orden de captura del pedido.
    ''' </summary>
    Private Sub EnfocarSiguienteDespuesAutoComplete(origen As TextBox)
        ' Siguiente control según el que se completó
        Dim primero As Control = Nothing
        ' Select Case True takes the first matching branch; boxes not listed leave focus where it
        ' is, and a target that is disabled or hidden is skipped.
        Select Case True
            Case origen Is TxtSerie                                    : primero = CboTipDoc
            Case origen Is CboTipDoc                                   : primero = DtAlm
            Case origen Is DtAlm                                       : primero = dtvendedor
            Case origen Is dtvendedor                                  : primero = TxtOC
            Case origen Is TxtRucCliente                               : primero = DtCondPago
            Case origen Is TxtDir                                      : primero = TxtCamion
            Case origen Is TxtCamion                                   : primero = TxtChofer
        End Select
        If primero IsNot Nothing AndAlso primero.Enabled AndAlso primero.Visible Then
            primero.Focus()
        End If
    End Sub

    Private Sub TxtComEntrega_TextChanged(sender As Object, e As EventArgs) Handles TxtComEntrega.TextChanged
        ' Mostrar contador
        Dim nCaracteres As Integer = If(TxtComEntrega.Text Is Nothing, 0, TxtComEntrega.Text.Length)
        LblComEntregaCount.Text = $"{nCaracteres}/150"
        If nCaracteres > 140 Then
            LblComEntregaCount.ForeColor = Color.DarkRed
        ElseIf nCaracteres > 120 Then
            LblComEntregaCount.ForeColor = Color.Orange
        Else
            LblComEntregaCount.ForeColor = Color.Black
        End If
    End Sub

    ' ---------- Métodos auxiliares para autocompletado ----------

    ''' <summary>
    ''' Busca la descripción de un registro y la asigna al TextBox usando establecimiento silencioso.
    ''' </summary>
    Private Sub CargarValorAutoComplete(txt As TextBox, id As String, sqlBase As String)
        ' A blank id clears the box; otherwise the id is appended raw after sqlBase, so callers
        ' end sqlBase with "id=" and pass numeric text, e.g. "SELECT Placa FROM tbl_movilidades
        ' WHERE id=" plus "12". Text and id are handed to EstablecerTextoSilencioso together.
        If String.IsNullOrWhiteSpace(id) Then
            EstablecerTextoSilencioso(txt, "", Nothing)
            Exit Sub
        End If
        Dim desc = BuscarDato($"{sqlBase}{id}", 0)
        EstablecerTextoSilencioso(txt, If(desc, ""), id)
    End Sub

    ''' <summary>
    ''' Devuelve el ID del tipo de documento almacenado en el Tag del AutoComplete.
    ''' Retorna vacío si el Tag no está asignado (campo sin selección válida).
    ''' </summary>
    Private Function IdTipDoc() As String
        ' A Tag of "0" counts as no selection, the same rule used by IdVendedor and IdAlmacen.
        If CboTipDoc.Tag Is Nothing Then Return ""
        Dim val = CboTipDoc.Tag.ToString()
        Return If(val = "0", "", val)
    End Function

    Private Sub CargarTipDoc(id As String)
        If String.IsNullOrWhiteSpace(id) Then EstablecerTextoSilencioso(CboTipDoc, "", Nothing) : Exit Sub
        ' Only facturacion=2 types are found; an unknown id leaves blank text but the id is still
        ' passed along.
        Dim desc = BuscarDato($"SELECT Descripcion FROM tbl_tipcomp WHERE facturacion=2 AND id='{SqlTexto(id)}' LIMIT 1", 0)
        EstablecerTextoSilencioso(CboTipDoc, If(desc, ""), id)
    End Sub


    ''' <summary>
    ''' Devuelve el ID del vendedor almacenado en el Tag del AutoComplete.
    ''' Retorna vacío si el Tag no está asignado (campo sin selección válida).
    ''' </summary>
    Private Function IdVendedor() As String
        If dtvendedor.Tag Is Nothing Then Return ""
        Dim val = dtvendedor.Tag.ToString()
        Return If(val = "0", "", val)
    End Function

    ''' <summary>
    ''' Devuelve el ID del almacén almacenado en el Tag del AutoComplete.
    ''' Retorna vacío si el Tag no está asignado (campo sin selección válida).
    ''' </summary>
    Private Function IdAlmacen() As String
        If DtAlm.Tag Is Nothing Then Return ""
        Dim val = DtAlm.Tag.ToString()
        Return If(val = "0", "", val)
    End Function

    Private Sub CargarAlmacen(id As String)
        If String.IsNullOrWhiteSpace(id) Then EstablecerTextoSilencioso(DtAlm, "", Nothing) : Exit Sub
        ' Only active warehouses yield a description; the id is passed along even when none is
        ' found.
        Dim desc = BuscarDato($"SELECT Descripcion FROM tbl_almacenes WHERE id={SafeIntStr(id)} AND estado=1 LIMIT 1", 0)
        EstablecerTextoSilencioso(DtAlm, If(desc, ""), id)
    End Sub
    Private Function SafeIntStr(s As String) As String
        Dim v As Integer
        ' Integer.TryParse allows surrounding spaces, so " 7 " gives "7"; blank or "A1" gives "0",
        ' keeping numeric SQL literals valid.
        If Integer.TryParse(s, v) Then Return v.ToString()
        Return "0"
    End Function

    Private Sub CargarVendedor(id As String)
        ' Vendor ids are strings and are displayed as "Id Nombres".
        If String.IsNullOrWhiteSpace(id) Then EstablecerTextoSilencioso(dtvendedor, "", Nothing) : Exit Sub
        ' id es string (Cadena en tbl_vendedores) — sin conversión a CInt
        Dim desc = BuscarDato($"SELECT CONCAT(Id,' ',Nombres) FROM tbl_vendedores WHERE id='{SqlTexto(id)}' LIMIT 1", 0)
        EstablecerTextoSilencioso(dtvendedor, If(desc, ""), id)
    End Sub

    ' ----------------------------------------------------------------------------------
    ' Tooltip sobre el tipo de pedido (CboTipDoc) — muestra el "código" del documento
    ' (td_comprobante SUNAT, requiere_ruc, genera_guia, guia_modo, estado_destino)
    ' para que el vendedor entienda qué tipo de comprobante está eligiendo.
    ' ----------------------------------------------------------------------------------
    Private _ttTipoPedido As New ToolTip()

    Private Sub InicializarTooltipTipoPedido()
        ' Subscribes to TextChanged and refreshes once immediately so a preset type already shows
        ' its tooltip.
        _ttTipoPedido.AutoPopDelay = 8000
        _ttTipoPedido.InitialDelay = 300
        _ttTipoPedido.ReshowDelay = 200
        _ttTipoPedido.ShowAlways = True
        AddHandler CboTipDoc.TextChanged, AddressOf CboTipDoc_RefrescarTooltip
        CboTipDoc_RefrescarTooltip(Nothing, Nothing)
    End Sub

    Private Sub CboTipDoc_RefrescarTooltip(sender As Object, e As EventArgs)
        Try
            ' Without a type the tooltip is cleared. Otherwise it joins four parts, e.g.
            ' td_comprobante "01", requiere_ruc 1, genera_guia 1, guia_modo "AUTO", estado_destino
            ' 4 give "📄 Factura · 👤 RUC requerido · 🚚 Guía automática · Estado destino: 4". Errors
            ' leave the previous tooltip.
            Dim tipDoc As String = IdTipDoc()
            If String.IsNullOrEmpty(tipDoc) Then
                _ttTipoPedido.SetToolTip(CboTipDoc, "")
                Exit Sub
            End If
            Dim ds = BDTools.CargaDS(
                $"SELECT td_comprobante, requiere_ruc, genera_guia, guia_modo, estado_destino
                  FROM tbl_tipcomp WHERE id='{SqlTexto(tipDoc)}' AND facturacion=2 LIMIT 1")
            If ds Is Nothing OrElse ds.Tables(0).Rows.Count = 0 Then
                _ttTipoPedido.SetToolTip(CboTipDoc, "")
                Exit Sub
            End If
            Dim r = ds.Tables(0).Rows(0)
            Dim tdComp As String = If(r("td_comprobante") Is DBNull.Value, "", r("td_comprobante").ToString())
            Dim reqRuc As Boolean = (r("requiere_ruc") IsNot DBNull.Value AndAlso CInt(r("requiere_ruc")) = 1)
            Dim genGuia As Boolean = (r("genera_guia") IsNot DBNull.Value AndAlso CInt(r("genera_guia")) = 1)
            Dim guiaMd As String = If(r("guia_modo") Is DBNull.Value, "", r("guia_modo").ToString())
            Dim estDest As Integer = If(r("estado_destino") Is DBNull.Value, 0, CInt(r("estado_destino")))
            Dim lineas As New List(Of String)
            ' Tipo SUNAT
            lineas.Add(If(tdComp = "01", "📄 Factura",
                       If(tdComp = "03", "🧾 Boleta", "Comprobante: " & tdComp)))
            ' RUC vs DNI
            lineas.Add(If(reqRuc, "👤 RUC requerido", "👤 DNI aceptado"))
            ' Guía
            If genGuia Then
                lineas.Add(If(guiaMd = "AUTO", "🚚 Guía automática",
                           If(guiaMd = "DIFE", "⏸ Guía diferida", "📦 Genera guía")))
            Else
                lineas.Add("✖ Sin guía")
            End If
            ' Estado destino
            lineas.Add($"Estado destino: {estDest}")
            Dim tip As String = String.Join("   ·   ", lineas)
            _ttTipoPedido.SetToolTip(CboTipDoc, tip)
        Catch
        End Try
    End Sub

    Private Sub AgregarBotonFlujoPedido()
        Try
            ' Adds a toolbar button that opens the "PD" document-flow view docked in DockPanel;
            ' both series and number must be positive, and errors are only logged.
            Dim btn As New ToolStripButton("🔗 Ver &flujo") With {
                .DisplayStyle = ToolStripItemDisplayStyle.Text,
                .AutoSize = True,
                .Enabled = True,
                .ForeColor = Color.FromArgb(30, 64, 175)
            }
            AddHandler btn.Click, Sub(s, e)
                                     Try
                                         Dim serieEv As Integer = 0
                                         Dim docEv As Integer = 0
                                         Integer.TryParse(TxtSerie.Text.Trim(), serieEv)
                                         Integer.TryParse(TxtNumero.Text.Trim(), docEv)
                                         If serieEv <= 0 OrElse docEv <= 0 Then
                                             MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Cargue un pedido (Serie y Número) antes de ver el flujo.", MessageBoxEffects.MessageType.Warning)
                                             Exit Sub
                                         End If
                                         Dim f As New frmFlujoDocumento("PD", serieEv, docEv)
                                         f.Show(DockPanel, WeifenLuo.WinFormsUI.Docking.DockState.Document)
                                     Catch ex As Exception
                                         EventLogHelper.LogError("VerFlujoPedido", ex, Nothing)
                                     End Try
                                 End Sub
            ToolStrip.Items.Add(btn)
        Catch ex As Exception
            EventLogHelper.LogError("AgregarBotonFlujoPedido", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Botón "📄 Replicar" del pedido: clona el pedido guardado como uno nuevo, con número nuevo,
    ''' estado Registrado y fecha de hoy, listo para volver a guiar. El original no se modifica.
    ''' </summary>
    Private Sub AgregarBotonReplicarPedido()
        Try
            ' Tag "replicar" is what CargaDocumento checks to keep this button enabled on locked
            ' orders.
            Dim btn As New ToolStripButton("📄 &Replicar pedido") With {
                .DisplayStyle = ToolStripItemDisplayStyle.Text,
                .AutoSize = True,
                .Enabled = True,
                .Tag = "replicar",
                .ForeColor = Color.FromArgb(21, 128, 61)
            }
            AddHandler btn.Click, Sub(s, e)
                                     Try
                                         Dim serieEv As Integer = 0
                                         Dim docEv As Integer = 0
                                         Integer.TryParse(TxtSerie.Text.Trim(), serieEv)
                                         Integer.TryParse(TxtNumero.Text.Trim(), docEv)
                                         If serieEv <= 0 OrElse docEv <= 0 Then
                                             MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Cargue un pedido (Serie y Número) antes de replicar.", MessageBoxEffects.MessageType.Warning)
                                             Exit Sub
                                         End If

                                         Dim confirma As DialogResult = MessageBox.Show(
                                             $"Se creará una COPIA del pedido {serieEv}-{docEv} (según lo guardado) con un" & vbCrLf &
                                             "número nuevo, en estado Registrado y con fecha de hoy, lista para volver a guiar." & vbCrLf & vbCrLf &
                                             "El pedido original NO se modifica. ¿Continuar?",
                                             "Replicar pedido", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                                         If confirma <> DialogResult.Yes Then Exit Sub

                                         ' The stored procedure's result is the new order number;
                                         ' a Nothing result becomes 0 and shows the failure
                                         ' message, while non-numeric text throws into the Catch
                                         ' and is reported there.
                                         Dim nuevoDoc As Integer = CInt(BuscarDato($"CALL sp_replicar_pedido({serieEv}, {docEv})", 0))
                                         If nuevoDoc <= 0 Then
                                             MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No se pudo replicar el pedido.", MessageBoxEffects.MessageType.ErrorType)
                                             Exit Sub
                                         End If

                                         ' Cargar la copia en pantalla
                                         CargaDocumento(serieEv, nuevoDoc)
                                         Cargar()
                                         ' The copy is then shown in this same form, replacing the
                                         ' order that was on screen.
                                         MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Pedido replicado como N° {nuevoDoc}. Revisa el transporte y guíalo.", MessageBoxEffects.MessageType.Success)
                                     Catch ex As Exception
                                         EventLogHelper.LogError("ReplicarPedido", ex, Nothing)
                                         MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Error al replicar: " & ex.Message, MessageBoxEffects.MessageType.ErrorType)
                                     End Try
                                 End Sub
            ToolStrip.Items.Add(btn)
        Catch ex As Exception
            EventLogHelper.LogError("AgregarBotonReplicarPedido", ex, Nothing)
        End Try
    End Sub
End Class
