Imports System.IO
Imports System.IO.Compression
Imports System.Windows.Forms
Imports MySql.Data.MySqlClient
Imports RalraLio

''' <summary>
''' Pedidos, clientes y despacho: un pedido reservado y facturado desde el registro de
''' pedidos, otro guiado, una guía manual despachada cuyo ticket acepta el servidor GRE local, el
''' planificador de rutas, el control de carga, la etiqueta QR de packing, un cliente verificado
''' con el servicio RUC local y los maestros de camiones, choferes y transportistas; luego las
''' reglas y errores en que se apoyan. Los diálogos modales los contesta <see cref="Respondedor"/>.
''' </summary>
<Collection("DB")>
Public Class PedidosClientesDespachoTests
    Private Shared _ruc As RucApi.RucApiServer
    Private Shared _gre As SunatGre.SunatGreServer

    Public Sub New()
        ' The culture is set to es-PE for each test because grid text such as "475.00" and the
        ' parsed amounts depend on it.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-PE")
        TestDb.ConectarEmpresa()
        Declaraciones.RucdeEmpresa = TestDb.RucEmpresa
        If _ruc Is Nothing Then
            ' The RUC server listens on the URL stored under apisnetpe_url and on the
            ' scheme-plus-host part of the SUNAT query URL, so the application reaches it through
            ' its own configuration.
            _ruc = New RucApi.RucApiServer(Cfg("apisnetpe_url") & "/", New Uri(Cfg("sunat_consultaruc_url")).GetLeftPart(UriPartial.Authority) & "/")
            ' Start errors are swallowed, so a listener that cannot start does not stop the
            ' constructor.
            Try : _ruc.Start() : Catch : End Try
            ' The GRE server listens on the scheme and host of the urlbase in row 1 of
            ' tbl_api_gre, so guide submissions go to it.
            _gre = New SunatGre.SunatGreServer(New Uri(Sql("SELECT urlbase FROM tbl_api_gre WHERE id=1").ToString()).GetLeftPart(UriPartial.Authority) & "/")
            Try : _gre.Start() : Catch : End Try
        End If
    End Sub

    ' ── apoyo ──────────────────────────────────────────────────────────

    Private Shared Function Cfg(clave As String) As String
        Return Sql("SELECT valor FROM tbl_config_apis_externas WHERE clave=@c", Parametro("@c", clave)).ToString()
    End Function

    ''' <summary>Serie propia (pedidos, guías, facturas y boletas) con almacén 1, un cliente a crédito
    ''' con dirección en una zona de reparto, y dos artículos con stock 100 y 50.</summary>
    Private Shared Function Preparar(ByRef ruc As String, ByRef art As String) As Integer
        ' Mod binds tighter than +, so a non-negative number gives a series from 1000 to 8999,
        ' which keeps every test's documents in a series of their own.
        Dim s As Integer = 1000 + NumeroNuevo() Mod 8000   ' las series 900-999 son de ComprobantesSunatTests y RegistroVentasMonitorSunatTests
        For Each td In {"PD", "09", "01", "03"}
            ' The same series number is registered for the order, guide, invoice and boleta
            ' document types, each starting at correlative 0 in warehouse 1.
            Sql("INSERT INTO tbl_terminales (id, tipdoc, Descripcion, Correlativo, id_almacen, Estado) VALUES (@s, @t, 'SERIE P04', 0, 1, 1)", Parametro("@s", s), Parametro("@t", td))
        Next
        ' The RUC is "20" followed by the series padded to nine digits, for example 1234 →
        ' 20000001234, which is 11 characters.
        ruc = "20" & s.ToString().PadLeft(9, "0"c)
        Sql("INSERT INTO tbl_clientes (ruc, id_tipdoc, Nombre, Direccion, id_ubigeo, id_condpago) VALUES (@r, '6', @n, 'AV. P04 100', '150131', 2)", Parametro("@r", ruc), Parametro("@n", "CLIENTE P04 " & s))
        Sql("INSERT INTO tbl_cliedireciones (id_cliente, id_direccion, Tipo, Direccion, id_ubigeo) VALUES (@r, 0, 'Dir. Fiscal', 'AV. P04 100', '150131')", Parametro("@r", ruc))
        art = "P4" & s
        ' The weights 42.5 and 7.2 are what the route planner later adds up for the truck load.
        Sql("INSERT INTO tbl_articulos (id, Descripcion, Umedida, id_tax, Inventariable, peso, id_tipart) VALUES (@a, 'CEMENTO P04', 'UN', 1, 1, 42.5, '01'), (@b, 'FIERRO P04', 'UN', 1, 1, 7.2, '01')",
            Parametro("@a", art & "A"), Parametro("@b", art & "B"))
        Sql("INSERT INTO tbl_stock (id_almacen, id_articulo, Stock_Dispo, c_Promedio) VALUES (1, @a, 100, 20), (1, @b, 50, 30)", Parametro("@a", art & "A"), Parametro("@b", art & "B"))
        Return s
    End Function

    ''' <summary>Un pedido registrado (Estado 3) con 10 del artículo A a 29.50 y 5 del B a 40.00 con 10%
    ''' de descuento, grabado como lo graban Pedido y PedidoItem.</summary>
    Private Shared Function NuevoPedido(s As Integer, ruc As String, art As String, tipo As String, Optional despacho As Date = Nothing) As Integer
        ' Order numbers are counted per series: the next number is the highest plus one, or 1 when
        ' the series has no orders yet.
        Dim nro As Integer = Convert.ToInt32(Sql("SELECT IFNULL(MAX(id_venta),0)+1 FROM tbl_pedidoh WHERE id_terminal=@s", Parametro("@s", s)))
        Sql("INSERT INTO tbl_pedidoh (id_terminal, id_venta, id_cliente, Cliente, id_usuario, id_almacen, Estado, TipDoc, Id_listaprecios, id_vendedor, diferido, fechadespacho, id_moneda, Id_condPago, dirEntrega) " &
            "VALUES (@s, @n, @r, 'CLIENTE P04', 'admin', 1, 3, @t, 1, 'V01', 1, @f, 1, 2, 0)",
            Parametro("@s", s), Parametro("@n", nro), Parametro("@r", ruc), Parametro("@t", tipo), Parametro("@f", If(despacho = Nothing, Date.Today, despacho)))
        Sql("REPLACE INTO tbl_pedidod (id_terminal, id_venta, Secuencia, id_articulo, id_padre, id_oferta, Flag, Inventario, id_tax, Cantidad, Precio, Total, Porc_descuento, descuentos, Compromiso) " &
            "VALUES (@s, @n, 1, @a, @a, 0, 'P', 1, 1, 10, 29.5, 0, 0, 0, 10), (@s, @n, 2, @b, @b, 0, 'P', 1, 1, 5, 40, 0, 10, 0, 5)",
            Parametro("@s", s), Parametro("@n", nro), Parametro("@a", art & "A"), Parametro("@b", art & "B"))
        Return nro
    End Function

    Private Shared Sub TipoPedido(id As String, pasos As String)
        ' INSERT IGNORE keeps the first definition of each order type id, so the steps in pasos
        ' are only written the first time that id is used.
        Sql("INSERT IGNORE INTO tbl_tipcomp (id, Descripcion, facturacion, pasos_flujo, requiere_ruc, td_comprobante) VALUES (@i, 'PEDIDO P04', 2, @p, 1, '01')", Parametro("@i", id), Parametro("@p", pasos))
    End Sub

    Private Shared Function Stock(art As String) As Decimal
        Return Convert.ToDecimal(Sql("SELECT Stock_Dispo FROM tbl_stock WHERE id_almacen=1 AND id_articulo=@a", Parametro("@a", art)))
    End Function

    Private Shared Function Registro(s As Integer) As RegistrodePedidos
        Dim reg As New RegistrodePedidos()
        reg.Show()
        ' The registry is put in its first mode and filtered to this series before loading, so row
        ' 0 of the list is the test's own order.
        Miembro(Of ToolStripComboBox)(reg, "dtModo").SelectedIndex = 0
        Miembro(Of TextBox)(reg, "TxtIdSerie").Text = s.ToString()
        reg.Pedidos()
        reg.LstDetalle.Items(0).Selected = True
        Return reg
    End Function

    ' ── los trabajos ───────────────────────────────────────────────────

    <Fact>
    Public Sub RegistroDePedidos_ReservaYEmiteComprobante()
        Dim ruc As String = Nothing, art As String = Nothing
        Dim s As Integer = Preparar(ruc, art)
        TipoPedido("Q4", "COMPROBANTE,INVENTARIO,CUENTASXCOBRAR")
        Dim nro As Integer = NuevoPedido(s, ruc, art, "Q4")

        Dim reg = Registro(s)
        Dim fila = reg.LstDetalle.Items(0)
        Assert.Equal(nro.ToString(), fila.SubItems(1).Text)
        Assert.Equal("Sin Reserva", fila.SubItems(3).Text)
        Assert.Equal("475.00", fila.SubItems(14).Text)                      ' 295 + 200 − 20

        ' Reserving takes the ordered quantities out of available stock: A goes from 100 to 90
        ' (and B from 50 to 45).
        Llamar(reg, "Comprometer", "C")
        Assert.Equal("Reservado", fila.SubItems(3).Text)
        Assert.Equal(90D, Stock(art & "A"))
        ' "Stock comprometido" lista las dos líneas reservadas del pedido.
        Dim lineas As New List(Of String)
        Using r As New Respondedor(Function(f)
                                       If Not TypeOf f Is frmStockComprometido Then Return False
                                       lineas.AddRange(Miembro(Of ListView)(f, "_lv").Items.Cast(Of ListViewItem)().Where(Function(i) i.Text = s.ToString()).Select(Function(i) i.SubItems(4).Text & "=" & i.SubItems(5).Text))
                                       ' Close is posted with BeginInvoke so the handler can
                                       ' return before the modal window it is answering goes away.
                                       f.BeginInvoke(New Action(AddressOf f.Close))
                                       Return True
                                   End Function)
            Clic(reg, "btnStockComprometido_Click")
        End Using
        Assert.Equal({art & "A=10", art & "B=5"}, lineas.ToArray())
        fila = reg.LstDetalle.Items(0) : fila.Selected = True               ' al cerrar, el registro se recarga

        Dim fac As New PedidoFacturador()
        fac.Show()
        Using r As New Respondedor()
            fac.LstView = reg.LstDetalle
            ' The invoicing form works from the registry's list, so it is linked to LstDetalle
            ' before the order is loaded.
            fac.CargarPedido(s, nro, "Q4")
            Miembro(Of ComboBox)(fac, "DtTipo").SelectedValue = "01"
            Clic(fac, "CmdSave_Click")
            Assert.True(r.Mensajes.Count = 0, String.Join(" | ", r.Mensajes))
        End Using

        ' The series starts at correlative 0, so the first invoice issued in it is number 1, and
        ' its sale value is the order's 475.
        Assert.Equal(475D, Convert.ToDecimal(Sql("SELECT Venta FROM tbl_ventah WHERE TipDoc='01' AND id_terminal=@s AND id_venta=1", Parametro("@s", s))))
        Assert.Equal("5", fila.SubItems(15).Text)
        Assert.Equal("Finalizado", fila.SubItems(3).Text)
        Assert.Equal(90D, Stock(art & "A"))                                 ' reserva liberada, salida hecha
        ' B's 5 units were reserved and then invoiced, so the stock stays at 50 − 5 = 45.
        Assert.Equal(45D, Stock(art & "B"))
        ' Stock movements are matched by a reference such as "01 1234-000001" for series 1234; the
        ' ":000" format pads the series to at least three digits.
        Assert.Equal(1L, Convert.ToInt64(Sql("SELECT COUNT(*) FROM tbl_inventah WHERE ClaseMov='Salida' AND Referencia1=@r", Parametro("@r", $"01 {s:000}-000001"))))
        Assert.Equal(475D, Convert.ToDecimal(Sql("SELECT Saldo FROM tbl_cuentasxcobrarh WHERE tipdoc='01' AND id_terminal=@s AND id_venta=1", Parametro("@s", s))))
    End Sub

    <Fact>
    Public Sub PedidoConGuia_EmiteGuiaComprobanteYSalidaPorGuia()
        Dim ruc As String = Nothing, art As String = Nothing
        Dim s As Integer = Preparar(ruc, art)
        TipoPedido("Q9", "GUIA,COMPROBANTE,INVENTARIO")
        ' A test certificate is installed before the guide is issued, so that the guide can be
        ' signed.
        TestUi.UsarCertificadoDePrueba(IO.Path.Combine(IO.Path.GetTempPath(), "p04_cert"), TestDb.RucEmpresa)
        Dim nro As Integer = NuevoPedido(s, ruc, art, "Q9")
        Dim reg = Registro(s)

        Using r As New Respondedor()
            Dim g As New PedidoGuia()
            g.LstView = reg.LstDetalle
            g.EstadoEmision = reg.LstDetalle.Items(0).SubItems(3).Text
            Clic(g, "CmdAplicar_Click")
            Assert.True(r.Mensajes.Count = 0, String.Join(" | ", r.Mensajes))
        End Using

        Assert.Equal("Guiado", reg.LstDetalle.Items(0).SubItems(3).Text)
        ' The guide copies both lines of the order, and its comment names the order it came from,
        ' for example "Pedido:1234-000001".
        Assert.Equal(2L, Convert.ToInt64(Sql("SELECT COUNT(*) FROM tbl_guiasd WHERE id_terminal=@s AND id_venta=1", Parametro("@s", s))))
        Assert.Equal($"Pedido:{s:000}-{nro:000000}", Sql("SELECT Comentarios FROM tbl_guiash WHERE id_terminal=@s AND id_venta=1", Parametro("@s", s)))
        Assert.Equal(1L, Convert.ToInt64(Sql("SELECT COUNT(*) FROM tbl_ventah WHERE TipDoc='01' AND id_terminal=@s", Parametro("@s", s))))
        ' With a guide in the flow, the stock movement refers to the guide (type 09) and not to
        ' the invoice.
        Assert.Equal(1L, Convert.ToInt64(Sql("SELECT COUNT(*) FROM tbl_inventah WHERE ClaseMov='Salida' AND Referencia1=@r", Parametro("@r", $"09 {s:000}-000001"))))
        Assert.Equal(90D, Stock(art & "A"))
        Dim eventos = New FlujoDocumentoRepository().ObtenerPorRaiz("PD", s, nro).Select(Function(e) e.Evento).ToList()
        ' The flow events are sorted before comparing, because the test does not depend on the
        ' order in which they are stored.
        Assert.Equal({"F", "G", "P", "S"}, eventos.OrderBy(Function(e) e).ToArray())
    End Sub

    <Fact>
    Public Sub GuiaManual_SeDespachaYSuTicketLoAceptaSunat()
        Dim ruc As String = Nothing, art As String = Nothing
        Dim s As Integer = Preparar(ruc, art)
        Dim chofer As Integer = Convert.ToInt32(Sql("INSERT INTO tbl_transportistas (Nombres, Apellidos, Licencia, Identificacion) VALUES ('LUIS','P04','Q4040404','40404040'); SELECT LAST_INSERT_ID();"))
        ' The plate is built from the series, for example 1234 → "G34-234", so each test run uses
        ' a different truck.
        Dim camion As Integer = Convert.ToInt32(Sql("INSERT INTO tbl_movilidades (Placa, Descripcion, Peso, id_chofer) VALUES (@p, 'CAMION P04', 3000, @c); SELECT LAST_INSERT_ID();",
                                                    Parametro("@p", "G" & (s Mod 100).ToString("00") & "-" & (s Mod 1000).ToString("000")), Parametro("@c", chofer)))
        Declaraciones.RutaAplicacionDocumentos = Path.Combine(Path.GetTempPath(), "p04_docs")

        ' La guía nueva (RegistrodeGuias.NuevaGuia) y sus ítems (GuiaItem) sobre la instancia por defecto.
        Dim doc = PorDefecto(Of Guiadoc)()
        doc.Tag = "Nuevo"
        doc.Show()
        Miembro(Of TextBox)(doc, "TxtSerie").Text = s.ToString()
        AutoCompleteModule.EstablecerTextoSilencioso(Miembro(Of TextBox)(doc, "DtAlm"), "ALMACEN PRINCIPAL", "1")
        Miembro(Of TextBox)(doc, "TxtRucCliente").Text = ruc
        ' Saving the header assigns the guide number, and the first guide of a new series is 1.
        Assert.True(CBool(Llamar(doc, "GuardarCabecera")))
        Assert.Equal("1", Miembro(Of TextBox)(doc, "TxtGuia").Text)
        Dim item As New GuiaItem()
        For Each a In {art & "A", art & "B"}
            Miembro(Of TextBox)(item, "TxtCodigo").Text = a
            Miembro(Of TextBox)(item, "TxtCantidad").Text = "3"
            Clic(item, "CmdAceptar_Click")
        Next
        Assert.Equal(2, Miembro(Of ListView)(doc, "LstDetalle").Items.Count)

        AutoCompleteModule.EstablecerTextoSilencioso(Miembro(Of TextBox)(doc, "TxtDir"), "AV. P04 100", "0")
        AutoCompleteModule.EstablecerTextoSilencioso(Miembro(Of TextBox)(doc, "TxtCamion"), "CAMION", camion.ToString())
        AutoCompleteModule.EstablecerTextoSilencioso(Miembro(Of TextBox)(doc, "TxtChofer"), "LUIS", chofer.ToString())
        Using r As New Respondedor()
            Clic(doc, "btnDespachar_Click")
        End Using
        Assert.Equal(3, Convert.ToInt32(Sql("SELECT Estado FROM tbl_guiash WHERE id_terminal=@s AND id_venta=1", Parametro("@s", s))))
        ' Each article had 3 units dispatched: A goes from 100 to 97 and B from 50 to 47.
        Assert.Equal(97D, Stock(art & "A"))
        Assert.Equal(47D, Stock(art & "B"))
        doc.Close()

        ' El registro de guías la lista; su envío a SUNAT da un ticket que la consulta resuelve.
        Dim reg As New RegistrodeGuias()
        reg.Show()
        Miembro(Of TextBox)(reg, "TxtIdSerie").Text = s.ToString()
        Llamar(reg, "Guias")
        Dim lst = Miembro(Of ListView)(reg, "LstDetalle")
        ' Column 14 of the guide registry shows state 3, the same value as the dispatched header
        ' row.
        Assert.Equal("3", lst.Items(0).SubItems(14).Text)
        Dim archivo As String = ZipGuia(s, 1, 2)
        Assert.True(New SendGuiasApiSunat().SendGuia("token-p04", s, 1, archivo))
        ' The ticket query asks the local GRE server, and its answer is stored in
        ' tbl_monitor_sunat_gre: code "0" with the acceptance message.
        Llamar(reg, "ConsultaTicket", "token-p04")
        Dim mon = DatabaseHelper.ExecuteQuery("SELECT Code, mensaje FROM tbl_monitor_sunat_gre WHERE Serie=@s AND Correlativo=1", Parametro("@s", s)).Rows(0)
        Assert.Equal("0", mon("Code").ToString())
        Assert.Contains("ha sido aceptada", mon("mensaje").ToString())

        ' Aceptada, su PDF (Registro de guías → Ver PDF) lleva la dirección del cliente con su ubigeo y, en
        ' el QR, el enlace de consulta que dejó la respuesta de SUNAT en el monitor.
        TestUi.UsarLogoDePrueba()
        ' The path is normalised to forward slashes so that both calls give the same string and
        ' can be passed to the command-line tools.
        Dim pdf = PDFInvocador.PdfGuia(s, 1, Path.GetTempPath(), False).Replace("\", "/")   ' PdfGuia junta la carpeta y el nombre con "\"
        ' Ver PDF otra vez en la misma sesión rehace el mismo archivo.
        Assert.Equal(pdf, PDFInvocador.PdfGuia(s, 1, Path.GetTempPath(), False).Replace("\", "/"))
        Assert.Contains("AV. P04 100 - SAN ISIDRO - LIMA - LIMA", Salida("pdftotext", "-layout """ & pdf & """ -"))
        Dim img = Path.Combine(Path.GetTempPath(), "p04_guia_" & s)
        Salida("pdfimages", """" & pdf & """ """ & img & """")
        Dim url = Sql("SELECT urlQuery FROM tbl_monitor_sunat_gre WHERE Serie=@s AND Correlativo=1", Parametro("@s", s)).ToString()
        ' The QR is built again from the stored query URL, so its raw data can be compared point
        ' by point with the image taken out of the PDF.
        Dim qr = New iTextSharp.text.pdf.BarcodeQRCode(url, 150, 150, Nothing).GetImage().RawData
        ' pdfimages escribe cada imagen como PPM (cabecera de 15 bytes, 3 bytes por punto).
        Assert.Contains(Directory.GetFiles(Path.GetTempPath(), "p04_guia_" & s & "*.ppm"), Function(f) File.ReadAllBytes(f).Skip(15).Where(Function(b, i) i Mod 3 = 0).SequenceEqual(qr))
    End Sub

    ''' <summary>Lo que escribe un programa de la máquina (pdftotext, pdfimages).</summary>
    Private Shared Function Salida(exe As String, args As String) As String
        ' Redirecting standard output requires UseShellExecute to be False.
        Using p = Process.Start(New ProcessStartInfo(exe, args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            ' All output is read before WaitForExit, so the child process cannot block on a full
            ' output pipe while the test waits for it.
            Dim texto = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return texto
        End Using
    End Function

    ''' <summary>El zip de una guía tal como lo arma el firmado: RUC-09-TSSS-NNNNNNN con su DespatchAdvice.</summary>
    Private Shared Function ZipGuia(s As Integer, nro As Integer, lineas As Integer) As String
        ' For example, series 1234 and number 1 give "{RUC}-09-T1234-0000001", with the number
        ' padded to seven digits.
        Dim nombre As String = $"{TestDb.RucEmpresa}-09-T{s:000}-{nro:0000000}"
        Dim ruta As String = Path.Combine(Path.GetTempPath(), nombre & ".zip")
        Dim xml As String = "<DespatchAdvice xmlns=""urn:oasis:names:specification:ubl:schema:xsd:DespatchAdvice-2"" " &
            "xmlns:cbc=""urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2"" xmlns:cac=""urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2"">" &
            $"<cbc:ID>T{s:000}-{nro}</cbc:ID>" & String.Concat(Enumerable.Range(1, lineas).Select(Function(i) $"<cac:DespatchLine><cbc:ID>{i}</cbc:ID></cac:DespatchLine>")) & "</DespatchAdvice>"
        ' File.Delete does nothing when the file is missing, and the old zip is removed because
        ' Create mode will not open a file that already exists.
        File.Delete(ruta)
        Using z = ZipFile.Open(ruta, ZipArchiveMode.Create)
            Using w As New StreamWriter(z.CreateEntry(nombre & ".xml").Open())
                w.Write(xml)
            End Using
        End Using
        Return ruta
    End Function

    <Fact>
    Public Sub PlanificadorDeRutas_ListaLosPedidosDelDiaYLesDaCamion()
        Dim ruc As String = Nothing, art As String = Nothing
        Dim s As Integer = Preparar(ruc, art)
        ' Mod binds first, so the day is 30 to 329 days ahead for a non-negative series, which
        ' keeps different runs apart on the calendar.
        Dim dia As Date = Date.Today.AddDays(30 + s Mod 300)
        Dim nro As Integer = NuevoPedido(s, ruc, art, "01", dia)
        Sql("INSERT INTO tbl_movilidades (Placa, Descripcion, Peso, Estado) VALUES (@p, 'CAMION PLAN P04', 900, 1)", Parametro("@p", "R" & (s Mod 100).ToString("00") & "-" & (s Mod 1000).ToString("000")))

        Dim gen As New PlanificadorGenerarLista()
        Miembro(Of DateTimePicker)(gen, "TxtDesde").Value = dia
        ' The list for that day is generated first, and the planner then assigns trucks and
        ' searches over it.
        Clic(gen, "btnGuardar_Click")
        Dim plan As New Planificadorderutas()
        plan.Show()
        Clic(plan, "btnAsignar_Click")
        Miembro(Of DateTimePicker)(plan, "TxtDesde").Value = dia
        Miembro(Of DateTimePicker)(plan, "TxtHasta").Value = dia
        Miembro(Of TextBox)(plan, "TxtIdSerie").Text = s.ToString()
        Clic(plan, "btnBuscar_Click")

        Dim fila = Miembro(Of ListView)(plan, "LstDetalle").Items(0)
        Assert.Equal(nro.ToString(), fila.SubItems(1).Text)
        Assert.Equal("LIMA MODERNA", fila.SubItems(4).Text)                 ' zona de San Isidro
        Assert.NotEqual("", fila.SubItems(5).Text)                          ' 461 kg: un camión que los lleva
        ' 10 × 42.5 + 5 × 7.2 = 425 + 36 = 461 kg, so the assigned truck must have a capacity of
        ' at least 461.
        Assert.True(Convert.ToDecimal(Sql("SELECT m.Peso FROM tbl_pedidod_packing p JOIN tbl_movilidades m ON m.id=p.id_Camion WHERE p.id_terminal=@s", Parametro("@s", s))) >= 461D)
    End Sub

    <Fact>
    Public Sub ControlDeCarga_ListaLosBienesDeLaFactura()
        Dim ruc As String = Nothing, art As String = Nothing
        Dim s As Integer = Preparar(ruc, art)
        Dim nro As Integer = NuevoPedido(s, ruc, art, "01")
        ' The invoice is issued straight from the order, and 1 is the result the test expects for
        ' it.
        Assert.Equal(1, Conexion.ComprobantePedido("01", s, nro, 0))
        Dim pc As New PackingCheck()
        pc.Show()
        Miembro(Of TextBox)(pc, "TxtIdSerie").Text = s.ToString()
        Clic(pc, "btnBuscar_Click")
        Dim lst = Miembro(Of ListView)(pc, "LstDetalle")
        Assert.Equal(2, lst.Items.Count)
        ' Column 9 is checked with StartsWith because the quantity may be shown with decimals, for
        ' example "10.00".
        Assert.Contains(lst.Items.Cast(Of ListViewItem)(), Function(i) i.SubItems(6).Text = art & "A" AndAlso i.SubItems(9).Text.StartsWith("10"))
    End Sub

    <Fact>
    Public Sub PackingQR_GuardaElEmbalajeYGeneraSuEtiqueta()
        Dim ruc As String = Nothing, art As String = Nothing
        Preparar(ruc, art)
        Dim p As New Packing()
        ' Load is called directly before Show, so the form's lists are filled before their first
        ' item is selected.
        p.Load()
        p.Show()
        Miembro(Of TextBox)(p, "TxtCodigo").Text = art & "A"
        Miembro(Of ComboBox)(p, "dtUmed").SelectedIndex = 0
        Miembro(Of ComboBox)(p, "dtumedm").SelectedIndex = 0
        Miembro(Of TextBox)(p, "TxtCantidad").Text = "12"
        Miembro(Of TextBox)(p, "TxtColor").Text = "gris"
        Miembro(Of TextBox)(p, "TxtDistribucion").Text = "lima"
        Using r As New Respondedor()
            Clic(p, "CmdAceptar_Click")
            Assert.True(r.Mensajes.Count = 0, String.Join(" | ", r.Mensajes))
        End Using
        Dim id = Sql("SELECT MAX(Id) FROM tbl_packinglist WHERE Codigo=@c", Parametro("@c", art & "A"))
        Assert.Equal("CEMENTO P04", Sql("SELECT Descripcion FROM tbl_packinglist WHERE Id=@i", Parametro("@i", id)))

        Dim pdf As String = Path.Combine(Path.GetTempPath(), "p04_packing_" & id.ToString() & ".pdf")
        ' The label is built from the saved packing row, with 7 as the quantity to order.
        Dim etiqueta As New PackingClass() With {.IdPacking = id.ToString(), .CantidadPedir = 7}
        Using r As New Respondedor()
            Assert.True(etiqueta.GenerarPdf(pdf), String.Join(" | ", r.Mensajes))
        End Using
        Dim lector As New iTextSharp.text.pdf.PdfReader(pdf)
        ' Page content is decoded as Windows-1252 so that the literal product text can be searched
        ' for.
        Dim contenido As String = Text.Encoding.GetEncoding(1252).GetString(lector.GetPageContent(1))
        Assert.Contains("CEMENTO P04", contenido)
        ' "Do" is the PDF operator that draws an image, so its presence shows that images were
        ' placed on the page.
        Assert.Contains("Do", contenido)                                    ' imágenes: logo/código de barras y QR
    End Sub

    <Fact>
    Public Sub Cliente_SeVerificaConSunatYSeGuarda()
        ' Mod binds first, so a non-negative number gives a 10-digit base "20" plus 60000000 to
        ' 69999998, which ConDigito turns into the RUC used.
        Dim ruc As String = RucApi.RucApiServer.ConDigito("20" & (60000000 + NumeroNuevo() Mod 9999999).ToString())
        Dim c As New Cliente()
        Try
            c.Show()                                                        ' su Load pinta la barra con el panel de Main, que aquí no está
        Catch ex As NullReferenceException
        End Try
        ' Preload is called after the failed Show so that the form's data is ready before the RUC
        ' is typed in.
        c.Preload()
        Miembro(Of TextBox)(c, "TxtRuc").Text = ruc
        Using r As New Respondedor()
            Clic(c, "btnVerifica_Click")
        End Using
        Dim nombre As String = Miembro(Of TextBox)(c, "TxtDato1").Text
        Assert.EndsWith("S.A.C.", nombre)
        ' The ubigeo returned for the verified RUC has exactly six characters.
        Assert.Equal(6, Miembro(Of TextBox)(c, "TxtUbigeo").Text.Length)
        Miembro(Of CheckBox)(c, "chkcliente").Checked = True
        Using r As New Respondedor()
            Clic(c, "CmdSave_Click")
        End Using

        Dim lista As New Clientes()
        Miembro(Of Qios.DevSuite.Components.QTextBox)(lista, "TxtId").Text = ruc
        lista.Buscar()
        Assert.Equal(nombre, Miembro(Of ListView)(lista, "LstDetalle").Items(0).SubItems(2).Text)
        Dim otro As New Cliente()
        otro.Cargar(ruc)
        ' Loading into a second, fresh form shows that the name was stored, not just left on the
        ' screen.
        Assert.Equal(nombre, Miembro(Of TextBox)(otro, "TxtDato1").Text)           ' lectura por posición de tbl_clientes
    End Sub

    ''' <summary>"Nuevo" de la lista abre cada vez una ficha vacía: dos camiones seguidos son dos filas.</summary>
    <Fact>
    Public Sub Camion_DosNuevosSeguidosSeGuardanYSeListan()
        Dim chofer = Sql("INSERT INTO tbl_transportistas (Nombres, Apellidos, Licencia) VALUES ('ANA', 'P04', 'Q1'); SELECT LAST_INSERT_ID();")
        ' \ binds tighter than Mod, so for example n = 123456 gives "C23-456".
        Dim placas = {0, 1}.Select(Function(i) NumeroNuevo()).Select(Function(n) "C" & (n \ 1000 Mod 100).ToString("00") & "-" & (n Mod 1000).ToString("000")).ToArray()
        Dim lista As New Camiones()
        For Each placa In placas
            Using r As New Respondedor(Function(f)
                                           Miembro(Of TextBox)(f, "txtChofer").Text = chofer.ToString()
                                           Miembro(Of TextBox)(f, "TxtPlaca").Text = placa
                                           Miembro(Of TextBox)(f, "TxtDescripcion").Text = "FURGON P04 " & placa
                                           Miembro(Of TextBox)(f, "Txtpeso").Text = "2500"
                                           ' Each modal form opened by "Nuevo" is filled in and
                                           ' saved from inside the answering handler, so both
                                           ' saves go through the same list screen.
                                           Respondedor.Pulsar(f, "btnGuardar")
                                           Return True
                                       End Function)
                Clic(lista, "btnNuevo_Click")
                Assert.Contains(r.Mensajes, Function(m) m.Contains("guardados"))
            End Using
        Next
        ' The search box takes a comma-separated list, so both plates are searched for at once.
        Miembro(Of Qios.DevSuite.Components.QTextBox)(lista, "TxtPlaca").Text = String.Join(",", placas)
        Clic(lista, "btnBuscar_Click")
        Assert.Equal(placas.Select(Function(p) "FURGON P04 " & p), Miembro(Of ListView)(lista, "LstDetalle").Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(2).Text))
    End Sub

    ''' <summary>Corregir solo el alto de un camión guardado recalcula el volumen que se guarda.</summary>
    <Fact>
    Public Sub Camion_CambiarElAltoRecalculaElVolumen()
        Dim n = NumeroNuevo()
        Dim placa = "V" & (n \ 1000 Mod 100).ToString("00") & "-" & (n Mod 1000).ToString("000")
        Dim id = CInt(Sql("INSERT INTO tbl_movilidades (Placa, Descripcion, Alto, Largo, Ancho, Volumen, Peso, id_chofer) VALUES (@p, 'FURGON P04', 250, 600, 200, 30, 2500, 1); SELECT LAST_INSERT_ID();", Parametro("@p", placa)))
        Using f As New Camion(), r As New Respondedor()
            f.CargarCamionPorId(id)
            Miembro(Of TextBox)(f, "txtAlto").Text = "125"
            Clic(f, "BtnGuardar_Click")
            Assert.Contains(r.Mensajes, Function(m) m.Contains("guardados"))
        End Using
        ' The volume is height × length × width with the cm values stored in m³: 2.5 × 6 × 2 = 30
        ' before the change and 1.25 × 6 × 2 = 15 after it.
        Assert.Equal(15D, Convert.ToDecimal(Sql("SELECT Volumen FROM tbl_movilidades WHERE id=@i", Parametro("@i", id))))
    End Sub

    <Fact>
    Public Sub Chofer_DosNuevosSeguidosSeGuardanYSeListan()
        ' 40000000 plus a remainder below 9999999 always has eight digits, like a DNI.
        Dim dnis = {0, 1}.Select(Function(i) (40000000 + NumeroNuevo() Mod 9999999).ToString()).ToArray()
        Dim lista As New Choferes()
        For Each dni In dnis
            Using r As New Respondedor(Function(f)
                                           Miembro(Of TextBox)(f, "TxtNombres").Text = "MARCO"
                                           Miembro(Of TextBox)(f, "TxtApellidos").Text = "CHOFER P04 " & dni
                                           Miembro(Of TextBox)(f, "TxtLicencia").Text = "Q" & dni
                                           Miembro(Of TextBox)(f, "txtDNI").Text = dni
                                           Respondedor.Pulsar(f, "btnGuardar")
                                           Return True
                                       End Function)
                Clic(lista, "btnNuevo_Click")
                Assert.Contains(r.Mensajes, Function(m) m.Contains("guardados"))
            End Using
        Next
        Miembro(Of Qios.DevSuite.Components.QTextBox)(lista, "TxtLicencia").Text = String.Join(",", dnis)
        Clic(lista, "btnBuscar_Click")
        ' Both sides are sorted, so the check does not depend on the order in which the list
        ' returns its rows.
        Assert.Equal(dnis.Select(Function(d) "CHOFER P04 " & d).OrderBy(Function(x) x), Miembro(Of ListView)(lista, "LstDetalle").Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(2).Text).OrderBy(Function(x) x))
    End Sub

    <Fact>
    Public Sub Transportista_SeGuardaYUnRucRepetidoSeRechaza()
        Dim ruc As String = RucApi.RucApiServer.ConDigito("20" & (70000000 + NumeroNuevo() Mod 9999999).ToString())
        For vez As Integer = 1 To 2
            Dim t As New TranspEmp()
            t.LimpiarFormulario()
            Miembro(Of TextBox)(t, "txtRUC").Text = ruc
            Miembro(Of TextBox)(t, "txtRazonSocial").Text = "TRANSPORTES P04 S.A.C."
            Using r As New Respondedor()
                Clic(t, "BtnGuardar_Click")
                ' The first pass saves the carrier and the second, with the same RUC, must get the
                ' duplicate message.
                Assert.Contains(r.Mensajes, Function(m) m.Contains(If(vez = 1, "guardados", "Ya existe")))
            End Using
        Next
        Dim lista As New TranspEmpresas()
        Miembro(Of Qios.DevSuite.Components.QTextBox)(lista, "TxtRUC").Text = ruc
        Clic(lista, "btnBuscar_Click")
        Dim items = Miembro(Of ListView)(lista, "LstDetalle").Items
        ' Only one row exists for the RUC, so the rejected second save wrote nothing.
        Assert.Equal(1, items.Count)
        Assert.Equal("TRANSPORTES P04 S.A.C.", items(0).SubItems(2).Text)
    End Sub

    ' ── reglas y errores ───────────────────────────────────────────────

    <Fact>
    Public Sub Flujo_SinItemsValidosOSoloServicios_NoEmiteNada()
        Dim ruc As String = Nothing, art As String = Nothing
        Dim s As Integer = Preparar(ruc, art)
        Dim vacio As Integer = NuevoPedido(s, ruc, art, "01")
        ' With every line at price 0 the order has no valid item, and the flow stops at its
        ' VALIDACION step before issuing anything.
        Sql("UPDATE tbl_pedidod SET Precio=0 WHERE id_terminal=@s AND id_venta=@n", Parametro("@s", s), Parametro("@n", vacio))
        Dim pasos As List(Of FlujoPedido.PasoResultado) = Nothing
        Assert.False(FlujoPedido.EjecutarFlujoComprobante(New FlujoPedido.FlujoCtx With {.Serie = s, .Pedido = vacio, .TipDoc = "01"}, pasos))
        Assert.Equal("VALIDACION", pasos.Single().Paso)

        Sql("INSERT IGNORE INTO tbl_articulos (id, Descripcion, id_tax, Inventariable, id_tipart) VALUES ('P4FLETE', 'FLETE P04', 1, 0, '91')")
        Dim flete As Integer = vacio + 1
        ' A type 19 order whose only line is a non-inventory freight item cannot produce a guide,
        ' so the flow stops at the GUIA step.
        Sql("INSERT INTO tbl_pedidoh (id_terminal, id_venta, id_cliente, Cliente, id_almacen, Estado, TipDoc) VALUES (@s, @n, @r, 'CLIENTE P04', 1, 3, '19')", Parametro("@s", s), Parametro("@n", flete), Parametro("@r", ruc))
        Sql("INSERT INTO tbl_pedidod (id_terminal, id_venta, Secuencia, id_articulo, Flag, Inventario, id_tax, Cantidad, Precio) VALUES (@s, @n, 1, 'P4FLETE', 'P', 0, 1, 1, 150)", Parametro("@s", s), Parametro("@n", flete))
        Assert.False(FlujoPedido.EjecutarFlujoComprobante(New FlujoPedido.FlujoCtx With {.Serie = s, .Pedido = flete, .TipDoc = "01"}, pasos))
        Assert.Equal("GUIA", pasos.Single().Paso)
        ' Neither failed flow left a sale in the series.
        Assert.Equal(0L, Convert.ToInt64(Sql("SELECT COUNT(*) FROM tbl_ventah WHERE id_terminal=@s", Parametro("@s", s))))
    End Sub

    <Fact>
    Public Sub Reserva_SinStockSuficiente_NoReservaNada()
        Dim ruc As String = Nothing, art As String = Nothing
        Dim s As Integer = Preparar(ruc, art)
        Dim nro As Integer = NuevoPedido(s, ruc, art, "01")
        ' Line B now asks for 60 against a stock of 50, so the whole reservation must fail.
        Sql("UPDATE tbl_pedidod SET Cantidad=60 WHERE id_terminal=@s AND id_venta=@n AND Secuencia=2", Parametro("@s", s), Parametro("@n", nro))
        Dim ex = Assert.Throws(Of MySqlException)(Sub() Sql("CALL Sp_CompStock(@s, @n, 'C', 'PD')", Parametro("@s", s), Parametro("@n", nro)))
        Assert.Contains(art & "B", ex.Message)
        ' A's stock is untouched and no commitment rows exist, so nothing was reserved from the
        ' failed call.
        Assert.Equal(100D, Stock(art & "A"))
        Assert.Equal(0L, Convert.ToInt64(Sql("SELECT COUNT(*) FROM tbl_compromisostock WHERE id_terminal=@s", Parametro("@s", s))))
    End Sub

    <Fact>
    Public Sub AnularGuiaDePedido_ReabreElPedidoYUnaGuiaSeAnulaUnaVez()
        Dim ruc As String = Nothing, art As String = Nothing
        Dim s As Integer = Preparar(ruc, art)
        Dim nro As Integer = NuevoPedido(s, ruc, art, "19")
        Assert.Equal(1, Convert.ToInt32(Sql("CALL sp_pedidotoguia(@s, @n)", Parametro("@s", s), Parametro("@n", nro))))
        ' A second guide for the same order is refused with the "ya tiene guía" message.
        Dim dup = Assert.Throws(Of MySqlException)(Sub() Sql("CALL sp_pedidotoguia(@s, @n)", Parametro("@s", s), Parametro("@n", nro)))
        Assert.Contains("ya tiene guía", dup.Message)
        ' Turning the order into a guide moves it from state 3 to 4, and cancelling the guide
        ' brings it back to 3.
        Assert.Equal(4, Convert.ToInt32(Sql("SELECT Estado FROM tbl_pedidoh WHERE id_terminal=@s AND id_venta=@n", Parametro("@s", s), Parametro("@n", nro))))
        Assert.Equal("Guía " & s & "-1 anulada", Sql("CALL sp_anulaguia(@s, '1')", Parametro("@s", s.ToString())))
        Assert.Equal(3, Convert.ToInt32(Sql("SELECT Estado FROM tbl_pedidoh WHERE id_terminal=@s AND id_venta=@n", Parametro("@s", s), Parametro("@n", nro))))
        ' Cancelling the same guide a second time changes nothing and only reports that it was
        ' already cancelled.
        Assert.Contains("ya estaba anulada", Sql("CALL sp_anulaguia(@s, '1')", Parametro("@s", s.ToString())).ToString())
    End Sub

    <Fact>
    Public Sub ConsultaRuc_RucErradoSeRechazaYLosAnexosSeLeenDeSunat()
        Dim bien As String = RucApi.RucApiServer.ConDigito("2045" & (NumeroNuevo() Mod 999999).ToString("000000"))
        ' Adding one to the last digit (mod 10), for example 7 → 8 or 9 → 0, breaks the check
        ' digit of a RUC that was otherwise valid.
        Dim mal As String = bien.Substring(0, 10) & ((CInt(bien.Substring(10)) + 1) Mod 10).ToString()
        Assert.False(RucApiClient.ConsultarAsync(mal).GetAwaiter().GetResult().Exitoso)
        Assert.Equal("El RUC debe tener 11 dígitos.", RucApiClient.ConsultarAsync("2045").GetAwaiter().GetResult().MensajeError)
        Dim info = RucApiClient.ConsultarAsync(bien).GetAwaiter().GetResult()
        Assert.True(info.Exitoso)

        Dim anexos = New SunatScraper().ObtenerEstablecimientosAnexos(bien, info.RazonSocial)
        For Each a In anexos
            Assert.Equal(4, a("Codigo").Length)
            Assert.Contains(a("Region"), {"LIMA", "CALLAO", "AREQUIPA", "LA LIBERTAD"})
            Assert.DoesNotContain(" - ", a("Direccion"))
        Next
        ' A RUC with a wrong check digit gives an empty list of annexes rather than an error.
        Assert.Empty(New SunatScraper().ObtenerEstablecimientosAnexos(mal, "X"))
    End Sub

    ' ── guía manual ─────────────────────────────────────

    ' Una línea de guía de un artículo con control de inventario no pasa del stock disponible.
    <Fact>
    Public Sub GuiaManual_LineaMayorQueElStockNoSeAgrega()
        Dim ruc As String = Nothing, art As String = Nothing
        Dim s As Integer = Preparar(ruc, art)
        Dim doc = PorDefecto(Of Guiadoc)()
        Try
            doc.Tag = "Nuevo"
            doc.Show()
            Miembro(Of TextBox)(doc, "TxtSerie").Text = s.ToString()
            AutoCompleteModule.EstablecerTextoSilencioso(Miembro(Of TextBox)(doc, "DtAlm"), "ALMACEN PRINCIPAL", "1")
            Miembro(Of TextBox)(doc, "TxtRucCliente").Text = ruc
            Assert.True(CBool(Llamar(doc, "GuardarCabecera")))
            Dim item As New GuiaItem()
            Using r As New Respondedor()
                ' 150 is more than the 100 in stock and is refused; 30 fits, so only 30 units end
                ' up on the guide.
                For Each cant In {"150", "30"}
                    Miembro(Of TextBox)(item, "TxtCodigo").Text = art & "A"
                    Miembro(Of TextBox)(item, "TxtCantidad").Text = cant
                    Clic(item, "CmdAceptar_Click")
                Next
                Assert.Contains(r.Mensajes, Function(m) m.Contains("No hay disponibilidad suficiente"))
            End Using
            item.Dispose()
        Finally
            doc.Close()
        End Try
        Assert.Equal(30D, Convert.ToDecimal(Sql("SELECT SUM(Cantidad) FROM tbl_guiasd WHERE id_terminal=@s AND id_venta=1", Parametro("@s", s))))
    End Sub

    ' La carga masiva de un pedido desde Excel no agrega una línea por un código que no
    ' existe (antes con el precio de la línea anterior), y los componentes de un artículo padre siguen
    ' su secuencia.
    <Fact>
    Public Sub CargaMasiva_CodigoInexistenteNoAgregaLineaYComponentesSiguenLaSecuencia()
        Dim ruc As String = "", art As String = ""
        Dim s = Preparar(ruc, art)
        ' Its own price list (the serie's number), so list 1 that other jobs read is left alone.
        Sql("UPDATE tbl_clientes SET id_listaprecios=@s WHERE ruc=@r", Parametro("@s", s), Parametro("@r", ruc))
        ' Article A gets a price in that list, and B is registered as a component of A with
        ' quantity 2.
        Sql("REPLACE INTO tbl_listadepreciosdn (id, Id_Articulo, Valv, Precio, Igv, dscto) VALUES (@s, @a, 10, 11.8, 18, 0)", Parametro("@s", s), Parametro("@a", art & "A"))
        Sql("REPLACE INTO tbl_artcomponente (id_padre, id_articulo, Cantidad) VALUES (@a, @b, 2)", Parametro("@a", art & "A"), Parametro("@b", art & "B"))
        Dim hoja As New XlsxHoja("FORMULARIO")
        ' The sheet carries the seller and the client RUC in its header cells, then one line per
        ' row from row 15 with the code in column 1 and the quantity in column 3.
        hoja.PonerValor(4, 2, "V01") : hoja.PonerValor(8, 2, ruc)
        hoja.PonerValor(15, 1, art & "A") : hoja.PonerValor(15, 3, 3)
        hoja.PonerValor(16, 1, "NOEXISTE" & s) : hoja.PonerValor(16, 3, 1)
        Dim ruta = Path.Combine(Path.GetTempPath(), "p04carga" & s & ".xlsx")
        XlsxWriter.GuardarXlsx(ruta, {hoja})
        Dim f = PorDefecto(Of PedidoCargaMasiva)()
        f.Show()
        Miembro(Of TextBox)(f, "TxtSerie").Text = s.ToString()
        ' Any other dialog is just accepted; for the file dialog, the path is typed into its
        ' editable box and Open is posted with BeginInvoke so the handler returns before the
        ' dialog closes.
        ConDialogos(Sub() Llamar(f, "CmdSave_Click", f, EventArgs.Empty),
                    Function(d)
                        If d.Text <> "Formulario de pedido (Excel)" Then Return Aceptar(d)
                        TodosLosControles(d).OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = ruta
                        Dim abrir = TodosLosControles(d).OfType(Of Button)().First(Function(b) b.Text = "Open" OrElse b.Text = "Abrir")
                        d.BeginInvoke(Sub() abrir.PerformClick())
                        Return True
                    End Function)
        f.Close()
        Dim lineas = DatabaseHelper.ExecuteQuery("SELECT CONCAT(Secuencia, ' ', id_articulo, ' ', Flag) FROM tbl_pedidod WHERE id_terminal=@s AND id_venta=1 ORDER BY Secuencia", {Parametro("@s", s)})
        Assert.Equal({"1 " & art & "A P", "2 " & art & "B S"}, lineas.Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString()).ToArray())
    End Sub

    ' ── Asignación manual de camión por zona ──────────────────────────

    <Fact>
    Public Sub AsignacionManual_UnCamionSinChoferNoSeLlevaElChoferDelAnterior()
        Dim s As Integer = NumeroNuevo()
        Dim dia As Date = Date.Today.AddDays(400 + s Mod 300)
        Sql("INSERT INTO tbl_transportistas (Nombres) VALUES (@n)", Parametro("@n", "CHOFER P04 " & s))
        Dim chofer = Sql("SELECT MAX(id) FROM tbl_transportistas WHERE Nombres=@n", Parametro("@n", "CHOFER P04 " & s))
        ' Two trucks are created, one with a driver and one without, both active with capacity
        ' 900.
        Sql("INSERT INTO tbl_movilidades (Placa, Descripcion, Peso, Estado, id_chofer) VALUES (@p, 'CON CHOFER P04', 900, 1, @c)", Parametro("@p", "C" & s), Parametro("@c", chofer))
        Sql("INSERT INTO tbl_movilidades (Placa, Descripcion, Peso, Estado) VALUES (@p, 'SIN CHOFER P04', 900, 1)", Parametro("@p", "S" & s))
        Dim conChofer = Sql("SELECT id FROM tbl_movilidades WHERE Placa=@p", Parametro("@p", "C" & s))
        Dim sinChofer = Sql("SELECT id FROM tbl_movilidades WHERE Placa=@p", Parametro("@p", "S" & s))
        ' A packing row in series 904 for that day and zone 1 gives the manual planner something
        ' to assign.
        Sql("INSERT INTO tbl_pedidod_packing (id_terminal, id_venta, FechaEntrega, id_Zona) VALUES (904, @v, @d, 1)", Parametro("@v", s), Parametro("@d", dia))

        Using f As New PlanificadorCamionesManual(), r As New Respondedor()
            f.Show()
            f.LoadZonas(dia)
            Miembro(Of TextBox)(f, "TxtCamion").Text = conChofer.ToString()
            ' The truck with a driver is chosen first and then replaced, so any driver left over
            ' from the first choice would show up in the saved row.
            Miembro(Of TextBox)(f, "TxtCamion").Text = sinChofer.ToString()   ' el camión elegido no tiene chofer
            Clic(f, "BtnAsignar_Click")
        End Using
        Assert.Equal(Convert.ToInt64(sinChofer), Convert.ToInt64(Sql("SELECT id_Camion FROM tbl_pedidod_packing WHERE id_terminal=904 AND id_venta=@v", Parametro("@v", s))))
        ' The saved row has the truck without a driver and a null driver id.
        Assert.Equal(DBNull.Value, Sql("SELECT id_chofer FROM tbl_pedidod_packing WHERE id_terminal=904 AND id_venta=@v", Parametro("@v", s)))
    End Sub

End Class
