' A dialog that adds one article line to, or changes one on, the sale open in the Venta form.
' Typing a code looks up the article, its stock in the sale's warehouse and its price in the
' sale's price list, colouring the labels yellow when found and red when not. The fields keep the
' looked-up values until Accept. Accept checks stock, then inserts a tbl_ventad row or updates the
' row already there for that article, and calls back into Venta. Venta must be assigned before a
' code is typed, because every lookup reads its warehouse, price list and document keys.
Imports MySql.Data.MySqlClient

Public Class VentaItem
    Dim CodPadre As String = ""
    Dim id_articulo As String = ""
    ''' <summary>
    ''' Only ever set to 0 in this form, and written to id_oferta on insert.
    ''' </summary>
    Dim id_Oferta As Integer = 0
    Dim Precio As Double = 0.00
    Dim PorcDescuento As Double = 0.00

    ''' <summary>
    ''' Filled from the article's inventariable column. Any value above zero turns on both stock
    ''' checks in Accept.
    ''' </summary>
    Dim FacInventario As Integer = 0
    Dim Id_Tax As Integer = 0
    Dim MedidaVenta As Double = 0.00
    ' The sale form that opened the dialog: the register and the flow viewer open their own Venta.
    Friend Venta As Venta

    ''' <summary>
    ''' Escapes quote and backslash characters so the text can sit inside a single-quoted MySQL
    ''' literal. It is used only where a value is wrapped in quotes.
    ''' </summary>
    Private Function SqlTexto(valor As String) As String
        Return MySqlHelper.EscapeString(valor)
    End Function

    Private Sub CmdSalir_Click(sender As Object, e As EventArgs) Handles CmdSalir.Click
        Me.Close()
    End Sub

    Private Sub VentaItem_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyClass.FormClosed
        ' Disposing on every close means an instance cannot be shown again once it has been
        ' closed.
        Me.Dispose()
    End Sub

    Private Sub TxtCodigo_GotFocus(sender As Object, e As EventArgs) Handles TxtCodigo.GotFocus
        RecControl = TxtCodigo
    End Sub

    Private Sub TxtCodigo_KeyDown(sender As Object, e As KeyEventArgs) Handles TxtCodigo.KeyDown
        If e.KeyCode = Keys.Enter Then
            LastControl = TxtCodigo
            Buscar.ShowDialog()
        End If
    End Sub

    Private Sub TxtCodigo_TextChanged(sender As Object, e As EventArgs) Handles TxtCodigo.TextChanged
        Dim rsd As New DataSet
        rsd = BDTools.CargaDS("select id,0,0,id_tax, inventariable, 0,descripcion,Umedida from vw_articulos where id='" & SqlTexto(TxtCodigo.Text) & "' ")
        ' Exactly one matching article is required. Zero rows, or several, fall into the reset
        ' branch.
        If rsd.Tables(0).Rows.Count = 1 Then
            id_articulo = rsd.Tables(0).Rows(0).ItemArray(0).ToString
            LblStock.Text = Conexion.BuscarRegistro("select Stock_Dispo from tbl_stock where id_almacen=" & Venta.DtAlm.SelectedValue & " and id_articulo='" & SqlTexto(id_articulo) & "'", LblStock)
            If LblStock.Text.Trim.Length = 0 Then LblStock.Text = "0.00"
            id_Oferta = 0

            Dim rs As New DataSet
            rs = BDTools.CargaDS("select precio,descuento, MedidaVenta from tbl_listapreciosd where id_articulo='" & SqlTexto(TxtCodigo.Text) & "' and id_listaprecios=" & Venta.dtlistaprec.SelectedValue & "")
            ' With no price-list row, Precio, PorcDescuento and Lblprecio go back to 0.00, so
            ' the price has to be typed.
            If rs.Tables(0).Rows.Count = 1 Then
                Lblprecio.Text = rs.Tables(0).Rows(0).ItemArray(0).ToString
                Lblprecio.BackColor = Color.Yellow
                Precio = CDbl(rs.Tables(0).Rows(0).ItemArray(0).ToString)
                PorcDescuento = CDbl(rs.Tables(0).Rows(0).ItemArray(1).ToString)
                MedidaVenta = CDbl(rsd.Tables(0).Rows(0).ItemArray(3).ToString)

            Else
                Lblprecio.Text = "0.00"
                Lblprecio.BackColor = Color.Red
                Precio = 0.00
                PorcDescuento = 0.00
            End If
            rs.Dispose()
            ' Column 3 of the article query is id_tax, and column 4 is inventariable.
            Id_Tax = CInt(rsd.Tables(0).Rows(0).ItemArray(3).ToString)
            FacInventario = CInt(rsd.Tables(0).Rows(0).ItemArray(4).ToString)

            LblArt.Text = rsd.Tables(0).Rows(0).ItemArray(6).ToString()
            lblUmed.Text = rsd.Tables(0).Rows(0).ItemArray(7).ToString()
            LblArt.BackColor = Color.Yellow
            lblUmed.BackColor = Color.Yellow
            LblStock.BackColor = Color.Yellow
        Else
            ' The red background on LblArt is what Accept checks to refuse saving, so this branch
            ' must keep setting it.
            Lblprecio.Text = ""
            LblArt.Text = ""
            lblUmed.Text = ""
            id_articulo = ""
            LblStock.Text = "0.00"
            id_Oferta = 0
            Precio = 0.00
            PorcDescuento = 0.00
            Id_Tax = 0
            FacInventario = 0

            Lblprecio.BackColor = Color.Red
            LblArt.BackColor = Color.Red
            lblUmed.BackColor = Color.Red
            LblStock.BackColor = Color.Red
        End If
        rsd.Dispose()
    End Sub

    Private Sub CmdAceptar_Click(sender As Object, e As EventArgs) Handles CmdAceptar.Click
        ' The yellow LblArt background is the only "article loaded" test made here. It is set only
        ' by a successful lookup in TxtCodigo_TextChanged.
        If LblArt.BackColor <> Color.Yellow Then
            MsgBox("Ingrese un código de articulo ", MsgBoxStyle.Critical, "Sistema de Ventas")
            Exit Sub
        End If
        ' Stock is re-read at save time and adds back any quantity already committed in
        ' tbl_compromisostock for this terminal, correlative, document type and article. For
        ' example, 5 available plus 3 committed gives 8, so a quantity of 8 passes and 9 is
        ' refused. A missing stock row yields blank, which becomes 0.00.
        LblStock.Text = Conexion.BuscarRegistro("select Stock_Dispo+ifnull((select cantidad from tbl_compromisostock c where c.id_terminal='" & SqlTexto(Venta.TxtDato1.Text) & "' and c.id_correlativo='" & SqlTexto(Venta.TxtDato2.Text) & "' and c.tipdoc=" & Venta.CboTipDoc.SelectedValue & " and c.id_articulo=d.id_articulo),0) from tbl_stock d where id_almacen=" & Venta.DtAlm.SelectedValue & " and id_articulo='" & SqlTexto(id_articulo) & "'", LblStock)
        If LblStock.Text.Trim.Length = 0 Then LblStock.Text = "0.00"
        If FacInventario > 0 And CDbl(LblStock.Text) = 0 Then
            MsgBox("No hay stock, y este item exige control de inventario", MsgBoxStyle.Critical, "Sistema de Ventas")
            Exit Sub
        End If
        ' With stock 8 and quantity 9, 8 − 9 = −1 < 0, so the line is refused. Articles with
        ' FacInventario 0 skip both checks.
        If FacInventario > 0 And (CDbl(LblStock.Text) - CDbl(TxtCantidad.Text)) < 0 Then
            MsgBox("No hay disponibilidad suficiente de stock para despachar esta cantidad solicitada", MsgBoxStyle.Critical, "Sistema de Ventas")
            Exit Sub
        End If
        If id_articulo.Trim.Length() > 0 Then
            Dim Secuencia As String = BDTools.SqlMaxSecuencia("tbl_ventad", "id_terminal='" & SqlTexto(Venta.TxtDato1.Text) & "' and id_venta='" & SqlTexto(Venta.TxtDato2.Text) & "' and tipdoc='" & Venta.CboTipDoc.SelectedValue & "'")
            ' One row per article per document. If the article is already on the sale, its row is
            ' overwritten rather than a second row being added.
            If Not Conexion.VerificarRegistro("select id_articulo from tbl_ventad where id_terminal='" & SqlTexto(Venta.TxtDato1.Text) & "' and id_venta='" & SqlTexto(Venta.TxtDato2.Text) & "' and tipdoc='" & Venta.CboTipDoc.SelectedValue & "' and id_articulo='" & SqlTexto(TxtCodigo.Text) & "'") Then

                ' The new Secuencia is computed in SQL as the current maximum plus one. In a MySQL
                ' VALUES list an expression may use columns set earlier in the list. So Total is
                ' Cantidad×Precio when Flag is 'P' and 0 otherwise, and Descuentos is
                ' Total×Porc_descuento/100. For example, 2 × 10 gives 20, and a discount of 5
                ' gives 1. Str always writes a period as the decimal separator.
                BDTools.UpdateRegistrosS("INSERT INTO tbl_ventad (id_terminal, id_venta, Secuencia, id_articulo, id_padre, id_oferta, lpre, Flag, Inventario, id_tax, Cantidad, Precio,Total,Porc_descuento,descuentos,TipDoc) " &
                                         " VALUES ('" & SqlTexto(Venta.TxtDato1.Text) & "', '" & SqlTexto(Venta.TxtDato2.Text) & "', " & Secuencia & "+1 , '" & SqlTexto(id_articulo) & "', '" & SqlTexto(id_articulo) & "', " & id_Oferta & ", " & Venta.dtlistaprec.SelectedValue & ", '" & Bonifica & "'," & FacInventario & ", " & Id_Tax & ", " & Str(CDbl(TxtCantidad.Text)) & ", " & Str(CDbl(Lblprecio.Text)) & ",IF(Flag='P',(cantidad*precio),0)," & PorcDescuento & ",(total*(porc_descuento/100)), '" & Venta.CboTipDoc.SelectedValue & "')")

            Else

                ' MySQL applies SET assignments left to right, so Total uses the new cantidad and
                ' Precio, and Descuentos uses that new Total. Porc_descuento keeps its stored
                ' value and is not refreshed from the price list.
                BDTools.UpdateRegistrosS("update tbl_ventad set cantidad=" & Str(CDbl(TxtCantidad.Text)) & ",Precio=" & Str(CDbl(Lblprecio.Text)) & ", Total=if(Flag='P',(cantidad*precio),0),Descuentos=(total*(porc_descuento/100)) where id_terminal='" & SqlTexto(Venta.TxtDato1.Text) & "' and id_venta='" & SqlTexto(Venta.TxtDato2.Text) & "' and id_articulo='" & SqlTexto(TxtCodigo.Text) & "' AND tipdoc='" & Venta.CboTipDoc.SelectedValue & "'")
            End If

            ' Clearing the code fires TxtCodigo_TextChanged with an empty code. That resets the
            ' fields and turns the labels red, so the next Accept is refused until a new article
            ' is loaded.
            TxtCodigo.Text = ""
            TxtCantidad.Text = ""
            Lblprecio.Text = "0.00"
            LblStock.Text = "0.00"
            TxtCodigo.Focus()

            ' These run only after the row has been written, so the parent form works from the
            ' saved detail.
            Venta.Resumen()
            Venta.Totaliza()
            Venta.Cargar()

        End If
    End Sub

    Private Sub TxtCantidad_GotFocus(sender As Object, e As EventArgs) Handles TxtCantidad.GotFocus
        ' Selecting all the text makes the first keystroke replace the previous quantity.
        TxtCantidad.SelectAll()
    End Sub

    Private Sub TxtCantidad_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxtCantidad.KeyPress
        SoloNumeros(TxtCantidad, sender, e)
    End Sub

    ''' <summary>
    ''' Saving is allowed only with a loaded article, a price typed and a quantity above zero. A lone "." or "," is
    ''' caught before CDbl, which would throw on it.
    ''' </summary>
    Private Sub TxtCantidad_TextChanged(sender As Object, e As EventArgs) Handles TxtCantidad.TextChanged
        If id_articulo.Trim.Length > 0 Then
            If TxtCantidad.Text.Trim.Length > 0 Then
                CmdAceptar.Enabled = True
            Else
                CmdAceptar.Enabled = False
                Exit Sub
            End If
            If TxtCantidad.Text = "." Or TxtCantidad.Text = "," Then
                CmdAceptar.Enabled = False
            Else
                If CDbl(TxtCantidad.Text) > 0 And Lblprecio.Text.Trim.Length > 0 Then
                    CmdAceptar.Enabled = True
                Else
                    CmdAceptar.Enabled = False
                End If
            End If
        Else
            CmdAceptar.Enabled = False
        End If
    End Sub

    Private Sub VentaItem_KeyDown(sender As Object, e As KeyEventArgs) Handles MyClass.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Mirrors TxtCantidad_TextChanged from the price side, so whichever of the two changes last
    ''' decides the button state. When no price-list row is found, the price "0.00" fails the &gt; 0
    ''' test and leaves Accept disabled.
    ''' </summary>
    Private Sub Lblprecio_TextChanged(sender As Object, e As EventArgs) Handles Lblprecio.TextChanged
        If id_articulo.Trim.Length > 0 Then
            If Lblprecio.Text.Trim.Length > 0 Then
                ' The button is enabled here only briefly. The checks below turn it off again for
                ' a lone separator, a zero price or an empty quantity.
                CmdAceptar.Enabled = True
            Else
                CmdAceptar.Enabled = False
                Exit Sub
            End If
            If Lblprecio.Text = "." Or Lblprecio.Text = "," Then
                CmdAceptar.Enabled = False
            Else
                If CDbl(Lblprecio.Text) > 0 And TxtCantidad.Text.Trim.Length > 0 Then
                    CmdAceptar.Enabled = True
                Else
                    CmdAceptar.Enabled = False
                End If
            End If
        Else
            CmdAceptar.Enabled = False
        End If
    End Sub
End Class
