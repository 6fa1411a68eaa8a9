' Runs the session and security side of the main window: the top bar widgets, the user menu,
' logout and company switching, menu gating by permission, and mailing of pending files.
' AsegurarMenuCambiarEmpresa is the entry point that builds the user-menu items and connection
' label once, refreshes their visibility, and starts the print queue, API server and inactivity
' lock. Logout, company switch and inactivity share CerrarVentanasAbiertas and OcultarAreaTrabajo
' before MostrarLogin. AplicarSeguridadMenus reads BDTools.SesionAutenticada and PermisosHelper to
' decide which menu items stay visible, recursing through GatearItemMenu.
Imports MetroFramework
Imports MaterialSkin
Imports WeifenLuo.WinFormsUI.Docking
Imports MySql.Data.MySqlClient
Imports System.IO
Imports System.Security
Imports System.Net.Mail
Imports Qios.DevSuite.Components
Imports System.Web
Imports System.Security.Cryptography
Imports System.Text
Imports System.Windows.Forms.DataVisualization.Charting
Imports HtmlAgilityPack
Partial Public Class Main
    Inherits DockContent

    ' ========= Barra superior minimalista (topbar) =========

    ' --- Cambiar de empresa (login unificado) ---

    Private Sub AsegurarMenuCambiarEmpresa()
        ' The item is created and inserted only on the first call; later calls skip to the refresh
        ' steps below. It goes just before the logout item, or at the end when IndexOf returns -1
        ' because the logout item is not in the dropdown.
        If tsmiCambiarEmpresa Is Nothing Then
            tsmiCambiarEmpresa = New ToolStripMenuItem("Cambiar empresa")
            tsmiCambiarEmpresa.Image = IconoDibujado("mnu_cambiar_empresa.png", 24)
            AddHandler tsmiCambiarEmpresa.Click, AddressOf CambiarEmpresa_Click
            Dim idx As Integer = tsUser.DropDownItems.IndexOf(tsmiCerrarSesion)
            If idx < 0 Then idx = tsUser.DropDownItems.Count
            tsUser.DropDownItems.Insert(idx, tsmiCambiarEmpresa)
        End If
        ' Visibility is recomputed on every call, so a change in the central access cache shows up
        ' the next time this runs.
        tsmiCambiarEmpresa.Visible = PuedeCambiarDeEmpresa()
        ' The link must be placed before the connection label, because AsegurarIndicadorConexion
        ' positions itself after the link when the link is visible.
        AsegurarEnlaceCambiarEmpresa()
        AsegurarIndicadorConexion()
        AsegurarMenuBloquear()
        ' Each background service is started in its own Try, so a failure in one does not stop the
        ' others or undo the menu setup.
        Try
            ColaImpresionWorker.Iniciar()
        Catch ex As Exception
        End Try
        Try
            ApiServer.Iniciar()
        Catch ex As Exception
        End Try
        Try
            InactividadBloqueo.Iniciar()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Repeated calls are harmless: the loop returns as soon as it finds an item named
    ''' "tsmiBloquearAhora". That name is assigned below, which is what lets this check find the
    ''' item on later calls.
    ''' </summary>
    Private Sub AsegurarMenuBloquear()
        Dim mnuBloquear As ToolStripMenuItem
        Dim idx As Integer
        For Each item As ToolStripItem In tsUser.DropDownItems
            If TypeOf item Is ToolStripMenuItem AndAlso item.Name = "tsmiBloquearAhora" Then Return
        Next
        mnuBloquear = New ToolStripMenuItem("Bloquear ahora") With {.Name = "tsmiBloquearAhora"}
        mnuBloquear.Image = IconoDibujado("mnu_bloquear.png", 24)
        ' The handler locks the session directly through InactividadBloqueo, with no confirmation
        ' prompt.
        AddHandler mnuBloquear.Click, Sub() InactividadBloqueo.BloquearAhora()
        idx = tsUser.DropDownItems.IndexOf(tsmiCerrarSesion)
        If idx < 0 Then idx = tsUser.DropDownItems.Count
        tsUser.DropDownItems.Insert(idx, mnuBloquear)
    End Sub

    ''' <summary>
    ''' Shows "server · database" of the current MySQL connection next to the company name. It turns
    ''' red and bold when the id stored in tbl_empresa differs from the session's RUC.
    ''' </summary>
    Private Sub AsegurarIndicadorConexion()
        Try
            If _lblTopConexion Is Nothing Then
                _lblTopConexion = New Label With {
                    .AutoSize = True,
                    .Font = New Font("Segoe UI", 8.0F),
                    .ForeColor = Color.FromArgb(120, 130, 140),
                    .BackColor = Color.Transparent
                }
                PnlTopBar.Controls.Add(_lblTopConexion)
                _lblTopConexion.BringToFront()
            End If
            Dim servidor As String = ""
            Dim baseDatos As String = ""
            ' Reading the connection is isolated, so a failure leaves both values empty and the
            ' label is simply blanked below.
            Try
                If BDTools.cnMySQL IsNot Nothing Then
                    servidor = BDTools.cnMySQL.DataSource
                    baseDatos = BDTools.cnMySQL.Database
                End If
            Catch ex As Exception
            End Try
            ' With no connection data the label is cleared, and its position is left unchanged.
            If servidor.Length = 0 AndAlso baseDatos.Length = 0 Then
                _lblTopConexion.Text = ""
                Return
            End If
            _lblTopConexion.Text = String.Format("{0} · {1}", servidor, baseDatos)
            Dim rucBD As String = ""
            Try
                ' Column 0 of the first tbl_empresa row is taken as the database's RUC. A failed
                ' query leaves it empty, and an empty value disables the mismatch warning.
                rucBD = Conexion.BuscarDato("SELECT id FROM tbl_empresa LIMIT 1", 0).Trim()
            Catch ex As Exception
            End Try
            ' A mismatch is flagged only when both sides are non-empty. The session value is
            ' trimmed and the comparison ignores case, so "20123" against " 20123 " counts as
            ' equal.
            Dim rucDistinto As Boolean = rucBD.Length > 0 AndAlso Declaraciones.RucdeEmpresa IsNot Nothing AndAlso Declaraciones.RucdeEmpresa.Trim().Length > 0 AndAlso Not String.Equals(rucBD, Declaraciones.RucdeEmpresa.Trim(), StringComparison.OrdinalIgnoreCase)
            Dim posX As Integer
            ' The else branch restores the gray regular style, because an earlier call may have
            ' left the label red and bold.
            If rucDistinto Then
                _lblTopConexion.Text &= String.Format("  ·  ¡RUC {0}!", rucBD)
                _lblTopConexion.ForeColor = Color.FromArgb(192, 57, 43)
                _lblTopConexion.Font = New Font("Segoe UI", 8.0F, FontStyle.Bold)
            Else
                _lblTopConexion.ForeColor = Color.FromArgb(120, 130, 140)
                _lblTopConexion.Font = New Font("Segoe UI", 8.0F)
            End If
            ' For example, with LblTopEmpresa at Left 10 and Width 200 the label starts at X 218.
            ' If the "cambiar" link is visible at Left 218 with Width 40, the label moves to
            ' 218+40+14 = 272.
            posX = LblTopEmpresa.Left + LblTopEmpresa.Width + 8
            If _lnkCambiarEmpresa IsNot Nothing AndAlso _lnkCambiarEmpresa.Visible Then posX = _lnkCambiarEmpresa.Left + _lnkCambiarEmpresa.Width + 14
            _lblTopConexion.Location = New Point(posX, LblTopEmpresa.Top)
        Catch ex As Exception
            EventLogHelper.LogError("Main: no se pudo pintar el indicador de conexión", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Kitchen stations (EstacionCocina &gt; 0) can never switch. Any other station needs central
    ''' login active and more than one row in AccesosCentralCache; with exactly one row, switching
    ''' stays hidden.
    ''' </summary>
    Private Function PuedeCambiarDeEmpresa() As Boolean
        If BDTools.EstacionCocina > 0 Then
            Return False
        Else
            Return Declaraciones.LoginCentralActivo AndAlso Declaraciones.AccesosCentralCache IsNot Nothing AndAlso Declaraciones.AccesosCentralCache.Rows.Count > 1
        End If
    End Function

    ''' <summary>
    ''' The link is created once and routes its click to the same handler as the menu item, passing
    ''' EventArgs.Empty.
    ''' </summary>
    Private Sub AsegurarEnlaceCambiarEmpresa()
        If _lnkCambiarEmpresa Is Nothing Then
            _lnkCambiarEmpresa = New LinkLabel With {
                .Text = "cambiar",
                .AutoSize = True,
                .Font = New Font("Segoe UI", 8.0F),
                .LinkColor = Color.FromArgb(0, 102, 204),
                .ActiveLinkColor = Color.FromArgb(0, 70, 140),
                .LinkBehavior = LinkBehavior.HoverUnderline,
                .Cursor = Cursors.Hand
            }
            AddHandler _lnkCambiarEmpresa.LinkClicked, Sub(s As Object, ev As LinkLabelLinkClickedEventArgs)
                                                           CambiarEmpresa_Click(s, EventArgs.Empty)
                                                       End Sub
            PnlTopBar.Controls.Add(_lnkCambiarEmpresa)
            _lnkCambiarEmpresa.BringToFront()
        End If
        _lnkCambiarEmpresa.Visible = PuedeCambiarDeEmpresa()
        ' The link is positioned only while visible; a hidden link keeps its old location.
        If Not _lnkCambiarEmpresa.Visible Then Return
        _lnkCambiarEmpresa.Location = New Point(LblTopEmpresa.Left + LblTopEmpresa.Width + 8, LblTopEmpresa.Top)
    End Sub

    ''' <summary>
    ''' SaltarCredencialesCentral is set before MostrarLogin so the login screen sees it. Plain
    ''' logout below goes through the same close and hide steps without setting this flag.
    ''' </summary>
    Private Sub CambiarEmpresa_Click(sender As Object, e As EventArgs)
        If MessageBox.Show("¿Desea cambiar de empresa? Se cerrarán las ventanas abiertas.", "Cambiar empresa", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            CerrarVentanasAbiertas()
            OcultarAreaTrabajo()
            Declaraciones.SaltarCredencialesCentral = True
            MostrarLogin()
        End If
    End Sub

    ''' <summary>
    ''' Closes windows in three passes: docked contents, MDI children, then any other open form.
    ''' Each close has its own Try, so one failing form does not stop the rest.
    ''' </summary>
    Private Sub CerrarVentanasAbiertas()
        Try
            ' Docked forms are copied into a list first, because closing a form removes it from
            ' DockPanel.Contents while that collection is being enumerated.
            Dim acoplados As New List(Of Form)()
            For Each contenido As IDockContent In DockPanel.Contents
                Dim frmAcoplado As Form = TryCast(contenido, Form)
                If frmAcoplado IsNot Nothing Then acoplados.Add(frmAcoplado)
            Next
            For Each frm As Form In acoplados
                Try
                    frm.Close()
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
        End Try

        Try
            For Each hijo As Form In Me.MdiChildren
                Try
                    hijo.Close()
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
        End Try

        Try
            ' Application.OpenForms also shrinks as forms close, so the forms to close are
            ' collected before any is closed.
            Dim aCerrar As New List(Of Form)()
            For Each abierto As Form In Application.OpenForms
                If abierto Is Nothing OrElse abierto Is Me Then Continue For
                Dim nombreTipo As String = abierto.GetType().Name.ToLowerInvariant()
                ' Forms are spared by a lowercase substring match on their type name. For example,
                ' a type named FrmLoginCentral becomes "frmlogincentral", contains "login", and
                ' stays open; the main form itself is also skipped.
                If nombreTipo.Contains("login") OrElse nombreTipo.Contains("bloqueo") OrElse nombreTipo.Contains("cargando") OrElse nombreTipo.Contains("splash") Then Continue For
                aCerrar.Add(abierto)
            Next
            For Each frmCerrar As Form In aCerrar
                Try
                    ' Hiding first keeps the form off screen even if its closing handler cancels
                    ' the Close.
                    frmCerrar.Hide()
                    frmCerrar.Close()
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Draws a 36×36 circle holding the uppercased first letter of the name, or "U" for an empty
    ''' name.
    ''' </summary>
    Private Sub DibujarAvatar(nombre As String)
        Dim inicial As String = If(nombre.Length > 0, nombre.Substring(0, 1).ToUpper(), "U")
        Dim bmp As New Bitmap(36, 36)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
            ' The ellipse spans 0–35 so its edge stays inside the 36-pixel bitmap.
            g.FillEllipse(Brushes.SteelBlue, 0, 0, 35, 35)
            Using fuente As New Font("Segoe UI", 14.0F, FontStyle.Bold)
                Using formato As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
                    g.DrawString(inicial, fuente, Brushes.White, New RectangleF(0.0F, 0.0F, 36.0F, 36.0F), formato)
                End Using
            End Using
        End Using
        ' The previous avatar is disposed only after the PictureBox points at the new bitmap, so
        ' the control never holds a disposed image.
        Dim anterior As Image = PicAvatar.Image
        PicAvatar.Image = bmp
        If anterior IsNot Nothing Then anterior.Dispose()
    End Sub

    Private Sub tsmiCambiarPass_Click(sender As Object, e As EventArgs) Handles tsmiCambiarPass.Click
        ' Both account actions do nothing when no session is authenticated.
        If Not BDTools.SesionAutenticada Then Return
        Dim frm As New CambiarPassword()
        frm.ShowDialog(Me)
    End Sub

    Private Sub tsmiCrearPin_Click(sender As Object, e As EventArgs) Handles tsmiCrearPin.Click
        If Not BDTools.SesionAutenticada Then Return
        ' The display name falls back to the user id twice: in SQL through IFNULL on Nombres, and
        ' in code when the query returns nothing. A null logged-in user is escaped as an empty
        ' string.
        Dim nombre As String = Conexion.BuscarDato("SELECT IFNULL(Nombres, id) FROM tbl_usuarios WHERE id = '" & MySqlHelper.EscapeString(If(BDTools._usuarioLogueado, "")) & "'", 0)
        If String.IsNullOrEmpty(nombre) Then nombre = BDTools._usuarioLogueado
        Using frm As New frmAsignarPin(BDTools._usuarioLogueado, nombre)
            frm.ShowDialog(Me)
        End Using
    End Sub

    Private Sub tsmiCerrarSesion_Click(sender As Object, e As EventArgs) Handles tsmiCerrarSesion.Click
        If MessageBox.Show("¿Desea cerrar la sesión actual?", "Cerrar sesión", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            CerrarVentanasAbiertas()
            OcultarAreaTrabajo()
            MostrarLogin()
        End If
    End Sub

    ''' <summary>
    ''' Unlike the interactive logout, this also clears IdentidadSesion. With abrirLogin set to
    ''' False the caller gets the windows closed without the login screen. Errors are logged and not
    ''' rethrown.
    ''' </summary>
    Public Sub CerrarSesionPorInactividad(Optional abrirLogin As Boolean = True)
        Try
            CerrarVentanasAbiertas()
            OcultarAreaTrabajo()
            Try
                IdentidadSesion.Limpiar()
            Catch ex As Exception
            End Try
            If abrirLogin Then MostrarLogin()
        Catch ex As Exception
            EventLogHelper.LogError("Main.CerrarSesionPorInactividad", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Public entry point that opens the login and logs any failure instead of propagating it.
    ''' </summary>
    Public Sub AbrirLoginEstandar()
        Try
            MostrarLogin()
        Catch ex As Exception
            EventLogHelper.LogError("Main.AbrirLoginEstandar", ex, Nothing)
        End Try
    End Sub

    Private Sub ActualizarConexion()
        Dim destino As String = If(String.IsNullOrWhiteSpace(Declaraciones.PingState), "www.google.com", Declaraciones.PingState)
        Dim hayInternet As Boolean = BDTools.IsDestinationReachable(destino)
        If hayInternet Then
            LblConexion.Text = "● Internet"
            LblConexion.ForeColor = Color.LimeGreen
        Else
            LblConexion.Text = "● Sin internet"
            LblConexion.ForeColor = Color.Tomato
        End If
    End Sub

    ''' <summary>
    ''' Besides refreshing the internet indicator, each tick recovers from a cover panel left
    ''' visible after login: when the session is authenticated and the panel still shows, it logs
    ''' that and reveals the work area.
    ''' </summary>
    Private Sub TimerPing_Tick(sender As Object, e As EventArgs) Handles TimerPing.Tick
        ActualizarConexion()
        Try
            If BDTools.SesionAutenticada AndAlso _panelPortada IsNot Nothing AndAlso _panelPortada.Visible Then
                EventLogHelper.LogInfo("Main: la portada seguía visible con la sesión activa; se destapa el área de trabajo", "")
                MostrarAreaTrabajo()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Each top-level menu and its whole submenu tree get one color; the configuration submenus for
    ''' logistics and finance reuse the colors of those areas.
    ''' </summary>
    Private Sub AplicarColorMenus()
        ColorearMenu(mnuVentasERP, Color.FromArgb(0, 102, 204))
        ColorearMenu(MnuLogistica, Color.FromArgb(16, 130, 55))
        ColorearMenu(mnuFinanzas, Color.FromArgb(200, 75, 10))
        ColorearMenu(MnuMain, Color.FromArgb(120, 20, 145))
        ColorearMenu(mnuConfiguracion, Color.FromArgb(70, 85, 105))
        ColorearMenu(mnuCfgLogistica, Color.FromArgb(16, 130, 55))
        ColorearMenu(mnuCfgFinanzas, Color.FromArgb(200, 75, 10))
    End Sub

    ''' <summary>
    ''' Recurses through submenus; separators and other non-menu items keep their color.
    ''' </summary>
    Private Sub ColorearMenu(item As ToolStripMenuItem, color As Color)
        item.ForeColor = color
        For Each hijo As ToolStripItem In item.DropDownItems
            If TypeOf hijo Is ToolStripMenuItem Then ColorearMenu(DirectCast(hijo, ToolStripMenuItem), color)
        Next
    End Sub

    ''' <summary>
    ''' Has three outcomes: no authenticated session hides every item; a super user, or a database
    ''' with no access configuration, shows every item; otherwise each item is gated by permission.
    ''' The blanket cases set Available, while the gating sets Visible.
    ''' </summary>
    Private Sub AplicarSeguridadMenus()
        Try
            If Not BDTools.SesionAutenticada Then
                FijarVisibilidadMenu(MainMenu.Items, False)
                Try
                    EventLogHelper.LogInfo("Menu oculto: sesion NO autenticada", String.Format("usuario={0}", BDTools._usuarioLogueado))
                Catch ex As Exception
                End Try
                Return
            End If
            Dim esSuper As Boolean = PermisosHelper.EsSuperUsuario()
            Dim tieneConfig As Boolean = PermisosHelper.TieneConfiguracionDeAccesos()
            Try
                EventLogHelper.LogInfo("AplicarSeguridadMenus: decision", String.Format("usuario={0} super={1} tieneConfig={2} ", BDTools._usuarioLogueado, esSuper, tieneConfig) & String.Format("estacionCocina={0} itemsRaiz={1} ", BDTools.EstacionCocina, MainMenu.Items.Count) & String.Format("menuVisible={0} bd={1}", MainMenu.Visible, Declaraciones.BDNom))
            Catch ex As Exception
            End Try
            ' When no access configuration exists at all, everything is shown rather than nothing.
            If esSuper OrElse Not tieneConfig Then
                FijarVisibilidadMenu(MainMenu.Items, True)
                Try
                    EventLogHelper.LogInfo("AplicarSeguridadMenus: acceso total", String.Format("visibles={0} ", ContarVisibles(MainMenu.Items)) & DetalleArbol())
                Catch ex As Exception
                End Try
                Return
            End If
            ' Each root item is gated recursively. A root with no permitted descendants ends up
            ' hidden.
            For Each raiz As ToolStripItem In MainMenu.Items
                GatearItemMenu(raiz)
            Next
            Try
                ' Logs one "name[vis=…, hijos=…]" entry per root, where hijos counts visible
                ' direct children only.
                Dim sb As New StringBuilder()
                For Each item As ToolStripItem In MainMenu.Items
                    Dim mi As ToolStripMenuItem = TryCast(item, ToolStripMenuItem)
                    Dim hijos As Integer = If(mi Is Nothing, 0, ContarVisibles(mi.DropDownItems))
                    sb.Append(String.Format("{0}[vis={1} hijos={2}] ", item.Name, item.Visible, hijos))
                Next
                EventLogHelper.LogInfo("AplicarSeguridadMenus: resultado", sb.ToString())
            Catch ex As Exception
            End Try
        Catch ex As Exception
            ' If anything fails during gating, the whole menu is hidden instead of being
            ' left half hidden.
            EventLogHelper.LogError("AplicarSeguridadMenus", ex, Nothing)
            Try
                FijarVisibilidadMenu(MainMenu.Items, False)
            Catch ex2 As Exception
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Builds a diagnostic line such as "mnuVentasERP(av=True,hijos=3/5) ", counting direct
    ''' children that are Available. Any error message is appended to the text instead of thrown.
    ''' </summary>
    Private Function DetalleArbol() As String
        Dim sb As New StringBuilder()
        Try
            For Each item As ToolStripItem In MainMenu.Items
                Dim mi As ToolStripMenuItem = TryCast(item, ToolStripMenuItem)
                If mi Is Nothing Then Continue For
                Dim total As Integer = 0
                Dim disponibles As Integer = 0
                If mi.HasDropDownItems Then
                    total = mi.DropDownItems.Count
                    For Each hijo As ToolStripItem In mi.DropDownItems
                        If hijo.Available Then disponibles += 1
                    Next
                End If
                sb.Append(String.Format("{0}(av={1},hijos={2}/{3}) ", item.Name, item.Available, disponibles, total))
            Next
        Catch ex As Exception
            sb.Append("error:" & ex.Message)
        End Try
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Counts Visible items one level deep only; an exception returns the count reached so far.
    ''' </summary>
    Private Function ContarVisibles(items As ToolStripItemCollection) As Integer
        Dim cuenta As Integer = 0
        Try
            For Each item As ToolStripItem In items
                If item.Visible Then cuenta += 1
            Next
        Catch ex As Exception
        End Try
        Return cuenta
    End Function

    ''' <summary>
    ''' Sets Available on every item at every depth, separators included.
    ''' </summary>
    Private Sub FijarVisibilidadMenu(items As ToolStripItemCollection, visible As Boolean)
        For Each item As ToolStripItem In items
            item.Available = visible
            Dim mi As ToolStripMenuItem = TryCast(item, ToolStripMenuItem)
            If mi IsNot Nothing AndAlso mi.DropDownItems.Count > 0 Then FijarVisibilidadMenu(mi.DropDownItems, visible)
        Next
    End Sub

    ''' <summary>
    ''' Returns whether the item ended up visible. Non-menu items return False and are left
    ''' untouched. A parent is visible when any child is visible. A leaf is visible when listed in
    ''' MODULOS_LIBRES, or otherwise when PermisosHelper.PuedeVer allows its Name.
    ''' </summary>
    Private Function GatearItemMenu(it As ToolStripItem) As Boolean
        Dim mi As ToolStripMenuItem = TryCast(it, ToolStripMenuItem)
        If mi Is Nothing Then
            Return False
        ElseIf mi.HasDropDownItems Then
            Dim algunoVisible As Boolean = False
            Dim resultado As New Dictionary(Of ToolStripItem, Boolean)()
            For Each hijo As ToolStripItem In mi.DropDownItems
                ' Separators are recorded as False, so they never make a parent visible on their
                ' own.
                If TypeOf hijo Is ToolStripSeparator Then
                    resultado(hijo) = False
                Else
                    Dim puedeVerHijo As Boolean = GatearItemMenu(hijo)
                    resultado(hijo) = puedeVerHijo
                    If puedeVerHijo Then algunoVisible = True
                End If
            Next
            ' A separator is shown only when a visible item came before it since the previous
            ' separator, and a trailing separator is hidden. For example, with [A visible, sep1, B
            ' hidden, sep2, C visible, sep3], only sep1 stays, giving A | C.
            Dim hayVisibleAntes As Boolean = False
            Dim ultimoSeparador As ToolStripSeparator = Nothing
            For Each hijo As ToolStripItem In mi.DropDownItems
                Dim sep As ToolStripSeparator = TryCast(hijo, ToolStripSeparator)
                If sep IsNot Nothing Then
                    If hayVisibleAntes Then
                        sep.Visible = True
                        ultimoSeparador = sep
                    Else
                        sep.Visible = False
                    End If
                    hayVisibleAntes = False
                ElseIf resultado(hijo) Then
                    hayVisibleAntes = True
                    ultimoSeparador = Nothing
                End If
            Next
            If ultimoSeparador IsNot Nothing Then ultimoSeparador.Visible = False
            mi.Visible = algunoVisible
            Return algunoVisible
        Else
            If MODULOS_LIBRES.Contains(mi.Name) Then
                mi.Visible = True
                Return True
            Else
                Dim puede As Boolean = PermisosHelper.PuedeVer(mi.Name)
                mi.Visible = puede
                Return puede
            End If
        End If
    End Function

    ''' <summary>
    ''' Mails every file under the Declaraciones.Email folder, subfolders included, but only when
    ''' the ping target is reachable. A file is deleted only after EmailSend returns True, so unsent
    ''' files are retried on the next call. The first exception stops the loop and is shown in
    ''' LblMensaje.
    ''' </summary>
    Private Sub EnviaReportes()
        If BDTools.IsDestinationReachable(Declaraciones.PingState) Then
            Try
                For Each archivo As String In My.Computer.FileSystem.GetFiles(Declaraciones.Email, FileIO.SearchOption.SearchAllSubDirectories, "*.*")
                    If BDTools.EmailSend(archivo, "InformeCaja=1", "NANO Invoice - Reporte de cierre diario de caja", "Correo automático de NANO Invoice con información del cierre de caja.") Then My.Computer.FileSystem.DeleteFile(archivo)
                Next
            Catch ex As Exception
                MessageBoxEffects.ShowMessageToolsTrip(LblMensaje, ex.Message, MessageBoxEffects.MessageType.ErrorType)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when at least one mail was sent; an unreachable ping target returns False
    ''' without trying. Extension is used only in the error log, together with the path.
    ''' </summary>
    Private Function EnviaDocumentos(Rutadoc As String, Extension As String) As Boolean
        Dim enviado As Boolean
        If Not BDTools.IsDestinationReachable(Declaraciones.PingState) Then
            enviado = False
        Else
            Try
                ' The SMTP settings come from Declaraciones with port 587; the service is built
                ' fresh on each call.
                Dim servicio As New EnvioCorreosService(BDTools.cnString, Declaraciones.HostEmail, 587, True, Declaraciones.UserEmail, Declaraciones.PassEmail, Nothing)
                Dim resultado As EnvioCorreosService.ResultadoEnvio = servicio.EnviarCorreosPorRuta(Rutadoc, True)
                enviado = resultado IsNot Nothing AndAlso resultado.CorreosEnviados > 0
            Catch ex As Exception
                GuardarLogError("EnvioDocumentos", ex, Rutadoc, Extension)
                enviado = False
            End Try
        End If
        Return enviado
    End Function
End Class
