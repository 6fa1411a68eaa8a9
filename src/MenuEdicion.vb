' Builds the tool buttons shown beside the open order and handles their clicks. The tools cover
' bonus toggling and undoing, global discount, line removal, notes, authorizations, kitchen
' orders, splitting and joining tables, delivery details, modifiers, and pay-and-finish.
' CargaEdiciones clears DocumentoEmis.FLPOrdenes and recreates the buttons, so each WithEvents
' field always holds the newest button and its Handles clause follows it. Most handlers read the
' open order from Lblterminal and LblCorrelativo and the selected line from ItemSec, which
' ArticuloDeLineaActual refreshes from the grid row's Tag; they then run SQL through BuscarDato or
' BDTools, reload the detail with cargadetallepedido and recalculate with DocumentoEmis.Totaliza.
' Payment goes through CobrarFinalizar_click, which clears the authorization and bonus checks and
' then either closes a fully paid order or hands off to CargaDocumentoaEmitir.
Imports System.IO

Module MenuEdicion
    ''' <summary>
    ''' Folder named images under the executable's directory, kept with a trailing backslash so a
    ''' caller can append a bare file name.
    ''' </summary>
    Public ImagesFrom As String = My.Application.Info.DirectoryPath & "\images\"
    Dim LargoIcon As Integer = 100
    Dim AltoIcon As Integer = 80
    ' Menú Métodos de cobro (1F)
    Private WithEvents CobrarFinalizar, EntregaDeliveryBtn, BonificarVenta, ComentarVenta, AutorizaVenta As Button
    Private WithEvents ComandaVenta, EditarVenta, DividirVenta, UnirMesasVenta As Button
    Private WithEvents LiquidaVenta As Button
    Private WithEvents DsctoGlobalVenta As Button
    Private WithEvents CorregirBonifVenta As Button

    ' Botonera de herramientas del área de cuenta. Estilo sobrio y uniforme:
    ' botón ancho, icono arriba con tamaño unificado, texto centrado. Si el
    ' icono no existe se pinta un placeholder gris (para que no queden
    ' cuadrados blancos ni planos).
    Private Sub EstiloBotonHerramienta(ByVal b As Button, ByVal icono As System.Drawing.Image)
        ' Image-only overload: passes Nothing as the path, so the given image is used and no file
        ' is read.
        EstiloBotonHerramienta(b, Nothing, icono)
    End Sub

    ''' <summary>
    ''' Path-only overload: the file is read only if it exists, and the gray placeholder is drawn
    ''' otherwise.
    ''' </summary>
    Private Sub EstiloBotonHerramienta(ByVal b As Button, ByVal rutaIcono As String)
        EstiloBotonHerramienta(b, rutaIcono, Nothing)
    End Sub

    ''' <summary>
    ''' Gives every tool button the same size, colors, font and icon-above-text layout. The icon is
    ''' chosen in order: the Image argument if given, then the file at rutaIcono, and otherwise a
    ''' drawn placeholder.
    ''' </summary>
    Private Sub EstiloBotonHerramienta(ByVal b As Button, ByVal rutaIcono As String, ByVal icono As System.Drawing.Image)
        b.Width = 168
        b.Height = 108
        b.FlatStyle = FlatStyle.Flat
        b.BackColor = Color.White
        b.ForeColor = Color.FromArgb(33, 73, 117)
        b.Font = New Font("Segoe UI Semibold", 9.5!, FontStyle.Bold)
        b.Margin = New Padding(7)
        b.TextAlign = ContentAlignment.BottomCenter
        b.ImageAlign = ContentAlignment.TopCenter
        b.TextImageRelation = TextImageRelation.ImageAboveText
        b.Padding = New Padding(4, 12, 4, 8)
        b.Cursor = Cursors.Hand
        b.FlatAppearance.BorderSize = 1
        b.FlatAppearance.BorderColor = Color.FromArgb(221, 226, 232)
        b.FlatAppearance.MouseOverBackColor = Color.FromArgb(240, 246, 252)
        b.FlatAppearance.MouseDownBackColor = Color.FromArgb(226, 236, 247)
        ' Tracks whether an icon has been set yet; the file and placeholder steps below run only
        ' while it is still False.
        Dim cargado As Boolean = False
        If icono IsNot Nothing Then
            b.Image = icono
            cargado = True
        End If
        ' A missing, unreadable or corrupt icon file lands in the empty Catch with cargado still
        ' False, so the placeholder is drawn instead of the error reaching the caller.
        Try
            If cargado = False AndAlso Not String.IsNullOrEmpty(rutaIcono) AndAlso File.Exists(rutaIcono) Then
                ' The bytes are read into memory and copied into a new Bitmap before both streams
                ' are disposed. GDI+ needs the source stream open for as long as an image made by
                ' Image.FromStream lives, so the copy is what keeps the button image valid without
                ' holding the file.
                Using ms As New MemoryStream(File.ReadAllBytes(rutaIcono))
                    Using src As Image = Image.FromStream(ms)
                        b.Image = New Bitmap(src)
                    End Using
                End Using
                cargado = True
            End If
        Catch
        End Try
        If cargado = False Then
            ' 48x48 light gray square with the centered text "Sin Imagen" inside a rectangle inset
            ' 2 pixels from the sides; it becomes the button's image and is not disposed here.
            Dim ph As New Bitmap(48, 48)
            Using g As Graphics = Graphics.FromImage(ph)
                g.Clear(Color.FromArgb(235, 235, 235))
                Dim fp As New Font("Segoe UI Semibold", 8.0!)
                g.DrawString("Sin Imagen", fp, New SolidBrush(Color.FromArgb(150, 150, 150)), New RectangleF(2, 16, 44, 30), New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center})
            End Using
            b.Image = ph
        End If
    End Sub

    Public Sub CargaEdiciones()
        ' The panel is cleared before any button is added; DividirVenta_Click calls CargaEdiciones
        ' again, and each rebuild starts from this point. The order of the calls below sets the
        ' order in which the buttons are added.
        DocumentoEmis.LimpiarFLPOrdenes()
        CmdBonificar()
        CmdComentarios()
        CmdAutoriza()
        CmdDsctoGlobal()
        CmdEditar()
        ' Herramientas que sólo aplican en el modo de trabajo con mesas (modo 1).
        If BDTools.ModoTrabajo = 1 Then CmdComandas()
        If BDTools.ModoTrabajo = 1 Then CmdDividir()
        If BDTools.ModoTrabajo = 1 Then CmdUnirMesas()
        If BDTools.ModoTrabajo = 1 Then CmdModificadores()
        ' "Quitar bonificación": se muestra sobre la línea seleccionada cuando
        ' está regalada para volverla a precio normal sin anularla.
        CmdCorregirBonif()

        ' "Cobrar y finalizar" se muestra si el rol lo permite: Administrador y
        ' SuperAdmin siempre; los perfiles de caja o jefatura también; el resto
        ' según el acceso FacturarPOS en Control de accesos.
        Dim dueno As Boolean = False
        ' If(Rol, "") turns a Nothing role into an empty string, which falls to Case Else. Trim
        ' and UCase make the match ignore spaces and case, so " administrador " counts as
        ' ADMINISTRADOR.
        Select Case UCase(Trim(If(Rol, "")))
            Case "ADMINISTRADOR", "SUPERADMIN" : dueno = True
            Case Else
                Dim visibleCobro As Boolean = False
                Try
                    ' Reads the name of the first access profile linked to the logged user, or an
                    ' empty string if none. The user id has its quotes doubled for the SQL
                    ' literal. Any name containing CAJER or JEFE shows the button; for example,
                    ' "Cajera turno tarde" uppercases to a string containing CAJER. An error in
                    ' this query is swallowed and leaves visibleCobro False, so the access check
                    ' below decides.
                    Dim perfil As String = UCase(Convert.ToString(BuscarDato("select ifnull((select pa.nombre from tbl_usuarios_perfil up join tbl_perfiles_acceso pa on pa.id_perfil=up.id_perfil where up.id_usuario='" & Replace(BDTools._usuarioLogueado, "'", "''") & "' limit 1),'')", 0)))
                    visibleCobro = perfil.Contains("CAJER") OrElse perfil.Contains("JEFE")
                Catch
                End Try
                If visibleCobro = False Then
                    ' The ifnull default of 1 means a user with no FacturarPOS row still sees the
                    ' button; only a stored permiso other than 1 hides it. For example, no row
                    ' gives 1 and the button is visible, while a row with 0 hides it.
                    Dim acc As Integer = BuscarDato("Select ifnull((select permiso from tbl_controlaccess where id='FacturarPOS' and id_user='" & Replace(BDTools._usuarioLogueado, "'", "''") & "'),1)", 0)
                    visibleCobro = (acc = 1)
                End If
                dueno = visibleCobro
        End Select
        ' The payment button is created last, only for the cases above, so it always ends the row
        ' when it is present.
        If dueno Then CmdCobranzaCaja()
    End Sub
    ' "Quitar bonificación": botón principal que deshace, en la posición
    ' seleccionada, una bonificación por error: la devuelve a la venta al precio
    ' normal (Flag=P). Aparece sólo cuando la línea está regalada.
    Public Sub CmdCorregirBonif()
        ' The button is added hidden, and ActualizarBotonCorregirBonif then shows it only if the
        ' selected line is currently a bonus line.
        CorregirBonifVenta = New Button
        CorregirBonifVenta.Name = "CmdCorregirBonif"
        CorregirBonifVenta.Text = "Quitar bonificación"
        EstiloBotonHerramienta(CorregirBonifVenta, My.Resources.pos_gift)
        DocumentoEmis.FLPOrdenes.Controls.Add(CorregirBonifVenta)
        CorregirBonifVenta.Visible = False
        ActualizarBotonCorregirBonif()
    End Sub

    ' Muestra/oculta "Quitar bonificación" según la línea actual (ItemSec).
    Public Sub ActualizarBotonCorregirBonif()
        ' Exits quietly when CmdCorregirBonif has not run yet or the button has been disposed.
        If CorregirBonifVenta Is Nothing OrElse CorregirBonifVenta.IsDisposed Then Exit Sub
        Try
            ' ArticuloDeLineaActual also writes the selected row's sequence into ItemSec, so it
            ' has to run before ItemSec is read in the condition below.
            Dim artc As String = ArticuloDeLineaActual()
            Dim esBonif As Boolean = False
            If artc.Length > 0 AndAlso ItemSec > 0 Then
                ' Counts lines of this order with the selected sequence, Flag V and Estado other
                ' than 99; any count above zero shows the button. Val turns an empty or
                ' non-numeric result into 0, which hides it.
                esBonif = Val(BuscarDato("select count(*) from tbl_pedidod where id_terminal=" & CInt(Val(Lblterminal.ToString)) &
                    " and id_venta=" & CInt(Val(LblCorrelativo.ToString)) & " and secuencia=" & ItemSec &
                    " and Flag='V' and Estado<>99", 0)) > 0
            End If
            CorregirBonifVenta.Visible = esBonif
        Catch
            ' Any failure while checking hides the button rather than leaving it in its previous
            ' state.
            CorregirBonifVenta.Visible = False
        End Try
    End Sub

    ' Revierte la bonificación de la línea seleccionada (Flag=V): la devuelve a
    ' la venta normal (Flag=P) al precio del maestro (PrecioO), sin descuentos
    ' ni oferta, y recarga el pedido.
    Private Sub CorregirBonifVenta_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CorregirBonifVenta.Click
        Try
            Dim idT As Integer = CInt(Val(Lblterminal.ToString))
            Dim idV As Integer = CInt(Val(LblCorrelativo.ToString))
            Dim sec As Integer = ItemSec
            ' Val of an empty label gives 0, so a click with no open order or no selected line
            ' does nothing.
            If idT = 0 OrElse idV = 0 OrElse sec <= 0 Then Exit Sub
            ' Checks the database again, because the line may have changed since the button was
            ' shown. If it is no longer a bonus line, the button is refreshed and nothing is
            ' updated.
            Dim exist As Double = Val(BuscarDato("select count(*) from tbl_pedidod where id_terminal=" & idT &
                " and id_venta=" & idV & " and secuencia=" & sec & " and Flag='V' and Estado<>99", 0))
            If exist = 0 Then
                ActualizarBotonCorregirBonif()
                Exit Sub
            End If
            ' Restores Precio from PrecioO, clears both discount fields and the offer, and sets
            ' Estado 50. The trailing Flag='V' condition keeps the update off a line that stopped
            ' being a bonus line between the check and this statement.
            BDTools.UpdateRegistrosS("update tbl_pedidod set Flag='P', Precio=PrecioO, Descuentos=0, porc_descuento=0, id_oferta=0, Estado=50 " &
                "where id_terminal=" & idT & " and id_venta=" & idV & " and secuencia=" & sec & " and Flag='V'")
            ' The reload key is TipDoc, a space, the terminal padded to 3 digits, a dash and the
            ' sale padded to 6 digits; for example, terminal 2 and sale 145 give "<TipDoc>
            ' 002-000145".
            BDTools.cargadetallepedido(TipDoc & " " & idT.ToString.PadLeft(3, "0"c) & "-" & idV.ToString.PadLeft(6, "0"c))
            DocumentoEmis.Totaliza()
            ' After the reload the line is Flag P, so this call hides the button again.
            ActualizarBotonCorregirBonif()
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Bonificación quitada: la posición vuelve a precio normal.", MessageBoxEffects.MessageType.Success)
        Catch ex As Exception
            EventLogHelper.LogError("MenuEdicion.CorregirBonifVenta_Click", ex, Nothing)
            MessageBox.Show(Main, "No se pudo quitar la bonificación: " & ex.Message, "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Sub CmdDsctoGlobal()
        ' Only creates and adds the button; DsctoGlobalVenta_click checks the lock and the empty
        ' order on each click.
        DsctoGlobalVenta = New Button
        DsctoGlobalVenta.Name = "CmdDsctoGlobal"
        DsctoGlobalVenta.Text = "Descuento global"
        ' Ícono específico de descuento.
        EstiloBotonHerramienta(DsctoGlobalVenta, My.Resources.pos_descuento)
        DocumentoEmis.FLPOrdenes.Controls.Add(DsctoGlobalVenta)
    End Sub

    ' True si la cuenta actual ya fue impresa (bloqueada, estado=2): en ese caso
    ' se bloquean las acciones que el sistema no puede revertir solo (descuento,
    ' quitar, anular). Para cambiar algo hay que reabrir la cuenta o anularla.
    Private Function PedidoImpresoBloqueado() As Boolean
        ' Reads the header estado of the open order, using 1 when there is no header row, and
        ' compares it with Enu_EstadoPedido.Impreso. A failed query returns False, so the edit
        ' goes ahead instead of being blocked.
        Try
            Return Val(BuscarDato("select ifnull((select estado from tbl_pedidoh where id_terminal=" & Lblterminal & " and id_venta=" & LblCorrelativo & "),1)", 0)) = Enu_EstadoPedido.Impreso
        Catch
            Return False
        End Try
    End Function
    Private Sub AvisoPedidoBloqueado()
        ' Shared message for every action refused by PedidoImpresoBloqueado.
        MessageBox.Show(Main, "La cuenta ya está impresa y quedó bloqueada para edición. Para modificarla, reábrala o anúlela.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

    ' Aplica un descuento % a todas las posiciones del pedido (Flag='P'); con 0
    ' se remueve el descuento global.
    Private Sub DsctoGlobalVenta_click(ByVal sender As Object, ByVal e As EventArgs) Handles DsctoGlobalVenta.Click
        ' The lock is checked before the empty-order check, so a printed order shows the lock
        ' message even when it has no rows.
        If PedidoImpresoBloqueado() Then AvisoPedidoBloqueado() : Exit Sub
        If DocumentoEmis.Lstorden.Rows.Count = 0 Then
            MessageBox.Show(Main, "No tiene ítems el pedido", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Using frm As New FrmDsctoGlobal
            If frm.ShowDialog(Main) <> DialogResult.OK Then Exit Sub
            Dim por As Double = frm.Porcentaje
            ' Both ends are accepted: 0 removes the discount and 100 is the largest allowed value.
            If por < 0 OrElse por > 100 Then
                MessageBox.Show(Main, "El porcentaje debe estar entre 0 y 100.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            Dim mje As String
            If por = 0 Then
                mje = String.Format("Se removerá el descuento global en el pedido {0}.", LblCorrelativo)
            Else
                mje = String.Format("Se aplicará {0}% de descuento a todas las posiciones del pedido {1}.", por, LblCorrelativo)
                ' When authorizations are active, the confirmation text warns that the discounted
                ' lines will wait for approval.
                If AutorizacionesPedido.AutorizacionesActivas() Then
                    mje &= vbCrLf & "Las líneas quedarán PENDIENTES de autorización y el cobro bloqueado hasta aprobar."
                End If
            End If
            If MessageBox.Show(Main, mje & vbCrLf & "¿Continuar?", "NANO Invoice", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub

            ' Both branches clear Descuentos and id_oferta and set Estado 51, and they touch only
            ' lines with flag P and estado 0 or 4. Lines in any other estado, including the
            ' pending (1) and denied (3) states checked elsewhere in this module, keep their
            ' values.
            If por = 0 Then
                BDTools.UpdateRegistrosS("update tbl_pedidod set porc_descuento=0, Descuentos=0, id_oferta=0, Estado=51 " &
                    String.Format("where id_terminal={0} and id_venta={1} and flag='P' and estado in (0,4)", Lblterminal, LblCorrelativo))
            Else
                ' InvariantCulture always writes a dot as the decimal separator, so 12.5 goes into
                ' the SQL as 12.5 and not as 12,5 under a comma locale.
                BDTools.UpdateRegistrosS(String.Format("update tbl_pedidod set porc_descuento={0}, ", por.ToString(Globalization.CultureInfo.InvariantCulture)) &
                    "Descuentos=0, id_oferta=0, Estado=51 " &
                    String.Format("where id_terminal={0} and id_venta={1} and flag='P' and estado in (0,4)", Lblterminal, LblCorrelativo))
            End If
            ' Recarga el detalle y recalcula los totales.
            BDTools.cargadetallepedido(LblCorrelativo.ToString.PadLeft(6, "0"))
            ' Totals are recalculated only after the reload, so they reflect the new discount
            ' values.
            DocumentoEmis.Totaliza()
            If por = 0 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Descuento global removido.", MessageBoxEffects.MessageType.Hability)
            ElseIf AutorizacionesPedido.AutorizacionesActivas() Then
                ' Authorizations are requested only for a nonzero discount while they are active;
                ' the returned count goes into the warning. A nonzero discount with authorizations
                ' inactive shows no status message.
                Dim pendCount As Integer = AutorizacionesPedido.SolicitarAutorizacionesPedido(Lblterminal, LblCorrelativo)
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, String.Format("Descuento global aplicado: {0} línea(s) pendientes de autorización.", pendCount), MessageBoxEffects.MessageType.Warning)
            End If
        End Using
    End Sub
    Public Sub CmdComandas()
        ' Like the split and join buttons below, this uses the pos_printercb resource as its icon.
        ComandaVenta = New Button
        ComandaVenta.Name = "CmdComandas"
        ComandaVenta.Text = "Comandar"
        EstiloBotonHerramienta(ComandaVenta, My.Resources.pos_printercb)
        DocumentoEmis.FLPOrdenes.Controls.Add(ComandaVenta)
    End Sub
    Public Sub CmdDividir()
        ' Created only in table mode (ModoTrabajo 1) from CargaEdiciones.
        DividirVenta = New Button
        DividirVenta.Name = "CmdDividir"
        DividirVenta.Text = "Dividir cuenta"
        EstiloBotonHerramienta(DividirVenta, My.Resources.pos_printercb)
        DocumentoEmis.FLPOrdenes.Controls.Add(DividirVenta)
    End Sub

    Public Sub CmdUnirMesas()
        ' Created only in table mode (ModoTrabajo 1) from CargaEdiciones.
        UnirMesasVenta = New Button
        UnirMesasVenta.Name = "CmdUnirMesas"
        UnirMesasVenta.Text = "Unir mesas"
        EstiloBotonHerramienta(UnirMesasVenta, My.Resources.pos_printercb)
        DocumentoEmis.FLPOrdenes.Controls.Add(UnirMesasVenta)
    End Sub

    ' Une otras mesas a la cuenta abierta de la mesa actual; la cuenta debe
    ' tener ya algún producto.
    Private Sub UnirMesasVenta_Click(ByVal sender As Object, ByVal e As EventArgs) Handles UnirMesasVenta.Click
        Try
            Dim idT As Integer = CInt(Val(Lblterminal.ToString))
            Dim idV As Integer = CInt(Val(LblCorrelativo.ToString))
            ' The current table id comes from the LblMesa text; an empty or non-numeric text gives
            ' 0 and stops the join.
            Dim idMesaAct As Integer = CInt(Val(DocumentoEmis.LblMesa.Text.Trim))
            If idT = 0 OrElse idV = 0 OrElse idMesaAct = 0 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Abra primero una cuenta en una mesa para poder unir otras.", MessageBoxEffects.MessageType.Warning)
                Exit Sub
            End If
            ' The order must have at least one tbl_particiones row with estado 1 before other
            ' tables can be joined to it.
            Dim tienePos As Double = Val(BuscarDato("select count(*) from tbl_particiones where id_terminal=" & idT &
                " and id_venta=" & idV & " and estado=1", 0))
            If tienePos = 0 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Agregue primero un producto a la mesa; luego podrá unir otras mesas a la cuenta.", MessageBoxEffects.MessageType.Warning)
                Exit Sub
            End If
            Using frm As New frmUnirMesas(idT, idV, idMesaAct)
                If frm.ShowDialog(Main) = DialogResult.OK Then
                    ' Counts the distinct active tables now linked to the order to report the
                    ' result; for example, 3 gives "3 mesas comparten esta cuenta", and 1 means no
                    ' table was added.
                    Dim nMesas As Integer = CInt(Val(BuscarDato("select count(distinct id_mesa) from tbl_pedidomesa where id_terminal=" & idT & " and id_venta=" & idV & " and estado=1", 0)))
                    If nMesas > 1 Then
                        MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, nMesas & " mesas comparten esta cuenta.", MessageBoxEffects.MessageType.Success)
                    Else
                        MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "La cuenta quedó con 1 mesa (no se unió ninguna otra).", MessageBoxEffects.MessageType.Hability)
                    End If
                End If
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("MenuEdicion.UnirMesasVenta_Click", ex, Nothing)
            MessageBox.Show(Main, "No se pudo abrir Unir mesas: " & ex.Message, "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' Dirección de entrega / destinatario de la cuenta delivery abierta
    ' (frmEntregaDelivery).
    Public Sub CmdEntregaDelivery()
        ' This builder is not part of the CargaEdiciones sequence.
        EntregaDeliveryBtn = New Button
        EntregaDeliveryBtn.Name = "CmdEntregaDelivery"
        EntregaDeliveryBtn.Text = "Entrega / Destinatario"
        ' Ícono de la moto (images\moto_delivery.png); si no existe, el de comentar.
        Dim icoEnt As Image = My.Resources.pos_comenta
        Try
            Dim rutaEnt As String = Path.Combine(My.Application.Info.DirectoryPath, "images", "moto_delivery.png")
            ' When the image file exists it replaces the pos_comenta fallback. This stream is left
            ' open, because an image made by Image.FromStream needs its stream while the image
            ' lives. Any read error keeps the fallback icon.
            If File.Exists(rutaEnt) Then icoEnt = Image.FromStream(New MemoryStream(File.ReadAllBytes(rutaEnt)))
        Catch
        End Try
        EstiloBotonHerramienta(EntregaDeliveryBtn, icoEnt)
        DocumentoEmis.FLPOrdenes.Controls.Add(EntregaDeliveryBtn)
    End Sub
    Private Sub EntregaDeliveryBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles EntregaDeliveryBtn.Click
        Try
            Dim idT As Integer = CInt(Val(Lblterminal.ToString))
            Dim idV As Integer = CInt(Val(LblCorrelativo.ToString))
            If idT = 0 OrElse idV = 0 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Abre primero la cuenta del pedido de delivery.", MessageBoxEffects.MessageType.Warning)
                Exit Sub
            End If
            ' The LblMesa text is passed as it stands and may be empty for an order without a
            ' table.
            Using frm As New frmEntregaDelivery(idT, idV, DocumentoEmis.LblMesa.Text.Trim)
                frm.ShowDialog(Main)
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("MenuEdicion.EntregaDeliveryBtn_Click", ex, Nothing)
            MessageBox.Show(Main, "No se pudo abrir la dirección de entrega: " & ex.Message, "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    Private Sub DividirVenta_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DividirVenta.Click
        Try
            Dim idT As Integer = CInt(Val(Lblterminal.ToString))
            Dim idV As Integer = CInt(Val(LblCorrelativo.ToString))
            If idT = 0 OrElse idV = 0 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Abra primero la cuenta que quiere dividir.", MessageBoxEffects.MessageType.Warning)
                Exit Sub
            End If
            ' On OK the order has been split in two, and frm.PedidoNuevo holds the number of the
            ' new order.
            Using frm As New frmDividirCuenta(idT, idV)
                If frm.ShowDialog() = DialogResult.OK Then
                    ' La mesa de la cuenta dividida quedó con dos cuentas: se muestra
                    ' el selector de cuentas de la mesa para que el cajero elija con
                    ' cuál sigue. Sin mesa (delivery) basta recargar el pedido.
                    Dim idMesaDiv As Integer = CInt(Val(BuscarDato("SELECT IFNULL(id_mesa,0) FROM tbl_pedidomesa " &
                        String.Format(" WHERE id_terminal={0} AND id_venta={1} AND estado=1 LIMIT 1", idT, idV), 0)))
                    ' The new order number is shown with six digits; for example, 146 appears as
                    ' 000146.
                    MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, String.Format("Cuenta {0:000000} creada. La mesa quedó con dos cuentas: elija con cuál sigue.", frm.PedidoNuevo), MessageBoxEffects.MessageType.Success)
                    ' Any active table linked to the order (first match) opens the table's account
                    ' picker. Without a table, the current order is reloaded and the buttons are
                    ' rebuilt through CargaEdiciones.
                    If idMesaDiv > 0 Then
                        DocumentoEmis.MostrarCuentasDeMesa(idMesaDiv)
                    Else
                        BDTools.cargadetallepedido(TipDoc & " " & idT.ToString.PadLeft(3, "0"c) & "-" & idV.ToString.PadLeft(6, "0"c))
                        CargaEdiciones()
                    End If
                End If
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("MenuEdicion.DividirVenta_Click", ex, Nothing)
            ' Errors go to the status strip, not to a message box.
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No se pudo dividir: " & ex.Message, MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub
    Private Sub ComandaVenta_click(ByVal sender As Object, ByVal e As EventArgs) Handles ComandaVenta.Click
        Dim idT As Integer = CInt(Val(Lblterminal.ToString))
        Dim idV As Integer = CInt(Val(LblCorrelativo.ToString))
        ' Label for the kitchen order: description and area of the first table linked to the
        ' order, or an empty string when there is none.
        Dim consumo As String = BuscarDato("SELECT IFNULL((SELECT CONCAT(r.descripcion,' ',r.AREA) FROM tbl_pedidomesa m " &
            " INNER JOIN vw_mesas r ON m.id_mesa=r.id " &
            String.Format(" WHERE m.id_terminal={0} AND m.id_venta={1} LIMIT 1),'')", idT, idV), 0)
        ' ComandasService.Emitir sends what is still pending for the order and reports counts and
        ' problems in a Resultado.
        Dim r As ComandasService.Resultado = ComandasService.Emitir(idT, idV, consumo, BDTools._usuarioLogueado)
        If r.NadaPendiente Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No hay nada nuevo para comandar: ya se envio todo lo del pedido.", MessageBoxEffects.MessageType.Hability)
        Else
            Dim resumen As New System.Text.StringBuilder
            ' Builds the summary from the nonzero counts; for example, 3 issued, 2 printed and 1
            ' sent to the monitor give "3 comanda(s) · 2 impresa(s) · 1 al monitor".
            If r.Emitidas > 0 Then
                resumen.Append(String.Format("{0} comanda(s)", r.Emitidas))
                If r.Impresas > 0 Then resumen.Append(String.Format(" · {0} impresa(s)", r.Impresas))
                If r.AMonitor > 0 Then resumen.Append(String.Format(" · {0} al monitor", r.AMonitor))
            End If
            ' At most the first 12 problems are listed. The icon is Warning when some kitchen
            ' orders went out and Error when none did.
            If r.Problemas.Count > 0 Then
                ' Si hubo problemas al comandar, se listan para que el mozo los
                ' revise y repita el Comandar.
                MessageBox.Show(Main,
                    If(r.Emitidas > 0, resumen.ToString & "." & vbCrLf & vbCrLf, "") & "Revise esto:" & vbCrLf & vbCrLf &
                    String.Join(vbCrLf, r.Problemas.Take(12).Select(Function(x) "    - " & x)),
                    "Comandar", MessageBoxButtons.OK,
                    If(r.Emitidas > 0, MessageBoxIcon.Warning, MessageBoxIcon.Error))
            Else
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, resumen.ToString & ".", MessageBoxEffects.MessageType.Success)
            End If
            ' Runs whenever something was pending, even if problems were reported.
            DocumentoEmis.NuevaOrden()
        End If
    End Sub

#Region "Modificadores"

    ''' <summary>
    ''' Kept in its own region; created only in table mode (ModoTrabajo 1) from CargaEdiciones.
    ''' </summary>
    Private WithEvents ModificarVenta As Button
    ''' <summary>
    ''' Sequence of the line last evaluated by ActualizarBotonModificadores; -1 forces the next call
    ''' to evaluate again.
    ''' </summary>
    Private _secModificadores As Integer = -1

    Public Sub CmdModificadores()
        ModificarVenta = New Button
        ModificarVenta.Name = "CmdModificadores"
        ModificarVenta.Text = "Modificadores"
        EstiloBotonHerramienta(ModificarVenta, My.Resources.pos_comenta)
        ' Stays disabled until ActualizarBotonModificadores finds groups for the selected article.
        ModificarVenta.Enabled = False
        DocumentoEmis.FLPOrdenes.Controls.Add(ModificarVenta)
        ' Reset so the update below is not skipped because the sequence matches a value from an
        ' earlier rebuild.
        _secModificadores = -1
        ActualizarBotonModificadores()
    End Sub

    ' Código del artículo de la línea actualmente seleccionada (para no duplicar
    ' la consulta en todo el módulo). Vacío si no hay línea.
    Private Function ArticuloDeLineaActual() As String
        ' Besides returning the code, this writes the parsed row Tag into ItemSec; a Tag of " 7 "
        ' becomes 7. If the Tag does not parse, ItemSec keeps its previous value and an empty
        ' string is returned.
        Try
            If DocumentoEmis.Lstorden Is Nothing Then Return ""
            If DocumentoEmis.Lstorden.CurrentRow Is Nothing Then Return ""
            If DocumentoEmis.Lstorden.CurrentRow.Tag Is Nothing Then Return ""
            Dim linea As Integer
            If Integer.TryParse(DocumentoEmis.Lstorden.CurrentRow.Tag.ToString.Trim, linea) = False Then Return ""
            ItemSec = linea
            ' Looks up the article of that sequence in the open order; the result is trimmed, so a
            ' padded code matches the Length checks in the callers.
            Return Convert.ToString(BuscarDato("select ifnull(id_articulo,'') from tbl_pedidod where id_terminal=" & CInt(Val(Lblterminal.ToString)) & " and id_venta=" & CInt(Val(LblCorrelativo.ToString)) & " and secuencia=" & linea, 0)).Trim
        Catch
            Return ""
        End Try
    End Function

    ' El botón de modificadores sólo se habilita si la línea seleccionada tiene
    ' grupos configurados; muestra cuántos ya eligió.
    Public Sub ActualizarBotonModificadores()
        If ModificarVenta Is Nothing OrElse ModificarVenta.IsDisposed Then Exit Sub
        ' No se reacciona mientras se está cargando el pedido
        ' (DocumentoEmis.LblVendedor.Tag = "Cargando").
        Try
            ' A Tag error is swallowed and the update continues.
            If Convert.ToString(DocumentoEmis.LblVendedor.Tag) = "Cargando" Then Exit Sub
        Catch
        End Try
        ' An empty article means no usable line is selected; the cache is reset and the button
        ' returns to its disabled default.
        Dim art As String = ArticuloDeLineaActual()
        If art.Length = 0 Then
            _secModificadores = -1
            ModificarVenta.Enabled = False
            ModificarVenta.Text = "Modificadores"
            Exit Sub
        End If
        ' The same line is not queried again on repeated selection events; callers that need a
        ' fresh count set _secModificadores to -1 first.
        If ItemSec = _secModificadores Then Exit Sub
        _secModificadores = ItemSec
        ' Resolver si el artículo tiene grupos y cuántos ya eligió. Si algo falla
        ' al consultarlo, no se propaga la excepción.
        Try
            ' Articles without modifier groups leave the button disabled with a different caption,
            ' so the user can tell this case from having no line selected.
            If frmModificadoresPedido.TieneModificadores(art) = False Then
                ModificarVenta.Enabled = False
                ModificarVenta.Text = "Sin modificadores"
                Exit Sub
            End If
            ' Counts the modifiers already chosen for this line; for example, 2 makes the caption
            ' "Modificadores (2)".
            Dim elegidos As Integer = CInt(Val(Convert.ToString(BuscarDato("select count(*) from tbl_pedidod_modificadores where id_terminal=" & CInt(Val(Lblterminal.ToString)) & " and id_venta=" & CInt(Val(LblCorrelativo.ToString)) & " and secuencia=" & ItemSec, 0))))
            ModificarVenta.Enabled = True
            ModificarVenta.Text = If(elegidos > 0, String.Format("Modificadores ({0})", elegidos), "Modificadores")
        Catch ex As Exception
            ' A failure is logged and leaves the button disabled instead of being raised to the
            ' selection event.
            EventLogHelper.LogError("MenuEdicion: no se pudo resolver el botón de modificadores", ex, Nothing)
            ModificarVenta.Enabled = False
            ModificarVenta.Text = "Sin modificadores"
        End Try
    End Sub

    ' Abre los modificadores de la posición seleccionada.
    Private Sub ModificarVenta_click(ByVal sender As Object, ByVal e As EventArgs) Handles ModificarVenta.Click
        Dim art As String = ArticuloDeLineaActual()
        If art.Length = 0 Then
            MessageBox.Show(Main, "Elija primero una posición del pedido.", "Modificadores", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Dim nomArt As String = ""
        Try
            ' The article code has its quotes doubled for the SQL literal; a failed lookup leaves
            ' the name empty and the dialog still opens.
            nomArt = Convert.ToString(BuscarDato("select ifnull(Descripcion,'') from tbl_articulos where id='" & art.Replace("'", "''") & "'", 0)).Trim
        Catch
        End Try
        Using f As New frmModificadoresPedido(CInt(Val(Lblterminal.ToString)), CInt(Val(LblCorrelativo.ToString)), ItemSec, art, nomArt)
            ' The form reports HayGrupos after construction, so the no-groups message is shown
            ' without opening the dialog.
            If f.HayGrupos = False Then
                MessageBox.Show(Main, "Este plato no tiene modificadores configurados." & vbCrLf & vbCrLf &
                    "Los grupos se crean en Modificadores y se asignan al artículo en su pestaña Modificadores.", "Modificadores", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            If f.ShowDialog(Main) = DialogResult.OK Then
                ' Se refresca el botón para que muestre cuántos modificadores
                ' quedaron elegidos.
                _secModificadores = -1
                ' The cache is reset first so the update recounts the chosen modifiers for the
                ' same line.
                ActualizarBotonModificadores()
            End If
        End Using
    End Sub

#End Region

    Public Sub CmdEditar()
        ' The caption says "Quitar posición"; EditarVenta_click deletes lines of the order.
        EditarVenta = New Button
        EditarVenta.Name = "CmdEditar"
        EditarVenta.Text = "Quitar posición"
        EstiloBotonHerramienta(EditarVenta, My.Resources.pos_quitar)
        DocumentoEmis.FLPOrdenes.Controls.Add(EditarVenta)
    End Sub
    Private Sub EditarVenta_click(ByVal sender As Object, ByVal e As EventArgs) Handles EditarVenta.Click
        ' Checks run in order: printed lock, partial payment, then
        ' DocumentoEmis.validaEliminaciondeitem; any failure stops before the confirmation prompt.
        If PedidoImpresoBloqueado() Then AvisoPedidoBloqueado() : Exit Sub
        If DocumentoEmis.ValidaPagoParcial Then Exit Sub
        If DocumentoEmis.validaEliminaciondeitem = False Then Exit Sub
        If MessageBox.Show(Main, "Desea anular el item?", "Prirorio Negocios", MessageBoxButtons.YesNo, MessageBoxIcon.Hand) = Windows.Forms.DialogResult.Yes Then
            ' The line's flag decides which rows are deleted below.
            Dim Var As String = BuscarDato("select flag from tbl_pedidod where id_terminal=" & Lblterminal & " and id_venta=" & LblCorrelativo & " and secuencia=" & ItemSec & " ", 0)
            ' CompStock is called with "L" here, before rows change, and with "C" after the detail
            ' is reloaded, so the two calls bracket the delete.
            CompStock(Lblterminal, LblCorrelativo, "L", "PD")
            ' For flag P, every row whose secu_padre equals the selected sequence is deleted. For
            ' flag V, only the selected sequence is deleted, and only in estado 0, 1 or 4. Any
            ' other flag deletes nothing, but the reload and CompStock still run.
            If Var = "P" Then
                BDTools.UpdateRegistrosS("delete from tbl_pedidod where id_terminal=" & Lblterminal & " and id_venta=" & LblCorrelativo & " and secu_padre='" & ItemSec & "' ")
            ElseIf Var = "V" Then
                ' Sólo se borran las posiciones en estado 0, 1 o 4.
                BDTools.UpdateRegistrosS("delete from tbl_pedidod where id_terminal=" & Lblterminal & " and id_venta=" & LblCorrelativo & " and secuencia=" & ItemSec & " and estado in (0,1,4)")
            End If
            BDTools.cargadetallepedido(LblCorrelativo.ToString.PadLeft(6, "0"))
            DocumentoEmis.Totaliza()
            CompStock(Lblterminal, LblCorrelativo, "C", "PD")
        End If
    End Sub
    Public Sub CmdBonificar()
        ' The caption starts as "Bonificar venta" and is replaced by the SI/NO text on the first
        ' click.
        BonificarVenta = New Button
        BonificarVenta.Name = "CmdBonificarTool"
        BonificarVenta.Text = "Bonificar venta"
        ' Ícono específico de bonificar.
        EstiloBotonHerramienta(BonificarVenta, My.Resources.pos_gift)
        DocumentoEmis.FLPOrdenes.Controls.Add(BonificarVenta)
    End Sub
    Private Sub BonificarVenta_click(ByVal sender As Object, ByVal e As EventArgs) Handles BonificarVenta.Click
        ' Toggles BDTools.Forma between P and V and shows the new state on the clicked button. Any
        ' other value leaves both unchanged. Focus then returns to TextBox1 for the next entry.
        If BDTools.Forma = "P" Then
            BDTools.Forma = "V"
            sender.Text = "Bonificar [SI]"
        ElseIf BDTools.Forma = "V" Then
            BDTools.Forma = "P"
            sender.Text = "Bonificar [NO]"
        End If
        DocumentoEmis.TextBox1.Focus()
    End Sub
    Public Sub CmdComentarios()
        ComentarVenta = New Button
        ComentarVenta.Name = "CmdComentarios"
        ComentarVenta.Text = "Observaciones"
        EstiloBotonHerramienta(ComentarVenta, My.Resources.pos_comenta)
        DocumentoEmis.FLPOrdenes.Controls.Add(ComentarVenta)
    End Sub
    Private Sub ComentarVenta_click(ByVal sender As Object, ByVal e As EventArgs) Handles ComentarVenta.Click
        ' Opens the default Comentarios form instance as a modal dialog.
        Comentarios.ShowDialog()
    End Sub
    Public Sub CmdAutoriza()
        AutorizaVenta = New Button
        AutorizaVenta.Name = "Cmdautoriza"
        AutorizaVenta.Text = "Autorizaciones"
        EstiloBotonHerramienta(AutorizaVenta, My.Resources.pos_autorizar)
        DocumentoEmis.FLPOrdenes.Controls.Add(AutorizaVenta)
    End Sub
    Private Sub AutorizaVenta_click(ByVal sender As Object, ByVal e As EventArgs) Handles AutorizaVenta.Click
        Try
            ' Registers requests first, then checks for pending ones. A new request with nothing
            ' pending gives only the status message; the information box appears only when no
            ' requests were made and nothing is pending.
            Dim solicitudes As Integer = AutorizacionesPedido.SolicitarAutorizacionesPedido(Lblterminal, LblCorrelativo)
            If solicitudes > 0 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, String.Format("Se registraron {0} solicitud(es) de autorización.", solicitudes), MessageBoxEffects.MessageType.Hability)
            End If
            If AutorizacionesPedido.HayPendientes(Lblterminal, LblCorrelativo) Then
                If MessageBox.Show(Main, "Hay solicitudes pendientes en este pedido." & vbCrLf &
                                   "¿Un Administrador/Gerencia desea aprobarlas AHORA en este equipo?",
                                   "Autorizaciones", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    ' Local approval opens only after the Yes answer.
                    Using fAut As New frmAutorizarLocal(Lblterminal, LblCorrelativo)
                        fAut.ShowDialog(Main)
                    End Using
                End If
            ElseIf solicitudes = 0 Then
                MessageBox.Show(Main, "No hay solicitudes pendientes para autorizar.", "Autorizaciones", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            EventLogHelper.LogError("MenuEdicion.AutorizaVenta_click", ex, Nothing)
            MessageBox.Show(Main, "Error en autorizaciones: " & ex.Message, "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Public Sub CmdCobranzaCaja()
        CobrarFinalizar = New Button
        CobrarFinalizar.Name = "CmdCobranzaCaja"
        CobrarFinalizar.Text = "Cobrar y finalizar"
        ' Created only when CargaEdiciones allows it for the user's role, profile or access.
        EstiloBotonHerramienta(CobrarFinalizar, My.Resources.pos_paymentF)
        DocumentoEmis.FLPOrdenes.Controls.Add(CobrarFinalizar)
    End Sub
    Private Sub CobrarFinalizar_click(ByVal sender As Object, ByVal e As EventArgs) Handles CobrarFinalizar.Click
        ' DocumentoEmis.VerificarCaja is checked first; if it fails, nothing else is checked.
        If DocumentoEmis.VerificarCaja = False Then Exit Sub
        If DocumentoEmis.Lstorden.Rows.Count = 0 Then
            MessageBox.Show(Main, "No tiene Items el pedido", "AVISO", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' Pending authorizations are checked twice: through AutorizacionesPedido and then by
        ' counting detail lines with estado 1 directly.
        If AutorizacionesPedido.HayPendientes(Lblterminal, LblCorrelativo) Then
            MessageBox.Show(Main, "Hay posiciones que requieren autorización y no es posible emitir comprobante." & vbCrLf &
                           "Use el botón [Autorizaciones] para enviarlas o aprobarlas localmente.",
                           "Autorizaciones pendientes", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Dim pendientesAut As Integer = CInt(Val(BuscarDato(String.Format("select count(*) from tbl_pedidod where id_terminal={0} and id_venta={1} and estado=1", Lblterminal, LblCorrelativo), 0)))
        If pendientesAut > 0 Then
            MessageBox.Show(Main, String.Format("Hay {0} posición(es) pendientes de autorizar (rebaja/regalo).", pendientesAut) & vbCrLf & "Use el botón [Autorizaciones] para solicitar la aprobación.", "Autorizaciones pendientes", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' Bonificaciones (regalos): obligatorio confirmarlas para cobrar. Si ya
        ' fueron confirmadas en una apertura previa se pasa al siguiente paso.
        Dim idTPago As Integer = CInt(Val(Lblterminal.ToString))
        Dim idVPago As Integer = CInt(Val(LblCorrelativo.ToString))
        Dim refPago As String = String.Format("PD {0:000}-{1:000000}", idTPago, idVPago)
        If BonifAut.EstaAutorizada(idTPago, idVPago) = False Then
            If frmConfirmarBonificaciones.Confirmar(Main, idTPago, idVPago, refPago) = False Then Exit Sub
            BonifAut.Autorizar(idTPago, idVPago)
        End If
        ' The header is saved before the balance below reads the venta column from it.
        DocumentoEmis.EditaHeader()
        Dim Dbase As New DataSet
        ' Balance is the header venta minus the sum of tbl_pagoacuenta amounts for the order, with
        ' no payments counting as 0. For example, a venta of 80 with payments of 50 and 30 gives
        ' 0.
        Dbase = BDTools.CargaDS("select (venta-ifnull((select sum(monto) from tbl_pagoacuenta b where b.id_terminal=a.id_terminal and b.pedido=a.id_venta),0)) h  from tbl_pedidoh a where a.id_terminal=" & Lblterminal & " and a.id_venta=" & LblCorrelativo & "")
        If Dbase.Tables(0).Rows.Count = 1 Then
            ' A balance of zero or less means nothing is left to pay. On Yes the header is set to
            ' estado 6; in table mode the table is freed and the table view reloaded, and then the
            ' ticket and the pending orders are refreshed. The method returns here whether the
            ' answer is Yes or No.
            If Dbase.Tables(0).Rows(0)(0) <= 0 Then
                If MessageBox.Show(Main, "Se finalizará el pedido no hay pendiente de pago", "CUIDADO", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Yes Then
                    BDTools.UpdateRegistrosS("update tbl_pedidoh a set estado=6 where a.id_terminal=" & Lblterminal & " and a.id_venta=" & LblCorrelativo & "")
                    If BDTools.ModoTrabajo = 1 Then
                        BDTools.LiberarMesaDePedido(Lblterminal, LblCorrelativo, 0)
                        DocumentoEmis.MesasLoad()
                    End If
                    DocumentoEmis.TicketClear("03")
                    DocumentoEmis.CargaPedidosPendientes()
                End If
                Exit Sub
            End If
        End If
        Dbase.Dispose()
        ' Reached only when the balance is positive or the header query did not return exactly one
        ' row.
        CargaDocumentoaEmitir()
    End Sub
    ' Carga el documento a emitir
    Public Sub CargaDocumentoaEmitir()
        ' Document checks run in order and stop at the first failure, focusing the field to
        ' correct where one applies: customer id against document type, customer name, seller,
        ' unpriced B lines, pending lines, then denied lines.
        If DocumentoEmis.optFac.Checked Then
            If DocumentoEmis.TxtRuc.Text.Trim.Length <> 11 And Microsoft.VisualBasic.Left(DocumentoEmis.TxtRuc.Text, 2) <> "ND" Then
                MessageBox.Show(Main, "Hay un error en el cliente", My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                DocumentoEmis.TxtRuc.Focus()
                Exit Sub
            End If
        End If
        ' An 11-character customer id is refused on a boleta.
        If DocumentoEmis.TxtRuc.Text.Trim.Length = 11 And DocumentoEmis.optBol.Checked Then
            DocumentoEmis.TxtRuc.Focus()
            MessageBox.Show(Main, "Esta usando un RUC en una Boleta", My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' An invoice (optFac) is refused unless the customer id is exactly 11 characters long.
        If DocumentoEmis.TxtRuc.Text.Trim.Length <> 11 And DocumentoEmis.optFac.Checked Then
            DocumentoEmis.TxtRuc.Focus()
            MessageBox.Show(Main, "Ingrese un RUC válido en la factura", My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        If DocumentoEmis.LblClie.Text.Length = 0 Then
            MessageBox.Show(Main, "Hay un error en el cliente", My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            DocumentoEmis.TxtRuc.Focus()
            Exit Sub
        End If
        If DocumentoEmis.LblVendedor.Text.Length = 0 Then
            MessageBox.Show(Main, "Hay un error en el vendedor", My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            DocumentoEmis.TxtIdVen.Focus()
            Exit Sub
        End If
        ' Counts flag B lines with a price of zero or less; any such line stops the emission.
        If Val(BuscarDato("select count(id_terminal) from tbl_pedidod where id_terminal=" & Lblterminal & " and id_venta=" & LblCorrelativo & " and flag='B' and precio<=0", 0)) > 0 Then
            MessageBox.Show(Main, "Hay bonificaciones que no tienen precio", My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' Verifica estado 1: registros pendientes de autorización
        If Val(BuscarDato("select count(id_terminal) from tbl_pedidod where estado=1 and id_terminal=" & Lblterminal & " and id_venta=" & LblCorrelativo & "", 0)) > 0 Then
            MessageBox.Show(Main, "No es posible emitir comprobante, hay registros pendientes de autorizar", My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' Verifica estado 3: registros denegados, para que el usuario los reemplace
        If Val(BuscarDato("select count(id_terminal) from tbl_pedidod where estado=3 and id_terminal=" & Lblterminal & " and id_venta=" & LblCorrelativo & " ", 0)) > 0 Then
            MessageBox.Show(Main, "No es posible emitir comprobante, hay registros con autorización denegada", My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' Se verifica si ya fue facturado previamente
        Dim Dbase As New DataSet
        ' A previous sale is found by its comentarios text, built as "Pedido:" plus the padded
        ' terminal and sale; for example, "Pedido:002-000145".
        Dbase = BDTools.CargaDS("select id_venta, tipdoc,Cliente from tbl_ventah where comentarios='Pedido:" & Lblterminal.ToString.PadLeft(3, "0"c) & "-" & LblCorrelativo.ToString.PadLeft(6, "0"c) & "'")
        If Dbase.Tables(0).Rows.Count = 0 Then
            Dbase.Dispose()
            ' Not invoiced yet: the header must be in estado 0, 1, 2 or 7 and match exactly one
            ' row. TipDoc is then taken from it, and the payment methods open with the current
            ' SaldoPago and 0 as the sale number.
            Dbase = BDTools.CargaDS("select tipdoc,Cliente from tbl_pedidoh where id_terminal=" & Lblterminal & " and id_venta=" & LblCorrelativo & " and estado IN (0,1,2,7)")
            If Dbase.Tables(0).Rows.Count = 1 Then
                TipDoc = Dbase.Tables(0).Rows(0)(0).ToString.Trim
                DocumentoEmis.MostrarMediosDePago(SaldoPago, 0)
            End If
        Else
            ' Already invoiced: TipDoc comes from the tipdoc column of the sale. The last six
            ' characters of its id_venta become the sale number; for example, 2000145 gives
            ' 000145, which becomes 145. The remaining balance is Venta minus pago, or 0 when
            ' there is no match.
            TipDoc = Dbase.Tables(0).Rows(0)(1).ToString.Trim
            Dim LocPed As Integer = Microsoft.VisualBasic.Right(Dbase.Tables(0).Rows(0)(0).ToString.Trim, 6)
            SaldoPago = BuscarDato("Select ifnull((select (Venta-pago) Saldo from tbl_ventah where id_terminal=" & Lblterminal & " and id_venta=" & LocPed & " and tipdoc='" & TipDoc & "'),0)", 0)
            DocumentoEmis.MostrarMediosDePago(SaldoPago, LocPed) ' pago extemporáneo
        End If
        Dbase.Dispose()
    End Sub

End Module
