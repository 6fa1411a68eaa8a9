''' <summary>
''' Lets the user pick an article by code and add it, with a quantity, as a line of the guide open
''' in Guiadoc. Each change to the code looks the article up and loads its tax id, inventory flag,
''' description and unit. It also reads the available stock in the guide's warehouse
''' (Guiadoc.DtAlm.Tag) and colors the labels yellow on a match or red otherwise. ValidaCant enables
''' the accept button only for a found article with a positive quantity. Accepting rechecks stock,
''' inserts a tbl_guiasd row or overwrites an existing one for the same article, clears the inputs
''' and calls Guiadoc.Cargar.
''' </summary>
Public Class GuiaItem
    Dim CodPadre As String = ""
    ''' <summary>
    ''' Id of the article found by the last code lookup, or an empty string when none matched;
    ''' ValidaCant and CmdAceptar_Click treat empty as no article selected.
    ''' </summary>
    Dim id_articulo As String = ""
    Dim id_Oferta As Integer = 0
    Dim Precio As Double = 0
    Dim PorcDescuento As Double = 0
    ''' <summary>
    ''' Inventory-control flag of the article, read as 0 when the column is DBNull; any value above
    ''' zero makes CmdAceptar_Click enforce available stock.
    ''' </summary>
    Dim FacInventario As Integer = 0
    Dim Id_Tax As Integer = 0
    Dim MedidaVenta As Double = 0

    ''' <summary>
    ''' Doubles single quotes and escapes backslashes so the value can sit between single quotes in
    ''' the SQL text, e.g. O'Neil becomes O''Neil.
    ''' </summary>
    Private Function SqlTexto(ByVal valor As String) As String
        Return valor.Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Normalizes a value for unquoted SQL: Nothing becomes 0 and spaces are trimmed, so " 12 "
    ''' yields 12. Only an optional sign plus digits within Long range parse, so text such as 1.5
    ''' throws FormatException.
    ''' </summary>
    Private Function SqlEntero(ByVal valor As Object) As String
        Dim texto As String = If(valor Is Nothing, "0", valor.ToString()).Trim()
        Dim numero As Long
        If Not Long.TryParse(texto, Globalization.NumberStyles.AllowLeadingSign, Globalization.CultureInfo.InvariantCulture, numero) Then
            Throw New FormatException("Valor numérico no válido: " & texto)
        End If
        Return numero.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Sub CmdSalir_Click(sender As Object, e As EventArgs) Handles CmdSalir.Click
        Me.Close()
    End Sub

    Private Sub GuiaItem_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub

    Private Sub TxtCodigo_GotFocus(sender As Object, e As EventArgs) Handles TxtCodigo.GotFocus
        RecControl = TxtCodigo

    End Sub

    Private Sub TxtCodigo_KeyDown(sender As Object, e As KeyEventArgs) Handles TxtCodigo.KeyDown
        If e.KeyCode = Keys.Enter Then
            Buscar.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Runs the lookup on every change to the code. Exactly one matching row counts as found; zero
    ''' or several rows reset the article state and turn the labels red.
    ''' </summary>
    Private Sub TxtCodigo_TextChanged(sender As Object, e As EventArgs) Handles TxtCodigo.TextChanged
        Dim dtArticulo As New DataSet
        ' Column positions are fixed by the zero placeholders; the reads below use indexes 0 (id),
        ' 3 (id_tax), 4 (inventariable), 6 (descripcion) and 7 (Umedida), so reordering the select breaks them.
        dtArticulo = CargaDS("select id,0,0,id_tax, inventariable, 0,descripcion,Umedida from tbl_articulos where id='" & SqlTexto(TxtCodigo.Text) & "' ")
        If dtArticulo.Tables(0).Rows.Count = 1 Then
            id_articulo = dtArticulo.Tables(0).Rows(0).Item(0).ToString
            ' The warehouse id comes from the Tag of Guiadoc's DtAlm control and must be integer
            ' text, or SqlEntero throws before the stock query runs.
            Dim almacen As String = SqlEntero(Guiadoc.DtAlm.Tag)
            LblStock.Text = BuscarRegistro("select Stock_Dispo from tbl_stock where id_almacen=" & almacen & " and id_articulo='" & SqlTexto(id_articulo) & "'", LblStock)
            ' Empty stock text is shown as 0.00, which the later CDbl conversions in
            ' CmdAceptar_Click can handle.
            If LblStock.Text.Trim.Length = 0 Then
                LblStock.Text = "0.00"
            End If
            Id_Tax = CInt(dtArticulo.Tables(0).Rows(0).Item(3).ToString) 'id impuesto
            FacInventario = If(IsDBNull(dtArticulo.Tables(0).Rows(0).Item(4)), 0, Convert.ToInt32(dtArticulo.Tables(0).Rows(0).Item(4)))

            LblArt.Text = dtArticulo.Tables(0).Rows(0).Item(6).ToString
            lblUmed.Text = dtArticulo.Tables(0).Rows(0).Item(7).ToString

            LblArt.BackColor = Color.Yellow
            lblUmed.BackColor = Color.Yellow
            LblStock.BackColor = Color.Yellow

            ' Re-evaluates the accept button because id_articulo just changed and a quantity may
            ' already be typed.
            ValidaCant()
        Else
            LblArt.Text = ""
            lblUmed.Text = ""

            id_articulo = ""
            LblStock.Text = "0.00"

            Precio = 0

            Id_Tax = 0
            FacInventario = 0

            LblArt.BackColor = Color.Red
            lblUmed.BackColor = Color.Red
            LblStock.BackColor = Color.Red

            ValidaCant()
        End If
        dtArticulo.Dispose()
    End Sub

    Private Sub CmdAceptar_Click(sender As Object, e As EventArgs) Handles CmdAceptar.Click
        ' Yellow on LblArt is the found-article marker set by TxtCodigo_TextChanged; any other
        ' color means there is no valid lookup.
        If LblArt.BackColor <> Color.Yellow Then
            MsgBox("Ingrese un código de articulo ", MsgBoxStyle.Critical, "Contoso Gestión")
            Exit Sub
        End If

        ' Stock is read again right before saving, so a change since the lookup is taken into
        ' account.
        LblStock.Text = BuscarRegistro("select Stock_Dispo from tbl_stock where id_almacen=" & SqlEntero(Guiadoc.DtAlm.Tag) & " and id_articulo='" & SqlTexto(id_articulo) & "'", LblStock)
        If LblStock.Text.Trim.Length = 0 Then
            LblStock.Text = "0.00"
        End If
        'se valida que si tiene control de inventario y hay stock
        If FacInventario > 0 And CDbl(LblStock.Text) = 0 Then
            MsgBox("No hay stock, y este item exige control de inventario", MsgBoxStyle.Critical, "Contoso Gestión")
            Exit Sub
        End If
        ' With stock 5 and quantity 7, 5 - 7 = -2 < 0 blocks the save. Articles with FacInventario
        ' 0 skip both stock checks.
        If FacInventario > 0 And CDbl(LblStock.Text) - CDbl(TxtCantidad.Text) < 0 Then
            MsgBox("No hay disponibilidad suficiente de stock para despachar esta cantidad solicitada", MsgBoxStyle.Critical, "Contoso Gestión")
            Exit Sub
        End If

        'se inserta el item o, si ya existe, solo se actualiza la cantidad

        If id_articulo.Trim.Length > 0 Then
            Dim serie As String = SqlEntero(Guiadoc.TxtSerie.Text)
            Dim guia As String = SqlEntero(Guiadoc.TxtGuia.Text)
            ' Highest Secuencia among this guide's lines; the insert stores it plus one, so 3
            ' gives sequence 4.
            Dim ultimacorrela As String = SqlMaxSecuencia("tbl_guiasd", "id_terminal=" & serie & " and id_venta=" & guia)
            ' The existence check uses the typed code text. When a line for that code exists, its
            ' quantity is replaced, not added to.
            If Not VerificarRegistro("select id_articulo from tbl_guiasd where id_terminal=" & serie & " and id_venta=" & guia & " and id_articulo='" & SqlTexto(TxtCodigo.Text) & "'") Then

                ' Price is stored as 0 and Compromiso equals the quantity. Str writes the number
                ' with a period as decimal separator whatever the culture.
                UpdateRegistrosS("INSERT INTO tbl_guiasd (id_terminal, id_venta, Secuencia, id_articulo, id_tax, Cantidad, Precio,Total,Compromiso)  VALUES (" & _
                                 serie & ", " & guia & ", " & ultimacorrela & "+1 , '" & SqlTexto(id_articulo) & "'," & Id_Tax & ", " & Str(CDbl(TxtCantidad.Text)) & ", 0,(cantidad*precio)," & Str(CDbl(TxtCantidad.Text)) & ")")

            Else
                UpdateRegistrosS("update tbl_guiasd set cantidad=" & Str(CDbl(TxtCantidad.Text)) & ",Compromiso=Cantidad,precio=0, Total=cantidad*precio,Compromiso=" & Str(CDbl(TxtCantidad.Text)) & " where id_terminal=" & serie & _
                                " and id_venta=" & guia & " and id_articulo='" & SqlTexto(TxtCodigo.Text) & "'")

            End If
            ' Clearing TxtCodigo fires its TextChanged handler, which resets the article state and
            ' disables the button through ValidaCant before Guiadoc.Cargar runs.
            TxtCodigo.Text = ""
            TxtCantidad.Text = ""
            LblStock.Text = "0.00"
            TxtCodigo.Focus()
            Guiadoc.Cargar()
        End If
    End Sub


    Private Sub TxtCantidad_GotFocus(sender As Object, e As EventArgs) Handles TxtCantidad.GotFocus
        TxtCantidad.SelectAll()
    End Sub

    Private Sub TxtCantidad_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxtCantidad.KeyPress
        SoloNumeros(TxtCantidad, sender, e)
    End Sub

    Private Sub TxtCantidad_TextChanged(sender As Object, e As EventArgs) Handles TxtCantidad.TextChanged
        ValidaCant()
    End Sub

    ''' <summary>
    ''' Enables CmdAceptar only for a found article whose quantity text is non-empty, not a lone
    ''' separator, and converts to a number above zero; empty or 0 disables it.
    ''' </summary>
    Private Sub ValidaCant()
        If id_articulo.Trim.Length > 0 Then
            If TxtCantidad.Text.Trim.Length > 0 Then
                CmdAceptar.Enabled = True
            Else
                CmdAceptar.Enabled = False
                Exit Sub
            End If
            ' A lone decimal separator is rejected before conversion because CDbl would throw on
            ' it.
            If TxtCantidad.Text = "." Or TxtCantidad.Text = "," Then
                CmdAceptar.Enabled = False
                Exit Sub
            End If
            If CDbl(TxtCantidad.Text) > 0 Then
                CmdAceptar.Enabled = True
            Else
                CmdAceptar.Enabled = False
            End If
        Else
            CmdAceptar.Enabled = False
        End If
    End Sub

    Private Sub GuiaItem_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Disables accept when no article is selected; with an article present, the button state is
    ''' left unchanged.
    ''' </summary>
    Private Sub LblPrecio_TextChanged(sender As Object, e As EventArgs)
        If id_articulo.Trim.Length > 0 Then

        Else
            CmdAceptar.Enabled = False
        End If
    End Sub

End Class
