' Lists a client's open orders by RUC, totals the ticked ones and merges them into one new order.
' Typing in TxtClie runs Listar, which shows the client name and fills LstDetalle. Each tick
' recomputes the total in LblMonto. CmdSave takes the next PD number for a terminal, copies the
' ticked orders' header and details under that number, then sets the source orders to estado 99 so
' the reload drops them.
Imports MySql.Data.MySqlClient

Public Class Liquidacion
    Private Sub Listar()
        Dim Ds As New DataSet
        Dim cliente As String = MySqlHelper.EscapeString(TxtClie.Text)

        Ds = BDTools.CargaDS("select Nombre from tbl_clientes where ruc='" & cliente & "'")
        ' Only exactly one match shows the name on yellow; zero or several matches clear the label
        ' and turn it red.
        If Ds.Tables(0).Rows.Count = 1 Then
            LblCliente.Text = Ds.Tables(0).Rows(0).Item(0).ToString
            LblCliente.BackColor = Color.Yellow
        Else
            LblCliente.Text = ""
            LblCliente.BackColor = Color.Red
        End If
        Ds.Dispose()

        ' Columns land as Flag, Pedido, ref, Venta, so Sumar reads index 3 and CmdSave reads index
        ' 1. Pedido is "terminal-venta", which CmdSave splits on "-". Only orders in estado 6, 1
        ' or 2 appear.
        Dim s As String = "select 'Pendiente' Flag,concat(id_terminal,'-',id_venta) Pedido,(select comentarios from tbl_pedidoc c where cast(concat(c.id_terminal,'-',c.id_venta) as char(10))=cast(concat(h.id_terminal,'-',h.id_venta) as char(10)) and item=1) ref, Venta from tbl_pedidoh h where id_cliente='" & cliente & "' and estado in(6,1,2) "
        ModListview.ListViewLS(LstDetalle, s, True, "", 0, -1)
        Checka()

    End Sub
    Private Function Sumar() As Double
        Sumar = 0
        For Each row As ListViewItem In LstDetalle.Items
            On Error Resume Next
            If row.Checked = True Then
                ' Adds the Venta column of each ticked row, e.g. 100.50 and 20 give 120.50.
                Sumar = Sumar + row.SubItems(3).Text
            End If
        Next
        Return Format(Sumar, "####,##0.00")

    End Function
    Private Sub Checka()
        Dim x As Double = 0
        For Each row As ListViewItem In LstDetalle.Items
            If row.Text = "Registrado" Then
                row.Checked = True
            End If
        Next
    End Sub

    Private Sub Liquidacion_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub

    Private Sub TxtClie_TextChanged_1(sender As Object, e As EventArgs) Handles TxtClie.TextChanged

        Listar()

    End Sub

    Private Sub TxtClie_KeyDown(sender As Object, e As KeyEventArgs) Handles TxtClie.KeyDown
        If e.KeyCode = Keys.F1 Then
            ' LastControl and the Tag are set before ShowDialog, so they are already in place
            ' while the dialog runs.
            LastControl = Me.TxtClie
            Me.TxtClie.Focus()
            Buscar.Tag = "Cliente"
            Buscar.ShowDialog()

        End If

    End Sub

    Private Sub CmdSave_Click(sender As Object, e As EventArgs) Handles CmdSave.Click
        Dim ultfactura As Integer


        CmdSave.Enabled = False
        Me.TxtClie.Enabled = False

        Dim terminal As Integer = Conexion.Lblterminal
        Dim s As String = ""
        For Each row As ListViewItem In LstDetalle.Items
            If row.Checked = True Then
                ' A Pedido of "12-345" gives parr(0)=12 and parr(1)=345, appending "(12,345),".
                Dim parr() As String = row.SubItems(1).Text.Split("-")

                s = s & "(" & parr(0) & "," & parr(1) & "),"
                ' The new order is numbered and stored on this single terminal, which ends up as
                ' the terminal of the last ticked row.
                terminal = parr(0)
            End If
        Next
        ' With nothing ticked the list is empty and there is nothing to save.
        If s = "" Then
            CmdSave.Enabled = True
            Exit Sub
        End If
        ' The "(0,0)" closes the list after the trailing comma, so the IN clause stays well-formed.
        s = s & "(0,0)"


        'Revisamos correlativo 
        ultfactura = Conexion.BuscarDato("SELECT correlativo+1 FROM tbl_terminales WHERE id=" & terminal & " And tipdoc='PD'", 0)
        ' The number is read as correlativo+1 and then written back, e.g. 40 becomes 41, which is
        ' the new order's id_venta.
        BDTools.UpdateRegistrosS("Update tbl_terminales set CORRELATIVO=" & ultfactura & " where id=" & terminal & " And TIPDOC='PD';")

        ' The header comes from one of the ticked orders (limit 1), with the new terminal and
        ' number and USER() as the user.
        BDTools.UpdateRegistrosS("insert into tbl_pedidoh (id_terminal, id_venta, id_cliente, Cliente, id_usuario, id_almacen, Estado, TipDoc, Id_listaprecios, id_vendedor, diferido, fechadespacho, id_moneda, Id_condPago) Select " & terminal & " id_terminal," & ultfactura & " id_venta,id_cliente,Cliente,USER() id_usuario,id_almacen,Estado,TipDoc, Id_listaprecios, id_vendedor, diferido,fechadespacho,id_moneda, Id_condPago From tbl_pedidoh Where (id_terminal, id_venta) In(" & s & ") limit 1;")
        ' Resetting @s makes the copied lines' Secuencia start at 1.
        BDTools.UpdateRegistrosS("SET @s=0;")
        ' Detail lines of all ticked orders are copied under the new number and numbered 1, 2, 3…
        ' in the order the rows are returned.
        BDTools.UpdateRegistrosS("insert into tbl_pedidod (id_terminal, id_venta, Secuencia, id_articulo, id_padre, Secu_Padre, id_oferta, Flag, Inventario, id_tax, Cantidad, Surtida, Pendiente, Precio, PrecioO, SubTotal, Impuestos, Porc_descuento, Descuentos, Total, Venta, Estado, Compromiso, Comentarios) Select " & terminal & " id_terminal," & ultfactura & " id_venta,CAST(@s:=@s+1 As INT)  Secuencia,id_articulo,id_padre,Secu_Padre,id_oferta,Flag,Inventario,id_tax,Cantidad,Surtida,Pendiente,Precio,PrecioO,SubTotal,Impuestos,Porc_descuento,Descuentos,Total,Venta,Estado,Compromiso,Comentarios From tbl_pedidod Where (id_terminal, id_venta) In(" & s & ");")


        Lblnro.Text = ultfactura
        For Each row As ListViewItem In LstDetalle.Items
            If row.Checked = True Then
                Dim parr() As String = row.SubItems(1).Text.Split("-")

                ' Estado 99 is outside 6, 1 and 2, so the Listar call below no longer shows these
                ' orders.
                BDTools.UpdateRegistrosS("update tbl_pedidoh set estado=99 where id_terminal=" & parr(0) & " and id_venta=" & parr(1) & "")
            End If
        Next

        Listar()

        CmdSave.Enabled = True

    End Sub

    Private Sub LstDetalle_ItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles LstDetalle.ItemChecked

        ' Fires on each tick change, so the total always matches the ticked rows.
        LblMonto.Text = Sumar()

    End Sub
End Class
