' Builds the order screen's touch panels and the state behind them: category cards for the menu,
' payment-method buttons for charging an order, dining-area tabs with table occupancy, plus
' buttons that open an order's document flow or a pending-orders PDF for the current terminal.
' Every panel view is rebuilt inside FLPOrdenes, and LimpiarFLPOrdenes empties it first, disposing
' child controls and the fonts they created. A category card click re-queries articles through
' PintarArticulos with a category filter. Choosing a payment method records the pending document
' number in _docPago, which MedioPagoClick hands to the CobrarCaja dialog. MesasLoad reloads the
' shared _mesasDataSet from DsMesas, builds area tabs from it and then calls MostrarMesasPorArea
' and IniciarAutoRefrescoMesas.
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.IO
Imports System.ServiceModel.Security
Imports System.IO.Compression
Imports Newtonsoft.Json.Linq
Imports System.Web
Imports Newtonsoft.Json
Imports Microsoft.Web.WebView2.Core
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Pkcs
Imports System.Security.Cryptography.X509Certificates

Partial Public Class DocumentoEmis
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ''' <summary>
    ''' Opens the flow view for the order currently selected on Conexion, docked as a document tab
    ''' in this form's DockPanel; any failure is logged and shown in the status strip rather than
    ''' raised.
    ''' </summary>
    Private Sub BtnVerFlujoPedido_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try

            Dim terminal As Integer = 0
            Dim correlativo As Integer = 0
            ' TryParse leaves the value at 0 when the label text is not an integer, so a blank or
            ' non-numeric selection falls into the guard below.
            Integer.TryParse(Conexion.Lblterminal.ToString(), terminal)
            Integer.TryParse(Conexion.LblCorrelativo.ToString(), correlativo)

            ' Both values must be positive; for example terminal 3 with correlativo 0 is rejected
            ' as "no order selected".
            If terminal <= 0 OrElse correlativo <= 0 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Seleccione un pedido para ver su flujo.", MessageBoxEffects.MessageType.Warning)
                Return
            End If

            Dim frm As New frmFlujoDocumento("PD", terminal, correlativo)
            frm.Show(Me.DockPanel, WeifenLuo.WinFormsUI.Docking.DockState.Document)

        Catch ex As Exception
            EventLogHelper.LogError("BtnVerFlujoPedido_Click", ex, Nothing)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"No se pudo abrir el flujo: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    ''' <summary>
    ''' Produces the pending-orders ticket for this terminal only and opens the resulting PDF in the
    ''' report viewer; errors are logged and shown, never raised.
    ''' </summary>
    Private Sub BtnPrintPendientes_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim terminal As Integer = 0
            Integer.TryParse(Conexion.Lblterminal.ToString(), terminal)

            If terminal <= 0 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No hay terminal asignada.", MessageBoxEffects.MessageType.Warning)
                Return
            End If

            Dim generador As New PdfPedidosPendientesTicket()
            ' The generator returns the path of the file it wrote, and the viewer opens that path
            ' directly.
            Dim ruta As String = generador.GenerarTicket(terminal)

            FormReportPDFViewer.MostrarPDF(ruta, "Pedidos pendientes - Terminal " & terminal, Me.DockPanel)

        Catch ex As Exception
            EventLogHelper.LogError("BtnPrintPendientes_Click", ex, Nothing)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"No se pudo generar el ticket: {ex.Message}", MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    Private Sub btnMenuOrder_Click(sender As Object, e As EventArgs) Handles btnMenuOrder.Click
        LimpiarFLPOrdenes()
        CategoriasLoad()
    End Sub

    ''' <summary>
    ''' Empties FLPOrdenes and frees every font its children created, so that repeatedly rebuilding
    ''' the panel does not leak GDI font handles.
    ''' </summary>
    Friend Sub LimpiarFLPOrdenes()
        Dim fuentes As New List(Of Font)
        ' Fonts must be collected before the controls are disposed, while the control tree is
        ' still intact to walk.
        ReunirFuentes(FLPOrdenes, fuentes)
        ' Runs backwards because disposing a control removes it from its parent's collection;
        ' counting upward would skip every other control.
        For i As Integer = FLPOrdenes.Controls.Count - 1 To 0 Step -1
            FLPOrdenes.Controls(i).Dispose()
        Next
        FLPOrdenes.Controls.Clear()
        ' Fonts are released only after their controls are gone, so no live control still draws
        ' with a disposed font.
        For Each f As Font In fuentes
            f.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Recursively gathers each distinct font found anywhere under padre, skipping fonts identical
    ''' to the parent's.
    ''' </summary>
    Private Sub ReunirFuentes(ByVal padre As Control, ByVal fuentes As List(Of Font))
        For Each c As Control In padre.Controls
            ' A child that inherits its font returns the parent's instance, so the reference check
            ' keeps inherited fonts out; Contains stops a shared font from being disposed twice.
            If c.Font IsNot padre.Font AndAlso Not fuentes.Contains(c.Font) Then fuentes.Add(c.Font)
            ReunirFuentes(c, fuentes)
        Next
    End Sub

    Private Sub btnCloseOrder_Click(sender As Object, e As EventArgs) Handles btnCloseOrder.Click
        Me.Close()
    End Sub
    Private Sub btnMinimizar_Click(sender As Object, e As EventArgs)
        Me.WindowState = FormWindowState.Minimized
    End Sub

    ''' <summary>
    ''' Rebuilds the panel as one coloured card per menu category, each showing how many of its
    ''' articles are on the menu.
    ''' </summary>
    Public Sub CategoriasLoad()

        Dim dts As New DataSet
        ' Lists only categories that own at least one article present in tbl_menurest, and counts
        ' just those articles; a category whose articles are all off the menu is left out
        ' entirely.
        dts = BDTools.CargaDS("select c.id, c.Descripcion, (select count(*) from tbl_articulos a where a.id_categorias=c.id and a.id in (select id_articulo from tbl_menurest)) as cant from tbl_categorias c where c.id in (select id_categorias from tbl_articulos where id in(select id_articulo from tbl_menurest)) group by c.id, c.Descripcion ORDER BY c.Descripcion")

        LimpiarFLPOrdenes()

        If dts.Tables(0).Rows.Count > 0 Then
            For i As Integer = 0 To dts.Tables(0).Rows.Count - 1
                Dim idCat As String = dts.Tables(0).Rows(i).Item(0).ToString()
                Dim nombreCat As String = dts.Tables(0).Rows(i).Item(1).ToString().Trim()
                ' Val returns 0 for an empty or non-numeric count instead of throwing.
                Dim cantidad As Integer = CInt(Val(dts.Tables(0).Rows(i).Item(2).ToString()))
                Dim colorCat As Color = ColorCategoriaPorId(CInt(Val(idCat)))
                FLPOrdenes.Controls.Add(CrearTarjetaCategoria(idCat, nombreCat, cantidad, colorCat))
            Next
        End If

        dts.Dispose()

        ' Adds a hidden CustomButton named "Cmdz" after the cards; its Click is handled by
        ' s1_click, which routes to AddCategoria.
        s = New CustomButton
        s.Name = "Cmdz"
        s.Visible = False
        FLPOrdenes.Controls.Add(s)
    End Sub

    ''' <summary>
    ''' Returns an opaque colour whose three channels are each drawn from 0 to 255, because the
    ''' upper bound of Next is exclusive.
    ''' </summary>
    Private Function RandomColor() As System.Drawing.Color
        Dim colorRandom As System.Random = New System.Random()
        Return System.Drawing.Color.FromArgb(colorRandom.Next(0, 256), colorRandom.Next(0, 256), colorRandom.Next(0, 256))
    End Function

    ''' <summary>
    ''' Picks a palette colour by position, wrapping around so any non-negative index maps to an
    ''' entry.
    ''' </summary>
    Private Function ColorCategoria(indice As Integer) As Color
        Return _paletaCategorias(indice Mod _paletaCategorias.Length)
    End Function

    ''' <summary>
    ''' The category id chooses the colour, so a category keeps the same colour across reloads
    ''' regardless of sort order; with an 8-entry palette, id 13 maps to entry 5.
    ''' </summary>
    Private Function ColorCategoriaPorId(idCat As Integer) As Color
        Return _paletaCategorias(Math.Abs(idCat) Mod _paletaCategorias.Length)
    End Function

    ''' <summary>
    ''' Builds one category card: a coloured 150x96 outer panel whose white inner panel, inset 2
    ''' pixels, leaves a 2-pixel accent border.
    ''' </summary>
    Private Function CrearTarjetaCategoria(idCat As String, nombre As String,
                                           cant As Integer, acento As Color) As Panel
        Dim navy As Color    = Color.FromArgb(44, 62, 80)
        Dim outer As New Panel() With {
            .Name      = "Cmd" & idCat, .Tag = idCat,
            .Text      = nombre,
            .Width     = 150, .Height = 96,
            .Margin    = New Padding(6),
            .BackColor = acento,
            .Cursor    = Cursors.Hand}

        Dim inner As New Panel() With {
            .Width     = outer.Width - 4, .Height = outer.Height - 4,
            .Left      = 2, .Top = 2,
            .BackColor = Color.White, .Cursor = Cursors.Hand}

        Dim lblName = New Label() With {
            .Dock      = DockStyle.Top, .Height    = 32,
            .Text      = nombre.ToUpper(), .BackColor = acento,
            .ForeColor = Color.White, .TextAlign    = ContentAlignment.MiddleCenter,
            .Font      = New Font("Segoe UI Semibold", 9.5F, FontStyle.Bold),
            .Padding   = New Padding(4, 0, 4, 0), .AutoEllipsis = True,
            .Cursor    = Cursors.Hand}

        ' The count label begins at y=36, just below the 32-pixel name band, and the caption below
        ' it runs from 68 to 84, inside the inner panel's 92-pixel height.
        Dim lblCant = New Label() With {
            .Text      = cant.ToString(), .Font = New Font("Segoe UI", 22.0F, FontStyle.Bold),
            .ForeColor = acento, .TextAlign = ContentAlignment.MiddleCenter,
            .Location  = New Point(0, 36), .Size = New Size(inner.Width, 32),
            .BackColor = Color.Transparent, .Cursor = Cursors.Hand}

        ' Only a count of exactly 1 takes the singular caption, so 0 reads "productos".
        Dim lblSub = New Label() With {
            .Text      = If(cant = 1, "producto", "productos"),
            .Font      = New Font("Segoe UI", 8.0F, FontStyle.Regular),
            .ForeColor = Color.FromArgb(120, 120, 120), .TextAlign = ContentAlignment.MiddleCenter,
            .Location  = New Point(0, 68), .Size = New Size(inner.Width, 16),
            .BackColor = Color.Transparent, .Cursor = Cursors.Hand}

        inner.Controls.Add(lblCant)
        inner.Controls.Add(lblSub)
        inner.Controls.Add(lblName)
        outer.Controls.Add(inner)

        ' Each piece of the card gets the same handler, because a click lands on the innermost
        ' control under the cursor, not on the outer panel.
        For Each ctrl As Control In New Control() {outer, inner, lblName, lblCant, lblSub}
            AddHandler ctrl.Click, AddressOf CategoriaCard_Click
        Next

        Return outer
    End Function

    ''' <summary>
    ''' Resolves which card was clicked from whichever inner part raised the event, then loads that
    ''' category's articles.
    ''' </summary>
    Private Sub CategoriaCard_Click(sender As Object, e As EventArgs)
        Dim card As Control = CType(sender, Control)
        ' Climbs the parent chain to the first Panel whose name starts with "Cmd"; only the outer
        ' card panel is named that way, so the unnamed inner panel and the labels are passed over.
        While card IsNot Nothing AndAlso
              Not (TypeOf card Is Panel AndAlso card.Name.StartsWith("Cmd"))
            card = card.Parent
        End While
        If card Is Nothing Then Return
        ' The Tag holds the category id as text; Val turns it into a number for the SQL filter
        ' appended to the article query.
        PintarArticulos(" and id_categorias=" & Val(card.Tag))
    End Sub

    Private Sub s1_click(sender As Object, e As EventArgs) Handles s.Click
        AddCategoria(sender)
    End Sub

    ''' <summary>
    ''' Highlights in grey every control in FLPOrdenes whose Text equals the sender's, resets all
    ''' the others, then loads articles for that sender.
    ''' </summary>
    Public Sub AddCategoria(Text As Object)

        For Each a As Object In FLPOrdenes.Controls
            ' Members are resolved late through Object, so this works for any control type in the
            ' panel.
            If a.text = Text.Text Then

                a.BackColor = Color.Gray
                a.ForeColor = Color.WhiteSmoke
            Else
                a.BackColor = Color.WhiteSmoke
                a.ForeColor = Color.Gray
            End If
        Next

        ArticulosLoad(Text)
    End Sub

    ''' <summary>
    ''' Switches the panel to payment-method buttons for charging the current order; saldo is not
    ''' read here, and docNum is kept for MedioPagoClick.
    ''' </summary>
    Public Sub MostrarMediosDePago(ByVal saldo As Double, ByVal docNum As Integer)

        ' Any exception while taking the lock is swallowed and charging continues as if the lock
        ' had been granted.
        Try
            ' Only one terminal may charge a given order at a time. When the lock is refused, the
            ' message names the holder from bloqueo.Detalle.
            Dim bloqueo As BloqueoPedido.Resultado =
                BloqueoPedido.Tomar(CInt(Val(Conexion.Lblterminal.ToString)),
                                   CInt(Val(Conexion.LblCorrelativo.ToString)))
            If Not bloqueo.Concedido Then
                System.Windows.Forms.MessageBox.Show(Main,
                    $"Esta cuenta la está cobrando {bloqueo.Detalle}." & vbCrLf & vbCrLf &
                    "Espere a que esa terminal termine para poder cobrarla aquí.",
                    "La cuenta está en cobro en otra terminal",
                    System.Windows.Forms.MessageBoxButtons.OK,
                    System.Windows.Forms.MessageBoxIcon.Information)
                Return
            End If
        Catch
        End Try
        ' Stops here when the delivery check for this terminal and order does not pass.
        If Not DeliveryEntrega.AsegurarEntregaParaEmision(Conexion.Lblterminal,
                                                          Conexion.LblCorrelativo) Then Return

        Try
            ' Adds the optional image column on first use; a failure is ignored, and the reading
            ' code below checks that the column exists.
            BDTools.UpdateRegistrosS("ALTER TABLE tbl_metodos ADD COLUMN IF NOT EXISTS imagen LONGBLOB NULL")
        Catch
        End Try

        ' Clears the panel before the new buttons are added, which also frees the fonts of the
        ' previous view.
        LimpiarFLPOrdenes()

        Dim btnVolver As New Button() With {
            .Text      = "◀  Volver",
            .Width     = 168, .Height    = 108,
            .FlatStyle = FlatStyle.Flat,
            .BackColor = Color.FromArgb(236, 239, 243),
            .ForeColor = Color.FromArgb(70, 78, 90),
            .Font      = New Font("Segoe UI Semibold", 10, FontStyle.Bold),
            .Margin    = New Padding(7),
            .TextAlign = ContentAlignment.MiddleCenter,
            .Cursor    = Cursors.Hand
        }
        btnVolver.FlatAppearance.BorderSize  = 1
        btnVolver.FlatAppearance.BorderColor = Color.FromArgb(214, 219, 225)
        ' Going back asks MenuEdicion to reload its editions.
        AddHandler btnVolver.Click, Sub()
                                        MenuEdicion.CargaEdiciones()
                                    End Sub
        FLPOrdenes.Controls.Add(btnVolver)

        ' Lists active methods with GRUPO=0; the coupon method appears only while at least one
        ' coupon with Estado=0 exists that has no expiry date or has not yet expired.
        Dim dts As DataSet = BDTools.CargaDS(
            "Select id, descripcion, imagen from tbl_metodos " &
            "where estado=1 AND GRUPO=0 AND (id <> " & CuponService.MEDIO_CUPON &
            " OR EXISTS(SELECT 1 FROM tbl_cuponh " &
            "WHERE Estado=0 AND (Vencimiento IS NULL OR Vencimiento>=CURDATE()))) order by descripcion")
        If dts IsNot Nothing AndAlso dts.Tables(0).Rows.Count > 0 Then
            For Each row As DataRow In dts.Tables(0).Rows
                Dim idMedio As Integer = CInt(row("id"))
                Dim nombre As String   = row("descripcion").ToString()

                ' The image stays Nothing when the column is absent, NULL or not a byte array.
                Dim bytes As Byte() = Nothing
                If dts.Tables(0).Columns.Contains("imagen") AndAlso
                   Not IsDBNull(row("imagen")) Then
                    bytes = TryCast(row("imagen"), Byte())
                End If

                ' The If operator falls back to MediosPago.Icono whenever ImagenMedioPago returns
                ' Nothing, so a method without a usable stored image still gets an icon.
                Dim btnMedio = New Button() With {
                    .Tag       = idMedio, .Text      = nombre,
                    .Width     = 168, .Height    = 108,
                    .FlatStyle = FlatStyle.Flat,
                    .BackColor = Color.White,
                    .ForeColor = Color.FromArgb(33, 73, 117),
                    .Font      = New Font("Segoe UI Semibold", 9.5F, FontStyle.Bold),
                    .Margin    = New Padding(7), .TextAlign  = ContentAlignment.BottomCenter,
                    .ImageAlign = ContentAlignment.TopCenter, .TextImageRelation = TextImageRelation.ImageAboveText,
                    .Padding   = New Padding(4, 12, 4, 8),
                    .Image     = If(ImagenMedioPago(bytes), MediosPago.Icono(idMedio, nombre, 48)),
                    .Cursor    = Cursors.Hand}
                btnMedio.FlatAppearance.BorderSize      = 1
                btnMedio.FlatAppearance.BorderColor     = Color.FromArgb(221, 226, 232)
                btnMedio.FlatAppearance.MouseOverBackColor = Color.FromArgb(240, 246, 252)
                btnMedio.FlatAppearance.MouseDownBackColor = Color.FromArgb(226, 236, 247)
                AddHandler btnMedio.Click, AddressOf MedioPagoClick
                FLPOrdenes.Controls.Add(btnMedio)
            Next
        End If
        If dts IsNot Nothing Then dts.Dispose()
        ' Set only after the buttons are built; a later click reads it to know whether an issued
        ' document is being paid.
        _docPago = docNum
    End Sub

    ' Document already issued whose balance is being paid late (0 for an order still to issue).
    Private _docPago As Integer = 0

    ' A payment button opens the issue dialog already set on its method: the dialog takes the
    ' payments, issues the document from the order and prints it.
    Private Sub MedioPagoClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim btnMedio As Button = DirectCast(sender, Button)
        Dim fCobro As New CobrarCaja
        fCobro.LoadPayments(CInt(btnMedio.Tag), btnMedio.Text)
        ' The document number is passed only when positive, so the dialog keeps its own default
        ' for a new order.
        If _docPago > 0 Then fCobro.TxtDocumento.Text = _docPago
        fCobro.ShowDialog(Main)
    End Sub

    ''' <summary>
    ''' Decodes stored image bytes and fits them into a 48x48 bitmap, or returns Nothing for null,
    ''' empty or undecodable data.
    ''' </summary>
    Private Function ImagenMedioPago(ByVal bytes As Byte()) As Image
        If bytes IsNot Nothing AndAlso bytes.Length > 0 Then
            Try
                Using ms As New MemoryStream(bytes)
                    Using orig As Image = Image.FromStream(ms)
                        Dim T As Integer = 48
                        Dim bmp As New Bitmap(T, T)
                        Using g As Graphics = Graphics.FromImage(bmp)
                            g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                            ' The smaller scale keeps the aspect ratio: a 200x100 image gives
                            ' min(0.24, 0.48)=0.24, so it is drawn 48x24 at offset (0,12), centred
                            ' vertically.
                            Dim esc As Double = Math.Min(T / orig.Width, T / orig.Height)
                            Dim w As Integer = CInt(orig.Width * esc)
                            Dim h As Integer = CInt(orig.Height * esc)
                            g.DrawImage(orig, (T - w) \ 2, (T - h) \ 2, w, h)
                        End Using
                        ' The returned bitmap is a drawn copy, so it remains valid after the
                        ' stream and the source image are disposed.
                        Return bmp
                    End Using
                End Using
            Catch
            End Try
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Draws a 48x48 generic picture icon (frame, sun, mountain line) once and caches it; every
    ''' caller receives the same instance, so it must not be disposed by a caller.
    ''' </summary>
    Private Function PlaceholderSinImagen() As Image
        If _phSinImagen IsNot Nothing Then Return _phSinImagen
        Dim T As Integer = 48
        Dim bmp As New Bitmap(T, T)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

            Using bg As New SolidBrush(Color.FromArgb(238, 241, 245))
                g.FillRectangle(bg, 0, 0, T, T)
            End Using

            Using pn As New Pen(Color.FromArgb(190, 196, 204), 2.0F)
                g.DrawRectangle(pn, 8, 12, 32, 24)
                g.DrawEllipse(pn, 13, 17, 6, 6)
                g.DrawLines(pn, New Point() {New Point(10, 34), New Point(20, 24),
                                             New Point(27, 31), New Point(33, 25),
                                             New Point(38, 30)})
            End Using
        End Using
        _phSinImagen = bmp
        Return _phSinImagen
    End Function

    ''' <summary>
    ''' Rebuilds the dining-area tabs with live table occupancy and shows the tables of the selected
    ''' area.
    ''' </summary>
    Public Sub MesasLoad()

        Try
            ' Adds the area layout columns on first use; errors, including a server that rejects
            ' IF NOT EXISTS, are ignored.
            BDTools.UpdateRegistrosS(
                "ALTER TABLE tbl_areas " &
                "ADD COLUMN IF NOT EXISTS color varchar(9) NULL, " &
                "ADD COLUMN IF NOT EXISTS icono_prefix varchar(10) NULL, " &
                "ADD COLUMN IF NOT EXISTS orden int NULL, " &
                "ADD COLUMN IF NOT EXISTS activo tinyint NOT NULL DEFAULT 1, " &
                "ADD COLUMN IF NOT EXISTS tipo int NOT NULL DEFAULT 1")
        Catch
        End Try

        ' Reads only active dining areas (tipo=1), ordered by orden or by id when orden is NULL,
        ' with default colour and icon prefix when those are unset.
        Dim dtsAreas As DataSet = BDTools.CargaDS(
            "SELECT id, Descripcion, IFNULL(color,'#2980B9') color, " &
            "IFNULL(icono_prefix,'m_') icono_prefix " &
            "FROM tbl_areas WHERE activo=1 AND tipo=1 ORDER BY IFNULL(orden,id)")

        ' The previous table snapshot is disposed before being replaced, as each call loads a
        ' fresh one.
        If _mesasDataSet IsNot Nothing Then _mesasDataSet.Dispose()
        _mesasDataSet = DsMesas()

        panAmbientes.Controls.Clear()
        panAmbientes.BackColor = POS_TABNAVY

        ' When either query yields nothing, only area 0 is shown and the auto-refresh is not
        ' started.
        If dtsAreas Is Nothing OrElse _mesasDataSet Is Nothing Then
            MostrarMesasPorArea(0)
            Return
        End If

        If dtsAreas.Tables(0).Rows.Count = 0 Then
            MostrarMesasPorArea(0)
            dtsAreas.Dispose()
            IniciarAutoRefrescoMesas()
        Else

            ' Tabs are laid out left to right, each 110 wide with a 4-pixel gap, so the x
            ' positions run 6, 120, 234 and so on.
            Dim xPos           As Integer = 6
            Dim primeraAreaId  As Integer = 0
            Dim tabW           As Integer = 110, tabH As Integer = 52

            For i As Integer = 0 To dtsAreas.Tables(0).Rows.Count - 1
                Dim areaId  As Integer = CInt(dtsAreas.Tables(0).Rows(i)("id"))
                Dim nombre  As String  = dtsAreas.Tables(0).Rows(i)("Descripcion").ToString()
                Dim colorHex As String = dtsAreas.Tables(0).Rows(i)("color").ToString()
                Dim colorArea As Color = System.Drawing.ColorTranslator.FromHtml(colorHex)

                ' Counts this area's tables from the snapshot; only estado 1 counts as occupied,
                ' so reserved tables (estado 2) add to the total alone.
                Dim total As Integer = 0, ocupadas As Integer = 0
                If _mesasDataSet.Tables(0).Rows.Count > 0 Then
                    For Each fila As DataRow In _mesasDataSet.Tables(0).Rows
                        If CInt(fila("area")) = areaId Then
                            total += 1
                            If CInt(fila("estado")) = 1 Then ocupadas += 1
                        End If
                    Next
                End If

                ' The caption has two lines, name then occupied/total, such as "Terraza" above
                ' "2/5" for five tables with two occupied.
                Dim btn As New Button() With {
                    .Name      = "TabArea_" & areaId.ToString(),
                    .Tag       = areaId,
                    .Text      = nombre & Chr(13) & Chr(10) & CStr(ocupadas) & "/" & CStr(total),
                    .Width     = tabW, .Height    = tabH,
                    .Location  = New Point(xPos, 6),
                    .FlatStyle = FlatStyle.Flat}
                btn.FlatAppearance.BorderSize     = 0
                btn.BackColor                         = Color.White
                btn.ForeColor                         = POS_SLATE
                btn.Font                              = New Font("Segoe UI", 9, FontStyle.Bold)
                btn.Cursor                            = Cursors.Hand
                btn.TextAlign                         = ContentAlignment.MiddleCenter
                AddHandler btn.Click, AddressOf AmbienteClick
                panAmbientes.Controls.Add(btn)

                If i = 0 Then primeraAreaId = areaId
                xPos = xPos + tabW + 4
            Next

            ' The previously active area is reopened if it is still listed; otherwise the first
            ' tab's area is shown.
            Dim areaACarga As Integer = primeraAreaId
            If _idAreaActiva > 0 Then
                For Each fila As DataRow In dtsAreas.Tables(0).Rows
                    If CInt(fila("id")) = _idAreaActiva Then
                        areaACarga = _idAreaActiva
                        Exit For
                    End If
                Next
            End If
            MostrarMesasPorArea(areaACarga)
            dtsAreas.Dispose()
            IniciarAutoRefrescoMesas()
        End If
    End Sub

    ''' <summary>
    ''' Loads one row per table with its state, area styling and the figures of the open orders
    ''' linked to it, then merges joined tables.
    ''' </summary>
    Private Function DsMesas() As DataSet
        ' Estado is 1 when an active partition or an active table link points to an order header
        ' in state 1 or 2, which takes precedence over the table's own reserved state 2; otherwise
        ' it is 0. UserPedido keeps the text before the first "@" of the user id, MontoPedido sums
        ' the linked orders' totals, and MinutosOcupada is the age of the oldest linked order.
        Dim dt As DataSet = BDTools.CargaDS(
            "SELECT m.id, m.Descripcion, " &
            "       CASE WHEN EXISTS(SELECT 1 FROM tbl_particiones pt " &
                    "JOIN tbl_pedidoh h2 ON h2.id_terminal=pt.id_terminal AND h2.id_venta=pt.id_venta " &
                    "WHERE pt.id_mesa=m.id AND pt.estado=1 AND h2.Estado IN(1,2)) " &
                    "OR EXISTS(SELECT 1 FROM tbl_pedidomesa pm2 " &
                    "JOIN tbl_pedidoh h3 ON h3.id_terminal=pm2.id_terminal AND h3.id_venta=pm2.id_venta " &
                    "WHERE pm2.id_mesa=m.id AND pm2.estado=1 AND h3.Estado IN(1,2)) THEN 1 " &
            "            WHEN m.estado=2 THEN 2 " &
            "            ELSE 0 END AS estado, " &
            "       a.id AS area, " &
            "       IFNULL(a.color,'#2980B9') acolor, IFNULL(a.icono_prefix,'m_') aicono, " &
            "       IFNULL(MAX(COALESCE(SUBSTRING_INDEX(SUBSTRING_INDEX(ph.id_usuario,'@',1),'@',-1),'')),'') " &
            "       AS UserPedido, " &
            "       IFNULL(SUM(ph.Total),0) AS MontoPedido, " &
            "       IFNULL(MAX(TIMESTAMPDIFF(MINUTE, ph.FechaHora, NOW())),0) AS MinutosOcupada, " &
            "       IFNULL((SELECT COUNT(*) FROM tbl_particiones pt " &
                    "JOIN tbl_pedidoh h4 ON h4.id_terminal=pt.id_terminal AND h4.id_venta=pt.id_venta " &
                    "WHERE pt.id_mesa=m.id AND pt.estado=1 AND h4.Estado IN(1,2)),0) AS Particiones, " &
            "       IFNULL(MAX(ph.id_vendedor),'') AS Vendedor, " &
            "       IFNULL(MAX(pm.id_terminal),0) AS PedTerminal, IFNULL(MAX(pm.id_venta),0) AS PedVenta " &
            "  FROM tbl_mesas m  " &
            "  INNER JOIN tbl_areas a ON m.id_area=a.id  " &
            "  LEFT JOIN tbl_pedidomesa pm ON m.id=pm.id_mesa AND pm.estado=1  " &
            "  LEFT JOIN tbl_pedidoh ph ON pm.id_terminal=ph.id_terminal AND pm.id_venta=ph.id_venta " &
                "AND ph.Estado IN(1,2)  " &
            " GROUP BY m.id, m.Descripcion, m.estado, a.id, a.color, a.icono_prefix  " &
            " ORDER BY a.id, m.id")

        ' A grouping failure is logged and the ungrouped rows are still returned, so the table
        ' view keeps loading.
        Try
            AgruparMesasUnidas(dt)
        Catch ex As Exception
            EventLogHelper.LogError("DocumentoEmis.AgruparMesasUnidas", ex, Nothing)
        End Try
        Return dt
    End Function
End Class
