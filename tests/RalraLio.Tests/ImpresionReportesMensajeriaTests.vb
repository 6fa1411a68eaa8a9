Imports System.IO
Imports System.Windows.Forms
Imports MySql.Data.MySqlClient
Imports RalraLio

''' <summary>
''' Impresión, reportes y mensajería: el comprobante impreso en A4 y en ticket de 80 mm, la
''' cola de impresión, las comisiones, la cobranza por vendedor y los avisos por correo y WhatsApp,
''' por las clases que los hacen; luego las reglas y los errores en que se apoyan.
''' </summary>
<Collection("DB")>
Public Class ImpresionReportesMensajeriaTests

    ''' <summary>
    ''' Runs before every test, since xUnit builds a new instance for each one. It fixes the thread
    ''' culture to es-PE so amounts and dates format the same way every time. It then connects to
    ''' the company database and sets the session globals the printing and mail code reads: logged
    ''' user, company RUC and logo.
    ''' </summary>
    Public Sub New()
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-PE")
        TestDb.ConectarEmpresa()
        ' This user name is what the consent tests later expect as the person who registered a
        ' WhatsApp consent.
        BDTools._usuarioLogueado = "admin"
        Declaraciones.RucdeEmpresa = TestDb.RucEmpresa
        TestUi.UsarLogoDePrueba()
    End Sub

    ' ── apoyo ──────────────────────────────────────────────────────────

    ''' <summary>Un vendedor nuevo con correo; devuelve su código.</summary>
    Private Shared Function Vendedor(ByRef nombre As String) As String
        ' The code is "P12V" followed by NumeroNuevo. Its lower-cased form becomes the mailbox
        ' name, which the mail tests look for among the recipients.
        Dim id = "P12V" & NumeroNuevo()
        ' nombre is ByRef so the caller also gets the display name, which the commission and
        ' receivables screens match rows by.
        nombre = "VENDEDOR " & id
        Sql("INSERT INTO tbl_vendedores (id, Nombres, Email) VALUES (@i, @n, @e)", Parametro("@i", id), Parametro("@n", nombre), Parametro("@e", id.ToLower() & "@empresa.demo"))
        Return id
    End Function

    ''' <summary>El servidor de correo local en el 587 de 127.0.0.1 con STARTTLS, y el correo de la empresa en la
    ''' sesión como lo deja el ingreso (LoginsUser.VariableEmpresa lee sociedades.tbl_empresas).</summary>
    Private Shared Function Correo() As SmtpLocal.SmtpLocalServer
        ' Carpeta empties the folder first, so the certificate and the mail the server stores
        ' start fresh in each test.
        Dim dir = Carpeta("correo")
        Dim pfx = Path.Combine(dir, "smtp-local.pfx")
        SmtpLocal.SmtpLocalServer.CrearCertificado(pfx)
        ' The thumbprint is read back from the PFX just written, using an empty password. The
        ' validation callback set next is process-wide and stays set after this method returns; it
        ' accepts a certificate only when its thumbprint equals this one.
        Dim huella = New Security.Cryptography.X509Certificates.X509Certificate2(pfx, "").Thumbprint
        ' Este proceso confía en el certificado del servidor local (la máquina lo haría con cert-sync).
        Net.ServicePointManager.ServerCertificateValidationCallback = Function(o, c, ch, e) c IsNot Nothing AndAlso New Security.Cryptography.X509Certificates.X509Certificate2(c).Thumbprint = huella
        ' Callers wrap the returned server in Using so it stops at the end of the test.
        Dim srv As New SmtpLocal.SmtpLocalServer(587, dir, pfx)
        srv.Start()
        Dim ingreso As New LoginsUser()
        ' LoginsUser keeps its connection in the private field cnUser. Setting it by reflection
        ' lets VariableEmpresa run without a real login, so this must happen before the call on
        ' the next line.
        GetType(LoginsUser).GetField("cnUser", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(ingreso, TestDb.Sociedades())
        ' After this call, the session's company mail settings are the ones the sender assertions
        ' and EnvioCorreosService rely on.
        ingreso.VariableEmpresa(TestDb.RucEmpresa)
        Return srv
    End Function

    Private Shared Function Carpeta(nombre As String) As String
        ' Folders live under the system temp path with a "p12_" prefix. Deleting any earlier copy
        ' recursively means GetFiles(...).Single() in the tests sees only what the current test
        ' wrote.
        Dim d = Path.Combine(Path.GetTempPath(), "p12_" & nombre)
        If Directory.Exists(d) Then Directory.Delete(d, True)
        Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>Texto de un PDF leído con pdftotext (-layout), como lo leería quien lo recibe.</summary>
    Private Shared Function TextoPdf(pdf As String) As String
        ' "-layout" keeps columns, so regexes such as "TOTAL +123\.45" must allow a run of spaces.
        ' The trailing "-" sends the text to standard output, and the path is quoted in case it
        ' has spaces. pdftotext must be on PATH.
        Dim psi As New ProcessStartInfo("pdftotext", "-layout """ & pdf & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p = Process.Start(psi)
            ' Reading all output before WaitForExit keeps the child from blocking on a full output
            ' pipe.
            Dim s = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return s
        End Using
    End Function

    ''' <summary>Pedido de la serie 1 por 123.45 (2 × 50.00 y 1 × 23.45, vendedor V01) a un cliente nuevo,
    ''' facturado (01) como lo factura el programa (sp_pedidotofac_V2). Devuelve el número de la factura.</summary>
    Private Shared Function Factura(ByRef ruc As String, Optional vendedor As String = "V01", Optional condPago As Integer = 1) As Integer
        ' One number feeds the client RUC, both article codes and the order number, so all rows of
        ' one call share it.
        Dim nro As Integer = NumeroNuevo()
        ' The RUC is "20" plus the number padded to 9 digits, 11 characters in all; for 42 it is
        ' "20000000042".
        ruc = "20" & nro.ToString().PadLeft(9, "0"c)
        Sql("INSERT INTO tbl_clientes (ruc, Nombre, Comercial, Direccion, id_tipdoc, id_condpago, Telefonos, email, Contacto, contacto1) VALUES (@r, @n, '', 'JR. P12 123', 6, 1, '999000111', 'cliente@p12.test', '', '')",
            Parametro("@r", ruc), Parametro("@n", "CLIENTE P12 " & nro))
        ' Only the notebook carries commission 5 and the pen carries 0, which is why the
        ' commission test expects a single line.
        Sql("INSERT INTO tbl_articulos (id, Descripcion, Umedida, id_tax, comision) VALUES (@a, 'CUADERNO P12', 'UN', 1, 5), (@b, 'LAPICERO P12', 'UN', 1, 0)",
            Parametro("@a", "P12A" & nro), Parametro("@b", "P12B" & nro))
        ' The order takes the vendor and payment condition passed in. The receivables tests pass
        ' condPago 2 before calling sp_Cuentasxcobrar.
        Sql("INSERT INTO tbl_pedidoh (id_terminal, id_venta, FechaHora, id_cliente, Cliente, id_vendedor, id_moneda, Id_condPago, Estado, TipDoc) " &
            "VALUES (1, @v, NOW(), @r, @n, @ve, 1, @cp, 3, 'PD')", Parametro("@v", nro), Parametro("@r", ruc), Parametro("@n", "CLIENTE P12 " & nro), Parametro("@ve", vendedor), Parametro("@cp", condPago))
        ' 2 × 50.00 = 100.00 plus 1 × 23.45 gives 123.45, the source of every TOTAL assertion and
        ' of the words CIENTO VEINTITRES CON 45/100.
        Sql("INSERT INTO tbl_pedidod (id_terminal, id_venta, Secuencia, id_articulo, Flag, id_tax, Cantidad, Precio, PrecioO) " &
            "VALUES (1, @v, 1, @a, 'P', 1, 2, 50, 50), (1, @v, 2, @b, 'P', 1, 1, 23.45, 23.45)", Parametro("@v", nro), Parametro("@a", "P12A" & nro), Parametro("@b", "P12B" & nro))
        ' The first cell of the procedure's result is taken as the new invoice number.
        Return Convert.ToInt32(DatabaseHelper.ExecuteQuery("CALL sp_pedidotofac_V2('01', 1, @v, 0)", Parametro("@v", nro)).Rows(0)(0))
    End Function

    ' ── los trabajos ───────────────────────────────────────────────────

    <Fact>
    Public Sub Comprobante_SeImprimeEnA4YEnTicket80mmConElImporteEnLetras()
        ' ruc starts as Nothing and is filled by Factura through ByRef.
        Dim ruc As String = Nothing
        Dim nro = Factura(ruc)
        Dim docs = Carpeta("docs")
        Declaraciones.Ruta = Carpeta("tickets")
        ' The environment variable sends raw printer output into an emptied folder. The ESC/POS
        ' text is later read from the file that RawPrinterHelper.ArchivoDe names.
        Environment.SetEnvironmentVariable("RALRALIO_PRINTER_DIR", Carpeta("prn"))
        ' Deleting before inserting leaves one printer row for this document type, series and
        ' machine, whatever earlier runs left behind.
        Sql("DELETE FROM tbl_imprinters WHERE td = '01' AND serie = 1 AND terminal = @t", Parametro("@t", My.Computer.Name))
        Sql("INSERT INTO tbl_imprinters (td, serie, terminal, Impresora, Tipo, Papel, Driver) VALUES ('01', 1, @t, 'P12TICKET', 2, 2, 0)", Parametro("@t", My.Computer.Name))

        ' Impresora de tickets con driver: ticket en PDF de 72 mm y la factura A4.
        Using r As New Respondedor()
            ' With Driver 0, one call writes two PDFs: the A4 invoice into docs and the ticket
            ' into Declaraciones.Ruta. Each is picked up with Single below.
            InvocaImpresiones.MandaImpresionComprobantes("01", 1, nro, docs, False)
            Assert.Empty(r.Mensajes)
        End Using
        Dim a4 = TextoPdf(Directory.GetFiles(docs, "*.pdf").Single())
        Assert.Contains("FACTURA ELECTRÓNICA", a4)
        Assert.Contains(ruc, a4)
        ' The regexes use " +" because -layout pads columns with a varying number of spaces.
        Assert.Matches("TOTAL S/ +123\.45", a4)
        ' The A4 text has a space after "SON:" and the ticket text has none; each format is
        ' asserted as it prints.
        Assert.Contains("SON: CIENTO VEINTITRES CON 45/100 Soles", a4)
        Dim ticket = TextoPdf(Directory.GetFiles(Declaraciones.Ruta, "*.pdf").Single())
        Assert.Matches("TOTAL +S/ 123\.45", ticket)
        Assert.Contains("SON:CIENTO VEINTITRES CON 45/100 Soles", ticket)

        ' Impresora térmica directa (Driver 1): el ticket va en ESC/POS a la impresora.
        Sql("UPDATE tbl_imprinters SET Driver = 1 WHERE td = '01' AND serie = 1 AND terminal = @t", Parametro("@t", My.Computer.Name))
        ' The same call, after the row is switched to Driver 1, sends ESC/POS bytes to the printer
        ' instead of writing a ticket PDF.
        InvocaImpresiones.MandaImpresionComprobantes("01", 1, nro, docs, False)
        ' Decoding with code page 858 turns the raw bytes back into text for the substring checks.
        Dim escpos = File.ReadAllText(RawPrinterHelper.ArchivoDe("P12TICKET"), Text.Encoding.GetEncoding(858))
        Assert.Contains("123.45", escpos)
        Assert.Contains("CIENTO VEINTITRES CON 45/100", escpos)
    End Sub

    ''' <summary>Una venta que no salió de un pedido (sus comentarios no traen "PEDIDO:serie-número") y con un
    ''' anticipo aplicado se imprime en A4 con la línea del anticipo descontado.</summary>
    <Fact>
    Public Sub ComprobanteSinPedidoConAnticipo_SeImprimeEnA4ConElAnticipo()
        Dim ruc As String = Nothing
        Dim nro = Factura(ruc)
        ' Replacing the comments removes any "PEDIDO:" reference, so the A4 builder takes the
        ' direct-sale path and prints this comment.
        Sql("UPDATE tbl_ventah SET comentarios = 'VENTA DIRECTA' WHERE tipdoc = '01' AND id_terminal = 1 AND id_venta = @v", Parametro("@v", nro))
        ' This is an advance of 50 on document F001-0000099. The next insert applies it to this
        ' invoice under its own key, the corr plus "-1".
        Sql("INSERT INTO tbl_anticipos (corr, td, Documento, Monto) VALUES (@c, '01', 'F001-0000099', 50)", Parametro("@c", "P12A" & nro))
        Sql("INSERT INTO tbl_antiaplicados (corr, TD, id_terminal, id_venta, Monto) VALUES (@c, '01', 1, @v, 50)", Parametro("@c", "P12A" & nro & "-1"), Parametro("@v", nro))
        Dim docs = Carpeta("sinpedido")
        Using r As New Respondedor()
            ' PdfFacturas is called directly, without the printer table, so only the A4 PDF is
            ' produced.
            PDFInvocador.PdfFacturas("01", 1, nro, docs, False)
            Assert.Empty(r.Mensajes)
        End Using
        Dim a4 = TextoPdf(Directory.GetFiles(docs, "*.pdf").Single())
        Assert.Contains("VENTA DIRECTA", a4)
        Assert.Contains("ANTICIPO 01 F001-0000099", a4)
        ' The advance line shows as a negative amount.
        Assert.Contains("-50.00", a4)
    End Sub

    ''' <summary>Espera hasta 20 s a que el trabajo de la cola salga de pendiente/imprimiendo.</summary>
    Private Shared Function EstadoFinal(idJob As Integer) As Integer
        ' 100 polls × 200 ms is about 20 s. Any estado of 2 or more counts as final. The -1
        ' returned on timeout makes the caller's Assert.Equal fail with a visible value.
        For i = 1 To 100
            Dim e = Convert.ToInt32(Sql("SELECT estado FROM tbl_print_jobs WHERE id = @j", Parametro("@j", idJob)))
            If e >= 2 Then Return e
            Threading.Thread.Sleep(200)
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Two jobs are queued for the same order on printer P12COLA: a PRECUENTA with the extra data
    ''' "MESA 4|CAJA" and a RECIBO with none. When this machine becomes the print server, the first
    ''' must print and the second must end in error, and the queue window must show both.
    ''' </summary>
    <Fact>
    Public Sub ServidorDeImpresion_SeActivaEnLaPantallaEImprimeLaColaEncolada()
        Dim ruc As String = Nothing
        Factura(ruc)
        ' Factura returns the invoice number, not the order. The order is found again as the
        ' highest id_venta for the client it just created.
        Dim pedido = Convert.ToInt32(Sql("SELECT MAX(id_venta) FROM tbl_pedidoh WHERE id_cliente = @r", Parametro("@r", ruc)))
        Environment.SetEnvironmentVariable("RALRALIO_PRINTER_DIR", Carpeta("cola"))
        ' sp_print_encolar returns a row whose id_job column holds the queued job's id.
        Dim bueno = Convert.ToInt32(DatabaseHelper.ExecuteQuery("CALL sp_print_encolar('API', 'PRECUENTA', 1, @v, NULL, 'P12COLA', 1, NULL, 'MESA 4|CAJA', NULL)", Parametro("@v", pedido)).Rows(0)("id_job"))
        Dim malo = Convert.ToInt32(DatabaseHelper.ExecuteQuery("CALL sp_print_encolar('API', 'RECIBO', 1, @v, NULL, 'P12COLA', 1, NULL, '', NULL)", Parametro("@v", pedido)).Rows(0)("id_job"))

        ' "CGen > Servidor de impresión / API": esta máquina pasa a ser el servidor y arranca la cola.
        Dim frm As New frmServidorImpresion()
        Try
            ' Miembro and Llamar reach private controls and handlers by name, so renaming them in
            ' the form breaks this test.
            CType(Miembro(frm, "chkActivo"), CheckBox).Checked = True
            CType(Miembro(frm, "txtPuerto"), TextBox).Text = "18787"
            Using r As New Respondedor()
                ' Guardar is invoked the way its button would call it. It must report this machine
                ' as the server and start the queue.
                Llamar(frm, "Guardar", frm, EventArgs.Empty)
                Assert.Contains(r.Mensajes, Function(m) m.Contains("Esta máquina quedó como servidor"))
            End Using
            ' State 2 is the one the queue list later shows as "Impreso", and state 3 the one
            ' shown as "ERROR".
            Assert.Equal(2, EstadoFinal(bueno))
            Assert.Equal(3, EstadoFinal(malo))

            ' "Ver cola de impresión" lista lo impreso y lo que quedó en error.
            Dim vistos As New List(Of String)
            ' The callback runs for each form that is shown. Returning False lets other forms
            ' pass. For the queue window, it records each row's id and its fourth column, the
            ' state.
            Using r As New Respondedor(Function(f)
                                           If Not TypeOf f Is frmColaImpresion Then Return False
                                           For Each it As ListViewItem In CType(Miembro(f, "lista"), ListView).Items
                                               vistos.Add(it.Text & ":" & it.SubItems(3).Text)
                                           Next
                                           ' BeginInvoke posts the close to the form's message
                                           ' loop, so the close happens after the callback
                                           ' returns.
                                           f.BeginInvoke(New Action(AddressOf f.Close))
                                           Return True
                                       End Function)
                Llamar(frm, "AbrirCola")
            End Using
            Assert.Contains(bueno & ":Impreso", vistos)
            Assert.Contains(malo & ":ERROR", vistos)
        Finally
            ' This cleanup runs even when an assertion fails. It stops the worker and the API and
            ' deactivates this machine's server row in the sociedades database, so later tests
            ' don't find an active print server.
            ColaImpresionWorker.Detener()
            ApiServer.Detener()
            Using cn = TestDb.Sociedades()
                Using cm As New MySqlCommand("UPDATE tbl_servidor_impresion SET activo = 0 WHERE equipo = @e", cn)
                    cm.Parameters.AddWithValue("@e", Environment.MachineName) : cm.ExecuteNonQuery()
                End Using
            End Using
        End Try
        ' The raw ticket file is read after cleanup because it stays on disk.
        Dim ticket = File.ReadAllText(RawPrinterHelper.ArchivoDe("P12COLA"), Text.Encoding.GetEncoding(858))
        ' The order number is padded to 7 digits after "ORDEN 001-"; order 57 reads "ORDEN
        ' 001-0000057".
        Assert.Contains("ORDEN 001-" & pedido.ToString().PadLeft(7, "0"c), ticket)
        Assert.Contains("MESA 4", ticket)
        ' "[^\n]*" allows any text on the same line between TOTAL and "S/.", and " +" allows any
        ' spacing before the amount.
        Assert.Matches("TOTAL [^\n]*S/\. +123\.45", ticket)
        Dim err = DatabaseHelper.ExecuteQuery("SELECT intentos, ultimo_error FROM tbl_print_jobs WHERE id = @j", Parametro("@j", malo)).Rows(0)
        ' The failed job ends with 3 attempts recorded and a last error that names the RECIBO
        ' kind.
        Assert.Equal(3, Convert.ToInt32(err("intentos")))
        Assert.Contains("RECIBO", err("ultimo_error").ToString())
    End Sub

    ''' <summary>
    ''' A valid invoice and a voided one are made for a new vendor. Calculating commissions twice
    ''' through the dialog must still leave one detail line and a summary count of 1.
    ''' </summary>
    <Fact>
    Public Sub Comisiones_SeCalculanDesdeLaPantallaYSeListanPorVendedor()
        Dim nomV As String = Nothing
        Dim idV = Vendedor(nomV)
        Dim ruc As String = Nothing
        Dim nro = Factura(ruc, idV)
        Dim anulada = Factura(ruc, idV)
        ' The second invoice is set to Estado 99, the state this test treats as voided, so it must
        ' not add a line.
        Sql("UPDATE tbl_ventah SET Estado = 99 WHERE TipDoc = '01' AND id_terminal = 1 AND id_venta = @v", Parametro("@v", anulada))

        Dim exp As New ExploraComisiones()
        Llamar(exp, "ExploraComisiones_Load", exp, EventArgs.Empty)
        ' Filtering by the new vendor's name keeps rows from other tests' vendors out of the list.
        CType(Miembro(exp, "TxtVendedor"), TextBox).Text = nomV
        ' "Calcular" abre el diálogo; se calcula el mes dos veces (el recálculo reemplaza, no duplica).
        For i = 1 To 2
            Using r As New Respondedor(Function(f)
                                           If f.Name <> "frmCalcularComisiones" Then Return False
                                           Respondedor.Pulsar(f, "btnCalcular")
                                           Return True
                                       End Function)
                Llamar(exp, "btnCalcular_Click", exp, EventArgs.Empty)
            End Using
        Next
        Dim lst = CType(Miembro(exp, "LstDetalle"), ListView)
        ' Solo el cuaderno (5 %) de la factura vigente: 100.00 con IGV = 84.75 de valor venta → 4.24.
        Dim fila = lst.Items.Cast(Of ListViewItem)().Single()
        ' The key is the document type, series 001 and the number padded to 6 digits; invoice 57
        ' gives "01-001-000057".
        Assert.Equal("01-001-" & nro.ToString().PadLeft(6, "0"c), fila.Text)
        Assert.Equal("4.24", fila.SubItems(13).Text)

        ' The summary reuses the same ListView, so its rows replace the detail rows. Column 5
        ' holds the vendor name and column 6 the document count.
        Llamar(exp, "btnResumen_Click", exp, EventArgs.Empty)
        Dim res = lst.Items.Cast(Of ListViewItem)().Single()
        Assert.Equal(nomV, res.SubItems(5).Text)
        Assert.Equal("1", res.SubItems(6).Text)
    End Sub

    ''' <summary>
    ''' With Hasta one day before Desde, the calculation must stop with a message and insert
    ''' nothing. Comparing the table count before and after checks that.
    ''' </summary>
    <Fact>
    Public Sub Comisiones_RangoAlReves_NoSeCalcula()
        Dim frm As New frmCalcularComisiones()
        Llamar(frm, "frmCalcularComisiones_Load", frm, EventArgs.Empty)
        CType(Miembro(frm, "TxtDesde"), DateTimePicker).Value = Today
        CType(Miembro(frm, "TxtHasta"), DateTimePicker).Value = Today.AddDays(-1)
        Dim antes = Convert.ToInt32(Sql("SELECT COUNT(*) FROM tbl_comisiones"))
        Using r As New Respondedor()
            Llamar(frm, "btnCalcular_Click", frm, EventArgs.Empty)
            Assert.Contains(r.Mensajes, Function(m) m.Contains("fecha inicial es mayor"))
        End Using
        Assert.Equal(antes, Convert.ToInt32(Sql("SELECT COUNT(*) FROM tbl_comisiones")))
    End Sub

    ''' <summary>
    ''' A credit invoice is registered as receivable for a new vendor. Checking that vendor's row
    ''' and pressing the attach button mails a PDF of its receivables to the vendor and to the
    ''' company.
    ''' </summary>
    <Fact>
    Public Sub CobrarPorVendedor_EnviaElPdfDeSusCuentasPorCorreo()
        Dim nomV As String = Nothing
        Dim idV = Vendedor(nomV)
        Dim ruc As String = Nothing
        Dim nro = Factura(ruc, idV, 2)
        ' This registers the invoice in receivables, so the vendor's report has a document to
        ' list.
        Sql("CALL sp_Cuentasxcobrar(1, @v, '01')", Parametro("@v", nro))
        Using smtp = Correo()
            Dim frm As New reporteCobrarVendedor()
            Llamar(frm, "reporteCobrarVendedor_Load", frm, EventArgs.Empty)
            Dim lst = CType(Miembro(frm, "LstDetalle"), ListView)
            ' Single, matched on the vendor name, finds the row this test created. Checking it
            ' chooses which vendor gets mailed.
            lst.Items.Cast(Of ListViewItem)().Single(Function(i) i.Text = nomV).Checked = True
            Llamar(frm, "CmdAnexar_Click", frm, EventArgs.Empty)

            Dim c = smtp.Recibidos.Single()
            Assert.Contains(idV.ToLower() & "@empresa.demo", c.Destinatarios)
            Assert.Contains("facturacion@empresa.demo", c.Destinatarios)
            ' The attachment name, and the subject built from it, use the vendor's display name
            ' with its spaces kept.
            Dim pdf = "Cuentas_por_cobrar_de_" & nomV & ".pdf"
            Assert.Equal("Informe de cuentas por cobrar " & pdf, c.Cabecera("Subject"))
            Dim copia = Path.Combine(Carpeta("cxc"), pdf)
            ' The attachment bytes are written to disk because pdftotext reads from a file path.
            File.WriteAllBytes(copia, c.Adjunto(pdf))
            Dim texto = TextoPdf(copia)
            Assert.Contains("CLIENTE P12", texto)
            Assert.Matches("TOTAL +123\.45", texto)
            ' Enviado el correo, el PDF temporal se borra.
            Assert.False(File.Exists(Path.Combine(My.Application.Info.DirectoryPath, "temp", pdf)))
        End Using
    End Sub

    ''' <summary>En las cuentas por cobrar de un vendedor, el subtotal de un cliente suma solo los documentos de
    ''' ese vendedor, aunque el cliente deba también a otro.</summary>
    <Fact>
    Public Sub CobrarPorVendedor_SubtotalDelClienteSoloDeSusDocumentos()
        Dim nomA As String = Nothing, nomB As String = Nothing
        Dim idA = Vendedor(nomA), idB = Vendedor(nomB)
        Dim ruc As String = Nothing, otro As String = Nothing
        Dim nroA = Factura(ruc, idA, 2), nroB = Factura(otro, idB, 2)
        ' Moving B's invoice to A's client leaves that client owing 246.90 (2 × 123.45). That is
        ' the figure a subtotal mixing both vendors would print.
        Sql("UPDATE tbl_ventah SET id_cliente = @r WHERE TipDoc = '01' AND id_terminal = 1 AND id_venta = @v", Parametro("@r", ruc), Parametro("@v", nroB))
        Sql("CALL sp_Cuentasxcobrar(1, @v, '01')", Parametro("@v", nroA))
        Sql("CALL sp_Cuentasxcobrar(1, @v, '01')", Parametro("@v", nroB))
        ' PdfCobraVendedor returns the generated path. A's report must show 123.45 and never
        ' 246.90.
        Dim texto = TextoPdf(PDFInvocador.PdfCobraVendedor(nomA, Carpeta("cxc_cliente")).Replace("\", "/"))
        Assert.DoesNotContain("246.90", texto)
        Assert.Matches("TOTAL +123\.45", texto)
    End Sub

    ''' <summary>
    ''' A document folder named RUC-type-series-number holds its PDF and an XML, next to one badly
    ''' named folder. One mail must go out over STARTTLS with both files, and the folder must move
    ''' under Enviados.
    ''' </summary>
    <Fact>
    Public Sub CorreoDeComprobantes_EnviaLaCarpetaDelDocumentoPorStartTls()
        Dim nomV As String = Nothing
        Dim idV = Vendedor(nomV)
        Dim ruc As String = Nothing
        Dim nro = Factura(ruc, idV)
        Dim raiz = Carpeta("envio")
        ' The name is the company RUC, "-01-F001-" and the number padded to 7 digits; invoice 57
        ' gives "…-01-F001-0000057".
        Dim nombre = TestDb.RucEmpresa & "-01-F001-" & nro.ToString().PadLeft(7, "0"c)
        Dim dir = Path.Combine(raiz, "Documentos", nombre)
        Directory.CreateDirectory(dir)
        Using r As New Respondedor()
            PDFInvocador.PdfFacturas("01", 1, nro, dir, False)
        End Using
        ' The placeholder XML beside the PDF makes two files in the folder, the count
        ' ArchivosAdjuntos is expected to report.
        File.WriteAllText(Path.Combine(dir, nombre & ".xml"), "<Invoice/>")
        ' Una carpeta con nombre que no es de un documento va a errores.
        Directory.CreateDirectory(Path.Combine(raiz, "Documentos", "sin-formato"))
        File.WriteAllText(Path.Combine(raiz, "Documentos", "sin-formato", "x.pdf"), "x")

        Using smtp = Correo()
            ' The host and credentials come from the session that Correo() set up. The True
            ' argument goes with the check on c.ConTls below.
            Dim servicio As New EnvioCorreosService(BDTools.cnString, Declaraciones.HostEmail, 587, True, Declaraciones.UserEmail, Declaraciones.PassEmail, Path.Combine(raiz, "Enviados"))
            Dim res = servicio.EnviarCorreosPorRuta(Path.Combine(raiz, "Documentos"), True)
            ' Only the correctly named folder produces a mail; "sin-formato" does not count as
            ' sent.
            Assert.Equal(1, res.CorreosEnviados)
            Assert.Equal(2, res.ArchivosAdjuntos)
            Dim c = smtp.Recibidos.Single()
            Assert.True(c.ConTls)
            Assert.Equal("facturacion@empresa.demo", c.Usuario)
            ' The client, the vendor and an accounting mailbox must all receive this one message.
            Assert.Contains("cliente@p12.test", c.Destinatarios)
            Assert.Contains(idV.ToLower() & "@empresa.demo", c.Destinatarios)
            Assert.Contains("contabilidad@empresa.demo", c.Destinatarios)
            Assert.Contains(nombre & ".pdf", c.Adjuntos())
            Assert.StartsWith("Factura Electrónica " & TestDb.RucEmpresa & "-01-F001", c.Cabecera("Subject"))
        End Using
        ' After sending, the original folder is gone and the PDF is found under Enviados. The
        ' search is recursive because the test doesn't fix the layout inside that folder.
        Assert.False(Directory.Exists(dir))
        Assert.NotEmpty(Directory.GetFiles(Path.Combine(raiz, "Enviados"), nombre & ".pdf", SearchOption.AllDirectories))
    End Sub

    ''' <summary>"Enviar por correo" del visor de PDF lleva solo el PDF que se ve, no el estado de cuenta de otro
    ''' cliente que quedó en la carpeta temp del programa.</summary>
    <Fact>
    Public Sub VisorPdf_ElCorreoLlevaSoloElPdfQueSeVe()
        ' A stray PDF is placed in the program's temp folder to check that the viewer doesn't
        ' attach everything it finds there. Finally removes it even if an assertion fails.
        Dim ajeno = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "temp", "estado-cuenta-otro.pdf")
        Directory.CreateDirectory(Path.GetDirectoryName(ajeno))
        File.WriteAllText(ajeno, "%PDF-1.4")
        Dim pdf = Path.Combine(Carpeta("visor"), "reporte.pdf")
        File.WriteAllText(pdf, "%PDF-1.4")
        Try
            ' The viewer takes the path of the PDF it shows from its Tag.
            Using smtp = Correo(), visor As New FormReportPDFViewer() With {.Tag = pdf}
                ' The EmailPDF dialog gets one recipient row, has its send button pressed, and
                ' closes after the callback returns.
                Using r As New Respondedor(Function(f)
                                               If TypeOf f IsNot EmailPDF Then Return False
                                               Miembro(Of DataGridView)(f, "dtEmail").Rows.Add("cliente@p12.test")
                                               Respondedor.Pulsar(f, "btnEnviarBtn")
                                               f.BeginInvoke(New Action(AddressOf f.Close))
                                               Return True
                                           End Function)
                    Llamar(visor, "btnEmail_Click", visor, EventArgs.Empty)
                End Using
                ' The attachment list must be exactly the shown file and nothing else.
                Assert.Equal({"reporte.pdf"}, smtp.Recibidos.Single().Adjuntos())
            End Using
        Finally
            File.Delete(ajeno)
        End Try
    End Sub

    ''' <summary>Imprimir dos veces el mismo comprobante en una sesión (Registro de ventas → Imprimir, con impresora de
    ''' tickets): el ticket de 72 mm se escribe otra vez, sin el archivo de la primera aún abierto.</summary>
    <Fact>
    Public Sub TicketDelComprobante_SeImprimeDosVecesEnLaMismaSesion()
        Dim ruc As String = Nothing
        Dim nro = Factura(ruc)
        Declaraciones.Ruta = Carpeta("reimpresion")
        ' The first result is ignored. The second call for the same document must overwrite the
        ' ticket and return its path.
        PDFTicket80mm.PdfTickets80mm(1, nro, "01", "P12TICKET", 2, False)
        Dim pdf = PDFTicket80mm.PdfTickets80mm(1, nro, "01", "P12TICKET", 2, False).Replace("\", "/")
        Assert.Matches("TOTAL +S/ 123\.45", TextoPdf(pdf))
    End Sub

    ''' <summary>El ticket de 58 mm (Lista de documentos → Regenerar) y el de 80 mm salen para un cliente
    ''' registrado sin ubigeo y para una venta cuyo cliente no está en la tabla de clientes.</summary>
    <Fact>
    Public Sub TicketDelComprobante_ClienteSinUbigeoONoRegistrado()
        Dim ruc As String = Nothing
        Dim nro = Factura(ruc)
        Declaraciones.RutaEnviadosCliente = Carpeta("ticket58") & "/"
        ' The 58 mm ticket goes under RutaEnviadosCliente and the 80 mm one under Ruta, each in
        ' its own emptied folder.
        Declaraciones.Ruta = Carpeta("ticket80")
        ' The first pass runs with the client row present. The second deletes it, so the sale
        ' points to a client missing from tbl_clientes.
        For Each registrado In {True, False}
            If Not registrado Then Sql("DELETE FROM tbl_clientes WHERE ruc = @r", Parametro("@r", ruc))
            Using r As New Respondedor()
                Dim t58 = PDFTicket.PdfTickets(1, nro, "01", "", 58, False)
                Assert.Empty(r.Mensajes)
                ' A registered client prints "RUC. " before the number and an unregistered one
                ' prints "COD."; in both cases no message may appear.
                Assert.Contains(If(registrado, "RUC. ", "COD.") & ruc, TextoPdf(t58.Replace("\", "/")))
            End Using
            Assert.Contains(ruc, TextoPdf(PDFTicket80mm.PdfTickets80mm(1, nro, "01", "", 2, False).Replace("\", "/")))
        Next
    End Sub

    ''' <summary>El ticket de 80 mm y el PDF A4 de una caja chica se generan otra vez en la misma sesión.</summary>
    <Fact>
    Public Sub CajaChica_SuTicketYSuPdfSeRehacenEnLaMismaSesion()
        ' The insert and LAST_INSERT_ID run in one command, so the id read back belongs to this
        ' row.
        Dim id = Convert.ToInt32(Sql("INSERT INTO tbl_cajachicah (Fecha, id_Usuario, Gestor, Motivo) VALUES (CURDATE(), 'admin', 'GESTOR P12', 'MOVILIDAD'); SELECT LAST_INSERT_ID();"))
        Declaraciones.RutaEnviadosCliente = Carpeta("cajachica") & "/"
        ' Two passes for each format check that regenerating in the same session works.
        For i = 1 To 2
            Assert.Contains("GESTOR P12", TextoPdf(PdfCajaChicaTicket80.PdfCajaChicaTicket80Gen(id)))
            Assert.Contains("GESTOR P12", TextoPdf(PdfCajaChicaA4.PdfCajaChicaA4Gen(id)))
        Next
    End Sub

    ''' <summary>Un cupón emitido (e impreso) se reimprime desde la misma ventana.</summary>
    <Fact>
    Public Sub Cupon_SeReimprimeTrasEmitirlo()
        CajaAbierta()
        Declaraciones.Ruta = Carpeta("cupon_reimpreso")
        Using frm As New frmEmitirCupon(), r As New Respondedor()
            Miembro(Of TextBox)(frm, "txtMonto").Text = "20"
            ' Emitir and Reimprimir run on the same form. UltimoEmitido carries the coupon id that
            ' both the label check and the PDF check use.
            Llamar(frm, "Emitir", frm, EventArgs.Empty)
            Llamar(frm, "Reimprimir")
            Assert.Empty(r.Mensajes)
            Assert.Equal("Cupón reimpreso: " & frm.UltimoEmitido.IdCupon, Miembro(Of Label)(frm, "lblResultado").Text)
            ' After both calls, only one PDF is in the emptied folder.
            Assert.Contains(frm.UltimoEmitido.IdCupon, TextoPdf(Directory.GetFiles(Declaraciones.Ruta, "*.pdf").Single()))
        End Using
    End Sub

    ''' <summary>La caja del día abierta en la serie 1 (la que exige emitir un cupón).</summary>
    Private Shared Sub CajaAbierta()
        ' NOT EXISTS makes this repeatable: an open box (estado 0) for series 1 is inserted only
        ' when none is open, so repeated tests don't stack boxes.
        Sql("INSERT INTO tbl_cajah (serie, Usuario, Fecha, Horaa, Total, Estado, AbiertoPor) SELECT 1, 'admin', CURRENT_DATE, CURRENT_TIME, 0, 0, 'admin' FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM tbl_cajah WHERE serie = 1 AND estado = 0)")
        ' Terminal 1 goes with the series 1 box above.
        Conexion.Lblterminal = 1
    End Sub

    ''' <summary>Un cupón emitido con el correo del cliente le llega con su PDF, enviado por la empresa.</summary>
    <Fact>
    Public Sub Cupon_ConCorreoDelCliente_LeLlegaConSuPdf()
        CajaAbierta()
        Declaraciones.Ruta = Carpeta("cupon")
        ' Correo() comes first so the session's mail settings are in place before Emitir sends.
        Using smtp = Correo(), frm As New frmEmitirCupon(), r As New Respondedor()
            Miembro(Of TextBox)(frm, "txtMonto").Text = "15"
            Miembro(Of TextBox)(frm, "txtEmail").Text = "ana@p12.test"
            Llamar(frm, "Emitir", frm, EventArgs.Empty)
            Dim c = smtp.Recibidos.Single()
            Assert.Equal("facturacion@empresa.demo", c.Remitente)
            ' The recipients must be exactly the typed address, with nothing added.
            Assert.Equal({"ana@p12.test"}, c.Destinatarios)
            Assert.Equal("Su cupón de consumo " & frm.UltimoEmitido.IdCupon, c.Cabecera("Subject"))
            ' Exactly one attachment ending in .pdf is expected.
            Assert.Single(c.Adjuntos(), Function(a) a.EndsWith(".pdf"))
        End Using
    End Sub

    ''' <summary>La copia de un pedido que deja el POS en la carpeta temporal la envía el temporizador de Main al cliente.</summary>
    <Fact>
    Public Sub CopiaDelPedido_LaEnviaElTemporizadorDeMain()
        Dim ruc As String = Nothing
        Factura(ruc)
        Conexion.Lblterminal = 1
        ' OrdenPDF is given the order through the Conexion globals, set to the order Factura
        ' created.
        Conexion.LblCorrelativo = Convert.ToInt32(Sql("SELECT MAX(id_venta) FROM tbl_pedidoh WHERE id_cliente = @r", Parametro("@r", ruc)))
        Declaraciones.RutaSunatTempo = Carpeta("tempo")
        Assert.True(New OrderPDF().OrdenPDF())
        Using smtp = Correo()
            ' The timer handler is invoked on Main's default instance with a null sender, as if
            ' the tick had fired.
            Llamar(PorDefecto(Of Main)(), "TmVerifica_Tick", Nothing, EventArgs.Empty)
            Dim c = smtp.Recibidos.Single()
            Assert.Equal("facturacion@empresa.demo", c.Remitente)
            Assert.Contains("cliente@p12.test", c.Destinatarios)
            ' The name is the company RUC, "-PD-0001-" and the order number in 7 digits; order 57
            ' gives "…-PD-0001-0000057.pdf".
            Assert.Contains(TestDb.RucEmpresa & "-PD-0001-" & Conexion.LblCorrelativo.ToString("0000000") & ".pdf", c.Adjuntos())
        End Using
    End Sub

    ''' <summary>Al cerrarse la ventana principal, el reporte que espera en la carpeta de correo sale a los
    ''' destinatarios del informe de caja y se borra.</summary>
    <Fact>
    Public Sub ReporteDeCaja_SeEnviaAlCerrarElProgramaYSeBorra()
        ' Declaraciones.Email holds a folder path here: the folder where the report waits.
        Declaraciones.Email = Carpeta("reportes")
        Dim reporte = Path.Combine(Declaraciones.Email, "Cierre-P12.pdf")
        File.WriteAllText(reporte, "%PDF-1.4")
        Using smtp = Correo()
            ' FormClosed with UserClosing is raised by hand on the default instance.
            Llamar(PorDefecto(Of Main)(), "Main_FormClosed", Nothing, New FormClosedEventArgs(CloseReason.UserClosing))
            Dim c = smtp.Recibidos.Single()
            Assert.Equal("facturacion@empresa.demo", c.Remitente)
            Assert.Contains("contabilidad@empresa.demo", c.Destinatarios)
            Assert.Equal({"Cierre-P12.pdf"}, c.Adjuntos())
        End Using
        ' The report file must be deleted once it has been mailed.
        Assert.False(File.Exists(reporte))
    End Sub

    ''' <summary>
    ''' The test reads the mobile number out of a mixed phone field and sends one notice. A repeat
    ''' for the same order must be flagged as a duplicate and a landline must be rejected. The chat
    ''' summary is then read back from the local WhatsApp service.
    ''' </summary>
    <Fact>
    Public Sub AvisoWhatsApp_SeEnviaUnaVezYElCrmLoCuenta()
        Dim ruc As String = Nothing
        Factura(ruc)
        ' The field holds a landline and a mobile number with spaces and a +51 prefix; only the
        ' mobile part is expected.
        Sql("UPDATE tbl_clientes SET Telefonos = 'CASA 4401122 / CEL +51 987 654 321' WHERE ruc = @r", Parametro("@r", ruc))
        Using wa As New WhatsAppApi.WhatsAppApiServer("http://127.0.0.1:18096/", "clave-avisos-local", "clave-chats-local")
            wa.Start()
            Dim cel = AvisoWhatsApp.ResolverCelular(ruc)
            ' The expected value is "51" followed by the 9 mobile digits with the spaces removed.
            Assert.Equal("51987654321", cel)
            Dim r1 = AvisoWhatsApp.EnviarAvisoAsync(cel, "CLIENTE P12", "PD-77").Result
            Assert.True(r1.Ok, r1.Mensaje)
            Dim r2 = AvisoWhatsApp.EnviarAvisoAsync(cel, "CLIENTE P12", "PD-77").Result
            ' The same number with the same order reference "PD-77" is reported as a duplicate.
            Assert.True(r2.Duplicado)
            Dim r3 = AvisoWhatsApp.EnviarAvisoAsync("4401122", "CLIENTE P12", "PD-78").Result
            Assert.False(r3.Ok)
            Assert.Contains("Telefono no valido", r3.Mensaje)
            ' Only the first send reaches the service; the duplicate and the rejected number add
            ' no message. The phone arrives without the 51 prefix.
            Assert.Equal("987654321", wa.Mensajes.Single().Telefono)

            ' After the single notice, the summary must show 1 open chat, 0 unanswered and 1
            ' unassigned.
            Dim crm = AvisoWhatsApp.ConsultarResumenChatsAsync().Result
            Assert.True(crm.Ok, crm.Mensaje)
            Assert.Equal(1, crm.Abiertas)
            Assert.Equal(0, crm.SinResponder)
            Assert.Equal(1, crm.SinAsignar)
            Assert.StartsWith("http://127.0.0.1:18096/", AvisoWhatsApp.UrlPanelCrm())
        End Using
    End Sub

    ''' <summary>Lo que hace el ingreso de un administrador (OrquestadorEsquema.OfrecerSiHayPendientesAdmin): aplica los
    ''' correctores de esquema que publica el sitio de actualizaciones (stubs/ActualizacionesRepo en 127.0.0.1:18101).</summary>
    Private Shared Sub EsquemaComoAlIngresarElAdministrador()
        ' The repository server serves from the "repo" and "app" folders under the test base
        ' directory.
        Dim dir = AppDomain.CurrentDomain.BaseDirectory
        Using repo As New ActualizacionesRepo.ActualizacionesRepoServer("http://127.0.0.1:18101/", Path.Combine(dir, "repo"), Path.Combine(dir, "app"))
            repo.Start()
            ' Every result must be Ok. A failure message names the schema and its detail.
            Assert.All(OrquestadorEsquema.Orquestar(Nothing, False), Sub(x) Assert.True(x.Ok, x.Esquema & ": " & x.Detalle))
        End Using
    End Sub

    ''' <summary>Un cliente nuevo (DNI) con celular y dirección en San Isidro; devuelve su documento.</summary>
    Private Shared Function ClienteConCelular() As String
        ' The document is "4" plus 7 digits, 8 characters in all; 57 gives "40000057".
        Dim ruc = "4" & NumeroNuevo().ToString().PadLeft(7, "0"c)
        Sql("INSERT INTO tbl_clientes (ruc, Nombre, Direccion, id_tipdoc, id_ubigeo, id_condpago, Telefonos) VALUES (@r, @n, 'JR. P12 123', 1, '150131', 1, '987654321')",
            Parametro("@r", ruc), Parametro("@n", "CLIENTE WA " & ruc))
        Return ruc
    End Function

    ''' <summary>"💬 WA" en la tarjeta de un pedido del POS: el cliente acaba de aceptar (Sí), su consentimiento queda
    ''' registrado y el aviso llega al servicio de WhatsApp.</summary>
    <Fact>
    Public Sub BotonWA_RegistraElConsentimientoYEnviaElAviso()
        ' The schema correctors are applied first, as at an administrator login, before the
        ' consent columns are read at the end.
        EsquemaComoAlIngresarElAdministrador()
        Dim ruc = ClienteConCelular()
        Dim nro = NumeroNuevo()
        ' The order has Estado 0 and no vendor. OrdenesLoad then draws it as a card in FLPOrdenes
        ' with a "💬 WA" button.
        Sql("INSERT INTO tbl_pedidoh (id_terminal, id_venta, FechaHora, id_cliente, Cliente, id_moneda, Estado, TipDoc) VALUES (1, @v, NOW(), @r, @n, 1, 0, 'PD')",
            Parametro("@v", nro), Parametro("@r", ruc), Parametro("@n", "CLIENTE WA " & ruc))
        Conexion.Lblterminal = 1
        BDTools.OrdenesLoad("CLIENTE WA " & ruc)
        Dim wa = TodosLosControles(PorDefecto(Of DocumentoEmis)().FLPOrdenes).OfType(Of Button)().Single(Function(b) b.Text = "💬 WA")
        Using srv As New WhatsAppApi.WhatsAppApiServer("http://127.0.0.1:18096/", "clave-avisos-local", "clave-chats-local"), r As New Respondedor()
            srv.Start()
            ' The handler is a private Shared method of BDTools, so it is reached by reflection
            ' with the button as sender.
            GetType(BDTools).GetMethod("BtnWhatsApp_Click", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).Invoke(Nothing, {wa, EventArgs.Empty})
            ' The send completes in the background. DoEvents pumps messages for up to 20 s, until
            ' the button text changes.
            Dim hasta = Date.Now.AddSeconds(20)
            Do While wa.Text <> "✔ Avisado" AndAlso Date.Now < hasta
                Application.DoEvents()
            Loop
            Assert.Equal("✔ Avisado", wa.Text)
            ' The prompt about consent not yet being recorded must have been shown before the
            ' notice went out.
            Assert.Contains(r.Mensajes, Function(m) m.Contains("no tiene registrado que acepta avisos"))
            Assert.Equal("987654321", srv.Mensajes.Single().Telefono)
        End Using
        Dim c = DatabaseHelper.ExecuteQuery("SELECT acepta_whatsapp, acepta_whatsapp_por FROM tbl_clientes WHERE ruc = @r", Parametro("@r", ruc)).Rows(0)
        Assert.Equal(1, Convert.ToInt32(c(0)))
        ' The consent is stored under the logged user set in the constructor.
        Assert.Equal("admin", c(1).ToString())
    End Sub

    ''' <summary>La ficha del cliente (ClienteAdd) muestra la casilla de consentimiento de WhatsApp y la guarda.</summary>
    <Fact>
    Public Sub FichaDelCliente_MuestraYGuardaElConsentimientoDeWhatsApp()
        EsquemaComoAlIngresarElAdministrador()
        Dim ruc = ClienteConCelular()
        Using frm As New ClienteAdd()
            ' Show is needed because a control inside a form that was never shown reports Visible
            ' as False.
            frm.Show()
            frm.TxtRuc.Text = ruc
            Dim chk = Miembro(Of CheckBox)(frm, "chkWA")
            Assert.True(chk.Visible)
            ' The checkbox starts unchecked because ClienteConCelular records no consent.
            Assert.False(chk.Checked)
            chk.Checked = True
            Using r As New Respondedor()
                ' Clic runs the save handler. An empty message list means the save raised no
                ' complaint.
                Clic(frm, "CmdSave_Click")
                Assert.Empty(r.Mensajes)
            End Using
        End Using
        Assert.Equal(1, Convert.ToInt32(Sql("SELECT acepta_whatsapp FROM tbl_clientes WHERE ruc = @r", Parametro("@r", ruc))))
        Dim detalle = AvisoWhatsApp.DetalleConsentimiento(ruc)
        ' The detail starts with "Registrado el" and today's date in dd/MM/yyyy, and ends with "
        ' por admin".
        Assert.StartsWith("Registrado el " & Now.ToString("dd/MM/yyyy"), detalle)
        Assert.EndsWith(" por admin", detalle)
    End Sub

    ''' <summary>
    ''' A server expecting a different key answers 401 with a rejection message. A plain-http URL is
    ''' refused with a message that names https.
    ''' </summary>
    <Fact>
    Public Sub AvisoWhatsApp_ClaveRechazadaOUrlSinCifrar_NoSeEnvia()
        Using wa As New WhatsAppApi.WhatsAppApiServer("http://127.0.0.1:18096/", "otra-clave", "clave-chats-local")
            wa.Start()
            Dim r = AvisoWhatsApp.EnviarAvisoAsync("51987654321", "X", "PD-1").Result
            Assert.Equal(401, r.CodigoHttp)
            Assert.Contains("rechazó la clave", r.Mensaje)
        End Using
        ' No server is started for this URL; the failure comes from the URL scheme alone.
        Dim op As New OpcionesAvisoApi With {.Url = "http://api.whatsapp.example/avisos"}
        Dim r2 = WhatsAppApiCliente.EnviarAsync(op, "51987654321", "X", "PD-1").Result
        Assert.False(r2.Ok)
        Assert.Contains("https://", r2.Mensaje)
    End Sub

    <Fact>
    Public Sub Dashboard_MuestraLasVentasDelMesYSuGrafico()
        Dim ruc As String = Nothing
        Factura(ruc)
        Dim frm As New Dashboard()
        Llamar(frm, "Dashboard_Load", frm, EventArgs.Empty)
        ' The expected figure is recomputed from tbl_ventah over the current month, so invoices
        ' from other tests are included too.
        Dim mes = Convert.ToDecimal(Sql("SELECT SUM(venta) FROM tbl_ventah WHERE DATE_FORMAT(fechahora,'%Y-%m') = DATE_FORMAT(CURRENT_DATE,'%Y-%m')"))
        ' It is formatted with "##,##0.00" under the culture set in the constructor, the same way
        ' the label shows it.
        Assert.Equal(mes.ToString("##,##0.00"), CType(Miembro(frm, "LblventasMonto"), Label).Text)
        Dim ch = CType(Miembro(frm, "Ch"), DataVisualization.Charting.Chart)
        ' Some point in the "Venta Bruta" series must equal the month total as a Double.
        Assert.Contains(ch.Series("Venta Bruta").Points.Cast(Of DataVisualization.Charting.DataPoint)(), Function(pt) pt.YValues(0) = CDbl(mes))
    End Sub

    ''' <summary>
    ''' "21" ends in VEINTIUNO, but before MIL it becomes VEINTIUN. "21001.999" rounds to 21002.00,
    ''' so it reads "VEINTIUN MIL DOS CON 00/100". In "1,234.56" the comma is read as a thousands
    ''' separator. 2500000 uses the plural MILLONES, and cents always show as two digits over 100.
    ''' </summary>
    <Theory>
    <InlineData("0", "CERO CON 00/100")>
    <InlineData("21", "VEINTIUNO CON 00/100")>
    <InlineData("100.5", "CIEN CON 50/100")>
    <InlineData("1,234.56", "MIL DOSCIENTOS TREINTA Y CUATRO CON 56/100")>
    <InlineData("21001.999", "VEINTIUN MIL DOS CON 00/100")>
    <InlineData("2500000", "DOS MILLONES QUINIENTOS MIL CON 00/100")>
    Public Sub ImporteEnLetras_ReglasDelCastellano(monto As String, esperado As String)
        Assert.Equal(esperado, MoneyToText.Enletras(monto))
    End Sub

    ' ── ticket de 80 mm: datos del cliente ─────────────────────────────

    ''' <summary>Un cliente sin ubigeo (el de Factura no lo tiene) sale en el ticket PDF de 80 mm con su dirección.</summary>
    <Fact>
    Public Sub Ticket80mm_ClienteSinUbigeo_ImprimeSuDireccion()
        Dim ruc As String = Nothing
        Dim nro = Factura(ruc)
        Declaraciones.Ruta = Carpeta("ticketdir")
        PDFTicket80mm.PdfTickets80mm(1, nro, "01", "", 2, False)
        Dim ticket = TextoPdf(Directory.GetFiles(Declaraciones.Ruta, "*.pdf").Single())
        ' The address that Factura inserts prints after "DIR: " even though the client has no
        ' ubigeo.
        Assert.Contains("DIR: JR. P12 123", ticket)
    End Sub

End Class
