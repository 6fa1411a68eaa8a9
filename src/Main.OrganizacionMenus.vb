' Part of the Main form that opens the application's screens from menu clicks and reshapes the
' menu tree at run time. Most handlers create a new form and dock it as a document tab in
' DockPanel, while the production handlers open modal dialogs instead. ConstruirMenuCatalogos adds
' a Catálogos submenu named "mnuCatalogos", and ReorganizarMenus can only place it in its group if
' that submenu already exists. ReorganizarMenus also creates mnuMaeRestaurante, which
' AplicarVisibilidadPorModo then shows or hides according to BDTools.ModoTrabajo and per-user
' permissions read from tbl_controlaccess. GuardarLogError appends exception details to one text
' file per day.
Imports WeifenLuo.WinFormsUI.Docking

Partial Public Class Main
    Inherits DockContent

    ''' <summary>
    ''' Guarda logs de error en la carpeta Logs de la aplicación
    ''' </summary>
    Private Sub GuardarLogError(funcionName As String, ex As Exception, Rutadoc As String, Extension As String)
        ' The whole body is wrapped so that a failure while logging never reaches the caller; the
        ' only fallback is one Windows event log entry, and if that also fails the error is
        ' silently dropped.
        Try
            ' Obtener la ruta de la carpeta de la aplicación
            Dim logsDir As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs")

            ' Crear la carpeta Logs si no existe
            If Not System.IO.Directory.Exists(logsDir) Then
                System.IO.Directory.CreateDirectory(logsDir)
            End If

            ' Nombre del archivo de log con la fecha
            Dim logFileName As String = String.Format("error_log_{0:yyyyMMdd}.txt", DateTime.Now)
            Dim logPath As String = System.IO.Path.Combine(logsDir, logFileName)

            ' Construir el mensaje de error
            Dim sb As New System.Text.StringBuilder()
            sb.AppendLine("========================================")
            sb.AppendLine(String.Format("Fecha: {0:yyyy-MM-dd HH:mm:ss}", DateTime.Now))
            sb.AppendLine(String.Format("Función: {0}", funcionName))
            sb.AppendLine(String.Format("Documento: {0}", Rutadoc))
            sb.AppendLine(String.Format("Extensión: {0}", Extension))
            ' ex is dereferenced without a check; a Nothing exception throws here and is handled
            ' by the outer Catch like any other logging failure.
            sb.AppendLine(String.Format("Error: {0}", ex.Message))
            sb.AppendLine(String.Format("Tipo de Error: {0}", ex.GetType().Name))
            ' Only the first level of inner exception is recorded; exceptions nested deeper are
            ' not written.
            If ex.InnerException IsNot Nothing Then
                sb.AppendLine(String.Format("Error Interno: {0}", ex.InnerException.Message))
            End If
            sb.AppendLine(String.Format("Stack Trace: {0}", ex.StackTrace))
            sb.AppendLine("========================================")
            sb.AppendLine()

            ' Escribir en el archivo de log (agregar al final)
            Using writer As New System.IO.StreamWriter(logPath, True)
                writer.Write(sb.ToString())
            End Using

        Catch logEx As Exception
            ' Si falla el guardado del log, intentar registrar en el EventLog de Windows
            Try
                System.Diagnostics.EventLog.WriteEntry("Aplicacion", String.Format("Error al guardar log: {0}", logEx.Message), System.Diagnostics.EventLogEntryType.[Error])
            Catch
                ' Si falla todo, no hacer nada para evitar romper el flujo
            End Try
        End Try
    End Sub

    Private Sub mnucloseall_Click(sender As Object, e As EventArgs)
        ' OwnedForms returns an array, so closing forms inside the loop does not change the
        ' sequence being walked.
        For Each frm As Form In Me.OwnedForms
            frm.Close()
        Next
    End Sub

    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs)
        ' A new Dashboard is created on each click, so repeated clicks open additional tabs.
        Dim frm As New Dashboard()
        frm.Show(Me.DockPanel, DockState.Document)
    End Sub

    Private Sub mnuVentasPOS_Click(sender As Object, e As EventArgs) Handles mnuVentasPOS.Click
        ' Unlike most handlers, no new instance is created here, so repeated clicks act on the
        ' same DocumentoEmis object rather than adding tabs.
        DocumentoEmis.Show(Me.DockPanel, DockState.Document)
    End Sub

    Private Sub AdministrarPedidosToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AdministrarPedidosToolStripMenuItem.Click
        Dim frm As New RegistrodePedidos()
        frm.Show(Me.DockPanel, DockState.Document)
    End Sub

    Private Sub mnuAreasPreparacion_Click(sender As Object, e As EventArgs) Handles mnuAreasPreparacion.Click
        ' Construction and Show are inside the Try so a failing form constructor is logged and
        ' reported instead of escaping the click handler.
        Try
            Dim frm As New frmAreasPreparacion()
            frm.Show(Me.DockPanel, DockState.Document)
        Catch ex As Exception
            EventLogHelper.LogError("Main.mnuAreasPreparacion_Click", ex, Nothing)
            MessageBox.Show("No se pudo abrir Áreas de preparación:" & vbCrLf & vbCrLf & ex.Message, "Comandas", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Enciende las opciones del menú que solo aplican en modo Restaurante
    ''' (Salones y canales / Mesas / Áreas de preparación / Monitor cocina / Modificadores)
    ''' y las apaga en modo Retail. Luego reaplica los accesos del usuario.
    ''' </summary>
    Public Sub AplicarVisibilidadPorModo()
        Try
            ' Only the value 1 counts as restaurant mode; every other value of ModoTrabajo is
            ' treated as retail.
            Dim modoRestaurante As Boolean = (BDTools.ModoTrabajo = 1)
            Dim itemsComanda As ToolStripItem() = {mnuSalones, mnuMesas, mnuAreasPreparacion, mnuMonitorCocina, mnuModificadores}

            ' Punto de Venta: visible solo si el usuario puede ver el panel Ventas.
            mnuVentasPOS.Visible = AccesoPermitido("panVentas")
            For Each it As ToolStripItem In itemsComanda
                ' Items can be Nothing, so each is checked before its Visible is set.
                If it IsNot Nothing Then it.Visible = modoRestaurante
            Next
            ' En modo Retail quedan vacíos estos submenús → ocultarlos para no dejar carpetas sin items.
            OcultarSiQuedaVacio(mnuMaeRestaurante)
            ' After ReorganizarMenus removes mnuCfgComercial from Configuración its Owner is
            ' Nothing, so this step is skipped once the menu has been reorganized.
            If mnuCfgComercial IsNot Nothing AndAlso mnuCfgComercial.Owner IsNot Nothing Then OcultarSiQuedaVacio(mnuCfgComercial)
            ' Reaplica accesos: oculta lo que el usuario tiene denegado.
            AplicarSeguridadMenus()
        Catch ex As Exception
            ' Any exception is logged and swallowed, so the menu can be left with only part of the
            ' mode and access settings applied.
            EventLogHelper.LogError("Main.AplicarVisibilidadPorModo", ex, "ModoTrabajo=" & BDTools.ModoTrabajo.ToString())
        End Try
    End Sub

    ''' <summary>¿El usuario logueado tiene permiso a la opción? Por defecto
    ''' permitido; denegado si tbl_controlaccess.Permiso = 0.</summary>
    Private Function AccesoPermitido(clave As String) As Boolean
        Try
            ' Without an authenticated session or a logged-in user name, every key is denied.
            If Not BDTools.SesionAutenticada OrElse String.IsNullOrWhiteSpace(BDTools._usuarioLogueado) Then Return False
            ' Single quotes are doubled because both values are placed inside quoted SQL string
            ' literals.
            Dim u As String = BDTools._usuarioLogueado.Replace("'", "''")
            Dim k As String = clave.Replace("'", "''")
            ' IFNULL turns "no row for this key and user" into 1, so an option is allowed by
            ' default and only an existing row decides; a row with Permiso 0 yields "0" and denies
            ' access, while no row yields 1 and allows it.
            Dim d As String = Conexion.BuscarDato("SELECT IFNULL((SELECT Permiso FROM tbl_controlaccess " &
                                    String.Format("                WHERE id = '{0}' AND id_user = '{1}'), 1)", k, u), 0)
            ' Val returns 0 for empty or non-numeric text, so anything other than exactly 1, such
            ' as 2 or an empty result, is a denial.
            Return (Val(d) = 1)
        Catch ex As Exception
            EventLogHelper.LogError("Main.AccesoPermitido", ex, clave)
            ' A query failure also denies access.
            Return False
        End Try
    End Function

    ''' <summary>Oculta un submenú padre si tras ocultar hijos quedó sin items visibles.</summary>
    Private Shared Sub OcultarSiQuedaVacio(ByVal padre As ToolStripMenuItem)
        If padre Is Nothing Then Return
        Dim vis As Integer = 0
        ' Available reflects each item's own visibility setting, whereas Visible also reads false
        ' while the parent dropdown is closed, so counting Visible would report every child as
        ' hidden.
        For Each it As ToolStripItem In padre.DropDownItems
            ' Separators are not counted, so a submenu left with only separators is still hidden.
            If TypeOf it Is ToolStripSeparator Then Continue For
            If it.Available Then vis += 1
        Next
        ' The parent is also shown again when children become available, for example
        ' mnuMaeRestaurante when the mode switches back to restaurant.
        padre.Visible = (vis > 0)
    End Sub

    Private Sub mnuMonitorCocina_Click(sender As Object, e As EventArgs) Handles mnuMonitorCocina.Click
        Try
            Dim frm As New frmMonitorComandas()
            frm.Show(Me.DockPanel, DockState.Document)
        Catch ex As Exception
            EventLogHelper.LogError("Main.mnuMonitorCocina_Click", ex, Nothing)
            MessageBox.Show("No se pudo abrir el monitor de cocina:" & vbCrLf & vbCrLf & ex.Message, "Comandas", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub mnuSegAutorizaciones_Click(sender As Object, e As EventArgs) Handles mnuSegAutorizaciones.Click
        Try
            Dim frm As New frmSeguridadAutorizaciones()
            frm.Show(Me.DockPanel, DockState.Document)
        Catch ex As Exception
            EventLogHelper.LogError("Main.mnuSegAutorizaciones_Click", ex, Nothing)
            MessageBox.Show("No se pudo abrir Seguridad y autorizaciones:" & vbCrLf & vbCrLf & ex.Message, "Seguridad", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub mnuModificadores_Click(sender As Object, e As EventArgs) Handles mnuModificadores.Click
        Try
            Dim frm As New frmModificadores()
            frm.Show(Me.DockPanel, DockState.Document)
        Catch ex As Exception
            EventLogHelper.LogError("Main.mnuModificadores_Click", ex, Nothing)
            MessageBox.Show("No se pudo abrir Modificadores:" & vbCrLf & vbCrLf & ex.Message, "Configuración", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub mnuSalones_Click(sender As Object, e As EventArgs) Handles mnuSalones.Click
        Try
            Dim frm As New frmSalones()
            frm.Show(Me.DockPanel, DockState.Document)
        Catch ex As Exception
            EventLogHelper.LogError("Main.mnuSalones_Click", ex, Nothing)
            MessageBox.Show("No se pudo abrir Salones y canales:" & vbCrLf & vbCrLf & ex.Message, "Configuración", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub mnuMesas_Click(sender As Object, e As EventArgs) Handles mnuMesas.Click
        Try
            Dim frm As New frmMesas()
            frm.Show(Me.DockPanel, DockState.Document)
        Catch ex As Exception
            EventLogHelper.LogError("Main.mnuMesas_Click", ex, Nothing)
            MessageBox.Show("No se pudo abrir Mesas:" & vbCrLf & vbCrLf & ex.Message, "Configuración", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub mnuPromociones_Click(sender As Object, e As EventArgs) Handles mnuPromociones.Click
        Try
            ' Like DocumentoEmis, Promociones is shown without creating a new instance.
            Promociones.Show(Me.DockPanel, DockState.Document)
        Catch ex As Exception
            EventLogHelper.LogError("Main.mnuPromociones_Click", ex, Nothing)
            MessageBox.Show("No se pudo abrir Ofertas y promociones:" & vbCrLf & vbCrLf & ex.Message, "Promociones", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub mnuRegistroVentas_Click(sender As Object, e As EventArgs) Handles mnuRegistroVentas.Click
        Dim frm As New RegistrodeVentas()
        frm.Show(Me.DockPanel, DockState.Document)
    End Sub

    Private Sub mnuAccesosUsuarios_Click(sender As Object, e As EventArgs) Handles mnuAccesosUsuarios.Click
        Dim frm As New frmResetUsuarios()
        frm.Show(Me.DockPanel, DockState.Document)
    End Sub

    Private Sub mnuGestionAccesos_Click(sender As Object, e As EventArgs) Handles mnuGestionAccesos.Click
        Dim frm As New GestionAccesos()
        frm.Show(Me.DockPanel, DockState.Document)
    End Sub

    Private Sub mnuConfigAprobacionesOC_Click(sender As Object, e As EventArgs) Handles mnuConfigAprobacionesOC.Click
        Try
            ' The role check runs before the form is constructed, so users without it never load
            ' frmConfigurarAprobaciones.
            If Not Edocument.AcesoGerente() Then
                MessageBox.Show("Solo Administrador/Gerencia puede configurar las aprobaciones de compra.",
                                "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            Dim frm As New frmConfigurarAprobaciones()
            frm.Show(Me.DockPanel, DockState.Document)
        Catch ex As Exception
            ' Errors here are only shown to the user and are not passed to EventLogHelper.
            MessageBox.Show("Error al abrir Configuración de Aprobaciones:" & vbCrLf & ex.Message,
                            "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub mnuRolesOC_Click(sender As Object, e As EventArgs) Handles mnuRolesOC.Click
        Try
            Dim frm As New frmRolesAprobacionOC()
            frm.Show(Me.DockPanel, DockState.Document)
        Catch ex As Exception
            ' The message box includes the stack trace along with the error message.
            MessageBox.Show("Error al abrir Roles de Aprobación OC:" & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & ex.StackTrace, "NANO Invoice - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub mnuProveedoresOC_Click(sender As Object, e As EventArgs) Handles mnuProveedoresOC.Click
        Dim frm As New frmProveedoresExplorador()
        frm.Show(Me.DockPanel, DockState.Document)
    End Sub

    Private Sub mnucuentasporCobrar_Click(sender As Object, e As EventArgs)
        Dim frm As New Registrodecuentasporcobrar()
        frm.Show(Me.DockPanel, DockState.Document)
    End Sub

    Private Sub mnuRegistroCompras_Click(sender As Object, e As EventArgs) Handles mnuRegistroCompras.Click
        Dim frm As New frmRegistroCompras()
        frm.Show(Me.DockPanel, DockState.Document)
    End Sub

    Private Sub mnuMonitorComprobantes_Click(sender As Object, e As EventArgs) Handles mnuMonitorComprobantes.Click
        Dim frm As New frmMonitorComprobantes()
        frm.Show(Me.DockPanel, DockState.Document)
    End Sub

    Private Sub mnuCuentasxPagar_Click(sender As Object, e As EventArgs) Handles mnuCuentasxPagar.Click
        Dim frm As New frmCuentasxPagar()
        frm.Show(Me.DockPanel, DockState.Document)
    End Sub

    Private Sub MnuMaterial_Click(sender As Object, e As EventArgs) Handles MnuMaterial.Click
        Dim frm As New Articulos()
        frm.Show(Me.DockPanel, DockState.Document)
    End Sub

    ''' <summary>
    ''' Construye dinámicamente el submenú "Catálogos" (Tipo, Categoría, Subcategoría,
    ''' Marca, Modelo, Unidad de medida, Impuesto) dentro de Maestras, con un ícono
    ''' por catálogo (IconoCatalogo).
    ''' </summary>
    Private Sub ConstruirMenuCatalogos()
        ' Without the Maestras menu nothing is built, and the later lookup in ReorganizarMenus
        ' then finds no Catálogos submenu.
        If MaestrasToolStripMenuItem Is Nothing Then Return
        ' ReorganizarMenus looks this submenu up by the Name "mnuCatalogos", so changing it breaks
        ' that lookup and the submenu is dropped from Maestras.
        Dim sub_ As New ToolStripMenuItem("Catálogos") With {.Name = "mnuCatalogos"}
        sub_.Image = IconoCatalogo("cat_catalogos")
        ' Each lambda creates a new form on every click, so each click opens a fresh tab.
        sub_.DropDownItems.Add(ItemCatalogo("Tipos de artículo", "cat_tipo", Sub() AbrirMaestroDoc(New TipoArticulos())))
        sub_.DropDownItems.Add(ItemCatalogo("Categorías", "cat_categoria", Sub() AbrirMaestroDoc(New Categorias())))
        sub_.DropDownItems.Add(ItemCatalogo("Subcategorías", "cat_subcategoria", Sub() AbrirMaestroDoc(New Subcategorias())))
        sub_.DropDownItems.Add(ItemCatalogo("Marcas", "cat_marca", Sub() AbrirMaestroDoc(New Marcas())))
        sub_.DropDownItems.Add(ItemCatalogo("Modelos", "cat_modelo", Sub() AbrirMaestroDoc(New Modelos())))
        sub_.DropDownItems.Add(ItemCatalogo("Unidades de medida", "cat_umedida", Sub() AbrirMaestroDoc(New Umedidas())))
        sub_.DropDownItems.Add(ItemCatalogo("Impuestos", "cat_impuesto", Sub() AbrirMaestroDoc(New Impuestos())))
        ' Lo ubica justo debajo de "Artículos" (MnuMaterial).
        Dim iP As Integer = MaestrasToolStripMenuItem.DropDownItems.IndexOf(MnuMaterial)
        ' IndexOf returns -1 when Artículos is not in Maestras; with 5 items iP becomes 4 and the
        ' insert at 5 puts Catálogos last, while with Artículos at index 2 it lands at index 3.
        If iP < 0 Then iP = MaestrasToolStripMenuItem.DropDownItems.Count - 1
        MaestrasToolStripMenuItem.DropDownItems.Insert(iP + 1, sub_)
    End Sub

    ' ===== Reorganización del menú: carpetas nivel 2 + separadores =====
    Private Shared Sub QuitarDePadre(ByVal it As ToolStripItem)
        ' Detaches the item from whatever menu currently holds it, so it can be added to a
        ' different dropdown.
        If it IsNot Nothing AndAlso it.Owner IsNot Nothing Then it.Owner.Items.Remove(it)
    End Sub

    ''' <summary>
    ''' Arma la carpeta Restaurante (Salones/Mesas/Áreas/Modificadores) y reconstruye
    ''' Maestras por grupos, con separadores entre ellos:
    '''   Clientes/Vendedor/Stock/Precios/Promociones | Proveedores | Artículos/Catálogos/Bodegas/Mov. | Transporte | Restaurante
    ''' Los grupos sin items no dejan separadores sueltos. Además retira
    ''' mnuCfgComercial de Configuración y ToolStripMenuItem1 de Logística.
    ''' </summary>
    Private Sub ReorganizarMenus()
        ' Both menus are required because items are moved from Configuración into Maestras.
        If MaestrasToolStripMenuItem Is Nothing OrElse mnuConfiguracion Is Nothing Then Return

        ' Submenú Catálogos (creado por ConstruirMenuCatalogos), para ubicarlo en su grupo.
        Dim mnuCatalogos As ToolStripItem = Nothing
        For Each it As ToolStripItem In MaestrasToolStripMenuItem.DropDownItems
            ' The submenu is found by name because ConstruirMenuCatalogos keeps no field reference
            ' to it.
            If it.Name = "mnuCatalogos" Then mnuCatalogos = it : Exit For
        Next

        ' Carpeta Restaurante.
        mnuMaeRestaurante = New System.Windows.Forms.ToolStripMenuItem("Restaurante") With {.Name = "mnuMaeRestaurante"}
        ' A missing or unreadable icon leaves the folder without an image instead of stopping the
        ' reorganization.
        Try : mnuMaeRestaurante.Image = IconoDibujado("cfg_salones.png", 24) : Catch : End Try
        For Each it As ToolStripItem In New ToolStripItem() {mnuSalones, mnuMesas, mnuAreasPreparacion, mnuModificadores}
            ' Each restaurant item is detached from its current menu before being moved into the
            ' folder, and Nothing items are skipped.
            QuitarDePadre(it) : If it IsNot Nothing Then mnuMaeRestaurante.DropDownItems.Add(it)
        Next

        ' Grupos en orden lógico.
        Dim grupos As ToolStripItem()() = {
            New ToolStripItem() {mnuCustomers, btnVendedor, mnuStockTiendas, mnuPrecios, mnuPromociones},
            New ToolStripItem() {mnuProveedoresOC},
            New ToolStripItem() {MnuMaterial, mnuCatalogos, mnuWarehouse, mnuTiposMovimiento},
            New ToolStripItem() {btnCamiones, btnChoferes, btnTranspEmpresas},
            New ToolStripItem() {mnuMaeRestaurante} ' Restaurante → a lo último de Maestras
        }
        ' Vacía MaestrasToolStripMenuItem y reconstruye con separadores entre grupos.
        For i As Integer = MaestrasToolStripMenuItem.DropDownItems.Count - 1 To 0 Step -1
            ' Maestras is emptied from the end so removals do not shift the remaining indices; any
            ' item that is not listed in grupos is not re-added and disappears from Maestras.
            MaestrasToolStripMenuItem.DropDownItems.RemoveAt(i)
        Next
        ' A separator is added before each non-empty group except the first, so the menu never
        ' starts with a separator.
        Dim esPrimero As Boolean = True
        For Each grupo As ToolStripItem() In grupos
            Dim tieneItem As Boolean = False
            For Each it As ToolStripItem In grupo
                If it IsNot Nothing Then tieneItem = True
            Next
            ' A group whose members are all Nothing is skipped entirely, so no doubled separators
            ' appear; with the transport group empty, four groups are added with three separators
            ' between them.
            If Not tieneItem Then Continue For
            If Not esPrimero Then MaestrasToolStripMenuItem.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())
            esPrimero = False
            For Each it As ToolStripItem In grupo
                ' Items coming from other menus, such as mnuProveedoresOC, are detached from them
                ' first, and Nothing entries inside a non-empty group are skipped.
                QuitarDePadre(it) : If it IsNot Nothing Then MaestrasToolStripMenuItem.DropDownItems.Add(it)
            Next
        Next

        ' Quita ítems repetidos y renombra la configuración de logística.
        If mnuCfgComercial IsNot Nothing Then mnuConfiguracion.DropDownItems.Remove(mnuCfgComercial)
        ' Only the text changes; the item keeps its name and its click handler.
        If mnuCfgLogistica IsNot Nothing Then mnuCfgLogistica.Text = "Compras"
        If MnuLogistica IsNot Nothing AndAlso ToolStripMenuItem1 IsNot Nothing Then MnuLogistica.DropDownItems.Remove(ToolStripMenuItem1)

        ' Color para diferenciar: Maestras (morado) y Compras (verde).
        Try
            ' Coloring errors are ignored, so the reorganized menu stays in place even if
            ' ColorearMenu throws.
            ColorearMenu(MaestrasToolStripMenuItem, Color.FromArgb(120, 20, 145))
            If mnuCfgLogistica IsNot Nothing Then ColorearMenu(mnuCfgLogistica, Color.FromArgb(16, 130, 55))
        Catch : End Try
    End Sub

    ''' <summary>
    ''' Ícono de un catálogo: lee Iconos\nombre.png si existe; si no, dibuja un
    ''' punto de color con una letra para no dejar el ítem sin ícono.
    ''' </summary>
    Private Function IconoCatalogo(ByVal nombre As String) As System.Drawing.Image
        ' Any failure returns Nothing, which leaves the menu item with no image.
        Try
            ' 1) PNG en la carpeta Iconos.
            Dim pPng As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "Iconos", nombre & ".png")
            If IO.File.Exists(pPng) Then
                ' The bytes are loaded into memory and copied into a new Bitmap, so neither the
                ' file nor the stream has to stay open for the image to remain usable.
                Using ms As New IO.MemoryStream(IO.File.ReadAllBytes(pPng))
                    Using img As System.Drawing.Image = System.Drawing.Image.FromStream(ms)
                        Return New Bitmap(img)
                    End Using
                End Using
            End If
            ' 2) Fallback: punto de color por catálogo.
            Dim c As Color : Dim l As String
            ' Names without their own case get a gray circle with a bullet; Marcas and Modelos
            ' share the letter M and differ only by color.
            Select Case nombre
                Case "cat_catalogos" : c = Color.FromArgb(55, 71, 103) : l = "≡"
                Case "cat_tipo" : c = Color.FromArgb(33, 150, 243) : l = "T"
                Case "cat_categoria" : c = Color.FromArgb(76, 175, 80) : l = "C"
                Case "cat_subcategoria" : c = Color.FromArgb(0, 150, 136) : l = "S"
                Case "cat_marca" : c = Color.FromArgb(255, 152, 0) : l = "M"
                Case "cat_modelo" : c = Color.FromArgb(156, 39, 176) : l = "M"
                Case "cat_umedida" : c = Color.FromArgb(121, 85, 72) : l = "U"
                Case "cat_impuesto" : c = Color.FromArgb(244, 67, 54) : l = "I"
                Case Else : c = Color.FromArgb(96, 125, 139) : l = "•"
            End Select
            ' The drawn icon is 24 by 24 pixels, the same size used for the Restaurante folder
            ' icon.
            Dim bmp As New Bitmap(24, 24)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                ' The circle spans 1 to 23 on each axis, leaving a one-pixel margin.
                Using b As New SolidBrush(c) : g.FillEllipse(b, 1, 1, 22, 22) : End Using
                Using f As New Font("Segoe UI", 10, FontStyle.Bold), b As New SolidBrush(Color.White), sf As New StringFormat()
                    ' The letter is centered in both directions within the full 24 by 24 area.
                    sf.Alignment = StringAlignment.Center : sf.LineAlignment = StringAlignment.Center : g.DrawString(l, f, b, New RectangleF(0, 0, 24, 24), sf)
                End Using
            End Using
            Return bmp
        Catch
            Return Nothing
        End Try
    End Function

    Private Function ItemCatalogo(ByVal texto As String, ByVal icono As String, ByVal accion As Action) As ToolStripMenuItem
        Dim t As String = texto, a As Action = accion
        ' The item name is built from the icon key, for example "cat_marca" gives
        ' "mnuCat_cat_marca".
        Dim it As New ToolStripMenuItem(t) With {.Name = "mnuCat_" & icono}
        it.Image = IconoCatalogo(icono)
        ' The handler ignores sender and event arguments and only runs the action passed in.
        AddHandler it.Click, Sub() a()
        Return it
    End Function

    ' ===== Apertura de maestras como documento, respetando el DockPanel =====
    Private Sub AbrirMaestroDoc(ByVal frm As WeifenLuo.WinFormsUI.Docking.DockContent)
        ' Any DockContent can be passed in, and it opens as a tab in this form's DockPanel.
        frm.Show(Me.DockPanel, WeifenLuo.WinFormsUI.Docking.DockState.Document)
    End Sub

    Private Sub mnuRecetas_Click(sender As Object, e As EventArgs) Handles mnuRecetas.Click
        Dim frm As New Recetas()
        frm.Show(Me.DockPanel, DockState.Document)
    End Sub

    Private Sub mnuProduccionLote_Click(sender As Object, e As EventArgs) Handles mnuProduccionLote.Click
        Try
            ' Unlike the docked screens, this form is modal: the click blocks until it closes, and
            ' Using then disposes it.
            Using f As New frmProduccionLote()
                f.ShowDialog()
            End Using
        Catch ex As Exception
            MessageBox.Show("Error al abrir Producción por lote:" & vbCrLf & ex.Message, "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub mnuCierreProduccion_Click(sender As Object, e As EventArgs) Handles mnuCierreProduccion.Click
        Try
            ' Same modal pattern: frmCierreProduccion is disposed as soon as its dialog closes.
            Using f As New frmCierreProduccion()
                f.ShowDialog()
            End Using
        Catch ex As Exception
            MessageBox.Show("Error al abrir Cerrar producción:" & vbCrLf & ex.Message, "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub mnuIngresoAlmacen_Click(sender As Object, e As EventArgs) Handles mnuIngresoAlmacen.Click
        Try
            ' Same modal pattern; an exception from the constructor or the dialog is only shown to
            ' the user.
            Using f As New frmIngresoAlmacen()
                f.ShowDialog()
            End Using
        Catch ex As Exception
            MessageBox.Show("Error al abrir Ingreso al almacén:" & vbCrLf & ex.Message, "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
