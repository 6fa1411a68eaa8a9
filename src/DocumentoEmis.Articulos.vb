' Loads menu articles for the active price list, filtered by category or by a description search,
' and rebuilds FLPOrdenes as clickable product cards. Before each rebuild the old cards are
' disposed together with their fonts and images. A click on any part of a card climbs to the
' card's container panel and passes its Tag code to AddItemTactil. AddItemTactil checks the
' terminal, table, client and seller before handing the code to AgregarItemEnter. Totaliza reads
' the order header and payments on account for Conexion.Lblterminal and Conexion.LblCorrelativo
' and refreshes the total labels.
Partial Public Class DocumentoEmis
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    Private WithEvents btnaddorder As System.Windows.Forms.Button
    ''' <summary>
    ''' Every repaint creates a new hidden button and assigns it here; because the field is
    ''' WithEvents, the Handles clause on s2_click follows the newest instance.
    ''' </summary>
    Private WithEvents s1 As CustomButton

    ' ── Paleta de diseño ──

    Public Sub ArticulosLoad(ByVal sender As Object)
        ' The sender's tag is read late-bound; Val turns an empty or non-numeric tag into 0, so
        ' the filter becomes id_categorias=0.
        PintarArticulos(" and id_categorias=" & Val(sender.tag))
    End Sub

    Public Sub ArticulosLoadSearchingHand(ByVal Dato As String)
        ' Searches shorter than four characters leave the current cards untouched.
        If Dato.Length < 4 Then Return
        ' Backslashes are doubled and single quotes doubled before the text goes inside the LIKE
        ' pattern, so "pan's" becomes '%pan''s%'.
        PintarArticulos(" and descripcion like '%" + Dato.Replace("\", "\\").Replace("'", "''") + "%'")
    End Sub

    ' Consulta artículos según filtro y los pinta como tarjetas del POS
    Private Sub PintarArticulos(ByVal filtroWhere As String)
        ' The first column falls back to the article id when EAN is empty, and that value becomes
        ' each card's Tag. Rows are limited to the current price list and to articles in
        ' tbl_menurest. The loop below reads the columns by position 0 to 6, so their order must
        ' stay as written.
        Dim dts As DataSet = BDTools.CargaDS("select case when LENGTH(ean)>0 then EAN else a.id END EAN, Descripcion, Comentarios, Precio, dscto, Imagen, IFNULL(a.id_categorias,0) id_categorias from (tbl_articulos a inner join tbl_listadepreciosdn p on a.id=p.id_articulo) where p.id=" & Conexion.ListaPrecios & filtroWhere & " and a.id in(select id_articulo from tbl_menurest) order by descripcion")
        FLPOrdenes.SuspendLayout()
        ' Runs backwards because disposing a child removes it from the Controls collection, which
        ' would shift forward indexes; this also frees the previous hidden button.
        For i As Integer = FLPOrdenes.Controls.Count - 1 To 0 Step -1
            LiberarTarjeta(FLPOrdenes.Controls(i))
        Next
        FLPOrdenes.Controls.Clear()
        FLPOrdenes.Padding = New Padding(12)
        FLPOrdenes.BackColor = POS_SAND
        ' When there is no dataset or no table, the panel is left with only the hidden button.
        If (Not dts Is Nothing) AndAlso dts.Tables.Count > 0 Then
            For Each r As DataRow In dts.Tables(0).Rows
                Dim foto As Image = Nothing
                ' A null image field fails the Byte() cast, and the card is then built without a
                ' photo.
                Try
                    foto = Conexion.Bytes_Imagen(CType(r(5), Byte()))
                Catch
                    foto = Nothing
                End Try

                ' Plus signs in the description become spaces; Val makes a non-numeric price or
                ' discount 0.
                FLPOrdenes.Controls.Add(CrearTarjetaProducto( _
                    r(0).ToString(), _
                    r(1).ToString().Trim().Replace("+", " "), _
                    r(2).ToString().Trim(), _
                    Val(r(3).ToString()), _
                    Val(r(4).ToString()), _
                    foto, _
                    ColorCategoriaPorId(CInt(Val(r(6).ToString())))))
            Next
            ' The dataset is disposed only when it was returned with tables.
            dts.Dispose()
        End If

        ' The hidden button is added last on every repaint and is freed by the next repaint's
        ' loop.
        s1 = New CustomButton
        s1.Name = "Cmdz"
        s1.Visible = False
        FLPOrdenes.Controls.Add(s1)
        ' Pairs with SuspendLayout so the panel lays out once after all cards are added.
        FLPOrdenes.ResumeLayout()
    End Sub

    ' Libera una tarjeta con sus controles hijos, fuentes de etiquetas e imágenes
    Private Sub LiberarTarjeta(ByVal c As Control)
        ' Children are freed depth-first and backwards, for the same index-shift reason as the
        ' caller.
        For i As Integer = c.Controls.Count - 1 To 0 Step -1
            LiberarTarjeta(c.Controls(i))
        Next
        ' A label without its own font shows its parent's, which is not the card's to free.
        Dim fuente As Font = If(TypeOf c Is Label AndAlso c.Font IsNot c.Parent.Font, c.Font, Nothing)
        ' The font and image references are captured before the control is disposed and are freed
        ' only afterwards.
        Dim imagen As Image = If(TypeOf c Is PictureBox, DirectCast(c, PictureBox).Image, Nothing)
        c.Dispose()
        If Not fuente Is Nothing Then fuente.Dispose()
        If Not imagen Is Nothing Then imagen.Dispose()
    End Sub

    ' Arma una tarjeta tipo POS (panel + caja blanca + título + precio + badge)
    Private Function CrearTarjetaProducto(ByVal idArt As String, ByVal nombre As String, ByVal comentario As String, ByVal precio As Double, ByVal dscto As Double, ByVal foto As Image, ByVal acento As Color) As Panel
        Dim tieneFoto As Boolean = (Not foto Is Nothing)
        ' With price 50 and discount 10, the final price is 50 - 50 * 0.10 = 45; a discount of 0
        ' keeps the price unchanged.
        Dim precioFinal As Double = If(dscto = 0, precio, precio - precio * (dscto / 100))

        ' Panel contenedor con el color de la categoría
        Dim cont As New Panel
        ' ProductoCard_Click looks for this "Cmd" name prefix on a Panel, and it forwards the Tag.
        cont.Name = "Cmd" & idArt
        cont.Tag = idArt
        cont.Text = nombre
        cont.Width = 172
        cont.Height = 106
        cont.Margin = New Padding(6)
        cont.BackColor = acento
        cont.Cursor = Cursors.Hand

        ' Caja blanca interior
        Dim caja As New Panel With {.Left = 4, .Top = 0, .Width = 168, .Height = 106, .BackColor = Color.White, .Cursor = Cursors.Hand}

        ' The title is 148 wide, or 102 with a photo, which leaves room for the 40-pixel photo
        ' placed at x = 118.
        Dim anchoTitulo As Integer = caja.Width - 20 - If(tieneFoto, 46, 0)

        ' Título (hasta 2 líneas)
        Dim lblNombre As New Label
        lblNombre.Text = nombre
        lblNombre.Font = New Font("Segoe UI Semibold", 9.75!, FontStyle.Bold)
        lblNombre.ForeColor = POS_CHARCOAL
        lblNombre.Location = New Point(10, 9)
        lblNombre.Size = New Size(anchoTitulo, 36)
        lblNombre.TextAlign = ContentAlignment.TopLeft
        lblNombre.BackColor = Color.Transparent
        lblNombre.AutoEllipsis = True
        lblNombre.Cursor = Cursors.Hand

        ' Comentario (solo si existe)
        Dim tieneComentario As Boolean = (comentario.Length > 0)
        Dim lblDesc As Label = Nothing
        If tieneComentario Then
            lblDesc = New Label
            lblDesc.Text = comentario
            lblDesc.Font = New Font("Segoe UI", 7.5!, FontStyle.Regular)
            lblDesc.ForeColor = POS_SLATE
            lblDesc.Location = New Point(10, 47)
            lblDesc.Size = New Size(caja.Width - 20, 14)
            lblDesc.BackColor = Color.Transparent
            lblDesc.AutoEllipsis = True
            lblDesc.Cursor = Cursors.Hand
        End If

        ' Precio final grande
        Dim lblPrecio As New Label
        ' FormatCurrency formats with the current culture's currency settings.
        lblPrecio.Text = FormatCurrency(precioFinal, 2)
        lblPrecio.Font = New Font("Segoe UI", 14.0!, FontStyle.Bold)
        lblPrecio.ForeColor = POS_CHARCOAL
        lblPrecio.Location = New Point(9, 72)
        lblPrecio.Size = New Size(caja.Width - 66, 28)
        lblPrecio.TextAlign = ContentAlignment.MiddleLeft
        lblPrecio.BackColor = Color.Transparent
        lblPrecio.AutoEllipsis = True
        lblPrecio.Cursor = Cursors.Hand

        caja.Controls.Add(lblNombre)
        If tieneComentario Then caja.Controls.Add(lblDesc)
        caja.Controls.Add(lblPrecio)

        ' Badge de descuento (abajo derecha dentro de la caja, si hay dscto > 0)
        Dim lblBadge As Label = Nothing
        If dscto > 0 Then
            lblBadge = New Label
            ' CInt uses banker's rounding, so a 12.5 discount shows as "-12%".
            lblBadge.Text = "-" & CInt(dscto) & "%"
            lblBadge.Font = New Font("Segoe UI Semibold", 8.0!, FontStyle.Bold)
            lblBadge.ForeColor = Color.White
            lblBadge.BackColor = POS_CORAL
            ' x = 168 - 54 = 114 keeps the badge right of the price label, which spans x = 9 to
            ' 111.
            lblBadge.Location = New Point(caja.Width - 54, 76)
            lblBadge.Size = New Size(44, 19)
            lblBadge.TextAlign = ContentAlignment.MiddleCenter
            lblBadge.Cursor = Cursors.Hand
            caja.Controls.Add(lblBadge)

            ' Precio regular tachado arriba del badge
            Dim lblPrecioRegular As New Label
            lblPrecioRegular.Text = FormatCurrency(precio, 2)
            lblPrecioRegular.Font = New Font("Segoe UI", 7.5!, FontStyle.Strikeout)
            lblPrecioRegular.ForeColor = POS_SLATE
            lblPrecioRegular.Location = New Point(caja.Width - 54, 60)
            lblPrecioRegular.Size = New Size(44, 13)
            lblPrecioRegular.TextAlign = ContentAlignment.MiddleCenter
            lblPrecioRegular.BackColor = Color.Transparent
            lblPrecioRegular.Cursor = Cursors.Hand
            caja.Controls.Add(lblPrecioRegular)

            ' The handler is attached here because this label exists only inside this block.
            AddHandler lblPrecioRegular.Click, AddressOf ProductoCard_Click
        End If

        ' Foto (opcional, esquina superior derecha)
        Dim picFoto As PictureBox = Nothing
        If tieneFoto Then
            picFoto = New PictureBox
            picFoto.Image = foto
            picFoto.SizeMode = PictureBoxSizeMode.Zoom
            picFoto.Location = New Point(caja.Width - 50, 9)
            picFoto.Size = New Size(40, 40)
            picFoto.BackColor = Color.Transparent
            picFoto.Cursor = Cursors.Hand
            caja.Controls.Add(picFoto)
            AddHandler picFoto.Click, AddressOf ProductoCard_Click
        End If

        cont.Controls.Add(caja)

        ' Todos los controles de la tarjeta responden al click
        AddHandler cont.Click, AddressOf ProductoCard_Click
        AddHandler caja.Click, AddressOf ProductoCard_Click
        AddHandler lblNombre.Click, AddressOf ProductoCard_Click
        AddHandler lblPrecio.Click, AddressOf ProductoCard_Click
        If tieneComentario Then AddHandler lblDesc.Click, AddressOf ProductoCard_Click
        ' lblBadge is non-null exactly when dscto > 0, the same condition that created it.
        If dscto > 0 Then AddHandler lblBadge.Click, AddressOf ProductoCard_Click

        Return cont
    End Function

    ' Sube el click de cualquier control de la tarjeta al Panel padre del producto
    Private Sub ProductoCard_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ctl As Control = TryCast(sender, Control)
        ' The inner white box has no name, so the loop passes it and stops at the container; if no
        ' such panel exists, ctl ends as Nothing.
        While Not (ctl Is Nothing) AndAlso Not (TypeOf ctl Is Panel AndAlso ctl.Name.StartsWith("Cmd"))
            ctl = ctl.Parent
        End While
        If ctl Is Nothing Then Return
        AddItemTactil(ctl.Tag.ToString())
    End Sub

    Private Sub s2_click(ByVal sender As Object, ByVal e As System.EventArgs) Handles s1.Click
        AddItemTactil(sender.tag)
    End Sub

    Public Sub AddItemTactil(ByVal Text As String)
        ' A terminal value of 0 means no order has been opened yet.
        If Conexion.Lblterminal = 0 Then
            MessageBox.Show(Main, "Presione el mandato de Orden Nueva en el Boton [Nuevo] o eligiendo una mesa directamente", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        ' Table mode requires ModoTrabajo = 1 and a table number above zero; in that mode no
        ' client is required.
        Dim ModoMesas As Boolean = (BDTools.ModoTrabajo = 1 AndAlso Val(LblMesa.Text.Trim()) > 0)

        If BDTools.ModoTrabajo = 1 AndAlso Not ModoMesas Then
            MessageBox.Show(Main, "Seleccione una Mesa para continuar", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        If Not ModoMesas Then
            If TxtRuc.Text.Trim.Length = 0 Then
                TxtRuc.Focus()
                MessageBox.Show(Main, "Indique un cliente para continuar", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If
        End If

        ' Both the typed seller code and the seller name label must be filled.
        If TxtIdVen.Text.ToUpper.Trim.Length = 0 Then
            TxtIdVen.Focus()
            MessageBox.Show(Main, "Indique un vendedor para continuar", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        If Me.LblVendedor.Text.Length = 0 Then
            TxtIdVen.Focus()
            MessageBox.Show(Main, "Indique un vendedor para continuar", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        If Not ModoMesas AndAlso Me.LblClie.Text.Length = 0 Then
            TxtRuc.Focus()
            MessageBox.Show(Main, "Indique un cliente para continuar", "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        ' The product code is placed in TextBox1 and then passed on through AgregarItemEnter(1).
        TextBox1.Text = Text
        AgregarItemEnter(1)
    End Sub

    Public Sub Totaliza()
        ' The labels are reset first, so they show zero when there is no header, the sale is zero,
        ' or an error occurs.
        LblMonto.Text = FormatCurrency(0, 2)
        LblDscto.Text = FormatCurrency(0, 2)
        LblAnticipos.Text = FormatCurrency(0, 2)
        Dim dts As DataSet = Nothing
        Try
            dts = BDTools.CargaDS("Select SubTotal, Impuestos, Venta, descuentos from tbl_pedidoh where id_terminal=" & Conexion.Lblterminal & " and id_venta=" & Conexion.LblCorrelativo)
            ' Exactly one header row is required; zero or several rows leave the zero values.
            If (Not dts Is Nothing) AndAlso dts.Tables.Count > 0 AndAlso dts.Tables(0).Rows.Count = 1 Then
                Dim Venta As Double = 0
                ' TryParse parses with the current culture and leaves 0 when the text can't be
                ' parsed.
                Double.TryParse(dts.Tables(0).Rows(0)(2).ToString(), Venta)
                If Venta > 0 Then
                    LblMonto.Text = FormatCurrency(Venta, 2)
                    Dim Dscto As Double = 0
                    Double.TryParse(dts.Tables(0).Rows(0)(3).ToString(), Dscto)
                    LblDscto.Text = FormatCurrency(Dscto, 2)
                    ' Advances are the sum of payments on account for the same terminal and order,
                    ' or 0 when there are none.
                    LblAnticipos.Text = FormatCurrency(CDbl(Conexion.BuscarDato("select ifnull((select sum(monto) Monto from tbl_pagoacuenta where id_terminal=" & Conexion.Lblterminal & " and pedido=" & Conexion.LblCorrelativo & "),0)", 0)), 2)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(Main, ex.Message, "Prirorio Negocios", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The Finally block disposes the dataset whether the query succeeded or threw.
            If Not dts Is Nothing Then
                dts.Dispose()
            End If
        End Try
    End Sub

    Private Sub DocumentoEmis_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        Refresh()
    End Sub

    Private Sub DocumentoEmis_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Table auto-refresh is stopped before the form's resources are released.
        DetenerAutoRefrescoMesas()
        MyBase.Dispose()
    End Sub

End Class
