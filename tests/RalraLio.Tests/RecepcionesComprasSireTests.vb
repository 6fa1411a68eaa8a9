Imports System.IO
Imports System.Windows.Forms
Imports MySql.Data.MySqlClient
Imports RalraLio
Imports RalraLio.JalraLia

''' <summary>
''' Recepciones, proveedores, SIRE y registro de compras: una recepción contra una orden
''' aprobada de dos líneas se guarda, registra, verifica (mueve el stock) e imprime; un proveedor
''' se da de alta; un documento entra al registro de compras; la propuesta SIRE de compras y de
''' ventas se descarga del servidor SUNAT local (stubs/SunatApi) y se importa; los comprobantes
''' descargados se ven en el monitor. Luego las reglas y errores en que se apoyan.
''' </summary>
Public Class RecepcionesComprasSireTests
    ''' <summary>
    ''' Shared counter added to the millisecond timestamp in OrdenAprobada, so two orders built
    ''' within the same millisecond still get distinct article and supplier codes; it also offsets
    ''' the invoice number in RecepcionConCantidades.
    ''' </summary>
    Private Shared _sec As Integer = 0
    ''' <summary>
    ''' Kept shared because xUnit builds a new instance of the class for every test, so only the
    ''' first constructor call creates the server and starts it.
    ''' </summary>
    Private Shared _sunat As SunatApi.SunatApiServer

    ''' <summary>
    ''' Runs before every test: it connects to the test company, makes sure a company RUC is set,
    ''' seeds the SUNAT monitor row and starts the local SUNAT server once.
    ''' </summary>
    Public Sub New()
        TestDb.ConectarEmpresa()
        ' A RUC that is already set is kept; later tests query the local server with
        ' Declaraciones.RucdeEmpresa.
        If String.IsNullOrEmpty(Declaraciones.RucdeEmpresa) Then Declaraciones.RucdeEmpresa = TestDb.RucEmpresa
        ' La fila id=1 de tbl_monitor_sunat_api_gre apunta las llamadas SUNAT al servidor local.
        Sql("INSERT IGNORE INTO tbl_monitor_sunat_api_gre (id, Descripcion, urlbase, clientId, clientSecret, usersunat, passunat) " &
            "VALUES (1, 'SUNAT API (local)', 'http://127.0.0.1:18091/v1/', 'cliente-local', 'secreto-local', 'USUARIO1', 'clave1')")
        If _sunat Is Nothing Then
            _sunat = New SunatApi.SunatApiServer(New Uri(JalraLiaConfig.Cargar().UrlBase).GetLeftPart(UriPartial.Authority) & "/")
            Try
                ' If Start throws, _sunat stays assigned, so later constructors do not try to
                ' start it again.
                _sunat.Start()
            Catch ex As Net.HttpListenerException
                ' El puerto ya lo atiende el servidor local lanzado aparte (mismas respuestas).
            End Try
        End If
    End Sub

    ' ── apoyo ──────────────────────────────────────────────────────────

    ''' <summary>Una orden APROBADA de dos líneas: 10 × 2.50 y 4 × 10.00.</summary>
    Private Shared Function OrdenAprobada(ByRef codA As String, ByRef codB As String) As Integer
        ' The counter is incremented before the key is built, so no two calls in one run share a
        ' suffix.
        _sec += 1
        ' The key is the time to the millisecond followed by the counter; 14:03:07.125 with _sec =
        ' 3 gives 1403071253, so codA becomes T06A1403071253.
        Dim k As String = $"{Now:HHmmssfff}{_sec}"
        codA = "T06A" & k : codB = "T06B" & k
        ' The insert and LAST_INSERT_ID run in one command on one connection, so the scalar is the
        ' new supplier id; MySQL returns it as an unsigned 64-bit value, hence Convert.ToInt32.
        Dim idProv As Integer = Convert.ToInt32(Sql("INSERT INTO tbl_oc_proveedores (codigo_proveedor, nombre, rfc, tipo_proveedor, activo) " &
                                                    "VALUES (@c, 'PROVEEDOR RECEPCION', '20601100003', 'LOCAL', 1); SELECT LAST_INSERT_ID();",
                                                    New MySqlParameter("@c", "PROV-T6" & k)))
        ' The header totals match the lines: 10 × 2.50 = 25 plus 4 × 10.00 = 40 gives 65, and with
        ' IVA at zero Total equals Subtotal.
        Dim oc As New OrdenCompraH With {
            .TipoCompra = "LOCAL", .FechaEmision = Now, .IdProveedor = idProv, .Moneda = "PEN", .TipoCambio = 1D,
            .Subtotal = 65D, .IVA = 0D, .Total = 65D, .Estado = "BORRADOR", .Prioridad = "MEDIA",
            .UsuarioCreacion = "admin", .UsuarioModificacion = "admin"}
        oc.Detalles.Add(New DetalleOrden With {.CodigoProducto = codA, .Descripcion = "Artículo A", .UnidadMedida = "UND", .Cantidad = 10D, .PrecioUnitario = 2.5D})
        oc.Detalles.Add(New DetalleOrden With {.CodigoProducto = codB, .Descripcion = "Artículo B", .UnidadMedida = "UND", .Cantidad = 4D, .PrecioUnitario = 10D})
        ' The order is saved as BORRADOR with both detail lines, and the new id_oc comes back.
        Dim idOC As Integer = New OrdenCompraRepository().GuardarOrdenCompra(oc)
        ' Approval is written straight to the table, bypassing any approval workflow; the
        ' recepción form refuses other states, as OrdenNoAprobada_NoAdmiteRecepcion checks.
        Sql("UPDATE tbl_oc_ordenes_compra SET estado = 'APROBADA' WHERE id_oc = @o", New MySqlParameter("@o", idOC))
        Return idOC
    End Function

    ''' <summary>
    ''' Available stock of the article in warehouse 1; a Nothing result counts as zero, which the
    ''' first test expects before the recepción is verified.
    ''' </summary>
    Private Shared Function Stock(articulo As String) As Decimal
        Return Convert.ToDecimal(If(Sql("SELECT Stock_Dispo FROM tbl_stock WHERE id_almacen = 1 AND id_articulo = @a", New MySqlParameter("@a", articulo)), 0D))
    End Function

    ''' <summary>
    ''' Current estado of the order, read straight from tbl_oc_ordenes_compra.
    ''' </summary>
    Private Shared Function EstadoOC(idOC As Integer) As String
        Return Sql("SELECT estado FROM tbl_oc_ordenes_compra WHERE id_oc = @o", New MySqlParameter("@o", idOC)).ToString()
    End Function

    ''' <summary>Abre la recepción de la orden y anota lo recibido en la grilla, en el almacén 1.</summary>
    Private Shared Function RecepcionConCantidades(idOC As Integer, ParamArray recibido As Decimal()) As frmEditarRecepcion
        ' The form is shown so its controls and grid exist and are filled before the cells are
        ' written.
        Dim frm As New frmEditarRecepcion(idOC, True)
        frm.Show()
        Dim grid = CType(Miembro(frm, "dgvDetallesRecepcion"), DataGridView)
        ' Quantities are matched by row position, so recibido(0) lands on the first order line
        ' (article A) and recibido(1) on the second (B); more values than rows would throw.
        For i As Integer = 0 To recibido.Length - 1
            grid.Rows(i).Cells("colCantidadRecibida").Value = recibido(i)
        Next
        Dim alm = CType(Miembro(frm, "txtAlmacenDestino"), TextBox)
        ' Tag carries the warehouse id and Text only its display name; Stock and the kardex checks
        ' both read warehouse 1.
        alm.Text = "ALMACEN PRINCIPAL" : alm.Tag = "1"
        ' The invoice number follows the counter, e.g. _sec = 5 gives F001-7005; a test that saves
        ' two recepciones for one order overwrites it.
        CType(Miembro(frm, "txtNumeroFactura"), TextBox).Text = "F001-" & (7000 + _sec).ToString()
        Return frm
    End Function

    ''' <summary>
    ''' Period one month before today in yyyyMM form; the SIRE and consultation tests use it to pick
    ''' the data the local server serves.
    ''' </summary>
    Private Shared Function Periodo() As String
        Return Date.Today.AddMonths(-1).ToString("yyyyMM")
    End Function

    ' ── los trabajos ───────────────────────────────────────────────────

    <Fact>
    Public Sub RecepcionDeOrdenAprobadaDeDosLineas_IngresaStockEImprime()
        Dim codA As String = Nothing, codB As String = Nothing
        Dim idOC As Integer = OrdenAprobada(codA, codB)
        Dim idRec As Integer
        ' Ten of ten A units and three of four B units make a partial recepción, which is why the
        ' order becomes RECIBIDA_PARCIAL below.
        Using frm = RecepcionConCantidades(idOC, 10D, 3D)
            ' The recepción model is built from the order, one detail per order line.
            Assert.Equal(2, CType(Miembro(frm, "_recepcion"), Recepcion).Detalles.Count)
            ' Saving creates the recepción and its two details but leaves it in BORRADOR.
            Clic(frm, "btnGuardar_Click")
            idRec = CType(Miembro(frm, "_recepcion"), Recepcion).IdRecepcion
            Assert.True(idRec > 0)
            Assert.Equal("BORRADOR", Sql("SELECT estado_recepcion FROM tbl_oc_recepciones WHERE id_recepcion = @r", New MySqlParameter("@r", idRec)))
            Assert.Equal(2, Convert.ToInt32(Sql("SELECT COUNT(*) FROM tbl_oc_detalles_recepcion WHERE id_recepcion = @r", New MySqlParameter("@r", idRec))))

            ' Both register and verify ask for confirmation, so both clicks stay inside the scope
            ' that answers Yes.
            Using Responder(DialogResult.Yes)
                Clic(frm, "btnRegistrarRecepcion_Click")
                Assert.Equal("RECIBIDA_PARCIAL", EstadoOC(idOC))
                ' Registering changes only the order state; stock moves only when the recepción is
                ' verified.
                Assert.Equal(0D, Stock(codA))
                Clic(frm, "btnVerificarRecepcion_Click")
            End Using
            frm.Close()
        End Using
        Assert.Equal("VERIFICADA", Sql("SELECT estado_recepcion FROM tbl_oc_recepciones WHERE id_recepcion = @r", New MySqlParameter("@r", idRec)))
        Assert.Equal(10D, Stock(codA))
        Assert.Equal(3D, Stock(codB))
        ' B had no earlier stock, so its average cost is just its entry price of 10.00.
        Assert.Equal(10D, Convert.ToDecimal(Sql("SELECT c_Promedio FROM tbl_stock WHERE id_almacen = 1 AND id_articulo = @a", New MySqlParameter("@a", codB))))
        ' La factura del proveedor quedó en el registro de compras, enlazada a la orden.
        Assert.Equal(1, Convert.ToInt32(Sql("SELECT COUNT(*) FROM tbl_compras_cabecera WHERE id_orden_compra = @o", New MySqlParameter("@o", idOC))))

        ' La recepción entró como vale de ingreso de compra: el kardex de cada artículo
        ' (Stock, en el área de documentos) la imprime y Movimientos lista su vale por 55.00.
        Dim numRec As String = Sql("SELECT numero_recepcion FROM tbl_oc_recepciones WHERE id_recepcion = @r", New MySqlParameter("@r", idRec)).ToString()
        Dim numOC As String = Sql("SELECT numero_oc FROM tbl_oc_ordenes_compra WHERE id_oc = @o", New MySqlParameter("@o", idOC)).ToString()
        ' The kardex and movement forms open as documents in Main's DockPanel, so the panel gets a
        ' theme and is placed in a visible frame before any of them opens.
        Dim principal = PorDefecto(Of Main)()
        principal.DockPanel.Theme = New WeifenLuo.WinFormsUI.Docking.VS2015BlueTheme()
        Dim marco As New Form With {.Size = New Drawing.Size(1000, 700)}
        marco.Controls.Add(principal.DockPanel)
        marco.Show()
        ' Report output is sent to the temp folder.
        Declaraciones.Ruta = Path.GetTempPath() : UsarLogoDePrueba()
        For Each cod In {codA, codB}
            Dim stk As New Stock()
            stk.Show(principal.DockPanel, WeifenLuo.WinFormsUI.Docking.DockState.Document)
            ' The warehouse, the article and the selected first row of the result list are what
            ' the kardex button prints.
            Miembro(Of ComboBox)(stk, "DtAlm").SelectedValue = 1
            Miembro(Of TextBox)(stk, "TxtId").Text = cod
            stk.BuscarStock()
            Miembro(Of ListView)(stk, "LstDetalle").Items(0).Selected = True
            ' Counting viewers beforehand lets Skip(antes).Single pick the one just opened; zero
            ' or two new viewers make Single throw.
            Dim antes = principal.DockPanel.Contents.OfType(Of FormReportPDFViewer)().Count()
            Clic(stk, "btnkardex_Click")
            Dim visor = principal.DockPanel.Contents.OfType(Of FormReportPDFViewer)().Skip(antes).Single()
            ' pdftotext with -layout keeps columns aligned, and the trailing dash sends the text
            ' to standard output; visor.Tag is used as the PDF path, with backslashes turned into
            ' slashes.
            Dim psi As New Diagnostics.ProcessStartInfo("pdftotext", "-layout """ & CStr(visor.Tag).Replace("\", "/") & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True}
            Dim pagina As String
            Using p = Diagnostics.Process.Start(psi) : pagina = p.StandardOutput.ReadToEnd() : End Using
            ' A's line must show unit cost 02.50000 and quantity 10.00, B's 10.00000 and 03.00,
            ' both tied to the recepción and order numbers as a COMPRA entry.
            Assert.Matches($"Ingreso-\d+ .+ {numRec} +{numOC} +COMPRA +{If(cod = codA, "02.50000 +10.00", "10.00000 +03.00")}", pagina)
            stk.Close()
        Next
        Dim mov As New MovimientodeInventario()
        mov.Show(principal.DockPanel, WeifenLuo.WinFormsUI.Docking.DockState.Document)
        mov.BuscarTtrasac()
        ' The vale is found by the recepción number in column 8; Single fails if that recepción
        ' produced no vale or more than one.
        Dim vale = Miembro(Of ListView)(mov, "LstDetalle").Items.Cast(Of ListViewItem)().Single(Function(i) i.SubItems(8).Text = numRec)
        Assert.Equal({"1", "Ingreso", "1", "COMPRA", numOC, "PROVEEDOR RECEPCION"}, {vale.Text, vale.SubItems(2).Text, vale.SubItems(3).Text, vale.SubItems(4).Text, vale.SubItems(9).Text, vale.SubItems(11).Text})
        ' The vale total is what was actually received: 10 × 2.50 + 3 × 10.00 = 25 + 30 = 55.
        Assert.Equal(55D, CDec(vale.SubItems(17).Text))
        mov.Close()

        ' The recepción PDF must exist and begin with the %PDF header bytes.
        Dim pdf As String = PdfRecepcionDoc.PdfRecepcion(idRec, Path.GetTempPath())
        Assert.True(File.Exists(pdf))
        Assert.Equal("%PDF", System.Text.Encoding.ASCII.GetString(File.ReadAllBytes(pdf), 0, 4))
    End Sub

    <Fact>
    Public Sub NuevaRecepcion_SeleccionarDeLaBarraAbreLaRecepcionDeLaOrden()
        Dim codA As String = Nothing, codB As String = Nothing
        Dim idOC As Integer = OrdenAprobada(codA, codB)
        Dim sel = PorDefecto(Of frmSeleccionarOC)()
        sel.Show()
        Dim barra = CType(Miembro(sel, "_toolStrip"), ToolStrip).Items.Cast(Of ToolStripItem)().ToList()
        ' Typing the order number in the toolbar text box filters the selector down to that order.
        barra.OfType(Of ToolStripTextBox)().Single().Text = Sql("SELECT numero_oc FROM tbl_oc_ordenes_compra WHERE id_oc = @o", New MySqlParameter("@o", idOC)).ToString()
        Dim filas = CType(Miembro(sel, "_dvActual"), DataView).Cast(Of DataRowView)().ToList()
        ' The row index comes from the filtered DataView; the +1 skips the grid's first row, which
        ' holds no DataView row.
        CType(Miembro(sel, "sgOC"), SourceGrid.Grid).Selection.Focus(New SourceGrid.Position(filas.FindIndex(Function(f) CInt(f("id_oc")) = idOC) + 1, 0), True)
        Dim abierta As OrdenCompraH = Nothing
        ' The handler reacts only to frmEditarRecepcion, keeps the order it loaded and closes it
        ' through BeginInvoke, so the close runs after the form has finished opening.
        Using r As New Respondedor(Function(f)
                                       If TypeOf f IsNot frmEditarRecepcion Then Return False
                                       abierta = CType(Miembro(f, "_ordenCompra"), OrdenCompraH)
                                       f.BeginInvoke(New MethodInvoker(AddressOf f.Close))
                                       Return True
                                   End Function)
            barra.First(Function(b) b.Text.Contains("Seleccionar")).PerformClick()
        End Using
        ' If no recepción form opened, abierta stays Nothing and this line throws instead of
        ' failing an assertion.
        Assert.Equal(idOC, abierta.IdOC)
        barra.First(Function(b) b.Text.Contains("Cerrar")).PerformClick()
        Assert.True(sel.IsDisposed)
    End Sub

    <Fact>
    Public Sub ProveedorNuevo_SeGuardaYSeEncuentraPorRuc()
        ' The time-based base gives a new RUC on each run, so Listar finds exactly one supplier
        ' for it.
        Dim ruc As String = SunatApi.SunatApiServer.ConDigito("207" & Now.ToString("HHmmssf"))
        Using frm As New frmEditarProveedor()
            ' A new form proposes a PROV- code, which is then replaced by one built from the RUC.
            Assert.StartsWith("PROV-", CType(Miembro(frm, "txtCodigo"), TextBox).Text)
            CType(Miembro(frm, "txtNombre"), TextBox).Text = "FERRETERIA LOS OLIVOS S.A.C."
            CType(Miembro(frm, "txtRFC"), TextBox).Text = ruc
            CType(Miembro(frm, "txtCodigo"), TextBox).Text = "PROV-X" & ruc
            Clic(frm, "btnGuardar_Click")
        End Using
        Dim dt = New ProveedorRepository().Listar(ruc, True)
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal("FERRETERIA LOS OLIVOS S.A.C.", dt.Rows(0)("nombre"))
        Assert.True(New ProveedorRepository().ExistePorRuc(ruc))
    End Sub

    <Fact>
    Public Sub DocumentoDeCompra_EntraAlRegistroConSuSaldo()
        ' The time-based number keeps the document F099-numero unique, so Single below finds
        ' exactly one row.
        Dim numero As String = Now.ToString("HHmmssff")
        Using frm As New frmEditarCompra()
            frm.Show()
            CType(Miembro(frm, "txtProveedor"), TextBox).Text = "SERVICIOS GENERALES DEL CENTRO S.R.L."
            CType(Miembro(frm, "txtRUC"), TextBox).Text = "20502200004"
            CType(Miembro(frm, "txtSerie"), TextBox).Text = "F099"
            CType(Miembro(frm, "txtNumero"), TextBox).Text = numero
            ' The amounts are consistent: 100.00 plus 18.00 IGV gives 118.00.
            CType(Miembro(frm, "txtSubtotal"), TextBox).Text = "100.00"
            CType(Miembro(frm, "txtIGV"), TextBox).Text = "18.00"
            CType(Miembro(frm, "txtTotal"), TextBox).Text = "118.00"
            Clic(frm, "btnGuardar_Click")
            ' DialogResult OK is how the form reports a successful save.
            Assert.Equal(DialogResult.OK, frm.DialogResult)
        End Using
        Using reg As New frmRegistroCompras()
            reg.Show()
            Dim lst = CType(Miembro(reg, "LstCompras"), ListView)
            ' Column 4 holds serie-numero, 10 the total and 11 the payment state; a new document
            ' with no payments shows its full 118.00 as PENDIENTE.
            Dim fila = lst.Items.Cast(Of ListViewItem)().Single(Function(i) i.SubItems(4).Text = "F099-" & numero)
            Assert.Equal("118.00", fila.SubItems(10).Text)
            Assert.Equal("PENDIENTE", fila.SubItems(11).Text)
            reg.Close()
        End Using
    End Sub

    <Fact>
    Public Sub PropuestaSireDeCompras_SeDescargaImportaYConsultaEnSunat()
        Dim per As String = Periodo()
        ' Download and import run synchronously through .Result; the proposal file goes to the
        ' temp folder and is then imported for the same period.
        Dim descarga = SunatSireApiClient.ObtenerInstancia().DescargarPropuestaCompletaAsync(per, Nothing, Path.GetTempPath()).Result
        Assert.True(descarga.Exitoso, descarga.MensajeError)
        Dim import = SirePropuestaImportador.ImportarAsync(descarga.RutaArchivo, per).Result
        Assert.True(import.Exitoso, import.MensajeError)
        ' Three rows is the number of purchase documents the local server returns for this period.
        Assert.Equal(3, Convert.ToInt32(Sql("SELECT COUNT(*) FROM tbl_sire_propuesta_compras WHERE periodo = @p", New MySqlParameter("@p", per))))

        ' Un comprobante de la propuesta se consulta en SUNAT y queda en el monitor con su XML.
        Dim r As DataRow = DatabaseHelper.ExecuteQuery("SELECT nro_doc_identidad, tipo_cp, serie_cdp, nro_cp_inicial, total_cp " &
                                                       "FROM tbl_sire_propuesta_compras WHERE periodo = @p ORDER BY id LIMIT 1", New MySqlParameter("@p", per)).Rows(0)
        ' The consultation by emisor RUC, type, serie and number must return the same total as the
        ' proposal row and two items.
        Dim cpe = JalraLiaApiClient.ObtenerInstancia().ConsultarCpeAsync(r(0).ToString(), r(1).ToString(), r(2).ToString(), r(3).ToString()).Result
        Assert.True(cpe.Exitoso, cpe.MensajeError)
        Assert.Equal(Convert.ToDecimal(r(4)), cpe.MtoImpVenta)
        Assert.Equal(2, cpe.Items.Count)
        Dim xml = JalraLiaApiClient.ObtenerInstancia().DescargarXmlCpeAsync(r(0).ToString(), r(1).ToString(), r(2).ToString(), r(3).ToString()).Result
        Assert.True(xml.Exitoso, xml.MensajeError)
        Dim doc = ComprobanteXmlParser.ParsearXmlDesdeTexto(xml.XmlContenido)
        ' The parser fills the document from the XML; period, origin, SUNAT state and raw XML are
        ' set here before saving.
        doc.PeriodoSire = per : doc.Origen = "API_SUNAT" : doc.EstadoSunat = "ACEPTADO" : doc.XmlContent = xml.XmlContenido
        DocumentoCompraRepository.GuardarDocumento(doc)
        ' The monitor is never shown, so the assertion relies on its list being filled when the
        ' form is built; column 6 is serie-numero and column 10 the SUNAT state.
        Using mon As New frmMonitorComprobantes()
            Dim lv = CType(Miembro(mon, "_lv"), ListView)
            Assert.Contains(lv.Items.Cast(Of ListViewItem)(), Function(i) i.SubItems(6).Text = $"{doc.Serie}-{doc.Numero}" AndAlso i.SubItems(10).Text = "ACEPTADO")
        End Using
    End Sub

    <Fact>
    Public Sub PropuestaSireImportada_EntraAlRegistroDeComprasConSuProveedor()
        ' Two months back keeps these rows apart from the period the other SIRE test imports.
        Dim per As String = Date.Today.AddMonths(-2).ToString("yyyyMM")
        Dim descarga = SunatSireApiClient.ObtenerInstancia().DescargarPropuestaCompletaAsync(per, Nothing, Path.GetTempPath()).Result
        ' The proposal table must hold the period before frmImportarSIRE can preview it and move
        ' it into the purchase register.
        Assert.True(SirePropuestaImportador.ImportarAsync(descarga.RutaArchivo, per).Result.Exitoso)
        Using frm As New frmImportarSIRE()
            frm.Show()
            CType(Miembro(frm, "cboPeriodo"), ComboBox).Text = per
            Clic(frm, "btnPrevisualizar_Click")
            Using Responder(DialogResult.OK)
                ' Importing finishes asynchronously; the loop pumps messages for up to about 5
                ' seconds (100 × 50 ms) waiting for OK, and a timeout shows up only as a wrong
                ' count below.
                Clic(frm, "btnImportar_Click")
                For i As Integer = 1 To 100
                    If frm.DialogResult = DialogResult.OK Then Exit For
                    Application.DoEvents() : Threading.Thread.Sleep(50)
                Next
            End Using
        End Using
        ' Substring(3, 3) takes the last digit of the year and the two month digits, so period
        ' 202504 gives serie F404.
        Dim serie As String = "F" & per.Substring(3, 3)
        ' id_proveedor > 0 checks that each imported document was linked to a supplier record.
        Assert.Equal(3, Convert.ToInt32(Sql("SELECT COUNT(*) FROM tbl_compras_cabecera WHERE origen = 'SIRE' AND serie = @s AND id_proveedor > 0", New MySqlParameter("@s", serie))))
    End Sub

    <Fact>
    Public Sub PropuestaRvieDeVentas_SeDescargaEImporta()
        Dim per As String = Periodo()
        ' The sales proposal needs no filter argument, unlike the purchase download.
        Dim descarga = SunatSireApiClient.ObtenerInstancia().DescargarPropuestaVentasCompletaAsync(per, Path.GetTempPath()).Result
        Assert.True(descarga.Exitoso, descarga.MensajeError)
        Dim import = SireVentasImportador.ImportarAsync(descarga.RutaArchivo, per).Result
        Assert.True(import.Exitoso, import.MensajeError)
        ' Two rows is what the local server serves as the sales proposal for this period.
        Assert.Equal(2, Convert.ToInt32(Sql("SELECT COUNT(*) FROM tbl_sire_propuesta_ventas WHERE periodo = @p", New MySqlParameter("@p", per))))
    End Sub

    <Fact>
    Public Sub ComprobanteDeCompra_SuIgvEsElDelDocumentoYNoElDeSuUltimaLinea()
        ' The local server builds the documents itself, so its expected IGV and base can be
        ' compared with what the parser reads from the downloaded XML.
        Dim d = SunatApi.SunatApiServer.DocumentosCompra(Date.Today.AddMonths(-3).ToString("yyyyMM"), TestDb.RucEmpresa).First()
        Dim xml = JalraLiaApiClient.ObtenerInstancia().DescargarXmlCpeAsync(d.RucEmisor, d.Tipo, d.Serie, d.Numero.ToString()).Result
        Assert.True(xml.Exitoso, xml.MensajeError)
        Dim doc = ComprobanteXmlParser.ParsearXmlDesdeTexto(xml.XmlContenido)
        Assert.Equal(d.Igv, doc.Igv)
        Assert.Equal(d.Base, doc.BaseImponibleGravada)
    End Sub

    ' A purchase's CDR whose code is in SUNAT's rejection range (2000-3999) marks it rejected.
    <Fact>
    Public Sub CdrConCodigoDeRechazo_QuedaRechazado()
        ' The CDR is written to the temp folder and overwritten on each run.
        Dim cdr As String = Path.Combine(Path.GetTempPath(), "R-20100000001-01-F001-2800.xml")
        File.WriteAllText(cdr, "<ApplicationResponse xmlns=""urn:oasis:names:specification:ubl:schema:xsd:ApplicationResponse-2"" xmlns:cac=""urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2"" xmlns:cbc=""urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2"">" &
                               "<cbc:IssueDate>2024-01-15</cbc:IssueDate><cac:DocumentResponse><cac:Response><cbc:ReferenceID>F001-2800</cbc:ReferenceID><cbc:ResponseCode>2800</cbc:ResponseCode>" &
                               "<cbc:Description>El dato ingresado en el tipo de documento de identidad del receptor no esta permitido.</cbc:Description></cac:Response></cac:DocumentResponse></ApplicationResponse>")
        Dim doc As New DocumentoCompraModel()
        ' ParsearCdr takes the response code from the XML and sets the SUNAT state on the model
        ' passed in.
        ComprobanteXmlParser.ParsearCdr(cdr, doc)
        Assert.Equal("2800", doc.CodigoRespuestaSunat)
        Assert.Equal("RECHAZADO", doc.EstadoSunat)
    End Sub

    ' ── reglas y errores ───────────────────────────────────────────────

    <Fact>
    Public Sub PropuestaRvie_ReimportacionConUnaFilaQueFallaConservaLoImportado()
        ' Four months back gives this test a period of its own, and the first import puts two rows
        ' there.
        Dim per As String = Date.Today.AddMonths(-4).ToString("yyyyMM")
        Dim descarga = SunatSireApiClient.ObtenerInstancia().DescargarPropuestaVentasCompletaAsync(per, Path.GetTempPath()).Result
        Assert.True(SireVentasImportador.ImportarAsync(descarga.RutaArchivo, per).Result.Exitoso)
        ' A line is 35 pipe-separated fields; only the company RUC, name, period, serie F001 and
        ' number are filled.
        Dim campos As String() = Enumerable.Repeat("", 35).ToArray()
        campos(0) = TestDb.RucEmpresa : campos(1) = "EMPRESA" : campos(2) = per : campos(7) = "F001" : campos(8) = "1"
        ' The first line is valid; the second differs only in its number and the currency field.
        Dim buena As String = String.Join("|", campos)
        campos(8) = "2" : campos(26) = "SOLES"                                ' la moneda no cabe: la fila falla
        Dim txt As String = Path.Combine(Path.GetTempPath(), $"rvie_{per}_p06.txt")
        File.WriteAllLines(txt, {buena, String.Join("|", campos)})
        ' The import is reported as failed because of the second line.
        Assert.False(SireVentasImportador.ImportarAsync(txt, per).Result.Exitoso)
        ' The count stays at the two rows of the first import, so the failed reimport leaves them
        ' in place.
        Assert.Equal(2, Convert.ToInt32(Sql("SELECT COUNT(*) FROM tbl_sire_propuesta_ventas WHERE periodo = @p", New MySqlParameter("@p", per))))
    End Sub

    <Fact>
    Public Sub OrdenNoAprobada_NoAdmiteRecepcion()
        Dim codA As String = Nothing, codB As String = Nothing
        Dim idOC As Integer = OrdenAprobada(codA, codB)
        ' The order is approved first and then moved back, so only its state differs from the
        ' other tests.
        Sql("UPDATE tbl_oc_ordenes_compra SET estado = 'PENDIENTE_APROBACION' WHERE id_oc = @o", New MySqlParameter("@o", idOC))
        Using frm As New frmEditarRecepcion(idOC, True)
            ' The form is built but not shown; the load already fails, keeps the helper's message
            ' in _motivoCargaFallida and creates no recepción.
            Assert.Equal(OCEstadosHelper.MensajeNoPermiteRecepcion("PENDIENTE_APROBACION"), Miembro(frm, "_motivoCargaFallida"))
            Assert.Null(Miembro(frm, "_recepcion"))
        End Using
    End Sub

    <Fact>
    Public Sub CantidadMayorALoPendiente_SeRecortaAlSaldoDeLaOrden()
        Dim codA As String = Nothing, codB As String = Nothing
        Dim idOC As Integer = OrdenAprobada(codA, codB)
        ' 25 is entered for A although the order asks for 10; B gets 1 of its 4.
        Using frm = RecepcionConCantidades(idOC, 25D, 1D)
            ' Grid values reach the recepción model only through this method, so it is called by
            ' hand since nothing is saved.
            Llamar(frm, "ActualizarDetallesDesdeDataGridView")
            Dim rec = CType(Miembro(frm, "_recepcion"), Recepcion)
            Assert.Equal(10D, rec.Detalles(0).CantidadRecibida)
            Assert.Equal(1D, rec.Detalles(1).CantidadRecibida)
            frm.Close()
        End Using
    End Sub

    <Fact>
    Public Sub OrdenCanceladaConRecepcionVerificada_DevuelveElStock()
        Dim codA As String = Nothing, codB As String = Nothing
        Dim idOC As Integer = OrdenAprobada(codA, codB)
        ' Four of ten A units are received and verified, so A's stock rises to 4 before the
        ' cancellation.
        Using frm = RecepcionConCantidades(idOC, 4D, 0D)
            Clic(frm, "btnGuardar_Click")
            Using Responder(DialogResult.Yes)
                Clic(frm, "btnRegistrarRecepcion_Click")
                Clic(frm, "btnVerificarRecepcion_Click")
            End Using
            frm.Close()
        End Using
        Assert.Equal(4D, Stock(codA))
        ' Cancelling reports that it reversed one recepción and removes its stock again.
        Assert.StartsWith("Orden cancelada. Se extornaron 1", OCEstadosHelper.CancelarOC(idOC, "admin", "Proveedor no cumplió"))
        Assert.Equal("CANCELADA", EstadoOC(idOC))
        Assert.Equal(0D, Stock(codA))
        ' El extorno es un vale de salida con la recepción por referencia.
        Assert.Equal(4D, Convert.ToDecimal(Sql("SELECT SUM(d.Cantidad) FROM tbl_inventad d JOIN tbl_inventah h ON h.id_almacen = d.id_almacen AND h.ClaseMov = d.ClaseMov AND h.Voucher = d.Voucher " &
                                               "JOIN tbl_oc_recepciones r ON r.numero_recepcion = h.Referencia1 WHERE r.id_oc = @o AND h.ClaseMov = 'Salida'", New MySqlParameter("@o", idOC))))
    End Sub

    <Fact>
    Public Sub ConsultasSunat_ValidanElComprobanteYRechazanLoDesconocido()
        Dim d = SunatApi.SunatApiServer.DocumentosCompra(Periodo(), Declaraciones.RucdeEmpresa)(0)
        Dim api = JalraLiaApiClient.ObtenerInstancia()
        ' The date goes out as dd/MM/yyyy; EstadoCpe "1" means the data matched.
        Dim ok = api.ValidarComprobanteOficialAsync(d.RucEmisor, d.Tipo, d.Serie, d.Numero.ToString(), d.Fecha.ToString("dd/MM/yyyy"), d.Total).Result
        Assert.True(ok.Exitoso)
        Assert.Equal("1", ok.EstadoCpe)
        ' One unit more on the total gives "0", so the amount is part of the validation.
        Dim otroMonto = api.ValidarComprobanteOficialAsync(d.RucEmisor, d.Tipo, d.Serie, d.Numero.ToString(), d.Fecha.ToString("dd/MM/yyyy"), d.Total + 1D).Result
        Assert.Equal("0", otroMonto.EstadoCpe)
        ' Number 99 is not served, so the consultation fails with a not-found message.
        Dim noExiste = api.ConsultarCpeAsync(d.RucEmisor, "01", d.Serie, "99").Result
        Assert.False(noExiste.Exitoso)
        Assert.Contains("No se encontró", noExiste.MensajeError)
        Dim contrib = api.ConsultarContribuyenteAsync(d.RucEmisor).Result
        Assert.True(contrib.Exitoso)
        ' The taxpayer lookup must return the emisor name the local server generated.
        Assert.Equal(d.RazonEmisor, contrib.RazonSocial)
    End Sub

    ' ── recepciones: cierre de la orden y tipo TOTAL ──

    <Fact>
    Public Sub UltimaRecepcionVerificada_CierraLaOrdenAunqueLaAnteriorEsteContabilizada()
        Dim codA As String = Nothing, codB As String = Nothing
        Dim idOC As Integer = OrdenAprobada(codA, codB)
        ' The first pass receives all of A and the second all of B, so together they cover the
        ' whole order.
        For Each cant In {({10D, 0D}), ({0D, 4D})}
            Using frm = RecepcionConCantidades(idOC, cant)
                ' Each pass needs its own invoice: cant(1) is 0 then 4, giving F002-(7000+_sec)
                ' and F002-(7004+_sec).
                CType(Miembro(frm, "txtNumeroFactura"), TextBox).Text = "F002-" & (7000 + _sec + cant(1)).ToString()
                Clic(frm, "btnGuardar_Click")
                Using Responder(DialogResult.Yes)
                    Clic(frm, "btnRegistrarRecepcion_Click")
                    Clic(frm, "btnVerificarRecepcion_Click")
                End Using
                frm.Close()
            End Using
            ' Contabilidad toma el primer ingreso antes de que llegue el resto.
            If cant(1) = 0D Then Sql("UPDATE tbl_oc_recepciones SET estado_recepcion = 'CONTABILIZADA' WHERE id_oc = @o", New MySqlParameter("@o", idOC))
        Next
        ' The second verification closes the order although the earlier recepción is no longer
        ' VERIFICADA.
        Assert.Equal("CERRADA", EstadoOC(idOC))
    End Sub

    <Fact>
    Public Sub CambioATotal_CompletaLoPendienteSobreLoYaAnotado()
        Dim codA As String = Nothing, codB As String = Nothing
        Dim idOC As Integer = OrdenAprobada(codA, codB)
        Using frm = RecepcionConCantidades(idOC, 4D, 0D)
            ' The 4 units of A are pushed into the model before the type changes.
            Llamar(frm, "ActualizarDetallesDesdeDataGridView")
            ' Choosing TOTAL sets every line to its full pending amount: A goes from 4 to 10 (not
            ' 14) and B from 0 to 4.
            CType(Miembro(frm, "cboTipoRecepcion"), ComboBox).SelectedItem = "TOTAL"
            Dim rec = CType(Miembro(frm, "_recepcion"), Recepcion)
            Assert.Equal(10D, rec.Detalles(0).CantidadRecibida)
            Assert.Equal(4D, rec.Detalles(1).CantidadRecibida)
            frm.Close()
        End Using
    End Sub

End Class
