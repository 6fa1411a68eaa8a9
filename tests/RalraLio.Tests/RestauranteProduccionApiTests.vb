Imports System.Net
Imports System.Reflection
Imports System.Windows.Forms
Imports MySql.Data.MySqlClient
Imports RalraLio

''' <summary>
''' Restaurante, cocina, delivery, producción y servidor de la API: salones, mesas, áreas de
''' preparación con PIN de estación, modificadores; el pedido de una mesa llega al monitor de
''' cocina como comanda, se divide y se cobra; recetas, producción por lote (consume los insumos),
''' cierre, anulación y variaciones; la API HTTP que arranca el programa, probada con pedidos HTTP
''' reales en 127.0.0.1. Luego las reglas y errores en que se apoyan.
''' </summary>
Public Class RestauranteProduccionApiTests
    ''' <summary>
    ''' Shared by every test in the class and never reset, so it keeps growing for the whole run;
    ''' Clave appends it so two keys made in the same millisecond still differ.
    ''' </summary>
    Private Shared _sec As Integer = 0
    ''' <summary>
    ''' Base address of the started API; empty means Api has not run yet, and Api returns at once
    ''' when it is set, so the server is started only once per run.
    ''' </summary>
    Private Shared _api As String = ""
    ''' <summary>
    ''' Bearer token of the device Api registers; Http sends it whenever the caller passes no token
    ''' of its own.
    ''' </summary>
    Private Shared _token As String = ""
    ''' <summary>
    ''' Seeded from a new Guid's hash rather than the clock, so runs started at the same instant do
    ''' not draw the same supervisor or station PINs.
    ''' </summary>
    Private Shared ReadOnly Azar As New Random(Guid.NewGuid().GetHashCode())

    ''' <summary>
    ''' xUnit builds a new instance for each test, so the company connection is made again before
    ''' each one.
    ''' </summary>
    Public Sub New()
        TestDb.ConectarEmpresa()
        ' Filled only when empty, so a company already set by an earlier test stays in place.
        If String.IsNullOrEmpty(Declaraciones.RucdeEmpresa) Then Declaraciones.RucdeEmpresa = TestDb.RucEmpresa
    End Sub

    ' ── apoyo ──────────────────────────────────────────────────────────

    ''' <summary>Marca el PIN en el diálogo de autorización de supervisor (frmAutorizacion) que se abra.</summary>
    Private Shared Function MarcarPin(pin As String) As Timer
        ' A Windows Forms timer ticks on the UI thread's message loop, so it still fires while the
        ' code under test sits inside the modal authorization dialog; it checks every 100 ms.
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               ' Works on a copy of OpenForms because validating can close the
                               ' dialog and change the collection while it is being walked.
                               For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                   If TypeOf f Is frmAutorizacion Then
                                       ' Stopped before typing, since the dialog keeps pumping
                                       ' messages and a later tick would otherwise type the PIN a
                                       ' second time.
                                       t.Stop()
                                       For Each d As Char In pin
                                           Llamar(f, "Digito", d.ToString())
                                       Next
                                       ' Validar runs only after every digit is in, so the dialog
                                       ' checks the whole PIN at once.
                                       Llamar(f, "Validar")
                                   End If
                               Next
                           End Sub
        t.Start()
        ' The caller stops the returned timer after the guarded call; if no dialog ever opened, it
        ' would keep ticking until then.
        Return t
    End Function

    Private Shared Function Clave() As String
        ' Bumped before building the key, so the first key of a run ends in 1.
        _sec += 1
        ' Time to the millisecond plus the counter, e.g. 10:15:30.123 with counter 4 gives
        ' "1015301234"; unique within one run, which is what ids, names and tokens here rely on.
        Return $"{Now:HHmmssfff}{_sec}"
    End Function

    ''' <summary>Un artículo con precio en la lista 1 (la del terminal 1 de pedidos).</summary>
    Private Shared Function Articulo(prefijo As String, desc As String, precio As Decimal) As String
        ' Prefix plus key, e.g. "T9C1015301234", so each test works on fresh articles that no
        ' other test touches.
        Dim id As String = prefijo & Clave()
        ' Standard cost 1 for every article is what the recipe cost checks multiply by.
        Sql("INSERT INTO tbl_articulos (id, Descripcion, Umedida, unidad_medida_base, id_categorias, id_tax, Inventariable, estado, costo_estandar) " &
            "VALUES (@i, @d, 'NIU', 'NIU', 1, 1, 1, 1, 1)", Parametro("@i", id), Parametro("@d", desc))
        ' Price list 1 is the one terminal 1 reads, so orders placed on terminal 1 price the
        ' article at this amount.
        Sql("INSERT INTO tbl_listadepreciosdn (id, Id_Articulo, Precio) VALUES (1, @i, @p)", Parametro("@i", id), Parametro("@p", precio))
        Return id
    End Function

    Private Shared Function Area(tipo As Integer, nombre As String, Optional destino As String = "MONITOR") As Integer
        ' The trailing SELECT LAST_INSERT_ID() in the same command gives the new area's id; tipo 1
        ' is used here for salons and delivery channels, tipo 2 for preparation areas.
        Return CInt(Sql("INSERT INTO tbl_areas (Descripcion, Estado, tipo, activo, destino, minutos_alerta) VALUES (@n, 1, @t, 1, @d, 10); SELECT LAST_INSERT_ID();",
                        Parametro("@n", nombre), Parametro("@t", tipo), Parametro("@d", destino)))
    End Function

    ''' <summary>Un pedido abierto de la serie 1 en una mesa nueva, con sus líneas (artículo, cantidad).</summary>
    Private Shared Function PedidoEnMesa(ByRef idMesa As Integer, ParamArray lineas As Object()) As Integer
        ' Each order gets its own new salon, so counts per salon (one occupied table, one
        ' partition) are not disturbed by other tests' tables.
        Dim salon As Integer = Area(1, "SALON T9 " & Clave())
        ' The new table's id goes back through the ByRef argument, so callers can query tables and
        ' partitions by it.
        idMesa = CInt(Sql("INSERT INTO tbl_mesas (Descripcion, Numero, id_area, Estado) VALUES ('MESA T9', '1', @a, 1); SELECT LAST_INSERT_ID();", Parametro("@a", salon)))
        ' The procedure opens an order on terminal 1 and returns a row whose id_venta is the order
        ' number.
        Dim dt As DataTable = DatabaseHelper.ExecuteQuery("CALL sp_api_pedido_nuevo(1, '', 'MESA T9', 'admin', NULL)")
        Dim venta As Integer = Convert.ToInt32(dt.Rows(0)("id_venta"))
        ' Ties the order to its table and opens its first partition; splitting later adds a second
        ' partition row for the same table.
        Sql("INSERT INTO tbl_pedidomesa VALUES (1, @v, @m, 1); INSERT INTO tbl_particiones VALUES (@m, 1, @v, 1)", Parametro("@v", venta), Parametro("@m", idMesa))
        ' The arguments come in pairs (article, quantity), read two at a time; an odd count fails
        ' on the last pair when lineas(i + 1) is out of range.
        For i As Integer = 0 To lineas.Length - 1 Step 2
            Sql("CALL sp_api_pedido_item(1, @v, @a, @c, '')", Parametro("@v", venta), Parametro("@a", lineas(i)), Parametro("@c", lineas(i + 1)))
        Next
        Return venta
    End Function

    Private Shared Function Stock(art As String, Optional alm As Integer = 1) As Decimal
        ' An article with no stock row in that warehouse reads as 0 instead of Nothing, so stock
        ' checks can compare right after an annulment.
        Return Convert.ToDecimal(If(Sql("SELECT Stock_Dispo FROM tbl_stock WHERE id_almacen=@a AND id_articulo=@i", Parametro("@a", alm), Parametro("@i", art)), 0D))
    End Function

    ''' <summary>Un supervisor con PIN y el permiso AUT_ de las acciones dadas.</summary>
    Private Shared Function Supervisor(ParamArray acciones As String()) As String
        ' Next's upper bound is exclusive, so the PIN is always six digits, 100000 to 999998.
        Dim pin As String = Azar.Next(100000, 999999).ToString()
        Dim id As String = "p09sup" & Clave()
        ' Stores the PIN as AutorizacionService.ResumenPin gives it, not the digits themselves,
        ' which is the form authorizations and the API login compare against.
        Sql("INSERT INTO tbl_usuarios (id, Nombres, Estado, pin) VALUES (@u, 'SUPERVISOR P09', 1, @h)", Parametro("@u", id), Parametro("@h", AutorizacionService.ResumenPin(pin)))
        For Each a In acciones
            ' Each action becomes an "AUT_" permission, e.g. "EJECUTARPRODUCCION" gives
            ' "AUT_EJECUTARPRODUCCION"; with no actions the user can log in but authorize nothing.
            Sql("INSERT INTO tbl_controlaccess (id, id_user, Permiso) VALUES (@a, @u, 1)", Parametro("@a", "AUT_" & a), Parametro("@u", id))
        Next
        ' Returns the plain digits, which the tests type into dialogs or send to the API.
        Return pin
    End Function

    ' ── restaurante y cocina ─────────────────────────────

    <Fact>
    Public Sub SalonSeCreaYUnNombreRepetidoSeRechaza()
        ' A unique name, so the later count of exactly one salon can only see rows this test made.
        Dim nombre As String = "SALON P09 " & Clave()
        Using f As New frmSalonEdicion(0)
            DirectCast(Miembro(f, "_txtNombre"), TextBox).Text = nombre
            Llamar(f, "Guardar")
            ' An OK result is how the edit dialog reports that the salon was saved.
            Assert.Equal(DialogResult.OK, f.DialogResult)
        End Using
        ' Salons are areas with tipo 1, looked up by the name just saved.
        Dim id As Integer = CInt(Sql("SELECT id FROM tbl_areas WHERE tipo=1 AND Descripcion=@n", Parametro("@n", nombre)))
        Using s As New frmSalones()
            s.Cargar()
            ' The salon list tags each item with the area id, which is how the new salon is found
            ' in it.
            Assert.Contains(DirectCast(Miembro(s, "_lista"), ListView).Items.Cast(Of ListViewItem)(), Function(i) CInt(i.Tag) = id)
        End Using
        ' El mismo nombre otra vez: se avisa (MessageBox) y no se crea un segundo salón.
        Dim t = Responder(DialogResult.OK)
        ' The same name in lower case, so the duplicate check has to ignore case to refuse it.
        Using f As New frmSalonEdicion(0)
            DirectCast(Miembro(f, "_txtNombre"), TextBox).Text = nombre.ToLower()
            Llamar(f, "Guardar")
            Assert.NotEqual(DialogResult.OK, f.DialogResult)
        End Using
        ' Stopped once the refused save is done, so it answers no later dialog.
        t.Stop()
        ' Only the first salon exists; the refused save added no row.
        Assert.Equal(1, CInt(Sql("SELECT COUNT(*) FROM tbl_areas WHERE tipo=1 AND Descripcion=@n", Parametro("@n", nombre))))
    End Sub

    <Fact>
    Public Sub MesasEnLoteSaltanLosNumerosQueYaTieneElSalon()
        ' A fresh salon, so its tables are only the ones made here.
        Dim salon As Integer = Area(1, "SALON LOTE " & Clave())
        Using f As New frmMesasLote(salon, "SALON")
            DirectCast(Miembro(f, "_numDesde"), NumericUpDown).Value = 1
            DirectCast(Miembro(f, "_numHasta"), NumericUpDown).Value = 3
            Llamar(f, "Crear")
            ' Numbers 1 to 3 on an empty salon give three tables.
            Assert.Equal(3, f.Creadas)
        End Using
        Using f As New frmMesasLote(salon, "SALON")
            DirectCast(Miembro(f, "_numDesde"), NumericUpDown).Value = 2
            DirectCast(Miembro(f, "_numHasta"), NumericUpDown).Value = 5
            Llamar(f, "Crear")
            ' From 2 to 5, numbers 2 and 3 already exist, so only 4 and 5 are made and two are
            ' skipped.
            Assert.Equal(2, f.Creadas)
            Assert.Equal(2, f.Omitidas)
        End Using
        ' Three plus two gives five tables in the salon, with no duplicate numbers.
        Assert.Equal(5, CInt(Sql("SELECT COUNT(*) FROM vw_mesas v JOIN tbl_mesas m ON m.id=v.id WHERE m.id_area=@a", Parametro("@a", salon))))
    End Sub

    <Fact>
    Public Sub AreaConPinDejaEntrarComoEstacion()
        Dim nombre As String = "COCINA P09 " & Clave()
        ' A six-digit station PIN, drawn the same way as supervisor PINs.
        Dim pin As String = Azar.Next(100000, 999999).ToString()
        Dim t = Responder(DialogResult.OK)
        Using f As New frmAreaPreparacionEdicion(0)
            DirectCast(Miembro(f, "_txtNombre"), TextBox).Text = nombre
            ' Index 1 of the destination list is the one later read back as "MONITOR".
            DirectCast(Miembro(f, "_cboDestino"), ComboBox).SelectedIndex = 1
            ' Un PIN que no es de 6 dígitos se avisa y el diálogo sigue abierto...
            DirectCast(Miembro(f, "_txtPin"), TextBox).Text = "12"
            Llamar(f, "Guardar")
            ' Too short a PIN leaves the dialog without an OK result, so nothing is reported as
            ' saved.
            Assert.NotEqual(DialogResult.OK, f.DialogResult)
            ' ...y al corregirlo se guarda sobre la misma área.
            DirectCast(Miembro(f, "_txtPin"), TextBox).Text = pin
            Llamar(f, "Guardar")
            ' The second save on the same dialog reuses the form's state, so there is still one
            ' area for this name, not two.
            Assert.Equal(DialogResult.OK, f.DialogResult)
        End Using
        t.Stop()
        Dim id As Integer = CInt(Sql("SELECT id FROM tbl_areas WHERE tipo=2 AND Descripcion=@n", Parametro("@n", nombre)))
        Assert.Equal("MONITOR", CStr(Sql("SELECT destino FROM tbl_areas WHERE id=@i", Parametro("@i", id))))
        ' The area's stored PIN matches the digits typed.
        Assert.True(ComandasService.PinCorrecto(id, pin))

        ' The station dialog gets the list of stations to check PINs against.
        Using dlg As New frmEstacionPin(ComandasService.Estaciones())
            For Each d As Char In pin
                ' No Validar call follows: typing the sixth digit alone is enough for the dialog
                ' to recognize the station.
                Llamar(dlg, "Digito", d.ToString())
            Next
            Assert.True(dlg.EsEstacion)
            ' The station found is the area just created.
            Assert.Equal(id, dlg.IdAreaAutorizada)
        End Using
    End Sub

    <Fact>
    Public Sub ModificadorElegidoViajaEnLaNotaDeLaComanda()
        Dim grupo As String = "TERMINO P09 " & Clave()
        Using f As New frmModificadorGrupo(0)
            DirectCast(Miembro(f, "_txtNombre"), TextBox).Text = grupo
            ' Guardar is called with a null sender and empty args, as the button's event handler
            ' would get.
            Llamar(f, "Guardar", Nothing, EventArgs.Empty)
        End Using
        Dim idGrupo As Integer = CInt(Sql("SELECT id FROM tbl_modificador_grupos WHERE nombre=@n", Parametro("@n", grupo)))
        Using f As New frmModificadorOpcion(0, idGrupo)
            DirectCast(Miembro(f, "_txtNombre"), TextBox).Text = "TRES CUARTOS"
            Llamar(f, "Guardar", Nothing, EventArgs.Empty)
        End Using
        ' The group has only the one option, so a lookup by group finds it.
        Dim idOpcion As Integer = CInt(Sql("SELECT id FROM tbl_pos_modificadores WHERE id_grupo=@g", Parametro("@g", idGrupo)))
        Dim lomo As String = Articulo("T9L", "LOMO SALTADO", 30D)
        ' Linking the group to the article makes the order ask for its modifiers.
        Sql("INSERT INTO tbl_articulo_modificadores VALUES (@a, @g)", Parametro("@a", lomo), Parametro("@g", idGrupo))
        Dim cocina As Integer = Area(2, "PARRILLA P09 " & Clave())
        ' Without a preparation area the line would not be sent to any kitchen.
        Sql("INSERT INTO tbl_articulo_areas_atencion (id_articulo, id_area) VALUES (@a, @c)", Parametro("@a", lomo), Parametro("@c", cocina))
        Assert.True(frmModificadoresPedido.TieneModificadores(lomo))

        Dim mesa As Integer
        Dim venta As Integer = PedidoEnMesa(mesa, lomo, 1D)
        Using f As New frmModificadoresPedido(1, venta, 1, lomo, "LOMO SALTADO")
            ' Each radio button carries its option id in Tag, so the option just created is picked
            ' by id, not by text.
            Dim opcion = TodosLosControles(f).OfType(Of RadioButton)().First(Function(rb) CInt(rb.Tag) = idOpcion)
            opcion.Checked = True
            Llamar(f, "Guardar")
        End Using
        ' Emitting sends the order's pending lines to their areas as tickets; one area here gives
        ' one ticket.
        Dim r = ComandasService.Emitir(1, venta, "MESA T9", "admin")
        Assert.Equal(1, r.Emitidas)
        Dim c = ComandasService.ComandasDelMonitor(cocina).Single()
        ' The chosen modifier reaches the kitchen as "group: option" in the line's note.
        Assert.Equal(grupo & ": TRES CUARTOS", c.Lineas.Single().Nota)
    End Sub

    ''' <summary>El pedido de una mesa llega al monitor de cocina como comanda, avanza hasta
    ''' entregada, la cuenta se divide y la parte nueva se cobra (boleta).</summary>
    <Fact>
    Public Sub PedidoDeMesaAlMonitorSeDivideYSeCobra()
        Dim cocina As Integer = Area(2, "COCINA MON " & Clave())
        Dim ceviche As String = Articulo("T9C", "CEVICHE", 25D)
        Dim chicha As String = Articulo("T9B", "CHICHA", 8D)
        ' Both articles go to the same kitchen, so both lines land on a single ticket.
        Sql("INSERT INTO tbl_articulo_areas_atencion (id_articulo, id_area) VALUES (@a, @c), (@b, @c)", Parametro("@a", ceviche), Parametro("@b", chicha), Parametro("@c", cocina))
        Dim mesa As Integer
        Dim venta As Integer = PedidoEnMesa(mesa, ceviche, 2D, chicha, 3D)

        ' One ticket, and it goes to the monitor because the area's destination defaults to
        ' "MONITOR".
        Dim r = ComandasService.Emitir(1, venta, "MESA T9", "admin")
        Assert.Equal(1, r.Emitidas)
        Assert.Equal(1, r.AMonitor)
        ' A second emit finds nothing pending, so lines already sent are not sent twice.
        Assert.True(ComandasService.Emitir(1, venta, "MESA T9", "admin").NadaPendiente)
        Using m As New frmMonitorComandas()
            ' Sets the monitor's private current area directly, so the refresh shows this kitchen
            ' without choosing it on screen.
            GetType(frmMonitorComandas).GetField("_areaActual", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(m, cocina)
            Llamar(m, "Refrescar")
            ' Cards are kept by ticket id, so the keys show which tickets are on screen.
            Dim tarjetas = DirectCast(Miembro(m, "_tarjetas"), Dictionary(Of Integer, Panel))
            Dim c = ComandasService.ComandasDelMonitor(cocina).Single()
            Assert.Equal({c.Id}, tarjetas.Keys.ToArray())
            Assert.Equal("MESA T9", c.Mesa)
            ' Quantities come through in line order: two ceviches, three chichas.
            Assert.Equal({2D, 3D}, c.Lineas.Select(Function(l) l.Cantidad).ToArray())
            Llamar(m, "Avanzar", c.Id, "EN_PREPARACION")
            Llamar(m, "Avanzar", c.Id, "LISTA")
            ' El ciclo solo avanza: volver a ENVIADA no cambia nada.
            ComandasService.CambiarEstado(c.Id, "ENVIADA", "COCINA")
            Assert.Equal("LISTA", CStr(Sql("SELECT estado FROM tbl_comandas WHERE id=@i", Parametro("@i", c.Id))))
            Llamar(m, "Avanzar", c.Id, "ENTREGADA")
            ' A delivered ticket leaves the screen, so no cards remain.
            Assert.Empty(tarjetas)
        End Using

        ' Dos chichas pasan a una cuenta nueva en la misma mesa, y esa cuenta se cobra.
        Dim nueva As Integer = DividirCuentaService.Dividir(1, venta, "2:2", "", "CLIENTE B", "admin")
        ' The new account gets the next order number, so it is above the original.
        Assert.True(nueva > venta)
        ' The original was 2 x 25 + 3 x 8 = 74; taking out 2 x 8 = 16 leaves 58.
        Assert.Equal(58D, Convert.ToDecimal(Sql("SELECT Total FROM tbl_pedidoh WHERE id_terminal=1 AND id_venta=@v", Parametro("@v", venta))))
        ' The table now has two open partitions: the original account and the new one.
        Assert.Equal(2, CInt(Sql("SELECT COUNT(*) FROM tbl_particiones WHERE id_mesa=@m AND estado=1", Parametro("@m", mesa))))
        ' "03" issues a boleta for the new account; the result is the document number, with 0
        ' meaning nothing was issued.
        Dim boleta As Integer = Conexion.ComprobantePedido("03", 1, nueva, 0)
        Assert.True(boleta > 0)
        ' The boleta totals the two chichas moved, 2 x 8 = 16.
        Assert.Equal(16D, Convert.ToDecimal(Sql("SELECT Total FROM tbl_ventah WHERE id_terminal=1 AND id_venta=@d AND TipDoc='03'", Parametro("@d", boleta))))
    End Sub

    ''' <summary>Un área con destino impresora: la comanda sale por su impresora (ComandasService desde
    ''' el punto de venta; EscPosComanda en la cola de impresión).</summary>
    <Fact>
    Public Sub ComandaDeAreaConImpresoraSaleImpresa()
        ' A unique printer name, so the file RawPrinterHelper.ArchivoDe gives for it holds only
        ' this test's output.
        Dim impresora As String = "COCINA-P09-" & Clave()
        ' Destination "IMPRESORA" sends the area's tickets to a printer rather than to the
        ' monitor.
        Dim barra As Integer = Area(2, "BARRA " & Clave(), "IMPRESORA")
        Sql("UPDATE tbl_areas SET impresora=@i WHERE id=@a", Parametro("@i", impresora), Parametro("@a", barra))
        Dim pisco As String = Articulo("T9K", "PISCO SOUR", 18D)
        Sql("INSERT INTO tbl_articulo_areas_atencion (id_articulo, id_area) VALUES (@a, @c)", Parametro("@a", pisco), Parametro("@c", barra))
        Dim mesa As Integer
        Dim venta As Integer = PedidoEnMesa(mesa, pisco, 2D)
        Dim r = ComandasService.Emitir(1, venta, "MESA T9", "admin")
        ' The ticket is counted as printed, not as sent to a monitor.
        Assert.Equal(1, r.Impresas)
        Dim idComanda As Integer = CInt(Sql("SELECT id FROM tbl_comandas WHERE id_terminal=1 AND id_venta=@v AND impresa=1", Parametro("@v", venta)))
        ' The printed bytes are read as code page 850.
        Assert.Contains("PISCO SOUR", IO.File.ReadAllText(RawPrinterHelper.ArchivoDe(impresora), Text.Encoding.GetEncoding(850)))
        ' Deleted so the next read shows only what the direct EscPosComanda call writes.
        IO.File.Delete(RawPrinterHelper.ArchivoDe(impresora))
        ' Prints the same ticket again straight through the ESC/POS class, using the id of the
        ' ticket marked printed.
        Assert.True(New EscPosComanda(impresora, DatabaseHelper.ConnectionString).Imprimir(1, venta, barra, "MESA T9", 1, idComanda))
        Dim ticket As String = IO.File.ReadAllText(RawPrinterHelper.ArchivoDe(impresora), Text.Encoding.GetEncoding(850))
        Assert.Contains("PISCO SOUR", ticket)
        Assert.Contains("MESA T9", ticket)
    End Sub

    <Fact>
    Public Sub DividirCuenta_UnaLineaQueNoAlcanzaNoCambiaNada()
        Dim pan As String = Articulo("T9P", "PAN", 1D)
        Dim mesa As Integer
        Dim venta As Integer = PedidoEnMesa(mesa, pan, 2D)
        Dim ex = Assert.ThrowsAny(Of MySqlException)(Sub() DividirCuentaService.Dividir(1, venta, "1:1,1:5", "", "X", "admin"))
        Assert.Contains("no se pueden llevar", ex.Message)
        ' The failed split left the line's quantity as it was.
        Assert.Equal(2D, Convert.ToDecimal(Sql("SELECT Cantidad FROM tbl_pedidod WHERE id_terminal=1 AND id_venta=@v", Parametro("@v", venta))))
        ' And no second partition was opened for the table.
        Assert.Equal(1, CInt(Sql("SELECT COUNT(*) FROM tbl_particiones WHERE id_mesa=@m", Parametro("@m", mesa))))
    End Sub

    <Fact>
    Public Sub LineaSinAreaDePreparacionSeAvisaYNoSeComanda()
        Dim agua As String = Articulo("T9A", "AGUA", 2D)
        Dim mesa As Integer
        Dim venta As Integer = PedidoEnMesa(mesa, agua, 1D)
        Dim r = ComandasService.Emitir(1, venta, "MESA T9", "admin")
        ' A line with no area is not sent anywhere, so nothing counts as pending.
        Assert.True(r.NadaPendiente)
        ' It is reported among the problems rather than failing the emit.
        Assert.Contains(r.Problemas, Function(x) x.Contains("sin área de preparación"))
    End Sub

    ''' <summary>Delivery: al cobrar un pedido de delivery sin dirección de entrega se abre
    ''' frmEntregaDelivery; si se cierra sin datos no se emite, y con los datos se emite.</summary>
    <Fact>
    Public Sub Delivery_CobrarPideLaDireccionDeEntregaYLuegoEmite()
        Dim canal As Integer = Area(1, "DELIVERY P09 " & Clave())
        ' Marking the area as delivery makes orders on its tables delivery orders.
        Sql("UPDATE tbl_areas SET es_delivery=1 WHERE id=@a", Parametro("@a", canal))
        Dim moto As Integer = CInt(Sql("INSERT INTO tbl_mesas (Descripcion, Numero, id_area, Estado) VALUES ('MOTO', '1', @a, 0); SELECT LAST_INSERT_ID();", Parametro("@a", canal)))
        ' A delivery order opened with no table text and no user.
        Dim venta As Integer = Convert.ToInt32(DatabaseHelper.ExecuteQuery("CALL sp_api_pedido_nuevo(1, '', '', '', NULL)").Rows(0)("id_venta"))
        ' Links the order to the delivery table and adds two pizzas in one command.
        Sql("INSERT INTO tbl_pedidomesa VALUES (1, @v, @m, 1); CALL sp_api_pedido_item(1, @v, @a, 2, '')", Parametro("@v", venta), Parametro("@m", moto), Parametro("@a", Articulo("T9D", "PIZZA P09", 30D)))
        Assert.True(DeliveryEntrega.EsDelivery(1, venta))

        ' Cancelling the delivery form is what this responder answers.
        Dim t = Responder(DialogResult.Cancel)
        ' Without delivery details nothing is issued, so the result is 0.
        Assert.Equal(0, Conexion.ComprobantePedido("03", 1, venta, 0))
        t.Stop()

        ' "9" plus the first eight characters of a key, a nine-digit phone that differs between
        ' runs.
        Dim tel As String = "9" & Clave().Substring(0, 8)
        ' Waits for the delivery form that issuing opens and fills it in.
        t = New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each f In Application.OpenForms.OfType(Of frmEntregaDelivery)().ToList()
                                   ' Stopped first so a later tick cannot fill and save the form
                                   ' again while saving.
                                   t.Stop()
                                   DirectCast(Miembro(f, "txtTel"), TextBox).Text = tel
                                   DirectCast(Miembro(f, "txtNom"), TextBox).Text = "Ana Ruiz"
                                   DirectCast(Miembro(f, "txtDir"), TextBox).Text = "Av. Lima 1"
                                   DirectCast(Miembro(f, "txtDis"), TextBox).Text = "Lince"
                                   Llamar(f, "btnGuardar_Click", Nothing, EventArgs.Empty)
                               Next
                           End Sub
        t.Start()
        ' With the form filled in, issuing now goes through.
        Dim boleta As Integer = Conexion.ComprobantePedido("03", 1, venta, 0)
        t.Stop()
        Assert.True(boleta > 0)
        ' The delivery customer is keyed as "CEL" plus the phone.
        Assert.Equal("CEL" & tel, CStr(Sql("SELECT id_cliente FROM tbl_pedidoh WHERE id_terminal=1 AND id_venta=@v", Parametro("@v", venta))))
        ' El próximo pedido de ese teléfono trae la dirección.
        Assert.Equal("Av. Lima 1", DeliveryEntrega.PrefillPorTelefono(tel).Direccion)
    End Sub

    ' ── producción ────────────────────────────────────────────

    ''' <summary>Insumos con stock en el almacén 1 y una receta que rinde 10 con 0.5 de A y 0.2 de B (+5 % de merma).</summary>
    Private Shared Function RecetaConStock(ByRef prod As String, ByRef insA As String, ByRef insB As String) As Integer
        prod = Articulo("T9G", "GALLETA P09", 1D)
        insA = Articulo("T9H", "HARINA P09", 1D)
        insB = Articulo("T9Z", "AZUCAR P09", 1D)
        ' A voucher number from 700000 to 899999 taken from the clock, so repeated runs rarely
        ' reuse one.
        Dim v As Integer = 700000 + CInt(Now.Ticks Mod 200000)
        ' Stocks warehouse 1 with 20 of A at cost 2.5 and 10 of B at cost 4; the stock and
        ' real-cost checks start from these figures.
        Sql("INSERT INTO tbl_inventad (id_almacen, ClaseMov, id_tipmov, Voucher, Secuencia, id_articulo, Cantidad, CostoCompra, id_moneda, estado) " &
            "VALUES (1,'Ingreso',3,@v,1,@a,20,2.5,1,1), (1,'Ingreso',3,@v,2,@b,10,4,1,1)", Parametro("@v", v), Parametro("@a", insA), Parametro("@b", insB))
        Dim t = Responder(DialogResult.OK)
        Using f As New Receta()
            Llamar(f, "Receta_Load", f, EventArgs.Empty)
            ' The search box holds "id — description", the way a picked product appears in it.
            f.TxtProductoBusq.Text = prod & " — GALLETA P09"
            f.TxtRendimiento.Text = "10"
            Dim g As DataGridView = DirectCast(Miembro(f, "MGrid"), DataGridView)
            ' Each tuple is (article, quantity per batch, waste percent): 0.5 of A with none, 0.2
            ' of B with 5 %.
            For Each linea In {(insA, "0.5", "0"), (insB, "0.2", "5")}
                ' Rows.Add returns the new row's index, so the line is filled in place.
                Dim fila As DataGridViewRow = g.Rows(g.Rows.Add())
                fila.Cells("Cantidad").Value = linea.Item2
                fila.Cells("Merma").Value = linea.Item3
                ' Applies the article to the row after quantity and waste are set.
                Llamar(f, "AplicarInsumo", fila, linea.Item1, "INSUMO", "NIU")
            Next
            Llamar(f, "btnGuardar_Click", Nothing, EventArgs.Empty)
            t.Stop()
            ' Returning inside Using still disposes the form; after saving, IdRecetaEditar holds
            ' the new recipe's id.
            Return f.IdRecetaEditar
        End Using
    End Function

    <Fact>
    Public Sub RecetaGuardaSusInsumosYSuCosto()
        Dim prod As String = "", a As String = "", b As String = ""
        Dim rec As Integer = RecetaConStock(prod, a, b)
        Assert.True(rec > 0)
        Assert.Equal(2, CInt(Sql("SELECT COUNT(*) FROM tbl_recetas_detalle WHERE id_receta=@r", Parametro("@r", rec))))
        ' 0.5 x 1.00 + 0.2 x 1.05 x 1.00 (costo estándar 1) = 0.71 por lote de 10.
        Assert.Equal(0.71D, Math.Round(Convert.ToDecimal(Sql("SELECT costo_std_total FROM tbl_recetas WHERE id=@r", Parametro("@r", rec))), 2))
        ' Recalcular costos toma el costo real del inventario (2.5 y 4).
        Sql("CALL sp_recalcular_costo_real(@a); CALL sp_recalcular_costo_real(@b)", Parametro("@a", a), Parametro("@b", b))
        ' Real cost per batch is 0.5 x 2.5 + 0.2 x 1.05 x 4 = 1.25 + 0.84 = 2.09, so 0.209 per
        ' unit of a batch of 10.
        Assert.Equal(0.209D, Math.Round(Convert.ToDecimal(Sql("SELECT costo_real_unit FROM tbl_recetas WHERE id=@r", Parametro("@r", rec))), 3))
    End Sub

    ''' <summary>El lote consume los insumos de su receta e ingresa el terminado; el cierre
    ''' registra la merma real y ajusta el inventario a lo real.</summary>
    <Fact>
    Public Sub ProduccionConsumeSusInsumosYElCierreAjustaALoReal()
        Dim prod As String = "", a As String = "", b As String = ""
        Dim rec As Integer = RecetaConStock(prod, a, b)
        ' One supervisor allowed both to run and to close the batch, so the same PIN serves both
        ' dialogs.
        Dim pin As String = Supervisor("EJECUTARPRODUCCION", "CERRARPRODUCCION")
        ' Los permisos de pantalla (produccion.lotes...) se leen de la sesión iniciada.
        BDTools.SesionAutenticada = True
        Dim idProd As Integer
        Using f As New frmProduccionLote()
            Llamar(f, "frmProduccionLote_Load", f, EventArgs.Empty)
            Dim cboReceta = DirectCast(Miembro(f, "cboReceta"), ComboBox)
            ' The recipe is picked by its text starting with the product id.
            cboReceta.SelectedIndex = cboReceta.Items.Cast(Of Object)().ToList().FindIndex(Function(x) x.ToString().StartsWith(prod))
            Dim cboAlm = DirectCast(Miembro(f, "cboAlmacen"), ComboBox)
            ' Items are read late-bound through their Value, picking warehouse 1.
            cboAlm.SelectedIndex = cboAlm.Items.Cast(Of Object)().ToList().FindIndex(Function(x) CInt(x.Value) = 1)
            ' 200 units on a recipe that yields 10 is 20 batches; the stock checks below use that.
            DirectCast(Miembro(f, "txtCantidad"), TextBox).Text = "200"
            DirectCast(Miembro(f, "txtLote"), TextBox).Text = "L-" & prod
            ' Types the supervisor PIN once running the batch asks for authorization.
            Dim t = MarcarPin(pin)
            Llamar(f, "btnEjecutar_Click", Nothing, EventArgs.Empty)
            t.Stop()
            ' IFNULL gives 0 when no run batch exists, which the next check rejects.
            idProd = CInt(Sql("SELECT IFNULL(MAX(id),0) FROM tbl_producciones WHERE id_receta=@r AND estado=1", Parametro("@r", rec)))
        End Using
        Assert.True(idProd > 0)
        Assert.Equal(10D, Stock(a))          ' 20 - 200/10 x 0.5
        Assert.Equal(5.8D, Stock(b))         ' 10 - 200/10 x 0.2 x 1.05
        Assert.Equal(200D, Stock(prod))

        Using f As New frmCierreProduccion()
            Llamar(f, "frmCierreProduccion_Load", f, EventArgs.Empty)
            Llamar(f, "CargarCaptura", idProd)
            Dim g As DataGridView = DirectCast(Miembro(f, "grid"), DataGridView)
            ' Real use of A set to 11 against the theoretical 10, one unit more.
            g.Rows(0).Cells("cReal").Value = 11D
            g.Rows(0).Cells("cMotivo").Value = 1
            Llamar(f, "RecalcularFila", g.Rows(0))
            DirectCast(Miembro(f, "txtProducidoReal"), TextBox).Text = "190"
            DirectCast(Miembro(f, "cboMotivoTerm"), ComboBox).SelectedIndex = 3
            Dim t = MarcarPin(pin)
            Llamar(f, "btnCerrar_Click", Nothing, EventArgs.Empty)
            t.Stop()
        End Using
        Assert.Equal(190D, Convert.ToDecimal(Sql("SELECT cant_producida_real FROM tbl_producciones WHERE id=@p AND fecha_cierre IS NOT NULL", Parametro("@p", idProd))))
        ' The extra unit of A at its cost of 2.5 gives a waste cost of 2.5.
        Assert.Equal(2.5D, Convert.ToDecimal(Sql("SELECT costo_merma FROM tbl_producciones_detalle WHERE id_produccion=@p AND sec=1", Parametro("@p", idProd))))
        ' Stock follows the real use: 10 - 1 = 9.
        Assert.Equal(9D, Stock(a))
        ' The finished product is set to the 190 really made instead of 200.
        Assert.Equal(190D, Stock(prod))
        BDTools.SesionAutenticada = False
    End Sub

    <Fact>
    Public Sub AnularDevuelveInsumosYNoSePuedeSiElTerminadoYaSalio()
        Dim prod As String = "", a As String = "", b As String = ""
        Dim rec As Integer = RecetaConStock(prod, a, b)
        Dim run As Func(Of Integer) = Function()
                                          ' Estado 0 is a batch saved but not yet run; the
                                          ' procedure then runs it.
                                          Dim id As Integer = CInt(Sql("INSERT INTO tbl_producciones (id_receta, lote, cant_producida, id_almacen_destino, id_usuario, estado) VALUES (@r, 'L', 100, 1, 'admin', 0); SELECT LAST_INSERT_ID();", Parametro("@r", rec)))
                                          Sql("CALL sp_ejecutar_produccion(@i)", Parametro("@i", id))
                                          Return id
                                      End Function
        ' 100 units is 10 batches, using 10 x 0.5 = 5 of A.
        Dim uno As Integer = run()
        Assert.Equal(15D, Stock(a))
        Sql("CALL sp_anular_produccion(@i, 'admin', 'prueba de anulación')", Parametro("@i", uno))
        ' Annulling returns the 5 of A and takes the 100 finished units back out.
        Assert.Equal(20D, Stock(a))
        Assert.Equal(0D, Stock(prod))
        ' Estado 9 marks the batch as annulled.
        Assert.Equal(9, CInt(Sql("SELECT estado FROM tbl_producciones WHERE id=@i", Parametro("@i", uno))))
        ' Si el terminado ya no está en el almacén, la anulación se rechaza.
        Dim dos As Integer = run()
        ' Takes 60 of the second batch's 100 finished units out of the warehouse, so only 40
        ' remain.
        Sql("INSERT INTO tbl_inventad (id_almacen, ClaseMov, id_tipmov, Voucher, Secuencia, id_articulo, Cantidad, CostoCompra, id_moneda, estado) VALUES (1,'Salida',30,@v,1,@p,60,0,1,1)",
            Parametro("@v", 600000 + CInt(Now.Ticks Mod 99999)), Parametro("@p", prod))
        ' Those 100 units can no longer be taken back, so the annulment is refused.
        Dim ex = Assert.ThrowsAny(Of MySqlException)(Sub() Sql("CALL sp_anular_produccion(@i, 'admin', 'prueba de anulación')", Parametro("@i", dos)))
        Assert.Contains("No se puede anular", ex.Message)
        ' Y un lote con más insumo del que hay no se ejecuta.
        Dim tres As Integer = CInt(Sql("INSERT INTO tbl_producciones (id_receta, lote, cant_producida, id_almacen_destino, id_usuario, estado) VALUES (@r, 'L', 5000, 1, 'admin', 0); SELECT LAST_INSERT_ID();", Parametro("@r", rec)))
        ' 5000 units is 500 batches needing 250 of A, with only 15 in stock.
        Assert.Contains("Stock insuficiente", Assert.ThrowsAny(Of MySqlException)(Sub() Sql("CALL sp_ejecutar_produccion(@i)", Parametro("@i", tres))).Message)
    End Sub

    ' ── el servidor de la API, con pedidos HTTP reales ─────

    ''' <summary>Arranca la API como la arranca el programa (ApiServer.Iniciar, con el puerto de
    ''' tbl_servidor_impresion de este equipo) y da de alta un dispositivo.</summary>
    Private Shared Sub Api()
        If _api <> "" Then Return
        ' The API's settings and devices live in the "sociedades" database, not the company's own.
        Dim cs As String = HubEmpresas.CsPara("sociedades")
        ' Un puerto libre de este equipo: otra corrida de las pruebas puede tener su API arriba.
        Dim libre As New Sockets.TcpListener(IPAddress.Loopback, 0)
        libre.Start()
        Dim puerto As Integer = DirectCast(libre.LocalEndpoint, IPEndPoint).Port
        libre.Stop()
        ' Keeps this machine's earlier settings so they can be put back once the server is up.
        Dim antes As DataTable = HubEmpresas.Consultar(cs, "SELECT activo, puerto FROM tbl_servidor_impresion WHERE equipo=@e", Parametro("@e", Environment.MachineName))
        ' Upserts this machine's row as active on the chosen port, the port Iniciar reads.
        HubEmpresas.EjecutarNoQuery(cs, "INSERT INTO tbl_servidor_impresion (equipo, activo, puerto, ip_lan) VALUES (@e, 1, @p, '127.0.0.1') " &
                                        "ON DUPLICATE KEY UPDATE activo=1, puerto=@p", Parametro("@e", Environment.MachineName), Parametro("@p", puerto))
        ' Stopping first means a server left running is replaced by one on the new port.
        ApiServer.Detener()
        ApiServer.Iniciar()
        ' Restored after Iniciar, which has already read the port, so later program runs see the
        ' earlier values.
        If antes.Rows.Count > 0 Then
            HubEmpresas.EjecutarNoQuery(cs, "UPDATE tbl_servidor_impresion SET activo=@a, puerto=@p WHERE equipo=@e",
                                        Parametro("@a", antes.Rows(0)("activo")), Parametro("@p", antes.Rows(0)("puerto")), Parametro("@e", Environment.MachineName))
        End If
        ' Each run registers its own device token, so two runs' devices do not clash.
        _token = "tok-p09-" & Clave()
        HubEmpresas.EjecutarNoQuery(cs, "INSERT INTO tbl_api_dispositivos (token, nombre, id_empresa, id_terminal, modo, activo) VALUES (@t, 'TABLET P09', @e, 1, 'RESTAURANTE', 1)",
                                    Parametro("@t", _token), Parametro("@e", TestDb.RucEmpresa))
        ' Set last, so a failure above leaves it empty and the next call tries again.
        _api = "http://127.0.0.1:" & puerto
    End Sub

    ''' <summary>(código HTTP, cuerpo JSON) de un GET o POST a la API.</summary>
    Private Shared Function Http(metodo As String, ruta As String, Optional cuerpo As String = Nothing, Optional token As String = Nothing) As (Codigo As Integer, Json As Newtonsoft.Json.Linq.JObject, Texto As String)
        Api()
        ' The path is added to the base address, query string included.
        Dim req = DirectCast(WebRequest.Create(_api & ruta), HttpWebRequest)
        req.Method = metodo
        req.Timeout = 20000
        ' Every call sends a bearer token; passing one is how the invalid-token case gets a 401.
        req.Headers("Authorization") = "Bearer " & If(token, _token)
        If cuerpo IsNot Nothing Then
            Dim b = Text.Encoding.UTF8.GetBytes(cuerpo)
            req.ContentType = "application/json; charset=utf-8"
            ' A body means a JSON POST, written as UTF-8 bytes.
            Using s = req.GetRequestStream() : s.Write(b, 0, b.Length) : End Using
        End If
        Dim res As HttpWebResponse
        Try
            ' GetResponse throws for 4xx and 5xx codes.
            res = DirectCast(req.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            ' Those error responses are kept so their status code can be checked; without a
            ' response (timeout, refused) the exception goes to the test.
            res = DirectCast(ex.Response, HttpWebResponse)
        End Try
        Using rd As New IO.StreamReader(res.GetResponseStream())
            Dim txt = rd.ReadToEnd()
            Dim j As Newtonsoft.Json.Linq.JObject = Nothing
            ' Only a body that starts with "{" is parsed, so an HTML page leaves Json Nothing and
            ' is checked through Texto.
            If txt.StartsWith("{") Then j = Newtonsoft.Json.Linq.JObject.Parse(txt)
            res.Close()
            ' The status is returned as a number, e.g. 404 for an unknown route.
            Return (CInt(res.StatusCode), j, txt)
        End Using
    End Function

    <Fact>
    Public Sub ApiArrancaYSusRutasPublicasResponden()
        Assert.Equal(200, Http("GET", "/api/health").Codigo)
        ' Health reports the machine the server runs on.
        Assert.Equal(Environment.MachineName, CStr(Http("GET", "/api/health").Json("equipo")))
        Assert.Contains("<html", Http("GET", "/app").Texto)
        Assert.Equal(200, Http("GET", "/api/app-version").Codigo)
        ' /app/download gives 404 here.
        Assert.Equal(404, Http("GET", "/app/download").Codigo)
        Assert.Equal(404, Http("GET", "/api/no-existe").Codigo)
    End Sub

    <Fact>
    Public Sub DispositivoSeIdentificaYElMozoEntraConSuPin()
        Assert.Equal(TestDb.RucEmpresa, CStr(Http("GET", "/api/whoami").Json("empresa")))
        ' An unknown token is refused with 401.
        Assert.Equal(401, Http("GET", "/api/whoami", token:="token-falso").Codigo)
        ' A supervisor with no permissions is enough to log in.
        Dim pin As String = Supervisor()
        Assert.Equal("SUPERVISOR P09", CStr(Http("POST", "/api/login", "{""pin"":""" & pin & """}").Json("usuario")("nombre")))
        ' A wrong PIN gives 401, while a body with no PIN at all gives 400.
        Assert.Equal(401, Http("POST", "/api/login", "{""pin"":""000000x""}").Codigo)
        Assert.Equal(400, Http("POST", "/api/login", "{}").Codigo)
        Assert.True(CBool(Http("POST", "/api/heartbeat", "{""actividad"":""Mesa 1""}").Json("ok")))
    End Sub

    <Fact>
    Public Sub MenuMesasYCuentasAbiertas()
        Dim sopa As String = Articulo("T9S", "SOPA P09", 12D)
        Dim mesa As Integer
        Dim venta As Integer = PedidoEnMesa(mesa, sopa, 1D)
        Dim salon As Integer = CInt(Sql("SELECT id_area FROM tbl_mesas WHERE id=@m", Parametro("@m", mesa)))
        Assert.Contains(Http("GET", "/api/menu").Json("items"), Function(i) CStr(i("id")) = sopa AndAlso CDec(i("precio")) = 12D)
        ' The salon is new with one table holding the order, so exactly one is occupied.
        Assert.Contains(Http("GET", "/api/areas").Json("areas"), Function(x) CInt(x("id")) = salon AndAlso CInt(x("ocupadas")) = 1)
        Dim m = Http("GET", "/api/tables?area=" & salon).Json("tables").Single()
        Assert.True(CBool(m("ocupada")))
        ' The occupied table reports the order on it.
        Assert.Equal(venta, CInt(m("venta")))
        Assert.Equal(12D, CDec(Http("GET", "/api/mesa/cuentas?mesa=" & mesa).Json("cuentas").Single()("total")))
        ' Without the table argument the request is refused with 400.
        Assert.Equal(400, Http("GET", "/api/mesa/cuentas").Codigo)
        Assert.Contains(Http("GET", "/api/orders/open").Json("orders"), Function(o) CInt(o("venta")) = venta)
        ' An article with no image gives 404.
        Assert.Equal(404, Http("GET", "/api/articulo/imagen?art=" & sopa).Codigo)
        ' No category given gives 400.
        Assert.Equal(400, Http("GET", "/api/categoria/imagen").Codigo)
    End Sub

    <Fact>
    Public Sub CuentaAbiertaConMediaPorcionMuestraSuCantidad()
        Dim sopa As String = Articulo("T9H", "SOPA MEDIA P09", 12D)
        Dim mesa As Integer
        Dim venta As Integer = PedidoEnMesa(mesa, sopa, 0.5D)
        Dim o = Http("GET", "/api/orders/open").Json("orders").Single(Function(x) CInt(x("venta")) = venta)
        ' Half a portion is reported as 0.5, not rounded.
        Assert.Equal(0.5D, CDec(o("items").Single()("cantidad")))
    End Sub

    ''' <summary>La tablet abre la cuenta de una mesa, la ronda se comanda sola a la cocina,
    ''' se anota, se anula un ítem con PIN de supervisor, se divide y se entrega la comanda.</summary>
    <Fact>
    Public Sub PedidoDeTabletSeComandaAnotaAnulaDivideYEntrega()
        Dim cocina As Integer = Area(2, "COCINA API " & Clave())
        Dim arroz As String = Articulo("T9R", "ARROZ P09", 20D)
        Dim jugo As String = Articulo("T9J", "JUGO P09", 6D)
        Sql("INSERT INTO tbl_articulo_areas_atencion (id_articulo, id_area) VALUES (@a, @c), (@b, @c)", Parametro("@a", arroz), Parametro("@b", jugo), Parametro("@c", cocina))
        Dim salon As Integer = Area(1, "SALON API " & Clave())
        ' Estado 0 starts the table free; the tablet's order opens the account.
        Dim mesa As Integer = CInt(Sql("INSERT INTO tbl_mesas (Descripcion, Numero, id_area, Estado) VALUES ('MESA API', '7', @a, 0); SELECT LAST_INSERT_ID();", Parametro("@a", salon)))
        ' clave_idem identifies the submission: sending the same body again must not add its items
        ' again.
        Dim pedido As String = "{""id_terminal"":1,""id_mesa"":" & mesa & ",""mesa"":""MESA API"",""clave_idem"":""" & Clave() & """," &
                               """items"":[{""id_articulo"":""" & arroz & """,""cantidad"":2,""nota"":""sin ají""},{""id_articulo"":""" & jugo & """,""cantidad"":2}]}"
        Dim r = Http("POST", "/api/order/submit", pedido)
        Assert.True(CBool(r.Json("comandado")))
        Dim venta As Integer = CInt(r.Json("id_venta"))
        ' Same key, so nothing is added a second time.
        Assert.False(CBool(Http("POST", "/api/order/submit", pedido).Json("agregado")))   ' misma clave: no se repite
        ' An order with no items is refused with 400.
        Assert.Equal(400, Http("POST", "/api/order/submit", "{""id_terminal"":1,""items"":[]}").Codigo)
        Dim c = ComandasService.ComandasDelMonitor(cocina).Single()
        ' The note sent with the first item reaches the kitchen ticket.
        Assert.Equal("sin ají", c.Lineas.First().Nota)

        ' 2 x 20 + 2 x 6 = 52.
        Assert.Equal(52D, CDec(Http("GET", $"/api/order/detail?t=1&v={venta}").Json("total")))
        ' Sequence 2 is the juice line; one line is updated.
        Assert.Equal(1, CInt(Http("POST", "/api/order/item/note", $"{{""id_terminal"":1,""id_venta"":{venta},""secuencia"":2,""nota"":""helado""}}").Json("actualizado")))

        ' Con el control de anulación activo hace falta el PIN de un supervisor con permiso.
        Sql("INSERT INTO tbl_passwords (Tipo, Controlar, Password) VALUES ('ANULARITEMPEDIDO', 1, 'x') ON DUPLICATE KEY UPDATE Controlar=1, Password='x'")
        Try
            ' "#PIN" is a placeholder: dropped for the no-PIN call, replaced by a supervisor's PIN
            ' in the others.
            Dim anular As String = $"{{""id_terminal"":1,""id_venta"":{venta},""secuencia"":2,""vendedor"":""admin"",""pin_autoriza"":""#PIN""}}"
            ' With control on and no PIN the request is refused with 409.
            Assert.Equal(409, Http("POST", "/api/order/item/void", anular.Replace(",""pin_autoriza"":""#PIN""", "")).Codigo)
            ' A supervisor lacking the permission gives 403.
            Assert.Equal(403, Http("POST", "/api/order/item/void", anular.Replace("#PIN", Supervisor())).Codigo)
            Dim v = Http("POST", "/api/order/item/void", anular.Replace("#PIN", Supervisor("ANULARITEMPEDIDO")))
            Assert.Equal(1, CInt(v.Json("borrado")))
            ' Removing the two juices leaves 52 - 12 = 40.
            Assert.Equal(40D, CDec(v.Json("total")))
            ' La línea anulada sale de la comanda del monitor de cocina; la otra sigue.
            Assert.Equal({"ARROZ P09"}, ComandasService.ComandasDelMonitor(cocina).Single().Lineas.Select(Function(l) l.Descripcion).ToArray())
        Finally
            ' In Finally so the control is turned off even if a check fails, and later voids need
            ' no PIN.
            Sql("UPDATE tbl_passwords SET Controlar=0 WHERE Tipo='ANULARITEMPEDIDO'")
        End Try

        ' "1:1" moves one rice, so the new account totals 20.
        Dim div = Http("POST", "/api/order/split", $"{{""id_terminal"":1,""id_venta"":{venta},""lineas"":""1:1""}}")
        Assert.Equal(20D, CDec(Http("GET", $"/api/order/detail?t=1&v={CInt(div.Json("nueva_cuenta"))}").Json("total")))
        ' Nine units of a line holding one is refused with 400.
        Assert.Equal(400, Http("POST", "/api/order/split", $"{{""id_terminal"":1,""id_venta"":{venta},""lineas"":""1:9""}}").Codigo)

        ComandasService.CambiarEstado(c.Id, "EN_PREPARACION", "COCINA")
        ' The ticket is brought to LISTA before the API marks it delivered, since states only move
        ' forward.
        ComandasService.CambiarEstado(c.Id, "LISTA", "COCINA")
        Assert.Equal(1, CInt(Http("POST", "/api/comanda/entregada", $"{{""id"":{c.Id}}}").Json("actualizado")))
        ' No ticket id gives 400.
        Assert.Equal(400, Http("POST", "/api/comanda/entregada", "{}").Codigo)
    End Sub

    <Fact>
    Public Sub PedidoDeliveryExigeLaDireccionDeEntrega()
        Dim canal As Integer = Area(1, "DELIVERY API " & Clave())
        Sql("UPDATE tbl_areas SET es_delivery=1 WHERE id=@a", Parametro("@a", canal))
        Dim moto As Integer = CInt(Sql("INSERT INTO tbl_mesas (Descripcion, Numero, id_area, Estado) VALUES ('MOTO', '1', @a, 0); SELECT LAST_INSERT_ID();", Parametro("@a", canal)))
        Dim pollo As String = Articulo("T9O", "POLLO P09", 18D)
        ' "#" marks where delivery details go; removed, the order has none.
        Dim cuerpo As String = "{""id_terminal"":1,""id_mesa"":" & moto & ",""items"":[{""id_articulo"":""" & pollo & """,""cantidad"":1}]#}"
        ' A delivery table with no delivery details is refused with 422.
        Assert.Equal(422, Http("POST", "/api/order/submit", cuerpo.Replace("#", "")).Codigo)
        Dim tel As String = "9" & Clave().Substring(0, 8)
        Dim r = Http("POST", "/api/order/submit", cuerpo.Replace("#", ",""nombre"":""Ana"",""telefono"":""" & tel & """,""direccion"":""Av. Lima 1"",""distrito"":""Lince"""))
        Assert.Equal(200, r.Codigo)
        Assert.True(DeliveryEntrega.EntregaCompleta(1, CInt(r.Json("id_venta"))))
        ' The customer is saved under "CEL" plus the phone, with the name in capitals.
        Assert.Equal("ANA", CStr(Sql("SELECT Nombre FROM tbl_clientes WHERE ruc=@r", Parametro("@r", "CEL" & tel))))
    End Sub

    <Fact>
    Public Sub TicketSeEncolaYUnaBonificacionSinAutorizarLoFrena()
        Dim te As String = Articulo("T9T", "TE P09", 4D)
        Dim mesa As Integer
        Dim venta As Integer = PedidoEnMesa(mesa, te, 1D)
        ' Lowercase "precuenta" is accepted; the job is stored as PRECUENTA with reference and
        ' requester joined by "|".
        Dim r = Http("POST", "/api/print/ticket", $"{{""tipo"":""precuenta"",""id_terminal"":1,""id_venta"":{venta},""referencia"":""MESA T9"",""solicitante"":""ana""}}")
        Assert.Equal("MESA T9|ana", CStr(Sql("SELECT referencia FROM tbl_print_jobs WHERE id=@j AND tipo='PRECUENTA'", Parametro("@j", CInt(r.Json("id_job"))))))
        ' Only some ticket types can be queued; FACTURA gets 400.
        Assert.Equal(400, Http("POST", "/api/print/ticket", $"{{""tipo"":""FACTURA"",""id_terminal"":1,""id_venta"":{venta}}}").Codigo)
        ' Adds a line with Flag 'V' at sequence 9, a bonus nobody authorized.
        Sql("INSERT INTO tbl_pedidod (id_terminal, id_venta, Secuencia, id_articulo, Flag, Cantidad, Precio, Estado) VALUES (1, @v, 9, @a, 'V', 1, 4, 1)", Parametro("@v", venta), Parametro("@a", te))
        ' With that line on the order the pre-bill is held back with 409.
        Assert.Equal(409, Http("POST", "/api/print/ticket", $"{{""tipo"":""PRECUENTA"",""id_terminal"":1,""id_venta"":{venta}}}").Codigo)
    End Sub

    ''' <summary>La precuenta de un pedido de ayer lleva la fecha y hora del pedido, no las de la impresión.</summary>
    <Fact>
    Public Sub PrecuentaDeUnPedidoAnteriorLlevaSuFecha()
        Dim impresora As String = "CAJA-P09-" & Clave()
        Dim mesa As Integer
        Dim venta As Integer = PedidoEnMesa(mesa, Articulo("T9F", "CAFE P09", 5D), 1D)
        ' Yesterday at 09:15, so the printed date cannot match the time of printing.
        Dim hora As Date = Date.Today.AddDays(-1).AddHours(9).AddMinutes(15)
        Sql("UPDATE tbl_pedidoh SET FechaHora=@f WHERE id_terminal=1 AND id_venta=@v", Parametro("@f", hora), Parametro("@v", venta))
        ' True asks for the pre-bill form of the sales document.
        Assert.True(New EscPosDocumentoVenta(impresora, DatabaseHelper.ConnectionString).Imprimir(1, venta, True, "MESA T9", 1))
        ' Read as code page 858 here, unlike the 850 the ticket checks use.
        Assert.Contains("FECHA: " & hora.ToString("dd/MM/yyyy HH:mm"), IO.File.ReadAllText(RawPrinterHelper.ArchivoDe(impresora), Text.Encoding.GetEncoding(858)))
    End Sub

    ' ── recetas ─────────────────────────────────────────

    ''' <summary>Editar y guardar una receta con porciones fraccionarias y una cantidad de cinco
    ''' decimales guarda los mismos valores, sin redondearlos.</summary>
    <Fact>
    Public Sub RecetaEditadaConservaPorcionesYCantidadesConDecimales()
        Dim prod As String = "", a As String = "", b As String = ""
        Dim rec As Integer = RecetaConStock(prod, a, b)
        Sql("UPDATE tbl_recetas SET porciones=2.5, unidad_porcion='tajada' WHERE id=@r; UPDATE tbl_recetas_detalle SET cantidad=0.12345 WHERE id_receta=@r AND sec=1", Parametro("@r", rec))
        Dim t = Responder(DialogResult.OK)
        ' Tag "Editar" with the id makes the form load and save this recipe instead of a new one.
        Using f As New Receta() With {.Tag = "Editar", .IdRecetaEditar = rec}
            Llamar(f, "Receta_Load", f, EventArgs.Empty)
            Llamar(f, "btnGuardar_Click", Nothing, EventArgs.Empty)
        End Using
        t.Stop()
        ' Saved again with no edits, the portions still read 2.5.
        Assert.Equal(2.5D, Convert.ToDecimal(Sql("SELECT porciones FROM tbl_recetas WHERE id=@r", Parametro("@r", rec))))
        ' And the quantity keeps all five decimals.
        Assert.Equal(0.12345D, Convert.ToDecimal(Sql("SELECT cantidad FROM tbl_recetas_detalle WHERE id_receta=@r AND sec=1", Parametro("@r", rec))))
    End Sub

    ''' <summary>Si una línea no se puede guardar (cantidad mayor que la columna), la receta
    ''' conserva sus líneas anteriores y no se anuncia como guardada.</summary>
    <Fact>
    Public Sub RecetaConUnaLineaQueNoSeGuardaConservaSusLineas()
        Dim prod As String = "", a As String = "", b As String = ""
        Dim rec As Integer = RecetaConStock(prod, a, b)
        ' The responder collects the messages shown during the save.
        Using r As New Respondedor(), f As New Receta() With {.Tag = "Editar", .IdRecetaEditar = rec}
            Llamar(f, "Receta_Load", f, EventArgs.Empty)
            ' A quantity too large for the column makes saving that line fail.
            DirectCast(Miembro(f, "MGrid"), DataGridView).Rows(1).Cells("Cantidad").Value = "99999999999999"
            Llamar(f, "btnGuardar_Click", Nothing, EventArgs.Empty)
            ' No "saved" message is shown when a line fails.
            Assert.DoesNotContain(r.Mensajes, Function(m) m.Contains("Receta guardada"))
        End Using
        Assert.Equal(0.2D, Convert.ToDecimal(Sql("SELECT cantidad FROM tbl_recetas_detalle WHERE id_receta=@r AND sec=2", Parametro("@r", rec))))
        ' And the recipe still has both lines, none lost or added.
        Assert.Equal(2, CInt(Sql("SELECT COUNT(*) FROM tbl_recetas_detalle WHERE id_receta=@r", Parametro("@r", rec))))
    End Sub
End Class
