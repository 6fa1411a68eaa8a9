Imports System.IO
Imports System.Net.NetworkInformation
Imports WeifenLuo.WinFormsUI.Docking

Partial Public Class Main
    Inherits DockContent

#Region "Variables"
#End Region

    Private Sub Main_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Inicializar pantalla (anti-blur para SourceGrid y Qios)
        Try
            ' An empty Catch lets startup continue if screen setup fails.
            PantallaHelper.Iniciar()
        Catch
        End Try

        ' Extraer logos del sistema (centralizado en MarcaSistema)
        Try
            MarcaSistema.ExtraerLogosSistema()
        Catch
        End Try

        ' Asignar iconos a los menús
        AsignarIconosMenu()


        ' Agregar opción de certificado digital al menú de Configuración con icono
        Try
            If mnuCfgGeneral IsNot Nothing Then
                Dim mnuCertificados As New ToolStripMenuItem("Certificados digitales") With {
                    .Name = "mnuCertificados"
                }
                ' Buscar icono en Iconos\
                Try
                    Dim rutaIcono As String = System.IO.Path.Combine(My.Application.Info.DirectoryPath, "Iconos", "cfg_certificados.png")
                    If System.IO.File.Exists(rutaIcono) Then
                        ' Reading the bytes first leaves the icon file unlocked on disk.
                        Using ms As New System.IO.MemoryStream(System.IO.File.ReadAllBytes(rutaIcono))
                            Using img As Image = Image.FromStream(ms)
                                mnuCertificados.Image = New Bitmap(img)
                            End Using
                        End Using
                    Else
                        ' Icono dibujado que coincide con el ribbon Certificado
                        mnuCertificados.Image = IconoDibujado("cfg_certificados.png", 24)
                    End If
                Catch
                End Try
                AddHandler mnuCertificados.Click, AddressOf AbrirCertificadosDigitales
                mnuCfgGeneral.DropDownItems.Add(mnuCertificados)
            End If
        Catch
        End Try

        ' Construir menú de Catálogos dinámicamente y reorganizar menús
        Try
            ' Catalog building and menu reorganization are wrapped separately, so a failure in one
            ' still lets the other run.
            ConstruirMenuCatalogos()
        Catch ex As Exception
            EventLogHelper.LogError("ConstruirMenuCatalogos", ex, Nothing)
        End Try
        Try
            ReorganizarMenus()
        Catch ex As Exception
            EventLogHelper.LogError("ReorganizarMenus", ex, Nothing)
        End Try

        ' Título
        Try
            Dim CurrentAssembly As System.Reflection.Assembly = GetType(Main).Assembly
            Dim CurrentAssemblyName As System.Reflection.AssemblyName = CurrentAssembly.GetName()
            Dim Ver As Version = CurrentAssemblyName.Version
            Me.Text = CurrentAssemblyName.Name & " " & Ver.ToString
            Me.MinimumSize = New System.Drawing.Size(900, 620)

            ' Área principal DockPanel: tema VS2015
            DockPanel.ActiveAutoHideContent = Nothing
            DockPanel.Dock = DockStyle.Fill
            DockPanel.BringToFront()
            Dim tema = New VS2015BlueTheme()
            DockPanel.Theme = tema
            ' Mostrar / ocultar área de trabajo según contenidos del dock
            AddHandler DockPanel.ContentAdded, Sub(s, ev)
                                                   ' Cualquier herramienta con contenido revela la app.
                                                   If Not TypeOf ev.Content Is LoginsUser Then MostrarAreaTrabajo()
                                               End Sub
            ' Handlers are attached before the login is shown, so closing the login tab always
            ' reaches this handler. That close, not the closing of other tools, is the only thing
            ' that rebuilds the interface after authentication.
            AddHandler DockPanel.ContentRemoved, Sub(s, ev)
                                                     ' Al cerrar la última herramienta no se apaga nada.
                                                     ' El área de trabajo solo se reconstruye cuando se
                                                     ' cierra el propio formulario de login.
                                                     If TypeOf ev.Content Is LoginsUser Then
                                                         Try
                                                             ' Se difiere con BeginInvoke para que el dock
                                                             ' termine de quitar el login antes de rearmar
                                                             ' la interfaz.
                                                             BeginInvoke(New MethodInvoker(AddressOf MostrarAreaTrabajo))
                                                             ' Posted calls run in the order they are queued. The
                                                             ' work area is therefore restored before the alerts
                                                             ' panel and the shortcuts are added, and each of
                                                             ' those checks SesionAutenticada on its own.
                                                             BeginInvoke(New MethodInvoker(Sub() MostrarPanelAlertas(False)))
                                                             ' El acceso de Alertas se inyecta en el TopBar
                                                             ' después de reconstruir la interfaz.
                                                             BeginInvoke(New MethodInvoker(AddressOf AgregarAccesoAlertas))
                                                             ' Accesos de administración en el menú del avatar.
                                                             BeginInvoke(New MethodInvoker(AddressOf AgregarAccesoActualizaciones))
                                                             ' El acceso QR para acoplar tabletas también
                                                             ' vive en el TsTopBar → se re-inyecta en login ok.
                                                             BeginInvoke(New MethodInvoker(AddressOf AgregarAccesoQR))
                                                             ' Acceso rápido al CRM (Nota sobre cliente).
                                                             BeginInvoke(New MethodInvoker(AddressOf AgregarAccesoCrm))
                                                             ' Arrancar el monitor del esquema de la BD.
                                                             BeginInvoke(New MethodInvoker(AddressOf SincronizadorEsquema.IniciarEnFondo))
                                                             ' Monitor de actualizaciones de RalraLio.
                                                             BeginInvoke(New MethodInvoker(AddressOf ActualizadorApp.IniciarChequeoEnFondo))
                                                             ' Limpieza de documentos temporales en segundo
                                                             ' plano para no impactar la UI.
                                                             Task.Run(Sub() Declaraciones.LimpiarDocumentosViejos())
                                                             ' Si hay actualizaciones de esquema pendientes,
                                                             ' se ofrecen al administrador.
                                                             BeginInvoke(New MethodInvoker(AddressOf OrquestadorEsquema.OfrecerSiHayPendientesAdmin))
                                                         Catch
                                                             ' Defensa: si por algún motivo no pudimos
                                                             ' reprogramar, se muestra el área de trabajo para
                                                             ' no quedar con la app apagada.
                                                             MostrarAreaTrabajo()
                                                         End Try
                                                     End If
                                                 End Sub
            ' Called after the theme and handlers are set, so the cover takes the themed back
            ' colour and login events are not missed.
            OcultarAreaTrabajo()

            ' Mostrar login
            Try
                MostrarLogin()
            Catch exLogin As Exception
                ' No se reintenta: se registra el fallo y se muestra el
                ' área de trabajo para no quedar a ciegas.
                EventLogHelper.LogError("Main_Load: no se pudo mostrar el login", exLogin,
                                        $"usuario={BDTools._usuarioLogueado}")
                ' The work area is shown with no session, so the main menu stays hidden.
                MostrarAreaTrabajo()
            End Try

            ' Asignar usuario
            TxtUser.Text = BDTools._usuarioLogueado

            ' The "Long date" format follows the current culture and is shown in upper case.
            qspDate.Text = Format(Now, "Long date").ToUpper

            ' Refrescar la barra superior una vez que el login ya cargó
            ' empresa, logo y usuario.
            RefrescarTopBar()
            AplicarSeguridadMenus()
            AplicarColorMenus()

            ' Conexión
            ActualizarConexion()
            ' ActualizarConexion gives an immediate status instead of waiting for the first timer
            ' tick.
            TimerPing.Start()

            ' Tareas diarias (certificado digital)
            TareasDiarias.Iniciar()

            ' Bitácora del arranque con las dimensiones finales del
            ' formulario, el estado de la ventana y la pantalla.
            Try
                EventLogHelper.LogInfo("Main cargado",
                    $"usuario={BDTools._usuarioLogueado} estado={Me.WindowState} " &
                    $"ventana={Me.Width}x{Me.Height} cliente={Me.ClientSize.Width}x{Me.ClientSize.Height} " &
                    $"dockpanel={DockPanel.Width}x{DockPanel.Height} dock={DockPanel.Dock} " &
                    $"pantalla={Screen.FromControl(Me).Bounds.Width}x{Screen.FromControl(Me).Bounds.Height}")
            Catch
            End Try

        Catch ex As Exception
            ' Se registra un error explícito y se avisa al usuario en la
            ' tira de estado.
            EventLogHelper.LogError("Main_Load: el arranque no se completó", ex,
                                    $"usuario={BDTools._usuarioLogueado}")
            MessageBoxEffects.ShowMessageToolsTrip(LblMensaje, ex.Message, MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    Public Sub CerrarLogin()
        ' No se puede cerrar un DockContent mientras está en estado de
        ' carga: se difiere el cierre con BeginInvoke cuando hay handle.
        Try
            ' The instance is captured before the close is deferred, so the posted call closes
            ' this form even if the default instance is replaced before it runs.
            Dim form = LoginsUser
            If form Is Nothing OrElse form.IsDisposed Then Exit Sub

            ' BeginInvoke throws when the form has no handle, so in that case the login is closed
            ' directly.
            If Not MyBase.IsHandleCreated OrElse MyBase.IsDisposed Then
                Try
                    ' Último recurso: cerrar directamente.
                    If Not form.IsDisposed Then form.Close()
                Catch ex As Exception
                    EventLogHelper.LogError("CerrarLogin (directo)", ex, Nothing)
                End Try
            Else
                BeginInvoke(New MethodInvoker(Sub() form.Close()))
            End If
        Catch ex As Exception
            EventLogHelper.LogError("CerrarLogin: no se pudo diferir", ex, Nothing)
        End Try
    End Sub

    Private Sub MostrarLogin()
        Try
            ' Clearing the default instance makes the next LoginsUser access create a new form, so
            ' each login starts empty.
            My.Forms.LoginsUser = Nothing
        Catch ex As Exception
            EventLogHelper.LogError("MostrarLogin: no se pudo descartar el login previo", ex, Nothing)
        End Try
        ' The user cannot close the login tab. It only goes away through CerrarLogin, which
        ' triggers the rebuild in ContentRemoved.
        LoginsUser.CloseButton = False
        LoginsUser.CloseButtonVisible = False
        LoginsUser.Show(DockPanel, DockState.Document)
    End Sub

    Sub OcultarAreaTrabajo()
        Try
            MainMenu.Visible = False
            MainMenu.Enabled = False
            Try : Me.PerformLayout() : Catch : End Try
            MostrarPortada()
            ' Ends the session before any tool can be opened. Main_Load calls this before the
            ' login, so the menu and avatar start disabled.
            BDTools.SesionAutenticada = False
            BDTools._usuarioLogueado = ""

            ' Limpiar identidad de sesión
            Try : IdentidadSesion.Limpiar() : Catch : End Try
            Try : MenuSecurityHelper.LimpiarCache() : Catch : End Try
            Try : SaltarCredencialesCentral = False : Catch : End Try
            LblTopUser.Text = ""
            LblTopEmpresa.Text = ""
            tsUser.Text = ""
            tsUser.Image = Nothing
            tsUser.Enabled = False
        Catch
        End Try
    End Sub

    Sub MostrarAreaTrabajo()
        ' Ocultar la portada antes de rearmar la interfaz.
        Try
            If _panelPortada IsNot Nothing Then
                _panelPortada.Visible = False
                _panelPortada.SendToBack()
            End If
        Catch
        End Try
        ' Habilitar el avatar y el menú principal según la sesión, y
        ' traer el DockPanel al frente.
        Try
            ' These follow SesionAutenticada, so a work area shown after a failed login keeps the
            ' menu and avatar disabled.
            tsUser.Enabled = BDTools.SesionAutenticada
            MainMenu.Visible = BDTools.SesionAutenticada
            MainMenu.Enabled = BDTools.SesionAutenticada
            If _panelPortada IsNot Nothing Then
                _panelPortada.Visible = False
                _panelPortada.SendToBack()
            End If
            DockPanel.BringToFront()
            Me.PerformLayout()
        Catch
        End Try
    End Sub

    Private Sub AgregarAccesoAlertas()
        ' Inserta el botón de Alertas al inicio de TsTopBar.
        ' Idempotente: se puede llamar en cada login sin duplicar el acceso.
        Try
            If TsTopBar Is Nothing Then Exit Sub
            If TsTopBar.Items.ContainsKey("mnuAlertas") Then Exit Sub

            Dim mnuAlertas As New ToolStripButton With {
                .Name = "mnuAlertas",
                .Text = "🔔 Alertas",
                .DisplayStyle = ToolStripItemDisplayStyle.Text,
                .Font = New Font("Segoe UI Semibold", 9.0!),
                .ForeColor = Color.FromArgb(33, 73, 117),
                .AutoSize = True,
                .ToolTipText = "Panel de alertas y pendientes con SUNAT"
            }
            AddHandler mnuAlertas.Click, AddressOf AbrirPanelAlertas
            TsTopBar.AutoSize = True
            TsTopBar.Items.Insert(0, mnuAlertas)
        Catch ex As Exception
            Try
                EventLogHelper.LogError("Main.AgregarAccesoAlertas", ex, "")
            Catch
            End Try
        End Try
    End Sub

    Private Sub AgregarAccesoCrm()
        Try
            ' Timer periódico: refresca el estado de la Nota sobre cliente
            ' cada 60 s.
            If _timerCrm Is Nothing Then
                _timerCrm = New System.Windows.Forms.Timer() With {.Interval = 60000}
                AddHandler _timerCrm.Tick, Sub(s, ev) ActualizarCrm()
                _timerCrm.Start()
            End If
            ActualizarCrm()
        Catch ex As Exception
            Try : EventLogHelper.LogError("Main.AgregarAccesoCrm", ex, "") : Catch : End Try
        End Try
    End Sub

    Private Sub AgregarAccesoQR()
        Try
            If TsTopBar Is Nothing Then Exit Sub
            If TsTopBar.Items.ContainsKey("mnuQRConectar") Then Exit Sub

            ' El botón QR solo se agrega si hay un servidor activo.
            If Not frmQRAcceso.HayServidorActivo() Then Exit Sub

            Dim mnuQR As New ToolStripButton With {
                .Name = "mnuQRConectar",
                .Text = "▦ QR",
                .DisplayStyle = ToolStripItemDisplayStyle.Text,
                .Font = New Font("Segoe UI Semibold", 9.0!),
                .ForeColor = Color.FromArgb(33, 73, 117),
                .AutoSize = True,
                .ToolTipText = "Códigos QR para instalar y acoplar una tablet"
            }
            AddHandler mnuQR.Click, AddressOf AbrirAccesoMovil
            TsTopBar.AutoSize = True
            ' Both shortcuts are inserted at index 0. Because QR is queued after Alertas on login,
            ' it ends up to the left of Alertas.
            TsTopBar.Items.Insert(0, mnuQR)
        Catch ex As Exception
            Try : EventLogHelper.LogError("Main.AgregarAccesoQR", ex, "") : Catch : End Try
        End Try
    End Sub

    Private Sub AgregarAccesoActualizaciones()
        ' Inserta al inicio del menú del avatar:
        '   - "Actualizar esquema…" abre la herramienta para registrar
        '     scripts SQL ALTER TABLE en la tabla maestra de actualizaciones.
        ' Sólo para el administrador conectado.
        Try
            If tsUser Is Nothing OrElse Not BDTools.SesionAutenticada Then Exit Sub
            ' Role and user name are trimmed and compared without regard to case. The user "admin"
            ' counts as an administrator whatever its role.
            Dim rolActual As String = UCase(Trim(If(Rol, "")))
            Dim esAdmin As Boolean =
                (rolActual = "ADMINISTRADOR" OrElse rolActual = "SUPERADMIN") OrElse
                (LCase(Trim(If(_usuarioLogueado, ""))) = "admin")
            If Not esAdmin Then
                ' Quita los accesos que dejó un administrador en una sesión anterior.
                For Each clave In {"tsmiActualizarEsquema", "tsmiSimuladorAccesos", "tsmiConfigApisExternas", "tsmiOrquestadorEsquema"}
                    tsUser.DropDownItems.RemoveByKey(clave)
                Next
                Exit Sub
            End If

            ' Evita duplicar si ya se inyectó en este render
            If tsUser.DropDownItems.ContainsKey("tsmiActualizarEsquema") Then Exit Sub

            Dim tsmiActualizarEsquema As New ToolStripMenuItem("Actualizar esquema…") With {
                .Name = "tsmiActualizarEsquema"
            }
            AddHandler tsmiActualizarEsquema.Click, AddressOf AbrirActualizarEsquema
            ' The fixed indexes 0 to 3 stay in range because each item is inserted right after the
            ' one before it.
            tsUser.DropDownItems.Insert(0, tsmiActualizarEsquema)

            ' Simulador "ver como usuario": se fija en índice 1 para que
            ' quede justo debajo de "Actualizar esquema…".
            If Not tsUser.DropDownItems.ContainsKey("tsmiSimuladorAccesos") Then
                Dim tsmiSimulador As New ToolStripMenuItem("Simulador de accesos…") With {
                    .Name = "tsmiSimuladorAccesos"
                }
                AddHandler tsmiSimulador.Click, AddressOf AbrirSimuladorAccesos
                tsUser.DropDownItems.Insert(1, tsmiSimulador)
            End If

            ' Configuración de credenciales para webservices externos
            ' — índice 2, debajo del simulador.
            If Not tsUser.DropDownItems.ContainsKey("tsmiConfigApisExternas") Then
                Dim tsmiConfigApis As New ToolStripMenuItem("Configuración de APIs externas…") With {
                    .Name = "tsmiConfigApisExternas"
                }
                AddHandler tsmiConfigApis.Click, AddressOf AbrirConfigApisExternas
                tsUser.DropDownItems.Insert(2, tsmiConfigApis)
            End If

            ' Orquestador central de esquema — índice 3, debajo de la
            ' configuración de APIs.
            If Not tsUser.DropDownItems.ContainsKey("tsmiOrquestadorEsquema") Then
                Dim tsmiOrq As New ToolStripMenuItem("Nivelar base de datos (todo el servidor)…") With {
                    .Name = "tsmiOrquestadorEsquema"
                }
                AddHandler tsmiOrq.Click, AddressOf AbrirOrquestadorEsquema
                tsUser.DropDownItems.Insert(3, tsmiOrq)
            End If
        Catch ex As Exception
            Try : EventLogHelper.LogError("Main.AgregarAccesoActualizaciones", ex, "") : Catch : End Try
        End Try
    End Sub

    Public Sub RefrescarAlertasDesdeSync()
        ' Punto único para que el SincronizadorEsquema pida que se recargue el
        ' panel de alertas cuando un pendiente cambió. Si el panel no está
        ' abierto, no hace falta refrescar.
        Try
            ' This may be called from outside the UI thread, which is why the panel is refreshed
            ' through BeginInvoke when required.
            If DockPanel Is Nothing Then Exit Sub
            For Each content As IDockContent In DockPanel.Contents
                If TypeOf content Is PanelAlertas Then
                    Dim panel = CType(content, PanelAlertas)
                    ' Only the first alerts panel found is handled. A disposed one ends the
                    ' refresh without trying others.
                    If panel.IsDisposed Then Exit Sub
                    If panel.InvokeRequired Then
                        panel.BeginInvoke(New MethodInvoker(AddressOf panel.CargarAlertas))
                    Else
                        panel.CargarAlertas()
                    End If
                    Exit Sub
                End If
            Next
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Abre el panel de alertas, evitando duplicados.
    ''' La preferencia se guarda por usuario en la tabla tbl_controlaccess
    ''' bajo la fila con id='PANEL_ALERTAS':
    '''   -1  = nunca se ha preguntado todavía (default)
    '''    0  = el usuario marcó "no abrir" la próxima vez
    '''   >0  = código DockState (10 = acoplado a la derecha, 8 = izquierda, etc.)
    ''' Si <paramref name="forzar"/> es True (acceso manual desde el menú),
    ''' ignora la preferencia y abre el panel acoplado a la derecha.
    ''' </summary>
    Public Sub MostrarPanelAlertas(Optional ByVal forzar As Boolean = False)
        Try
            If Not BDTools.SesionAutenticada Then Exit Sub

            ' -1 (never asked) still opens the panel; only 0 stops it. A forced open also saves
            ' DockRight, which overwrites an earlier 0.
            Dim pref As Integer = LeerPrefAlertas(BDTools._usuarioLogueado)
            If forzar Then
                ' Acceso manual: se fuerza el panel acoplado a la derecha.
                pref = CInt(WeifenLuo.WinFormsUI.Docking.DockState.DockRight)
                GuardarPrefAlertas(BDTools._usuarioLogueado, pref)
            ElseIf pref = 0 Then
                ' El usuario pidió que no se abra automáticamente
                Exit Sub
            End If

            ' ¿Ya está abierto? reutilizarlo en vez de duplicarlo.
            For Each content As IDockContent In DockPanel.Contents
                If TypeOf content Is PanelAlertas Then
                    Dim existente = CType(content, PanelAlertas)
                    ' Asegurar ancho y refrescar antes de activar.
                    AsegurarAnchoPanelAlertas()
                    ' An existing panel is reused and reloaded, so repeated menu clicks never
                    ' create a second one.
                    existente.Activate()
                    existente.CargarAlertas()
                    Exit Sub
                End If
            Next

            ' Se muestra acoplado a la derecha y luego se aplica el
            ' DockState preferido si es otro.
            Dim f = New PanelAlertas()
            f.Show(DockPanel, WeifenLuo.WinFormsUI.Docking.DockState.DockRight)
            ' The panel was just shown with DockRight, which the shown code treats as 10, so only
            ' the other states from 1 to 11 are applied here. A stored -1 falls through this check
            ' and keeps the right-hand dock.
            If pref >= 1 AndAlso pref <= 11 AndAlso pref <> 10 Then
                Try : f.DockState = CType(pref, WeifenLuo.WinFormsUI.Docking.DockState) : Catch : End Try
            End If
            AsegurarAnchoPanelAlertas()
        Catch ex As Exception
            Try : EventLogHelper.LogError("Main.MostrarPanelAlertas", ex, $"usuario={BDTools._usuarioLogueado}") : Catch : End Try
        End Try
    End Sub

    Private Sub AsegurarAnchoPanelAlertas()
        ' El panel de alertas necesita ~348 px de ancho para que la fila
        ' se lea bien. Se ensancha el lado derecho del DockPanel si está
        ' por debajo del mínimo, sin pisar un ancho mayor.
        Try
            If DockPanel Is Nothing OrElse DockPanel.Width <= 0 Then Exit Sub
            Dim minW As Integer = 348
            ' Cap a 40% del ancho del DockPanel, para que en monitores
            ' pequeños no se coma el canvas de trabajo.
            Dim maxPorcentaje As Integer = CInt(DockPanel.Width * 0.4)
            If maxPorcentaje > 0 AndAlso minW > maxPorcentaje Then minW = maxPorcentaje
            If DockPanel.DockRightPortion < 1 Then
                If DockPanel.DockRightPortion * DockPanel.Width < minW Then DockPanel.DockRightPortion = minW / DockPanel.Width
            ElseIf DockPanel.DockRightPortion < minW Then
                DockPanel.DockRightPortion = minW
            End If
        Catch
        End Try
    End Sub

    Public Function LeerPrefAlertas(usuario As String) As Integer
        ' Lee el estado guardado. Retorna -1 si nunca se ha preguntado.
        Try
            ' Backslashes and single quotes are doubled to fit the MySQL string literal. The user
            ' is not trimmed here, but it is trimmed when the value is saved.
            Dim u As String = If(usuario, "").Replace("\", "\\").Replace("'", "''")
            Dim v As String = BuscarDato("select Permiso from tbl_controlaccess where id='PANEL_ALERTAS' and id_user='" & u & "'", 0)
            If v Is Nothing OrElse v.Trim.Length = 0 Then Return -1
            ' Val returns 0 for text that does not start with a number, so a non-numeric value is
            ' read as "do not open". Any exception yields -1 instead.
            Return CInt(Val(v))
        Catch
            Return -1
        End Try
    End Function

    Public Sub GuardarPrefAlertas(usuario As String, valor As Integer)
        Try
            Dim u As String = If(usuario, "").Trim
            ' An empty or blank user saves nothing, so the preference stays at -1 for that
            ' session.
            If u.Length = 0 Then Exit Sub
            Dim uSql As String = u.Replace("\", "\\").Replace("'", "''")
            ' With no unique key covering (id, id_user), MySQL never takes the UPDATE branch and
            ' each save adds another row.
            UpdateRegistrosS("INSERT INTO tbl_controlaccess (id,id_user,Permiso) " &
                             "VALUES ('PANEL_ALERTAS','" & uSql & "'," & valor & ") " &
                             "ON DUPLICATE KEY UPDATE Permiso=" & valor)
        Catch ex As Exception
            Try : EventLogHelper.LogError("Main.GuardarPrefAlertas", ex, $"usuario={usuario}") : Catch : End Try
        End Try
    End Sub

    Private Function PrepararMarcaDeAgua(ruta As String) As Drawing.Image
        ' Carga el PNG desde disco (sin agarrar file lock), lo convierte
        ' a Bitmap 32bpp ARGB con alpha preservado, y le aplica opacidad
        ' al 35% vía ColorMatrix.Matrix33 para que sirva como marca de
        ' agua de fondo del área de trabajo.
        Dim bmpSrc As Bitmap = Nothing
        Try
            ' Image.FromFile keeps the file locked until the image is disposed. Copying into a new
            ' Bitmap and disposing the original releases the lock.
            Dim tieneAlfa As Boolean = False
            Using img = Image.FromFile(ruta)
                tieneAlfa = Image.IsAlphaPixelFormat(img.PixelFormat)
                bmpSrc = New Bitmap(img)
            End Using
            If Not tieneAlfa Then
                ' Images without alpha take the colour of the top-left pixel as the transparent
                ' colour.
                bmpSrc.MakeTransparent(bmpSrc.GetPixel(0, 0))
            End If
            Dim result As Bitmap = New Bitmap(bmpSrc.Width, bmpSrc.Height, Imaging.PixelFormat.Format32bppArgb)
            Using g As Graphics = Graphics.FromImage(result)
                g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                ' Matrix33 scales the alpha channel: a fully opaque pixel (255) is drawn with
                ' alpha about 89.
                Dim cm As New Imaging.ColorMatrix() With {.Matrix33 = 0.35F}
                Using attrs As New Imaging.ImageAttributes()
                    attrs.SetColorMatrix(cm, Imaging.ColorMatrixFlag.Default, Imaging.ColorAdjustType.Bitmap)
                    g.DrawImage(bmpSrc,
                                New Rectangle(0, 0, bmpSrc.Width, bmpSrc.Height),
                                0, 0, bmpSrc.Width, bmpSrc.Height,
                                GraphicsUnit.Pixel, attrs)
                End Using
            End Using
            Return result
        Catch ex As Exception
            EventLogHelper.LogError("Main.PrepararMarcaDeAgua", ex, $"ruta={ruta}")
            ' If the fading step fails, the unfaded copy is returned. If loading fails, this
            ' returns Nothing and the PictureBox shows no image.
            Return bmpSrc
        End Try
    End Function

    Private Sub MostrarPortada()
        ' El panel se crea una sola vez y se reutiliza entre login/
        ' logout cambiando bounds + Visible. Se ancla por los cuatro
        ' lados para que WinForms lo ajuste cuando se redimensiona el form.
        If _panelPortada Is Nothing Then
            _panelPortada = New Panel With {
                .Dock = DockStyle.None,
                .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right,
                .BackColor = DockPanel.DockBackColor,   ' que se confunda con el DockPanel
                .Visible = False
            }

            ' Logo del sistema: se agrega UNA vez al panel. Se prepara a
            ' 35% de opacidad preservando la transparencia PNG. Cuando el
            ' panel se redimensiona, se re-centra el logo.
            Try
                Dim dirLogos As String = Path.Combine(My.Application.Info.DirectoryPath, "Logos")
                ' The names are tried in this order and the first file found wins.
                Dim nombresLogo() As String = {"nano_isotipo.png", "logonano.png", "logog.png"}
                Dim pathLogo As String = ""
                For Each nombre In nombresLogo
                    Dim p As String = Path.Combine(dirLogos, nombre)
                    If File.Exists(p) Then pathLogo = p : Exit For
                Next
                If pathLogo <> "" Then
                    ' El isotipo cuadrado usa un tamaño de 190x190; los
                    ' demás logos, 260x130.
                    Dim anchoLogoHost As Integer = If(pathLogo.EndsWith("nano_isotipo.png", StringComparison.OrdinalIgnoreCase), 190, 260)
                    Dim altoLogoHost As Integer = If(pathLogo.EndsWith("nano_isotipo.png", StringComparison.OrdinalIgnoreCase), 190, 130)
                    Dim imgPre = PrepararMarcaDeAgua(pathLogo)
                    Dim picLogo As New PictureBox With {
                        .Image = imgPre,
                        .SizeMode = PictureBoxSizeMode.Zoom,
                        .Size = New Size(anchoLogoHost, altoLogoHost),
                        .BackColor = Color.Transparent,
                        .Anchor = AnchorStyles.None  ' centrado manual en Resize
                    }
                    _panelPortada.Controls.Add(picLogo)
                    ' The handler captures this PictureBox. Setting Bounds below fires Resize
                    ' whenever the size changes, and that centers the logo.
                    AddHandler _panelPortada.Resize, Sub(s, ev)
                                                         picLogo.Left = (_panelPortada.Width - picLogo.Width) \ 2
                                                         picLogo.Top = (_panelPortada.Height - picLogo.Height) \ 2
                                                     End Sub
                End If
            Catch
            End Try

            Me.Controls.Add(_panelPortada)
        End If

        ' Reassigned on every call so the cover keeps matching the DockPanel's current back
        ' colour.
        _panelPortada.BackColor = DockPanel.DockBackColor

        ' Área libre del formulario: por debajo de la barra superior y
        ' por encima de la barra de estado.
        Dim topOff As Integer = If(PnlTopBar IsNot Nothing AndAlso PnlTopBar.Visible, PnlTopBar.Height, 0)
        Dim bottomOff As Integer = If(QsbStatusBar IsNot Nothing AndAlso QsbStatusBar.Visible, QsbStatusBar.Height, 0)
        ' Example: a 620 px client area, a 40 px top bar and a 22 px status bar give a 558 px
        ' cover. Math.Max keeps the height at 0 when the client area is smaller than both bars.
        _panelPortada.Bounds = New Rectangle(0, topOff,
                                             Me.ClientSize.Width,
                                             Math.Max(0, Me.ClientSize.Height - topOff - bottomOff))
        _panelPortada.Visible = True
        _panelPortada.BringToFront()
    End Sub

    Public Sub RefrescarTopBar()
        LblTopUser.Text = _usuarioLogueado
        LblTopEmpresa.Text = FacturaTransferenciaGratuitaCompleta.NomEmpresa
        ' Nombre y avatar del usuario logueado en el botón del TsTopBar.
        tsUser.Text = _usuarioLogueado
        DibujarAvatar(_usuarioLogueado)
        ' "Cambiar contraseña" se oculta en estaciones de cocina y cuando
        ' el usuario no tiene permiso para modificarla.
        tsmiCambiarPass.Visible = EstacionCocina = 0 AndAlso MenuSecurityHelper.PuedeModificarPassword(Nothing)
        AsegurarMenuCambiarEmpresa()
    End Sub

End Class
