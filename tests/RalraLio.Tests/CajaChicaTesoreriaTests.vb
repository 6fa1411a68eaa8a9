Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Windows.Forms
Imports MySql.Data.MySqlClient
Imports RalraLio

''' <summary>
''' Caja chica y tesorería: una caja chica se abre, recibe su asignación y dos gastos, se
''' liquida, la cierra un administrador y se imprime (PDF A4 y ticket ESC/POS); un estado de cuenta
''' BCP se importa a tesorería. Luego las reglas y los errores en que se apoyan esos trabajos.
''' </summary>
Public Class CajaChicaTesoreriaTests
    ''' <summary>
    ''' Shared, so the count runs across the new instance xUnit builds for each test.
    ''' Interlocked.Increment(_sec) Mod 90 + 10 gives a two-digit suffix for the account numbers:
    ''' the first call gives 1 Mod 90 + 10 = 11 and the 90th gives 10, so two imports made in the
    ''' same tenth of a second still get different accounts.
    ''' </summary>
    Private Shared _sec As Integer = 0

    ''' <summary>
    ''' xUnit runs this constructor before every test, so each test connects to the local
    ''' ralralio_demo database first. A False from Conectar is turned into an exception carrying
    ''' LastConnectErrorMsg, so the test stops before any form or query runs.
    ''' </summary>
    Public Sub New()
        If Not BDTools.Conectar("127.0.0.1", "nanouser", ConstantesDE.EspacioNombres.PassowrdRoot, "ralralio_demo", 3306, False) Then
            Throw New InvalidOperationException("MariaDB: " & BDTools.LastConnectErrorMsg)
        End If
        BDTools._usuarioLogueado = "admin"
    End Sub

    ' ── apoyo ──────────────────────────────────────────────────────────

    Private Shared Sub Gasto(grid As DataGridView, tipo As String, doc As String, proveedor As String, monto As String, desc As String)
        ' Fills an expense row as the user would, with text values placed by column index: 1 type,
        ' 3 document, 5 supplier, 6 amount, 10 description. The other cells stay empty, and these
        ' indexes go wrong without any error if the columns of MGrid are reordered.
        Dim i = grid.Rows.Add()
        grid.Rows(i).Cells(1).Value = tipo
        grid.Rows(i).Cells(3).Value = doc
        grid.Rows(i).Cells(5).Value = proveedor
        grid.Rows(i).Cells(6).Value = monto
        grid.Rows(i).Cells(10).Value = desc
    End Sub

    ''' <summary>Caja nueva con gestor y moneda, su cabecera guardada y una asignación de 500 (o del monto
    ''' dado, sacado de la caja del día cuyo texto empieza por <paramref name="origen"/>; con el tipo
    ''' escrito <paramref name="tipo"/> en vez del tercero de la lista).</summary>
    Private Shared Function CajaAbierta(frm As CajaChica, gestor As String, Optional monto As String = "500", Optional origen As String = Nothing, Optional tipo As String = Nothing) As Integer
        ' Show and DoEvents let the form load and process its pending messages before its fields
        ' are filled in.
        frm.Show()
        Application.DoEvents()
        Miembro(Of TextBox)(frm, "TxtUsuario").Text = gestor
        Miembro(Of ComboBox)(frm, "dtmoneda").SelectedValue = 1
        ' The header has to be saved before the assignment, because the id read from LblNumero
        ' right after is what the caller gets back. CInt throws if the label is still empty.
        Assert.True(CBool(Llamar(frm, "AsegurarCabeceraGuardada")))
        Dim id = CInt(Miembro(Of Label)(frm, "LblNumero").Text)
        ' La asignación entra por el botón «Asignación» (su diálogo se llena como lo haría el usuario).
        ConDialogos(Sub() Llamar(frm, "btnAsignacion_Click", frm, EventArgs.Empty),
                    Function(f)
                        ' Any other dialog raised on the way is simply accepted.
                        If f.Text <> "Nueva Asignación" Then Return Aceptar(f)
                        ' The text boxes are taken by their order in the dialog's Controls
                        ' collection: the first gets the amount and the second the description.
                        Dim cajas = f.Controls.OfType(Of TextBox)().ToList()
                        cajas(0).Text = monto
                        cajas(1).Text = "Fondo de la semana"
                        Dim combos = f.Controls.OfType(Of ComboBox)().ToList()
                        ' With no type given, the third entry (index 2) of the second combo is
                        ' chosen. With one, that text is typed into the combo instead.
                        If tipo Is Nothing Then combos(1).SelectedIndex = 2 Else combos(1).Text = tipo
                        ' The origin item is matched by text starting with origen plus a space, so
                        ' "Caja nro 100123" cannot also pick "Caja nro 1001234". Single throws
                        ' when no item, or more than one, matches.
                        If origen IsNot Nothing Then combos(0).SelectedItem = combos(0).Items.Cast(Of Object)().Single(Function(i) i.ToString().StartsWith(origen & " "))
                        ' The dialog must hold exactly one button. Its click is posted with
                        ' BeginInvoke rather than called here, so it runs from the dialog's
                        ' message loop after this callback returns.
                        Dim guardar = f.Controls.OfType(Of Button)().Single()
                        f.BeginInvoke(New MethodInvoker(AddressOf guardar.PerformClick))
                        Return True
                    End Function)
        Return id
    End Function

    ''' <summary>
    ''' Writes a CSV shaped like a BCP account statement: a header block naming the account as
    ''' "numero - EMPRESA DEMO SAC", its type, currency and balances, a blank line, the movements
    ''' header, then each given row as is. The time to the millisecond in the file name keeps runs
    ''' from sharing a file.
    ''' </summary>
    Private Shared Function BcpExtracto(numero As String, ParamArray movs As String()) As String
        Dim ruta = Path.Combine(Path.GetTempPath(), $"bcp_{numero}_{Now:HHmmssfff}.csv")
        Dim sb As New StringBuilder()
        sb.AppendLine("CUENTA,""" & numero & " - EMPRESA DEMO SAC""")
        sb.AppendLine("TIPO DE CUENTA,Corriente")
        sb.AppendLine("MONEDA,""NUEVOS SOLES""")
        sb.AppendLine("MONEDA,SALDO LIQUIDO,SALDO NO DISPONIBLE,SALDO CONTABLE")
        ' Amounts with a thousands comma are quoted so the comma is not read as a field separator.
        sb.AppendLine("S/,""12,400.28"",0.00,""12,400.28""")
        sb.AppendLine()
        sb.AppendLine("FECHA,FECHA VALUTA,DESCRIPCIÓN OPERACIÓN,MONTO,SALDO,SUCURSAL - AGENCIA,OPERACIÓN - NÚMERO,OPERACIÓN - HORA,USUARIO,UTC,REFERENCIA2")
        For Each m In movs
            sb.AppendLine(m)
        Next
        ' Code page 1252 writes the accented header names (DESCRIPCIÓN, OPERACIÓN) with that
        ' page's bytes rather than UTF-8.
        File.WriteAllText(ruta, sb.ToString(), Encoding.GetEncoding(1252))
        Return ruta
    End Function

    ' ── los trabajos ───────────────────────────────────────────────────

    <Fact>
    Public Sub CajaChica_SeAbreGastaSeLiquidaCierraEImprime()
        ' A new temp folder per run, named to the millisecond, is set as RALRALIO_PRINTER_DIR
        ' before the form is used or anything is printed.
        Dim impresoras = Path.Combine(Path.GetTempPath(), "p07_prn_" & Now.ToString("HHmmssfff"))
        Environment.SetEnvironmentVariable("RALRALIO_PRINTER_DIR", impresoras)
        Dim id As Integer
        Using frm As New CajaChica()
            id = CajaAbierta(frm, "GESTOR P07")
            Assert.Equal("500.00", Miembro(Of TextBox)(frm, "TxtEntregado").Text)

            Dim grid = Miembro(Of DataGridView)(frm, "MGrid")
            ' Document numbers carry minutes, seconds and milliseconds so reruns against the same
            ' database do not repeat a number.
            Gasto(grid, "FACTURA", $"F001-{Now:mmssfff}", "LIBRERIA CENTRAL", "120.00", "Útiles de oficina")
            Gasto(grid, "BOLETA DE VENTA", $"B001-{Now:mmssfff}", "TAXI SEGURO", "80.50", "Movilidad al banco")
            ' The first save stores the two expenses while the box is still a draft.
            Llamar(frm, "Guardar")

            ' The box is liquidated, then closed, with a save after each. Closing straight from a
            ' draft is refused (see the states test). CREAR comes from the header save and each of
            ' the three saves adds one action, which gives CREAR, MODIFICAR, LIQUIDAR, CERRAR.
            Llamar(frm, "SeleccionarEstado", CajaChicaEstados.EST_LIQUIDADA)
            Llamar(frm, "Guardar")
            Llamar(frm, "SeleccionarEstado", CajaChicaEstados.EST_CERRADA)
            Llamar(frm, "Guardar")
            frm.Hide()
        End Using

        ' Expected totals: spent 120.00 + 80.50 = 200.50, and to return 500 − 200.50 = 299.50.
        Dim h = DatabaseHelper.ExecuteQuery("SELECT estado, MontoEntregado, MontoGastado, SaldoaDevolver FROM tbl_cajachicah WHERE id=@id", New MySqlParameter("@id", id)).Rows(0)
        Assert.Equal(CajaChicaEstados.EST_CERRADA, Convert.ToInt32(h("estado")))
        Assert.Equal(500D, Convert.ToDecimal(h("MontoEntregado")))
        Assert.Equal(200.5D, Convert.ToDecimal(h("MontoGastado")))
        Assert.Equal(299.5D, Convert.ToDecimal(h("SaldoaDevolver")))
        Assert.Equal(2L, Convert.ToInt64(Sql("SELECT COUNT(*) FROM tbl_cajachicad WHERE id=@id", New MySqlParameter("@id", id))))
        Dim acciones = DatabaseHelper.ExecuteQuery("SELECT accion FROM tbl_cajachica_auditoria WHERE id_caja=@id ORDER BY id", New MySqlParameter("@id", id)).
            Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString()).ToList()
        Assert.Equal({"CREAR", "MODIFICAR", "LIQUIDAR", "CERRAR"}, acciones)

        ' The PDF is checked only by its first four bytes, the %PDF header.
        Dim pdf = PdfCajaChicaA4.PdfCajaChicaA4Gen(id)
        Assert.Equal("%PDF", Encoding.ASCII.GetString(File.ReadAllBytes(pdf), 0, 4))
        ' The ticket is printed 42 columns wide to the printer named TICKETERA. Its file is
        ' decoded with code page 858 before the supplier and the 200.50 total are searched for.
        Dim esc As New EscPosCajaChica("TICKETERA", 42)
        esc.ImprimirLiquidacion(id, 1)
        Dim ticket = Encoding.GetEncoding(858).GetString(File.ReadAllBytes(RawPrinterHelper.ArchivoDe("TICKETERA")))
        Assert.Contains("LIBRERIA CENTRAL", ticket)
        Assert.Contains("200.50", ticket)
    End Sub

    <Fact>
    Public Sub Asignacion_DesdeUnaCajaAbierta_AnotaElEgresoDeEsaCaja()
        ' Adding NumeroNuevo() to 100000 gives the series that the origin match below finds as
        ' "Caja nro " plus that number.
        Dim serie As Integer = 100000 + NumeroNuevo()
        ' A day cash box dated today is inserted with one movement of 1000 to act as the origin.
        ' The INSERT and LAST_INSERT_ID run in one command, so the id returned is this row's.
        Dim idCajah As Integer = Convert.ToInt32(Sql("INSERT INTO tbl_cajah (serie, Usuario, Fecha, Horaa, Total) VALUES (@s, 'p07', CURDATE(), CURTIME(), 0); SELECT LAST_INSERT_ID();", New MySqlParameter("@s", serie)))
        Sql("INSERT INTO tbl_cajad (id, sec, id_tipmov, Tipo, Monto, id_medio) VALUES (@c, 1, 1, '03', 1000, 1)", New MySqlParameter("@c", idCajah))
        Dim id As Integer
        Using frm As New CajaChica()
            id = CajaAbierta(frm, "GESTOR P07", "300", "Caja nro " & serie)
            Assert.Equal("300.00", Miembro(Of TextBox)(frm, "TxtEntregado").Text)
            frm.Hide()
        End Using
        Dim asig = DatabaseHelper.ExecuteQuery("SELECT monto, id_cajah, cajad_sec FROM tbl_cajachica_asignaciones WHERE id_caja=@id", New MySqlParameter("@id", id)).Rows.Cast(Of DataRow)().Single()
        Assert.Equal(300D, Convert.ToDecimal(asig("monto")))
        Assert.Equal(idCajah, Convert.ToInt32(asig("id_cajah")))
        ' The assignment must be written into the origin box as a 'CC' movement with the sign
        ' reversed, so 300 assigned becomes −300, at the sequence stored in cajad_sec.
        Assert.Equal(-300D, Convert.ToDecimal(Sql("SELECT Monto FROM tbl_cajad WHERE id=@c AND sec=@s AND Tipo='CC'", New MySqlParameter("@c", idCajah), New MySqlParameter("@s", asig("cajad_sec")))))
    End Sub

    <Fact>
    Public Sub Asignacion_ConTipoEscrito_SeGuardaConEseTipo()
        Dim id As Integer
        Using frm As New CajaChica()
            id = CajaAbierta(frm, "GESTOR P07", "120", tipo:="MOVILIDAD")
            Assert.Equal("120.00", Miembro(Of TextBox)(frm, "TxtEntregado").Text)
            frm.Hide()
        End Using
        ' The typed text is stored unchanged as the assignment type.
        Assert.Equal("MOVILIDAD", Convert.ToString(Sql("SELECT tipo FROM tbl_cajachica_asignaciones WHERE id_caja=@id", New MySqlParameter("@id", id))))
    End Sub

    <Fact>
    Public Sub AsignacionACajaDeGastos_AbonaUnaVezElMonto()
        ' An expenses box header is inserted, and its id is written into LblNumero_cchicah of the
        ' Main form that PorDefecto gives before the dialog opens. The label is emptied again
        ' before this form is disposed.
        Dim idGastos = Convert.ToInt32(Sql("INSERT INTO tbl_c_chica_h (serie, fecha, usuario) VALUES (0, NOW(), 'p07'); SELECT LAST_INSERT_ID();"))
        Dim etiqueta = Miembro(Of Label)(PorDefecto(Of Main)(), "LblNumero_cchicah")
        etiqueta.Text = idGastos.ToString()
        ' Only the "Nueva Asignación" dialog is filled: the first text box gets the amount and the
        ' last combo is the origin.
        Using frm As New CajaChica(), r As New Respondedor(Function(f)
                                                                If f.Text <> "Nueva Asignación" Then Return False
                                                                f.Controls.OfType(Of TextBox)().First().Text = "50"
                                                                Dim origen = f.Controls.OfType(Of ComboBox)().Last()
                                                                origen.SelectedIndex = origen.Items.Count - 1 ' otro origen (banco / externo)
                                                                Respondedor.Pulsar(f, "Guardar")
                                                                Return True
                                                            End Function)
            Llamar(frm, "MostrarDialogoAsignacion")
            etiqueta.Text = ""
        End Using
        ' Both the sum of the 'G' lines and the header balance are checked, so crediting the
        ' amount a second time would change both.
        Assert.Equal(5000D, Convert.ToDecimal(Sql("SELECT IFNULL(SUM(importe),0) FROM tbl_c_chica WHERE idcajah=@c AND tipo='G'", New MySqlParameter("@c", idGastos))))
        Assert.Equal(5000D, Convert.ToDecimal(Sql("SELECT saldo FROM tbl_c_chica_h WHERE id=@c", New MySqlParameter("@c", idGastos))))
    End Sub

    <Fact>
    Public Sub EstadoDeCuentaBcp_SeImportaATesoreriaSinDuplicar()
        ' The account number mixes the time, to a tenth of a second, with the _sec suffix, so the
        ' lookup by numero below finds only this test's account.
        Dim numero = "191-" & Now.ToString("HHmmssf") & "-0-" & (Threading.Interlocked.Increment(_sec) Mod 90 + 10)
        ' Three movements of +1,500.00, −320.40 and −12.00, dated 2, 3 and 4 June and written day
        ' first.
        Dim ruta = BcpExtracto(numero,
            "02/06/2025,02/06/2025,DEPOSITO EFECTIVO,""1,500.00"",""12,400.28"",0193 - SAN ISIDRO,0001234,10:15,CAJ01,0,",
            "03/06/2025,03/06/2025,PAGO PROVEEDOR,-320.40,""10,900.28"",0193 - SAN ISIDRO,0001235,11:02,CAJ01,0,FACT F001-99",
            "04/06/2025,04/06/2025,COMISION MANTENIMIENTO,-12.00,""11,220.68"",0000 - LIMA,0001236,00:00,SIST,0,")

        Dim r = TesoreriaImporter.ImportarArchivo(ruta, "tester")
        Assert.True(r.Exitoso, r.Mensaje)
        Assert.Equal(3, r.Nuevos)
        Dim idCuenta = Convert.ToInt32(Sql("SELECT id FROM tbl_tes_cuenta WHERE numero=@n", New MySqlParameter("@n", numero)))
        Dim lote = DatabaseHelper.ExecuteQuery("SELECT filas_total, filas_nuevas, rango_desde FROM tbl_tes_lote WHERE id_cuenta=@c", New MySqlParameter("@c", idCuenta)).Rows(0)
        Assert.Equal(3, Convert.ToInt32(lote("filas_nuevas")))
        ' 02/06/2025 must be read day first: the earliest date of the batch is 2 June, not 6
        ' February.
        Assert.Equal(New Date(2025, 6, 2), Convert.ToDateTime(lote("rango_desde")))

        ' Volver a importar el mismo archivo no duplica movimientos.
        Dim r2 = TesoreriaImporter.ImportarArchivo(ruta, "tester")
        Assert.Equal(0, r2.Nuevos)
        Assert.Equal(3, r2.Duplicados)

        ' La pantalla de tesorería lista la cuenta con su saldo y sus movimientos.
        Using frm As New frmTesoreria()
            ' The account list is a private field read by reflection, so renaming _lvCuentas
            ' breaks this test.
            Dim cuentas = CType(frm.GetType().GetField("_lvCuentas", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(frm), ListView)
            Dim item = cuentas.Items.Cast(Of ListViewItem)().Single(Function(i) CInt(i.Tag) = idCuenta)
            Assert.Equal("BCP", item.Text)
            ' The expected text is formatted with N2 in the current culture, so the comparison
            ' does not hard-code a decimal separator.
            Assert.Equal(12400.28D.ToString("N2"), item.SubItems(6).Text)
            Dim movs = TesoreriaRepo.ListarMovimientos(idCuenta, 500)
            ' The payment keeps its sign: operation 0001235 is stored as −320.40.
            Assert.Equal(-320.4D, Convert.ToDecimal(movs.Rows.Cast(Of DataRow)().Single(Function(m) m("nro_operacion").ToString() = "0001235")("monto")))
        End Using
    End Sub

    <Fact>
    Public Sub ListaDeCuentasBcp_GuardaTitularEstadoYSaldosDeSusColumnas()
        ' Same scheme as the statement test but with prefix 193, so the two tests never share an
        ' account.
        Dim numero = "193-" & Now.ToString("HHmmssf") & "-0-" & (Threading.Interlocked.Increment(_sec) Mod 90 + 10)
        Dim ruta = Path.Combine(Path.GetTempPath(), $"bcp_ctas_{numero}.csv")
        ' An account-list export has a different header, with the holder inside "CUENTA -
        ' TITULAR". The text after " - " must become the holder, and the quoted "5,000.00" and
        ' "5,250.00" must be read as 5000 and 5250.
        File.WriteAllText(ruta, "TIPO DE CUENTA,MONEDA,CUENTA - TITULAR,ESTADO,SALDO LIQUIDO,SALDO NO DISPONIBLE,SALDO CONTABLE" & vbCrLf &
                                $"Corriente,Soles,""{numero} - EMPRESA DEMO SAC"",ACTIVA,""5,000.00"",250.00,""5,250.00""" & vbCrLf)
        Dim r = TesoreriaImporter.ImportarArchivo(ruta, "tester")
        Assert.True(r.Exitoso, r.Mensaje)
        Dim c = DatabaseHelper.ExecuteQuery("SELECT titular, estado, saldo_liquido, saldo_no_disp, saldo_contable FROM tbl_tes_cuenta WHERE numero=@n", New MySqlParameter("@n", numero)).Rows(0)
        Assert.Equal("EMPRESA DEMO SAC", c("titular").ToString())
        Assert.Equal("ACTIVA", c("estado").ToString())
        Assert.Equal({5000D, 250D, 5250D}, {Convert.ToDecimal(c("saldo_liquido")), Convert.ToDecimal(c("saldo_no_disp")), Convert.ToDecimal(c("saldo_contable"))})
    End Sub

    ' ── reglas y errores ───────────────────────────────────────────────

    <Fact>
    Public Sub Estados_SoloBorradorSeEditaYCerrarEsDeAdministrador()
        Assert.True(CajaChicaEstados.PuedeTransicionar(CajaChicaEstados.EST_BORRADOR, CajaChicaEstados.EST_LIQUIDADA, "CAJERO"))
        ' Not even an administrator may close a box that is still a draft.
        Assert.False(CajaChicaEstados.PuedeTransicionar(CajaChicaEstados.EST_BORRADOR, CajaChicaEstados.EST_CERRADA, "ADMINISTRADOR"))
        Assert.False(CajaChicaEstados.PuedeTransicionar(CajaChicaEstados.EST_LIQUIDADA, CajaChicaEstados.EST_CERRADA, "CAJERO"))
        ' The role is compared regardless of case and trailing spaces: "administrador " passes
        ' where "CAJERO" does not.
        Assert.True(CajaChicaEstados.PuedeTransicionar(CajaChicaEstados.EST_LIQUIDADA, CajaChicaEstados.EST_CERRADA, "administrador "))
        Assert.Empty(CajaChicaEstados.DestinosValidos(CajaChicaEstados.EST_ANULADA))
        Assert.False(CajaChicaEstados.EsEditable(CajaChicaEstados.EST_LIQUIDADA))
    End Sub

    <Fact>
    Public Sub CajaSinAsignacion_NoSeGuardaYCajaCerradaNoAdmiteAsignaciones()
        Using frm As New CajaChica()
            frm.Show()
            Application.DoEvents()
            Miembro(Of TextBox)(frm, "TxtUsuario").Text = "GESTOR P07"
            Miembro(Of ComboBox)(frm, "dtmoneda").SelectedValue = 1
            ' Rows of the whole table are counted before and after, so the refused save must write
            ' no header at all when no assignment was made.
            Dim antes = Convert.ToInt64(Sql("SELECT COUNT(*) FROM tbl_cajachicah"))
            Llamar(frm, "Guardar")
            Assert.Equal(antes, Convert.ToInt64(Sql("SELECT COUNT(*) FROM tbl_cajachicah")))

            ' Una caja ya liquidada no recibe asignaciones: el aviso se muestra y no se escribe nada.
            frm.GetType().GetField("_estadoCargado", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(frm, CajaChicaEstados.EST_LIQUIDADA)
            Dim aviso As String = Nothing
            ' Every dialog is accepted and its caption kept, so aviso holds the caption of the
            ' last one shown.
            ConDialogos(Sub() Llamar(frm, "cmdNuevaAsignacion_Click", frm, EventArgs.Empty),
                        Function(f)
                            aviso = f.Text
                            Return Aceptar(f)
                        End Function)
            Assert.Equal("Caja Cerrada", aviso)
            frm.Hide()
        End Using
    End Sub

    <Fact>
    Public Sub CajaNuevaQueNoSePudoGuardar_AlReintentarSeCreaDeNuevo()
        Using frm As New CajaChica()
            frm.Show()
            Application.DoEvents()
            Miembro(Of TextBox)(frm, "TxtUsuario").Text = "GESTOR P07"
            Miembro(Of ComboBox)(frm, "dtmoneda").SelectedValue = 1
            Miembro(Of TextBox)(frm, "TxtEntregado").Text = "100.00"
            Dim grid = Miembro(Of DataGridView)(frm, "MGrid")
            ' Una descripción más larga que su columna hace fallar el detalle y se revierte la cabecera.
            Dim larga As New String("x"c, 501)
            Gasto(grid, "FACTURA", $"F001-{Now:mmssfff}", "LIBRERIA CENTRAL", "20.00", larga)
            Llamar(frm, "Guardar")
            ' The empty LblNumero shows that the header was rolled back and the form kept no id.
            Assert.Equal("", Miembro(Of Label)(frm, "LblNumero").Text)

            ' The row is found by its description. Equals is called on larga, so a row whose cell
            ' holds Nothing just gives False instead of throwing.
            grid.Rows.Cast(Of DataGridViewRow)().Single(Function(f) larga.Equals(f.Cells(10).Value)).Cells(10).Value = "Útiles de oficina"
            ' Saving again must create the header afresh, with the typed 100.00 and only the one
            ' corrected expense.
            Llamar(frm, "Guardar")
            Dim id = CInt(Miembro(Of Label)(frm, "LblNumero").Text)
            Assert.Equal(100D, Convert.ToDecimal(Sql("SELECT MontoEntregado FROM tbl_cajachicah WHERE id=@id", New MySqlParameter("@id", id))))
            Assert.Equal(1L, Convert.ToInt64(Sql("SELECT COUNT(*) FROM tbl_cajachicad WHERE id=@id", New MySqlParameter("@id", id))))
            frm.Hide()
        End Using
    End Sub

    <Fact>
    Public Sub Importacion_ArchivoAjenoOSinCuenta_SeRechaza()
        ' A CSV with neither a statement header nor an account-list header is refused as an
        ' unknown format.
        Dim ajeno = Path.Combine(Path.GetTempPath(), "p07_ajeno.csv")
        File.WriteAllText(ajeno, "codigo,nombre" & vbCrLf & "1,uno" & vbCrLf)
        Dim r = TesoreriaImporter.ImportarArchivo(ajeno, "tester")
        Assert.False(r.Exitoso)
        Assert.Contains("Formato no reconocido", r.Mensaje)

        Dim sinCuenta = Path.Combine(Path.GetTempPath(), "p07_sincuenta.csv")
        ' This file has the movements header, without accents, but no CUENTA block, so it is
        ' refused for the missing account rather than as an unknown format.
        File.WriteAllText(sinCuenta, "FECHA,FECHA VALUTA,DESCRIPCION OPERACION,MONTO,SALDO" & vbCrLf & "02/06/2025,02/06/2025,DEPOSITO,10.00,10.00" & vbCrLf)
        Dim r2 = TesoreriaImporter.ImportarArchivo(sinCuenta, "tester")
        Assert.False(r2.Exitoso)
        Assert.Contains("No se pudo leer la cuenta", r2.Mensaje)
    End Sub

End Class
