Imports System.IO
Imports System.Windows.Forms
Imports RalraLio

''' <summary>
''' Inventario y catálogos: un artículo se crea, se pone en una lista de precios, entra a un
''' almacén, sale por un ajuste aprobado y muestra el stock correcto; luego el conteo físico, los
''' tipos de movimiento, el stock a una fecha, el ingreso sin orden de compra, la tabla 10 SUNAT,
''' el tipo de cambio (contra el servicio local stubs/TipoCambioApi), las promociones, los almacenes
''' y los catálogos; después las reglas y errores en que se apoyan esos trabajos.
''' </summary>
Public Class InventarioCatalogosTests
    ''' <summary>
    ''' Shared by every test in the class, so it survives the fresh instance xUnit builds for each
    ''' test; Codigo bumps it on every call, and the movement-type test folds its last digit into a
    ''' new id.
    ''' </summary>
    Private Shared _sec As Integer = 0

    ''' <summary>
    ''' Runs before each test, so every test starts connected to the demo company database rather
    ''' than to the central one.
    ''' </summary>
    Public Sub New()
        TestDb.ConectarEmpresa()
    End Sub

    ' ── apoyo ──────────────────────────────────────────────────────────

    Private Shared Function Mensaje() As String
        ' Reads the status label of the default Main instance, where forms such as Articulo leave
        ' their error text; the article tests check it after a refused save.
        Return Miembro(Of ToolStripStatusLabel)(PorDefecto(Of Main)(), "LblMensaje").Text
    End Function

    ''' <summary>Contesta Sí / Aceptar a los cuadros de mensaje.</summary>
    Private Shared Function Si(f As Form) As Boolean
        ' Setting DialogResult on a form shown modally closes it with that result, so this one
        ' answer serves both message boxes and the programme's confirmation dialogs.
        f.DialogResult = DialogResult.Yes
        Return True
    End Function

    Private Shared Function Codigo(prefijo As String) As String
        ' Incrementing before use means the first code of a run already carries 1, and two codes
        ' made in the same millisecond still differ.
        _sec += 1
        ' The code is prefix, clock to the millisecond, then counter: prefix "ART" at 14:03:22.517
        ' with the counter at 3 gives "ART1403225173".
        Return $"{prefijo}{Now:HHmmssfff}{_sec}"
    End Function

    Private Shared Function Stock(alm As Integer, art As String) As Decimal
        ' A Nothing result falls back to 0D before the conversion, so an article with no stock row
        ' in that warehouse reads as zero stock instead of throwing.
        Return Convert.ToDecimal(If(Sql("SELECT Stock_Dispo FROM tbl_stock WHERE id_almacen=@a AND id_articulo=@i", Parametro("@a", alm), Parametro("@i", art)), 0D))
    End Function

    ''' <summary>Un artículo con sus catálogos sembrados (para los trabajos que parten de uno).</summary>
    Private Shared Function Articulo(descripcion As String) As String
        ' The code comes from Codigo, so each call yields a new article even when two tests use
        ' the same description.
        Dim id = Codigo("A")
        ' Fixed catalogue ids (type '01', unit '01', category, subcategory, brand, model and tax
        ' 1) plus inventoried and active flags; the demo database must already hold those rows.
        Sql("INSERT INTO tbl_articulos (id, Descripcion, Umedida, id_tipart, id_categorias, id_subcategoria, id_marcas, id_modelo, id_tax, Inventariable, estado) " &
            "VALUES (@i, @d, '01', '01', 1, 1, 1, 1, 1, 1, 1)", Parametro("@i", id), Parametro("@d", descripcion))
        Return id
    End Function

    ''' <summary>Una línea de kárdex como la escribe RegInventarioItem; los triggers mueven el stock.</summary>
    Private Shared Sub Linea(alm As Integer, clase As String, tipo As Integer, voucher As Integer, sec As Integer, art As String, cant As Decimal, costo As Decimal)
        ' Only the detail row is written, with Total 0, currency 1 and state 1; the stock and
        ' average-cost checks that follow depend on the database reacting to this row alone.
        Sql("INSERT INTO tbl_inventad (id_almacen, clasemov, id_tipmov, voucher, Secuencia, id_articulo, Cantidad, Costocompra, Total, id_moneda, estado) " &
            "VALUES (@a, @c, @t, @v, @s, @i, @q, @k, 0, 1, 1)",
            Parametro("@a", alm), Parametro("@c", clase), Parametro("@t", tipo), Parametro("@v", voucher), Parametro("@s", sec), Parametro("@i", art), Parametro("@q", cant), Parametro("@k", costo))
    End Sub

    Private Shared Function Voucher(alm As Integer, clase As String) As Integer
        ' Next free voucher for that warehouse and class, shifted by 1000: with a highest voucher
        ' of 41 it returns 42 + 1000 = 1042. Callers needing two vouchers use the result and the
        ' result plus one.
        Return Convert.ToInt32(Sql("SELECT IFNULL(MAX(Voucher),0)+1 FROM tbl_inventah WHERE id_almacen=@a AND ClaseMov=@c", Parametro("@a", alm), Parametro("@c", clase))) + 1000
    End Function

    ''' <summary>Un ajuste enviado a aprobación desde su formulario; devuelve su número.</summary>
    Private Shared Function AjustePendiente(art As String, clase As Integer, cantidad As String) As Integer
        Using frm As New frmAjusteInventario()
            ' Showing the form and pumping messages lets its Load run and fill the combos before
            ' the test picks items from them.
            frm.Show()
            Application.DoEvents()
            Dim alm = Miembro(Of ComboBox)(frm, "cboAlmacen")
            ' Picks the warehouse by its displayed text; if no item reads "ALMACEN PRINCIPAL",
            ' FindIndex gives -1 and the combo is left with no selection.
            alm.SelectedIndex = alm.Items.Cast(Of Object)().ToList().FindIndex(Function(o) o.ToString() = "ALMACEN PRINCIPAL")
            Miembro(Of ComboBox)(frm, "cboClase").SelectedIndex = clase
            Miembro(Of ComboBox)(frm, "cboMotivo").SelectedItem = "MERMA"
            Miembro(Of TextBox)(frm, "txtJustificacion").Text = "Merma detectada en la revisión semanal"
            Dim grid = Miembro(Of DataGridView)(frm, "grid")
            Dim i = grid.Rows.Add()
            grid.Rows(i).Cells("Articulo").Value = art
            ' The cell is filled in code, so the form's own CellEndEdit handler is called by hand
            ' to react to the article code as if typed; the quantity is set only after it.
            Llamar(frm, "grid_CellEndEdit", grid, New DataGridViewCellEventArgs(grid.Columns("Articulo").Index, i))
            grid.Rows(i).Cells("Cantidad").Value = cantidad
            ' The state passed to Guardar decides whether the adjustment is saved as a draft or
            ' sent for approval.
            Llamar(frm, "Guardar", "PENDIENTE")
        End Using
        ' The new adjustment is taken as the highest id requested by 'admin', which holds only
        ' while the session user is admin and nothing else saves an adjustment in between.
        Return Convert.ToInt32(Sql("SELECT MAX(id) FROM tbl_ajustes_inventario WHERE solicitante='admin'"))
    End Function

    ''' <summary>Aprueba el ajuste desde el panel de aprobación, contestando Sí a la confirmación.</summary>
    Private Shared Sub Aprobar(idAjuste As Integer)
        Using frm As New frmAprobarAjustes()
            frm.Show()
            Application.DoEvents()
            Dim grid = Miembro(Of DataGridView)(frm, "gridPend")
            ' Single fails the test at once if the adjustment is missing from the pending grid or
            ' appears twice.
            Dim fila = grid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CInt(r.Cells("Id").Value) = idAjuste)
            ' Making a cell of that row current is what selects the adjustment the approve handler
            ' acts on.
            grid.CurrentCell = fila.Cells("Id")
            ' The click handler is called directly, and its confirmation box is answered by Si.
            ConDialogos(Sub() Llamar(frm, "btnAprobar_Click", frm, EventArgs.Empty), AddressOf Si)
        End Using
    End Sub

    ' ── los trabajos ───────────────────────────────────────────────────

    ' El artículo se crea, se precia, entra, sale y muestra su stock.
    <Fact>
    Public Sub Articulo_SeCreaSePreciaEntraSaleYMuestraSuStock()
        ' A fresh code, so the save below creates a new article instead of colliding with one from
        ' an earlier run.
        Dim cod = Codigo("ART")
        ' La ficha del artículo, marcada en la lista general.
        Using frm As New Articulo()
            ' The "Nuevo" tag makes the form treat the save as an insert; Load is called directly
            ' without showing the form.
            frm.Tag = "Nuevo"
            Llamar(frm, "Articulo_Load", frm, EventArgs.Empty)
            Miembro(Of TextBox)(frm, "TxtCodigo").Text = cod
            Miembro(Of TextBox)(frm, "TxtDescripcion").Text = "galleta de avena"
            For Each c In {"TxtTipo:01", "TxtUmedida:01", "TxtCategoria:1", "TxtSubcategoria:1", "TxtMarca:1", "TxtModelo:1", "TxtTax:1",
                           "TxtComis:0", "TxtAlto:0", "Txtlargo:0", "TxtAncho:0", "TxtVolumen:0", "TxtPeso:0"}
                ' Each entry is "control:value", split on the colon; zeros fill the commission and
                ' dimension boxes.
                Miembro(Of TextBox)(frm, c.Split(":"c)(0)).Text = c.Split(":"c)(1)
            Next
            Dim listas = Miembro(Of DataGridView)(frm, "DtListas")
            ' Ticks the X column on the grid row whose first cell is 1, which the assertion below
            ' reads as price list 1.
            listas.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CInt(r.Cells(0).Value) = 1).Cells("X").Value = True
            Llamar(frm, "CmdSave_Click", frm, EventArgs.Empty)
        End Using
        ' The saved description comes back in upper case even though it was typed in lower case.
        Assert.Equal("GALLETA DE AVENA", Sql("SELECT Descripcion FROM tbl_articulos WHERE id=@i", Parametro("@i", cod)))
        Assert.Equal(1L, Convert.ToInt64(Sql("SELECT COUNT(*) FROM tbl_listadepreciosdn WHERE id=1 AND id_articulo=@i", Parametro("@i", cod))))

        ' El precio con IGV se escribe en la lista; el valor sin IGV sale de él.
        Using frm As New PreciosLista()
            frm.Show()
            Application.DoEvents()
            ' Price list 1 and the new code narrow Buscar to the single row checked next.
            Miembro(Of ComboBox)(frm, "DtLp").SelectedValue = 1
            Miembro(Of TextBox)(frm, "TxtId").Text = cod
            frm.Buscar()
            Dim grid = Miembro(Of DataGridView)(frm, "DgList")
            ' The grid's blank new-entry row is excluded from the count.
            Assert.Equal(1, grid.Rows.Cast(Of DataGridViewRow)().Count(Function(r) Not r.IsNewRow))
            ' Column 6 takes the price with IGV; the edit handler must then derive the value
            ' without tax.
            grid.Rows(0).Cells(6).Value = "11.80"
            Llamar(frm, "DgList_CellEndEdit", grid, New DataGridViewCellEventArgs(6, 0))
        End Using
        Assert.Equal(11.8D, Convert.ToDecimal(Sql("SELECT Precio FROM tbl_listadepreciosdn WHERE id=1 AND id_articulo=@i", Parametro("@i", cod))))
        ' 11.80 / 1.18 = 10.00, the value without IGV at an 18% rate.
        Assert.Equal(10D, Convert.ToDecimal(Sql("SELECT ROUND(Valv,2) FROM tbl_listadepreciosdn WHERE id=1 AND id_articulo=@i", Parametro("@i", cod))))

        ' Un ingreso por compra de 12 unidades a 4.50 desde Movimientos.
        Dim inv = PorDefecto(Of Inventario)()
        ' Declared outside the Try so the voucher number is still in scope for the assertion after
        ' Finally.
        Dim vale As Integer
        Try
            ' PorDefecto hands back a default instance, so the tag and selections are set on the
            ' same form other tests reuse.
            inv.Tag = "Nuevo"
            inv.Show()
            Application.DoEvents()
            Miembro(Of ComboBox)(inv, "DtAlm").SelectedValue = 1
            ' Passing through index 1 before 0 makes sure the change to 0 raises the class-changed
            ' event even if the combo already sat at 0.
            Miembro(Of ComboBox)(inv, "DtClase").SelectedIndex = 1
            Miembro(Of ComboBox)(inv, "DtClase").SelectedIndex = 0
            Miembro(Of ComboBox)(inv, "DtTipo").SelectedValue = 1
            ' The voucher number the form proposes is read before saving and used afterwards to
            ' find the saved header.
            vale = CInt(Miembro(Of TextBox)(inv, "TxtDato2").Text)
            ConDialogos(Sub() Llamar(inv, "NuevoItem"),
                        Function(f)
                            ' Any form other than the item entry dialog is answered Yes.
                            If TypeOf f IsNot RegInventarioItem Then Return Si(f)
                            ' BeginInvoke defers the filling until the dialog runs its own message
                            ' loop; it then enters code, 12 units and cost 4.50, accepts and
                            ' closes.
                            f.BeginInvoke(Sub()
                                              Miembro(Of TextBox)(f, "TxtCodigo").Text = cod
                                              Miembro(Of TextBox)(f, "TxtCantidad").Text = "12"
                                              Miembro(Of TextBox)(f, "TxtCosto").Text = "4.50"
                                              Miembro(Of Button)(f, "CmdAceptar").PerformClick()
                                              f.Close()
                                          End Sub)
                            Return True
                        End Function)
            ' The typed reference is stored upper-cased in Referencia1.
            Miembro(Of TextBox)(inv, "TxtRef1").Text = "factura f001-77"
            ' Guardar writes the header and lines; the stock check follows the save.
            Llamar(inv, "Guardar")
        Finally
            ' Closing in Finally keeps a failed step from leaving the default instance open for
            ' the next test that asks PorDefecto for it.
            inv.Close()
        End Try
        ' Warehouse 1 now holds the 12 units entered.
        Assert.Equal(12D, Stock(1, cod))
        Assert.Equal("FACTURA F001-77", Sql("SELECT Referencia1 FROM tbl_inventah WHERE id_almacen=1 AND ClaseMov='Ingreso' AND Voucher=@v", Parametro("@v", vale)))

        ' Una merma de 5 se pide, se aprueba y descuenta el stock al costo promedio.
        Dim idAj = AjustePendiente(cod, 0, "5")
        ' Before approval the adjustment sits in PENDIENTE.
        Assert.Equal("PENDIENTE", Sql("SELECT estado FROM tbl_ajustes_inventario WHERE id=@i", Parametro("@i", idAj)))
        Aprobar(idAj)
        Assert.Equal("APROBADO", Sql("SELECT estado FROM tbl_ajustes_inventario WHERE id=@i", Parametro("@i", idAj)))
        ' The approved shrinkage posts a Salida line in the same warehouse and voucher; its total
        ' is 5 × 4.50 = 22.50 at the average cost.
        Assert.Equal(22.5D, Convert.ToDecimal(Sql("SELECT Total FROM tbl_inventad d JOIN tbl_ajustes_inventario a ON a.Voucher=d.Voucher AND d.ClaseMov='Salida' AND d.id_almacen=a.id_almacen WHERE a.id=@i", Parametro("@i", idAj))))

        ' La consulta de stock muestra las 7 que quedan y su costo promedio.
        Using frm As New Stock()
            frm.Show()
            Application.DoEvents()
            Miembro(Of ComboBox)(frm, "DtAlm").SelectedValue = 1
            Miembro(Of TextBox)(frm, "TxtId").Text = cod
            ' BuscarStock is public and is called directly after setting warehouse and code.
            frm.BuscarStock()
            Dim fila = Miembro(Of ListView)(frm, "LstDetalle").Items.Cast(Of ListViewItem)().Single()
            ' 12 entered minus 5 written off leaves 7 in the eighth column.
            Assert.Equal(7D, CDec(fila.SubItems(7).Text))
            ' With a single entry at 4.50 and an exit at average cost, the average stays 4.50.
            Assert.Equal(4.5D, CDec(fila.SubItems(8).Text))
        End Using
    End Sub

    ' En la ficha de un artículo guardado se agregan dos componentes desde su pestaña y se
    ' elimina una de sus dos zonas.
    <Fact>
    Public Sub Articulo_AgregaDosComponentesYEliminaUnaZona()
        ' A parent article and two that will become its components.
        Dim padre = Articulo("COMBO DESAYUNO"), pan = Articulo("PAN DEL COMBO"), cafe = Articulo("CAFE DEL COMBO")
        ' Two logistics rows for the parent: warehouse 1 zone 1 and warehouse 2 zone 2.
        Sql("INSERT INTO tbl_articulos_logistica (id_material, id_almacen, id_zona) VALUES (@i, 1, 1), (@i, 2, 2)", Parametro("@i", padre))
        Using frm As New Articulo()
            ' Tag and code are set before Show so Load opens the saved article in edit mode.
            frm.Tag = "Editar"
            Miembro(Of TextBox)(frm, "TxtCodigo").Text = padre
            frm.Show()
            Application.DoEvents()
            Dim boton = Miembro(Of ToolStripButton)(frm, "btnAddComponente")
            Dim tabs = Miembro(Of TabControl)(frm, "TabControl1")
            ' Selects the tab whose controls include the toolbar that owns the add-component
            ' button, then fires the tab click handler, which decides whether that button is
            ' enabled.
            tabs.SelectedTab = tabs.TabPages.Cast(Of TabPage)().Single(Function(t) TodosLosControles(t).Contains(boton.Owner))
            Clic(frm, "TabControl1_Click")
            Assert.True(boton.Enabled)
            ' Each pair is "component code=quantity": 2 of the bread and 1 of the coffee.
            For Each c In {pan & "=2", cafe & "=1"}
                ConDialogos(Sub() Clic(frm, "btnAddComponente_Click"),
                            Function(f)
                                ' The add-component dialog is the only form filled; other forms
                                ' get Yes.
                                If TypeOf f IsNot ArticuloComp Then Return Si(f)
                                f.BeginInvoke(Sub()
                                                  ' TxtDato0 takes the component code and TxtDato4 its
                                                  ' quantity.
                                                  Miembro(Of TextBox)(f, "TxtDato0").Text = c.Split("="c)(0)
                                                  Miembro(Of TextBox)(f, "TxtDato4").Text = c.Split("="c)(1)
                                                  Clic(f, "CmdAceptar_Click")
                                              End Sub)
                                Return True
                            End Function)
            Next
            ' Both components appear in the detail list before the form closes.
            Assert.Equal(2, Miembro(Of ListView)(frm, "LstDetalle").Items.Count)
            Dim zonas = Miembro(Of ListView)(frm, "lstZona")
            ' The zone list's parent tab is selected so it is visible when the delete handler
            ' runs.
            tabs.SelectedTab = CType(zonas.Parent, TabPage)
            zonas.Items.Cast(Of ListViewItem)().Single(Function(i) i.Text = "2").Selected = True
            Clic(frm, "btneliminarZona_Click")
            ' Only zone "1" remains listed after deleting zone "2".
            Assert.Equal("1", zonas.Items.Cast(Of ListViewItem)().Single().Text)
        End Using
        ' The stored component quantities add to 2 + 1 = 3.
        Assert.Equal(3D, Convert.ToDecimal(Sql("SELECT SUM(Cantidad) FROM tbl_artcomponente WHERE id_padre=@i AND id_articulo IN (@p, @c)", Parametro("@i", padre), Parametro("@p", pan), Parametro("@c", cafe))))
        ' The warehouse 1 row survives and, per the next check, it is the only logistics row left.
        Assert.Equal(1L, Convert.ToInt64(Sql("SELECT COUNT(*) FROM tbl_articulos_logistica WHERE id_material=@i AND id_almacen=1", Parametro("@i", padre))))
        Assert.Equal(1L, Convert.ToInt64(Sql("SELECT COUNT(*) FROM tbl_articulos_logistica WHERE id_material=@i", Parametro("@i", padre))))
    End Sub

    ' En una lista de precios se agregan dos artículos escribiendo su código en la fila nueva y
    ' luego su precio; un código que no existe se rechaza con el aviso del programa.
    <Fact>
    Public Sub ListaPrecios_AgregaDosArticulosYRechazaUnCodigoDesconocido()
        ' The unknown code has no prefix after "NOEXISTE", only the clock and counter from Codigo.
        Dim arts = {Articulo("MANZANA EN LISTA"), Articulo("PERA EN LISTA")}, falso = "NOEXISTE" & Codigo("")
        Using frm As New PreciosLista()
            frm.Show()
            Application.DoEvents()
            Dim avisos As New Respondedor()                                  ' after Show: it closes the windows it sees open
            ' Price list 1 is loaded in full; new rows are then typed into its blank row.
            Miembro(Of ComboBox)(frm, "DtLp").SelectedValue = 1
            frm.Buscar()
            Dim grid = Miembro(Of DataGridView)(frm, "DgList")
            ' Mimics real typing: makes the cell current, opens its editor, writes the text and
            ' commits, unlike setting Value directly.
            Dim escribir = Sub(fila As Integer, col As Integer, texto As String)
                               grid.CurrentCell = grid.Rows(fila).Cells(col)
                               grid.BeginEdit(True)
                               grid.EditingControl.Text = texto
                               grid.EndEdit()
                               ' About 100 ms of message pumping lets the grid commit the row and
                               ' run its handler again before the next cell is typed.
                               For i = 1 To 10 : Application.DoEvents() : Threading.Thread.Sleep(10) : Next   ' the grid commits the row and the handler runs again
                           End Sub
            ' Two known codes with their prices, then one unknown code without a price.
            For Each c In {arts(0) & "=2.36", arts(1) & "=5.90", falso}
                ' NewRowIndex is read on each pass because every accepted code moves the blank row
                ' down.
                Dim fila = grid.NewRowIndex
                escribir(fila, 1, c.Split("="c)(0))
                ' Only entries with "=" get a price; the unknown code is typed and left.
                If c.Contains("=") Then escribir(fila, 6, c.Split("="c)(1))
            Next
            ' The refusal reaches the user through the programme's message, which Respondedor
            ' collected.
            Assert.Contains(avisos.Mensajes, Function(m) m.Contains("Este código no existe en la maestra"))
            ' The rejected code must not stay in the grid.
            Assert.DoesNotContain(grid.Rows.Cast(Of DataGridViewRow)(), Function(r) Convert.ToString(r.Cells(1).Value) = falso)
            ' The search button stays usable after the refusal.
            Assert.True(Miembro(Of ToolStripButton)(frm, "btnBuscar").Enabled)
            avisos.Dispose()
        End Using
        ' Each entry is "code=price=expected value": 2.36 / 1.18 = 2 and 5.90 / 1.18 = 5.
        For Each a In {arts(0) & "=2.36=2", arts(1) & "=5.90=5"}
            Dim p = a.Split("="c)
            Assert.Equal(CDec(p(1)), Convert.ToDecimal(Sql("SELECT Precio FROM tbl_listadepreciosdn WHERE id=1 AND id_articulo=@i", Parametro("@i", p(0)))))
            Assert.Equal(CDec(p(2)), Convert.ToDecimal(Sql("SELECT ROUND(Valv,2) FROM tbl_listadepreciosdn WHERE id=1 AND id_articulo=@i", Parametro("@i", p(0)))))
        Next
        ' No price-list row at all exists for the unknown code.
        Assert.Equal(0L, Convert.ToInt64(Sql("SELECT COUNT(*) FROM tbl_listadepreciosdn WHERE id_articulo=@i", Parametro("@i", falso))))
    End Sub

    ' El valor sin IGV sigue al precio editado en la lista: un precio llevado a cero lo deja en cero, y una
    ' tasa de IGV con decimales (10.5) lo da con esa tasa entera.
    <Fact>
    Public Sub ListaPrecios_ElValorSinIgvSigueAlPrecioEditado()
        ' The global IGV rate is saved so Finally can restore it for the tests that follow.
        Dim art = Articulo("LIMON EN LISTA"), tasa = Conexion.FactorIGV
        ' Positional insert into every column of the price list: list 1, the article, value 10,
        ' price 11.8, rate 18, then zeros and a 1.
        Sql("INSERT INTO tbl_listadepreciosdn VALUES (1, @i, 10, 11.8, 18, 0, 0, 0, 1, 0)", Parametro("@i", art))
        ' Reads the stored value without IGV rounded to two decimals, as a fresh query each time.
        Dim valv = Function() Convert.ToDecimal(Sql("SELECT ROUND(Valv,2) FROM tbl_listadepreciosdn WHERE id=1 AND id_articulo=@i", Parametro("@i", art)))
        Try
            Using frm As New PreciosLista()
                frm.Show()
                Application.DoEvents()
                Miembro(Of ComboBox)(frm, "DtLp").SelectedValue = 1
                Miembro(Of TextBox)(frm, "TxtId").Text = art
                frm.Buscar()
                Dim grid = Miembro(Of DataGridView)(frm, "DgList")
                ' A price of zero must carry the value without IGV to zero as well.
                grid.Rows(0).Cells(6).Value = "0"
                Llamar(frm, "DgList_CellEndEdit", grid, New DataGridViewCellEventArgs(6, 0))
                Assert.Equal(0D, Convert.ToDecimal(Sql("SELECT Precio FROM tbl_listadepreciosdn WHERE id=1 AND id_articulo=@i", Parametro("@i", art))))
                Assert.Equal(0D, valv())
                ' A fractional rate is set to check the handler uses it whole.
                Conexion.FactorIGV = 10.5
                grid.Rows(0).Cells(6).Value = "11.05"
                Llamar(frm, "DgList_CellEndEdit", grid, New DataGridViewCellEventArgs(6, 0))
                ' 11.05 / 1.105 = 10.00; a rate cut to 10 would give 11.05 / 1.10 = 10.045, stored
                ' as 10.05.
                Assert.Equal(10D, valv())
            End Using
        Finally
            ' Restored even when an assertion fails, since FactorIGV is shared by every later
            ' test.
            Conexion.FactorIGV = tasa
        End Try
    End Sub

    ' El stock a una fecha no cuenta lo que entró después.
    <Fact>
    Public Sub StockFecha_ReconstruyeElStockDeUnDiaPasado()
        Dim art = Articulo("HARINA A FECHA")
        ' Two vouchers are needed: this one and the next number.
        Dim v1 = Voucher(1, "Ingreso")
        Linea(1, "Ingreso", 1, v1, 1, art, 8D, 2D)
        ' The first entry's header is moved three days back; the second entry keeps the current
        ' time.
        Sql("UPDATE tbl_inventah SET FechaHora = NOW() - INTERVAL 3 DAY WHERE id_almacen=1 AND ClaseMov='Ingreso' AND Voucher=@v", Parametro("@v", v1))
        Linea(1, "Ingreso", 1, v1 + 1, 1, art, 5D, 2D)
        Using frm As New StockFecha()
            frm.Show()
            Application.DoEvents()
            ' A cut-off two days back falls after the first entry and before the second.
            Miembro(Of DateTimePicker)(frm, "TxtHasta").Value = Now.AddDays(-2)
            frm.BuscarStock()
            Dim fila = Miembro(Of ListView)(frm, "LstDetalle").Items.Cast(Of ListViewItem)().Single(Function(i) i.SubItems(2).Text = art)
            ' Only the 8 units entered before the cut-off count.
            Assert.Equal(8D, CDec(fila.SubItems(5).Text))
        End Using
        ' The live stock still shows both entries: 8 + 5 = 13.
        Assert.Equal(13D, Stock(1, art))
    End Sub

    ' El kárdex (PDF de Stock) de un almacén que no es el de la sesión lleva en su cabecera ese almacén.
    <Fact>
    Public Sub Kardex_DeOtroAlmacenNombraEseAlmacen()
        Dim art = Articulo("AZUCAR KARDEX")
        ' The movement goes to warehouse 2 while the session is set to warehouse 1 next.
        Linea(2, "Ingreso", 1, Voucher(2, "Ingreso"), 1, art, 4D, 3D)
        Conexion.id_almacen = 1
        UsarLogoDePrueba()
        Dim pdf As String
        Using r As New Respondedor()
            ' The kardex is asked for warehouse 2 and written to the temp folder with its trailing
            ' slash trimmed.
            pdf = PDFInvocador.PdfKardex(2, art, Path.GetTempPath().TrimEnd("/"c))
            ' No message box may appear while the PDF is built.
            Assert.Empty(r.Mensajes)
        End Using
        ' pdftotext with "-" as output writes the text to standard output; -layout keeps the
        ' header words on one line.
        Dim psi As New Diagnostics.ProcessStartInfo("pdftotext", "-layout """ & pdf.Replace("\", "/") & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p = Diagnostics.Process.Start(psi)
            ' The header must name warehouse 2, not the session's warehouse 1.
            Assert.Contains("2 ALMACEN TIENDA", p.StandardOutput.ReadToEnd())
        End Using
    End Sub

    ' Una toma de inventario se registra, se inicia y muestra lo contado contra el stock.
    <Fact>
    Public Sub ConteoFisico_SeRegistraSeIniciaYCompara()
        Dim art = Articulo("ACEITE CONTEO")
        ' The system stock for the count is 10 units at cost 3.
        Linea(1, "Ingreso", 1, Voucher(1, "Ingreso"), 1, art, 10D, 3D)
        Dim toma = PorDefecto(Of Tomaconteofisico)()
        toma.Show()
        ' LoadChecks is called after Show and before choosing warehouse and zone.
        toma.LoadChecks()
        Application.DoEvents()
        Miembro(Of ComboBox)(toma, "DtAlmacen").SelectedValue = 1
        Miembro(Of ComboBox)(toma, "DtZona").SelectedValue = 1
        Miembro(Of TextBox)(toma, "TxtDescripción").Text = "conteo mensual zona a"
        Miembro(Of TextBox)(toma, "TxtResponsable").Text = "jefe de almacen"
        Llamar(toma, "CmdAceptar_Click", toma, EventArgs.Empty)
        ' The description is saved upper-cased as Comentario, which is how the new count is found.
        Dim id = Convert.ToInt32(Sql("SELECT MAX(id_inventario) FROM tbl_tomainventah WHERE Comentario='CONTEO MENSUAL ZONA A'"))
        ' A newly registered count has state 1.
        Assert.Equal(1, Convert.ToInt32(Sql("SELECT Estado FROM tbl_tomainventah WHERE id_inventario=@i", Parametro("@i", id))))

        Using frm As New TomaInventarios()
            frm.Show()
            Application.DoEvents()
            Llamar(frm, "btnBuscar_Click", frm, EventArgs.Empty)
            Dim lst = Miembro(Of ListView)(frm, "LstDetalle")
            ' The count is picked by its id in the first column; Single fails if it is not listed.
            lst.Items.Cast(Of ListViewItem)().Single(Function(i) CInt(i.Text) = id).Selected = True
            ConDialogos(Sub() Llamar(frm, "BtnIniciar_Click", frm, EventArgs.Empty), AddressOf Si)
        End Using
        ' Starting the count moves it to state 2.
        Assert.Equal(2, Convert.ToInt32(Sql("SELECT Estado FROM tbl_tomainventah WHERE id_inventario=@i", Parametro("@i", id))))
        ' El equipo de conteo registra 9 de las 10 que dice el sistema.
        Sql("INSERT INTO tbl_tomainventad (id_inventario, id_articulo, Cantidad) VALUES (@i, @a, 9)", Parametro("@i", id), Parametro("@a", art))
        ' 9 counted against 10 in the system is −1 unit at cost 3, a value difference of −3.
        Assert.Equal(-3D, Convert.ToDecimal(Sql("SELECT Valor_diferencia FROM vw_tomainventario WHERE id_inventario=@i", Parametro("@i", id))))
        ' A shortfall is proposed as a Salida adjustment.
        Assert.Equal("Salida", Sql("SELECT Clase FROM vw_toma_ajustes_inventario WHERE id_inventario=@i", Parametro("@i", id)))
    End Sub

    ' Un tipo de movimiento nuevo se guarda y el ingreso manual lo ofrece.
    <Fact>
    Public Sub TipoMovimiento_NuevoSeGuardaYSeOfreceEnElIngreso()
        ' Id between 500 and 999: at second 37 with the counter at 14, 500 + 7 × 10 + 4 = 574,
        ' since Mod binds tighter than +.
        Dim id = 500 + (Now.Second Mod 50) * 10 + _sec Mod 10
        ' Clears any row with that id so the save below inserts rather than collides.
        Sql("DELETE FROM tbl_tipmov WHERE id=@i", Parametro("@i", id))
        Using frm As New frmEditarTipoMovimiento(Nothing, Nothing)
            Miembro(Of TextBox)(frm, "_txtId").Text = id.ToString()
            Miembro(Of TextBox)(frm, "_txtDescripcion").Text = "DONACION RECIBIDA"
            Miembro(Of TextBox)(frm, "_txtSunat").Text = "99"
            Miembro(Of ComboBox)(frm, "_cboClase").SelectedItem = "Ingreso"
            Llamar(frm, "Guardar")
            ' An OK result is how the edit form reports a successful save.
            Assert.Equal(DialogResult.OK, frm.DialogResult)
        End Using
        Using lista As New frmTiposMovimiento()
            ' A new list instance loads the types on creation and must show the new id with its
            ' description.
            Assert.Contains(Miembro(Of ListView)(lista, "_lv").Items.Cast(Of ListViewItem)(), Function(i) i.Text = id.ToString() AndAlso i.SubItems(1).Text = "DONACION RECIBIDA")
        End Using
        ' The same filter the manual entry uses for its types: active, not reserved, not for
        ' guides, class Ingreso.
        Dim ofrecidos = BDTools.CargaDS("select id,descripcion from  tbl_tipmov where estado=1 and reservado=0 and guia=0 and clase='Ingreso'").Tables(0)
        Assert.Contains(ofrecidos.Rows.Cast(Of DataRow)(), Function(r) CInt(r("id")) = id)
        ' The test type is removed so the id can be reused by a later run.
        Sql("DELETE FROM tbl_tipmov WHERE id=@i", Parametro("@i", id))
    End Sub

    ' Un ingreso sin orden de compra entra al almacén descontando la merma y fija el costo.
    <Fact>
    Public Sub IngresoAlmacen_EntraNetoDeMermaYFijaElCosto()
        Dim art = Articulo("AZUCAR RUBIA")
        Using frm As New frmIngresoAlmacen()
            frm.Show()
            Application.DoEvents()
            Dim alm = Miembro(Of ComboBox)(frm, "cboAlmacen")
            ' Warehouse chosen by displayed text, as in the adjustment helper.
            alm.SelectedIndex = alm.Items.Cast(Of Object)().ToList().FindIndex(Function(o) o.ToString() = "ALMACEN PRINCIPAL")
            ' Origin index 1 is the choice without a purchase order, since no order is given.
            Miembro(Of ComboBox)(frm, "cboOrigen").SelectedIndex = 1
            Miembro(Of TextBox)(frm, "txtProvNombre").Text = "BODEGA DON PEPE"
            Dim grid = Miembro(Of DataGridView)(frm, "grid")
            Dim i = grid.Rows.Add()
            grid.Rows(i).Cells("Articulo").Value = art
            ' The handler is called by hand so the row reacts to the article code before quantity,
            ' shrinkage and cost are set.
            Llamar(frm, "grid_CellEndEdit", grid, New DataGridViewCellEventArgs(grid.Columns("Articulo").Index, i))
            grid.Rows(i).Cells("Cantidad").Value = "20"
            grid.Rows(i).Cells("Merma").Value = "2"
            grid.Rows(i).Cells("Costo").Value = "3.20"
            Llamar(frm, "btnGuardar_Click", frm, EventArgs.Empty)
        End Using
        ' 20 received minus 2 lost leaves 18 in stock.
        Assert.Equal(18D, Stock(1, art))
        ' The entry cost becomes the article's last cost.
        Assert.Equal(3.2D, Convert.ToDecimal(Sql("SELECT costo_ultimo FROM tbl_articulos WHERE id=@i", Parametro("@i", art))))
        ' The newest entry header has state 1.
        Assert.Equal(1, Convert.ToInt32(Sql("SELECT estado FROM tbl_ingresos_almacen WHERE id=(SELECT MAX(id) FROM tbl_ingresos_almacen)")))
    End Sub

    ' La tabla 10 SUNAT se edita y la lista muestra el cambio.
    <Fact>
    Public Sub Tabla10_SeEditaYLaListaLoMuestra()
        ' INSERT IGNORE keeps an existing code 91 as it is; the edit below then overwrites it
        ' either way.
        Sql("INSERT IGNORE INTO tbl_sunat_tabla10 (codigo, descripcion_corta, descripcion, vigente) VALUES ('91','OTROS','Comprobante no domiciliado',1)")
        Using frm As New frmEditarTabla10("91")
            Miembro(Of TextBox)(frm, "_txtDescCorta").Text = "NO DOMICILIADO"
            ' Clearing the current flag is why the list below must show non-current rows too.
            Miembro(Of CheckBox)(frm, "_chkVigente").Checked = False
            Llamar(frm, "Guardar", frm, EventArgs.Empty)
            Assert.Equal(DialogResult.OK, frm.DialogResult)
        End Using
        Using lista As New frmTablaSunat10()
            ' With non-current codes included, the filter text alone decides which rows show.
            Miembro(Of CheckBox)(lista, "_chkSoloVigentes").Checked = False
            Miembro(Of TextBox)(lista, "_txtFiltro").Text = "no domiciliado"
            Dim it = Miembro(Of ListView)(lista, "_lv").Items.Cast(Of ListViewItem)().Single()
            Assert.Equal("91", it.Text)
            ' The current column of the edited code reads "NO".
            Assert.Equal("NO", it.SubItems(3).Text)
        End Using
    End Sub

    ' El tipo de cambio se trae del servicio (local) por mes y queda guardado como SUNAT.
    <Fact>
    Public Sub TipoCambio_SeTraeDelServicioYQuedaGuardado()
        Dim mes = New Date(2024, 2, 1)
        ' February is cleared first so the count below only sees rows the sync writes.
        Sql("DELETE FROM tbl_tc WHERE id_moneda=2 AND Fecha BETWEEN @d AND @h", Parametro("@d", mes), Parametro("@h", mes.AddMonths(1).AddDays(-1)))
        Using api As New TipoCambioApi.TipoCambioApiServer("http://127.0.0.1:18093/")
            api.Start()
            Using frm As New frmTipoCambio()
                Miembro(Of DateTimePicker)(frm, "_desde").Value = mes
                Miembro(Of DateTimePicker)(frm, "_hasta").Value = mes.AddMonths(1).AddDays(-1)
                ' The sync is called directly on a form that is never shown, with the dates set
                ' above.
                Llamar(frm, "SincronizarSunat")
            End Using
        End Using
        ' Febrero de 2024 tiene 21 días hábiles; cada uno con la cotización que el servicio da para su fecha.
        Assert.Equal(21L, Convert.ToInt64(Sql("SELECT COUNT(*) FROM tbl_tc WHERE id_moneda=2 AND origen='SUNAT' AND Fecha BETWEEN @d AND @h", Parametro("@d", mes), Parametro("@h", mes.AddMonths(1).AddDays(-1)))))
        ' The expected quote is computed by the test service itself for that date.
        Dim esperado = TipoCambioApi.TipoCambioApiServer.Cotizacion(New Date(2024, 2, 15))
        Dim r = TipoCambioService.Obtener(New Date(2024, 2, 15))
        ' A date stored by the sync is served from the database, reported as Guardado.
        Assert.Equal(TipoCambioService.Fuente.Guardado, r.Origen)
        Assert.Equal(esperado.Venta, r.Venta)
    End Sub

    ' En Ofertas y promociones, "Nueva" crea dos promociones de precio especial (guardadas con el
    ' botón Guardar de su barra) y "Editar" abre una, la cambia y la guarda; la lista de vigentes las muestra.
    <Fact>
    Public Sub Promociones_DosNuevasYUnaEditadaSeGuardan()
        ' The prefix keeps its space; every later check uses the upper-cased form because the list
        ' and table store descriptions upper-cased.
        Dim art = Articulo("YOGURT FRESA"), n = Codigo("PROMO ")
        ' Finds a toolbar item by its text, mnemonic ampersand included; First throws if the
        ' button is missing.
        Dim barra = Function(f As Form, texto As String) Miembro(Of ToolStrip)(f, "_barra").Items.Cast(Of ToolStripItem)().First(Function(i) i.Text = texto)
        ' Builds a dialog callback for one comment and one price, so "Nueva" and "Editar" share
        ' it.
        Dim llenar = Function(comentario As String, precio As String) As Func(Of Form, Boolean)
                         Return Function(f)
                                    If TypeOf f IsNot Promocion Then Return Si(f)
                                    ' While the form's Tm timer is still enabled the callback
                                    ' fills nothing and returns False.
                                    If Miembro(Of Timer)(f, "Tm").Enabled Then Return False
                                    f.BeginInvoke(Sub()
                                                      ' A label still reading "Id" marks a new promotion;
                                                      ' only then are type, article and dates set, while
                                                      ' an edit changes just the price and comment.
                                                      If Miembro(Of Label)(f, "LblId").Text = "Id" Then
                                                          Miembro(Of ComboBox)(f, "CboTipo").SelectedValue = 1
                                                          Miembro(Of TextBox)(f, "TxtCodigo").Text = art
                                                          Miembro(Of DateTimePicker)(f, "TxtDesde").Value = Now.Date.AddDays(-1)
                                                          Miembro(Of DateTimePicker)(f, "TxtHasta").Value = Now.Date.AddDays(7)
                                                      End If
                                                      Miembro(Of TextBox)(f, "TxtCant").Text = precio
                                                      Miembro(Of TextBox)(f, "TxtComentarios").Text = comentario
                                                      ' Saves through the form's own toolbar button, then
                                                      ' closes the dialog.
                                                      barra(f, "&Guardar").PerformClick()
                                                      f.Close()
                                                  End Sub)
                                    Return True
                                End Function
                     End Function
        Dim lista = PorDefecto(Of Promociones)()
        lista.Show()
        Application.DoEvents()
        ' The list's dates cover yesterday to a week ahead, the same span the promotions get.
        Miembro(Of DateTimePicker)(lista, "TxtDesde").Value = Now.Date.AddDays(-1)
        Miembro(Of DateTimePicker)(lista, "TxtHasta").Value = Now.Date.AddDays(7)
        ConDialogos(Sub() barra(lista, "&Nueva").PerformClick(), llenar(n & " uno", "3.50"))
        ConDialogos(Sub() barra(lista, "&Nueva").PerformClick(), llenar(n & " dos", "4.20"))
        ' Rows are picked by the comment column starting with this run's prefix, so promotions
        ' from other runs are ignored.
        Dim filas = Function() Miembro(Of ListView)(lista, "LstDetalle").Items.Cast(Of ListViewItem)().Where(Function(i) i.SubItems(7).Text.StartsWith(n.ToUpper())).ToList()
        filas().Single(Function(i) i.SubItems(7).Text.EndsWith("UNO")).Selected = True
        ConDialogos(Sub() barra(lista, "&Editar").PerformClick(), llenar(n & " uno rebajada", "3.20"))
        ' Column 3 holds the price: the edited one shows 3.20 under its new comment, the other
        ' keeps 4.20.
        Assert.Equal({"3.20 " & n.ToUpper() & " UNO REBAJADA", "4.20 " & n.ToUpper() & " DOS"}, filas().Select(Function(i) i.SubItems(3).Text & " " & i.SubItems(7).Text).ToArray())
        lista.Close()
        ' Two rows, not three: the edit updated the first promotion instead of adding one.
        Assert.Equal(2L, Convert.ToInt64(Sql("SELECT COUNT(*) FROM tbl_ofertas WHERE tipo=1 AND Codigo=@a AND Desde=CURRENT_DATE - INTERVAL 1 DAY", Parametro("@a", art))))
        ' The price of a special-price promotion is stored in Factor.
        Assert.Equal(3.2D, Convert.ToDecimal(Sql("SELECT Factor FROM tbl_ofertas WHERE Descripcion=@d", Parametro("@d", n.ToUpper() & " UNO REBAJADA"))))
    End Sub

    ' Un almacén nuevo se guarda y la lista de almacenes lo muestra.
    <Fact>
    Public Sub Almacen_NuevoSeGuardaYSeLista()
        Dim nombre = Codigo("ALM ")
        Dim frm = PorDefecto(Of Almacen)()
        frm.Tag = "Nuevo"
        ' An empty id label marks the warehouse as not yet saved.
        Miembro(Of Label)(frm, "LblId").Text = ""
        Miembro(Of TextBox)(frm, "TxtAlm").Text = nombre.ToLower()
        Miembro(Of TextBox)(frm, "TxtDir").Text = "av. los olivos 300"
        Miembro(Of CheckBox)(frm, "ChkEstado").Checked = True
        Llamar(frm, "CmdSave_Click", frm, EventArgs.Empty)
        ' After saving, the form writes the new id back into the label.
        Dim id = CInt(Miembro(Of Label)(frm, "LblId").Text)
        frm.Close()
        Using lista As New Almacenes()
            Miembro(Of TextBox)(lista, "TxtNom").Text = nombre
            lista.Buscar()
            ' Searching by name in upper case must list exactly the new warehouse.
            Assert.Equal(id.ToString(), Miembro(Of ListView)(lista, "LstDetalle").Items.Cast(Of ListViewItem)().Single().Text)
        End Using
        ' The address is stored upper-cased.
        Assert.Equal("AV. LOS OLIVOS 300", Sql("SELECT Direccion FROM tbl_almacenes WHERE id=@i", Parametro("@i", id)))
    End Sub

    ' Cada catálogo crea (Nuevo) y edita (doble clic) desde su lista lo que el artículo luego
    ' valida, en una sesión que sigue viva: cada diálogo se libera al cerrarse (sin eso, su finalizador
    ' hacía layout con su fuente ya liberada y el error GDI+ tumbaba el programa).
    <Fact>
    Public Sub Catalogos_CadaListaCreaYEditaSuRegistro()
        Dim n = Codigo("C")
        ' The low four bits of the code's hash as one hex digit plus "Z": a hash ending in 0xB
        ' gives "BZ", so only 16 ids "0Z" to "FZ" are possible.
        Dim tipo = (n.GetHashCode() And &HF).ToString("X") & "Z"
        ' Both tables are cleared of that id, the units also by abbreviation, because the same
        ' value serves as type id, unit id and unit abbreviation.
        Sql("DELETE FROM tbl_tipart WHERE id=@i", Parametro("@i", tipo))
        Sql("DELETE FROM tbl_umedida WHERE id=@i OR Abreviatura=@i", Parametro("@i", tipo))
        ' Shows the list, calls its Editar with an id (−1 or "" for a new record), fills the
        ' dialog's boxes and saves through the dialog's own Guardar.
        Dim editar = Sub(lista As Form, id As Object, campos As String())
                         Dim dialogo As Form = Nothing
                         lista.Show()
                         ConDialogos(Sub() Llamar(lista, "Editar", id),
                                     Function(f)
                                         ' Message boxes raised during the save are answered Yes;
                                         ' any other form is taken as the edit dialog.
                                         If f.GetType().Name = "MessageBoxForm" Then Return Si(f)
                                         dialogo = f
                                         ' Models need a brand, so the first one is picked before
                                         ' the text boxes are filled.
                                         If TypeOf f Is Modelo Then Miembro(Of ComboBox)(f, "cboMarca").SelectedIndex = 0
                                         For Each c In campos
                                             Miembro(Of TextBox)(f, c.Split("="c)(0)).Text = c.Split("="c)(1)
                                         Next
                                         ' Saving is deferred with BeginInvoke so it runs inside
                                         ' the dialog's own message loop.
                                         f.BeginInvoke(Sub() Llamar(f, "Guardar", f, EventArgs.Empty))
                                         Return True
                                     End Function)
                         ' The dialog must already be disposed once closed.
                         Assert.True(dialogo.IsDisposed)
                         ' Collecting and waiting for finalizers here makes any finalizer of the
                         ' closed dialog run inside this test.
                         GC.Collect()
                         GC.WaitForPendingFinalizers()
                     End Sub
        ' Looks up a record id by its description; the id is read as an integer.
        Dim idDe = Function(t As String, d As String) CInt(Sql($"SELECT id FROM tbl_{t} WHERE Descripcion=@d", Parametro("@d", d)))
        ' The list order matters: indexes 0 to 3 take numeric ids, 4 and 5 the code-based types
        ' and units, 6 the taxes.
        Dim listas As New List(Of Form) From {New Categorias(), New Subcategorias(), New Marcas(), New Modelos(), New TipoArticulos(), New Umedidas(), New Impuestos()}
        For i = 0 To 3
            ' Table name and description go together: "categorias" gives a description starting
            ' with "cat " then the run's code.
            Dim t = {"categorias", "subcategorias", "marcas", "modelos"}(i), d = t.Substring(0, 3) & " " & n
            editar(listas(i), -1, {"txtDesc=" & d})
            ' The edit finds the new record by its upper-cased description and appends " e".
            editar(listas(i), idDe(t, d.ToUpper()), {"txtDesc=" & d & " e"})
        Next
        ' Article types and units have typed codes, so an empty string marks a new one and the
        ' code itself selects the edit.
        editar(listas(4), "", {"txtCod=" & tipo, "txtDesc=tipo " & n})
        editar(listas(4), tipo, {"txtDesc=tipo " & n & " e"})
        editar(listas(5), "", {"txtCod=" & tipo, "txtMedida=med " & n, "txtAbrev=" & tipo})
        editar(listas(5), tipo, {"txtMedida=med " & n & " e"})
        ' A tax is created with factor 10 and edited to factor 12.
        editar(listas(6), -1, {"txtDesc=imp " & n, "txtFactor=10"})
        editar(listas(6), idDe("tax", "IMP " & n), {"txtDesc=imp " & n & " e", "txtFactor=12"})
        listas.ForEach(Sub(l) l.Close())
        ' The article type ends up upper-cased with the edit suffix.
        Assert.Equal("TIPO " & n & " E", Sql("SELECT Descripcion FROM tbl_tipart WHERE id=@i", Parametro("@i", tipo)))
        For Each t In {"categorias:CAT", "subcategorias:SUB", "marcas:MAR", "modelos:MOD", "tax:IMP"}
            ' Each catalogue holds one record for this run, and its description is the edited,
            ' upper-cased one.
            Assert.Equal(1L, Convert.ToInt64(Sql($"SELECT COUNT(*) FROM tbl_{t.Split(":"c)(0)} WHERE Descripcion LIKE @d", Parametro("@d", t.Split(":"c)(1) & " " & n & "%"))))
            Assert.Equal(t.Split(":"c)(1) & " " & n & " E", Sql($"SELECT Descripcion FROM tbl_{t.Split(":"c)(0)} WHERE Descripcion LIKE @d", Parametro("@d", t.Split(":"c)(1) & " " & n & "%")))
        Next
        ' The unit's Medida keeps the case it was typed in.
        Assert.Equal("med " & n & " e", Sql("SELECT Medida FROM tbl_umedida WHERE id=@i", Parametro("@i", tipo)))
        ' The tax factor lives in tbl_taxes, joined to the tax by id_taxes.
        Assert.Equal(12D, Convert.ToDecimal(Sql("SELECT x.Factor FROM tbl_tax t JOIN tbl_taxes x ON x.id_taxes=t.id WHERE t.Descripcion=@d", Parametro("@d", "IMP " & n & " E"))))
    End Sub

    ' ── reglas y errores ───────────────────────────────────────────────

    ' Una salida mayor que el stock no se ejecuta: la aprobación se revierte y el stock no cambia.
    <Fact>
    Public Sub AjusteDeSalidaMayorQueElStock_SeRevierte()
        Dim art = Articulo("LECHE SIN STOCK")
        ' Only 2 units are in stock before asking to write off 5.
        Linea(1, "Ingreso", 1, Voucher(1, "Ingreso"), 1, art, 2D, 4D)
        Dim idAj = AjustePendiente(art, 0, "5")
        Aprobar(idAj)
        ' The failed approval leaves the adjustment PENDIENTE instead of approved.
        Assert.Equal("PENDIENTE", Sql("SELECT estado FROM tbl_ajustes_inventario WHERE id=@i", Parametro("@i", idAj)))
        ' Stock stays at the 2 units entered.
        Assert.Equal(2D, Stock(1, art))
    End Sub

    ' El costo promedio se repondera con cada ingreso y las salidas salen a ese promedio.
    <Fact>
    Public Sub CostoPromedio_SeRepondera()
        Dim art = Articulo("CAFE PROMEDIO")
        Dim v = Voucher(1, "Ingreso")
        Linea(1, "Ingreso", 1, v, 1, art, 10D, 5D)
        Linea(1, "Ingreso", 1, v + 1, 1, art, 10D, 7D)
        ' (10 × 5 + 10 × 7) / 20 = 6.
        Assert.Equal(6D, Convert.ToDecimal(Sql("SELECT c_Promedio FROM tbl_stock WHERE id_almacen=1 AND id_articulo=@i", Parametro("@i", art))))
        Linea(1, "Salida", 30, Voucher(1, "Salida"), 1, art, 4D, 0D)
        ' 4 units leave at the average of 6, so 16 × 6 = 96 remains as total cost.
        Assert.Equal(96D, Convert.ToDecimal(Sql("SELECT c_total FROM tbl_stock WHERE id_almacen=1 AND id_articulo=@i", Parametro("@i", art))))
    End Sub

    ' Un ingreso por compra exige costo: sin él la línea no se registra.
    <Fact>
    Public Sub IngresoPorCompra_SinCostoNoRegistraLaLinea()
        Dim art = Articulo("ARROZ SIN COSTO")
        Dim inv = PorDefecto(Of Inventario)()
        Try
            inv.Tag = "Nuevo"
            inv.Show()
            Application.DoEvents()
            Miembro(Of ComboBox)(inv, "DtAlm").SelectedValue = 1
            Miembro(Of ComboBox)(inv, "DtClase").SelectedIndex = 1
            Miembro(Of ComboBox)(inv, "DtClase").SelectedIndex = 0
            Miembro(Of ComboBox)(inv, "DtTipo").SelectedValue = 1
            Dim aviso As String = Nothing
            ConDialogos(Sub() Llamar(inv, "NuevoItem"),
                        Function(f)
                            If TypeOf f Is RegInventarioItem Then
                                f.BeginInvoke(Sub()
                                                  Miembro(Of TextBox)(f, "TxtCodigo").Text = art
                                                  Miembro(Of TextBox)(f, "TxtCantidad").Text = "3"
                                                  ' A cost of zero is entered where a purchase
                                                  ' requires one.
                                                  Miembro(Of TextBox)(f, "TxtCosto").Text = "0"
                                                  Miembro(Of Button)(f, "CmdAceptar").PerformClick()
                                                  f.Close()
                                              End Sub)
                            Else
                                ' The title of the first other window is kept; the assertion
                                ' expects the cost warning.
                                aviso = f.Text
                                Si(f)
                            End If
                            Return True
                        End Function)
            Assert.Equal("Costo requerido", aviso)
        Finally
            inv.Close()
        End Try
        ' The refused line never reaches the movement detail table.
        Assert.Equal(0L, Convert.ToInt64(Sql("SELECT COUNT(*) FROM tbl_inventad WHERE id_articulo=@i", Parametro("@i", art))))
    End Sub

    ' Un artículo con una categoría que no existe no se guarda.
    <Fact>
    Public Sub Articulo_ConCategoriaInexistenteNoSeGuarda()
        Dim cod = Codigo("ART")
        Using frm As New Articulo()
            frm.Tag = "Nuevo"
            Llamar(frm, "Articulo_Load", frm, EventArgs.Empty)
            Miembro(Of TextBox)(frm, "TxtCodigo").Text = cod
            Miembro(Of TextBox)(frm, "TxtDescripcion").Text = "producto huerfano"
            ' Category 999 is given while every other catalogue id is valid.
            For Each c In {"TxtTipo:01", "TxtUmedida:01", "TxtCategoria:999", "TxtSubcategoria:1", "TxtMarca:1", "TxtModelo:1", "TxtTax:1"}
                Miembro(Of TextBox)(frm, c.Split(":"c)(0)).Text = c.Split(":"c)(1)
            Next
            Llamar(frm, "CmdSave_Click", frm, EventArgs.Empty)
        End Using
        ' The refusal is read from the status label, not from a message box.
        Assert.Contains("LA CATEGORÍA SELECCIONADA NO EXISTE", Mensaje())
        ' The article was not written.
        Assert.Equal(0L, Convert.ToInt64(Sql("SELECT COUNT(*) FROM tbl_articulos WHERE id=@i", Parametro("@i", cod))))
    End Sub

    ' Un artículo nuevo con el código de otro ya guardado no se guarda: el error queda a la vista y
    ' la lista de precios marcada no se le agrega al otro.
    <Fact>
    Public Sub Articulo_ConCodigoRepetidoMuestraElErrorYNoTocaSusListas()
        ' The code of an already saved article is reused for a new one.
        Dim cod = Articulo("YA GUARDADO")
        Using frm As New Articulo()
            frm.Tag = "Nuevo"
            Llamar(frm, "Articulo_Load", frm, EventArgs.Empty)
            Miembro(Of TextBox)(frm, "TxtCodigo").Text = cod
            Miembro(Of TextBox)(frm, "TxtDescripcion").Text = "otro con el mismo codigo"
            For Each c In {"TxtTipo:01", "TxtUmedida:01", "TxtCategoria:1", "TxtSubcategoria:1", "TxtMarca:1", "TxtModelo:1", "TxtTax:1",
                           "TxtComis:0", "TxtAlto:0", "Txtlargo:0", "TxtAncho:0", "TxtVolumen:0", "TxtPeso:0"}
                Miembro(Of TextBox)(frm, c.Split(":"c)(0)).Text = c.Split(":"c)(1)
            Next
            ' List 1 is ticked so the check below can see it was not added.
            Miembro(Of DataGridView)(frm, "DtListas").Rows.Cast(Of DataGridViewRow)().Single(Function(r) CInt(r.Cells(0).Value) = 1).Cells("X").Value = True
            Llamar(frm, "CmdSave_Click", frm, EventArgs.Empty)
        End Using
        ' The save error stays visible in the status label.
        Assert.Contains("ERROR AL GUARDAR EL ARTÍCULO", Mensaje())
        ' The helper adds no price list row, so any row here would come from the refused save.
        Assert.Equal(0L, Convert.ToInt64(Sql("SELECT COUNT(*) FROM tbl_listadepreciosdn WHERE id_articulo=@i", Parametro("@i", cod))))
    End Sub

    ' La lista de promociones abre con las vigentes hoy, también las que empezaron antes y acaban después.
    <Fact>
    Public Sub Promociones_AbreConLasVigentesHoy()
        Dim art = Articulo("PROMO VIGENTE"), d = Codigo("PV ")
        ' Started two days ago and ending in five, so it spans today without starting or ending
        ' today.
        Sql("INSERT INTO tbl_ofertas (tipo, Codigo, Descripcion, Factor, Unidades, Desde, Hasta, HORA, SERIE) " &
            "VALUES (1, @a, @d, 3, 0, CURRENT_DATE - INTERVAL 2 DAY, CURRENT_DATE + INTERVAL 5 DAY, '00:00:00', '0')", Parametro("@a", art), Parametro("@d", d))
        Using lista As New Promociones()
            lista.Show()
            Application.DoEvents()
            ' The list's default range on opening must include it.
            Assert.Contains(d, Miembro(Of ListView)(lista, "LstDetalle").Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(7).Text))
        End Using
    End Sub

    ' Anular un ingreso cuya mercadería ya salió está bloqueado; uno libre se anula y el stock vuelve.
    <Fact>
    Public Sub AnularIngreso_BloqueadoSiDejaStockNegativo()
        Dim art = Articulo("FIDEOS ANULAR")
        Dim v = Voucher(1, "Ingreso")
        ' 6 units enter, then 4 leave, leaving 2.
        Linea(1, "Ingreso", 1, v, 1, art, 6D, 2D)
        Linea(1, "Salida", 30, Voucher(1, "Salida"), 1, art, 4D, 0D)
        ' Annulling that entry would take 6 from 2, so the check returns a row naming the article.
        Dim conflicto = BDTools.CargaDS($"CALL sp_anulavale(1, 'Ingreso', {v},'')").Tables(0)
        Assert.Equal(art, conflicto.Rows(0)("id_articulo"))
        ' A second entry of 3 brings stock to 5.
        Linea(1, "Ingreso", 1, v + 1, 1, art, 3D, 2D)
        ' Annulling the new entry leaves 5 − 3 = 2, so the check returns no rows.
        Assert.Equal(0, BDTools.CargaDS($"CALL sp_anulavale(1, 'Ingreso', {v + 1},'')").Tables(0).Rows.Count)
        ' The annulment itself runs and reports success.
        Assert.True(BDTools.UpdateRegistrosS($"CALL Sp_AnularVoucher(1, 'Ingreso', {v + 1})"))
        ' Stock returns to the 2 left before the second entry.
        Assert.Equal(2D, Stock(1, art))
    End Sub

    ' Un ingreso con un artículo que no existe no escribe nada.
    <Fact>
    Public Sub IngresoAlmacen_ConArticuloDesconocidoNoGuarda()
        ' The header count before the attempt is compared afterwards.
        Dim antes = Convert.ToInt64(Sql("SELECT COUNT(*) FROM tbl_ingresos_almacen"))
        Using frm As New frmIngresoAlmacen()
            frm.Show()
            Application.DoEvents()
            Dim grid = Miembro(Of DataGridView)(frm, "grid")
            Dim i = grid.Rows.Add()
            ' A code made from "NO-EXISTE-" and a fresh code, so no article matches it.
            grid.Rows(i).Cells("Articulo").Value = "NO-EXISTE-" & Codigo("X")
            grid.Rows(i).Cells("Cantidad").Value = "1"
            Llamar(frm, "btnGuardar_Click", frm, EventArgs.Empty)
            ' The error is shown on the grid row itself.
            Assert.StartsWith("Artículo no encontrado", grid.Rows(i).ErrorText)
        End Using
        ' The header count is unchanged.
        Assert.Equal(antes, Convert.ToInt64(Sql("SELECT COUNT(*) FROM tbl_ingresos_almacen")))
    End Sub

    ' Un día sin cotización publicada usa la del último día hábil, marcada como arrastre.
    <Fact>
    Public Sub TipoCambio_FinDeSemanaArrastraElViernes()
        Dim viernes = New Date(2024, 3, 8)
        ' Friday to Sunday are cleared so the service is asked again.
        Sql("DELETE FROM tbl_tc WHERE id_moneda=2 AND Fecha BETWEEN @d AND @h", Parametro("@d", viernes), Parametro("@h", viernes.AddDays(2)))
        Using api As New TipoCambioApi.TipoCambioApiServer("http://127.0.0.1:18093/")
            api.Start()
            ' Friday has a published quote.
            Assert.True(TipoCambioService.Obtener(viernes).Hay)
            Dim domingo = TipoCambioService.Obtener(viernes.AddDays(2))
            ' Sunday has none, so it is served from the last business day and reported as
            ' Arrastrado.
            Assert.Equal(TipoCambioService.Fuente.Arrastrado, domingo.Origen)
            ' The result carries Friday's date, not Sunday's.
            Assert.Equal(viernes, domingo.Fecha)
            Assert.Equal(TipoCambioApi.TipoCambioApiServer.Cotizacion(viernes).Venta, domingo.Venta)
        End Using
        ' The carried-over value is not stored for Sunday.
        Assert.Equal(0L, Convert.ToInt64(Sql("SELECT COUNT(*) FROM tbl_tc WHERE id_moneda=2 AND Fecha=@f", Parametro("@f", viernes.AddDays(2)))))
    End Sub

    ' Los dos artículos de un ingreso nuevo quedan en el mismo vale.
    <Fact>
    Public Sub IngresoAlmacen_DosArticulosQuedanEnUnVale()
        Dim arts = {Articulo("AZUCAR DEL VALE"), Articulo("SAL DEL VALE")}
        Dim inv = PorDefecto(Of Inventario)()
        Dim vale As Integer
        Try
            inv.Tag = "Nuevo"
            inv.Show()
            Application.DoEvents()
            Miembro(Of ComboBox)(inv, "DtAlm").SelectedValue = 1
            Miembro(Of ComboBox)(inv, "DtClase").SelectedIndex = 1
            Miembro(Of ComboBox)(inv, "DtClase").SelectedIndex = 0
            Miembro(Of ComboBox)(inv, "DtTipo").SelectedValue = 1
            ' The proposed voucher is read before the items are added and checked after closing.
            vale = CInt(Miembro(Of TextBox)(inv, "TxtDato2").Text)
            ' One item dialog per article: 2 units at 1.50 each.
            For Each art In arts
                ConDialogos(Sub() Llamar(inv, "NuevoItem"),
                            Function(f)
                                If TypeOf f IsNot RegInventarioItem Then Return Si(f)
                                f.BeginInvoke(Sub()
                                                  Miembro(Of TextBox)(f, "TxtCodigo").Text = art
                                                  Miembro(Of TextBox)(f, "TxtCantidad").Text = "2"
                                                  Miembro(Of TextBox)(f, "TxtCosto").Text = "1.50"
                                                  Miembro(Of Button)(f, "CmdAceptar").PerformClick()
                                                  f.Close()
                                              End Sub)
                                Return True
                            End Function)
            Next
        Finally
            inv.Close()
        End Try
        ' Both lines share one warehouse, class and voucher.
        Assert.Equal(2L, Convert.ToInt64(Sql("SELECT COUNT(*) FROM tbl_inventad WHERE id_almacen=1 AND ClaseMov='Ingreso' AND Voucher=@v AND id_articulo IN (@a, @b)",
                                             Parametro("@v", vale), Parametro("@a", arts(0)), Parametro("@b", arts(1)))))
    End Sub

    ' Guardar una categoría cuya imagen guardada no se puede mostrar (WebP) no borra la imagen.
    <Fact>
    Public Sub Categoria_GuardarConservaUnaImagenQueNoSeMuestra()
        Dim d = "CAT WEBP " & Codigo("W")
        Dim imagen = Text.Encoding.ASCII.GetBytes("RIFF" & ChrW(20) & ChrW(0) & ChrW(0) & ChrW(0) & "WEBPVP8L" & ChrW(8) & ChrW(0) & ChrW(0) & ChrW(0) & "/" & ChrW(0) & ChrW(0) & ChrW(0) & ChrW(16) & ChrW(7) & ChrW(16) & ChrW(17))
        ' The new id is one past the highest id below 99, and the bytes go into Imagen.
        Sql("INSERT INTO tbl_categorias (id, Descripcion, Imagen, Estado) SELECT IFNULL(MAX(id),0)+1, @d, @i, 1 FROM tbl_categorias WHERE id < 99", Parametro("@d", d), Parametro("@i", imagen))
        Dim id = CInt(Sql("SELECT id FROM tbl_categorias WHERE Descripcion=@d", Parametro("@d", d)))
        ' Respondedor answers any message raised while loading or saving the category.
        Using f As New Categoria(), r As New Respondedor()
            ' Cargar loads the saved record, image included, without showing the form.
            f.Cargar(id)
            Llamar(f, "Guardar", f, EventArgs.Empty)
        End Using
        ' The stored image bytes must come back exactly as inserted.
        Assert.Equal(imagen, CType(Sql("SELECT Imagen FROM tbl_categorias WHERE id=@i", Parametro("@i", id)), Byte()))
    End Sub

    ' ── ajustes de inventario ─────────────────────────

    ' Un borrador que luego se envía a aprobación sigue siendo un solo ajuste, con sus líneas al día.
    <Fact>
    Public Sub AjusteBorradorLuegoEnviado_EsUnSoloAjuste()
        Dim art = Articulo("TE BORRADOR")
        ' A unique justification identifies this adjustment in the checks below.
        Dim just = "Borrador revisado " & Codigo("J")
        Using frm As New frmAjusteInventario()
            frm.Show()
            Application.DoEvents()
            Miembro(Of TextBox)(frm, "txtJustificacion").Text = just
            Dim grid = Miembro(Of DataGridView)(frm, "grid")
            Dim i = grid.Rows.Add()
            grid.Rows(i).Cells("Articulo").Value = art
            Llamar(frm, "grid_CellEndEdit", grid, New DataGridViewCellEventArgs(grid.Columns("Articulo").Index, i))
            grid.Rows(i).Cells("Cantidad").Value = "2"
            ' First saved as a draft with 2 units.
            Llamar(frm, "Guardar", "BORRADOR")
            grid.Rows(i).Cells("Cantidad").Value = "3"
            ' The quantity is changed to 3 and the same form sends it for approval.
            Llamar(frm, "Guardar", "PENDIENTE")
        End Using
        ' The second save updated the draft instead of adding a second adjustment.
        Assert.Equal(1L, Convert.ToInt64(Sql("SELECT COUNT(*) FROM tbl_ajustes_inventario WHERE justificacion=@j", Parametro("@j", just))))
        Assert.Equal("PENDIENTE", Sql("SELECT estado FROM tbl_ajustes_inventario WHERE justificacion=@j", Parametro("@j", just)))
        ' The lines hold only the updated 3 units.
        Assert.Equal(3D, Convert.ToDecimal(Sql("SELECT SUM(d.cantidad) FROM tbl_ajustes_inventario_detalle d JOIN tbl_ajustes_inventario a ON a.id=d.id_ajuste WHERE a.justificacion=@j", Parametro("@j", just))))
    End Sub

    ' Una promoción guardada con otro tipo queda con el tipo nuevo en su cabecera.
    <Fact>
    Public Sub Promocion_GuardadaConOtroTipoQuedaConElTipoNuevo()
        Dim art = Articulo("PROMO TIPO"), d = Codigo("PT ")
        ' Inserted with type 1, valid from today for seven days.
        Sql("INSERT INTO tbl_ofertas (tipo, Codigo, Descripcion, Factor, Unidades, Desde, Hasta, HORA, SERIE) " &
            "VALUES (1, @a, @d, 3, 0, CURRENT_DATE, CURRENT_DATE + INTERVAL 7 DAY, '00:00:00', '0')", Parametro("@a", art), Parametro("@d", d))
        Dim id = CInt(Sql("SELECT id FROM tbl_ofertas WHERE Descripcion=@d", Parametro("@d", d)))
        Using f As New Promocion()
            f.Show()
            ' Loaded after Show so the type combo is already filled when it is changed.
            f.cargar(id)
            Miembro(Of ComboBox)(f, "CboTipo").SelectedValue = 7
            Llamar(f, "CmdSave_Click", f, EventArgs.Empty)
        End Using
        ' The header now carries type 7.
        Assert.Equal(7, CInt(Sql("SELECT tipo FROM tbl_ofertas WHERE id=@i", Parametro("@i", id))))
    End Sub
End Class
