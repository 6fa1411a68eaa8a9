Imports System.IO
Imports System.Windows.Forms
Imports MySql.Data.MySqlClient
Imports RalraLio

''' <summary>
''' Seguridad, empresa y administración: un usuario nuevo con perfil entra y ve solo los menús
''' que su perfil permite; perfiles, permisos por usuario y de venta, accesos a empresas;
''' autorizaciones con PIN; cambio de contraseña; configuración de empresa y bloqueo por
''' inactividad; series y vendedores; tareas diarias; y las actualizaciones de esquema y del
''' programa contra el repositorio local stubs/ActualizacionesRepo. Después las reglas en que se
''' apoyan.
''' </summary>
Public Class SeguridadAdministracionTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a fresh instance for each test, so every test starts connected to the company
    ''' database and signed in as the administrator before its own steps run.
    ''' </summary>
    Public Sub New()
        TestDb.ConectarEmpresa()
        EntrarComo("admin", "Administrador")
    End Sub

    ''' <summary>
    ''' Runs after each test and puts the shared static state back. The central-login switch is
    ''' turned off because several tests turn it on. Signing in again as admin clears the permission
    ''' and menu caches, so the next test does not inherit the last user's answers. Turning the
    ''' session flag off last leaves no authenticated session behind.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Declaraciones.LoginCentralActivo = False
        EntrarComo("admin", "Administrador")
        BDTools.SesionAutenticada = False
    End Sub

    ' ── apoyo ──────────────────────────────────────────────────────────

    Private Shared Function Nuevo(prefijo As String) As String
        ' Gives a user or seller id that no earlier run has used. With a fresh number of 42,
        ' Nuevo("p11u") returns "p11u42". The lowercase form is what the tests later compare
        ' against stored ids.
        Return (prefijo & NumeroNuevo()).ToLower()
    End Function

    ''' <summary>La sesión del programa pasa al usuario, como la deja el ingreso.</summary>
    Private Shared Sub EntrarComo(u As String, rol As String)
        ' Sets the same static user, role and session flag that a real sign-in sets. Both caches
        ' are cleared after the new user is in place, so the next PuedeVer or menu pass recomputes
        ' for that user instead of answering from the previous one.
        BDTools._usuarioLogueado = u
        Declaraciones.Rol = rol
        BDTools.SesionAutenticada = True
        PermisosHelper.LimpiarCache()
        MenuSecurityHelper.LimpiarCache()
    End Sub

    ''' <summary>El formulario ya abierto (antes de que un Respondedor empiece a mirar).</summary>
    Private Shared Function Abierto(Of T As Form)(f As T) As T
        ' Showing the form and pumping messages lets its Load handler run and fill its controls.
        ' Tests build the form first in their Using lists, so this happens before the Respondedor
        ' that follows is created.
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>
    ''' Runs one statement against the central database on a connection of its own, which is
    ''' disposed as soon as the call returns. It returns ExecuteScalar's value: the first column of
    ''' the first row, or Nothing when there is no row. Tests also use it for INSERT and UPDATE,
    ''' where they ignore the result.
    ''' </summary>
    Private Shared Function Central(q As String, ParamArray p As MySqlParameter()) As Object
        Using cn = TestDb.Sociedades(), cmd As New MySqlCommand(q, cn)
            cmd.Parameters.AddRange(p)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Un usuario local con su identidad central y acceso a la empresa (sin cuenta MySQL).</summary>
    Private Shared Sub CrearUsuario(u As String, clave As String, Optional debeCambiar As Integer = 0)
        ' Builds the three rows a company user needs: a local active user with role 'Usuario', a
        ' central identity, and an access that links the two. The central identity's email has the
        ' form "local:<RUC>:<user>", which the other helpers and tests use to find it again.
        Sql("INSERT INTO tbl_usuarios (id, Nombres, Rol, Estado) VALUES (@u, @n, 'Usuario', 1)", Parametro("@u", u), Parametro("@n", "USUARIO " & u))
        ' MySQL computes the SHA-256 hash of the plain password, so the stored value is what the
        ' tests later match with SHA2('clave123',256). debeCambiar=1 marks the account as having
        ' to change its password at its next sign-in.
        Central("INSERT INTO tbl_usuarios_globales (email, nombre, password_hash, is_admin, estado, fecha_creacion, debe_cambiar_password) " &
                "VALUES (@m, @n, SHA2(@c,256), 0, 1, NOW(), @d)", Parametro("@m", "local:" & TestDb.RucEmpresa & ":" & u), Parametro("@n", u), Parametro("@c", clave), Parametro("@d", debeCambiar))
        ' INSERT ... SELECT takes the id that the central database just gave the new identity,
        ' found by its email, so no separate query for the id is needed. The access covers this
        ' company only, on channel 'AMBOS', and is active.
        Central("INSERT INTO tbl_accesos (id, id_usuario, id_usuario_global, id_empresa, id_usuario_local, canal, estado, fecha_creacion) " &
                "SELECT '', '', id, @e, @u, 'AMBOS', 1, NOW() FROM tbl_usuarios_globales WHERE email=@m",
                Parametro("@e", TestDb.RucEmpresa), Parametro("@u", u), Parametro("@m", "local:" & TestDb.RucEmpresa & ":" & u))
    End Sub

    ''' <summary>Un perfil activo que ve los módulos dados.</summary>
    Private Shared Function Perfil(nombre As String, ParamArray modulos As String()) As Integer
        ' Creates an active profile, reads its id back by name, and grants view rights on each
        ' module given. The read by name assumes the name is unique, which is why callers append
        ' NumeroNuevo. A call with no modules gives a profile that sees nothing.
        Sql("INSERT INTO tbl_perfiles_acceso (nombre, descripcion, activo, usuario_creacion) VALUES (@n, 'prueba P11', 1, 'admin')", Parametro("@n", nombre))
        Dim id = Convert.ToInt32(Sql("SELECT id_perfil FROM tbl_perfiles_acceso WHERE nombre=@n", Parametro("@n", nombre)))
        For Each m In modulos
            Sql("INSERT INTO tbl_perfiles_modulo (id_perfil, modulo, puede_ver) VALUES (@p, @m, 1)", Parametro("@p", id), Parametro("@m", m))
        Next
        Return id
    End Function

    ''' <summary>El catálogo de módulos armado desde el menú principal, como al abrir Perfiles.</summary>
    Private Shared Sub Catalogo()
        ' Syncs the module catalogue from the main menu, so codes such as mnuOcompra exist in
        ' tbl_modulos_catalogo before a profile or the permission screens refer to them.
        AccesoDiscoverer.SincronizarCatalogo(PorDefecto(Of Main)().MainMenu)
    End Sub

    Private Shared Function ItemMenu(nombre As String) As ToolStripMenuItem
        ' Looks the item up on the same default Main instance whose AplicarSeguridadMenus the
        ' tests call, so it reflects the availability that pass set.
        Return Miembro(Of ToolStripMenuItem)(PorDefecto(Of Main)(), nombre)
    End Function

    Private Shared Sub Config(clave As String, valor As String)
        ' MySQL's REPLACE writes the value whether or not the key already has a row. Calling it
        ' twice for one key leaves only the last value.
        Sql("REPLACE INTO tbl_config_apis_externas (clave, valor) VALUES (@c, @v)", Parametro("@c", clave), Parametro("@v", valor))
    End Sub

    ''' <summary>Un repositorio de actualizaciones local (el de stubs/) con los scripts dados
    ''' (carpeta/archivo → SQL); la configuración de la empresa apunta a él mientras dure.</summary>
    Private NotInheritable Class Repositorio
        Implements IDisposable
        ''' <summary>
        ''' Each instance gets its own temporary folder with a GUID in its name, so two repositories
        ''' never share script or installer files.
        ''' </summary>
        Public ReadOnly Raiz As String = Path.Combine(Path.GetTempPath(), "p11repo_" & Guid.NewGuid().ToString("N"))
        Public ReadOnly Url As String
        Private ReadOnly _srv As ActualizacionesRepo.ActualizacionesRepoServer
        ''' <summary>
        ''' Holds the configuration values that were in place before this repository took over,
        ''' keyed by configuration key. Dispose uses them to put things back.
        ''' </summary>
        Private ReadOnly _previas As New Dictionary(Of String, Object)

        ''' <summary>
        ''' Each test passes its own port (18111 to 18116), so the loopback servers never clash. The
        ''' server starts before the configuration is touched. The three old values are read before
        ''' they are overwritten, so Dispose can restore them. Schema scripts are then served under
        ''' Url &amp; "esquema" and the app manifest under app/version.json.
        ''' </summary>
        Public Sub New(puerto As Integer, Optional token As String = "")
            Directory.CreateDirectory(Path.Combine(Raiz, "repo"))
            Directory.CreateDirectory(Path.Combine(Raiz, "app"))
            Url = $"http://127.0.0.1:{puerto}/"
            _srv = New ActualizacionesRepo.ActualizacionesRepoServer(Url, Path.Combine(Raiz, "repo"), Path.Combine(Raiz, "app"), token)
            _srv.Start()
            For Each c In {"schema_repo_url", "schema_repo_token", "app_update_url"}
                ' When the key has no row, the query gives Nothing. Dispose takes that as a sign
                ' to delete the key rather than write an empty value.
                _previas(c) = Sql("SELECT valor FROM tbl_config_apis_externas WHERE clave=@c", Parametro("@c", c))
            Next
            Config("schema_repo_url", Url & "esquema")
            Config("schema_repo_token", token)
            Config("app_update_url", Url & "app/version.json")
        End Sub

        ''' <summary>
        ''' The file name may carry a subfolder, such as "Estructura/x.sql". The file's own
        ''' directory is created first so WriteAllText does not fail on a missing folder.
        ''' </summary>
        Public Sub Script(carpeta As String, archivo As String, sql As String)
            Dim f = Path.Combine(Raiz, "repo", carpeta, archivo)
            Directory.CreateDirectory(Path.GetDirectoryName(f))
            File.WriteAllText(f, sql)
        End Sub

        ''' <summary>
        ''' The server is stopped before the configuration is restored, so no request is served with
        ''' the restored settings. Keys that did not exist before are deleted and the rest are
        ''' rewritten. If the temporary folder cannot be deleted, the error is ignored so it cannot
        ''' mask the test's result.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            _srv.Dispose()
            For Each kv In _previas
                If kv.Value Is Nothing Then
                    Sql("DELETE FROM tbl_config_apis_externas WHERE clave=@c", Parametro("@c", kv.Key))
                Else
                    Config(kv.Key, Convert.ToString(kv.Value))
                End If
            Next
            Try : Directory.Delete(Raiz, True) : Catch : End Try
        End Sub
    End Class

    ' ── los trabajos ───────────────────────────────────────────────────

    <Fact>
    Public Sub Usuarios_UsuarioNuevoConPerfilEntraYVeSoloSusMenus()
        ' The catalogue must exist before the profile refers to mnuOcompra. Turning central login
        ' on makes the user form also create the central identity that is checked after saving.
        Catalogo()
        Dim u = Nuevo("p11u"), nombrePerfil = "P11 VENTAS " & NumeroNuevo()
        Dim idPerfil = Perfil(nombrePerfil, "mnuOcompra")
        Declaraciones.LoginCentralActivo = True
        Using frm = Abierto(New Usuario()), r As New Respondedor()
            frm.Show()
            Application.DoEvents()
            Miembro(Of TextBox)(frm, "TxtId").Text = u
            Miembro(Of TextBox)(frm, "TxtPass").Text = "clave123"
            Miembro(Of TextBox)(frm, "TxtRepass").Text = "clave123"
            Miembro(Of TextBox)(frm, "TxtNomb").Text = "Vendedor P11"
            Miembro(Of CheckBox)(frm, "ChkEst").Checked = True
            ' Company boxes carry "RUC|..." in their Tag, so only the test company is ticked.
            For Each ck In Miembro(Of GroupBox)(frm, "gpbd").Controls.OfType(Of CheckBox)()
                ck.Checked = Convert.ToString(ck.Tag).StartsWith(TestDb.RucEmpresa & "|")
            Next
            ' Ticks only the PD and 03 series whose third column is "1". The count assertion after
            ' saving expects those two rows on terminal 1.
            For Each it As ListViewItem In Miembro(Of ListView)(frm, "lstDetalle").Items
                it.Checked = (it.Text = "PD" OrElse it.Text = "03") AndAlso it.SubItems(2).Text = "1"
            Next
            ' The combo holds id-to-name pairs, so the profile is chosen by its unique name. It is
            ' applied before saving.
            Dim cbo = Miembro(Of ComboBox)(frm, "_cboPerfil")
            cbo.SelectedItem = cbo.Items.Cast(Of KeyValuePair(Of Integer, String))().First(Function(k) k.Value = nombrePerfil)
            Clic(frm, "AplicarPerfil_Click")
            Clic(frm, "CmdAceptar_Click")
            Assert.Contains(r.Mensajes, Function(m) m.Contains("Se guardó la información"))
        End Using

        ' After saving there should be one active user with role 'Usuario', one link to the chosen
        ' profile, and exactly two series rows (PD and 03) on terminal 1.
        Assert.Equal("Usuario", Sql("SELECT Rol FROM tbl_usuarios WHERE id=@u AND Estado=1", Parametro("@u", u)))
        Assert.Equal(idPerfil, Convert.ToInt32(Sql("SELECT id_perfil FROM tbl_usuarios_perfil WHERE id_usuario=@u", Parametro("@u", u))))
        Assert.Equal(2L, Sql("SELECT COUNT(*) FROM tbl_usuterminal WHERE id_usuario=@u AND id_terminal=1 AND tipdoc IN ('PD','03')", Parametro("@u", u)))
        ' Entra con su contraseña inicial y el primer ingreso le pide cambiarla.
        Assert.Equal(1L, Convert.ToInt64(Central("SELECT g.debe_cambiar_password FROM tbl_usuarios_globales g JOIN tbl_accesos a ON a.id_usuario_global=g.id " &
                                                "WHERE a.id_usuario_local=@u AND a.estado=1 AND g.password_hash=SHA2('clave123',256)", Parametro("@u", u))))

        ' Ya dentro, el menú muestra lo que da su perfil y nada más.
        EntrarComo(u, "Usuario")
        ' Available is checked rather than Visible because a ToolStripItem's Visible reads false
        ' whenever its parent is not on screen. Available reflects the item's own state as set by
        ' the security pass.
        Llamar(PorDefecto(Of Main)(), "AplicarSeguridadMenus")
        Assert.True(ItemMenu("mnuOcompra").Available)
        Assert.False(ItemMenu("mnuCustomers").Available)
        ' Neither the user administration item nor the security menu is in the profile, so a
        ' profiled user must not get them.
        Assert.False(ItemMenu("btnUsers").Available)
        Assert.False(ItemMenu("mnuSeguridad").Available)
    End Sub

    <Fact>
    Public Sub PerfilesAcceso_NuevoPerfilGuardaLosModulosQueVe()
        Dim nombre = "P11 PERFIL " & NumeroNuevo()
        Using frm As New frmPerfilesAcceso()
            frm.Show()
            Application.DoEvents()
            ' The catalogue check runs after the form is shown and before any profile exists. It
            ' expects opening the screen to have already synced mnuOcompra under the COMPRAS
            ' category.
            Assert.True(Convert.ToInt64(Sql("SELECT COUNT(*) FROM tbl_modulos_catalogo WHERE codigo='mnuOcompra' AND categoria='COMPRAS'")) = 1)
            ' The two prompts that btnNuevoPerfil opens are answered in order: first the name,
            ' then the description. Once the queue is empty, or when a dialog has no text box, the
            ' handler returns False and lets that dialog pass.
            Dim entradas As New Queue(Of String)({nombre, "Perfil de prueba"})
            Using r As New Respondedor(Function(f)
                                           Dim t = TodosLosControles(f).OfType(Of TextBox)().FirstOrDefault()
                                           If t Is Nothing OrElse entradas.Count = 0 Then Return False
                                           t.Text = entradas.Dequeue()
                                           f.DialogResult = DialogResult.OK
                                           Return True
                                       End Function)
                Clic(frm, "btnNuevoPerfil_Click")
            End Using
            ' Selecting the new profile loads its module grid. FindIndex gives -1 if the name is
            ' missing, and the later assertions would then fail.
            Miembro(Of ListBox)(frm, "LstPerfiles").SelectedIndex = Miembro(Of ListBox)(frm, "LstPerfiles").Items.Cast(Of Object)().ToList().FindIndex(Function(o) o.ToString() = nombre)
            For Each fila As DataGridViewRow In Miembro(Of DataGridView)(frm, "MGrid").Rows
                If Convert.ToString(fila.Cells("Codigo").Value) = "btnCajaChica" Then fila.Cells("Ver").Value = True
            Next
            Clic(frm, "btnGuardar_Click")
        End Using
        ' Only btnCajaChica was ticked. The saved profile should hold puede_ver=1 for it and a
        ' stored 0 for mnuOcompra, which shows that unticked modules are written too.
        Dim id = Sql("SELECT id_perfil FROM tbl_perfiles_acceso WHERE nombre=@n AND activo=1", Parametro("@n", nombre))
        Assert.Equal(1, Convert.ToInt32(Sql("SELECT puede_ver FROM tbl_perfiles_modulo WHERE id_perfil=@p AND modulo='btnCajaChica'", Parametro("@p", id))))
        Assert.Equal(0, Convert.ToInt32(Sql("SELECT puede_ver FROM tbl_perfiles_modulo WHERE id_perfil=@p AND modulo='mnuOcompra'", Parametro("@p", id))))
    End Sub

    <Fact>
    Public Sub PermisosPorUsuario_PermisoDirectoYPerfilDanLoQueVe()
        ' The user gets a direct grant from the grid first and a profile after that. The checks
        ' then tell apart what comes from each source.
        Catalogo()
        Dim u = Nuevo("p11d"), nombrePerfil = "P11 COMPRAS " & NumeroNuevo()
        CrearUsuario(u, "clave123")
        Perfil(nombrePerfil, "mnuOcompra")
        Using frm As New frmPermisosUsuario()
            frm.Show()
            Application.DoEvents()
            ' Choosing the user in the list loads that user's grid before the caja chica row is
            ' ticked and saved.
            Miembro(Of ListBox)(frm, "LstUsuarios").SelectedItem = u
            For Each fila As DataGridViewRow In Miembro(Of DataGridView)(frm, "MGrid").Rows
                If Convert.ToString(fila.Cells("Codigo").Value) = "btnCajaChica" Then fila.Cells("Ver").Value = True
            Next
            Clic(frm, "btnGuardar_Click")
            Miembro(Of ToolStripComboBox)(frm, "cboPerfil").SelectedItem = Miembro(Of ToolStripComboBox)(frm, "cboPerfil").Items.Cast(Of KeyValuePair(Of Integer, String))().First(Function(k) k.Value = nombrePerfil)
            Clic(frm, "btnAsignarPerfil_Click")
        End Using
        ' The direct grant is stored with level 1 and puede_ver=1.
        Assert.Equal(1, Convert.ToInt32(Sql("SELECT nivel FROM tbl_permisos_modulo WHERE id_usuario=@u AND modulo='btnCajaChica' AND puede_ver=1", Parametro("@u", u))))
        EntrarComo(u, "Usuario")
        Assert.True(PermisosHelper.PuedeVer("btnCajaChica"))       ' permiso directo
        Assert.True(PermisosHelper.PuedeVer("mnuOcompra"))         ' del perfil
        Assert.False(PermisosHelper.PuedeVer("mnuCustomers"))
    End Sub

    <Fact>
    Public Sub PermisosDeVenta_ElVendedorSoloUsaSusTiposYSeries()
        ' v is a seller and u a user who is given a profile, which takes away u's unrestricted
        ' access.
        Dim v = Nuevo("v"), u = Nuevo("p11c")
        Sql("INSERT INTO tbl_vendedores (id, Nombres, Estado) VALUES (@v, 'VENDEDOR P11', 1)", Parametro("@v", v))
        CrearUsuario(u, "clave123")
        ' Con un perfil el usuario deja de tener acceso total (sin ninguno, todo le está abierto).
        Sql("INSERT INTO tbl_usuarios_perfil (id_usuario, id_perfil) VALUES (@u, @p)", Parametro("@u", u), Parametro("@p", Perfil("P11 CAJA " & NumeroNuevo(), "btnCajaChica")))
        Using frm = Abierto(New frmPermisosVenta()), r As New Respondedor()
            frm.Show()
            Application.DoEvents()
            Dim cbo = Miembro(Of ComboBox)(frm, "_cboVendedor")
            ' Sellers are listed as text containing "(<id>)", so the test's seller is picked by
            ' that fragment.
            cbo.SelectedIndex = cbo.Items.Cast(Of Object)().ToList().FindIndex(Function(o) o.ToString().Contains("(" & v & ")"))
            Dim tipos = Miembro(Of CheckedListBox)(frm, "_clbTipos"), series = Miembro(Of CheckedListBox)(frm, "_clbSeries")
            ' Allows only document type "01" and the first series in the list. The later checks
            ' expect that first entry to be series 1.
            tipos.SetItemChecked(tipos.Items.Cast(Of Object)().ToList().FindIndex(Function(o) Convert.ToString(Miembro(o, "Id")) = "01"), True)
            series.SetItemChecked(0, True)
            Llamar(frm, "Guardar", frm, EventArgs.Empty)
            Assert.Contains(r.Mensajes, Function(m) m.Contains("Permisos guardados"))
        End Using
        EntrarComo(u, "Usuario")
        ' Type 01 and series 1 are allowed. Type 03 and series 2 are not. A seller that was never
        ' configured falls back to having everything open.
        Assert.True(PermisosVenta.PuedeUsarTipo(v, "01"))
        Assert.False(PermisosVenta.PuedeUsarTipo(v, "03"))
        Assert.True(PermisosVenta.PuedeUsarSerie(v, 1))
        Assert.False(PermisosVenta.PuedeUsarSerie(v, 2))
        Assert.True(PermisosVenta.PuedeUsarTipo(Nuevo("v"), "03"))  ' sin restricciones: todo
        EntrarComo("admin", "Administrador")
        Assert.True(PermisosVenta.PuedeUsarTipo(v, "03"))          ' la gerencia no se limita
    End Sub

    ''' <summary>Teclea en el diálogo de autorización, con sus teclas, un PIN y OK.</summary>
    Private Shared Sub Teclear(f As Form, pin As String)
        ' Presses each digit key of the keypad, then OK. The extra "K" stands for OK, so PIN
        ' "534567" clicks 5, 3, 4, 5, 6, 7 and then OK. First throws if the dialog has no button
        ' with that label.
        Dim teclas = TodosLosControles(f).OfType(Of Button)().ToList()
        For Each c In pin & "K"
            teclas.First(Function(b) b.Text = If(c = "K"c, "OK", c.ToString())).PerformClick()
        Next
    End Sub

    <Fact>
    Public Sub Autorizacion_SePideYLaConcedeElSupervisorConSuPin()
        ' Both users get valid PINs, but only sup gets the AUT_ANULARPEDIDO right. pinSup falls in
        ' 100000 to 899999 and pinOtro in 900000 to 999998. For example, 1234567 Mod 800000 =
        ' 434567 gives 534567. The ranges never overlap, so the two six-digit PINs always differ.
        Dim sup = Nuevo("p11s"), otro = Nuevo("p11o")
        CrearUsuario(sup, "clave123") : CrearUsuario(otro, "clave123")
        Dim pinSup = (100000 + NumeroNuevo() Mod 800000).ToString(), pinOtro = (900000 + NumeroNuevo() Mod 99999).ToString()
        Assert.True(AutorizacionService.GuardarPinUsuario(sup, pinSup))
        Assert.True(AutorizacionService.GuardarPinUsuario(otro, pinOtro))
        Sql("INSERT INTO tbl_controlaccess (id, id_user, Permiso) VALUES ('AUT_ANULARPEDIDO', @u, 1)", Parametro("@u", sup))
        ' Controlar=1 switches on the PIN check for ANULARPEDIDO. The Finally block switches it
        ' off again so other tests are never asked for a PIN.
        Sql("UPDATE tbl_passwords SET Controlar=1 WHERE Tipo='ANULARPEDIDO'")
        Dim doc = "PD 1-" & NumeroNuevo()
        Try
            Dim ok As Boolean
            ' The wrong-permission PIN is keyed in first, then the supervisor's PIN. If the dialog
            ' has not ended with OK, it is set to Cancel so the modal call returns instead of
            ' blocking the test.
            Using r As New Respondedor(Function(f)
                                           If TypeOf f IsNot frmAutorizacion Then Return False
                                           Teclear(f, pinOtro)   ' un PIN válido pero sin el permiso
                                           Teclear(f, pinSup)
                                           If f.DialogResult <> DialogResult.OK Then f.DialogResult = DialogResult.Cancel
                                           Return True
                                       End Function)
                ok = AutorizacionService.Pedir("ANULARPEDIDO", doc, "Anular el pedido completo")
            End Using
            Assert.True(ok)
            ' The log ties the granted document to the supervisor who keyed the PIN and to the
            ' signed-in 'admin' who asked.
            Assert.Equal(sup, Sql("SELECT Supervisor FROM tbl_autorizaciones_log WHERE Documento=@d AND Concedida=1 AND Usuario='admin'", Parametro("@d", doc)))

            ' Tres PIN errados cierran el diálogo sin autorizar, y queda anotado por qué.
            Using r As New Respondedor(Function(f)
                                           If TypeOf f IsNot frmAutorizacion Then Return False
                                           ' Keys the PIN of the user without the right three
                                           ' times and never keys a valid supervisor PIN.
                                           For i = 1 To 3 : Teclear(f, pinOtro) : Next
                                           Return True
                                       End Function)
                ok = AutorizacionService.Pedir("ANULARPEDIDO", doc & "X", "Anular el pedido completo")
            End Using
            Assert.False(ok)
            ' The refusal is logged with Concedida=0, and its detail names the missing right.
            Assert.Contains("no tiene permiso", Convert.ToString(Sql("SELECT Detalle FROM tbl_autorizaciones_log WHERE Documento=@d AND Concedida=0", Parametro("@d", doc & "X"))))
        Finally
            Sql("UPDATE tbl_passwords SET Controlar=0 WHERE Tipo='ANULARPEDIDO'")
        End Try
        ' Sin el control activo no se pide nada y se concede.
        Assert.True(AutorizacionService.Pedir("ANULARPEDIDO", doc & "Y", ""))
    End Sub

    <Fact>
    Public Sub Autorizacion_SiLaBdNoRespondeSePideElPin()
        ' The session connection is swapped for one to port 1 with a 2-second timeout, so every
        ' query fails quickly. Requiere must still say a PIN is needed rather than let the action
        ' through. Finally puts the real connection back.
        Dim sesion = BDTools.cnMySQL
        BDTools.cnMySQL = New MySqlConnection("Server=127.0.0.1;Port=1;UserID=nanouser;Connection Timeout=2")
        Try
            Assert.True(AutorizacionService.Requiere("ANULARPEDIDO"))
        Finally
            BDTools.cnMySQL = sesion
        End Try
    End Sub

    <Fact>
    Public Sub CambiarContrasena_UsuarioNuevoLaCambiaCreaSuPinYSigueEnSesion()
        ' pin is six digits in 300000 to 399998. The user must change the password, which leads
        ' the form into PIN creation once the new password is saved.
        Dim u = Nuevo("p11p"), pin = (300000 + NumeroNuevo() Mod 99999).ToString()
        CrearUsuario(u, "clave123", debeCambiar:=1)
        EntrarComo(u, "Usuario")
        Dim avisos As New List(Of String)
        ' In the PIN dialog, "12345" is tried first and its warning is captured, then the valid
        ' PIN is saved. If the dialog is not OK afterwards, Cancel closes it so the password form
        ' can continue.
        Using frm = Abierto(New CambiarPassword()),
              r As New Respondedor(Function(f)
                                       If TypeOf f IsNot frmAsignarPin Then Return False
                                       Miembro(Of TextBox)(f, "_txt1").Text = "12345" : Miembro(Of TextBox)(f, "_txt2").Text = "12345"
                                       Llamar(f, "Guardar")
                                       avisos.Add(Miembro(Of Label)(f, "_lblAviso").Text)
                                       Miembro(Of TextBox)(f, "_txt1").Text = pin : Miembro(Of TextBox)(f, "_txt2").Text = pin
                                       Llamar(f, "Guardar")
                                       If f.DialogResult <> DialogResult.OK Then f.DialogResult = DialogResult.Cancel
                                       Return True
                                   End Function)
            frm.Show()
            Miembro(Of TextBox)(frm, "TxtActual").Text = "clave123"
            Miembro(Of TextBox)(frm, "TxtNueva").Text = "nueva456"
            Miembro(Of TextBox)(frm, "TxtConfirma").Text = "nueva456"
            Clic(frm, "CmdGuardar_Click")
            Assert.Contains(r.Mensajes, Function(m) m.Contains("Contraseña actualizada"))
        End Using
        ' The five-digit PIN was refused with the six-digit rule. The central identity now has the
        ' new hash and its must-change flag is cleared, and the central check accepts the new
        ' password.
        Assert.Contains("exactamente 6 dígitos", avisos(0))
        Assert.Equal(0L, Convert.ToInt64(Central("SELECT g.debe_cambiar_password FROM tbl_usuarios_globales g JOIN tbl_accesos a ON a.id_usuario_global=g.id " &
                                                "WHERE a.id_usuario_local=@u AND g.password_hash=SHA2('nueva456',256)", Parametro("@u", u))))
        Assert.True(LoginCentral.ValidarClaveCentral(u, "nueva456"))
        ' La sesión sigue en su conexión: el PIN se guardó y la BD responde.
        Assert.Equal(ConnectionState.Open, BDTools.cnMySQL.State)
        Assert.Equal(u, AutorizacionService.UsuarioDelPin(pin))
    End Sub

    ''' <summary>La cuenta de servicio entra con la clave de CredencialesBD: la del registro si la hay, si no la de reserva.</summary>
    <Fact>
    Public Sub CuentaDeServicio_ConectaConLaClaveDeCredencialesBD()
        ' Reflection reaches the private static cache of the resolved service password. Filling it
        ' with a value that does not match makes both the company check and the central connection
        ' fail. Setting it back to Nothing lets the normal resolution run again.
        Dim clave = GetType(CredencialesBD).GetField("_resuelta", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Try
            clave.SetValue(Nothing, "otra-clave-del-registro")
            Assert.False(ConfigServidorMod.PuedeConectar(TestDb.Servidor, TestDb.Puerto, TestDb.Empresa))
            Assert.ThrowsAny(Of MySqlException)(Function() TestDb.Sociedades())
        Finally
            clave.SetValue(Nothing, Nothing)
        End Try
        Assert.True(ConfigServidorMod.PuedeConectar(TestDb.Servidor, TestDb.Puerto, TestDb.Empresa))
        ' This connection is opened only to prove that it opens. It is disposed right away.
        TestDb.Sociedades().Dispose()
    End Sub

    <Fact>
    Public Sub GestionAccesos_RevocaYReactivaElAccesoAUnaEmpresa()
        ' gid is the central identity that CrearUsuario linked to this user.
        Dim u = Nuevo("p11g")
        CrearUsuario(u, "clave123")
        Dim gid = Convert.ToInt32(Central("SELECT id_usuario_global FROM tbl_accesos WHERE id_usuario_local=@u", Parametro("@u", u)))
        Using frm = Abierto(New GestionAccesos()), r As New Respondedor()
            frm.Show()
            Application.DoEvents()
            Dim usuarios = Miembro(Of DataGridView)(frm, "dgvUsuarios"), accesos = Miembro(Of DataGridView)(frm, "dgvAccesos")
            ' Selecting the user's row loads that user's accesses. The new user has only the one
            ' access created for this company, so row 0 is that access.
            usuarios.CurrentCell = usuarios.Rows.Cast(Of DataGridViewRow)().First(Function(f) Convert.ToInt32(f.Cells("id").Value) = gid).Cells("email")
            accesos.CurrentCell = accesos.Rows(0).Cells("empresa")
            Clic(frm, "btnRevocar_Click")
            ' Revoking sets estado to 0 and stamps fecha_revocacion. Reactivating sets estado back
            ' to 1 and clears the date.
            Assert.Equal(0L, Convert.ToInt64(Central("SELECT estado FROM tbl_accesos WHERE id_usuario_local=@u AND fecha_revocacion IS NOT NULL", Parametro("@u", u))))
            accesos.CurrentCell = accesos.Rows(0).Cells("empresa")
            Clic(frm, "btnReactivar_Click")
        End Using
        Assert.Equal(1L, Convert.ToInt64(Central("SELECT estado FROM tbl_accesos WHERE id_usuario_local=@u AND fecha_revocacion IS NULL", Parametro("@u", u))))
    End Sub

    <Fact>
    Public Sub AccesosDeUsuarios_DesbloqueaYExigeCambioDeContrasena()
        Dim u = Nuevo("p11b")
        CrearUsuario(u, "clave123")
        ' Simulates a lock: five failed attempts and a lockout that started now.
        Central("UPDATE tbl_usuarios_globales SET login_attempts=5, lockout_time=NOW() WHERE email=@m", Parametro("@m", "local:" & TestDb.RucEmpresa & ":" & u))
        Using frm = Abierto(New frmResetUsuarios()), r As New Respondedor()
            frm.Show()
            Application.DoEvents()
            Dim lista = Miembro(Of ListView)(frm, "_lista")
            ' The row is found by any column that holds the user id. It is selected again before
            ' the second action.
            lista.Items.Cast(Of ListViewItem)().First(Function(i) i.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Any(Function(s) s.Text = u)).Selected = True
            Clic(frm, "_btnDesbloquear_Click")
            lista.Items.Cast(Of ListViewItem)().First(Function(i) i.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Any(Function(s) s.Text = u)).Selected = True
            Clic(frm, "_btnExigirCambio_Click")
        End Using
        ' One row must show both effects on the same identity: the counter is reset, the lockout
        ' is cleared, and a password change is now required.
        Assert.Equal(1L, Convert.ToInt64(Central("SELECT COUNT(*) FROM tbl_usuarios_globales WHERE email=@m AND login_attempts=0 AND lockout_time IS NULL AND debe_cambiar_password=1",
                                                 Parametro("@m", "local:" & TestDb.RucEmpresa & ":" & u))))
    End Sub

    <Fact>
    Public Sub SimuladorDeAccesos_MuestraLoQueVeCadaUsuario()
        ' Catalogue rows must exist so the simulation can list mnuOcompra and mnuCustomers.
        Catalogo()
        Dim u = Nuevo("p11m"), nombrePerfil = "P11 SIM " & NumeroNuevo()
        CrearUsuario(u, "clave123")
        Sql("INSERT INTO tbl_usuarios_perfil (id_usuario, id_perfil) VALUES (@u, @p)", Parametro("@u", u), Parametro("@p", Perfil(nombrePerfil, "mnuOcompra")))
        Dim resumen As String = Nothing
        ' resumen is passed ByRef and comes back as a one-line summary. The table has one row per
        ' key, with columns ver and origen.
        Dim dt = PermisosHelper.SimularAccesos(u, resumen)
        Assert.Equal("RESTRINGIDO por perfil: " & nombrePerfil, resumen)
        Dim fila = dt.Select("clave='mnuOcompra'")(0)
        Assert.Equal("SI", fila("ver"))
        Assert.Equal("concedido en el perfil", fila("origen"))
        ' A module outside the profile is shown as "-" rather than "SI".
        Assert.Equal("-", dt.Select("clave='mnuCustomers'")(0)("ver"))
        ' The administrator is not limited by any profile, so the summary reports full access.
        PermisosHelper.SimularAccesos("admin", resumen)
        Assert.StartsWith("ACCESO TOTAL", resumen)
    End Sub

    <Fact>
    Public Sub ConfigurarEmpresa_GuardaSusDatosYLaExtensionDeBloqueo()
        ' The contact gets a unique value, so the assertion after saving cannot be matched by data
        ' left from an earlier run.
        Dim contacto = "CONTACTO " & NumeroNuevo()
        Using frm = Abierto(New Empresa()), r As New Respondedor()
            frm.Show()
            Application.DoEvents()
            Miembro(Of TextBox)(frm, "TxtContacto").Text = contacto
            Clic(frm, "btnSave_Click")
        End Using
        Assert.Equal(contacto, Sql("SELECT Contacto FROM tbl_empresa WHERE id=@e", Parametro("@e", TestDb.RucEmpresa)))

        ' Extensiones de la empresa: el bloqueo por inactividad las lee.
        ExtensionesEmpresaRepository.Delete(TestDb.RucEmpresa, "BLOQUEO_INACTIVIDAD_MIN")
        ' The bloqueo key was deleted first, so the grid starts without it and AgregarFilaGrid
        ' adds it as a new row with 2 minutes.
        Using frm = Abierto(New frmExtensionesEmpresa(TestDb.RucEmpresa, "EMPRESA DEMO")), r As New Respondedor()
            frm.Show()
            Application.DoEvents()
            Llamar(frm, "AgregarFilaGrid", "BLOQUEO_INACTIVIDAD_MIN", "2")
            Clic(frm, "btnGuardar_Click")
            Assert.Contains(r.Mensajes, Function(m) m.Contains("Extensiones guardadas"))
        End Using
        Try
            ' Iniciar reads the 2-minute setting. Its private timer and minutes are read by
            ' reflection. A value of 0 followed by Recargar must disable the timer. Finally stops
            ' the timer and removes the key so no other test gets locked.
            InactividadBloqueo.Iniciar()
            Dim timer = CType(GetType(InactividadBloqueo).GetField("_timer", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).GetValue(Nothing), Timer)
            Assert.Equal(2, GetType(InactividadBloqueo).GetField("_minutos", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).GetValue(Nothing))
            Assert.True(timer.Enabled)
            ExtensionesEmpresaRepository.Upsert(TestDb.RucEmpresa, "BLOQUEO_INACTIVIDAD_MIN", "0")   ' 0 apaga el bloqueo
            InactividadBloqueo.Recargar()
            Assert.False(timer.Enabled)
        Finally
            InactividadBloqueo.Detener()
            ExtensionesEmpresaRepository.Delete(TestDb.RucEmpresa, "BLOQUEO_INACTIVIDAD_MIN")
        End Try
    End Sub

    <Fact>
    Public Sub PuntosDeVenta_CtrlBListaYLaSerieSeGuardaConSuImpresora()
        ' OnKeyDown is called directly with Control+B. The list it fills must include series 1 of
        ' document type 03.
        Using pv As New PuntosVenta()
            pv.Show()
            Llamar(pv, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.B))
            Assert.Contains(Miembro(Of ListView)(pv, "LstDetalle").Items.Cast(Of ListViewItem)(), Function(i) i.Text = "03" AndAlso i.SubItems(1).Text = "1")
        End Using
        Dim contacto = "CAJA " & NumeroNuevo()
        Try
            Using t = Abierto(New Terminal()), r As New Respondedor()
                ' Loads terminal 1, document 03. The description box must show the series text
                ' from the matching column.
                t.Cargar(1, "03")
                Assert.Equal("BOLETAS B001", Miembro(Of TextBox)(t, "TxtDato2").Text)   ' columnas por posición
                Miembro(Of TextBox)(t, "TxtDato4").Text = contacto
                ' The printer name is added to the combo before it is selected, so the selection
                ' works whatever the combo already held.
                Miembro(Of ComboBox)(t, "DtPrinter").Items.Add("IMPRESORA P11")
                Miembro(Of ComboBox)(t, "DtPrinter").SelectedItem = "IMPRESORA P11"
                Clic(t, "CmdSave_Click")
            End Using
            ' The contact goes to tbl_terminales. The printer goes to tbl_imprinters, keyed by
            ' document, series and this machine's name. Finally deletes that printer row so the
            ' next run starts clean.
            Assert.Equal(contacto, Sql("SELECT Contacto FROM tbl_terminales WHERE id=1 AND tipdoc='03'"))
            Assert.Equal("IMPRESORA P11", Sql("SELECT Impresora FROM tbl_imprinters WHERE td='03' AND serie=1 AND terminal=@t", Parametro("@t", My.Computer.Name)))
        Finally
            Sql("DELETE FROM tbl_imprinters WHERE td='03' AND serie=1 AND terminal=@t", Parametro("@t", My.Computer.Name))
        End Try
    End Sub

    <Fact>
    Public Sub Vendedores_NuevoVendedorSeRegistraYSeLista()
        ' Builds an eight-digit DNI in 40000000 to 49999998. For example, 12345678 Mod 9999999 =
        ' 2345679 gives 42345679.
        Dim dni = (40000000 + NumeroNuevo() Mod 9999999).ToString()
        Using v = Abierto(New Vendedor()), r As New Respondedor()
            v.LimpiarFormulario()
            Miembro(Of Control)(v, "TxtDNI").Text = dni
            ' The first save has a DNI but no names and must be refused with its message. The
            ' second save has names and an email and goes through.
            Clic(v, "btnGuardar_Click")                                   ' sin nombres: no se guarda
            Assert.Contains(r.Mensajes, Function(m) m.Contains("Los nombres son obligatorios"))
            Miembro(Of Control)(v, "TxtNombres").Text = "VENDEDORA P11"
            Miembro(Of Control)(v, "TxtEmail").Text = "vendedora@p11.pe"
            Clic(v, "btnGuardar_Click")
        End Using
        Using lista As New Vendedores()
            lista.Show()
            ' The list is searched by DNI. The new seller is expected in the first row, with the
            ' name in its second column.
            Miembro(Of Control)(lista, "TxtLicencia").Text = dni
            Clic(lista, "btnBuscar_Click")
            Assert.Equal("VENDEDORA P11", Miembro(Of ListView)(lista, "LstDetalle").Items(0).SubItems(1).Text)
        End Using
    End Sub

    <Fact>
    Public Sub ConfiguracionDeApis_AltaYBajaDeUnaClave()
        Dim clave = "p11_clave_" & NumeroNuevo()
        Using frm As New frmConfigApisExternas()
            frm.Show()
            Application.DoEvents()
            ' The key-value editor is matched by type name. It is filled, OK is pressed, and
            ' Cancel is forced if OK did not close it, so OnNuevo cannot block.
            Using r As New Respondedor(Function(f)
                                           If f.GetType().Name <> "frmEditarClaveValor" Then Return False
                                           Miembro(Of TextBox)(f, "txtClave").Text = clave
                                           Miembro(Of TextBox)(f, "txtValor").Text = "http://127.0.0.1:1/x"
                                           Miembro(Of Button)(f, "btnOk").PerformClick()
                                           If f.DialogResult <> DialogResult.OK Then f.DialogResult = DialogResult.Cancel
                                           Return True
                                       End Function)
                Llamar(frm, "OnNuevo", frm, EventArgs.Empty)
            End Using
            Assert.Equal("http://127.0.0.1:1/x", Sql("SELECT valor FROM tbl_config_apis_externas WHERE clave=@c", Parametro("@c", clave)))
            Dim lv = Miembro(Of ListView)(frm, "lv")
            ' Items carry their key in Tag, so the new key is found by Tag and not by its
            ' displayed text.
            lv.Items.Cast(Of ListViewItem)().First(Function(i) Convert.ToString(i.Tag) = clave).Selected = True
            ' A fresh Respondedor answers whatever OnEliminar shows before it deletes. After
            ' deleting, the key has no row and the query returns Nothing.
            Using r As New Respondedor()
                Llamar(frm, "OnEliminar", frm, EventArgs.Empty)
            End Using
        End Using
        Assert.Null(Sql("SELECT valor FROM tbl_config_apis_externas WHERE clave=@c", Parametro("@c", clave)))
    End Sub

    <Fact>
    Public Sub ActualizarEsquema_AplicaLoQuePublicaElRepositorio()
        ' The folder name carries a fresh number, so tbl_bd_versiones has no record of it and the
        ' script counts as pending.
        Dim carpeta = "2099-" & NumeroNuevo(), tabla = "tbl_p11_esquema_" & NumeroNuevo()
        Using repo As New Repositorio(18111, "tok-p11")
            ' The first comment line of a script becomes its description in the list. Here "--
            ' Tabla de prueba P11" is shown as "Tabla de prueba P11".
            repo.Script(carpeta, "Estructura/" & tabla & ".sql", "-- Tabla de prueba P11" & vbLf & "CREATE TABLE " & tabla & " (id INT);")
            Try
                Using frm = Abierto(New frmActualizarEsquema()), r As New Respondedor()
                    frm.Show()
                    Application.DoEvents()
                    Dim lst = Miembro(Of ListView)(frm, "lst")
                    ' Only this test's script is served, so exactly one pending item is listed.
                    Assert.Equal(1, lst.Items.Count)
                    Assert.Equal("Tabla de prueba P11", lst.Items(0).SubItems(2).Text)
                    Llamar(frm, "Aplicar", frm, EventArgs.Empty)
                    Assert.Contains(r.Mensajes, Function(m) m.Contains("Actualización completada"))
                End Using
                ' Applying creates the table, records the folder with result OK, and leaves
                ' nothing pending. Finally drops the table, and Dispose restores the repository
                ' settings.
                Assert.Equal(1L, Sql("SELECT COUNT(*) FROM information_schema.tables WHERE table_schema=DATABASE() AND table_name=@t", Parametro("@t", tabla)))
                Assert.Equal("OK", Sql("SELECT resultado FROM tbl_bd_versiones WHERE carpeta=@c", Parametro("@c", carpeta)))
                Assert.Empty(ActualizadorEsquema.BuscarPendientes())
            Finally
                Sql("DROP TABLE IF EXISTS " & tabla)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ActualizarEsquema_ScriptConUnaColumnaQueYaEstaAplicaElRestoDeSusSentencias()
        ' No token is given, so the server and the configuration both use an empty one.
        Dim carpeta = "2099-" & NumeroNuevo(), tabla = "tbl_p11_resto_" & NumeroNuevo()
        Using repo As New Repositorio(18116)
            ' The Contacto column already exists in tbl_empresa. The statement that adds it again
            ' must not stop the CREATE TABLE that follows it in the same file.
            repo.Script(carpeta, "Estructura/columna_y_tabla.sql", "-- Columna y tabla" & vbLf &
                        "ALTER TABLE tbl_empresa ADD COLUMN Contacto VARCHAR(150) NULL;" & vbLf & "CREATE TABLE " & tabla & " (id INT);")
            Try
                Dim res = ActualizadorEsquema.AplicarPendientes(ActualizadorEsquema.BuscarPendientes())
                ' The file as a whole is reported as YaEstaba, yet its second statement has still
                ' run.
                Assert.Equal(ActualizadorEsquema.EstadoAplicacion.YaEstaba, res.Single().Estado)
                Assert.Equal(1L, Sql("SELECT COUNT(*) FROM information_schema.tables WHERE table_schema=DATABASE() AND table_name=@t", Parametro("@t", tabla)))
            Finally
                Sql("DROP TABLE IF EXISTS " & tabla)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub NivelarServidor_AplicaLosCorrectoresEnCadaEsquema()
        ' Makes sure the main schema exists, so the orchestrator has both it and ralralio_demo to
        ' visit.
        Sql("CREATE DATABASE IF NOT EXISTS ralralio CHARACTER SET utf8mb4 COLLATE utf8mb4_general_ci")  ' la matriz
        Dim carpeta = "2099-" & NumeroNuevo()
        Using repo As New Repositorio(18112)
            repo.Script(carpeta, "Estructura/indice_bitacora.sql", "-- Índice por tipo" & vbLf & "CREATE INDEX ix_p11_tipo ON tbl_autorizaciones_log (Tipo);")
            Try
                Dim pasos As New List(Of String)
                ' Progress messages are collected through the callback. Every schema must end Ok,
                ' and the detail is shown if one does not.
                Dim res = OrquestadorEsquema.Orquestar(Sub(m) pasos.Add(m), False)
                Assert.All(res, Sub(x) Assert.True(x.Ok, x.Esquema & ": " & x.Detalle))
                ' The index script is counted as applied once in ralralio_demo, and the index
                ' exists there afterwards. Finally drops it so the next run can create it again.
                Assert.Contains(res, Function(x) x.Esquema = "ralralio_demo" AndAlso x.Aplicados = 1)
                Assert.Contains(res, Function(x) x.Esquema = "ralralio")      ' sin la tabla: se omite
                Assert.Equal(1L, Sql("SELECT COUNT(*) FROM information_schema.statistics WHERE table_schema='ralralio_demo' AND index_name='ix_p11_tipo'"))
            Finally
                Sql("DROP INDEX IF EXISTS ix_p11_tipo ON tbl_autorizaciones_log")
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub TareasDiarias_CorrenUnaVezAlDiaConCerrojo()
        ' TIPO_CAMBIO is marked as already run today so it stays out of this pass. SIRE_COMPRAS is
        ' reset so it looks as if it has never run.
        Sql("UPDATE tbl_tareas_sistema SET en_curso=0, ultima_ejecucion=NOW() WHERE tarea='TIPO_CAMBIO'")
        Sql("UPDATE tbl_tareas_sistema SET en_curso=0, ultima_ejecucion=NULL, ultimo_resultado=NULL WHERE tarea='SIRE_COMPRAS'")
        ' Correr is private and static, so it is reached by reflection and invoked with no
        ' arguments.
        Dim correr = Sub() GetType(TareasDiarias).GetMethod("Correr", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).Invoke(Nothing, Nothing)
        correr()
        ' After the first pass SIRE_COMPRAS is dated today, its lock is released (en_curso=0), and
        ' its result is OMITIDA.
        Assert.Equal("OMITIDA", Sql("SELECT ultimo_resultado FROM tbl_tareas_sistema WHERE tarea='SIRE_COMPRAS' AND en_curso=0 AND DATE(ultima_ejecucion)=CURDATE()"))
        ' Ya corrió hoy: otra estación (u otra vuelta) no toma el cerrojo.
        Sql("UPDATE tbl_tareas_sistema SET ultimo_resultado='PRUEBA' WHERE tarea='SIRE_COMPRAS'")
        ' The result is overwritten with a marker first. The second pass must leave it alone
        ' because the task has already run today.
        correr()
        Assert.Equal("PRUEBA", Sql("SELECT ultimo_resultado FROM tbl_tareas_sistema WHERE tarea='SIRE_COMPRAS'"))
    End Sub

    <Fact>
    Public Sub SincronizadorEsquema_AplicaEnFondoLoPendienteTrasElIngreso()
        ' A fresh folder and table name keep this script pending and separate from other runs.
        Dim carpeta = "2099-" & NumeroNuevo(), tabla = "tbl_p11_sync_" & NumeroNuevo()
        Using repo As New Repositorio(18113)
            repo.Script(carpeta, "Estructura/" & tabla & ".sql", "-- Tabla de prueba" & vbLf & "CREATE TABLE " & tabla & " (id INT);")
            Try
                SincronizadorEsquema.IniciarEnFondo()
                ' Polls for up to 30 seconds, pumping messages every 200 ms, until the background
                ' sync reports success. On timeout the next assertion fails and shows the last
                ' state.
                Dim hasta = Date.Now.AddSeconds(30)
                Do While Not SincronizadorEsquema.UltimoEstado.StartsWith("Esquema actualizado") AndAlso Date.Now < hasta
                    Application.DoEvents() : Threading.Thread.Sleep(200)
                Loop
                Assert.Equal("Esquema actualizado: 1 corrector(es) nuevo(s).", SincronizadorEsquema.UltimoEstado)
                Assert.Equal(1L, Sql("SELECT COUNT(*) FROM information_schema.tables WHERE table_schema=DATABASE() AND table_name=@t", Parametro("@t", tabla)))
            Finally
                Sql("DROP TABLE IF EXISTS " & tabla)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ActualizacionDelPrograma_DescargaVerificaYQuedaParaElProximoInicio()
        ' The local cache where the program leaves a downloaded installer for its next start.
        Dim cache = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "RalraLio", "Update")
        Using repo As New Repositorio(18114)
            Dim setup = Path.Combine(repo.Raiz, "app", "RalraLioSetup-9.9.9.9.exe")
            ' The installer's content includes a new GUID, so the byte comparison later proves
            ' that the cached file is this exact download. The .txt file next to it holds the
            ' release notes.
            File.WriteAllBytes(setup, Text.Encoding.UTF8.GetBytes("instalador de prueba " & Guid.NewGuid().ToString()))
            File.WriteAllText(setup & ".txt", "Correcciones de la prueba P11")
            Try
                Dim info = ActualizadorApp.BuscarActualizacion()
                Assert.Equal("9.9.9.9", info.Version)
                Assert.Equal(repo.Url & "app/RalraLioSetup-9.9.9.9.exe", info.Url)
                Dim notas As String = Nothing
                ' The notice dialog's text is captured and answered No, meaning "later". The
                ' download should still stay pending for the next start.
                Using r As New Respondedor(Function(f)
                                               If TypeOf f IsNot frmAvisoActualizacion Then Return False
                                               notas = String.Join(" ", TodosLosControles(f).Select(Function(c) c.Text))
                                               f.DialogResult = DialogResult.No                 ' «más tarde»
                                               Return True
                                           End Function)
                    GetType(ActualizadorApp).GetMethod("Correr", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).Invoke(Nothing, Nothing)
                End Using
                Assert.Contains("Correcciones de la prueba P11", notas)
                ' The pending marker names the version and the cached installer path. Its bytes
                ' must equal the published ones. Finally removes both files, ignoring errors.
                Dim marcador = Newtonsoft.Json.Linq.JObject.Parse(File.ReadAllText(Path.Combine(cache, "update-pending.json")))
                Assert.Equal("9.9.9.9", CStr(marcador("version")))
                Assert.Equal(File.ReadAllBytes(setup), File.ReadAllBytes(CStr(marcador("setup"))))
            Finally
                Try : File.Delete(Path.Combine(cache, "update-pending.json")) : File.Delete(Path.Combine(cache, "RalraLioSetup-9.9.9.9.exe")) : Catch : End Try
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Usuarios_DosNuevosSeguidosCreanDosUsuarios()
        ' Two fresh ids. abiertos records what each user form shows in TxtId when it opens.
        Dim ids = {Nuevo("p11n"), Nuevo("p11n")}
        Dim abiertos As New List(Of String)
        Declaraciones.LoginCentralActivo = True
        ' Central login is on, as for a new user screen in real use.
        Using lista = Abierto(New Usuarios())
            ' Cada "Nuevo" abre la ficha (modal): se llena y se guarda; los avisos se aceptan.
            Assert.True(ConDialogos(Sub()
                                        Clic(lista, "btnNuevo_Click")
                                        Clic(lista, "btnNuevo_Click")
                                    End Sub,
                                    Function(f)
                                        ' Any dialog other than the user form, such as a notice,
                                        ' is accepted and let through.
                                        If TypeOf f IsNot Usuario Then Return Aceptar(f)
                                        abiertos.Add(Miembro(Of TextBox)(f, "TxtId").Text)
                                        Dim u = ids(abiertos.Count - 1)
                                        ' Filling the form is queued with BeginInvoke to run on
                                        ' the form's message loop after the handler returns. It
                                        ' ends by saving and closing, so the modal call returns
                                        ' and the second Nuevo can open.
                                        f.BeginInvoke(Sub()
                                                          Miembro(Of TextBox)(f, "TxtId").Text = u
                                                          Miembro(Of TextBox)(f, "TxtPass").Text = "clave123"
                                                          Miembro(Of TextBox)(f, "TxtRepass").Text = "clave123"
                                                          Miembro(Of TextBox)(f, "TxtNomb").Text = "NUEVO " & u
                                                          Miembro(Of CheckBox)(f, "ChkEst").Checked = True
                                                          For Each ck In Miembro(Of GroupBox)(f, "gpbd").Controls.OfType(Of CheckBox)()
                                                              ck.Checked = Convert.ToString(ck.Tag).StartsWith(TestDb.RucEmpresa & "|")
                                                          Next
                                                          For Each it As ListViewItem In Miembro(Of ListView)(f, "lstDetalle").Items
                                                              ' Each new user gets only series 03 on terminal 1.
                                                              it.Checked = it.Text = "03" AndAlso it.SubItems(2).Text = "1"
                                                          Next
                                                          Clic(f, "CmdAceptar_Click")
                                                          f.Close()
                                                      End Sub)
                                        Return True
                                    End Function))
        End Using
        Assert.Equal({"", ""}, abiertos)                                 ' el segundo "Nuevo" abre la ficha vacía
        For Each u In ids
            ' Names are stored in uppercase, so "NUEVO p11n42" is read back as "NUEVO P11N42".
            Assert.Equal("NUEVO " & u.ToUpper(), Sql("SELECT Nombres FROM tbl_usuarios WHERE id=@u", Parametro("@u", u)))
        Next
    End Sub

    <Fact>
    Public Sub MenuDelAvatar_LosAccesosDeAdministradorSeVanConElAdministrador()
        Dim main = PorDefecto(Of Main)()
        ' Counts how many of the four administration entries are in the avatar drop-down at the
        ' moment it is called.
        Dim items = Function() Miembro(Of ToolStripDropDownButton)(main, "tsUser").DropDownItems.Cast(Of ToolStripItem)().
                        Where(Function(i) {"tsmiActualizarEsquema", "tsmiSimuladorAccesos", "tsmiConfigApisExternas", "tsmiOrquestadorEsquema"}.Contains(i.Name)).Count()
        ' While admin is signed in, all four entries are added.
        Llamar(main, "AgregarAccesoActualizaciones")                  ' ingreso del administrador
        Assert.Equal(4, items())
        Dim u = Nuevo("p11a")
        CrearUsuario(u, "clave123")
        Llamar(main, "OcultarAreaTrabajo")                           ' cierre de sesión
        EntrarComo(u, "Usuario")                                     ' y entra un usuario común
        Llamar(main, "AgregarAccesoActualizaciones")
        ' After the sign-out and a common user's sign-in, the same call must leave none of the
        ' four in the menu.
        Assert.Equal(0, items())
    End Sub

    <Fact>
    Public Sub AccesosDeUsuarios_TresClavesErradasSeDesbloqueanDesdeLaBarraYElUsuarioEntra()
        Dim u = Nuevo("p11k"), msg As String = Nothing
        CrearUsuario(u, "clave123")
        ' Signs in with the right password. The number of access rows is how many companies the
        ' user can enter. msg is passed ByRef and holds the last message.
        Dim entra = Function() As Integer
                        Using cn = TestDb.Sociedades()
                            Return LoginCentral.ResolverAccesosPOS(cn, u, "clave123", msg).Rows.Count
                        End Using
                    End Function
        Using cn = TestDb.Sociedades()
            ' Three wrong passwords in a row lock the account. After that even the right password
            ' gives no rows and a message about the lock.
            For i = 1 To 3 : LoginCentral.ResolverAccesosPOS(cn, u, "errada" & i, msg) : Next
        End Using
        Assert.Equal(0, entra())
        Assert.Contains("bloqueado", msg)
        Using frm = Abierto(New frmResetUsuarios()), r As New Respondedor()
            ' At 760 pixels the toolbar overflows. The unlock button must stay on the main strip
            ' and must not cover the first item.
            frm.Width = 760                                           ' una ventana angosta: la barra desborda
            Application.DoEvents()
            Dim boton = Miembro(Of ToolStripButton)(frm, "_btnDesbloquear")
            Assert.Equal(ToolStripItemPlacement.Main, boton.Placement)
            Assert.False(boton.Bounds.IntersectsWith(Miembro(Of ToolStrip)(frm, "_tool").Items(0).Bounds))   ' no tapa "Empresa:"
            ' The user is matched by the second column. Clicking unlocks the account, and the
            ' right password then gives the one company access.
            Miembro(Of ListView)(frm, "_lista").Items.Cast(Of ListViewItem)().First(Function(i) i.SubItems(1).Text = u).Selected = True
            boton.PerformClick()
        End Using
        Assert.Equal(1, entra())
    End Sub

    ' ── reglas ─────────────────────────────────────────────────────────

    <Fact>
    Public Sub Permisos_LaNegacionGanaYLaClaveHeredaDeSuAgrupacion()
        ' The profile grants "p11ventas" and "p11caja.cierre". A direct row with puede_ver=-1
        ' denies "p11caja.cierre". The catalogue marks "p11ventas.secreto" with hereda=0.
        Dim u = Nuevo("p11h")
        CrearUsuario(u, "clave123")
        Sql("INSERT INTO tbl_usuarios_perfil (id_usuario, id_perfil) VALUES (@u, @p)", Parametro("@u", u), Parametro("@p", Perfil("P11 HER " & NumeroNuevo(), "p11ventas", "p11caja.cierre")))
        Sql("INSERT INTO tbl_permisos_modulo (id_usuario, modulo, puede_ver) VALUES (@u, 'p11caja.cierre', -1)", Parametro("@u", u))
        Sql("REPLACE INTO tbl_modulos_catalogo (codigo, clave, descripcion, categoria, hereda, critico) VALUES ('p11ventas.secreto', 'p11ventas.secreto', 'prueba', 'P11', 0, 0)")
        EntrarComo(u, "Usuario")
        ' The test expects a dotted key with no catalogue entry, such as "p11ventas.anular", to
        ' take its grant from the part before the dot. A denial must beat a profile grant, and a
        ' key marked hereda=0 needs its own grant.
        Assert.True(PermisosHelper.PuedeVer("p11ventas.anular"))     ' heredado de p11ventas
        Assert.False(PermisosHelper.PuedeVer("p11caja.cierre"))      ' el perfil lo da, la negación lo quita
        Assert.False(PermisosHelper.PuedeVer("p11ventas.secreto"))   ' no hereda: exige concesión propia
        Assert.False(PermisosHelper.EsSuperUsuario())
    End Sub

    <Fact>
    Public Sub AccesoDeGerencia_NoVuelveSuperusuarioAUnUsuarioComun()
        ' The user has a profile, which makes the user a restricted one.
        Dim u = Nuevo("p11r")
        CrearUsuario(u, "clave123")
        Sql("INSERT INTO tbl_usuarios_perfil (id_usuario, id_perfil) VALUES (@u, @p)", Parametro("@u", u), Parametro("@p", Perfil("P11 REP " & NumeroNuevo(), "mnuOcompra")))
        EntrarComo(u, "Usuario")
        ' The manager check must say no and must leave the role as 'Usuario'. After the cache is
        ' cleared, the user is still not a superuser and still cannot see modules outside the
        ' profile.
        Assert.False(Edocument.AcesoGerente())
        Assert.Equal("Usuario", Declaraciones.Rol)
        PermisosHelper.LimpiarCache()
        Assert.False(PermisosHelper.EsSuperUsuario())
        Assert.False(PermisosHelper.PuedeVer("mnuCustomers"))
    End Sub

    <Fact>
    Public Sub Repositorio_YaAplicadoSeSaltaYUnScriptAlteradoOTokenMaloSeRechazan()
        Dim carpeta = "2099-" & NumeroNuevo()
        ' Both scripts share one folder. The a_ and b_ prefixes set their order, and the
        ' assertions expect the column script first and the index script second.
        Using repo As New Repositorio(18115, "tok-p11")
            repo.Script(carpeta, "Estructura/a_columna.sql", "-- Columna que ya está" & vbLf & "ALTER TABLE tbl_empresa ADD COLUMN Contacto VARCHAR(150) NULL;")
            repo.Script(carpeta, "Estructura/b_indice.sql", "-- Índice" & vbLf & "CREATE INDEX ix_p11_b ON tbl_autorizaciones_log (Usuario);")
            Dim pend = ActualizadorEsquema.BuscarPendientes()
            Assert.Equal(2, pend.Count)
            pend(1).Sha256 = New String("0"c, 64)                            ' lo descargado no es lo publicado
            ' The replaced digest does not match the downloaded index script, so that script
            ' fails. No index is created and its version row records ERROR, while the column
            ' script is reported as already present.
            Dim res = ActualizadorEsquema.AplicarPendientes(pend)
            Assert.Equal(ActualizadorEsquema.EstadoAplicacion.YaEstaba, res(0).Estado)
            Assert.Equal(ActualizadorEsquema.EstadoAplicacion.Fallo, res(1).Estado)
            Assert.Equal(0L, Sql("SELECT COUNT(*) FROM information_schema.statistics WHERE table_schema=DATABASE() AND index_name='ix_p11_b'"))
            Assert.Equal("ERROR", Sql("SELECT resultado FROM tbl_bd_versiones WHERE carpeta=@c AND archivo='Estructura/b_indice.sql'", Parametro("@c", carpeta)))
            ' The configuration now sends a token the server does not accept, so the lookup must
            ' throw, and the message mentions 401. Dispose restores the original token.
            Config("schema_repo_token", "otro")
            Dim ex = Assert.ThrowsAny(Of Exception)(Function() ActualizadorEsquema.BuscarPendientes())
            Assert.Contains("401", ex.Message)
        End Using
    End Sub

    <Fact>
    Public Sub AuditoriaDeAnulaciones_GuardaElComprobanteComoEstabaYSiSeCobroEnEfectivo()
        Dim nro = NumeroNuevo()
        ' A sale of document 03 on terminal 7 for 59 with condition 1. The detail has 2 units at
        ' 29.5 (2 × 29.5 = 59), and one payment of 59 with type 1.
        Sql("INSERT INTO tbl_ventah (TipDoc, id_terminal, id_venta, Fecha, id_cliente, Cliente, Venta, Estado, id_condpago) VALUES ('03', 7, @n, CURDATE(), '00000000', 'CLIENTE P11', 59, 1, 1)", Parametro("@n", nro))
        Sql("INSERT INTO tbl_ventad (TipDoc, id_terminal, id_venta, Secuencia, id_articulo, Cantidad, Precio, Total) VALUES ('03', 7, @n, 1, 'ART-P11', 2, 29.5, 59)", Parametro("@n", nro))
        Sql("INSERT INTO tbl_pagos (TipDoc, id_terminal, Id_venta, Secuencia, Monto, id_tpago) VALUES ('03', 7, @n, 1, 59, 1)", Parametro("@n", nro))
        ' Voids the sale just inserted and writes the audit.
        AuditoriaAnulaciones.LogAnulacionVenta("03", "7", nro.ToString(), "1")
        ' The audit header must keep the total of 59, record the cash payment and the CONTADO
        ' condition, and name 'admin' as the user. Its detail keeps the quantity of 2.
        Dim idAud = Sql("SELECT id_aud FROM tbl_auditoria_anulaciones WHERE tipo_doc='03' AND id_terminal_pos='7' AND id_venta=@n AND pago_efectivo=1 AND monto_total=59 AND usuario_logueado='admin' AND cond_pago_desc='CONTADO'", Parametro("@n", nro))
        Assert.NotNull(idAud)
        Assert.Equal(2D, Convert.ToDecimal(Sql("SELECT cantidad FROM tbl_auditoria_anulaciones_detalle WHERE id_aud=@a AND sec=1 AND id_articulo='ART-P11'", Parametro("@a", idAud))))
    End Sub

    ' ── unificar identidades ────────────────────────────────

    <Fact>
    Public Sub UnificarDuplicados_NoFundeAOtraPersonaConElMismoUsuarioEnOtraEmpresa()
        Dim u = Nuevo("p11u")
        ' Adds an identity in the given company for the same local user name and returns its new
        ' id. The first and third share a person's name, and the second has another.
        Dim gid = Function(emp As String, nombre As String) As Integer
                      Central("INSERT INTO tbl_usuarios_globales (email, nombre, password_hash, estado, fecha_creacion) VALUES (@m, @n, SHA2('x',256), 1, NOW())",
                              Parametro("@m", "local:" & emp & ":" & u), Parametro("@n", nombre))
                      Dim id = Convert.ToInt32(Central("SELECT id FROM tbl_usuarios_globales WHERE email=@m", Parametro("@m", "local:" & emp & ":" & u)))
                      Central("INSERT INTO tbl_accesos (id, id_usuario, id_usuario_global, id_empresa, id_usuario_local, canal, estado) VALUES ('', '', @g, @e, @u, 'AMBOS', 1)",
                              Parametro("@g", id), Parametro("@e", emp), Parametro("@u", u))
                      Return id
                  End Function
        Dim ana = gid("P11U1", "ANA " & u), luis = gid("P11U2", "LUIS " & u), anaOtra = gid("P11U3", "ANA " & u)
        Using frm = Abierto(New frmResetUsuarios()), r As New Respondedor()
            ' Merges duplicate identities.
            Clic(frm, "_btnUnificar_Click")
        End Using
        Dim dueño = Function(emp As String) Convert.ToInt32(Central("SELECT id_usuario_global FROM tbl_accesos WHERE id_empresa=@e AND id_usuario_local=@u", Parametro("@e", emp), Parametro("@u", u)))
        ' The identity with a different name keeps its company access. The third company's access
        ' moves to the first identity, which was inserted earlier, and the third identity row is
        ' deleted.
        Assert.Equal(luis, dueño("P11U2"))                    ' otra persona: conserva su identidad y su clave
        Assert.Equal(ana, dueño("P11U3"))                     ' la misma persona: se reúne bajo la más antigua
        Assert.Equal(0L, Convert.ToInt64(Central("SELECT COUNT(*) FROM tbl_usuarios_globales WHERE id=@g", Parametro("@g", anaOtra))))
    End Sub

    <Fact>
    Public Sub Usuarios_AdministradorSinSeriesMarcadasLasPierde()
        Dim u = Nuevo("p11s")
        CrearUsuario(u, "clave123")
        ' A series row for PD on terminal 1 exists before the form is saved, so the test can see
        ' it taken away.
        Sql("INSERT INTO tbl_usuterminal VALUES (@u, 'PD', 1)", Parametro("@u", u))
        Declaraciones.LoginCentralActivo = True
        ' The form loads the existing user by id. The admin box is ticked and every series is
        ' unticked before saving.
        Using frm = Abierto(New Usuario()), r As New Respondedor()
            Miembro(Of TextBox)(frm, "TxtId").Text = u
            Miembro(Of CheckBox)(frm, "chkadmin").Checked = True
            For Each it As ListViewItem In Miembro(Of ListView)(frm, "lstDetalle").Items
                it.Checked = False
            Next
            Clic(frm, "CmdAceptar_Click")
            Assert.Contains(r.Mensajes, Function(m) m.Contains("Se guardó la información"))
        End Using
        ' Saving with no series ticked removes all of the user's series rows, even for an
        ' administrator.
        Assert.Equal(0L, Sql("SELECT COUNT(*) FROM tbl_usuterminal WHERE id_usuario=@u", Parametro("@u", u)))
    End Sub

    ' ── la vista previa guardada de la terminal ──

    <Fact>
    Public Sub Terminal_CargadaAntesDeAbrir_MuestraLaVistaPreviaGuardada()
        ' Stores a printer row with Preview=2 for this machine, document 03, series 1.
        Sql("REPLACE INTO tbl_imprinters (td, serie, terminal, Impresora, Tipo, Papel, Driver, Preview) VALUES ('03', 1, @t, 'IMPRESORA P11', 2, 2, 0, 2)", Parametro("@t", My.Computer.Name))
        Try
            Using t As New Terminal()
                ' The terminal is loaded before it is ever shown. The preview combo must still
                ' show the stored choice. Finally deletes the row.
                t.Cargar(1, "03")
                Assert.Equal(2, Miembro(Of ComboBox)(t, "DtPreview").SelectedIndex)   ' "Siempre en A4"
            End Using
        Finally
            Sql("DELETE FROM tbl_imprinters WHERE td='03' AND serie=1 AND terminal=@t", Parametro("@t", My.Computer.Name))
        End Try
    End Sub

    ' ── Extensiones de la empresa: renombrar una clave ──────────────────

    <Fact>
    Public Sub ExtensionesDeLaEmpresa_RenombrarUnaClaveNoDejaLaVieja()
        Dim vieja = "P11_VIEJA_" & NumeroNuevo(), nueva = "P11_NUEVA_" & NumeroNuevo()
        ' The old key gets the content "x", which must follow it to its new name.
        ExtensionesEmpresaRepository.Upsert(TestDb.RucEmpresa, vieja, "x")
        Try
            Using frm = Abierto(New frmExtensionesEmpresa(TestDb.RucEmpresa, "EMPRESA DEMO")), r As New Respondedor()
                Dim g = Miembro(Of SourceGrid.Grid)(frm, "grid")
                ' Row 0 is skipped because the search starts at row 1. The row whose first column
                ' holds the old key is renamed in place.
                g(Enumerable.Range(1, g.RowsCount - 1).First(Function(i) Convert.ToString(g(i, 0).Value) = vieja), 0).Value = nueva
                Clic(frm, "btnGuardar_Click")
                Assert.Contains(r.Mensajes, Function(m) m.Contains("Extensiones guardadas"))
            End Using
            ' After saving, the old key has no row and the new key holds the same content. Finally
            ' removes both names, whichever exists.
            Assert.Null(Sql("SELECT Contenido FROM tbl_extensiones_empresa WHERE id=@e AND Extension=@x", Parametro("@e", TestDb.RucEmpresa), Parametro("@x", vieja)))
            Assert.Equal("x", Sql("SELECT Contenido FROM tbl_extensiones_empresa WHERE id=@e AND Extension=@x", Parametro("@e", TestDb.RucEmpresa), Parametro("@x", nueva)))
        Finally
            ExtensionesEmpresaRepository.Delete(TestDb.RucEmpresa, vieja)
            ExtensionesEmpresaRepository.Delete(TestDb.RucEmpresa, nueva)
        End Try
    End Sub

    ' ── Configuración de APIs: doble clic en un interruptor ────────────

    <Fact>
    Public Sub ConfiguracionDeApis_DobleClicEnUnInterruptorAbreElEditorSinCambiarlo()
        Dim clave = "p11_switch_" & NumeroNuevo()
        ' A switch-type key stored as '1'. Finally deletes it.
        Sql("INSERT INTO tbl_config_apis_externas (clave, valor) VALUES (@c, '1')", Parametro("@c", clave))
        Try
            Dim editores As Integer = 0
            ' The form is placed at a fixed screen spot so the click position can be computed.
            ' Every dialog is cancelled, and key-value editors are counted.
            Using frm As New frmConfigApisExternas() With {.StartPosition = FormStartPosition.Manual, .Location = New Drawing.Point(50, 50)},
                  r As New Respondedor(Function(f)
                                           If f.GetType().Name = "frmEditarClaveValor" Then editores += 1
                                           f.DialogResult = DialogResult.Cancel
                                           Return True
                                       End Function)
                frm.Show()
                Dim lv = Miembro(Of ListView)(frm, "lv")
                Dim it = lv.Items.Cast(Of ListViewItem)().First(Function(i) Convert.ToString(i.Tag) = clave)
                ' The row is scrolled into view and the screen is pumped for 800 ms so it is
                ' painted before the real mouse acts on it.
                it.EnsureVisible()
                Bombear(800)
                ' Aims 20 pixels into the value column, halfway down the row. The external xdotool
                ' command moves the mouse there and double-clicks.
                Dim p = lv.PointToScreen(New Drawing.Point(it.SubItems(1).Bounds.Left + 20, it.Bounds.Top + it.Bounds.Height \ 2))
                Process.Start("xdotool", $"mousemove {p.X} {p.Y} click --repeat 2 --delay 60 1").WaitForExit()
                Bombear(2000)
                ' The double click opens the editor exactly once and leaves the switch ticked. The
                ' stored value stays '1'.
                Assert.Equal(1, editores)
                Assert.True(it.Checked)
            End Using
            Assert.Equal("1", Sql("SELECT valor FROM tbl_config_apis_externas WHERE clave=@c", Parametro("@c", clave)))
        Finally
            Sql("DELETE FROM tbl_config_apis_externas WHERE clave=@c", Parametro("@c", clave))
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the message loop running for ms milliseconds, one pass every 10 ms, so forms paint and
    ''' handle input. Bombear(800) makes about 80 passes. A plain Sleep would freeze the window
    ''' instead.
    ''' </summary>
    Private Shared Sub Bombear(ms As Integer)
        Dim hasta = Date.Now.AddMilliseconds(ms)
        Do While Date.Now < hasta
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

End Class
