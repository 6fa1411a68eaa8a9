''' <summary>
''' Registers or updates one item line of the inventory movement open on the Inventario form. Typing
''' a code looks up an inventoried article and its available stock in the warehouse chosen on
''' Inventario. ValidaCant and Calcula then enable Accept and show quantity times cost. Accept
''' checks stock for "Salida" and the required cost for "Ingreso", writes the line to tbl_inventad
''' for the current warehouse, class and voucher, and reloads Inventario's detail. Inventario must
''' already have its warehouse, class, type and voucher set when this form is used.
''' </summary>
Public Class RegInventarioItem

    Dim CodPadre As String = ""
    ''' <summary>
    ''' Empty means no valid article is loaded, and both ValidaCant and the Accept handler then
    ''' refuse to save.
    ''' </summary>
    Dim id_articulo As String = ""
    Dim id_Oferta As Integer = 0
    Dim Precio As Double = 0
    Dim PorcDescuento As Double = 0
    ''' <summary>
    ''' Filled from the inventariable column; above zero, Accept blocks "Salida" lines that exceed
    ''' the available stock.
    ''' </summary>
    Dim FacInventario As Integer = 0
    Dim Id_Tax As Integer = 0
    Dim MedidaVenta As Double = 0

    Private Sub TxtCodigo_GotFocus(sender As Object, e As EventArgs) Handles TxtCodigo.GotFocus
        RecControl = TxtCodigo
    End Sub

    Private Sub TxtCodigo_TextChanged(sender As Object, e As EventArgs) Handles TxtCodigo.TextChanged
        Dim Ds As New DataSet
        ' Price, discount and sale measure come back as the constants 0, 0 and 1, and only
        ' articles with Inventariable=1 match.
        Ds = CargaDS("select id,0,0,id_tax, inventariable, 1,descripcion,Umedida from vw_articulos where id='" & TextoSql(TxtCodigo.Text) & "'  and Inventariable=1")
        ' Exactly one row loads the article; no match clears every field, disables Accept and
        ' marks the labels red.
        If Ds.Tables(0).Rows.Count = 1 Then
            id_articulo = Ds.Tables(0).Rows(0).Item(0).ToString
            ' Available stock of this article in the warehouse selected on Inventario; an empty
            ' result is shown as 0.00.
            LblStock.Text = BuscarRegistro("select Stock_Dispo from tbl_stock where id_almacen=" & Inventario.DtAlm.SelectedValue & " and id_articulo='" & TextoSql(id_articulo) & "'", LblStock)
            If LblStock.Text.Trim.Length = 0 Then LblStock.Text = "0.00"
            id_Oferta = 0
            Precio = Ds.Tables(0).Rows(0).Item(1).ToString
            PorcDescuento = Ds.Tables(0).Rows(0).Item(2).ToString
            Id_Tax = Ds.Tables(0).Rows(0).Item(3).ToString
            FacInventario = Ds.Tables(0).Rows(0).Item(4).ToString
            MedidaVenta = Ds.Tables(0).Rows(0).Item(5).ToString
            LblArt.Text = Ds.Tables(0).Rows(0).Item(6).ToString
            lblUmed.Text = Ds.Tables(0).Rows(0).Item(7).ToString
            LblArt.BackColor = Color.Yellow
            lblUmed.BackColor = Color.Yellow
            LblStock.BackColor = Color.Yellow
            ' The article changed, so a quantity typed earlier has to be checked again to set
            ' Accept.
            ValidaCant()
        Else
            LblArt.Text = ""
            CmdAceptar.Enabled = False
            lblUmed.Text = ""
            id_articulo = ""
            LblStock.Text = "0.00"
            id_Oferta = 0
            Precio = 0
            PorcDescuento = 0
            Id_Tax = 0
            FacInventario = 0
            LblArt.BackColor = Color.Red
            lblUmed.BackColor = Color.Red
            LblStock.BackColor = Color.Red
        End If
        Ds.Dispose()

    End Sub

    Private Sub CmdAceptar_Click(sender As Object, e As EventArgs) Handles CmdAceptar.Click
        If Inventario.DtClase.Text = "Salida" Then
            ' Stock is read again at click time rather than taken from the label, since it may
            ' have changed. With stock 5 and quantity 7, 5 - 7 = -2 < 0, so the line is rejected.
            LblStock.Text = BuscarRegistro("select Stock_Dispo from tbl_stock where id_almacen=" & Inventario.DtAlm.SelectedValue & " and id_articulo='" & TextoSql(id_articulo) & "'", LblStock)
            If LblStock.Text.Trim.Length = 0 Then LblStock.Text = "0.00"
            If FacInventario > 0 And CDbl(LblStock.Text) = 0 Then
                MsgBox("No hay stock, y este item exige control de inventario", vbCritical, "Prirorio Negocios")
                Exit Sub
            ElseIf FacInventario > 0 And CDbl(LblStock.Text) - CDbl(TxtCantidad.Text) < 0 Then
                MsgBox("No hay disponibilidad suficiente de stock para despachar esta cantidad solicitada", vbCritical, "Prirorio Negocios")
                Exit Sub
            End If
        End If

        If Inventario.DtClase.Text = "Ingreso" Then
            ' ExigeCosto of the selected movement type, with NULL read as 0.
            Dim exigeCosto As Integer =
            Val(BuscarDato("select ifnull(ExigeCosto,0) from tbl_tipmov where id=" & Inventario.DtTipo.SelectedValue & " and Clase='Ingreso'"))
            Dim costoInsumo As Double = 0D
            ' Text that does not parse leaves the cost at 0, so it fails whenever cost is
            ' required.
            Double.TryParse(TxtCosto.Text, costoInsumo)

            If exigeCosto = 1 AndAlso costoInsumo <= 0 Then
                MsgBox("Este tipo de movimiento exige el costo del insumo." & vbCrLf &
                   "Ingrese el costo unitario (mayor que 0).", MsgBoxStyle.Exclamation, "Costo requerido")
                TxtCosto.Focus() : TxtCosto.SelectAll()
                Exit Sub
            End If
        End If

        If id_articulo.Trim.Length > 0 Then
            Dim ltotal As New Label
            ' Next sequence is the highest sequence on this warehouse, class and voucher plus one,
            ' which gives 1 on a new voucher.
            Dim Sec As Integer = Val(BuscarRegistro("select ifnull(max(secuencia),0)+1  from tbl_inventad where id_almacen=" & Inventario.DtAlm.SelectedValue & " and clasemov='" & TextoSql(Inventario.DtClase.Text) & "' and Voucher='" & TextoSql(Inventario.TxtDato2.Text) & "'", ltotal))
            ' When the article is already on the voucher, its quantity and cost are overwritten,
            ' not added, and it keeps its sequence.
            If VerificarRegistro("select id_articulo from tbl_inventad where id_almacen=" & Inventario.DtAlm.SelectedValue & " and clasemov='" & TextoSql(Inventario.DtClase.Text) & "' and Voucher='" & TextoSql(Inventario.TxtDato2.Text) & "' and id_articulo='" & TextoSql(TxtCodigo.Text) & "'") = False Then
                ' Str writes the quantity with a period as the decimal separator whatever the
                ' culture, so the number stays valid in the SQL text.
                UpdateRegistrosS("INSERT INTO tbl_inventad (id_almacen, clasemov,id_tipmov,voucher, Secuencia,id_articulo,Cantidad,Costocompra,Total,id_moneda, estado) " &
                                 " VALUES (" & Inventario.DtAlm.SelectedValue & ",'" & TextoSql(Inventario.DtClase.Text) & "'," & Inventario.DtTipo.SelectedValue & ",'" & TextoSql(Inventario.TxtDato2.Text) & "', " & Sec & " ,'" & TextoSql(id_articulo) & "', " & Str(CDbl(TxtCantidad.Text)) & ", " & Val(TxtCosto.Text) & ",Cantidad*Costo,1,3)")
            Else
                UpdateRegistrosS("update tbl_inventad set cantidad=" & Str(CDbl(TxtCantidad.Text)) & ",Costocompra=" & Val(TxtCosto.Text) & ", Total=Cantidad*costocompra where id_almacen=" & Inventario.DtAlm.SelectedValue & " and clasemov='" & TextoSql(Inventario.DtClase.Text) & "' and Voucher='" & TextoSql(Inventario.TxtDato2.Text) & "' and id_articulo='" & TextoSql(id_articulo) & "'")
            End If
            ' Clearing the code fires TxtCodigo_TextChanged, which resets the article fields and
            ' disables Accept for the next entry.
            TxtCodigo.Text = ""
            TxtCantidad.Text = ""
            TxtCosto.Text = 0.0
            LblStock.Text = "0.00"
            TxtCodigo.Focus()
            Inventario.CmdGuardar.Enabled = True
            Inventario.CmdEditar.Enabled = True
            Inventario.CargarDetalle()
        End If
    End Sub

    Private Function TextoSql(ByVal valor As String) As String
        ' Doubles backslashes and single quotes so the value can sit inside a quoted SQL literal,
        ' e.g. O'Neil becomes O''Neil.
        Return Replace(Replace(valor, "\", "\\"), "'", "''")
    End Function

    Private Sub TxtCantidad_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxtCantidad.KeyPress
        SoloNumeros(TxtCantidad, sender, e)
    End Sub

    Private Sub TxtCantidad_TextChanged(sender As Object, e As EventArgs) Handles TxtCantidad.TextChanged
        ValidaCant()
    End Sub

    ''' <summary>
    ''' Accept is enabled only with an article loaded and a quantity above zero. An empty quantity
    ''' exits before Calcula runs.
    ''' </summary>
    Private Sub ValidaCant()
        If id_articulo.Trim.Length > 0 Then
            If TxtCantidad.Text.Trim.Length > 0 Then
                CmdAceptar.Enabled = True
            Else
                CmdAceptar.Enabled = False
                Exit Sub
            End If
            ' A lone separator is rejected before CDbl, which would otherwise throw on it.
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
        Calcula()

    End Sub

    Private Sub CmdSalir_Click(sender As Object, e As EventArgs) Handles CmdSalir.Click
        Me.Close()
    End Sub

    Private Sub RegInventarioItem_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub

    Private Sub TxtCodigo_KeyDown(sender As Object, e As KeyEventArgs) Handles TxtCodigo.KeyDown
        ' Enter opens the Buscar dialog tagged "Inventario" so an article can be picked instead of
        ' typed.
        If e.KeyCode = Keys.Return Then
            Buscar.Tag = "Inventario"
            Buscar.ShowDialog()
        End If
    End Sub

    Private Sub TxtCosto_TextChanged(sender As Object, e As EventArgs) Handles TxtCosto.TextChanged
        Calcula()
    End Sub

    ''' <summary>
    ''' Non-numeric text counts as 0, and the local Precio here hides the field of the same name.
    ''' With 3 and 2.5 the pattern gives "07.50", and with 1234.5 as the product it gives
    ''' "1,234.50".
    ''' </summary>
    Private Sub Calcula()
        Dim Cant As Double = 0.00
        Dim Precio As Double = 0.0
        If TxtCantidad.Text.Trim.Length = 0 Then Cant = 0.00
        If TxtCosto.Text.Trim.Length = 0 Then Precio = 0.00
        If IsNumeric(TxtCantidad.Text) Then Cant = TxtCantidad.Text Else Cant = 0.00
        If IsNumeric(TxtCosto.Text) Then Precio = TxtCosto.Text Else Precio = 0.00
        LblTotal.Text = Format(Cant * Precio, "##,#00.00")
    End Sub

End Class
