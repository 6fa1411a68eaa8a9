Imports System.IO
Imports System.Windows.Forms
Imports MySql.Data.MySqlClient
Imports RalraLio

''' <summary>
''' Inicio y núcleo: el login central acepta al administrador sembrado y rechaza una clave
''' errada, el chequeo de servidor rechaza un servidor inalcanzable, y la empresa elegida da su
''' propia conexión; luego las reglas en que se apoyan.
''' </summary>
Public Class InicioNucleoTests

    Public Sub New()
        TestDb.Configurar()
        ' A previous run may have left the seeded identity locked or with failed attempts.
        Using cn = TestDb.Sociedades()
            Using cmd As New MySqlCommand("UPDATE tbl_usuarios_globales SET login_attempts=0, lockout_time=NULL WHERE id=1", cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Private Shared Function Resolver(login As String, clave As String, ByRef mensaje As String) As DataTable
        Using cn = TestDb.Sociedades()
            Return LoginCentral.ResolverAccesosPOS(cn, login, clave, mensaje)
        End Using
    End Function

    ' Usuario y clave sembrados → la empresa demo con su usuario local.
    <Fact>
    Public Sub LoginCentral_AceptaAlAdministradorSembrado()
        Dim msg As String = Nothing
        Dim dt = Resolver(TestDb.Usuario, TestDb.Clave, msg)
        Assert.Equal("", msg)
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal(TestDb.RucEmpresa, dt.Rows(0)("id").ToString())
        Assert.Equal(TestDb.Empresa, dt.Rows(0)("BDNom").ToString())
        Assert.Equal(TestDb.Usuario, dt.Rows(0)("id_usuario_local").ToString())
    End Sub

    ' Una clave errada no da ninguna empresa.
    <Fact>
    Public Sub LoginCentral_RechazaClaveErrada()
        Dim msg As String = Nothing
        Dim dt = Resolver(TestDb.Usuario, "no-es-la-clave", msg)
        Assert.Equal(0, dt.Rows.Count)
        Assert.Equal("Credenciales incorrectas.", msg)
    End Sub

    ' El chequeo de inicio no acepta un servidor al que no se llega (y sí el local).
    <Fact>
    Public Sub ConfigServidor_RechazaServidorInalcanzable()
        Assert.False(ConfigServidorMod.PuedeConectar(TestDb.Servidor, "1", TestDb.Empresa))
        Assert.False(ConfigServidorMod.PuedeConectar("", TestDb.Puerto, TestDb.Empresa))
        Assert.True(ConfigServidorMod.PuedeConectar(TestDb.Servidor, TestDb.Puerto, TestDb.Empresa))
    End Sub

    ' La fila de la empresa elegida abre la conexión de esa empresa, la que usan todos los módulos.
    <Fact>
    Public Sub SeleccionEmpresa_DaLaConexionDeEsaEmpresa()
        Dim msg As String = Nothing
        Dim fila = Resolver(TestDb.Usuario, TestDb.Clave, msg).Rows(0)
        Assert.True(BDTools.Conectar(fila("ServerIPBD").ToString(), "nanouser", ConstantesDE.EspacioNombres.PassowrdRoot,
                                     fila("BDNom").ToString(), CInt(Val(Declaraciones.Puerto)), False))
        Assert.Equal(TestDb.Empresa, Convert.ToString(DatabaseHelper.ExecuteScalar("SELECT DATABASE()")))
        Assert.Equal(TestDb.Empresa, Conexion.BuscarDato("SELECT DATABASE()", 0))
        Assert.Equal(TestDb.Empresa, New MySqlConnectionStringBuilder(HubEmpresas.CsPara(TestDb.Empresa)).Database)
    End Sub

    ' Regla del ingreso: el tercer intento fallido bloquea la identidad un minuto, aun con la clave buena.
    <Fact>
    Public Sub LoginCentral_TercerFalloBloqueaLaIdentidad()
        Dim msg As String = Nothing
        For i = 1 To 3
            Resolver(TestDb.Usuario, "mala" & i, msg)
        Next
        Dim dt = Resolver(TestDb.Usuario, TestDb.Clave, msg)
        Assert.Equal(0, dt.Rows.Count)
        Assert.Contains("bloqueado", msg)
    End Sub

    ' Regla del chequeo de inicio: la cuenta nanouser ve "sociedades" y las BD de empresa del servidor.
    <Fact>
    Public Sub ConfigServidor_EscaneoEncuentraSociedadesYEmpresa()
        Dim tiene As Boolean = False
        Dim err As String = Nothing
        Dim bases = ConfigServidorMod.EscanearServidor(TestDb.Servidor, TestDb.Puerto, tiene, err)
        Assert.Equal("", err)
        Assert.True(tiene)
        Assert.Equal("sociedades", bases(0))
        Assert.Contains(TestDb.Empresa, bases)
    End Sub

    ' Regla del ingreso: la clave central se compara por su SHA-256 y el cambio obligatorio se lee de la identidad.
    <Fact>
    Public Sub ClaveCentral_ValidaPorHashYSinCambioObligatorio()
        Assert.True(LoginCentral.ValidarClaveCentral(TestDb.Usuario, TestDb.Clave))
        Assert.False(LoginCentral.ValidarClaveCentral(TestDb.Usuario, TestDb.Clave.ToUpper()))
        Assert.False(LoginCentral.RequiereCambioPassword(TestDb.Usuario))
    End Sub

    ' La empresa publica una versión más nueva que la del programa: el ingreso avisa y lo
    ' notifica por correo, corre el actualizador que está junto al programa y el programa termina.
    ' Como el programa termina (End), corre en su propio proceso y se maneja con xdotool.
    <Fact>
    Public Sub VersionNueva_CorreElActualizadorYElProgramaTermina()
        TestDb.ConectarEmpresa()
        ConfigServidorMod.GuardarConfigServidor(TestDb.Servidor, TestDb.Puerto, TestDb.Empresa)
        Dim version = "9.9.9." & NumeroNuevo(), dir = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c)
        Dim tmp = Path.Combine(Path.GetTempPath(), "p01_" & Guid.NewGuid().ToString("N")), correo = Path.Combine(Path.GetTempPath(), "p01_correo")
        Directory.CreateDirectory(tmp)
        Dim antes = Sql("SELECT lastversion FROM tbl_software WHERE software='RalraLio'")
        Dim restaurar = Sub() If antes Is Nothing Then Sql("DELETE FROM tbl_software WHERE software='RalraLio'") Else Sql("UPDATE tbl_software SET lastversion=@v WHERE software='RalraLio'", Parametro("@v", antes))
        Dim smtp = Mono("SmtpLocal.exe", "587 """ & correo & """", Nothing), app As Process = Nothing
        Try
            smtp.StandardOutput.ReadLine()                                ' escuchando en 127.0.0.1:587
            app = Mono("RalraLio.exe", "", tmp)
            Xdotool("search --sync --name ""^Iniciar sesi"" sleep 3 windowfocus --sync %1 type --delay 20 admin")
            Xdotool("key Tab type --delay 20 admin123")
            Sql("REPLACE INTO tbl_software (software, lastversion) VALUES ('RalraLio', @v)", Parametro("@v", version))
            Xdotool("key Return")
            Xdotool("search --sync --name ""^[A-Za-z]+ [A-Za-z]+$"" windowfocus --sync %1 key Return")   ' el aviso (título de dos palabras)
            restaurar()
            Assert.True(app.WaitForExit(90000), "el programa no terminó")   ' bajo Mono, a veces tras la espera de 40 s a los finalizadores
            Assert.Contains("PrirorioPOSUpdate iniciado en " & dir, File.ReadAllText(Path.Combine(tmp, "PrirorioPOSUpdate.log")))
            Assert.Contains(Directory.GetFiles(correo, "*.eml"), Function(f) File.ReadAllText(f).Contains("Version: " & version))
        Finally
            restaurar()
            If app IsNot Nothing AndAlso Not app.HasExited Then app.Kill()
            smtp.Kill()
            Try : Directory.Delete(tmp, True) : Catch : End Try
        End Try
    End Sub

    ''' <summary>Un ejecutable de la carpeta de las pruebas, con mono; con <paramref name="tmp"/>, su propia carpeta temporal.</summary>
    Private Shared Function Mono(exe As String, args As String, tmp As String) As Process
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, exe) & """ " & args) With {.UseShellExecute = False, .RedirectStandardOutput = tmp Is Nothing}
        If tmp IsNot Nothing Then psi.EnvironmentVariables("TMPDIR") = tmp
        Return Process.Start(psi)
    End Function

    ''' <summary>xdotool con sus argumentos; una ventana que se cierra mientras busca lo hace fallar: entonces se repite.</summary>
    Private Shared Sub Xdotool(args As String)
        Dim hasta = Date.Now.AddSeconds(60)
        Do
            Using p = Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False})
                If p.WaitForExit(60000) AndAlso p.ExitCode = 0 Then Return
                If Not p.HasExited Then p.Kill()
            End Using
        Loop While Date.Now < hasta
        Throw New TimeoutException("xdotool " & args)
    End Sub

    ' Reportes varios: los cuatro reportes del formulario listan la venta de un periodo, y "Ventas por
    ' artículo" da el artículo con su descripción, cantidad y total.
    <Fact>
    Public Sub ReportesVarios_ListanLasVentasDelPeriodo()
        TestDb.ConectarEmpresa()
        Dim nro = NumeroNuevo()
        Sql("INSERT INTO tbl_ventah (id_terminal, id_venta, TipDoc, Fecha, Total) VALUES (801, @n, '03', '2001-02-03', 5)", Parametro("@n", nro))
        Sql("INSERT INTO tbl_ventad (id_terminal, id_venta, TipDoc, Secuencia, id_articulo, Cantidad, Total) VALUES (801, @n, '03', 1, 'POS001', 2, 5)", Parametro("@n", nro))
        Try
            Using f As New Reportes()
                Miembro(Of DateTimePicker)(f, "_dtpDesde").Value = New Date(2001, 2, 1)
                Miembro(Of DateTimePicker)(f, "_dtpHasta").Value = New Date(2001, 2, 28)
                Dim cbo = Miembro(Of ComboBox)(f, "_cboReporte"), grid = Miembro(Of DataGridView)(f, "_grid")
                For i = 0 To cbo.Items.Count - 1
                    cbo.SelectedIndex = i
                    grid.DataSource = Nothing
                    Llamar(f, "Cargar")
                    Dim dt = TryCast(grid.DataSource, DataTable)
                    Assert.True(dt IsNot Nothing AndAlso dt.Rows.Count = 1, cbo.Text)
                Next
                Dim fila = CType(grid.DataSource, DataTable).Rows(0)
                Assert.Equal("Ventas por artículo", cbo.Text)
                Assert.Equal({"POS001", "GASEOSA 500 ML", "2.000", "5.00"}, fila.ItemArray.Select(Function(v) Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)))
            End Using
        Finally
            Sql("DELETE FROM tbl_ventad WHERE TipDoc = '03' AND id_terminal = 801 AND id_venta = @n", Parametro("@n", nro))
            Sql("DELETE FROM tbl_ventah WHERE TipDoc = '03' AND id_terminal = 801 AND id_venta = @n", Parametro("@n", nro))
        End Try
    End Sub

    ' Las exportaciones a Excel escriben un .xlsx que el propio lector abre de nuevo.
    <Fact>
    Public Sub ExportarDataTable_EscribeUnXlsxLegible()
        Dim dt As New DataTable("Ventas")
        dt.Columns.Add("Cliente", GetType(String))
        dt.Columns.Add("Total", GetType(Decimal))
        dt.Rows.Add("ACME", 123.45D)
        Dim ruta = New xmlClassExport().ExportDataTable(dt, "Ventas")
        Try
            Using libro = XlsxLibro.Abrir(ruta)
                Dim h = libro.Hoja("Ventas")
                Assert.Equal("Cliente", h.Texto(1, 1))
                Assert.Equal("ACME", h.Texto(2, 1))
                Assert.Equal(123.45D, Convert.ToDecimal(h.Valor(2, 2)))
            End Using
        Finally
            File.Delete(ruta)
        End Try
    End Sub

    ' Importación de pedidos desde Google Sheets: una celda con apóstrofo (un nombre como O'Brien) se
    ' guarda tal cual en la cabecera y en el detalle; la celda vacía queda NULL.
    <Fact>
    Public Sub GoogleSheets_CeldaConApostrofeSeGuardaComoTexto()
        TestDb.ConectarEmpresa()
        Dim n = NumeroNuevo(), cab = "tbl_p01_gs_cab_" & n, det = "tbl_p01_gs_det_" & n
        Sql("CREATE TABLE " & cab & " (" & String.Join(",", "IDventas Fecha_y_hora Escanear Producto Estado CLIENTE Nombre_del_cliente IdDireccion DireccionCliente Tipo_Cliente FECHA HORA Efectivo_Recibido Devueltas Icon Direccion Costo_del_Domicilio Porcentaje_de_propina Propina Medio_de_pago BANCO Valor_de_transferencia Pedido AGREGAR_PRODUCTOS Usuario UsuarioDni Numero_telefono Mensaje TOTAL_INPUT tipoDocumento".Split(" "c).Select(Function(c) c & " VARCHAR(60) NULL")) & ")")
        Sql("CREATE TABLE " & det & " (" & String.Join(",", "idPosicion IDventas Categoria Usuario UsuarioDni Nombre Cantidad Precio PrecioTotal Estado Comentarios Imagen Fecha Cliente TipoDocumento".Split(" "c).Select(Function(c) c & " VARCHAR(60) NULL")) & ")")
        Try
            GoogleSheetsToDatabase.InsertarCabecera(New List(Of IList(Of Object)) From {New List(Of Object) From {"V1", "", "", "Pizza", "PASAR PEDIDO", "C1", "O'Brien"}}, cab)
            GoogleSheetsToDatabase.InsertarDetalle(New List(Of IList(Of Object)) From {New List(Of Object) From {"1", "V1", "", "", "", "O'Brien", "2"}}, det)
            Assert.Equal("O'Brien", Sql("SELECT Nombre_del_cliente FROM " & cab & " WHERE Producto='Pizza'"))
            Assert.Equal(1L, Sql("SELECT COUNT(*) FROM " & cab & " WHERE Escanear IS NULL"))
            Assert.Equal("O'Brien", Sql("SELECT Nombre FROM " & det & " WHERE IDventas='V1' AND Categoria IS NULL"))
        Finally
            Sql("DROP TABLE IF EXISTS " & cab & ", " & det)
        End Try
    End Sub

    ' Arranque: un corrector pendiente que convierte el juego de caracteres (charset) es de mantenimiento;
    ' el sincronizador avisa y no lo aplica solo.
    <Fact>
    Public Sub SincronizadorEsquema_NoAutoAplicaUnCambioDeCharset()
        TestDb.ConectarEmpresa()
        Dim n = NumeroNuevo(), tabla = "tbl_p01_charset_" & n, raiz = Path.Combine(Path.GetTempPath(), "p01repo_" & n)
        Dim previa = Sql("SELECT valor FROM tbl_config_apis_externas WHERE clave='schema_repo_url'")
        Dim archivo = Path.Combine(raiz, "repo", "2099-" & n, "Estructura", "convertir_charset_" & tabla & ".sql")
        Directory.CreateDirectory(Path.GetDirectoryName(archivo))
        File.WriteAllText(archivo, "-- Pasa la tabla a utf8mb4" & vbLf & "ALTER TABLE " & tabla & " CONVERT TO CHARACTER SET utf8mb4;")
        Sql("CREATE TABLE " & tabla & " (nombre VARCHAR(20)) DEFAULT CHARSET=latin1")
        Dim colacion = Function() Sql("SELECT TABLE_COLLATION FROM information_schema.tables WHERE table_schema=DATABASE() AND table_name=@t", Parametro("@t", tabla))
        Dim antes = colacion()
        Using srv As New ActualizacionesRepo.ActualizacionesRepoServer("http://127.0.0.1:18121/", Path.Combine(raiz, "repo"), raiz)
            srv.Start()
            Try
                Sql("REPLACE INTO tbl_config_apis_externas (clave, valor) VALUES ('schema_repo_url', 'http://127.0.0.1:18121/esquema')")
                GetType(SincronizadorEsquema).GetMethod("Correr", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).Invoke(Nothing, Nothing)
                Assert.StartsWith("Esquema: hay actualizaciones de mantenimiento pendientes", SincronizadorEsquema.UltimoEstado)
                Assert.Equal(antes, colacion())
            Finally
                Sql("REPLACE INTO tbl_config_apis_externas (clave, valor) VALUES ('schema_repo_url', @v)", Parametro("@v", previa))
                Sql("DELETE FROM tbl_bd_versiones WHERE carpeta=@c", Parametro("@c", "2099-" & n))
                Sql("DROP TABLE IF EXISTS " & tabla)
                Try : Directory.Delete(raiz, True) : Catch : End Try
            End Try
        End Using
    End Sub

End Class
