' Prepares the order-entry document form when it loads. The load handler reads company flags,
' wires the destination controls, styles the header, resets the inputs and loads pending orders,
' then carries the exchange rate forward and applies the final styling pass last. The
' footer-layout helpers place caption/value label pairs on a three-column grid and shrink value
' fonts until the text fits. The remaining methods clear, enable or disable the inputs for each
' order state. They also make sure a cash register is open before a ticket is started, and switch
' the top-left field's hint between Cliente and Mesa.
Imports MaterialSkin

Partial Public Class DocumentoEmis
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

#Region " Etiqueta de cliente configurable "
    '   El campo superior izquierdo (TxtRuc) sirve para pedido tactil y restaurante:
    '              Mesa  : mesa activa en restaurante/pedido tactil
    '              Cliente   : nombre/RUC/cliente en los demas casos

    Private Sub Ordenes_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ConfigurarBtnPrintPendientes()

        ' Touch mode is a company-wide setting, read once from tbl_empresa when the form loads.
        Declaraciones.esTactil = BuscarDato("select tactil from tbl_empresa", 0)
        TecladoTactil.EngancharTeclado(TxtRuc, TxtIdVen, TxtDir, TxtDis)

        ' All four destination controls share one handler, so clicking the pin icon or any of its
        ' labels opens the same destination dialog.
        AddHandler picDest.Click, AddressOf AbrirDestinatario
        AddHandler LblDestinatario.Click, AddressOf AbrirDestinatario
        AddHandler LblDestDoc.Click, AddressOf AbrirDestinatario
        AddHandler LblDestDetalle.Click, AddressOf AbrirDestinatario

        ' The address and district inputs stay hidden here, but HabilitaObjetos and
        ' HabilitaDespacho still clear them and change their Enabled state.
        TxtDir.Visible = False
        TxtDis.Visible = False
        Try
            Label2.Visible = False
            Label3.Visible = False
        Catch

        End Try

        ' Every visual step below sits in one Try with an empty Catch, so an exception at any step
        ' silently skips the rest of the block and loading continues.
        Try
            picDest.Image = IconHelper.GetIcon(IconHelper.IconType.MapPin, Color.FromArgb(186, 117, 23), 24)
            picVend.Image = IconHelper.GetIcon(IconHelper.IconType.UserCheck, Color.FromArgb(95, 94, 90), 24)
            btncliente.Image = IconHelper.GetIcon(IconHelper.IconType.User, Color.FromArgb(56, 142, 60), 24)
            btncliente.ImageAlign = ContentAlignment.MiddleCenter
            picDest.SizeMode = PictureBoxSizeMode.CenterImage
            picVend.SizeMode = PictureBoxSizeMode.CenterImage

            picDest.BackColor = Color.FromArgb(253, 243, 224)
            picVend.BackColor = Color.FromArgb(240, 241, 243)
            AplicarRegionRedondeada(picDest, 8)
            AplicarRegionRedondeada(picVend, 8)

            btncliente.FlatStyle = FlatStyle.Flat
            btncliente.FlatAppearance.BorderSize = 0
            btncliente.BackColor = Color.FromArgb(234, 243, 222)
            btncliente.FlatAppearance.MouseOverBackColor = Color.FromArgb(220, 235, 200)
            btncliente.FlatAppearance.MouseDownBackColor = Color.FromArgb(206, 228, 180)
            AplicarRegionRedondeada(btncliente, 9)

            LblClie.ForeColor = Color.FromArgb(33, 37, 41)
            LblVendedor.ForeColor = Color.FromArgb(33, 37, 41)
            LblDestinatario.ForeColor = Color.FromArgb(33, 37, 41)
            LblDestDoc.Visible = False
            TxtRuc.Hint = ""
            TxtIdVen.Hint = ""
            TxtRuc.TextAlign = HorizontalAlignment.Left
            TxtIdVen.TextAlign = HorizontalAlignment.Left

            PanCli.BackColor = Color.FromArgb(237, 237, 237)
            ' DoubleBuffered is a non-public Control property, so it is set through reflection; if
            ' the lookup returns Nothing the panel keeps its default buffering and still gets the
            ' custom Paint handler.
            Dim pi = GetType(Control).GetProperty("DoubleBuffered",
                    Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            If pi IsNot Nothing Then pi.SetValue(PanCli, True, Nothing)
            AddHandler PanCli.Paint, AddressOf PanCli_PaintPro

        Catch

        End Try

        RefrescarDestinatario()

        ' Copiar colores del panel principal en el form de comprobante
        ' de venta para el formulario actual, y unificar los colores del datagrid de ventas
        FLPOrdenes.BackColor = Main.DockPanel.DockBackColor
        Me.ForeColor = TextBox1.ForeColor
        panMain.BackColor = Color.FromArgb(237, 237, 237)
        Label1.BackColor = Color.FromArgb(209, 209, 209)
        Label1.ForeColor = TextBox1.ForeColor
        ' Modoazul is the grid's own header style object, so these assignments change the grid
        ' directly; its blue BackColor is then reused as the checked colour of both document-type
        ' buttons, and EstiloGrilla later replaces the header colours and font.
        Dim Modoazul = Lstorden.ColumnHeadersDefaultCellStyle
        Modoazul.Font = New Font("Tahoma", 8, FontStyle.Bold)
        Modoazul.Alignment = DataGridViewContentAlignment.MiddleCenter
        Modoazul.BackColor = Color.FromArgb(0, 122, 204)
        optBol.BackColor = panMain.BackColor
        optBol.FlatAppearance.CheckedBackColor = Modoazul.BackColor
        optBol.UseVisualStyleBackColor = True
        optFac.BackColor = panMain.BackColor
        optFac.FlatAppearance.CheckedBackColor = Modoazul.BackColor
        optFac.UseVisualStyleBackColor = True

        ' Working mode 0 hides the table labels and any other mode hides the dispatch panel;
        ' together with the despachos check below, the dispatch panel only stays visible in mode 0
        ' when the company enables dispatches.
        If BDTools.ModoTrabajo = 0 Then
            LblMesa.Visible = False
            MetroLabel2.Visible = False
        Else
            panDespacho.Visible = False
        End If
        Dim cDespacho As Boolean
        Dim tc_fecha As Date
        cDespacho = BuscarDato("select despachos from tbl_empresa", 0)
        scaner = BuscarDato("select scaner from tbl_empresa", 0)


        If Not cDespacho Then panDespacho.Visible = False
        ' Limpiamos las tablas temporales
        TicketClear("03")

        ' Cargamos los pedidos pendientes
        HabilitaObjetos(False)
        ' The call just above has already emptied the grid, the labels and the inputs and disabled
        ' them, so pending orders load onto a blank, locked form.
        CargaPedidosPendientes()

        LblAnticipos.BackColor = Label1.BackColor
        LblDscto.BackColor = Label1.BackColor
        LblMonto.BackColor = Label1.BackColor
        LblNro.BackColor = Label1.BackColor
        LblCor.BackColor = Label1.BackColor
        LblMesa.BackColor = Label1.BackColor
        panOrdenes.BackColor = Control.DefaultBackColor
        TextBox1.TextAlign = HorizontalAlignment.Center
        TextBox1.ForeColor = Color.White

        ' Cargar el tipo de cambio de la fecha más proxima y actualizar tabla de TC
        tc_fecha = BuscarDato("select max(fecha) from tbl_tc where id_moneda=2", 0)
        ' If the latest rate for currency 2 is older than today, that day's buy and sell values
        ' are copied into one new row dated today with origin ARRASTRADO; a rate last stored three
        ' days ago gives a single row for today, and the days in between stay empty.
        If tc_fecha < Now.Date Then
            UpdateRegistrosS("insert into tbl_tc (id_moneda, Fecha, Compra, Venta, origen, usuario_registro, fecha_registro) " &
                            "select id_moneda,current_date,Compra,Venta,'ARRASTRADO'," & IdentidadSesion.UsuarioParaSql() & ",now() from tbl_tc where id_moneda=2 and fecha='" & Format(tc_fecha, "yyyy-MM-dd") & "'")
        End If

        ' This runs last so its fonts and colours override the ones set earlier in this handler,
        ' such as the blue header and the grey footer label backgrounds.
        AplicarEstiloPOS()
    End Sub

    ''' <summary>
    ''' Typography runs first because it rewrites every font family, and the later steps then set
    ''' specific fonts; an exception logs the error and skips whichever steps remain.
    ''' </summary>
    Private Sub AplicarEstiloPOS()
        Try
            EstiloTipografiaPareja(Me)
            EstiloGrilla()
            EstiloPie()
            EstiloCabecera()
        Catch ex As Exception
            EventLogHelper.LogError("DocumentoEmis.AplicarEstiloPOS", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Walks the whole control tree recursively, changing only the font family while keeping the
    ''' point size and style. Each control has its own Try, so one failure does not stop the walk,
    ''' and children are still visited.
    ''' </summary>
    Private Sub EstiloTipografiaPareja(raiz As Control)
        For Each c As Control In raiz.Controls
            Try
                If c.Font IsNot Nothing AndAlso Not c.Font.FontFamily.Name.Equals("Segoe UI", StringComparison.OrdinalIgnoreCase) Then
                    c.Font = New Font("Segoe UI", c.Font.SizeInPoints, c.Font.Style)
                End If
            Catch
            End Try
            If c.HasChildren Then EstiloTipografiaPareja(c)
        Next
    End Sub

    ''' <summary>
    ''' Uses the section's palette fields (LIENZO, LINEA, ACENTO, TINTA, FILA_ALTERNA) so that
    ''' headers, selection and alternating rows share the accent colour.
    ''' </summary>
    Private Sub EstiloGrilla()
        With Lstorden
            .BackgroundColor = LIENZO
            .GridColor = LINEA
            .CellBorderStyle = DataGridViewCellBorderStyle.SingleHorizontal
            .BorderStyle = BorderStyle.None

            .RowTemplate.Height = 30
            .ColumnHeadersHeight = 30

            With .ColumnHeadersDefaultCellStyle
                .BackColor = ACENTO
                .ForeColor = Color.White
                .SelectionBackColor = ACENTO
                .SelectionForeColor = Color.White
                .Font = New Font("Segoe UI Semibold", 8.5F, FontStyle.Regular)
                .Alignment = DataGridViewContentAlignment.MiddleCenter
                .Padding = New Padding(4, 0, 4, 0)
            End With

            With .DefaultCellStyle
                .BackColor = LIENZO
                .ForeColor = TINTA
                .Font = New Font("Segoe UI", 9.5F)
                .SelectionBackColor = ACENTO
                .SelectionForeColor = Color.White
                .Padding = New Padding(4, 0, 4, 0)
            End With

            ' Clearing the row font makes rows inherit the 9.5 pt font from DefaultCellStyle
            ' instead of overriding it.
            .RowsDefaultCellStyle.Font = Nothing
            .RowsDefaultCellStyle.ForeColor = TINTA
            .RowsDefaultCellStyle.BackColor = LIENZO
            .AlternatingRowsDefaultCellStyle.BackColor = FILA_ALTERNA
            .AlternatingRowsDefaultCellStyle.SelectionBackColor = ACENTO
            .AlternatingRowsDefaultCellStyle.SelectionForeColor = Color.White

            AlinearColumna(Cantidad, DataGridViewContentAlignment.MiddleCenter)
            AlinearColumna(Descripcion, DataGridViewContentAlignment.MiddleLeft)
            AlinearColumna(Precio, DataGridViewContentAlignment.MiddleRight)
            AlinearColumna(Factor, DataGridViewContentAlignment.MiddleRight)
            AlinearColumna(Dcto, DataGridViewContentAlignment.MiddleRight)
            AlinearColumna(Importe, DataGridViewContentAlignment.MiddleRight)


            ' Se fijan anchos fijos para todas las columnas excepto
            ' Descripcion, que absorbe el resto del ancho de la grilla
            ' mediante AutoSizeMode=Fill.
            RepartirAncho()
        End With
    End Sub

    ''' <summary>
    ''' The fixed columns total 52+62+52+58+78+34 = 336 px. Descripcion fills whatever width
    ''' remains, but never goes below 140 px, so it stops shrinking once the grid is narrower than
    ''' about 476 px.
    ''' </summary>
    Private Sub RepartirAncho()
        FijarAncho(Cantidad, 52)
        FijarAncho(Precio, 62)
        FijarAncho(Factor, 52)
        FijarAncho(Dcto, 58)
        FijarAncho(Importe, 78)
        FijarAncho(x, 34)
        If Descripcion IsNot Nothing Then
            Descripcion.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            Descripcion.FillWeight = 100
            Descripcion.MinimumWidth = 140
        End If
    End Sub

    ''' <summary>
    ''' A missing column is ignored. Setting MinimumWidth equal to Width keeps the user from
    ''' dragging the column narrower than its fixed size.
    ''' </summary>
    Private Shared Sub FijarAncho(col As DataGridViewColumn, ancho As Integer)
        If col Is Nothing Then Exit Sub
        col.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        col.MinimumWidth = ancho
        col.Width = ancho
    End Sub

    Private Shared Sub AlinearColumna(col As DataGridViewColumn, alineacion As DataGridViewContentAlignment)
        If col Is Nothing Then Exit Sub
        col.DefaultCellStyle.Alignment = alineacion
    End Sub

    ''' <summary>
    ''' Captions become small, uppercase and soft-coloured, while values use a larger dark font on a
    ''' transparent background. The TextChanged and Resize handlers wired below keep that layout as
    ''' values and panel size change.
    ''' </summary>
    Private Sub EstiloPie()
        Dim etiquetas() As Label = {Label9, Label8, MetroLabel2, Label6, Label10}
        For Each el In etiquetas
            If el Is Nothing Then Continue For
            el.Font = New Font("Segoe UI", 8.25F, FontStyle.Regular)
            el.ForeColor = TINTA_SUAVE
            el.Text = el.Text.Trim().ToUpperInvariant()
        Next

        Dim valores() As Label = {LblNro, LblCor, LblMesa, LblAnticipos, LblDscto}
        For Each v In valores
            If v Is Nothing Then Continue For
            v.Font = New Font("Segoe UI", 10.0F, FontStyle.Regular)
            v.ForeColor = TINTA
            v.BackColor = Color.Transparent
        Next

        If Label7 IsNot Nothing Then
            Label7.Font = New Font("Segoe UI Semibold", 9.5F, FontStyle.Regular)
            Label7.ForeColor = TINTA
            Label7.Text = "TOTAL"
        End If
        If LblMonto IsNot Nothing Then
            LblMonto.Font = New Font("Segoe UI", 15.0F, FontStyle.Bold)
            LblMonto.ForeColor = ACENTO
            LblMonto.BackColor = Color.Transparent
        End If

        AddHandler Panel1.Resize, Sub() EquilibrarPie()

        AddHandler LblMonto.TextChanged, Sub() AjustarParaQueEntre(LblMonto, 15, 9)

        For Each vv In {LblAnticipos, LblDscto, LblNro, LblCor, LblMesa}
            ' Each lambda closes over its own label, so every handler resizes the label that
            ' raised the event.
            Dim v = vv
            If v Is Nothing Then Continue For
            AddHandler v.TextChanged, Sub(s, e) AjustarParaQueEntre(v, 10, 7.5)
        Next

        EquilibrarPie()
    End Sub

    ''' <summary>
    ''' Lays the footer out in three columns inside 16 px margins with 14 px gutters. For example, a
    ''' 400 px client width gives 368 usable and (368-28)\3 = 113 per column; at 300 px the column
    ''' would be 80 (&lt; 102), so the existing layout is left untouched.
    ''' </summary>
    Private Sub EquilibrarPie()
        Dim anchoUtil As Integer = Me.Panel1.ClientSize.Width - 32
        If anchoUtil < 240 Then Exit Sub
        Dim anchoColumna As Integer = (anchoUtil - 28) \ 3
        If anchoColumna < 102 Then Exit Sub
        Dim colY(2) As Integer
        colY(0) = 10 : colY(1) = 40 : colY(2) = 68

        ' Row 0 holds number, correlative and advances; row 1 holds table and discount in columns
        ' 1 and 2; the total sits alone in row 2, column 2, with a narrower caption and a taller
        ' value.
        Ubicar(Label9, LblNro, 0, 0, 16, 14, anchoColumna, 62, colY, 26)
        Ubicar(Label8, LblCor, 1, 0, 16, 14, anchoColumna, 62, colY, 26)
        Ubicar(Label6, LblAnticipos, 2, 0, 16, 14, anchoColumna, 62, colY, 26)
        Ubicar(MetroLabel2, LblMesa, 1, 1, 16, 14, anchoColumna, 62, colY, 26)
        Ubicar(Label10, LblDscto, 2, 1, 16, 14, anchoColumna, 62, colY, 26)
        Ubicar(Label7, LblMonto, 2, 2, 16, 14, anchoColumna, 46, colY, 30)

        AjustarParaQueEntre(LblMonto, 15, 9)
        Dim alis() As Label = {LblAnticipos, LblDscto, LblNro, LblCor, LblMesa}
        For Each a In alis
            AjustarParaQueEntre(a, 10, 7.5)
        Next
    End Sub

    ''' <summary>
    ''' Starts at the maximum size and steps down 0.5 pt until the measured text fits the label
    ''' width minus 4 px or the minimum is reached. A 15-to-9 range tries at most 13 sizes, and
    ''' empty text fits at once at the maximum.
    ''' </summary>
    Private Shared Sub AjustarParaQueEntre(etiqueta As Label, tamanoMaximo As Single, tamanoMinimo As Single)
        If etiqueta Is Nothing OrElse etiqueta.Width <= 0 Then Exit Sub
        Dim anchoDisponible As Integer = etiqueta.Width - 4
        Dim tamano As Single = tamanoMaximo
        Do
            ' The measuring font is disposed after each try, and a fresh font of the chosen size
            ' is assigned to the label.
            Using f As New Font(etiqueta.Font.FontFamily, tamano, etiqueta.Font.Style)
                Dim anchoTexto As Integer = TextRenderer.MeasureText(etiqueta.Text, f).Width
                If anchoTexto <= anchoDisponible OrElse tamano <= tamanoMinimo Then
                    etiqueta.Font = New Font(etiqueta.Font.FontFamily, tamano, etiqueta.Font.Style)
                    Exit Do
                End If
            End Using
            tamano -= 0.5F
        Loop
    End Sub

    ''' <summary>
    ''' The left edge is margen + col*(colAncho+canaleta); with column width 113, column 2 starts at
    ''' 16 + 2*127 = 270. The caption takes the first anchoRotulo pixels left-aligned, and the value
    ''' fills the rest of the column right-aligned.
    ''' </summary>
    Private Shared Sub Ubicar(rotulo As Label, valor As Label, col As Integer, fila As Integer,
                          margen As Integer, canaleta As Integer, colAncho As Integer,
                          anchoRotulo As Integer, filaY() As Integer, alto As Integer)
        If rotulo Is Nothing OrElse valor Is Nothing Then Exit Sub

        ' A row index outside filaY leaves both labels where they are.
        If fila < 0 OrElse fila >= filaY.Length Then Exit Sub
        Dim izquierda As Integer = margen + col * (colAncho + canaleta)
        Dim arriba As Integer = filaY(fila)

        rotulo.SetBounds(izquierda, arriba, anchoRotulo, alto)
        rotulo.TextAlign = ContentAlignment.MiddleLeft

        valor.SetBounds(izquierda + anchoRotulo, arriba, colAncho - anchoRotulo, alto)
        valor.TextAlign = ContentAlignment.MiddleRight
    End Sub

    ''' <summary>
    ''' Caps the header restyle: the customer value is 11 pt semibold dark, while seller and
    ''' warehouse get 9 pt in the soft colour.
    ''' </summary>
    Private Sub EstiloCabecera()
        ' El valor del cliente se queda en seminegrita y oscuro para que resalte.
        If LblClie IsNot Nothing Then
            LblClie.Font = New Font("Segoe UI Semibold", 11.0F, FontStyle.Regular)
            LblClie.ForeColor = TINTA
        End If
        For Each c In {LblVendedor, LblAlm}
            If c Is Nothing Then Continue For
            c.Font = New Font("Segoe UI", 9.0F, FontStyle.Regular)
            c.ForeColor = TINTA_SUAVE
        Next
    End Sub

    ' ============================================================
    ' Paleta de colores de la seccion de pedido.
    ' ============================================================

#End Region

    ''' <summary>
    ''' A taxpayer RUC with document type "03" is switched to "01" and the header is re-edited
    ''' before the ticket starts. The ticket only begins when VerificarCaja finds or opens a
    ''' register, so without one nothing is created.
    ''' </summary>
    Public Sub NuevaOrden()
        '   Cliente con RUC debe forzarse tipo Factura aunque el evento TextChanged no dispare
        '   (caso típico: pedido retomado donde TxtRuc ya viene con valor al llamar a Ticket)
        If EsRucContribuyente(TxtRuc.Text.Trim()) AndAlso Conexion.TipDoc = "03" Then
            Conexion.TipDoc = "01"
            optFac.Checked = True
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Cliente con RUC: el tipo de doc se corrigió automáticamente a Factura.", MessageBoxEffects.MessageType.Warning)
            EditaHeader()
        End If
        If VerificarCaja() = True Then
            Ticket(Conexion.TipDoc)
        End If
    End Sub

    ''' <summary>
    ''' Clears every customer, item and total field and sets Enabled from Opcion. The closing
    ''' HabilitaDespacho(False) then disables TxtDesde, TxtDir, TxtDis and TxtAlm, so those stay
    ''' disabled even when Opcion is True.
    ''' </summary>
    Public Sub HabilitaObjetos(ByVal Opcion As Boolean)
        TxtDir.Text = ""
        TxtDis.Text = ""
        TxtRuc.Text = ""
        TxtIdVen.Text = ""
        TextBox1.Text = ""
        LblClie.Text = ""
        LblMesa.Text = ""
        LblAnticipos.Text = ""
        LblDscto.Text = ""
        LblMonto.Text = ""
        Lstorden.Rows.Clear()
        LblVendedor.Text = ""
        optBol.Enabled = Opcion
        optFac.Enabled = Opcion
        ChkDiferido.Enabled = Opcion
        TxtRuc.Enabled = Opcion
        TxtIdVen.Enabled = Opcion
        TextBox1.Enabled = Opcion
        TxtDesde.Enabled = Opcion
        TxtDir.Enabled = Opcion
        TxtDis.Enabled = Opcion
        TxtRuc.Focus()
        HabilitaDespacho(False)
    End Sub

    Private Sub HabilitaDespacho(ByVal Opcion As Boolean)
        TxtDesde.Enabled = Opcion
        TxtAlm.Enabled = Opcion
        TxtDir.Enabled = Opcion
        TxtDis.Enabled = Opcion
    End Sub

    ''' <summary>
    ''' Backslashes and quotes in the user id are escaped before the role lookup. Only the "Usuario"
    ''' role has document type and customer locked by Opcion; every other role always keeps them
    ''' editable.
    ''' </summary>
    Public Sub HabilitaEditar(ByVal Opcion As Boolean)
        Dim Rol = BuscarDato("SELECT ROL FROM tbl_usuarios WHERE ID='" & Replace(Replace(_usuarioLogueado, "\", "\\"), "'", "''") & "'", 0)
        If Rol = "Usuario" Then
            optBol.Enabled = Opcion
            optFac.Enabled = Opcion
            TxtRuc.Enabled = Opcion
        Else
            optBol.Enabled = True
            optFac.Enabled = True
            TxtRuc.Enabled = True
        End If

        ChkDiferido.Enabled = Opcion
        TxtIdVen.Enabled = Opcion
        TextBox1.Enabled = Opcion
        TextBox1.Focus()
    End Sub

    Public Sub HabilitaEdicion(ByVal Opcion As Boolean)
        btnAnticipoOrder.Enabled = Opcion
        btnprintOrder.Enabled = Opcion
        btnValidaPromo.Enabled = Opcion
        btnDelorder.Enabled = Opcion
        btncliente.Enabled = Opcion
        btnToolsOrder.Enabled = Opcion
    End Sub

    ''' <summary>
    ''' Remembers this box as the last focused control. The advance button is only switched on when
    ''' both customer and seller labels are yellow, and it is never switched off here.
    ''' </summary>
    Private Sub TextBox1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.GotFocus
        LastControl = Me.TextBox1
        If LblClie.BackColor = Color.Yellow AndAlso LblVendedor.BackColor = Color.Yellow Then
            btnAnticipoOrder.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' An empty box plus F1 opens the article search, which adds the chosen item through
    ''' AgregarItemEnter. A non-empty box plus Enter (key code 13) adds the typed item directly.
    ''' </summary>
    Private Sub TextBox1_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBox1.KeyDown
        If TextBox1.Text.Trim.Length = 0 Then
            If e.KeyCode = Keys.F1 Then
                LastControl = Me.TextBox1 ' Fijar el control para que AgregarItemEnter() encuentre la descripción
                TextBox1.Focus()
                Buscar.Tag = "Articulo"
                Buscar.AlSeleccionar = Sub()
                                           AgregarItemEnter(1)
                                       End Sub
                ' A non-numeric warehouse text gives Val = 0, which is passed as the search's
                ' warehouse id.
                Buscar.IdAlmacen = CInt(Val(TxtAlm.Text))
                Buscar.ShowDialog()
            End If
        ElseIf TextBox1.Text.Trim.Length > 0 Then
            If e.KeyCode = 13 Then
                AgregarItemEnter(1)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Looks for an open register (estado=0) on this terminal's series and stores its id in
    ''' IdCajaActiva, returning True. With none, IdCajaActiva is 0 and an administrator gets the
    ''' register dialog followed by a second query. Other users get a new open register with total
    ''' 0, and its newest id is read back. A failed auto-open logs the error, shows it, clears
    ''' FLPOrdenes and returns False.
    ''' </summary>
    Public Function VerificarCaja() As Boolean
        Dim Ds As New DataSet
        Ds = CargaDS("select id from tbl_cajah where estado=0 AND serie=" & Lblterminal)
        If Ds.Tables(0).Rows.Count = 0 Then
            IdCajaActiva = 0
            VerificarCaja = False
            If Rol = "Administrador" Then
                caja.ShowDialog()
                Dim Ds2 As New DataSet
                Ds2 = CargaDS("select id from tbl_cajah where estado=0 AND serie=" & Lblterminal)
                If Ds2.Tables(0).Rows.Count > 0 Then
                    IdCajaActiva = Ds2.Tables(0).Rows(0)("id")
                    VerificarCaja = True
                End If
                Ds2.Dispose()
            Else
                Try
                    '   Auto-apertura de caja para usuarios no administradores al intentar emitir.
                    UpdateRegistrosS("INSERT INTO tbl_cajah (serie, Usuario, Fecha, Horaa, Total, Estado, AbiertoPor) " &
                                     "VALUES (" & Lblterminal & ", " & IdentidadSesion.UsuarioParaSql() & ", CURRENT_DATE, CURRENT_TIME, 0, 0, " & IdentidadSesion.UsuarioParaSql() & ")")
                    Dim dsAuto As New DataSet
                    dsAuto = CargaDS("select id from tbl_cajah where estado=0 AND serie=" & Lblterminal & " order by id desc limit 1")
                    If dsAuto.Tables(0).Rows.Count > 0 Then
                        IdCajaActiva = dsAuto.Tables(0).Rows(0)("id")
                        VerificarCaja = True
                        MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Caja aperturada automáticamente.", MessageBoxEffects.MessageType.Success)
                    End If
                    dsAuto.Dispose()
                Catch ex As Exception
                    EventLogHelper.LogError("DocumentoEmis.VerificarCaja auto-apertura", ex, Nothing)
                    MessageBox.Show(Main, "No se pudo abrir la caja automáticamente: " & ex.Message, "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    FLPOrdenes.Controls.Clear()
                End Try
            End If
        Else
            IdCajaActiva = Ds.Tables(0).Rows(0)("id")
            VerificarCaja = True
        End If
        Ds.Dispose()
    End Function

    '   TxtRuc (panel superior izquierdo) se usa como CLIENTE en ventas
    '   y mesa/pedido en restaurante/pedido tactil. Se actualiza el hint "Cliente" <-> "Mesa"
    '   manteniendo visible el control.
    Public Sub AplicarTituloCampoCliente()
        Try
            Dim ts As String
            ' Mesa shows only in working mode 1 with a positive table number: "5" gives Mesa,
            ' while "", "0" or any other mode gives Cliente. The control is refreshed only when
            ' the hint actually changes.
            If BDTools.ModoTrabajo = 1 AndAlso Val(LblMesa.Text.Trim()) > 0 Then
                ts = "Mesa"
            Else
                ts = "Cliente"
            End If
            If TxtRuc.Hint <> ts Then
                TxtRuc.Hint = ts
                TxtRuc.Refresh()
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Any change to the table label, including HabilitaObjetos blanking it, re-evaluates the hint.
    ''' </summary>
    Private Sub LblMesa_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LblMesa.TextChanged
        AplicarTituloCampoCliente()
    End Sub

End Class
