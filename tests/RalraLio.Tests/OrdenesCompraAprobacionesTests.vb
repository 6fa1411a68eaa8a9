Imports System.IO
Imports System.Reflection
Imports MySql.Data.MySqlClient
Imports RalraLio

''' <summary>
''' Órdenes de compra y aprobaciones: una orden de dos líneas se totaliza con el código del
''' editor, se guarda, se envía a aprobación, se aprueba y se imprime; luego las reglas de
''' niveles, estados y errores en que se apoya ese trabajo.
''' </summary>
Public Class OrdenesCompraAprobacionesTests
    Private Shared _sec As Integer = 0

    Public Sub New()
        ' xUnit builds a new instance of the class for each test, so every test starts by
        ' connecting to the company database as "admin" before any helper runs SQL.
        TestDb.ConectarEmpresa("admin")
    End Sub

    ' ── apoyo ──────────────────────────────────────────────────────────

    Private Shared Function NuevoProveedor(tipo As String) As Integer
        ' The counter is shared by every test in the class, and the time stamp is added to it, so
        ' each supplier code stays distinct across runs and within one run.
        _sec += 1
        Return Convert.ToInt32(Sql("INSERT INTO tbl_oc_proveedores (codigo_proveedor, nombre, tipo_proveedor, activo) " &
                                   "VALUES (@c, @n, @t, 1); SELECT LAST_INSERT_ID();",
                                   New MySqlParameter("@c", $"T05-{Now:HHmmssfff}-{_sec}"),
                                   New MySqlParameter("@n", $"PROVEEDOR PRUEBA {_sec}"),
                                   New MySqlParameter("@t", tipo)))
    End Function

    Private Shared Sub AsegurarUsuario(id As String)
        ' INSERT IGNORE lets every test call this for the same id without failing once the user
        ' row already exists.
        Sql("INSERT IGNORE INTO tbl_usuarios (id, Nombres, Estado) VALUES (@id, @id, 1)", New MySqlParameter("@id", id))
    End Sub

    Private Shared Function Linea(codigo As String, cantidad As Decimal, precio As Decimal, iva As Decimal) As DetalleOrden
        Return New DetalleOrden With {.CodigoProducto = codigo, .Descripcion = "Artículo " & codigo,
                                      .UnidadMedida = "UND", .Cantidad = cantidad, .PrecioUnitario = precio, .IVAPorcentaje = iva}
    End Function

    ''' <summary>Una orden local en BORRADOR, guardada por el repositorio.</summary>
    Private Shared Function OrdenGuardada(total As Decimal) As OrdenCompraH
        ' Subtotal and Total are set to the same amount with IVA at 0, so the stored total is
        ' exactly the amount the approval rules are matched against.
        Dim oc As New OrdenCompraH With {
            .TipoCompra = "LOCAL", .FechaEmision = Now, .IdProveedor = NuevoProveedor("LOCAL"),
            .Moneda = "PEN", .TipoCambio = 1D, .Subtotal = total, .IVA = 0D, .Total = total,
            .Estado = "BORRADOR", .Prioridad = "MEDIA", .UsuarioCreacion = "admin", .UsuarioModificacion = "admin"}
        ' The repository refuses an order with no lines (see OrdenSinLineas_NoSeGuarda), so one
        ' line carrying the whole amount is added.
        oc.Detalles.Add(Linea("T05-X", 1D, total, 0D))
        ' The new id is written back onto the order because the tests then pass oc.IdOC to the
        ' approval helper and to IdAprobacion.
        oc.IdOC = New OrdenCompraRepository().GuardarOrdenCompra(oc)
        Return oc
    End Function

    Private Shared Function IdAprobacion(idOC As Integer, nivel As Integer) As Integer
        ' Finds the approval row of one level of one order, which the rule tests need to approve
        ' or reject that level directly.
        Return Convert.ToInt32(Sql("SELECT id_aprobacion FROM tbl_oc_aprobaciones WHERE id_oc = @o AND nivel_aprobacion = @n",
                                   New MySqlParameter("@o", idOC), New MySqlParameter("@n", nivel)))
    End Function

    ' ── el trabajo completo ────────────────────────────────────────────

    <Fact>
    Public Sub OrdenDeDosLineas_SeTotalizaGuardaApruebaEImprime()
        Dim idProv As Integer = NuevoProveedor("INTERNACIONAL")
        Dim oc As OrdenCompraH
        ' The editor's private methods are reached by reflection through Llamar and Miembro, so
        ' the totals come from the form's own code rather than from the test.
        Using frm As New frmEditarOrdenCompra()
            ' Las líneas entran por la lista del grid y se calculan con el código del editor.
            Dim lista = Llamar(frm, "ObtenerListaDetalles")
            ' Worked example: line A is 10 × 2.5 = 25 and line B is 4 × 4.2 = 16.8, so the
            ' subtotal is 41.8 and the 18% IVA is 7.524, giving a total of 49.324.
            For Each d In {Linea("T05-A", 10D, 2.5D, 18D), Linea("T05-B", 4D, 4.2D, 18D)}
                Llamar(frm, "CalcularImportesDetalle", d)
                lista.Add(d)
            Next
            ' The private supplier field is set directly because no supplier is picked on screen.
            frm.GetType().GetField("_idProveedorSeleccionado", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(frm, idProv)
            Llamar(frm, "ObtenerDatosFormulario", "BORRADOR")
            Llamar(frm, "CalcularTotales")
            ' The order is taken from the form before it is disposed, and it is then saved through
            ' the repository outside the form.
            oc = CType(Miembro(frm, "_ordenCompra"), OrdenCompraH)
        End Using
        Assert.Equal(41.8D, oc.Subtotal.Value)
        Assert.Equal(7.524D, oc.IVA.Value)
        Assert.Equal(49.324D, oc.Total.Value)
        Assert.Equal(2, oc.Detalles.Count)

        Dim repo As New OrdenCompraRepository()
        Dim idOC As Integer = repo.GuardarOrdenCompra(oc)
        Dim leida = repo.ObtenerOrdenCompraPorId(idOC)
        Assert.Equal("BORRADOR", leida.Estado)
        Assert.Equal($"PROVEEDOR PRUEBA {_sec}", leida.Proveedor?.Nombre)
        Assert.Equal(2, leida.Detalles.Count)
        ' Line A keeps its tax inside its line total: 25 plus 18% of 25 (4.5) is 29.5.
        Assert.Equal(29.5D, leida.Detalles.Single(Function(d) d.CodigoProducto = "T05-A").TotalLinea.Value)
        Assert.Equal(49.324D, leida.Total.Value)

        AsegurarUsuario("admin")
        Assert.True(AprobacionHelper.CrearSolicitudesAprobacion(idOC, leida.NumeroOC, leida.TipoCompra, leida.Total.Value, "admin"))
        Assert.Equal("PENDIENTE_APROBACION", AprobacionHelper.ObtenerEstadoOC(idOC))
        ' Single fails unless exactly one pending approval for admin belongs to this order, so the
        ' order gets just one level at this amount.
        Dim pendiente = AprobacionHelper.ObtenerAprobacionesPendientesUsuario("admin").Rows.Cast(Of DataRow)().
            Single(Function(r) Convert.ToInt32(r("id_oc")) = idOC)
        Assert.True(AprobacionHelper.AprobarNivel(Convert.ToInt32(pendiente("id_aprobacion")), "Conforme", "admin"))
        Assert.Equal("APROBADA", AprobacionHelper.ObtenerEstadoOC(idOC))

        Dim carpeta As String = Path.Combine(Path.GetTempPath(), "p05_pdf")
        Directory.CreateDirectory(carpeta)
        Dim pdf As String = PdfOrdenCompraDoc.PdfOrdenCompra(idOC, carpeta)
        Assert.True(File.Exists(pdf))
        ' A PDF file begins with the ASCII bytes "%PDF", so the first four bytes show that a real
        ' PDF was written.
        Assert.Equal("%PDF", System.Text.Encoding.ASCII.GetString(File.ReadAllBytes(pdf), 0, 4))
    End Sub

    ' ── reglas ─────────────────────────────────────────────────────────

    <Fact>
    Public Sub NivelSuperior_NoApruebaAntesQueElInferior()
        AsegurarUsuario("admin")
        AsegurarUsuario("t05jefe")
        ' This rule only covers LOCAL orders from 5000 to 6000 at level 2, so an order of 5500
        ' needs it as well as the level 1 that the test reads next.
        Dim idRegla As Integer = Convert.ToInt32(Sql(
            "INSERT INTO tbl_oc_config_aprobaciones (tipo_compra, monto_minimo, monto_maximo, nivel_aprobacion, rol_aprobador, usuario_aprobador, activo) " &
            "VALUES ('LOCAL', 5000, 6000, 2, 'JEFE_COMPRAS', 't05jefe', 1); SELECT LAST_INSERT_ID();"))
        Try
            Dim oc = OrdenGuardada(5500D)
            AprobacionHelper.CrearSolicitudesAprobacion(oc.IdOC, oc.NumeroOC, "LOCAL", 5500D, "admin")
            Dim nivel1 = IdAprobacion(oc.IdOC, 1), nivel2 = IdAprobacion(oc.IdOC, 2)

            ' The logged-in user is switched before each step so that every action runs as the
            ' approver being tested.
            BDTools._usuarioLogueado = "t05jefe"
            Assert.False(AprobacionHelper.UsuarioPuedeAprobar(nivel2, "t05jefe"))
            ' Level 2 is refused while level 1 is still pending: both the permission check and the
            ' approval itself fail.
            Assert.Throws(Of Exception)(Sub() AprobacionHelper.AprobarNivel(nivel2, "", "t05jefe"))

            BDTools._usuarioLogueado = "admin"
            AprobacionHelper.AprobarNivel(nivel1, "ok", "admin")
            Assert.Equal("PENDIENTE_APROBACION", AprobacionHelper.ObtenerEstadoOC(oc.IdOC))

            BDTools._usuarioLogueado = "t05jefe"
            Assert.True(AprobacionHelper.UsuarioPuedeAprobar(nivel2, "t05jefe"))
            AprobacionHelper.AprobarNivel(nivel2, "ok", "t05jefe")
            Assert.Equal("APROBADA", AprobacionHelper.ObtenerEstadoOC(oc.IdOC))
        Finally
            ' The rule is deleted in Finally so that later tests, which use other amounts, never
            ' pick it up, even when an assertion fails.
            Sql("DELETE FROM tbl_oc_config_aprobaciones WHERE id_configuracion = @id", New MySqlParameter("@id", idRegla))
        End Try
    End Sub

    <Fact>
    Public Sub RechazoDeUnNivel_RechazaLaOrdenYLosDemasNiveles()
        AsegurarUsuario("admin")
        AsegurarUsuario("t05jefe")
        Dim idRegla As Integer = Convert.ToInt32(Sql(
            "INSERT INTO tbl_oc_config_aprobaciones (tipo_compra, monto_minimo, monto_maximo, nivel_aprobacion, rol_aprobador, usuario_aprobador, activo) " &
            "VALUES ('LOCAL', 7000, 8000, 2, 'JEFE_COMPRAS', 't05jefe', 1); SELECT LAST_INSERT_ID();"))
        Try
            Dim oc = OrdenGuardada(7500D)
            AprobacionHelper.CrearSolicitudesAprobacion(oc.IdOC, oc.NumeroOC, "LOCAL", 7500D, "admin")
            Assert.True(AprobacionHelper.RechazarNivel(IdAprobacion(oc.IdOC, 1), "Precio fuera de mercado", "admin"))
            Assert.Equal("RECHAZADA", AprobacionHelper.ObtenerEstadoOC(oc.IdOC))
            ' Rejecting level 1 also closes level 2, so no row of the order stays PENDIENTE.
            Assert.Equal(0, Convert.ToInt32(Sql("SELECT COUNT(*) FROM tbl_oc_aprobaciones WHERE id_oc = @o AND estado_aprobacion = 'PENDIENTE'",
                                                New MySqlParameter("@o", oc.IdOC))))
        Finally
            Sql("DELETE FROM tbl_oc_config_aprobaciones WHERE id_configuracion = @id", New MySqlParameter("@id", idRegla))
        End Try
    End Sub

    <Fact>
    Public Sub AprobadorSoloDelLoginCentral_RecibeSuNivel()
        AsegurarUsuario("admin")
        Dim central As String = $"t05c{Now:HHmmssfff}"
        ' The user exists only in the central companies database: a global user plus an access row
        ' for this company's RUC, linked through LAST_INSERT_ID inside the same command.
        Using cn = TestDb.Sociedades(), cmd As New MySqlCommand(
            "INSERT INTO tbl_usuarios_globales (email, nombre, estado) VALUES (@u, @u, 1); " &
            "INSERT INTO tbl_accesos (id_usuario_global, id_empresa, id_usuario_local, estado) VALUES (LAST_INSERT_ID(), @e, @u, 1)", cn)
            cmd.Parameters.AddWithValue("@u", central)
            cmd.Parameters.AddWithValue("@e", TestDb.RucEmpresa)
            cmd.ExecuteNonQuery()
        End Using
        ' With central login on and the company RUC set, the approver named in the rule is
        ' expected to be resolved through the central tables.
        Declaraciones.UsarLoginCentral = True : Declaraciones.RucdeEmpresa = TestDb.RucEmpresa
        Dim idRegla As Integer = Convert.ToInt32(Sql(
            "INSERT INTO tbl_oc_config_aprobaciones (tipo_compra, monto_minimo, monto_maximo, nivel_aprobacion, rol_aprobador, usuario_aprobador, activo) " &
            "VALUES ('LOCAL', 9000, 10000, 2, 'COMPRAS', @u, 1); SELECT LAST_INSERT_ID();", New MySqlParameter("@u", central)))
        Try
            Dim oc = OrdenGuardada(9500D)
            Assert.True(AprobacionHelper.CrearSolicitudesAprobacion(oc.IdOC, oc.NumeroOC, "LOCAL", 9500D, "admin"))
            Assert.Equal(central, Convert.ToString(Sql("SELECT usuario_aprobador FROM tbl_oc_aprobaciones WHERE id_aprobacion = @a",
                                                       New MySqlParameter("@a", IdAprobacion(oc.IdOC, 2)))))
        Finally
            ' Central login is switched off again in Finally so that other tests keep the local
            ' user lookup.
            Declaraciones.UsarLoginCentral = False
            Sql("DELETE FROM tbl_oc_config_aprobaciones WHERE id_configuracion = @id", New MySqlParameter("@id", idRegla))
        End Try
    End Sub

    <Fact>
    Public Sub SinReglaAplicable_NoSeEnviaYLaOrdenSigueEnBorrador()
        Dim oc = OrdenGuardada(100D)
        ' Adding 10 to every activo flag moves all rules off their current value at once, and
        ' subtracting 10 in Finally puts each flag back exactly as it was.
        Sql("UPDATE tbl_oc_config_aprobaciones SET activo = activo + 10")
        Try
            Dim ex = Assert.Throws(Of Exception)(Function() AprobacionHelper.CrearSolicitudesAprobacion(oc.IdOC, oc.NumeroOC, "LOCAL", 100D, "admin"))
            Assert.Contains("No hay ninguna regla", ex.Message)
        Finally
            Sql("UPDATE tbl_oc_config_aprobaciones SET activo = activo - 10")
        End Try
        ' A failed send leaves the order in BORRADOR with no approval rows, so nothing
        ' half-created is left behind.
        Assert.Equal("BORRADOR", AprobacionHelper.ObtenerEstadoOC(oc.IdOC))
        Assert.Equal(0, Convert.ToInt32(Sql("SELECT COUNT(*) FROM tbl_oc_aprobaciones WHERE id_oc = @o", New MySqlParameter("@o", oc.IdOC))))
    End Sub

    <Fact>
    Public Sub OrdenSinLineas_NoSeGuarda()
        Dim oc As New OrdenCompraH With {.NumeroOC = $"T05-VACIA-{Now:HHmmssfff}", .TipoCompra = "LOCAL", .FechaEmision = Now,
                                         .IdProveedor = NuevoProveedor("LOCAL"), .Moneda = "PEN", .Estado = "BORRADOR"}
        Dim ex = Assert.Throws(Of Exception)(Function() New OrdenCompraRepository().GuardarOrdenCompra(oc))
        Assert.Contains("al menos un detalle", ex.Message)
        ' After the refused save the order number is not in the database, so nothing was written
        ' before the check.
        Assert.False(New OrdenCompraRepository().VerificarNumeroOCExistente(oc.NumeroOC))
    End Sub

    ' Una orden sin incoterm, condición de pago ni plazo, leída y guardada otra vez, los deja vacíos.
    <Fact>
    Public Sub OrdenSinIncotermNiCondicion_LeidaYGuardadaLosDejaVacios()
        Dim repo As New OrdenCompraRepository()
        Dim oc = OrdenGuardada(100D)
        ' The order is read and then saved again unchanged, which is the round trip that must keep
        ' the optional fields null.
        repo.GuardarOrdenCompra(repo.ObtenerOrdenCompraPorId(oc.IdOC))
        Assert.Equal(0, Convert.ToInt32(Sql("SELECT COUNT(*) FROM tbl_oc_ordenes_compra WHERE id_oc = @o AND " &
                                            "(id_incoterm IS NOT NULL OR id_condicion_pago IS NOT NULL OR plazo_entrega_dias IS NOT NULL)",
                                            New MySqlParameter("@o", oc.IdOC))))
    End Sub

    <Fact>
    Public Sub FlujoDeEstados_SoloAdmiteLasTransicionesDelCatalogo()
        Assert.True(OCEstadosHelper.PuedeTransicionarOC("BORRADOR", "PENDIENTE_APROBACION"))
        Assert.False(OCEstadosHelper.PuedeTransicionarOC("BORRADOR", "APROBADA"))
        Assert.True(OCEstadosHelper.PuedeTransicionarOC("RECHAZADA", "BORRADOR"))
        Assert.False(OCEstadosHelper.PuedeTransicionarOC("CANCELADA", "BORRADOR"))
        Assert.False(OCEstadosHelper.PermiteRecepcion("PENDIENTE_APROBACION"))
        Assert.True(OCEstadosHelper.PermiteRecepcion("APROBADA"))
    End Sub

    ' ── gestión de órdenes: panel de filtros ──────────

    <Fact>
    Public Sub GestionDeOrdenes_MuestraLaFilaDeFiltrosPorFecha()
        Using g As New frmGestionOrdenesCompra()
            g.Show()
            ' The DoEvents passes let the shown form handle its layout and paint messages before
            ' the controls are measured.
            For i As Integer = 1 To 10 : Windows.Forms.Application.DoEvents() : Next
            Dim panel = Miembro(Of Windows.Forms.SplitContainer)(g, "SplitContainer").Panel1
            Dim hasta = Miembro(Of Windows.Forms.DateTimePicker)(g, "dtpFiltroFechaHasta")
            ' Both rectangles are compared in screen coordinates, so the filter panel has to reach
            ' at least as low as the "to" date picker.
            Assert.True(panel.RectangleToScreen(panel.ClientRectangle).Bottom >= hasta.RectangleToScreen(hasta.ClientRectangle).Bottom)
            g.Close()
        End Using
    End Sub

    ' ── el diálogo de una aprobación que no existe ──

    <Fact>
    Public Sub ProcesarAprobacion_QueNoExiste_SeCierraConCancelar()
        ' An approval id of -1 matches no row, and the dialog is expected to close itself with
        ' Cancel instead of showing.
        Using frm As New frmProcesarAprobacion(-1, frmProcesarAprobacion.TipoAccion.Aprobar)
            Assert.Equal(System.Windows.Forms.DialogResult.Cancel, frm.ShowDialog())
        End Using
    End Sub

End Class
