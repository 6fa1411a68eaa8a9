Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports MySql.Data.MySqlClient
Imports RalraLio

''' <summary>
''' Caja y cuentas: un cierre de caja con dos ventas y dos gastos (ticket y PDF), una cuenta
''' por cobrar cobrada en parte y del todo, el voucher de cobranza corregido, una cuenta por pagar
''' pagada, y las notas de crédito y débito, el vencimiento y la anulación de una factura a crédito en
''' las cuentas por cobrar, todo por sus formularios; luego las reglas y errores en que se apoyan.
''' Los diálogos modales los contesta <see cref="Respondedor"/>.
''' </summary>
<Collection("DB")>
Public Class CajaCuentasTests
    ''' <summary>
    ''' The program's assembly, which Crear searches by full type name, so forms can be built from
    ''' their name alone, even when their type or constructor is not public.
    ''' </summary>
    Private Shared ReadOnly Asm As Assembly = GetType(caja).Assembly

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this setup runs before every test. Tests that
    ''' need a cashier replace the admin login and the terminal in PrepararCajero.
    ''' </summary>
    Public Sub New()
        ' El programa trabaja con la cultura del Perú (fechas dd/MM/yyyy, punto decimal).
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-PE")
        ' Every test in the class shares this database, and many of them write rows into it.
        TestDb.ConectarEmpresa()
        ' Admin is only the default user. PrepararCajero and the test for a user without a series
        ' overwrite it, and later tests get it back only through this constructor.
        BDTools._usuarioLogueado = "admin"
    End Sub

    ' ── apoyo ──────────────────────────────────────────────────────────

    Private Shared Function Dec(q As String, ParamArray p As MySqlParameter()) As Decimal
        ' Reads a single scalar from a query and converts it to Decimal, so the monetary asserts
        ' compare Decimal against Decimal.
        Return Convert.ToDecimal(Sql(q, p))
    End Function

    Private Shared Function Crear(tipo As String, ParamArray args As Object()) As Form
        ' The type name is prefixed with the program's namespace. The binding flags let Activator
        ' reach non-public constructors, and args picks the overload, as in
        ' Crear("frmRegistrarPago", idCompra, saldo). If the name is unknown, GetType returns
        ' Nothing and CreateInstance throws.
        Return CType(Activator.CreateInstance(Asm.GetType("RalraLio." & tipo), BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic, Nothing, args, Nothing), Form)
    End Function

    Private Shared Sub Texto(frm As Object, control As String, valor As String)
        ' Setting Text raises the control's TextChanged handlers just as typing does. Several
        ' tests depend on this, for example setting TxtClie is enough to fill LstDetalle with that
        ' client's documents.
        CType(Miembro(frm, control), Control).Text = valor
    End Sub

    Private Shared Function Fila(lst As ListView, columna As Integer, valor As String) As ListViewItem
        ' Single throws when no row or more than one row has that text in the column. So the
        ' helper also asserts that the document appears exactly once.
        Return lst.Items.Cast(Of ListViewItem)().Single(Function(i) i.SubItems(columna).Text = valor)
    End Function

    ''' <summary>Un cliente a crédito con una factura de <paramref name="total"/> ya cargada en cuentas por cobrar.</summary>
    Private Shared Function FacturaCredito(total As Decimal, ByRef ruc As String) As Integer
        ' The new number serves as the sale number and as the suffix of the client name. The forms
        ' search for the client by that name later.
        Dim nro As Integer = NumeroNuevo()
        ' Builds an 11-character RUC from the number: "20" plus the number padded to 9 digits, so
        ' 1234 gives "20000001234". Callers use the ByRef value to find the client again.
        ruc = "20" & nro.ToString().PadLeft(9, "0"c)
        Sql("INSERT INTO tbl_clientes (ruc, Nombre, id_condpago) VALUES (@r, @n, 2)", Parametro("@r", ruc), Parametro("@n", "CLIENTE P08 " & nro))
        ' The sale goes on terminal 81 with a due date 30 days ahead. The callers' TxtHasta of
        ' today + 60 therefore always includes it.
        Sql("INSERT INTO tbl_ventah (id_terminal, id_venta, TipDoc, Fecha, FechaHora, id_cliente, Cliente, id_condpago, FechaVenc, Total, Venta, Estado) " &
            "VALUES (81, @v, '01', CURDATE(), NOW(), @r, 'CLIENTE P08', 2, CURDATE() + INTERVAL 30 DAY, @t, @t, 3)",
            Parametro("@v", nro), Parametro("@r", ruc), Parametro("@t", total))
        ' The stored procedure moves the new sale into accounts receivable. SaldoCxC reads its
        ' balance back from vw_cuentasxcobrar.
        Sql("CALL sp_Cuentasxcobrar(81, @v, '01')", Parametro("@v", nro))
        Return nro
    End Function

    Private Shared Function SaldoCxC(nro As Integer) As Decimal
        ' Matches only the serie 81 invoices (tipdoc 01) that FacturaCredito creates.
        Return Dec("SELECT Saldo FROM vw_cuentasxcobrar WHERE serie = 81 AND documento = @v AND tipdoc = '01'", Parametro("@v", nro))
    End Function

    ''' <summary>Un cajero con una sola serie de boletas, su impresora de cierre y ningún pedido abierto.</summary>
    Private Shared Function PrepararCajero(serie As Integer) As String
        ' The user id is derived from the series, so each test that calls this gets its own
        ' cashier.
        Dim usu As String = "p08c" & serie
        ' The terminal is created with boleta type 03, the only document series this cashier gets.
        Sql("INSERT INTO tbl_terminales (id, tipdoc, Descripcion) VALUES (@s, '03', 'SUCURSAL P08')", Parametro("@s", serie))
        Sql("INSERT INTO tbl_usuarios (id, Nombres, Estado) VALUES (@u, 'CAJERO P08', 1)", Parametro("@u", usu))
        Sql("INSERT INTO tbl_usuterminal (id_usuario, tipdoc, id_terminal) VALUES (@u, '03', @s)", Parametro("@u", usu), Parametro("@s", serie))
        ' The 'PD' printer row is tied to this computer's name and to a printer name that embeds
        ' the series. The closing test reads the ticket from that printer name.
        Sql("INSERT INTO tbl_imprinters (td, serie, terminal, Impresora) VALUES ('PD', @s, @t, @i)",
            Parametro("@s", serie), Parametro("@t", My.Computer.Name), Parametro("@i", "P08TICKET" & serie))
        ' These are global session values, so everything the test does next runs as this cashier
        ' on this terminal.
        BDTools._usuarioLogueado = usu
        Conexion.Lblterminal = serie
        Return usu
    End Function

    Private Shared Function NuevaCaja() As caja
        ' The form is never shown, so its Load handler does not fire by itself. It is called
        ' directly to get the same start-up state.
        Dim frm As New caja()
        Clic(frm, "caja_Load")
        Return frm
    End Function

    ''' <summary>Una factura (01) de 118.00 (2 × 50.00 y 1 × 18.00) emitida desde un pedido de la serie 1 como la emite
    ''' el programa (sp_pedidotofac_V2) y cargada en cuentas por cobrar (sp_Cuentasxcobrar); las notas 07 y 08 de la
    ''' serie se imprimen en la cola PDF de CUPS.</summary>
    Private Shared Function FacturaDePedido(ByRef ruc As String, Optional condPago As Integer = 2) As Integer
        ' The RUC is built the same way as in FacturaCredito, and the client's payment condition
        ' defaults to 2. NotaDeCredito_DeUnaVentaAlContadoNoTocaCuentasPorCobrar passes 1 instead.
        Dim nro As Integer = NumeroNuevo()
        ruc = "20" & nro.ToString().PadLeft(9, "0"c)
        Sql("INSERT INTO tbl_clientes (ruc, Nombre, Direccion, id_tipdoc, id_condpago) VALUES (@r, @n, 'JR. P08 1', 6, @cp)",
            Parametro("@r", ruc), Parametro("@n", "CLIENTE P08 " & nro), Parametro("@cp", condPago))
        ' Both item codes include the number, so repeated runs never clash on article ids.
        Sql("INSERT INTO tbl_articulos (id, Descripcion, Umedida, id_tax) VALUES (@a, 'CUADERNO P08', 'UN', 1), (@b, 'FOLDER P08', 'UN', 1)",
            Parametro("@a", "P08A" & nro), Parametro("@b", "P08B" & nro))
        Sql("INSERT INTO tbl_pedidoh (id_terminal, id_venta, FechaHora, id_cliente, Cliente, id_vendedor, id_moneda, Id_condPago, Estado, TipDoc) " &
            "VALUES (1, @v, NOW(), @r, @n, 'V01', 1, @cp, 3, 'PD')", Parametro("@v", nro), Parametro("@r", ruc), Parametro("@n", "CLIENTE P08 " & nro), Parametro("@cp", condPago))
        Sql("INSERT INTO tbl_pedidod (id_terminal, id_venta, Secuencia, id_articulo, Flag, id_tax, Cantidad, Precio, PrecioO) " &
            "VALUES (1, @v, 1, @a, 'P', 1, 2, 50, 50), (1, @v, 2, @b, 'P', 1, 1, 18, 18)", Parametro("@v", nro), Parametro("@a", "P08A" & nro), Parametro("@b", "P08B" & nro))
        ' The procedure returns the new invoice number in the first column of its first row. Every
        ' later lookup of the invoice uses that number, not the order number.
        Dim fac = Convert.ToInt32(DatabaseHelper.ExecuteQuery("CALL sp_pedidotofac_V2('01', 1, @v, 0)", Parametro("@v", nro)).Rows(0)(0))
        Sql("CALL sp_Cuentasxcobrar(1, @f, '01')", Parametro("@f", fac))
        ' REPLACE INTO writes over any row that clashes on a unique key instead of failing. Notes
        ' 07 and 08 of series 1 on this computer then go to the PDF queue on every call.
        Sql("REPLACE INTO tbl_imprinters (td, serie, terminal, Impresora, Tipo, Papel, Driver) VALUES ('07', 1, @t, 'PDF', 2, 2, 0), ('08', 1, @t, 'PDF', 2, 2, 0)",
            Parametro("@t", My.Computer.Name))
        Declaraciones.RucdeEmpresa = TestDb.RucEmpresa : UsarLogoDePrueba()
        ' The NotasTickets folder is emptied so that PdfNota finds a single file, the one written
        ' for this test's note.
        Dim notas = Path.Combine(Path.GetTempPath(), "NotasTickets")
        If Directory.Exists(notas) Then Directory.Delete(notas, True)
        Return fac
    End Function

    ''' <summary>El formulario de nota <typeparamref name="T"/> abierto sobre una factura a crédito nueva, como lo abre Registro de ventas.</summary>
    Private Shared Function NotaDeFactura(Of T As {Form, New})(ByRef ruc As String, ByRef fac As Integer) As T
        ' The invoice is always a credit invoice, because the payment condition parameter is not
        ' passed.
        fac = FacturaDePedido(ruc)
        Dim frm As New T()
        ' Carga receives the document type, the series and the number, in that order, the way
        ' Registro de ventas calls it.
        Llamar(frm, "Carga", "01", 1, fac)
        Return frm
    End Function

    Private Shared Function Cxc(td As String, doc As Integer, columna As String) As Object
        ' The column name is spliced into the SQL text because identifiers cannot be parameters.
        ' The series is fixed at 1, where FacturaDePedido issues its documents. When no row
        ' matches, the test at the end reads the result as Nothing.
        Return Sql($"SELECT {columna} FROM vw_cuentasxcobrar WHERE tipdoc = @t AND serie = 1 AND documento = @d", Parametro("@t", td), Parametro("@d", doc))
    End Function

    ''' <summary>La nota (07/08) de la serie 1 hecha sobre la factura <paramref name="fac"/>.</summary>
    Private Shared Function NotaSobre(td As String, fac As Integer) As Integer
        ' tbl_flujodocumentos links each note to the document it was issued against. The note's
        ' number is found through the invoice, never guessed.
        Return Convert.ToInt32(Sql("SELECT NumeroDoc FROM tbl_flujodocumentos WHERE TipDoc = @t AND SerieDoc = 1 AND TDAnterior = '01' AND SerieAnterior = 1 AND NumeroAnterior = @f",
                                   Parametro("@t", td), Parametro("@f", fac)))
    End Function

    ''' <summary>El PDF A4 de la nota, que los formularios de notas dejan en NotasTickets al imprimirla.</summary>
    Private Shared Function PdfNota(td As String, nota As Integer) As String
        ' The note number is padded to seven digits: note 5 of type 07 matches
        ' "*-07-F001-0000005.pdf". Single fails when there is no such file or more than one.
        Return Directory.GetFiles(Path.Combine(Path.GetTempPath(), "NotasTickets"), $"*-{td}-F001-{nota:0000000}.pdf").Single()
    End Function

    ' ── los trabajos ───────────────────────────────────────────────────

    <Fact>
    Public Sub CierreDeCaja_SumaVentasYGastos_GuardaImprimeTicketYPdf()
        ' Series above 100000 stay away from the low terminal and box ids that other tests and
        ' fixtures use.
        Dim serie As Integer = 100000 + NumeroNuevo()
        PrepararCajero(serie)
        Dim impresoras As String = Path.Combine(Path.GetTempPath(), "p08_prn")
        ' Printer output is sent to a temporary folder, so the ticket can be read as a file
        ' instead of being printed.
        Environment.SetEnvironmentVariable("RALRALIO_PRINTER_DIR", impresoras)
        Declaraciones.RutaSunatTempo = Path.Combine(Path.GetTempPath(), "p08_cierres")
        Declaraciones.RucdeEmpresa = TestDb.RucEmpresa
        ' Reports from earlier runs are removed, so the single PDF search at the end sees only
        ' this close.
        If Directory.Exists(Declaraciones.RutaSunatTempo) Then Directory.Delete(Declaraciones.RutaSunatTempo, True)
        ' The previous ticket for this series is deleted, so the text read later comes only from
        ' this close.
        File.Delete(RawPrinterHelper.ArchivoDe("P08TICKET" & serie))

        ' Apertura con S/ 100.
        Using r As New Respondedor()
            ' With no open box for the new series, the form comes up in opening mode, and the
            ' accepted amount becomes the opening cash.
            Dim ap = NuevaCaja()
            Texto(ap, "TxtMonto", "100")
            Clic(ap, "CmdAceptar_Click")
        End Using
        Dim idCaja As Integer = Convert.ToInt32(Sql("SELECT id FROM tbl_cajah WHERE estado = 0 AND serie = @s", Parametro("@s", serie)))

        ' Dos ventas del turno (una en efectivo, otra con tarjeta), como las deja el cobro del POS.
        For Each v In {New With {.Nro = 1, .Monto = 80D, .Medio = 1}, New With {.Nro = 2, .Monto = 45D, .Medio = 2}}
            Sql("INSERT INTO tbl_ventah (id_terminal, id_venta, TipDoc, Fecha, FechaHora, id_caja, id_condpago, Total, Venta, Estado) " &
                "VALUES (@s, @n, '03', CURDATE(), NOW(), @c, 1, @m, @m, 3)", Parametro("@s", serie), Parametro("@n", v.Nro), Parametro("@c", idCaja), Parametro("@m", v.Monto))
            ' Each sale also gets a box detail row through the same procedure the point of sale
            ' uses. The series and number are passed as text.
            Sql("CALL sp_cajad_insertar(@c, 0, '03', @s, @n, @m, @medio, 'BOLETA', 'p08', @sec_out)",
                Parametro("@c", idCaja), Parametro("@s", serie.ToString()), Parametro("@n", v.Nro.ToString()), Parametro("@m", v.Monto), Parametro("@medio", v.Medio))
        Next

        ' Dos gastos del día por el formulario de gastos.
        Dim g As New Gastos()
        ' The box id is placed in Lblid before Carga, so the expenses are booked against this box.
        Texto(g, "Lblid", idCaja.ToString())
        g.Carga()
        CType(Miembro(g, "OptSalida"), RadioButton).Checked = True
        ' Both expenses reuse document F001-55 and differ only in their reference, so the form
        ' accepts a repeated document number.
        For Each gasto In {New With {.Monto = "12", .Ref = "MOVILIDAD"}, New With {.Monto = "8", .Ref = "UTILES"}}
            CType(Miembro(g, "DtTipo"), ComboBox).SelectedValue = "01"
            Texto(g, "TxtSerie", "F001") : Texto(g, "TxtCorre", "55")
            Texto(g, "Txtref", gasto.Ref) : Texto(g, "TxtMonto", gasto.Monto)
            Clic(g, "btnGuardar_Click")
        Next
        ' LblGastos shows the running total of expenses for the box after each save.
        Assert.Equal(20D, CDec(CType(Miembro(g, "LblGastos"), Label).Text))   ' 12 + 8

        ' Cierre: conteo ciego de S/ 150 (el sistema espera 100 + 80 − 20 = 160).
        Using r As New Respondedor(Function(f)
                                       ' Returning False leaves every other dialog to
                                       ' Respondedor's default handling. Only the count window is
                                       ' filled and confirmed here.
                                       If Not f.Text.StartsWith("Arqueo de caja") Then Return False
                                       Dim cajas = f.Controls.OfType(Of TextBox)().ToList()
                                       ' Indexes 1 and 2 are the second and third TextBox in the
                                       ' count window, which the existing comment says stand for
                                       ' the 100 and 50 denominations.
                                       cajas(1).Text = "1" : cajas(2).Text = "1"   ' 100 + 50
                                       Respondedor.Pulsar(f, "Registrar conteo")
                                       Return True
                                   End Function)
            Dim ci = NuevaCaja()
            ' Reopening the form for the same cashier finds the open box, so the form is now in
            ' closing mode for idCaja.
            Assert.Equal(idCaja.ToString(), CType(Miembro(ci, "Lblid"), Label).Text)
            Clic(ci, "CmdAceptar_Click")
            ' Counted 150 against an expected 160 gives a difference of −10, reported as a
            ' shortage of S/ 10.00.
            Assert.Contains(r.Mensajes, Function(m) m.Contains("FALTAN S/ 10.00"))
        End Using

        Dim cab = DatabaseHelper.ExecuteQuery("SELECT * FROM tbl_cajah WHERE id = @c", Parametro("@c", idCaja)).Rows(0)
        Assert.Equal(1, Convert.ToInt32(cab("Estado")))
        Assert.Equal(205D, Convert.ToDecimal(cab("Total")))           ' 100 + 80 + 45 − 12 − 8
        Assert.Equal(160D, Convert.ToDecimal(cab("EfectivoEsperado")))
        Assert.Equal(-10D, Convert.ToDecimal(cab("DiferenciaArqueo")))

        ' The ticket text is decoded with code page 858 before the assertions look for text in it.
        Dim ticket As String = File.ReadAllText(RawPrinterHelper.ArchivoDe("P08TICKET" & serie), Text.Encoding.GetEncoding(858))
        Assert.Contains("SUCURSAL P08", ticket)
        ' 125.00 is the two sales together, 80 + 45, without the opening cash or the expenses.
        Assert.Contains("125.00", ticket)                              ' venta del turno

        ' The close report file name contains "DI" and the box id. It is searched in every
        ' subfolder of RutaSunatTempo, and exactly one must exist.
        Dim pdf As String = Directory.GetFiles(Declaraciones.RutaSunatTempo, $"*-DI-{idCaja}-*.pdf", SearchOption.AllDirectories).Single()
        Dim lector As New iTextSharp.text.pdf.PdfReader(pdf)
        ' The raw content stream of page 1 is decoded as Windows-1252, so text drawn on the page
        ' can be searched as plain strings.
        Dim pagina1 As String = Text.Encoding.GetEncoding(1252).GetString(lector.GetPageContent(1))
        Assert.True(lector.NumberOfPages >= 1)
        Assert.Contains("S/ 125.00", pagina1)                          ' venta neta de dos boletas
        Assert.Contains("S/ 225.00", pagina1)                          ' cobrado en caja: 100 + 80 + 45
    End Sub

    ''' <summary>El reporte de una caja aún sin conteo (como lo genera «Enviar» en la lista de cajas), con una
    ''' boleta de 80.00 cobrada en efectivo y otra de 45.00 anulada.</summary>
    <Fact>
    Public Sub ReporteDeCaja_SinConteo_NoDaElArqueoPorCuadradoNiSumaLaVentaAnulada()
        ' This cashier has no open box created by the form. The box row is inserted by hand below,
        ' with no count recorded.
        Dim serie As Integer = 100000 + NumeroNuevo()
        PrepararCajero(serie)
        Declaraciones.RucdeEmpresa = TestDb.RucEmpresa
        ' The box takes its series as id, clear of the low ids that other classes' sales name (id_caja 7).
        Dim idCaja As Integer = serie
        Sql("INSERT INTO tbl_cajah (id, serie, Usuario, Fecha, Horaa, Total) VALUES (@s, @s, 'p08', CURDATE(), CURTIME(), 0)", Parametro("@s", serie))
        ' Both boletas point at the box, but the 45.00 one has Estado 99, the voided state the
        ' summary describes. Only the 80.00 one gets a box detail row.
        Sql("INSERT INTO tbl_ventah (id_terminal, id_venta, TipDoc, Fecha, FechaHora, id_caja, id_condpago, Total, Venta, Estado) " &
            "VALUES (@s, 1, '03', CURDATE(), NOW(), @c, 1, 80, 80, 3), (@s, 2, '03', CURDATE(), NOW(), @c, 1, 45, 45, 99)", Parametro("@s", serie), Parametro("@c", idCaja))
        Sql("CALL sp_cajad_insertar(@c, 0, '03', @s, '1', 80, 1, 'BOLETA', 'p08', @sec_out)", Parametro("@c", idCaja), Parametro("@s", serie.ToString()))

        ' The report is generated directly, the way "Enviar" in the box list does it. It returns
        ' the path of the PDF it wrote.
        Dim pdf As String = New CierredeCaja().GenerarReporteCierreCaja(idCaja, Path.Combine(Path.GetTempPath(), "p08_sinconteo"))
        ' The external pdftotext tool writes the text to standard output ("-"). Whitespace is then
        ' collapsed so that phrases split across lines still match.
        Dim psi As New Diagnostics.ProcessStartInfo("pdftotext", """" & pdf & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Dim texto As String
        Using p = Diagnostics.Process.Start(psi)
            texto = Text.RegularExpressions.Regex.Replace(p.StandardOutput.ReadToEnd(), "\s+", " ")
            p.WaitForExit()
        End Using
        ' No count was ever recorded, so the report must not state that the declared count
        ' matches.
        Assert.DoesNotContain("Arqueo declarado coincide", texto)
        ' The day's sales exclude the voided 45.00, leaving only 80.00.
        Assert.Contains("de la venta del día (S/ 80.00)", texto)
    End Sub

    ''' <summary>El resumen de documentos emitidos de una caja con una boleta de 80.00 y otra de 45.00 anulada:
    ''' la venta bruta es la de los documentos activos.</summary>
    <Fact>
    Public Sub ResumenDeDocumentos_ConUnaBoletaAnulada_NoLaSumaALaVentaBruta()
        ' No tbl_cajah row is needed, because the sales point at a box id equal to the series and
        ' the summary is asked for that id.
        Dim serie As Integer = 100000 + NumeroNuevo()
        Sql("INSERT INTO tbl_ventah (id_terminal, id_venta, TipDoc, Fecha, FechaHora, id_caja, id_condpago, Total, Venta, Estado) " &
            "VALUES (@s, 1, '03', CURDATE(), NOW(), @s, 1, 80, 80, 3), (@s, 2, '03', CURDATE(), NOW(), @s, 1, 45, 45, 99)", Parametro("@s", serie))
        Dim pdf As String = Path.Combine(Path.GetTempPath(), $"p08_resumen_{serie}.pdf")
        Using fs As New FileStream(pdf, FileMode.Create)
            ' A bare iText document is opened on a file stream, so only the documents summary
            ' section is written into it.
            Dim doc As New iTextSharp.text.Document()
            iTextSharp.text.pdf.PdfWriter.GetInstance(doc, fs)
            doc.Open()
            ' The private method is invoked directly with the document, the box id and today's
            ' date.
            Llamar(New CierredeCaja(), "AgregarResumenDocumentos", doc, serie, Date.Today)
            doc.Close()
        End Using
        ' The -raw option keeps the text in content-stream order, so the label and its amount come
        ' out side by side.
        Dim psi As New Diagnostics.ProcessStartInfo("pdftotext", "-raw """ & pdf & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Dim texto As String
        Using p = Diagnostics.Process.Start(psi)
            texto = Text.RegularExpressions.Regex.Replace(p.StandardOutput.ReadToEnd(), "\s+", " ")
            p.WaitForExit()
        End Using
        ' The gross sale is 80.00: the 45.00 boleta with Estado 99 is left out.
        Assert.Contains("TOTAL VENTA BRUTA 80.00", texto)
    End Sub

    ''' <summary>El reporte de pagos con la caja en blanco: la búsqueda lista los pagos de todas las cajas
    ''' de la serie, y su PDF también.</summary>
    <Fact>
    Public Sub ReporteDePagos_SinCaja_BuscaEImprimeTodasLasCajas()
        Dim serie As Integer = 100000 + NumeroNuevo()
        ' The two sales sit in different boxes (serie and serie + 1), so only a search that is not
        ' limited to one box returns both.
        Sql("INSERT INTO tbl_ventah (id_terminal, id_venta, TipDoc, Fecha, FechaHora, id_caja, Total, Venta, Estado) " &
            "VALUES (@s, 1, '03', CURDATE(), NOW(), @s, 80, 80, 3), (@s, 2, '03', CURDATE(), NOW(), @s + 1, 45, 45, 3)", Parametro("@s", serie))
        Sql("INSERT INTO tbl_pagos (id_terminal, Id_venta, Secuencia, Monto, id_tpago, Pago, Dinero, TipDoc) " &
            "VALUES (@s, 1, 1, 80, 1, 80, 80, '03'), (@s, 2, 1, 45, 1, 45, 45, '03')", Parametro("@s", serie))
        ' The terminal is set to the test series, so the search covers only these two sales.
        Conexion.Lblterminal = serie
        Declaraciones.Ruta = Path.Combine(Path.GetTempPath(), "p08_pagos")
        If Directory.Exists(Declaraciones.Ruta) Then Directory.Delete(Declaraciones.Ruta, True)
        Directory.CreateDirectory(Declaraciones.Ruta)
        Using frm As New PagosApp()
            ' An empty box field means all boxes of the terminal.
            Texto(frm, "TxtCaja", "")
            Clic(frm, "btnBuscar_Click")
            ' The placeholder new row of the grid is excluded, so the count is exactly the two
            ' payments.
            Assert.Equal(2, Miembro(Of DataGridView)(frm, "grdDetalle").Rows.Cast(Of DataGridViewRow)().Count(Function(r) Not r.IsNewRow))
            Clic(frm, "btnPDF_Click")
        End Using
        ' The single PDF in the cleared folder is this export. Page 1 must list both sale numbers,
        ' padded to seven digits.
        Dim contenido = Text.Encoding.GetEncoding(1252).GetString(New iTextSharp.text.pdf.PdfReader(Directory.GetFiles(Declaraciones.Ruta, "*.pdf").Single()).GetPageContent(1))
        Assert.Contains("0000001", contenido)
        Assert.Contains("0000002", contenido)
    End Sub

    ''' <summary>El PDF de pagos de una caja sin terminal elegido (0, todos los terminales, como en la búsqueda):
    ''' su cabecera da el rango de fechas de los pagos que lista.</summary>
    <Fact>
    Public Sub ReporteDePagos_SinTerminal_DaElRangoDeFechas()
        Dim serie As Integer = 100000 + NumeroNuevo()
        Sql("INSERT INTO tbl_ventah (id_terminal, id_venta, TipDoc, Fecha, FechaHora, id_caja, Total, Venta, Estado) " &
            "VALUES (@s, 1, '03', CURDATE(), NOW(), @s, 80, 80, 3)", Parametro("@s", serie))
        Sql("INSERT INTO tbl_pagos (id_terminal, Id_venta, Secuencia, Monto, id_tpago, Pago, Dinero, TipDoc) VALUES (@s, 1, 1, 80, 1, 80, 80, '03')", Parametro("@s", serie))
        ' Terminal 0 stands for all terminals, as in the search.
        Conexion.Lblterminal = 0
        Declaraciones.Ruta = Path.Combine(Path.GetTempPath(), "p08_pagos")
        If Directory.Exists(Declaraciones.Ruta) Then Directory.Delete(Declaraciones.Ruta, True)
        Directory.CreateDirectory(Declaraciones.Ruta)
        Using frm As New PagosApp()
            ' The PDF is exported without a prior search, with only the box id filled in.
            Texto(frm, "TxtCaja", serie.ToString())
            Clic(frm, "btnPDF_Click")
        End Using
        Dim contenido = Text.Encoding.GetEncoding(1252).GetString(New iTextSharp.text.pdf.PdfReader(Directory.GetFiles(Declaraciones.Ruta, "*.pdf").Single()).GetPageContent(1))
        Assert.Contains("0000001", contenido)
        ' All payments are from today, so both ends of the range are today's date, in dd-MM-yyyy
        ' format.
        Assert.Contains($"Desde el {Date.Today:dd-MM-yyyy} al {Date.Today:dd-MM-yyyy}", contenido)
    End Sub

    <Fact>
    Public Sub CuentaPorCobrar_SeCobraEnParteYLuegoDelTodo()
        Dim ruc As String = Nothing
        ' The credit invoice of 300 is paid first with 100 and then with 200, and ends at 0.
        Dim nro As Integer = FacturaCredito(300D, ruc)

        ' Cobro rápido de 100 desde el registro de cuentas por cobrar.
        Dim reg As New Registrodecuentasporcobrar()
        reg.Show()
        ' The due date is 30 days out, so the end of the search window is moved past it.
        CType(Miembro(reg, "TxtHasta"), DateTimePicker).Value = Date.Today.AddDays(60)
        Texto(reg, "TxtCliente", "CLIENTE P08 " & nro)
        ' Cobrar fills LstDetalle for the dates and client entered above. Column 2 holds the
        ' document number.
        Llamar(reg, "Cobrar")
        Dim lst = CType(Miembro(reg, "LstDetalle"), ListView)
        Fila(lst, 2, nro.ToString()).Selected = True
        Using r As New Respondedor(Function(f)
                                       If f.Name <> "CobranzaRapida" Then Return False
                                       Texto(f, "TxtAbono", "100") : Texto(f, "TxtReferencia", "OP-100")
                                       Respondedor.Pulsar(f, "CmdSave")
                                       Return True
                                   End Function)
            ' PagoRapido opens the CobranzaRapida dialog for the selected row. Respondedor enters
            ' 100 and saves it: 300 − 100 = 200.
            Llamar(reg, "PagoRapido")
        End Using
        Assert.Equal(200D, SaldoCxC(nro))

        ' El resto, 200, por la cobranza del cliente.
        Dim cxc As New Cuentasxcobrar()
        Texto(cxc, "TxtClie", ruc)
        Dim lista = CType(Miembro(cxc, "LstDetalle"), ListView)
        ' In this form, documents are chosen by checking their row, not by selecting it.
        Fila(lista, 2, nro.ToString()).Checked = True
        Using r As New Respondedor(Function(f)
                                       If f.Name <> "CobrarCliente" Then Return False
                                       Texto(f, "TxtAbono", "200") : Texto(f, "TxtReferencia", "OP-200")
                                       Respondedor.Pulsar(f, "CmdSave")
                                       Return True
                                   End Function)
            ' Saving opens CobrarCliente, where the remaining 200 is entered, so the balance
            ' reaches 0 and the payments add up to 300.
            Clic(cxc, "CmdSave_Click")
        End Using
        Assert.Equal(0D, SaldoCxC(nro))
        Assert.Equal(300D, Dec("SELECT SUM(Monto) FROM vw_cuentasxcobrarabonos WHERE serie = 81 AND documento = @v", Parametro("@v", nro)))
        ' The field is cleared and then set again, because assigning the same text does not raise
        ' TextChanged and the list would not reload.
        Texto(cxc, "TxtClie", "")
        Texto(cxc, "TxtClie", ruc)
        Assert.Empty(lista.Items)                                      ' ya no queda nada pendiente
    End Sub

    <Fact>
    Public Sub CobranzaDeDosDocumentos_AbonaSoloLoRecibidoYDejaElegirOtroCliente()
        Dim ruc As String = Nothing
        Dim nro As Integer = FacturaCredito(100D, ruc)
        Dim nro2 As Integer = NumeroNuevo()
        ' A second invoice of 60 for the same client, inserted directly and loaded into accounts
        ' receivable like the first.
        Sql("INSERT INTO tbl_ventah (id_terminal, id_venta, TipDoc, Fecha, FechaHora, id_cliente, Cliente, id_condpago, FechaVenc, Total, Venta, Estado) " &
            "VALUES (81, @v, '01', CURDATE(), NOW(), @r, 'CLIENTE P08', 2, CURDATE() + INTERVAL 30 DAY, 60, 60, 3)", Parametro("@v", nro2), Parametro("@r", ruc))
        Sql("CALL sp_Cuentasxcobrar(81, @v, '01')", Parametro("@v", nro2))

        ' Un solo abono de 100 para las dos facturas marcadas (100 y 60).
        Dim cxc As New Cuentasxcobrar()
        Texto(cxc, "TxtClie", ruc)
        Dim lista = CType(Miembro(cxc, "LstDetalle"), ListView)
        Fila(lista, 2, nro.ToString()).Checked = True
        Fila(lista, 2, nro2.ToString()).Checked = True
        Using r As New Respondedor(Function(f)
                                       If f.Name <> "CobrarCliente" Then Return False
                                       Texto(f, "TxtAbono", "100") : Texto(f, "TxtReferencia", "OP-DOS")
                                       Respondedor.Pulsar(f, "CmdSave")
                                       Return True
                                   End Function)
            ' One payment of 100 against the checked 100 and 60 documents. Only 100 is recorded in
            ' total, leaving 160 − 100 = 60 owed across the two.
            Clic(cxc, "CmdSave_Click")
        End Using
        Assert.Equal(100D, Dec("SELECT SUM(Monto) FROM vw_cuentasxcobrarabonos WHERE serie = 81 AND documento IN (@a, @b)", Parametro("@a", nro), Parametro("@b", nro2)))
        Assert.Equal(60D, SaldoCxC(nro) + SaldoCxC(nro2))
        ' The client field is enabled again after saving, so another client can be picked.
        Assert.True(CType(Miembro(cxc, "TxtClie"), TextBox).Enabled)
    End Sub

    <Fact>
    Public Sub VoucherDeCobranza_SeListaYSeCorrige()
        Dim ruc As String = Nothing
        Dim nro As Integer = FacturaCredito(150D, ruc)
        ' Creates a voucher header and returns its auto-increment id from the same batch.
        Dim voucher As Integer = Convert.ToInt32(Sql("INSERT INTO tbl_cuentaxcobrarv (fecha) VALUES (NOW()); SELECT LAST_INSERT_ID();"))
        ' One payment detail of 50 under that voucher leaves the 150 invoice at 100.
        Sql("INSERT INTO tbl_cuentasxcobrard (voucher, id_terminal, id_venta, tipdoc, sec, fecha, tippag, referencia, Monto) " &
            "VALUES (@vo, 81, @v, '01', 1, CURDATE(), 1, 'DEP-1', 50)", Parametro("@vo", voucher), Parametro("@v", nro))

        Dim reg As New RegistrodeVouchers()
        reg.Show()
        Texto(reg, "TxtCliente", "CLIENTE P08 " & nro)
        ' Vouchers fills the list for the client name. Column 0 holds the voucher number.
        Llamar(reg, "Vouchers")
        Dim lst = CType(Miembro(reg, "LstDetalle"), ListView)
        Assert.Equal(voucher.ToString(), Fila(lst, 0, voucher.ToString()).Text)

        ' El voucher se abre, su monto pasa de 50 a 90 y el saldo del documento baja a 60.
        Dim ed As New EditarVoucherCobranza()
        ed.Carga(voucher)
        Dim grid = CType(Miembro(ed, "dtDetalle"), DataGridView)
        ' The amount is edited directly in the ninth-index cell of the detail grid. Saving
        ' recalculates the balance from it: 150 − 90 = 60.
        grid.Rows(0).Cells(9).Value = "90.00"
        Clic(ed, "CmdSave_Click")
        Assert.Equal(60D, SaldoCxC(nro))
    End Sub

    <Fact>
    Public Sub EnvioMasivo_CadaClienteRecibeSuEstadoDeCuentaEnPdf()
        ' Two slots, each filled ByRef by FacturaCredito, so rucs(i) and nros(i) belong to the
        ' same client.
        Dim rucs(1) As String
        Dim nros = {FacturaCredito(300D, rucs(0)), FacturaCredito(120D, rucs(1))}
        ' Each client gets an e-mail address made from its own RUC, so each message can be matched
        ' to its client.
        Sql("UPDATE tbl_clientes SET email = CONCAT(ruc, '@p08.test') WHERE ruc IN (@a, @b)", Parametro("@a", rucs(0)), Parametro("@b", rucs(1)))
        Dim dir = Path.Combine(Path.GetTempPath(), "p08_correo")
        If Directory.Exists(dir) Then Directory.Delete(dir, True)
        ' The statements go to the program's "\temp\" folder; under Mono (MONO_IOMAP) a "Temp" folder
        ' that other screens leave there takes the files while "temp" is listed, so it is not kept.
        Dim otra = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Temp")
        If Directory.Exists(otra) Then Directory.Delete(otra, True)
        ' A local SMTP server on port 587 receives the mail and keeps it in the folder. HostEmail
        ' and SslEmail below point the program at it.
        Using smtp As New SmtpLocal.SmtpLocalServer(587, dir)
            smtp.Start()
            Declaraciones.HostEmail = "127.0.0.1" : Declaraciones.SslEmail = False : UsarLogoDePrueba()
            Using r As New Respondedor()
                ' The mass send runs over every client with a balance. The asserts below check
                ' only these two.
                Clic(New Registrodecuentasporcobrar(), "btnSend_Click")
            End Using
            For i = 0 To 1
                Dim c = smtp.Recibidos.Single(Function(m) m.Destinatarios.Contains(rucs(i) & "@p08.test"))
                Dim pdf = $"Estado_de_cuenta_al_{Now:dd-MM-yyyy}-{rucs(i)}.pdf"
                ' Each client's message must carry exactly one attachment: its own statement,
                ' named with today's date and its RUC.
                Assert.Equal({pdf}, c.Adjuntos())
                Dim lector As New iTextSharp.text.pdf.PdfReader(c.Adjunto(pdf))
                ' The statement must list the client's own invoice number, padded to seven digits.
                Assert.Contains(nros(i).ToString().PadLeft(7, "0"c), Text.Encoding.GetEncoding(1252).GetString(lector.GetPageContent(1)))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub MovimientoDeBanco_NuevoDesdeElRegistroSeCobraYSeLista()
        Dim ruc As String = Nothing
        Dim nro As Integer = FacturaCredito(90D, ruc)
        ' El área de documentos de la ventana principal, en un marco visible (sin el arranque y su login).
        Dim principal = PorDefecto(Of Main)()
        principal.DockPanel.Theme = New WeifenLuo.WinFormsUI.Docking.VS2015BlueTheme()
        Dim marco As New Form With {.Size = New Drawing.Size(1000, 700)}
        marco.Controls.Add(principal.DockPanel)
        marco.Show()
        Dim reg As New RegistrodeVouchers()
        reg.Show(principal.DockPanel, WeifenLuo.WinFormsUI.Docking.DockState.Document)
        ' btnNuevo opens the receivables form as a document in the main DockPanel. That is why it
        ' is looked up among the panel's contents.
        Clic(reg, "btnNuevo_Click")
        Dim cxc = principal.DockPanel.Contents.OfType(Of Cuentasxcobrar)().Single()
        Texto(cxc, "TxtClie", ruc)
        Fila(CType(Miembro(cxc, "LstDetalle"), ListView), 2, nro.ToString()).Checked = True
        Using r As New Respondedor(Function(f)
                                       If f.Name <> "CobrarCliente" Then Return False
                                       Texto(f, "TxtAbono", "90") : Texto(f, "TxtReferencia", "DEP-" & nro)
                                       Respondedor.Pulsar(f, "CmdSave")
                                       Return True
                                   End Function)
            Clic(cxc, "CmdSave_Click")
        End Using
        ' The receivables form is closed so that only the voucher register remains, to search the
        ' new payment.
        cxc.Close()
        Texto(reg, "TxtCliente", "CLIENTE P08 " & nro)
        Clic(reg, "btnBuscar_Click")
        Dim lst = CType(Miembro(reg, "LstDetalle"), ListView)
        ' Column 5 holds the document number and column 12 the reference entered when collecting.
        Assert.Equal("DEP-" & nro, Fila(lst, 5, nro.ToString()).SubItems(12).Text)

        ' Su PDF se ve dos veces seguidas: cada vez se genera y se abre en el visor.
        Declaraciones.Ruta = Path.GetTempPath() : UsarLogoDePrueba()
        lst.Items(0).Selected = True
        For vez = 1 To 2
            Clic(reg, "btnPdfExportar_Click")
            Application.DoEvents()
            ' Each export adds one viewer whose Tag is an existing file, so after the second click
            ' there are two, not one viewer reused.
            Assert.Equal(vez, principal.DockPanel.Contents.OfType(Of FormReportPDFViewer)().Count(Function(v) File.Exists(CStr(v.Tag))))
        Next
        reg.Close()
    End Sub

    <Fact>
    Public Sub CuentaPorPagar_SePagaYQuedaPagada()
        Dim nro As Integer = NumeroNuevo()
        ' A purchase of 500 due in 15 days. Its new id is the key the payment form takes.
        Dim idCompra As Integer = Convert.ToInt32(Sql(
            "INSERT INTO tbl_compras_cabecera (ruc_proveedor, razon_social, tipo_doc, serie, numero, fecha_emision, fecha_vencimiento, total) " &
            "VALUES ('20999999991', 'PROVEEDOR P08', '01', 'F808', @n, CURDATE(), CURDATE() + INTERVAL 15 DAY, 500); SELECT LAST_INSERT_ID();",
            Parametro("@n", nro.ToString())))

        For Each pago In {New With {.Monto = "200", .Saldo = 500D}, New With {.Monto = "300", .Saldo = 300D}}
            ' Each payment form receives the id and the balance before that payment: 500 for the
            ' first, then 500 − 200 = 300 for the second, which settles it.
            Using frm = Crear("frmRegistrarPago", idCompra, pago.Saldo)
                Clic(frm, "frmRegistrarPago_Load")
                CType(Miembro(frm, "cboTipoPago"), ComboBox).Text = "EFECTIVO"
                Texto(frm, "txtMonto", pago.Monto)
                Texto(frm, "txtReferencia", "REC-" & pago.Monto)
                Clic(frm, "btnGuardar_Click")
                ' The form closes with OK only when the payment was saved.
                Assert.Equal(DialogResult.OK, frm.DialogResult)
            End Using
        Next

        Dim cxp = Crear("frmCuentasxPagar")
        ' Columns are set up before anything is listed. Typing in txtBuscar then filters the list
        ' to this purchase.
        Llamar(cxp, "ConfigurarColumnas")
        Texto(cxp, "txtBuscar", "F808")
        Dim it = Fila(CType(Miembro(cxp, "LstCxP"), ListView), 3, "F808-" & nro)
        ' Column 10 is the balance and column 11 the status, so 200 + 300 leaves 0.00 and PAGADO.
        Assert.Equal("0.00", it.SubItems(10).Text)
        Assert.Equal("PAGADO", it.SubItems(11).Text)
    End Sub

    <Fact>
    Public Sub NotaDeCreditoPorAnulacion_SeAbonaALaFacturaEnDocumentosPorCobrar()
        Dim ruc As String = Nothing, fac As Integer
        ' Opens the credit note form on a fresh 118.00 credit invoice.
        Dim frm = NotaDeFactura(Of NotasCredito)(ruc, fac)
        Using r As New Respondedor()
            Clic(frm, "CmdSave_Click")
            ' The one dialog raised while saving is this confirmation, and Respondedor answers it.
            ' Any other message would fail the exact comparison.
            Assert.Equal({"NANO Invoice: Desea generar e imprimir el documento de todas maneras?"}, r.Mensajes)
        End Using
        Dim nota = NotaSobre("07", fac)
        ' A PDF larger than 2000 bytes means the note was actually drawn, not left as an empty
        ' file.
        Assert.True(New FileInfo(PdfNota("07", nota)).Length > 2000)

        ' Documentos por cobrar, todos los documentos del cliente: la factura cobrada por la nota.
        Dim reg As New Registrodecuentasporcobrar()
        reg.Show()
        ' Mode index 2 lists all documents, pending and settled, so the paid invoice still
        ' appears.
        CType(Miembro(reg, "dtModo"), ToolStripComboBox).SelectedIndex = 2
        CType(Miembro(reg, "TxtHasta"), DateTimePicker).Value = Date.Today.AddDays(60)
        ' The client name ends in the invoice-building number, recovered from the RUC:
        ' "20000001234" becomes "0000001234" and then "1234".
        Texto(reg, "TxtCliente", "CLIENTE P08 " & ruc.Substring(2).TrimStart("0"c))
        Llamar(reg, "Cobrar")
        Dim lst = CType(Miembro(reg, "LstDetalle"), ListView)
        Dim factura = lst.Items.Cast(Of ListViewItem)().Single(Function(i) i.Text = "01")
        ' The invoice row reads 118, 118 and 0 in columns 9 to 11. The last one is 0 because the
        ' note's amount settled it.
        Assert.Equal({118D, 118D, 0D}, {9, 10, 11}.Select(Function(c) CDec(factura.SubItems(c).Text)).ToArray())
        Dim abono = lst.Items.Cast(Of ListViewItem)().Single(Function(i) i.Text = "07")
        ' The note's own row carries the note number in column 2 and a remaining value of 0.
        Assert.Equal({CDec(nota), 0D}, {CDec(abono.SubItems(2).Text), CDec(abono.SubItems(11).Text)})
        ' The payment recorded against the invoice names the note as "NC 07 1-" followed by its
        ' number.
        Assert.Equal("NC 07 1-" & nota, Sql("SELECT referencia FROM vw_cuentasxcobrarabonos WHERE tipdoc = '01' AND serie = 1 AND documento = @f", Parametro("@f", fac)))
        reg.Close()
    End Sub

    <Fact>
    Public Sub NotaDeCreditoPorDevolucion_ListaLasLineasDevuelveUnaYSeImprime()
        Dim ruc As String = Nothing, fac As Integer
        Dim frm = NotaDeFactura(Of NotaCreditoParcial)(ruc, fac)
        Dim grid = CType(Miembro(frm, "Lstorden"), DataGridView)
        ' The grid lists the order lines in order, with descriptions in column 2.
        Assert.Equal({"CUADERNO P08", "FOLDER P08"}, grid.Rows.Cast(Of DataGridViewRow)().Select(Function(f) CStr(f.Cells(2).Value)).ToArray())
        grid.Rows(1).Cells(4).Value = "1"
        ' Setting a cell's Value does not raise the edit event, so the handler is called by hand
        ' for column 4, row 1.
        Llamar(frm, "Lstorden_CellEndEdit", grid, New DataGridViewCellEventArgs(4, 1))
        ' The reason code is chosen by value before saving.
        CType(Miembro(frm, "CboMotanula"), ComboBox).SelectedValue = "07"
        Using r As New Respondedor()
            Clic(frm, "CmdSave_Click")
            Assert.Equal({"NANO Invoice: Desea generar e imprimir el documento de todas maneras?"}, r.Mensajes)
        End Using
        Dim nota = NotaSobre("07", fac)
        Dim linea = DatabaseHelper.ExecuteQuery("SELECT Secuencia, Cantidad, Venta FROM tbl_ventad WHERE TipDoc = '07' AND id_terminal = 1 AND id_venta = @n", Parametro("@n", nota)).Rows.Cast(Of DataRow)().Single()
        ' Only one line goes on the note: sequence 2, quantity 1, amount 18, the folder returned.
        Assert.Equal({2D, 1D, 18D}, linea.ItemArray.Select(Function(x) Convert.ToDecimal(x)).ToArray())
        Assert.True(New FileInfo(PdfNota("07", nota)).Length > 2000)
        ' The invoice balance drops by exactly the returned line.
        Assert.Equal(100D, Convert.ToDecimal(Cxc("01", fac, "Saldo")))          ' 118 − 18
    End Sub

    <Fact>
    Public Sub NotaDeDebito_EntraEnDocumentosPorCobrarAlMomento()
        Dim ruc As String = Nothing, fac As Integer
        Dim frm = NotaDeFactura(Of NotaDebitoManual)(ruc, fac)
        ' The debit note carries a free amount and a description, with reason code 01.
        Texto(frm, "TxtMonto", "25.50") : Texto(frm, "TxtDescripcion", "interes por mora")
        CType(Miembro(frm, "CboMotanula"), ComboBox).SelectedValue = "01"
        Using r As New Respondedor()
            Clic(frm, "CmdSave_Click")
        End Using
        Dim nota = NotaSobre("08", fac)
        Assert.True(New FileInfo(PdfNota("08", nota)).Length > 2000)
        Dim cobranza As New Cuentasxcobrar()
        Texto(cobranza, "TxtClie", ruc)
        ' The debit note shows up in the client's receivables right away, with no other step. Its
        ' type is in the row text and its amount in column 7.
        Dim doc = Fila(CType(Miembro(cobranza, "LstDetalle"), ListView), 2, nota.ToString())
        Assert.Equal({"08", "25.50"}, {doc.Text, CDec(doc.SubItems(7).Text).ToString("0.00")})
    End Sub

    <Fact>
    Public Sub FacturaACreditoDeUnPedido_VenceA30DiasYSuXmlYElDeSuNotaSeRehacen()
        Dim ruc As String = Nothing
        Dim fac = FacturaDePedido(ruc)
        Dim vence = Date.Today.AddDays(30)
        Assert.Equal(vence, CDate(Sql("SELECT FechaVenc FROM tbl_ventah WHERE TipDoc = '01' AND id_terminal = 1 AND id_venta = @f", Parametro("@f", fac))))
        Assert.Equal(vence, CDate(Cxc("01", fac, "Vence")))

        ' "Rehacer documento XML" de Registro de ventas, sobre la factura y sobre una nota de crédito de ella.
        Dim ruta As String = Invocador.Creararchivo(TestDb.RucEmpresa, "Documentos", "")
        Assert.True(Invocador.MakeFileXMLSignPrint("01", 1, fac, ruta, False))
        ' xmlFilename points at the XML just built. The due date must appear there in ISO format.
        Assert.Contains($"<cbc:PaymentDueDate>{vence:yyyy-MM-dd}</cbc:PaymentDueDate>", File.ReadAllText(ConstantesDE.Formatos.xmlFilename))
        ' The credit note is created by the procedure, with no form. Its number is the scalar it
        ' returns.
        Dim nota = Convert.ToInt32(Sql("CALL sp_ncreditoanula('01', 1, @f, '01-ANULACION DE LA OPERACION')", Parametro("@f", fac)))
        Assert.True(Invocador.MakeFileXMLSignPrint("07", 1, nota, ruta, False))
        ' The note's XML must also contain a payment due date element.
        Assert.Contains("<cbc:PaymentDueDate>", File.ReadAllText(ConstantesDE.Formatos.xmlFilename))
    End Sub

    <Fact>
    Public Sub FacturaACreditoAnulada_SaleDeDocumentosPorCobrar()
        Dim ruc As String = Nothing
        Dim fac = FacturaDePedido(ruc)
        ' Voiding returns a message that starts with "Exito" on success.
        Assert.StartsWith("Exito", CStr(Llamar(New RegistrodeVentas(), "AnularDocumentos", "01", 1, fac, 0)))
        Dim cobranza As New Cuentasxcobrar()
        Texto(cobranza, "TxtClie", ruc)
        ' A voided credit invoice leaves nothing pending for its client.
        Assert.Empty(CType(Miembro(cobranza, "LstDetalle"), ListView).Items)
    End Sub

    <Fact>
    Public Sub Cobranza_SeAbreSinPanelActivoEnLaVentanaPrincipal()
        Dim errores As New List(Of Exception)
        ' ThreadException receives exceptions thrown by UI event handlers while messages are
        ' pumped, so they are collected instead of escaping.
        Dim alFallar As Threading.ThreadExceptionEventHandler = Sub(o, e) errores.Add(e.Exception)
        AddHandler Application.ThreadException, alFallar
        Using cobranza As New Cuentasxcobrar()
            cobranza.Show()
            ' DoEvents lets the form's load and activation events run while no panel is active in
            ' the main window.
            Application.DoEvents()
        End Using
        ' The handler is removed so that later tests do not add to this list.
        RemoveHandler Application.ThreadException, alFallar
        Assert.Empty(errores)
    End Sub

    ' ── reglas y errores ───────────────────────────────────────────────

    <Fact>
    Public Sub NotaDeCredito_DeUnaVentaAlContadoNoTocaCuentasPorCobrar()
        Dim ruc As String = Nothing
        ' Payment condition 1 makes this a cash sale.
        Dim fac = FacturaDePedido(ruc, 1)
        Dim nota = Convert.ToInt32(Sql("CALL sp_ncreditoanula('01', 1, @f, '01-ANULACION DE LA OPERACION')", Parametro("@f", fac)))
        ' Loading the note and applying it to the invoice are run exactly as for a credit sale.
        Sql("CALL sp_Cuentasxcobrar(1, @n, '07')", Parametro("@n", nota))
        Sql("CALL sp_ncreditoabona(1, @n)", Parametro("@n", nota))
        ' Neither the note nor the cash invoice may leave any row in the receivables detail.
        Assert.Equal(0, Convert.ToInt32(Sql("SELECT COUNT(*) FROM tbl_cuentasxcobrard WHERE id_terminal = 1 AND ((tipdoc = '07' AND id_venta = @n) OR (tipdoc = '01' AND id_venta = @f))",
                                            Parametro("@n", nota), Parametro("@f", fac))))
    End Sub

    <Fact>
    Public Sub NotaDeCredito_SoloAbonaLoQueLaFacturaAunDebe()
        Dim ruc As String = Nothing
        Dim fac = FacturaDePedido(ruc)
        ' 100 is recorded as already paid on the 118 invoice, so only 18 remains owed.
        Sql("INSERT INTO tbl_cuentasxcobrard (voucher, sec, id_terminal, id_venta, tipdoc, fecha, tippag, referencia, Monto) VALUES (0, @f, 1, @f, '01', CURDATE(), 1, 'EFECTIVO', 100)",
            Parametro("@f", fac))
        Dim nota = Convert.ToInt32(Sql("CALL sp_ncreditoanula('01', 1, @f, '01-ANULACION DE LA OPERACION')", Parametro("@f", fac)))
        Sql("CALL sp_Cuentasxcobrar(1, @n, '07')", Parametro("@n", nota))
        ' The note is worth 118 but applies only the 18 still owed. The invoice reaches 0 and 118
        ' − 18 = 100 stays on the note.
        Sql("CALL sp_ncreditoabona(1, @n)", Parametro("@n", nota))
        Assert.Equal(0D, Convert.ToDecimal(Cxc("01", fac, "Saldo")))
        Assert.Equal(-100D, Convert.ToDecimal(Cxc("07", nota, "Saldo")))      ' a favor del cliente
    End Sub

    <Fact>
    Public Sub NotaDeCreditoAnulada_LaFacturaVuelveADeber()
        Dim ruc As String = Nothing
        Dim fac = FacturaDePedido(ruc)
        ' The note is applied in full, leaving the invoice at 0, before the note is voided.
        Dim nota = Convert.ToInt32(Sql("CALL sp_ncreditoanula('01', 1, @f, '01-ANULACION DE LA OPERACION')", Parametro("@f", fac)))
        Sql("CALL sp_Cuentasxcobrar(1, @n, '07')", Parametro("@n", nota))
        Sql("CALL sp_ncreditoabona(1, @n)", Parametro("@n", nota))
        ' Voiding the note undoes what it applied.
        Assert.StartsWith("Exito", CStr(Llamar(New RegistrodeVentas(), "AnularDocumentos", "07", 1, nota, 0)))
        ' The invoice balance returns to its full 118.
        Assert.Equal(118D, Convert.ToDecimal(Cxc("01", fac, "Saldo")))
        ' The voided note no longer appears in the receivables view, so the query returns Nothing.
        Assert.Null(Cxc("07", nota, "Saldo"))
    End Sub

    <Fact>
    Public Sub Caja_NoCierraConPedidosAbiertos()
        Dim serie As Integer = 100000 + NumeroNuevo()
        PrepararCajero(serie)
        ' An open box for the cashier's series, which the form will try to close.
        Sql("INSERT INTO tbl_cajah (serie, Usuario, Fecha, Horaa, Total) VALUES (@s, 'p08', CURDATE(), CURTIME(), 0)", Parametro("@s", serie))
        ' A pending order (estado 0) on the same terminal, which blocks the close.
        Sql("INSERT INTO tbl_pedidoh (id_terminal, id_venta, estado, fechahora) VALUES (@s, 1, 0, NOW())", Parametro("@s", serie))
        Using r As New Respondedor()
            Clic(NuevaCaja(), "CmdAceptar_Click")
            ' The warning counts the pending orders, and the close is refused.
            Assert.Contains(r.Mensajes, Function(m) m.Contains("pedido(s) pendiente(s)"))
        End Using
        ' The box is still open, with estado 0.
        Assert.Equal(0, Convert.ToInt32(Sql("SELECT estado FROM tbl_cajah WHERE serie = @s", Parametro("@s", serie))))
    End Sub

    <Fact>
    Public Sub Gasto_SinReferenciaNoSeRegistra()
        ' The box is created with a fresh series and its id is returned from the same batch. No
        ' cashier is set up, since the expenses form needs only the box id.
        Dim idCaja As Integer = Convert.ToInt32(Sql("INSERT INTO tbl_cajah (serie, Usuario, Fecha, Horaa, Total) VALUES (@s, 'p08', CURDATE(), CURTIME(), 0); SELECT LAST_INSERT_ID();",
                                                    Parametro("@s", 100000 + NumeroNuevo())))
        Dim g As New Gastos()
        Texto(g, "Lblid", idCaja.ToString())
        g.Carga()
        CType(Miembro(g, "OptSalida"), RadioButton).Checked = True
        ' Every field except the reference is filled in.
        Texto(g, "TxtSerie", "F001") : Texto(g, "TxtCorre", "1") : Texto(g, "TxtMonto", "15")
        Using r As New Respondedor()
            Clic(g, "btnGuardar_Click")
            Assert.Contains(r.Mensajes, Function(m) m.Contains("Ingrese una referencia"))
        End Using
        ' A refused expense writes no detail row to the box.
        Assert.Equal(0, Convert.ToInt32(Sql("SELECT COUNT(*) FROM tbl_cajad WHERE id = @c", Parametro("@c", idCaja))))
    End Sub

    <Fact>
    Public Sub CobroRapido_ConMontoCeroNoSeGuarda()
        Dim ruc As String = Nothing
        Dim nro As Integer = FacturaCredito(80D, ruc)
        Dim frm As New CobranzaRapida()
        ' The labels take the place of the series and number that PagoRapido fills in when it
        ' opens the dialog.
        Texto(frm, "LblSerie", "81") : Texto(frm, "LblNumero", nro.ToString())
        Texto(frm, "TxtAbono", "0") : Texto(frm, "TxtReferencia", "X")
        Using r As New Respondedor()
            Clic(frm, "CmdSave_Click")
            ' An amount of zero is refused with a request for a valid amount.
            Assert.Contains(r.Mensajes, Function(m) m.Contains("monto válido"))
        End Using
        ' The refused payment leaves the 80 balance unchanged.
        Assert.Equal(80D, SaldoCxC(nro))
    End Sub

    <Fact>
    Public Sub CuentasPorCobrar_SoloCreditoYNotaDeCreditoEnNegativo()
        Dim nro As Integer = NumeroNuevo()
        ' A cash boleta of 40 and a credit note 07 of 25 on terminal 82, kept apart from
        ' FacturaCredito's terminal 81.
        Sql("INSERT INTO tbl_ventah (id_terminal, id_venta, TipDoc, FechaHora, id_cliente, id_condpago, Total, Venta, Estado) VALUES " &
            "(82, @v, '03', NOW(), '10000000001', 1, 40, 40, 3), (82, @v, '07', NOW(), '10000000001', 2, 25, 25, 3)", Parametro("@v", nro))
        Sql("CALL sp_Cuentasxcobrar(82, @v, '03')", Parametro("@v", nro))
        Sql("CALL sp_Cuentasxcobrar(82, @v, '07')", Parametro("@v", nro))
        ' A cash sale never enters receivables.
        Assert.Equal(0, Convert.ToInt32(Sql("SELECT COUNT(*) FROM vw_cuentasxcobrar WHERE serie = 82 AND documento = @v AND tipdoc = '03'", Parametro("@v", nro))))
        ' A credit note enters with a negative balance, −25, an amount in the client's favor.
        Assert.Equal(-25D, Dec("SELECT Saldo FROM vw_cuentasxcobrar WHERE serie = 82 AND documento = @v AND tipdoc = '07'", Parametro("@v", nro)))
    End Sub

    <Fact>
    Public Sub ClienteBloqueado_SeLiberaDesdeElRegistro()
        Dim ruc As String = Nothing
        Dim nro As Integer = FacturaCredito(60D, ruc)
        ' Estado 9 is set on every receivable header of this client, the blocked state shown in
        ' column 14 below.
        Sql("UPDATE tbl_cuentasxcobrarh SET Estado = 9 WHERE id_cliente = @r", Parametro("@r", ruc))
        Dim reg As New Registrodecuentasporcobrar()
        reg.Show()
        CType(Miembro(reg, "TxtHasta"), DateTimePicker).Value = Date.Today.AddDays(60)
        Texto(reg, "TxtCliente", "CLIENTE P08 " & nro)
        Llamar(reg, "Cobrar")
        Dim doc = Fila(CType(Miembro(reg, "LstDetalle"), ListView), 2, nro.ToString())
        Assert.Equal("9", doc.SubItems(14).Text)
        doc.Selected = True
        Using r As New Respondedor(Function(f)
                                       If f.Name <> "liberarclientebloqueado" Then Return False
                                       ' The release dialog lists the client's blocked documents:
                                       ' exactly one here.
                                       Assert.Equal(1, CType(Miembro(f, "LstDocumentos"), ListView).Items.Count)
                                       Respondedor.Pulsar(f, "CmdLiberar")
                                       Return True
                                   End Function)
            ' The menu handler is invoked directly with the register as sender, with the blocked
            ' row already selected.
            Llamar(reg, "mnuDesbloquea_MenuItemActivated", reg, Nothing)
        End Using
        ' After the release, the client has no header left in estado 9.
        Assert.Equal(0, Convert.ToInt32(Sql("SELECT COUNT(*) FROM tbl_cuentasxcobrarh WHERE estado = 9 AND id_cliente = @r", Parametro("@r", ruc))))
    End Sub

    <Fact>
    Public Sub Compensacion_SaldaCompraYCobroDelMismoRuc()
        Dim ruc As String = Nothing
        Dim nro As Integer = FacturaCredito(120D, ruc)
        ' A purchase of 70 from the same RUC as the 120 credit client, so the two can be offset.
        Dim idCompra As Integer = Convert.ToInt32(Sql(
            "INSERT INTO tbl_compras_cabecera (ruc_proveedor, razon_social, serie, numero, fecha_emision, total) " &
            "VALUES (@r, 'PROVEEDOR Y CLIENTE', 'F809', @n, CURDATE(), 70); SELECT LAST_INSERT_ID();", Parametro("@r", ruc), Parametro("@n", nro.ToString())))
        ' The form takes the purchase id, its total and the RUC. It lists that RUC's receivables
        ' and proposes 70 as the amount.
        Using frm = Crear("frmCompensarCxC", idCompra, 70D, ruc)
            frm.Show()
            Dim lst = CType(Miembro(frm, "LstCxCobrar"), ListView)
            lst.Items(0).Selected = True
            Assert.Equal("70.00", CType(Miembro(frm, "txtMonto"), TextBox).Text)
            Using r As New Respondedor()
                Clic(frm, "btnGuardar_Click")
            End Using
        End Using
        ' The purchase is paid 70 by offset.
        Assert.Equal(70D, Dec("SELECT SUM(monto) FROM tbl_compras_pago WHERE id_compra = @c AND tipo_pago = 'COMPENSACION'", Parametro("@c", idCompra)))
        ' The invoice is left at 120 − 70 = 50.
        Assert.Equal(50D, SaldoCxC(nro))
    End Sub

    ' A line blocked by a negative return that is then typed over the pending quantity is reset
    ' to 0, and with nothing blocked the note can be issued again.
    <Fact>
    Public Sub NotaDeCreditoPorDevolucion_LineaCorregidaDesbloqueaEmitir()
        Dim ruc As String = Nothing, fac As Integer
        Dim frm = NotaDeFactura(Of NotaCreditoParcial)(ruc, fac)
        Dim grid = CType(Miembro(frm, "Lstorden"), DataGridView)
        Dim emitir = CType(Miembro(frm, "CmdSave"), ToolStripButton)
        ' A negative quantity is entered in column 4 of the second line.
        grid.Rows(1).Cells(4).Value = "-1"
        Llamar(frm, "Lstorden_CellEndEdit", grid, New DataGridViewCellEventArgs(4, 1))
        Assert.False(emitir.Enabled)
        grid.Rows(1).Cells(4).Value = "99"
        Using r As New Respondedor()
            ' The over-quantity edit runs under Respondedor because it may raise a dialog.
            Llamar(frm, "Lstorden_CellEndEdit", grid, New DataGridViewCellEventArgs(4, 1))
        End Using
        Assert.True(emitir.Enabled)
    End Sub

    ' ── caja sin serie, cuentas por pagar de dos proveedores con el mismo número ──

    <Fact>
    Public Sub Caja_UsuarioSinSerie_AbreElFormularioYAvisaQueFaltaLaSerie()
        ' A user with no terminal link in tbl_usuterminal, so no series is found for them.
        Dim usu As String = "p08s" & NumeroNuevo()
        Sql("INSERT INTO tbl_usuarios (id, Nombres, Estado) VALUES (@u, 'SIN SERIE P08', 1)", Parametro("@u", usu))
        BDTools._usuarioLogueado = usu
        Using r As New Respondedor()
            Dim frm = NuevaCaja()
            ' With no series, the form still loads, in opening mode.
            Assert.Equal("APERTURE CAJA", CType(Miembro(frm, "LblEstado"), Control).Text)
            Clic(frm, "CmdAceptar_Click")
            ' Accepting warns that a series must be set up, instead of opening a box.
            Assert.Contains(r.Mensajes, Function(m) m.Contains("Debe configurar una serie"))
        End Using
    End Sub

    <Fact>
    Public Sub CuentaPorPagar_ElPagoDeUnProveedorNoSaldaElMismoNumeroDeOtro_YSincronizarNoReviveLaAnulada()
        Dim nro As String = NumeroNuevo().ToString()
        ' Builds three purchases that share series F811 and the same number, differing only in the
        ' supplier RUC and the status.
        Dim Compra = Function(ruc As String, estado As String) Convert.ToInt32(Sql(
            "INSERT INTO tbl_compras_cabecera (ruc_proveedor, razon_social, tipo_doc, serie, numero, fecha_emision, total, estado) " &
            "VALUES (@r, @s, '01', 'F811', @n, CURDATE(), 100, @e); SELECT LAST_INSERT_ID();",
            Parametro("@r", ruc), Parametro("@s", "PROVEEDOR P08 " & ruc), Parametro("@n", nro), Parametro("@e", estado)))
        Dim pagada = Compra("20999999981", "PAGADO"), otra = Compra("20999999982", "PENDIENTE"), anulada = Compra("20999999983", "ANULADO")
        ' Only the PAGADO purchase gets a payment, for its full 100.
        Sql("INSERT INTO tbl_compras_pago (id_compra, fecha_pago, monto, tipo_pago) VALUES (@c, CURDATE(), 100, 'EFECTIVO')", Parametro("@c", pagada))

        Dim cxp = Crear("frmCuentasxPagar")
        Llamar(cxp, "ConfigurarColumnas")
        Using r As New Respondedor()
            ' The sync runs over all purchases. It must keep the anulled one voided and leave the
            ' other supplier's same-numbered purchase unpaid.
            Clic(cxp, "btnSincronizar_Click")
        End Using
        Texto(cxp, "txtBuscar", nro)
        Dim lst = CType(Miembro(cxp, "LstCxP"), ListView)
        ' Ordered by purchase id, the list shows exactly PAGADO and then PENDIENTE. The voided
        ' purchase is not listed.
        Assert.Equal({"PAGADO", "PENDIENTE"}, lst.Items.Cast(Of ListViewItem)().Where(Function(i) i.SubItems(3).Text = "F811-" & nro).
                     OrderBy(Function(i) CInt(i.Text)).Select(Function(i) i.SubItems(11).Text).ToArray())
        ' The other supplier's purchase still owes its full 100, since the payment belongs only to
        ' the first supplier.
        Assert.Equal("100.00", Fila(lst, 0, otra.ToString()).SubItems(10).Text)
        ' The voided purchase keeps its status after the sync.
        Assert.Equal("ANULADO", Sql("SELECT estado FROM tbl_compras_cabecera WHERE id = @c", Parametro("@c", anulada)))
    End Sub

    <Fact>
    Public Sub DocumentosPorCobrar_LaCuentaDelClienteSeAbreDesdeTodosYDesdeElResumenPorCliente()
        Dim ruc As String = Nothing
        Dim nro As Integer = FacturaCredito(90D, ruc)
        Dim principal = PorDefecto(Of Main)()
        principal.DockPanel.Theme = New WeifenLuo.WinFormsUI.Docking.VS2015BlueTheme()
        Dim marco As New Form With {.Size = New Drawing.Size(1000, 700)}
        marco.Controls.Add(principal.DockPanel)
        marco.Show()
        Dim reg As New Registrodecuentasporcobrar()
        reg.Show(principal.DockPanel, WeifenLuo.WinFormsUI.Docking.DockState.Document)
        CType(Miembro(reg, "TxtHasta"), DateTimePicker).Value = Date.Today.AddDays(60)
        Texto(reg, "TxtCliente", "CLIENTE P08 " & nro)
        Dim lst = CType(Miembro(reg, "LstDetalle"), ListView)
        Try
            ' Each mode lists the client differently, so the row is found either by its text or by
            ' column 5.
            For Each modo In {2, 3}     ' Todos [pendientes y cancelados], Resumen por cliente
                CType(Miembro(reg, "dtModo"), ToolStripComboBox).SelectedIndex = modo
                Llamar(reg, "Cobrar")
                ' In the summary by client the row text is the RUC. In the full list the RUC is in
                ' column 5, when the row has that many columns.
                lst.Items.Cast(Of ListViewItem)().First(Function(i) i.Text = ruc OrElse (i.SubItems.Count > 5 AndAlso i.SubItems(5).Text = ruc)).Selected = True
                ' MouseEvento is called as a right click would be, before the account menu item is
                ' activated.
                Llamar(reg, "MouseEvento")
                Llamar(reg, "mnucuenta_MenuItemActivated", reg, Nothing)
                ' The account opens as one receivables form in the main panel, with that client's
                ' RUC in its TxtClie.
                Assert.Equal(ruc, principal.DockPanel.Contents.OfType(Of Cuentasxcobrar)().Single().TxtClie.Text)
                principal.DockPanel.Contents.OfType(Of Cuentasxcobrar)().Single().Close()
            Next
        Finally
            ' Any receivables form left by a failed assert is closed, together with the register,
            ' so later tests start with an empty panel.
            For Each c In principal.DockPanel.Contents.OfType(Of Cuentasxcobrar)().ToList() : c.Close() : Next
            reg.Close()
        End Try
    End Sub

End Class
