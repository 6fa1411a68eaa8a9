Imports MySql.Data.MySqlClient
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Drawing.Drawing2D
Imports RalraLio.ConstantesDE

Public Class LoginsUser

    Dim appData As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
    Private WithEvents u As Button
    Private WithEvents btnEmpresas As Button
    Dim DBUser As String = ""
    Private cnUser As MySqlConnection
    ''' <summary>
    ''' Holds the password typed in the central login, and is empty for PIN or cached entry.
    ''' IngresarEmpresaCentral passes it to CompletarIngresoEmpresa.
    ''' </summary>
    Private _passwordCentral As String = ""

    ' Barra superior para volver a la selección de empresa.
    Private _tsTop As ToolStrip
    Private _tsBtnVolver As ToolStripButton
    Private _tsLblEmpresa As ToolStripLabel

    ' Barra inferior con el acceso por PIN (solo localidades marcadas como restaurante).
    Private _barraPin As Panel
    ''' <summary>
    ''' Filled by AgregarEstacionesDeCocina and passed to the PIN dialog by IngresarConPin_Click.
    ''' </summary>
    Private _estaciones As New List(Of ComandasService.Estacion)

    ' Tamaño del marco del logo de empresa en la pantalla de selección. Se dibuja
    ' centrado sobre un lienzo uniforme para que todos los botones queden iguales
    ' con el logo proporcionalmente centrado (ni deformado ni pegado al texto).
    Private Const LOGO_ANCHO As Integer = 270
    ''' <summary>
    ''' LogoEnLienzo fits every company logo into a 270x130 frame, so all selector buttons share the
    ''' same layout.
    ''' </summary>
    Private Const LOGO_ALTO As Integer = 130

    ' Clave del registro (HKCU) donde esta terminal recuerda la empresa con la que quedó asociada.
    ' Hace que el ingreso con PIN entre directo a la empresa, evitando la pantalla adicional
    ' de selección de empresa en instalaciones con una sola sociedad (centro vacacional, hacienda).
    Private Const CLAVE_TERMINAL As String = "HKEY_CURRENT_USER\Software\NANO Invoice\Terminal"
    Public Sub UsuariosLoad()

        Try
            If Me.lblEmpresaSeleccionada IsNot Nothing Then
                Me.lblEmpresaSeleccionada.Text = "Empresa seleccionada: " & NomEmpresa
            End If
        Catch
        End Try

        ' Asegura que el acceso para volver a cambiar de empresa esté disponible en esta pantalla
        AsegurarBotonVolverEmpresa(True)

        Dim Usu As New DataSet
        Usu = (CargaUser("SELECT id, Nombres, Imagen FROM tbl_usuarios WHERE estado=1"))
        If Usu IsNot Nothing AndAlso Usu.Tables(0).Rows.Count > 0 Then
            Me.Text = "Seleccione su usuario"
            Try
                Main.MostrarAreaTrabajo()
            Catch
            End Try
            FLPUsers.Controls.Clear()
            For I As Integer = 0 To Usu.Tables(0).Rows.Count - 1
                ' Each assignment to u hooks Handles u.Click to the new button and unhooks the
                ' previous one. For one loop pass, the current button has both handlers, until the
                ' next assignment or the one after the loop removes one.
                u = New Button
                ' Tag holds the user id as a string, which u1_click copies into UsuarioLogin.
                u.Name = "Cmd" + Usu.Tables(0).Rows(I).Item(0).ToString
                u.Tag = Usu.Tables(0).Rows(I).Item(0).ToString
                u.Text = Usu.Tables(0).Rows(I).Item(0).ToString + vbCrLf + Usu.Tables(0).Rows(I).Item(1).ToString
                u.Width = 210
                u.Height = 265
                u.Image = Bytes_Imagen(Usu.Tables(0).Rows(I).Item(2))
                u.BackgroundImageLayout = ImageLayout.Zoom
                u.ForeColor = Color.SteelBlue
                u.ImageAlign = ContentAlignment.TopCenter
                u.TextAlign = ContentAlignment.BottomCenter
                AddHandler u.Click, AddressOf u1_click
                FLPUsers.Controls.Add(u)
            Next
        End If
        If Usu IsNot Nothing Then Usu.Dispose()

        ' Opción de ingresar con PIN para las áreas de preparación / estaciones (restaurante)
        AgregarEstacionesDeCocina()

        ' Reassigning the WithEvents field u moves the Handles u.Click wiring off the last user
        ' button. Each user button therefore keeps only its AddHandler handler, so u1_click runs
        ' once per click. The hidden button takes over the Handles wiring instead.
        u = New Button
        u.Name = "Cmdz"
        u.Visible = False
        FLPUsers.Controls.Add(u)
    End Sub

    ' Carga las áreas de preparación (tipo 2) con su PIN configurado leyendo la BD activa
    ' (cnUser) y deja solo las estaciones que tienen PIN.
    Private Function LeerEstacionesPorCnUser() As List(Of ComandasService.Estacion)
        Dim lista As New List(Of ComandasService.Estacion)()
        Try
            Dim dt As DataSet = CargaUser("SELECT id, Descripcion, IFNULL(pin,'') AS pin FROM tbl_areas " &
                                          " WHERE tipo = 2 AND activo = 1 ORDER BY IFNULL(orden, id)")
            If dt Is Nothing OrElse dt.Tables.Count = 0 Then Return lista
            For Each dr As DataRow In dt.Tables(0).Rows
                ' A non-numeric id becomes 0 through Val.
                Dim e As New ComandasService.Estacion() With {
                    .IdArea = CInt(Val(dr("id").ToString())),
                    .Nombre = dr("Descripcion").ToString().Trim(),
                    .ResumenGuardado = dr("pin").ToString().Trim()
                }
                ' Only stations for which TienePin is true are kept. A null pin is turned into an
                ' empty string by IFNULL and then trimmed.
                If e.TienePin Then lista.Add(e)
            Next
        Catch ex As Exception
            EventLogHelper.LogError("LoginsUser.LeerEstacionesPorCnUser", ex, Nothing)
        End Try
        Return lista
    End Function

    ' Muestra la opción de ingresar con PIN solo cuando la empresa está marcada como
    ' restaurante y al menos un área de preparación activa tiene PIN.
    Private Sub AgregarEstacionesDeCocina()
        Try
            ' Re-carga: quita la barra anterior (si la hubiera) antes de consultar la base
            If _barraPin IsNot Nothing Then
                Me.Controls.Remove(_barraPin)
                _barraPin.Dispose()
                _barraPin = Nothing
            End If

            ' 1) ¿La empresa está configurada para usar comandas?
            Dim dtE As DataSet = CargaUser("SELECT IFNULL(restaurante,0) AS r FROM tbl_empresa")
            ' Only the first row of tbl_empresa is read, and only a value of exactly 1 enables PIN
            ' entry. A null becomes 0 through IFNULL.
            Dim empresaUsaComandas = (dtE IsNot Nothing AndAlso dtE.Tables.Count > 0 AndAlso dtE.Tables(0).Rows.Count > 0 AndAlso Val(dtE.Tables(0).Rows(0)("r").ToString()) = 1)
            If Not empresaUsaComandas Then
                EventLogHelper.LogInfo("LoginsUser: sin opción de PIN", "la empresa no está marcada como restaurante")
                Return
            End If

            ' 2) ¿Al menos un área de preparación tiene PIN?
            _estaciones = LeerEstacionesPorCnUser()
            If _estaciones.Count = 0 Then
                EventLogHelper.LogInfo("LoginsUser: sin opción de PIN", "ningún área de preparación activa tiene PIN configurado")
                Return
            End If

            ' 3) Ambas condiciones se cumplen → construye y muestra la opción de PIN
            _barraPin = New Panel() With {
                .Dock = DockStyle.Bottom,
                .Height = 64,
                .BackColor = Color.FromArgb(244, 246, 249)
            }

            Dim btn As New Button() With {
                .Text = "Ingresar con PIN",
                .Width = 220,
                .Height = 40,
                .FlatStyle = FlatStyle.Flat,
                .Font = New Font("Segoe UI", 11.0!, FontStyle.Bold),
                .BackColor = Color.FromArgb(30, 64, 175),
                .ForeColor = Color.White,
                .Anchor = AnchorStyles.Top
            }
            btn.FlatAppearance.BorderSize = 0
            btn.Left = 24
            btn.Top = 12
            AddHandler btn.Click, AddressOf IngresarConPin_Click
            _barraPin.Controls.Add(btn)

            Dim lbl As New Label() With {
                .Text = "Acceso rápido para pantallas táctiles: su PIN lo identifica.",
                .Left = 258,
                .Top = 22,
                .AutoSize = True,
                .ForeColor = Color.FromArgb(110, 118, 129),
                .Font = New Font("Segoe UI", 9.0!)
            }
            _barraPin.Controls.Add(lbl)

            Me.Controls.Add(_barraPin)
            _barraPin.BringToFront()
            EventLogHelper.LogInfo("LoginsUser: opción de PIN visible", $"{_estaciones.Count} estación(es) con PIN")
        Catch ex As Exception
            EventLogHelper.LogError("LoginsUser.AgregarEstacionesDeCocina", ex, Nothing)
        End Try
    End Sub

    ' Pide el PIN de la estación y, si es correcto, ingresa como esa estación.
    Private Sub IngresarConPin_Click(sender As Object, e As EventArgs)
        Using dlg As New frmEstacionPin(_estaciones)
            ' The station opens only when the dialog returns OK and also reports Autorizado.
            If dlg.ShowDialog(Me) = DialogResult.OK AndAlso dlg.Autorizado Then
                Loguin.IngresarComoEstacion(dlg.IdAreaAutorizada, dlg.NombreAreaAutorizada)
            End If
        End Using
    End Sub
    Public Sub EmpresasLoad()
        Dim Empresa As DataSet = Nothing
        Try
            Empresa = (CargaUser("SELECT a.id, Nombre, Logo FROM sociedades.tbl_empresas a left join sociedades.tbl_logos l ON a.id=l.id WHERE estado=1"))

            If Empresa IsNot Nothing AndAlso Empresa.Tables.Count > 0 AndAlso Empresa.Tables(0).Rows.Count > 0 Then

                Try
                    Main.MostrarAreaTrabajo()
                Catch
                End Try
                FLPUsers.Controls.Clear()

                Dim Boton As Button = Nothing
                For Row As Integer = 0 To Empresa.Tables(0).Rows.Count - 1
                    Dim Fila As DataRow = Empresa.Tables(0).Rows(Row)
                    Me.Text = "Seleccione una empresa"
                    Dim btnWidth As Integer = 300
                    Dim btnHeight As Integer = 200

                    Boton = New Button With {
                    .Name = "Cmd" & Fila(0).ToString(),
                    .Tag = Fila.Item(0).ToString(),
                    .Text = Fila(0).ToString() & vbCrLf & Fila(1).ToString(),
                    .Width = btnWidth,
                    .Height = btnHeight,
                    .BackgroundImageLayout = ImageLayout.Zoom,
                    .ForeColor = Color.SteelBlue,
                    .ImageAlign = ContentAlignment.TopCenter,
                    .TextAlign = ContentAlignment.BottomCenter,
                    .Font = New Font("Arial", 9, FontStyle.Bold),
                    .Padding = New Padding(5),
                    .FlatStyle = FlatStyle.Flat,
                    .BackColor = Color.White
                }

                    ' Añadir borde por defecto (gris claro)
                    Boton.FlatAppearance.BorderColor = Color.LightGray
                    Boton.FlatAppearance.BorderSize = 1

                    ' Manejar imagen
                    Dim logoData = Fila(2)
                    Dim imagen As Image = GetSafeImage(logoData)
                    If imagen IsNot Nothing Then
                        ' Redibuja sobre un lienzo uniforme -> mismo encuadre en todos
                        Boton.Image = LogoEnLienzo(imagen, LOGO_ANCHO, LOGO_ALTO)
                        ' The canvas is a separate bitmap, so the decoded logo can be released
                        ' here. The fallback resource image is left undisposed.
                        If Not ReferenceEquals(imagen, My.Resources.Approval_48px) Then
                            imagen.Dispose()
                        End If
                    End If

                    AddHandler Boton.Click, AddressOf Empresas_click
                    FLPUsers.Controls.Add(Boton)
                Next
            Else
                ' With no active companies, the screen goes straight to the user list of the
                ' current connection.
                UsuariosLoad()
            End If

        Catch ex As Exception
            MessageBox.Show("Error al cargar empresas: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Empresa IsNot Nothing Then
                Empresa.Dispose()
            End If
        End Try
        ' The hidden button is added even after a load error, so it is always the last control in
        ' FLPUsers.
        Dim BotonOculto = New Button
        BotonOculto.Name = "Cmdz"
        BotonOculto.Visible = False
        BotonOculto.Width = 0
        BotonOculto.Height = 0
        FLPUsers.Controls.Add(BotonOculto)
    End Sub

    ' Dibuja la imagen sobre un lienzo fijo del tamaño indicado, manteniendo la
    ' proporción (no se deforma), centrada usando toda el área. Devuelve un Bitmap
    ' nuevo que el llamador es responsable de disponer.
    Private Function LogoEnLienzo(ByVal original As Image, ByVal ancho As Integer, ByVal alto As Integer) As Image
        Dim lienzo As New Bitmap(ancho, alto, PixelFormat.Format32bppArgb)

        Try
            Using g As Graphics = Graphics.FromImage(lienzo)
                g.Clear(Color.Transparent)

                ' The Return runs inside Using, so the Graphics is still disposed. The caller gets
                ' a transparent canvas of the full frame size.
                If original Is Nothing OrElse original.Width <= 0 OrElse original.Height <= 0 Then
                    Return lienzo
                End If

                ' The scale is chosen so the logo fits both sides of the frame. Example: a 540x130
                ' logo on 270x130 gives min(0.5, 1) = 0.5, so it is drawn 270x65 at (0, 32).
                Dim factor As Double = Math.Min(ancho / original.Width, alto / original.Height)
                ' Small logos stay at natural size and are only centered. Example: 48x48 gives
                ' min(5.6, 2.7), capped to 1, so it is drawn 48x48 at (111, 41).
                If factor > 1.0 Then factor = 1.0 ' no agrandar más de su tamaño natural

                ' Math.Max keeps a very thin logo from rounding to zero pixels. Example: 2000x1
                ' scaled by 0.135 gives a height of 0, raised to 1.
                Dim w As Integer = Math.Max(1, CInt(original.Width * factor))
                Dim h As Integer = Math.Max(1, CInt(original.Height * factor))

                g.InterpolationMode = InterpolationMode.HighQualityBicubic
                g.SmoothingMode = SmoothingMode.HighQuality
                g.PixelOffsetMode = PixelOffsetMode.HighQuality
                g.CompositingQuality = CompositingQuality.HighQuality

                ' CInt rounds halves to even, so an odd margin such as 65/2 = 32.5 becomes 32. The
                ' logo can sit one pixel off center.
                g.DrawImage(original, CInt((ancho - w) / 2), CInt((alto - h) / 2), w, h)
            End Using
        Catch
            ' Si algo falla, devuelve el lienzo en blanco
        End Try

        Return lienzo
    End Function

    ' NUEVA FUNCIÓN PARA REDIMENSIONAR IMÁGENES
    Private Function ResizeImageKeepAspect(originalImage As Image, maxWidth As Integer, maxHeight As Integer) As Image
        If originalImage Is Nothing Then Return Nothing

        Try
            Dim originalWidth As Integer = originalImage.Width
            Dim originalHeight As Integer = originalImage.Height

            Dim widthRatio As Double = maxWidth / originalWidth
            Dim heightRatio As Double = maxHeight / originalHeight
            Dim scaleFactor As Double = Math.Min(widthRatio, heightRatio)

            Dim newWidth As Integer = CInt(originalWidth * scaleFactor)
            Dim newHeight As Integer = CInt(originalHeight * scaleFactor)

            If newWidth < 50 Then newWidth = 50
            If newHeight < 50 Then newHeight = 50

            Dim newImage As New Bitmap(newWidth, newHeight, PixelFormat.Format32bppArgb)

            Using g As Graphics = Graphics.FromImage(newImage)
                g.InterpolationMode = InterpolationMode.HighQualityBicubic
                g.SmoothingMode = SmoothingMode.HighQuality
                g.PixelOffsetMode = PixelOffsetMode.HighQuality
                g.CompositingQuality = CompositingQuality.HighQuality
                g.Clear(Color.Transparent)

                Dim xOffset As Integer = (newWidth - newWidth) \ 2
                Dim yOffset As Integer = (newHeight - newHeight) \ 2
                g.DrawImage(originalImage, xOffset, yOffset, newWidth, newHeight)
            End Using

            Return newImage

        Catch ex As Exception
            Debug.WriteLine("Error al redimensionar imagen: " & ex.Message)
            Return originalImage
        End Try
    End Function

    ' NUEVA FUNCIÓN PARA MANEJAR IMÁGENES DE FORMA SEGURA
    Private Function GetSafeImage(logoData As Object) As Image
        ' Null and DBNull come from companies with no logo row, because of the left join in
        ' EmpresasLoad.
        If logoData Is Nothing OrElse IsDBNull(logoData) Then
            Return My.Resources.Approval_48px
        End If

        Try
            ' A value that is not a byte array throws here and gets the fallback image.
            Dim bytesImagen As Byte() = DirectCast(logoData, Byte())

            If bytesImagen IsNot Nothing AndAlso bytesImagen.Length > 0 Then
                Using ms As New MemoryStream(bytesImagen)
                    Using img As Image = Image.FromStream(ms)
                        Return New Bitmap(img)
                    End Using
                End Using
            Else
                Return My.Resources.Approval_48px
            End If

        Catch ex As Exception
            Debug.WriteLine("Error en GetSafeImage: " & ex.Message)
            Return My.Resources.Approval_48px
        End Try
    End Function
    ''' <summary>
    ''' VariableEmpresa must run first because it sets ServerIPBD and BDNom for the reconnection.
    ''' </summary>
    Private Sub Empresas_click(sender As Object, e As EventArgs) Handles btnEmpresas.Click
        VariableEmpresa(CStr(sender.tag))
        ConUser(ServerIPBD, "nanouser", CredencialesBD.ClaveBD, BDNom)
        UsuariosLoad()
    End Sub

    ' Recuerda, en el registro, a qué empresa quedó asociada esta terminal para que el
    ' ingreso con PIN pueda entrar directo a ella la próxima vez (centro vacacional / hacienda).
    Private Sub RecordarEmpresaDeEstaTerminal()
        Try
            ' SetValue creates the HKCU key if it does not exist. Every value is stored as text.
            My.Computer.Registry.SetValue(CLAVE_TERMINAL, "BD", BDNom)
            My.Computer.Registry.SetValue(CLAVE_TERMINAL, "Servidor", ServerIPBD)
            My.Computer.Registry.SetValue(CLAVE_TERMINAL, "Puerto", Puerto)
            My.Computer.Registry.SetValue(CLAVE_TERMINAL, "Empresa", NomEmpresa)
        Catch ex As Exception
            ' No bloquea el ingreso si no se pudo guardar la preferencia de la terminal
            EventLogHelper.LogError("LoginsUser.RecordarEmpresaDeEstaTerminal", ex, Nothing)
        End Try
    End Sub

    ' Ingresa a la estación por PIN saltándose el selector de empresa. Lee de qué empresa es
    ' la terminal desde el registro (la recuerda de la primera vez). Si la terminal aún no tiene
    ' empresa asignada, lo indica para que la primera vez se ingrese por el flujo normal.
    Private Function IngresarComoEstacionDesdeLogin() As Boolean
        Try
            ' GetValue returns the default when the value is missing, and Nothing when the key is
            ' missing. Convert.ToString turns Nothing into "", so a terminal that was never
            ' assigned ends up at the bd.Length check.
            Dim bd As String = Convert.ToString(My.Computer.Registry.GetValue(CLAVE_TERMINAL, "BD", "")).Trim()
            Dim sv As String = Convert.ToString(My.Computer.Registry.GetValue(CLAVE_TERMINAL, "Servidor", "")).Trim()
            ' The port is stored as text. Val turns non-numeric text into 0.
            Dim pt As String = Convert.ToString(My.Computer.Registry.GetValue(CLAVE_TERMINAL, "Puerto", "3306")).Trim()

            If bd.Length = 0 Then
                MessageBox.Show(Me, "Esta terminal todavía no tiene empresa asignada." & vbCrLf & vbCrLf &
                                    "Ingrese una vez con usuario y contraseña, elija la empresa, y " &
                                    "a partir de entonces el ingreso con PIN entrará directo a ella.",
                                "Ingresar con PIN", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If

            ' An empty stored server falls back to the server already in use.
            If sv.Length = 0 Then sv = ServerIPBD

            ' Abre la conexión a la BD de la empresa recordada
            If Not Conectar(sv, "nanouser", CredencialesBD.ClaveBD, bd, CInt(Val(pt)), True) Then
                Return False
            End If
            ' The globals change only after Conectar succeeds; a failed connection leaves the
            ' previous company in place.
            ServerIPBD = sv
            BDNom = bd

            ' Nombre de la empresa para la barra superior
            Dim nom As String = Conexion.BuscarDato("SELECT IFNULL(nombre,'') FROM tbl_empresa", 0)
            If nom.Trim.Length > 0 Then NomEmpresa = nom.Trim

            ' Pide el PIN entre las estaciones que lo tienen configurado
            Dim estaciones = ComandasService.Estaciones().Where(Function(x) x.TienePin).ToList()
            Using dlg As New frmEstacionPin(estaciones)
                If dlg.ShowDialog(Me) <> DialogResult.OK Then Return False

                ' On this path the dialog may authorize either a station or a user.
                ' IngresarConPin_Click handles only the station case.
                If dlg.EsEstacion Then
                    Loguin.IngresarComoEstacion(dlg.IdAreaAutorizada, dlg.NombreAreaAutorizada)
                    Return True
                End If

                If dlg.UsuarioAutorizado.Length > 0 Then
                    Return IngresarComoUsuarioPorPin(dlg.UsuarioAutorizado)
                End If

                Return False
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("LoginsUser.IngresarComoEstacionDesdeLogin", ex, $"BD={BDNom}")
            MessageBox.Show(Me, "No se pudo abrir la estación: " & ex.Message, "Ingresar con PIN",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ' Resuelve y abre el ingreso al negocio de un usuario que entra con PIN en la pantalla
    ' de login central. Reutiliza todo el flujo del login central: si solo hay una empresa
    ' entra directo, si son varias muestra el selector con botones. Devuelve True si quedó
    ' ingresando; False si no tenía accesos o si se canceló.
    Private Function IngresarComoUsuarioPorPin(ByVal idUsuario As String) As Boolean
        Try
            Dim msg As String = ""
            LoginCentral.MostrarCargando("Cargando empresas…")
            Dim dtAccesos As DataTable
            ' The loading indicator is closed in Finally, so it is gone before any message box
            ' appears, even if the lookup throws.
            Try
                dtAccesos = LoginCentral.ResolverAccesosPorUsuario(cnUser, idUsuario, msg)
            Finally
                LoginCentral.CerrarCargando()
            End Try

            If dtAccesos Is Nothing OrElse dtAccesos.Rows.Count = 0 Then
                MessageBox.Show(Me, If(msg.Length > 0, msg, "Ese PIN no tiene empresas asignadas."),
                                "Ingresar con PIN", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

            ' A PIN user has no password, so CompletarIngresoEmpresa receives an empty string.
            _passwordCentral = ""
            AccesosCentralCache = dtAccesos.Copy()
            LoginCentralActivo = True

            ' One company goes straight in; several companies show the selector and still count as
            ' a successful entry.
            If dtAccesos.Rows.Count = 1 Then
                IngresarEmpresaCentral(dtAccesos.Rows(0))
                Return True
            End If

            MostrarSelectorEmpresasCentral(dtAccesos)
            Return True
        Catch ex As Exception
            EventLogHelper.LogError("LoginsUser.IngresarComoUsuarioPorPin", ex, idUsuario)
            MessageBox.Show(Me, "No se pudo ingresar: " & ex.Message, "Ingresar con PIN",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ' Pantalla de login central: muestra el diálogo para que el usuario digite su
    ' usuario y contraseña (o pida ingresar con PIN) hasta lograr el ingreso.
    Public Sub MostrarLoginCentral()
        Try
            ' The loop is left only by Return after a successful entry, or by an exception. Retry
            ' returns only when the PIN entry succeeds; otherwise the dialog is shown again.
            Do
                Using dlg As New FrmLoginCentral()
                Dim res As DialogResult = dlg.ShowDialog(Me)

                If res = DialogResult.Retry Then
                    ' Pidió ingresar con PIN: abre la estación desde esta misma pantalla
                    If IngresarComoEstacionDesdeLogin() Then Return
                ElseIf res = DialogResult.OK Then
                    If dlg.Usuario.Length = 0 OrElse dlg.Password.Length = 0 Then
                        MessageBox.Show(Me, "Ingrese usuario y contraseña.", "Control de acceso",
                                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        ' Resuelve la empresa del usuario ANTES de ingresar al negocio.
                        Dim msg As String = ""
                        LoginCentral.MostrarCargando("Cargando empresas…")
                        Try
                            Dim dtAccesos As DataTable = LoginCentral.ResolverAccesosPOS(cnUser,
                                                                                         dlg.Usuario, dlg.Password, msg)
                            If dtAccesos Is Nothing OrElse dtAccesos.Rows.Count = 0 Then
                                LoginCentral.CerrarCargando()
                                MessageBox.Show(Me, If(msg.Length > 0, msg, "Credenciales incorrectas."),
                                                "Control de acceso", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                ' Continue Do leaves the Try, so the Finally below still runs. On
                                ' this path CerrarCargando is called twice and must accept being
                                ' called when already closed.
                                Continue Do
                            End If

                            ' The password typed here is kept for CompletarIngresoEmpresa. The PIN
                            ' path and the cached re-entry clear it instead.
                            _passwordCentral = dlg.Password
                            ' Copy gives the cache its own table, independent of dtAccesos.
                            AccesosCentralCache = dtAccesos.Copy()
                            LoginCentralActivo = True

                            If dtAccesos.Rows.Count = 1 Then
                                ' Una sola empresa => ingreso directo.
                                IngresarEmpresaCentral(dtAccesos.Rows(0))
                            Else
                                ' Varias empresas => selección con botones (sin combo).
                                MostrarSelectorEmpresasCentral(dtAccesos)
                            End If
                        Finally
                            LoginCentral.CerrarCargando()
                        End Try
                        Return
                    End If
                End If
                ' Cualquier otro resultado vuelve a mostrar el diálogo
                End Using
            Loop
        Catch ex As Exception
            MessageBox.Show(Me, "Error en el inicio de sesión: " & ex.Message, "Control de acceso",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' Muestra en el selector un botón por empresa para que el usuario entre a la que
    ' quiera. Cada botón lleva la fila de la empresa en su Tag; los logos que no están
    ' en la caché de disco se cargan en segundo plano con su propia conexión a la BD central.
    Private Sub MostrarSelectorEmpresasCentral(ByVal dt As DataTable)
        Me.Text = "Seleccione una empresa"
        Try
            Main.MostrarAreaTrabajo()
        Catch
        End Try
        For i As Integer = FLPUsers.Controls.Count - 1 To 0 Step -1
            Dim c As Control = FLPUsers.Controls(i)
            Dim imgPrev As Image = If(TypeOf c Is ButtonBase, DirectCast(c, ButtonBase).Image, Nothing)
            c.Dispose()
            If imgPrev IsNot Nothing Then imgPrev.Dispose()
        Next
        FLPUsers.Controls.Clear()

        ' Prepara la carpeta de logos y prepara los botones (sin imagen primero).
        Dim logoDir As String = BDTools.App_Path & "\Logos\"
        Try
            If Not IO.Directory.Exists(logoDir) Then IO.Directory.CreateDirectory(logoDir)
        Catch
        End Try

        Dim pendientes As New List(Of Tuple(Of Button, String))()
        For Each dr As DataRow In dt.Rows
            Dim idEmp As String = dr("id").ToString()
            Dim btnWidth As Integer = 300
            Dim btnHeight As Integer = 200
            ' Tag holds the whole access row, which EmpresaCentral_click reads back. Buttons from
            ' EmpresasLoad hold only the id string instead.
            Dim boton As New Button() With {
                .Name = "CmdC" & idEmp,
                .Tag = dr,
                .Text = dr("Nombre").ToString(),
                .Width = btnWidth,
                .Height = btnHeight,
                .BackgroundImageLayout = ImageLayout.Zoom,
                .ForeColor = Color.SteelBlue,
                .ImageAlign = ContentAlignment.TopCenter,
                .TextAlign = ContentAlignment.BottomCenter,
                .Font = New Font("Arial", 9, FontStyle.Bold),
                .Padding = New Padding(5),
                .FlatStyle = FlatStyle.Flat,
                .BackColor = Color.White
            }
            boton.FlatAppearance.BorderColor = Color.LightGray
            boton.FlatAppearance.BorderSize = 1
            AddHandler boton.Click, AddressOf EmpresaCentral_click
            Dim rutaLogo As String = logoDir & "empsel_" & idEmp & ".png"
            Dim logoListo As Boolean = False
            Try
                If IO.File.Exists(rutaLogo) Then
                    Dim bytes As Byte() = IO.File.ReadAllBytes(rutaLogo)
                    Using ms As New MemoryStream(bytes)
                        Using img As Image = Image.FromStream(ms)
                            ' The image is drawn onto the canvas before the Using blocks close its
                            ' stream. A failed read leaves logoListo False, so the logo is queued
                            ' for loading from the database.
                            boton.Image = LogoEnLienzo(img, LOGO_ANCHO, LOGO_ALTO)
                        End Using
                    End Using
                    logoListo = True
                End If
            Catch
            End Try
            FLPUsers.Controls.Add(boton)
            If Not logoListo Then pendientes.Add(Tuple.Create(boton, idEmp))
        Next

        If pendientes.Count > 0 Then
            ' Logos missing from the disk cache load on this thread, so the buttons appear at once
            ' without images. IsBackground keeps the thread from holding the process open on exit.
            Dim t As New Threading.Thread(Sub() CargarLogosEmpresaEnFondo(pendientes, logoDir))
            t.IsBackground = True
            Try
                t.SetApartmentState(Threading.ApartmentState.STA)
            Catch
            End Try
            t.Start()
        End If
    End Sub

    ' Carga los logos de las empresas en segundo plano con su PROPIA MySqlConnection a la
    ' BD central, los dibuja sobre el lienzo uniforme, los guarda en la caché de disco y
    ' asigna cada imagen a su botón desde el hilo UI.
    Private Sub CargarLogosEmpresaEnFondo(ByVal pendientes As List(Of Tuple(Of Button, String)), ByVal logoDir As String)
        Try
            ' This thread opens its own connection to the sociedades database, so cnUser is never
            ' used outside the UI thread. Connection Timeout=5 limits the wait when the server is
            ' unreachable. Any failure here leaves those buttons without a logo.
            Dim connStr As String = String.Format(
                "Server={0};Database=sociedades;Port={1};UserID=nanouser;Password={2};SslMode=Preferred;Connection Timeout=5;Charset=utf8mb4;",
                ServerIPBD, CInt(Val(Puerto)), CredencialesBD.ClaveBD)
            Using cn As New MySqlConnection(connStr)
                cn.Open()
                For Each par In pendientes
                    Dim btn As Button = par.Item1
                    Dim idEmp As String = par.Item2

                    ' Lee el logo de la BD y lo dibuja sobre el lienzo uniforme
                    Dim logoImg As Image = Nothing
                    Try
                        Using cmd As New MySqlCommand("SELECT logo FROM sociedades.tbl_logos WHERE id=@id LIMIT 1", cn)
                            cmd.Parameters.AddWithValue("@id", idEmp)
                            Dim o = cmd.ExecuteScalar()
                            If o IsNot Nothing AndAlso Not IsDBNull(o) Then
                                Dim bytes As Byte() = TryCast(o, Byte())
                                If bytes IsNot Nothing AndAlso bytes.Length > 0 Then
                                    Using ms As New MemoryStream(bytes)
                                        ' The image is drawn before the stream is closed. GDI+ may
                                        ' still read from the stream while the image is in use.
                                        Using img As Image = Image.FromStream(ms)
                                            logoImg = LogoEnLienzo(img, LOGO_ANCHO, LOGO_ALTO)
                                        End Using
                                    End Using
                                    ' Guarda el logo ya dibujado en la caché de disco
                                    Try
                                        ' The file stores the logo already framed at 270x130. When
                                        ' it is read back and reframed, the scale is 1, so it is
                                        ' drawn unchanged.
                                        logoImg.Save(logoDir & "empsel_" & idEmp & ".png", System.Drawing.Imaging.ImageFormat.Png)
                                    Catch
                                    End Try
                                End If
                            End If
                        End Using
                    Catch
                    End Try
                    ' The fallback covers no row, a null or empty BLOB, and image data that cannot
                    ' be decoded.
                    If logoImg Is Nothing Then
                        logoImg = LogoEnLienzo(My.Resources.Approval_48px, LOGO_ANCHO, LOGO_ALTO)
                    End If

                    ' Asignar la imagen al botón en el hilo UI.
                    Dim img_ As Image = logoImg
                    Try
                        ' BeginInvoke needs a created handle. IsDisposed is checked again on the
                        ' UI thread because the button can be disposed between queueing and
                        ' running.
                        If btn.IsHandleCreated AndAlso Not btn.IsDisposed Then
                            btn.BeginInvoke(DirectCast(Sub()
                                                           Try
                                                               If Not btn.IsDisposed Then btn.Image = img_
                                                           Catch
                                                           End Try
                                                       End Sub, MethodInvoker))
                        End If
                    Catch
                    End Try
                Next
            End Using
        Catch
        End Try
    End Sub

    ' El usuario eligió una empresa del selector central: entra al negocio con ella.
    Private Sub EmpresaCentral_click(ByVal sender As Object, ByVal e As EventArgs)
        Dim btn As Button = TryCast(sender, Button)
        If btn Is Nothing Then Return
        ' Only rows placed in Tag by MostrarSelectorEmpresasCentral are accepted. Any other Tag
        ' ends the click silently.
        Dim fila As DataRow = TryCast(btn.Tag, DataRow)
        If fila Is Nothing Then Return
        IngresarEmpresaCentral(fila)
    End Sub

    ' Abre el ingreso normal al negocio usando como puente el usuario local ligado
    ' a la empresa elegida (fila tiene id_usuario_local + id de empresa).
    Private Sub IngresarEmpresaCentral(ByVal fila As DataRow)
        Try
            ' VariableEmpresa sets ServerIPBD and BDNom, which Conectar uses next, so this order
            ' is required. If the id does not match exactly one company, the previous company's
            ' values remain in effect.
            VariableEmpresa(fila("id").ToString())
            If Not Conectar(ServerIPBD, "nanouser", CredencialesBD.ClaveBD, BDNom, CInt(Val(Puerto)), True) Then
                Return
            End If

            ' Recuerda a qué empresa quedó asociada esta terminal (clave de registro)
            ' para que el ingreso con PIN entre directo en futuras sesiones.
            RecordarEmpresaDeEstaTerminal()

            ' The logged-in user must be set before the menu cache is cleared and before the
            ' session identity is applied to cnMySQL.
            BDTools._usuarioLogueado = fila("id_usuario_local").ToString()
            ' Limpia el caché de menús visibles para el nuevo usuario.
            MenuSecurityHelper.LimpiarCache()
            UsuarioLogin = BDTools._usuarioLogueado
            IdentidadSesion.Establecer(BDTools._usuarioLogueado)
            IdentidadSesion.Aplicar(BDTools.cnMySQL)
            ' The login screen closes only when CompletarIngresoEmpresa returns True. Otherwise it
            ' stays open on the current selector.
            If Loguin.CompletarIngresoEmpresa(_passwordCentral) Then
                Main.CerrarLogin()
            End If
        Catch ex As Exception
            MessageBox.Show(Me, "Error al ingresar a la empresa: " & ex.Message, "Control de acceso",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnBackEmpresa_Click(sender As Object, e As EventArgs)
        CambiarEmpresa()
    End Sub

    Private Sub btnBackEmpresaToolStrip_Click(sender As Object, e As EventArgs)
        CambiarEmpresa()
    End Sub

    ' Vuelve a mostrar el selector de empresas del usuario sin re-autenticar contra la BD
    ' central (usa el caché de accesos); sin caché, muestra el login central.
    Private Sub CambiarEmpresa()
        If AccesosCentralCache IsNot Nothing AndAlso AccesosCentralCache.Rows.Count > 0 Then
            MostrarSelectorEmpresasCentral(AccesosCentralCache)
        Else
            MostrarLoginCentral()
        End If
    End Sub

    ' Crea una sola vez la barra superior con el acceso para cambiar de empresa y el
    ' nombre de la empresa seleccionada; en las siguientes llamadas solo refresca el
    ' texto y la visibilidad.
    Private Sub AsegurarBotonVolverEmpresa(ByVal visible As Boolean)
        ' The toolbar is created only once; later calls only refresh the text and visibility.
        If _tsTop Is Nothing Then
            Dim azul As Color = Color.FromArgb(33, 73, 117)
            _tsTop = New ToolStrip() With {
                .Dock = DockStyle.Top,
                .GripStyle = ToolStripGripStyle.Hidden,
                .RenderMode = ToolStripRenderMode.System,
                .AutoSize = False,
                .Height = 36,
                .ImageScalingSize = New Size(16, 16),
                .Padding = New Padding(6, 2, 6, 2),
                .BackColor = Color.FromArgb(248, 250, 252)
            }

            _tsBtnVolver = New ToolStripButton("← Cambiar empresa") With {
                .DisplayStyle = ToolStripItemDisplayStyle.Text,
                .Size = New Size(150, 28),
                .ForeColor = azul,
                .Font = New Font("Segoe UI Semibold", 9.5F),
                .ToolTipText = "Volver a la selección de empresa"
            }
            AddHandler _tsBtnVolver.Click, Sub() CambiarEmpresa()

            _tsLblEmpresa = New ToolStripLabel() With {
                .Font = New Font("Segoe UI Semibold", 10.0F),
                .ForeColor = azul,
                .Text = "Empresa seleccionada: " & NomEmpresa
            }

            _tsTop.Items.Add(_tsBtnVolver)
            _tsTop.Items.Add(New ToolStripSeparator())
            _tsTop.Items.Add(_tsLblEmpresa)
            Me.Controls.Add(_tsTop)
            _tsTop.BringToFront()

            ' El nombre de la empresa se muestra ahora en la barra superior
            Try
                If Me.lblEmpresaSeleccionada IsNot Nothing Then Me.lblEmpresaSeleccionada.Visible = False
            Catch
            End Try
        End If

        ' Refresca siempre el texto de la empresa seleccionada
        Try
            _tsLblEmpresa.Text = "Empresa seleccionada: " & NomEmpresa
        Catch
        End Try
        ' Only the items follow the parameter; the bar itself is always shown.
        _tsBtnVolver.Visible = visible
        _tsLblEmpresa.Visible = visible

        _tsTop.Visible = True
    End Sub

    ' Busca en todos los contenedores un botón de ToolStrip llamado "btnBackEmpresa"
    ' y le engancha el cambio de empresa (sin duplicar el manejador).
    Private Sub VincularEventoCambiarEmpresaToolStrip()
        For Each parent As Control In Me.Controls
            VincularEventoCambiarEmpresaToolStrip(parent)
        Next
    End Sub

    Private Sub VincularEventoCambiarEmpresaToolStrip(parent As Control)
        Dim ts As ToolStrip = TryCast(parent, ToolStrip)
        If ts IsNot Nothing Then
            ' Items returns Nothing when no item has that name, and TryCast then skips the
            ' ToolStrip.
            Dim item As ToolStripItem = ts.Items("btnBackEmpresa")
            Dim btn As ToolStripButton = TryCast(item, ToolStripButton)
            If btn IsNot Nothing Then
                ' Removing before adding keeps at most one handler per button when this runs more
                ' than once. RemoveHandler does nothing if the handler was not attached.
                RemoveHandler btn.Click, AddressOf btnBackEmpresaToolStrip_Click
                AddHandler btn.Click, AddressOf btnBackEmpresaToolStrip_Click
            End If
        End If

        For Each c As Control In parent.Controls
            VincularEventoCambiarEmpresaToolStrip(c)
        Next
    End Sub
    ' Carga los datos de la empresa seleccionada en las variables globales
    Public Sub VariableEmpresa(ByVal IdEmpresa As String)
        Dim Empresa As New DataSet
        Empresa = CargaUser("select * from sociedades.tbl_empresas where id=@id", New MySqlParameter("@id", IdEmpresa))
        ' Exactly one row is required. With zero rows every global keeps the previous company's
        ' value, and the logo is not refreshed.
        If Empresa IsNot Nothing AndAlso Empresa.Tables(0).Rows.Count = 1 Then
            NomEmpresa = Empresa.Tables(0).Rows(0).Item("Nombre").ToString
            HostEmail = Empresa.Tables(0).Rows(0).Item("Hostmail").ToString
            PingState = Empresa.Tables(0).Rows(0).Item("PingState").ToString
            ' CBool on text accepts "True", "False" or a number ("0" is False, any other number
            ' True). Other text throws and stops the rest of this Sub.
            SslEmail = CBool(Empresa.Tables(0).Rows(0).Item("SSLMail").ToString)
            UserEmail = Empresa.Tables(0).Rows(0).Item("Usermail").ToString
            PassEmail = Empresa.Tables(0).Rows(0).Item("Passmail").ToString
            UserSunat = Empresa.Tables(0).Rows(0).Item("UserSunat").ToString
            PassSunat = Empresa.Tables(0).Rows(0).Item("PassSunat").ToString
            ModoSunat = CBool(Empresa.Tables(0).Rows(0).Item("FormaSunat").ToString)
            CertName = Empresa.Tables(0).Rows(0).Item("CertificadoSunat").ToString
            CertPassword = Empresa.Tables(0).Rows(0).Item("PasswordCertSunat").ToString
            ServerIPBD = Empresa.Tables(0).Rows(0).Item("ServerIPBD").ToString
            BDNom = Empresa.Tables(0).Rows(0).Item("BDNom").ToString
            Main.LblEmpresa.Text = NomEmpresa

            ' Guardar el logo de la empresa seleccionada
            GuardarLogoEmpresa(IdEmpresa)
        End If
        If Empresa IsNot Nothing Then Empresa.Dispose()
    End Sub

    Private Sub GuardarLogoEmpresa(ByVal IdEmpresa As String)
        Try
            Dim bytesImagen As Byte() = Nothing
            Dim idEmpresaActual As String = IdEmpresa
            Dim logoData As DataSet = CargaUser("SELECT logo FROM sociedades.tbl_logos WHERE id=@id LIMIT 1", New MySqlParameter("@id", IdEmpresa))

            ' CargaUser returns Nothing when the query fails. Then no bytes are read and the
            ' default logo path is used.
            If logoData IsNot Nothing AndAlso logoData.Tables.Count > 0 AndAlso logoData.Tables(0).Rows.Count > 0 Then
                Dim logoValue = logoData.Tables(0).Rows(0)(0)
                If logoValue IsNot Nothing AndAlso Not IsDBNull(logoValue) Then
                    bytesImagen = DirectCast(logoValue, Byte())
                End If
                logoData.Dispose()
            End If

            Dim rutaDirectorio As String = Path.Combine(My.Application.Info.DirectoryPath, "Logos") & Path.DirectorySeparatorChar
            If Not Directory.Exists(rutaDirectorio) Then
                Directory.CreateDirectory(rutaDirectorio)
            End If

            ' Siempre guardar el logo como archivo PNG
            Dim nombreArchivo As String = "logo" & idEmpresaActual & ".png"
            Dim rutaArchivo As String = rutaDirectorio & nombreArchivo

            If bytesImagen IsNot Nothing AndAlso bytesImagen.Length > 0 Then
                Using ms As New MemoryStream(bytesImagen)
                    Using img As Image = Image.FromStream(ms)
                        ' Redimensionar para ticket (600x200)
                        Dim ticketWidth As Integer = 600
                        Dim ticketHeight As Integer = 200
                        ' The ratio scales the logo to fit 600x200 and enlarges small logos.
                        ' Example: 1200x800 gives min(0.5, 0.25), so 300x200; 150x50 gives 4, so
                        ' 600x200.
                        Dim ratio As Double = Math.Min(ticketWidth / img.Width, ticketHeight / img.Height)
                        Dim newWidth As Integer = CInt(img.Width * ratio)
                        Dim newHeight As Integer = CInt(img.Height * ratio)

                        Using bmp As New Bitmap(newWidth, newHeight, PixelFormat.Format32bppArgb)
                            ' Configurar DPI y calidad
                            bmp.SetResolution(300, 300)

                            Using g As Graphics = Graphics.FromImage(bmp)
                                g.InterpolationMode = InterpolationMode.HighQualityBicubic
                                g.SmoothingMode = SmoothingMode.HighQuality
                                g.CompositingQuality = CompositingQuality.HighQuality
                                g.Clear(Color.Transparent)
                                g.DrawImage(img, 0, 0, newWidth, newHeight)
                            End Using

                            bmp.Save(rutaArchivo, ImageFormat.Png) ' Siempre PNG
                        End Using
                    End Using
                End Using

                LogoEmpresaPath = rutaArchivo
                ' Borra el logo en cache usado por el botón de selección (empsel_),
                ' para que la próxima vez se regenere desde el BLOB de la BD central.
                Try
                    Dim rutaCache As String = rutaDirectorio & "empsel_" & idEmpresaActual & ".png"
                    If File.Exists(rutaCache) Then File.Delete(rutaCache)
                Catch
                End Try
            Else
                Dim rutaLogoDefecto As String = rutaDirectorio & "logo.png"
                LogoEmpresaPath = If(File.Exists(rutaLogoDefecto), rutaLogoDefecto, "")
            End If
        Catch ex As Exception
            Debug.WriteLine("GuardarLogoEmpresa error: " & ex.Message)
        End Try
    End Sub

    Private Sub u1_click(sender As Object, e As EventArgs) Handles u.Click
        UsuarioLogin = sender.tag
        Loguin.Text = "Control de acceso (" & UsuarioLogin & ")"
        Loguin.ShowDialog()
    End Sub
    Public Sub CargaDatosIniciales()
        Dim D As New DataSet
        D = CargaDS("select Nombres from tbl_usuarios where id='root'")
        ' The name is taken only when exactly one root row exists.
        If D.Tables(0).Rows.Count = 1 Then
            NombreUsuario = D.Tables(0).Rows(0).Item(0).ToString
        End If
        D.Dispose()
    End Sub
    Private Sub LoginsUser_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

    End Sub

    Private Sub LoginsUser_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Una vez autenticada la sesion, el LoginsUser ya no tiene sentido:
        ' permite el cierre (lo dispone el Main) en lugar de rechazarlo.
        If SesionAutenticada Then Return
        ' These close reasons always go through, even before the session is authenticated.
        Select Case e.CloseReason
            Case CloseReason.WindowsShutDown,
                 CloseReason.MdiFormClosing,
                 CloseReason.TaskManagerClosing,
                 CloseReason.FormOwnerClosing,
                 CloseReason.ApplicationExitCall
                ' Cierres formales de la aplicación o del sistema: se permiten.
                Return
        End Select
        ' Impide el cierre desde la X (UserClosing) o sin motivo (None).
        e.Cancel = True
    End Sub

    Private Sub Usuario_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        creatmp(Ruta)
        VariableGlobales()
        ' Activa siempre el login central.
        UsarLoginCentral = True

        ' Antes de conectar, deja el servidor/puerto correcto del cliente en el registro
        ' (evita el 'Unable to connect to any of the specified MySQL hosts' si el registro quedó viejo)
        ConfigServidorMod.AsegurarConfiguracionServidor()

        ' When central login is active, ConUser opens modal dialogs during Load. The next line
        ' runs only after the login loop has ended.
        ConUser(ServerIPBD, "nanouser", CredencialesBD.ClaveBD, BDNom)
        VincularEventoCambiarEmpresaToolStrip()
    End Sub

    Public Sub ConUser(ByVal Servidor As String, ByVal Usuario As String, ByVal Password As String, ByVal BD As String)
        Try
            Try
                ' Validar parámetros
                If String.IsNullOrEmpty(Servidor) OrElse String.IsNullOrEmpty(Usuario) OrElse String.IsNullOrEmpty(BD) Then
                    MessageBox.Show("Error: Servidor, Usuario y Base de datos son obligatorios")
                    Return
                End If
                ' The port comes from the global Puerto, not from a parameter.
                DBUser = $"Server={Servidor};Database={BD};User Id={Usuario};Password={Password};Port={Puerto}"

                If cnUser IsNot Nothing Then cnUser.Dispose()
                cnUser = New MySqlConnection(DBUser)
                Cursor.Current = Cursors.WaitCursor

                ' Intentar conectar
                cnUser.Open()

                ' Verificar conexión exitosa
                If cnUser.State = ConnectionState.Open Then
                    If UsarLoginCentral Then
                        ' The flag is read and cleared before it is used. Only the next connection
                        ' skips the credential dialog; later reconnections ask again.
                        Dim saltar As Boolean = SaltarCredencialesCentral
                        SaltarCredencialesCentral = False
                        ' Skipping credentials also needs a non-empty access cache. Without one,
                        ' the full central login is shown even if the flag was set.
                        If saltar AndAlso AccesosCentralCache IsNot Nothing _
                           AndAlso AccesosCentralCache.Rows.Count > 0 Then
                            ' This re-entry has no typed password, so CompletarIngresoEmpresa will
                            ' receive an empty string, as in the PIN path.
                            _passwordCentral = ""
                            LoginCentral.MostrarCargando("Cargando empresas…")
                            Try
                                MostrarSelectorEmpresasCentral(AccesosCentralCache)
                            Finally
                                LoginCentral.CerrarCargando()
                            End Try
                        Else
                            MostrarLoginCentral()
                        End If
                    End If
                End If
            Catch ex As MySqlException
                ' Manejar errores específicos de MySQL
                Select Case ex.Number
                    Case 0
                        MessageBox.Show("Error: No se puede conectar al servidor. Verifique que el servidor de BD esté ejecutándose y accesible.")
                    Case 1042 ' Unable to connect to any of the specified MySQL hosts
                        MessageBox.Show("Error: No se puede conectar al servidor de BD. Verifique la dirección del servidor.")
                    Case 1045 ' Acceso denegado
                        MessageBox.Show("Error: Acceso denegado. Verifique usuario y contraseña.")
                    Case 1049 ' Base de datos no existe
                        MessageBox.Show("Error: La base de datos especificada no existe.")
                    Case Else
                        MessageBox.Show($"Error Servidor BD ({ex.Number}): {ex.Message}")
                End Select
            Catch ex As Exception
                ' Manejar otros errores
                MessageBox.Show($"Error general: {ex.Message}")
            End Try
        Finally
            ' The outer Finally restores the cursor even after the early Return for missing
            ' parameters.
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    Private Function CargaUser(ByVal MySQL As String, ByVal ParamArray Parametros() As MySqlParameter) As DataSet
        Dim dsUser As DataSet = Nothing
        Dim daUser As New MySqlDataAdapter(MySQL, cnUser)
        ' Parameters are added only when some are passed. Queries without placeholders call with
        ' none.
        If Parametros IsNot Nothing AndAlso Parametros.Length > 0 Then
            daUser.SelectCommand.Parameters.AddRange(Parametros)
        End If
        Dim DsTemp As New DataSet
        Dim CodError As String = ""

        Try
            Cursor.Current = Cursors.WaitCursor
            daUser.Fill(DsTemp)
            ' dsUser is assigned only after Fill succeeds. On failure the error is shown and the
            ' function returns Nothing.
            dsUser = DsTemp
            Cursor.Current = Cursors.Default
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
        End Try
        Return dsUser
    End Function
End Class
