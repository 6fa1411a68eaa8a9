Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Windows.Forms
Imports MySql.Data.MySqlClient
Imports RalraLio

''' <summary>
''' Punto de venta: un pedido se cobra desde los medios de pago del POS y termina en un
''' comprobante guardado con sus pagos; un cupón prepagado se emite, se cobra en caja y se
''' imprime y el reporte de cupones muestra su situación. Luego las reglas del cupón y
''' del cobro en que se apoyan esos trabajos. Además el formulario de venta: el registro abre un
''' comprobante con sus líneas y su Nuevo abre el formulario con sus listas, y el diálogo de tarjeta o
''' cupón del POS lista sus marcas; Almacenes abre y lista los almacenes.
''' </summary>
Public Class PuntoDeVentaTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts with the company connection,
    ''' the RUC copied into Declaraciones and the printer folder variable set before any form or
    ''' service runs.
    ''' </summary>
    Public Sub New()
        TestDb.ConectarEmpresa()
        Declaraciones.RucdeEmpresa = TestDb.RucEmpresa
        Environment.SetEnvironmentVariable("RALRALIO_PRINTER_DIR", Path.Combine(Path.GetTempPath(), "p02_prn"))
    End Sub

    ' ── apoyo ──────────────────────────────────────────────────────────

    ''' <summary>Clic de un botón de un formulario que la prueba no muestra.</summary>
    Private Shared Sub Clic(b As Button)
        ' This reflection call raises the protected OnClick directly, so the button fires even on
        ' a form that is never shown. PerformClick would do nothing unless the button could be
        ' selected, meaning visible and enabled.
        GetType(Button).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(b, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Returns the id of an open cash box (estado 0) for the series and creates one first only if
    ''' none exists. Tests can call it repeatedly and share the same box.
    ''' </summary>
    Private Shared Function CajaAbierta(serie As Integer) As Integer
        ' INSERT … SELECT FROM DUAL WHERE NOT EXISTS makes the insert conditional in one
        ' statement, so a second call inserts nothing.
        Sql("INSERT INTO tbl_cajah (serie, Usuario, Fecha, Horaa, Total, Estado, AbiertoPor) SELECT @s,'admin',CURRENT_DATE,CURRENT_TIME,0,0,'admin' " &
            "FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM tbl_cajah WHERE serie=@s AND estado=0)", New MySqlParameter("@s", serie))
        ' If earlier runs left several open boxes for the series, MAX(id) picks the newest one.
        Return Convert.ToInt32(Sql("SELECT MAX(id) FROM tbl_cajah WHERE serie=@s AND estado=0", New MySqlParameter("@s", serie)))
    End Function

    ''' <summary>Pedido nuevo de la serie 1 para el cliente con dos líneas (2 × 3.00 y 1 × 1.50).</summary>
    Private Shared Function PedidoNuevo(cliente As String) As Integer
        ' The next sale number is one past the larger maximum of the header and detail tables for
        ' terminal 1. This avoids reusing a number that has detail rows but no header. For
        ' example, a header max of 41 and a detail max of 43 give 44; on empty tables IFNULL makes
        ' it 1.
        Dim n = Convert.ToInt32(Sql("SELECT GREATEST((SELECT IFNULL(MAX(id_venta),0) FROM tbl_pedidoh WHERE id_terminal=1), (SELECT IFNULL(MAX(id_venta),0) FROM tbl_pedidod WHERE id_terminal=1))+1"))
        Dim p = {New MySqlParameter("@n", n), New MySqlParameter("@c", cliente)}
        ' The header copies id and name from the client row. If no client has that ruc, no header
        ' is inserted, yet the detail lines below are still written and n is returned.
        DatabaseHelper.ExecuteNonQuery("INSERT INTO tbl_pedidoh (id_terminal,id_venta,id_cliente,Cliente,id_almacen,Estado,TipDoc,Id_listaprecios,Id_condPago,id_vendedor) " &
                                       "SELECT 1,@n,ruc,Nombre,1,1,'03',1,1,'admin' FROM tbl_clientes WHERE ruc=@c", p)
        ' Two lines, 2 × 3.00 and 1 × 1.50, make the 7.50 total that later tests expect.
        DatabaseHelper.ExecuteNonQuery("INSERT INTO tbl_pedidod (id_terminal,id_venta,Secuencia,id_articulo,id_padre,Flag,id_tax,Cantidad,Precio,Estado) VALUES " &
                                       "(1,@n,1,'POS001','POS001','P',1,2,3,0),(1,@n,2,'POS003','POS003','P',1,1,1.5,0)", New MySqlParameter("@n", n))
        Return n
    End Function

    ''' <summary>The jobs the CUPS queue PDF has taken so far (lpstat, done or not).</summary>
    Private Shared Function TrabajosEnCola() As Integer
        ' lpstat with -W all lists completed and pending jobs for the PDF queue, so the count only
        ' grows. Callers compare counts before and after an action.
        Using p = Process.Start(New ProcessStartInfo("lpstat", "-W all -o PDF") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim salida = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            ' Each job is one output line; RemoveEmptyEntries drops the trailing newline, so an
            ' empty queue counts 0.
            Return salida.Split({ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries).Length
        End Using
    End Function

    ''' <summary>El panel de Main en un marco, donde el registro de ventas abre sus documentos.</summary>
    Private Shared Function Panel() As WeifenLuo.WinFormsUI.Docking.DockPanel
        ' On the first call the DockPanel still belongs to Main. It is moved once into a visible
        ' frame with a theme, and later calls find the frame as its form and reuse it, so all
        ' tests share one panel.
        Dim principal = PorDefecto(Of Main)()
        If principal.DockPanel.FindForm() Is principal Then
            principal.DockPanel.Theme = New WeifenLuo.WinFormsUI.Docking.VS2015BlueTheme()
            Dim marco As New Form With {.Size = New Drawing.Size(1000, 700)}
            marco.Controls.Add(principal.DockPanel)
            marco.Show()
        End If
        Return principal.DockPanel
    End Function

    ''' <summary>Registro de ventas en el panel, filtrado a la boleta 1-numero y con su fila elegida.</summary>
    Private Shared Function Registro(numero As Integer) As RegistrodeVentas
        ' Shows the register docked as a document, filters it to type 03, series 1 and the given
        ' number, and loads it through its private Documentos. Selecting Items(0) throws if no row
        ' matched.
        Dim reg As New RegistrodeVentas()
        reg.Show(Panel(), WeifenLuo.WinFormsUI.Docking.DockState.Document)
        reg.Dttipo.SelectedValue = "03"
        reg.TxtIdSerie.Text = "1" : reg.TxtIdDocumento.Text = numero.ToString()
        Llamar(reg, "Documentos")
        reg.LstDetalle.Items(0).Selected = True
        Return reg
    End Function

    ''' <summary>Boleta emitida de un pedido nuevo (POS001 × 2, POS003 × 1) abierta con doble clic en el registro.</summary>
    Private Shared Function VentaAbierta() As Venta
        ' The pedido is turned into a boleta, whose number is used to filter the register. The
        ' double-click handler opens a Venta in the shared panel, and Last() takes the newest one
        ' added.
        Dim boleta = Conexion.ComprobantePedido("03", 1, PedidoNuevo("45678912"), 0)
        TestUi.Clic(Registro(boleta), "LstDetalle_DoubleClick")
        Return Panel().Contents.OfType(Of Venta)().Last()
    End Function

    ''' <summary>Nuevo ítem en la venta: el diálogo recibe código y cantidad y se guarda; devuelve los mensajes.</summary>
    Private Shared Function AgregarItem(v As Venta, codigo As String, cantidad As String) As List(Of String)
        ' Any dialog other than VentaItem goes to Aceptar, which collects its text in mensajes. An
        ' empty list therefore means no message box appeared.
        Dim mensajes As New List(Of String)
        ConDialogos(Sub() TestUi.Clic(v, "CmdNuevo_Click"),
                    Function(f)
                        If TypeOf f IsNot VentaItem Then Return Aceptar(f, mensajes)
                        Dim item = CType(f, VentaItem)
                        item.TxtCodigo.Text = codigo
                        item.TxtCantidad.Text = cantidad
                        ' The click and Close are posted with BeginInvoke so they run once the
                        ' modal dialog's message loop is running. Close is needed because the
                        ' dialog stays open after a saved line.
                        f.BeginInvoke(New MethodInvoker(Sub()
                                                            item.CmdAceptar.PerformClick()
                                                            f.Close()
                                                        End Sub))
                        Return True
                    End Function)
        Return mensajes
    End Function

    ' ── los trabajos ───────────────────────────────────────────────────

    <Fact>
    Public Sub PuntoDeVenta_ElMedioDePagoCobraYEmiteElComprobante()
        ' An open box for series 1 is required; Cobro_SinCajaAbiertaNoRegistraElPago shows the
        ' refusal without one.
        CajaAbierta(1)
        ' The series prints its 80 mm ticket (type 2) on the CUPS queue PDF that test.sh installs.
        Sql("REPLACE INTO tbl_imprinters (td, serie, terminal, Impresora, Tipo, Papel, Driver) VALUES ('03',1,@t,'PDF',2,2,0)",
            New MySqlParameter("@t", My.Computer.Name))
        ' The queue count is taken before printing so the check below measures only this test's
        ' job, whatever earlier runs left.
        Dim trabajos = TrabajosEnCola()
        TestUi.UsarLogoDePrueba()
        Dim pedido = PedidoNuevo("45678912")
        ' These shared Conexion values tell the POS form which terminal, pedido and document type
        ' it is charging.
        Conexion.Lblterminal = 1 : Conexion.LblCorrelativo = pedido : Conexion.TipDoc = "03"
        Dim pos = PorDefecto(Of DocumentoEmis)()
        ' The amount 7.50 matches the pedido's two lines.
        Miembro(Of TextBox)(pos, "TxtRuc").Text = "45678912"
        Miembro(Of Label)(pos, "LblMonto").Text = "7.50"
        Miembro(Of Label)(pos, "LblAnticipos").Text = "0.00"

        ' This fills FLPOrdenes with one button per payment method for 7.50 with no advance;
        ' Single below fails unless exactly one is EFECTIVO.
        pos.MostrarMediosDePago(7.5, 0)
        Dim efectivo = Miembro(Of FlowLayoutPanel)(pos, "FLPOrdenes").Controls.OfType(Of Button)().Single(Function(b) b.Text = "EFECTIVO")
        Dim mensajes As New List(Of String), cobro As CobrarCaja = Nothing
        ' Clicking EFECTIVO opens CobrarCaja modally. The handler types 10, posts a click on
        ' Guardar and does not close the window itself, so cerro being True shows that saving
        ' closed it.
        Dim cerro = ConDialogos(Sub() Clic(efectivo),
                                Function(f)
                                    If TypeOf f IsNot CobrarCaja Then Return Aceptar(f, mensajes)
                                    cobro = CType(f, CobrarCaja)
                                    Miembro(Of TextBox)(f, "TxtPago").Text = "10"
                                    Dim guardar = Miembro(Of Button)(f, "CmdGuardar")
                                    f.BeginInvoke(New MethodInvoker(AddressOf guardar.PerformClick))
                                    Return True
                                End Function)

        Assert.True(cerro, "la ventana de cobro no se cerró sola")
        Assert.NotNull(cobro)
        ' The sale is found through its comment, which links it to the pedido: pedido 42 gives
        ' "Pedido:001-000042". Exactly one sale must carry it.
        Dim v = DatabaseHelper.ExecuteQuery("SELECT id_venta, id_cliente, Venta FROM tbl_ventah WHERE TipDoc='03' AND id_terminal=1 AND comentarios=@c",
                                            New MySqlParameter("@c", $"Pedido:001-{pedido:000000}")).Rows
        Assert.Equal(1, v.Count)
        Assert.Equal("45678912", v(0)("id_cliente").ToString())
        Assert.Equal(7.5D, Convert.ToDecimal(v(0)("Venta")))
        ' The ticket is printed to PDF through the document print path.
        Dim ticket = Directory.GetFiles(Path.Combine(Path.GetTempPath(), "CajaTickets"), $"*-03-B001-{CInt(v(0)("id_venta")):0000000}.pdf").Single()
        Assert.True(New FileInfo(ticket).Length > 2000, "ticket PDF vacío")
        ' Exactly one new job must have reached the PDF queue.
        Assert.Equal(trabajos + 1, TrabajosEnCola())
        Dim pago = DatabaseHelper.ExecuteQuery("SELECT id_tpago, Pago, Dinero, Cambio FROM tbl_pagos WHERE TipDoc='03' AND id_terminal=1 AND Id_venta=@v",
                                               New MySqlParameter("@v", v(0)("id_venta"))).Rows
        Assert.Equal(1, pago.Count)
        ' The payment row is type 1, amount 7.50, cash 10 and change 2.50, which is 10 − 7.50.
        Assert.Equal({1D, 7.5D, 10D, 2.5D}, {pago(0)(0), pago(0)(1), pago(0)(2), pago(0)(3)}.Select(Function(x) Convert.ToDecimal(x)).ToArray())
        ' After billing, the pedido header moves to estado 5, and no pending payment rows remain
        ' for its number.
        Assert.Equal(5, Convert.ToInt32(Sql("SELECT Estado FROM tbl_pedidoh WHERE id_terminal=1 AND id_venta=@n", New MySqlParameter("@n", pedido))))
        Assert.Equal(0L, Convert.ToInt64(Sql("SELECT COUNT(*) FROM tbl_pagosp WHERE id_terminal=1 AND Id_venta=@n", New MySqlParameter("@n", pedido))))
    End Sub

    <Fact>
    Public Sub CuponPrepagado_SeEmiteSeCobraEnCajaYSeImprime()
        ' The box id is kept to check that the coupon and its cash movement point to this box.
        Dim caja = CajaAbierta(1)
        Dim res = CuponService.EmitirPrepagado(25D, 30, "ANA TORRES", 1, 1, "admin")

        Assert.True(res.Ok, res.Mensaje)
        Dim c = DatabaseHelper.ExecuteQuery("SELECT Origen, Limite, Estado, id_caja_emision FROM tbl_cuponh WHERE id_cupon=@id", New MySqlParameter("@id", res.IdCupon)).Rows(0)
        ' The values are compared as text, so Limite must read exactly "25.00" and Estado "0".
        Assert.Equal({"PREPAGADO", "25.00", "0", caja.ToString()}, {c(0), c(1), c(2), c(3)}.Select(Function(x) x.ToString()).ToArray())
        ' Issuing a prepaid coupon also records a 25.00 movement of type CU in the open box,
        ' referenced by the coupon id.
        Assert.Equal(25D, Convert.ToDecimal(Sql("SELECT Monto FROM tbl_cajad WHERE id=@c AND Tipo='CU' AND Referencia=@r",
                                                New MySqlParameter("@c", caja), New MySqlParameter("@r", "CUPON PREPAGADO " & res.IdCupon))))
        ' GenerarEImprimir returns a file path. Its first four bytes must be the %PDF signature,
        ' and the QR string it prints must pass signature validation.
        Dim pdf = New PDFCupon().GenerarEImprimir(res, "", False)
        Assert.Equal("%PDF", Encoding.ASCII.GetString(File.ReadAllBytes(pdf), 0, 4))
        Assert.True(CuponService.ValidarEntrada(res.CadenaQR).FirmaValida)
    End Sub

    <Fact>
    Public Sub ReporteCupones_MuestraLaSituacionYFiltra()
        ' One coupon stays vigente. The other is redeemed in full (8.00) against a sale number no
        ' real sale uses.
        Dim vigente = CuponService.EmitirCortesia(12D, 10, "VIGENTE P02", "admin")
        Dim redimido = CuponService.EmitirCortesia(8D, 10, "REDIMIDO P02", "admin")
        Assert.True(CuponService.EjecutarRedencion(redimido.IdCupon, "03", 1, 999001, 8D, 0, "admin").Ok)

        ' The form is never shown, so the list checked here is the one filled while the form is
        ' built.
        Using frm As New frmReporteCupones()
            Dim lista = Miembro(Of ListView)(frm, "lista")
            ' Column 4 holds the situation. Single fails if a coupon id appears on more than one
            ' row.
            Dim situacion = Function(id As String) lista.Items.Cast(Of ListViewItem)().Single(Function(i) i.Text = id).SubItems(4).Text
            Assert.Equal("VIGENTE", situacion(vigente.IdCupon))
            Assert.Equal("REDIMIDO", situacion(redimido.IdCupon))
            ' Changing the filter refreshes the list. The redeemed coupon stays and the vigente
            ' one disappears.
            Miembro(Of ComboBox)(frm, "cboSituacion").SelectedItem = "REDIMIDO"
            Assert.Contains(lista.Items.Cast(Of ListViewItem)(), Function(i) i.Text = redimido.IdCupon)
            Assert.DoesNotContain(lista.Items.Cast(Of ListViewItem)(), Function(i) i.Text = vigente.IdCupon)
        End Using
    End Sub

    <Fact>
    Public Sub RegistroDeVentas_DobleClicAbreLaVentaConSusLineas()
        Dim v = VentaAbierta()
        ' Sub-item 2 of each line holds the article code, in the pedido's order.
        Assert.Equal({"POS001", "POS003"}, v.LstDetalle.Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(2).Text).ToArray())
        Assert.Equal("45678912", Miembro(Of TextBox)(v, "TxtDato3").Text)
        ' The ids 1 stored in the pedido header must show as names in the three combos.
        Assert.Equal({"ALMACEN PRINCIPAL", "LISTA GENERAL", "CONTADO"}, {v.DtAlm.Text, v.dtlistaprec.Text, v.DtCondPago.Text})
        ' 7.50 is 2 × 3.00 + 1 × 1.50.
        Assert.Equal("7.50", v.LblTotal.Text)
    End Sub

    <Fact>
    Public Sub RegistroDeVentas_NuevoAbreLaVentaConSusListas()
        ' A boleta is created only so the register has a row selected before Nuevo is pressed.
        Dim reg = Registro(Conexion.ComprobantePedido("03", 1, PedidoNuevo("45678912"), 0))
        TestUi.Clic(reg, "btnNuevo_Click")
        ' Nuevo opens a blank Venta tagged "Nuevo". Each of its six lists must be filled, or a new
        ' sale could not be entered.
        Dim v = Panel().Contents.OfType(Of Venta)().Last()
        Assert.Equal("Nuevo", v.Tag)
        Assert.All({v.DtAlm, v.DtCondPago, v.dtlistaprec, v.dtmoneda, Miembro(Of ComboBox)(v, "CboTipDoc"), Miembro(Of ComboBox)(v, "dtvendedor")},
                   Sub(c) Assert.NotEqual(0, c.Items.Count))
    End Sub

    <Fact>
    Public Sub ValidarTarjeta_ListaMarcasDeTarjetaYCupones()
        ' The dialog reads the current terminal and pedido from Conexion, so a fresh pedido is set
        ' first.
        Conexion.Lblterminal = 1 : Conexion.LblCorrelativo = PedidoNuevo("45678912")
        Using f As New ValidarTarjeta()
            f.Show()
            ' marcas is a function, so each call reads the combo as it is at that moment, before
            ' and after switching to coupons.
            Dim marcas = Function() f.dtCupon.Items.Cast(Of Object)().Select(Function(i) f.dtCupon.GetItemText(i)).ToArray()
            Assert.Equal({"VISA", "MASTERCARD", "AMERICAN EXPRESS", "DINERS CLUB"}, marcas())
            f.optCupon.Checked = True
            Assert.Equal({"CUPON DE TIENDA"}, marcas())
        End Using
    End Sub

    <Fact>
    Public Sub Almacenes_AbreYListaLosAlmacenes()
        Dim f As New Almacenes()
        f.Show(Panel(), WeifenLuo.WinFormsUI.Docking.DockState.Document)
        ' Dock being Fill is read as the sign that Load ran to its end.
        Assert.Equal(DockStyle.Fill, f.LstDetalle.Dock)                     ' su Load llegó al final
        ' Buscar reloads the list. Sub-item 1 holds the warehouse name.
        f.Buscar()
        Assert.Contains(f.LstDetalle.Items.Cast(Of ListViewItem)(), Function(i) i.SubItems(1).Text = "ALMACEN PRINCIPAL")
        f.Close()
    End Sub

    ' ── reglas y errores ───────────────────────────────────────────────

    <Fact>
    Public Sub Venta_NuevoItemAgregaLaLineaALaVentaAbierta()
        Dim v = VentaAbierta()
        ' Adding POS002 × 3 raises the total from 7.50 to 13.50, so the list prices POS002 at 6.00
        ' / 3 = 2.00.
        Dim mensajes = AgregarItem(v, "POS002", "3")
        Assert.Empty(mensajes)
        Assert.Equal(3, v.LstDetalle.Items.Count)
        Assert.Equal("13.50", v.LblTotal.Text)
        ' The saved header must carry the new total as well. TxtDato2 holds the sale number.
        Assert.Equal(13.5D, Convert.ToDecimal(Sql("SELECT Venta FROM tbl_ventah WHERE TipDoc='03' AND id_terminal=1 AND id_venta=@v",
                                                  New MySqlParameter("@v", Miembro(Of TextBox)(v, "TxtDato2").Text))))
    End Sub

    <Fact>
    Public Sub Venta_NuevoItemSinStockSuficienteNoSeAgrega()
        Dim v = VentaAbierta()
        ' An impossible quantity must show the stock message and leave the two original lines
        ' untouched.
        Dim mensajes = AgregarItem(v, "POS002", "100000")
        Assert.Contains(mensajes, Function(m) m.Contains("No hay disponibilidad suficiente"))
        Assert.Equal(2, v.LstDetalle.Items.Count)
    End Sub

    ' After a saved line the dialog stays open with the quantity empty; the next code alone does not save.
    <Fact>
    Public Sub VentaItem_SegundoCodigoSinCantidadNoSeGuarda()
        Dim v = VentaAbierta()
        Dim fallo As Exception = Nothing
        ' Here the handler clicks synchronously. The first click saves POS002 × 1 and leaves the
        ' quantity empty, and the second click with only a code must neither throw nor save, so
        ' the count ends at 2 + 1 = 3.
        ConDialogos(Sub() TestUi.Clic(v, "CmdNuevo_Click"),
                    Function(f)
                        Dim item = CType(f, VentaItem)
                        item.TxtCodigo.Text = "POS002" : item.TxtCantidad.Text = "1"
                        item.CmdAceptar.PerformClick()
                        item.TxtCodigo.Text = "POS003"
                        fallo = Record.Exception(Sub() item.CmdAceptar.PerformClick())
                        f.Close()
                        Return True
                    End Function)
        Assert.Null(fallo)
        Assert.Equal(3, v.LstDetalle.Items.Count)
    End Sub

    ' An article with no row on the price list does not take the price of the article chosen before it.
    <Fact>
    Public Sub VentaItem_ArticuloSinPrecioNoTomaElPrecioDelAnterior()
        ' Ticks modulo 10^8 gives a code that differs between runs, so the insert does not collide
        ' with an article left by an earlier run.
        Dim sinPrecio = "SP" & (Date.Now.Ticks Mod 100000000).ToString()
        Sql("INSERT INTO tbl_articulos (id, Descripcion, Umedida, id_categorias, id_tax, Inventariable, estado) VALUES (@p, 'SIN PRECIO P02', 'NIU', 1, 1, 0, 1)", New MySqlParameter("@p", sinPrecio))
        Dim v = VentaAbierta()
        ConDialogos(Sub() TestUi.Clic(v, "CmdNuevo_Click"),
                    Function(f)
                        Dim item = CType(f, VentaItem)
                        ' POS002 is chosen first so its price, 2.00, is loaded into the dialog
                        ' before the unpriced code replaces it.
                        item.TxtCodigo.Text = "POS002"
                        item.TxtCodigo.Text = sinPrecio
                        item.TxtCantidad.Text = "1"
                        item.CmdAceptar.PerformClick()
                        f.Close()
                        Return True
                    End Function)
        ' A saved line for the unpriced article must not carry that 2.00.
        Assert.Equal(0L, Convert.ToInt64(Sql("SELECT COUNT(*) FROM tbl_ventad WHERE id_articulo=@p AND Precio=2", New MySqlParameter("@p", sinPrecio))))
    End Sub

    <Fact>
    Public Sub Cupon_SeRedimeUnaSolaVezHastaElConsumoYNoVencido()
        Dim cup = CuponService.EmitirCortesia(10D, 5, "", "admin")
        ' Redeeming 4.00 of a 10.00 coupon applies 4.00. A second redemption is refused although
        ' 6.00 would remain, so a coupon is used once.
        Dim r1 = CuponService.EjecutarRedencion(cup.IdCupon, "03", 1, 999002, 4D, 0, "admin")
        Assert.True(r1.Ok)
        Assert.Equal(4D, r1.Aplicado)
        Assert.False(CuponService.EjecutarRedencion(cup.IdCupon, "03", 1, 999003, 4D, 0, "admin").Ok)

        ' Anular la venta devuelve el cupón a vigente; ya vencido no se puede redimir.
        Assert.True(CuponService.AnularRedencion(cup.IdCupon, 1, 999002, "admin"))
        ' After the annulment returns the coupon to vigente, its expiry is moved to yesterday, so
        ' the only reason left to refuse is the date, and the message must say so.
        Sql("UPDATE tbl_cuponh SET Vencimiento=CURDATE() - INTERVAL 1 DAY WHERE id_cupon=@id", New MySqlParameter("@id", cup.IdCupon))
        Dim r3 = CuponService.EjecutarRedencion(cup.IdCupon, "03", 1, 999004, 4D, 0, "admin")
        Assert.False(r3.Ok)
        Assert.Contains("vencido", r3.Mensaje)
    End Sub

    <Fact>
    Public Sub Cupon_FirmaAlteradaOCodigoInexistenteNoValen()
        Dim cup = CuponService.EmitirCortesia(5D, 5, "", "admin")
        ' The code is the real coupon id followed by "|" and a 64-character signature that does
        ' not match it. A nonexistent code fails validation altogether.
        Assert.False(CuponService.ValidarEntrada(cup.IdCupon & "|" & New String("0"c, 64)).FirmaValida)
        Assert.False(CuponService.ValidarEntrada("NIC-NOEXIST").Ok)
    End Sub

    <Fact>
    Public Sub Cobro_SinCajaAbiertaNoRegistraElPago()
        ' Terminal 977 is used because no test opens a cash box for it.
        Conexion.Lblterminal = 977 : Conexion.LblCorrelativo = 1 : Conexion.TipDoc = "03"
        Dim pos = PorDefecto(Of DocumentoEmis)()
        Miembro(Of Label)(pos, "LblMonto").Text = "5.00"
        Miembro(Of Label)(pos, "LblAnticipos").Text = "0.00"
        Dim mensajes As New List(Of String)
        Using cobro As New CobrarCaja
            cobro.LoadPayments(1, "EFECTIVO")
            ' The handler tells the cobro window apart from the message boxes it raises. Close is
            ' posted after Guardar because a refused save leaves the window open.
            ConDialogos(Sub() cobro.ShowDialog(),
                        Function(f)
                            If f IsNot cobro Then Return Aceptar(f, mensajes)
                            Miembro(Of TextBox)(f, "TxtPago").Text = "5"
                            f.BeginInvoke(New MethodInvoker(Sub()
                                                                Miembro(Of Button)(f, "CmdGuardar").PerformClick()
                                                                f.Close()
                                                            End Sub))
                            Return True
                        End Function)
        End Using
        ' The refusal must be reported, and no pending payment row may exist for terminal 977.
        Assert.Contains(mensajes, Function(m) m.Contains("No hay caja aperturada"))
        Assert.Equal(0L, Convert.ToInt64(Sql("SELECT COUNT(*) FROM tbl_pagosp WHERE id_terminal=977")))
    End Sub

    <Fact>
    Public Sub CobrarYFinalizar_UnClicCorreUnaVez()
        CajaAbierta(1)
        Conexion.Lblterminal = 1
        Dim pos = PorDefecto(Of DocumentoEmis)()
        ' The order grid is emptied so the charge button stops at the empty-order message.
        Miembro(Of DataGridView)(pos, "Lstorden").Rows.Clear()
        MenuEdicion.CargaEdiciones()
        ' The button is looked up after CargaEdiciones has run, so the one clicked is the one
        ' present at that point.
        Dim boton = Miembro(Of FlowLayoutPanel)(pos, "FLPOrdenes").Controls.OfType(Of Button)().Single(Function(b) b.Name = "CmdCobranzaCaja")
        Dim mensajes As New List(Of String)
        ' Two clicks must give exactly two messages. If the handler ran twice per click, there
        ' would be four.
        ConDialogos(Sub()
                        Clic(boton)
                        Clic(boton)
                    End Sub, Function(f) Aceptar(f, mensajes))
        Assert.Equal(2, mensajes.Where(Function(m) m.Contains("No tiene Items el pedido")).Count())
    End Sub

    ' An item made of two components is refused when one of them is out of stock, whichever one it is.
    <Fact>
    Public Sub PuntoDeVenta_ComponenteSinStockNoDejaAgregarElArticulo()
        ' One random key names both articles, so reruns do not collide.
        Dim clave = (Date.Now.Ticks Mod 100000000).ToString()
        Dim padre = "CB" & clave, sinStock = "ZZ" & clave
        For Each a In {padre, sinStock}
            Sql("INSERT INTO tbl_articulos (id, Descripcion, Umedida, id_categorias, id_tax, Inventariable, estado) VALUES (@p, 'COMBO P02', 'NIU', 1, 1, 0, 1)", New MySqlParameter("@p", a))
        Next
        ' Only the parent is priced (9.00 on list 1). Its components are POS001 × 1 and the new
        ' article, which has no stock.
        Sql("INSERT INTO tbl_listadepreciosdn (id, Id_Articulo, Precio) VALUES (1, @p, 9)", New MySqlParameter("@p", padre))
        Sql("INSERT INTO tbl_artcomponente (id_padre, id_articulo, Cantidad) VALUES (@p, 'POS001', 1), (@p, @z, 1)", New MySqlParameter("@p", padre), New MySqlParameter("@z", sinStock))
        Dim pos = PorDefecto(Of DocumentoEmis)()
        ' AgregarItemEnter works on the POS form in the panel, so it is shown if an earlier test
        ' has not already done so.
        If Not pos.Visible Then pos.Show(Panel(), WeifenLuo.WinFormsUI.Docking.DockState.Document)
        Dim pedido = PedidoNuevo("45678912")
        ' Conexion and the form's fields must agree on pedido, price list and warehouse 1, because
        ' the item is added against them.
        Conexion.Lblterminal = 1 : Conexion.LblCorrelativo = pedido : Conexion.TipDoc = "03" : Conexion.ListaPrecios = 1 : Conexion.id_almacen = 1
        Miembro(Of Label)(pos, "LblCor").Text = pedido.ToString()
        Miembro(Of CheckBox)(pos, "ChkDiferido").Checked = False
        Miembro(Of TextBox)(pos, "TxtAlm").Text = "1" : Miembro(Of Label)(pos, "LblAlm").Text = "PRINCIPAL"
        pos.TextBox1.Text = padre
        Dim mensajes As New List(Of String)
        ' The code typed in TextBox1 is added as quantity 1. The refusal must name the component
        ' without stock.
        ConDialogos(Sub() pos.AgregarItemEnter(1), Function(f) Aceptar(f, mensajes))
        Assert.Contains(mensajes, Function(m) m.Contains("No hay stock " & sinStock))
        ' No detail row with this parent may exist. Not even the in-stock POS001 half may be
        ' written.
        Assert.Equal(0L, Convert.ToInt64(Sql("SELECT COUNT(*) FROM tbl_pedidod WHERE id_terminal=1 AND id_venta=@n AND id_padre=@p", New MySqlParameter("@n", pedido), New MySqlParameter("@p", padre))))
    End Sub

    <Fact>
    Public Sub DescuentoGlobalEnCero_ConservaLosPrecios()
        Dim pedido = PedidoNuevo("45678912")
        ' ModoTrabajo 0 is set before the pedido detail is loaded into the POS form by its "03
        ' 001-000042" style key.
        Conexion.Lblterminal = 1 : Conexion.LblCorrelativo = pedido : BDTools.ModoTrabajo = 0
        Dim pos = PorDefecto(Of DocumentoEmis)()
        BDTools.cargadetallepedido("03 001-" & pedido.ToString("000000"))
        Dim boton = Miembro(Of FlowLayoutPanel)(pos, "FLPOrdenes").Controls.OfType(Of Button)().Single(Function(b) b.Name = "CmdDsctoGlobal")
        ' Only FrmDsctoGlobal is answered, by pressing its apply button with the discount left at
        ' zero; any other form is left alone.
        Using r As New Respondedor(Function(f)
                                       If TypeOf f IsNot FrmDsctoGlobal Then Return False
                                       Respondedor.Pulsar(f, "Aplicar descuento")
                                       Return True
                                   End Function)
            Clic(boton)
        End Using
        ' A zero global discount must leave the pedido total at 7.50.
        Assert.Equal(7.5D, Convert.ToDecimal(Sql("SELECT Venta FROM tbl_pedidoh WHERE id_terminal=1 AND id_venta=@n", New MySqlParameter("@n", pedido))))
    End Sub

    ' ── documento cerrado o anulado ─────────────────────────

    ' Ctrl+G en una venta cerrada (estado 3, Guardar deshabilitado) no reescribe su cabecera.
    <Fact>
    Public Sub Venta_CerradaNoSeGuardaConCtrlG()
        Dim v = VentaAbierta()
        Dim num = New MySqlParameter("@v", CInt(Miembro(Of TextBox)(v, "TxtDato2").Text))
        ' The sale is closed in the database and then reloaded, so the form takes the closed state
        ' before Ctrl+G is tried.
        Sql("UPDATE tbl_ventah SET Estado=3, Comentarios='CERRADA' WHERE TipDoc='03' AND id_terminal=1 AND id_venta=@v", num)
        v.CargaDocumento(1, CInt(num.Value), "03")
        Miembro(Of TextBox)(v, "TxtComent").Text = "NO SE GUARDA"
        ' Ctrl+G goes through the form's KeyDown handler, the same path as the keyboard shortcut.
        Llamar(v, "Venta_KeyDown", v, New KeyEventArgs(Keys.Control Or Keys.G))
        ' The header comment must still read CERRADA, proving the typed text was never written.
        Assert.Equal("CERRADA", Sql("SELECT Comentarios FROM tbl_ventah WHERE TipDoc='03' AND id_terminal=1 AND id_venta=@v", New MySqlParameter("@v", num.Value)))
    End Sub

    ' En el registro, una boleta anulada se puede ver, pero no anular ni emitirle notas otra vez.
    <Fact>
    Public Sub RegistroDeVentas_AnuladaSoloSeVe()
        Dim boleta = Conexion.ComprobantePedido("03", 1, PedidoNuevo("45678912"), 0)
        ' Estado 99 marks the boleta as annulled before the register loads it.
        Sql("UPDATE tbl_ventah SET Estado=99 WHERE TipDoc='03' AND id_terminal=1 AND id_venta=@v", New MySqlParameter("@v", boleta))
        Dim reg = Registro(boleta)
        ' MouseEvento sets the menu and toolbar state for the selected row. Annul and credit note
        ' must be off, while viewing the PDF stays on.
        Llamar(reg, "MouseEvento")
        Assert.False(Miembro(Of Qios.DevSuite.Components.QMenuItem)(reg, "mnuanular").Enabled)
        Assert.False(Miembro(Of Qios.DevSuite.Components.QMenuItem)(reg, "mnuNCredito").Enabled)
        Assert.False(Miembro(Of ToolStripButton)(reg, "btnanular").Enabled)
        Assert.True(Miembro(Of Qios.DevSuite.Components.QMenuItem)(reg, "mnuVerPDF").Enabled)
        reg.Close()
    End Sub
End Class
