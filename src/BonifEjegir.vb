' Lets the user pick a bonus from a list filled by Cargar. It then either records the bonus as the
' sale's chosen offer or inserts its bonus articles as lines of the current order. The form's Tag
' selects the mode, and in the insert mode it also holds the parent article code.
Imports MySql.Data.MySqlClient

Public Class BonifEjegir

    Private Sub CmdSalir_Click(sender As Object, e As EventArgs) Handles CmdSalir.Click
        Me.Close()
    End Sub

    Private Sub BonifEjegir_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        Me.Dispose()
    End Sub

    Public Sub Cargar(ByVal sql As String)
        ModListview.ListViewLS(Me.LstDetalle, sql, False, "", 0, -1)
    End Sub

    Private Sub CmdAdd_Click(sender As Object, e As EventArgs) Handles CmdAdd.Click
        If MessageBox.Show(Me, "¿Está seguro de agregar la bonificación?", "Confirmar bonificación", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            ' Confirming with nothing selected just returns and leaves the form open.
            If LstDetalle.SelectedItems.Count = 0 Then Exit Sub
            If Me.Tag = "EligePromo" Then
                DocumentoEmis.id_ofer = LstDetalle.SelectedItems.Item(0).Text
            Else
                ' Seeds @numero with the highest existing sequence for this terminal and sale so
                ' the insert numbers new rows after it, e.g. a maximum of 4 gives 5, 6.
                BDTools.UpdateRegistrosS("SET @numero=" & BDTools.SqlMaxSecuencia("tbl_pedidod", "id_terminal=" & Conexion.Lblterminal & " and id_venta=" & Conexion.LblCorrelativo) & ";")
                ' Inserts one 'B'-flagged, zero-total line per matching bonus, filtered by the Tag
                ' as parent code and by the selected row's price list and bonus article.
                BDTools.UpdateRegistrosS("INSERT INTO tbl_pedidod (id_terminal, id_venta, Secuencia, id_articulo, id_padre,secu_padre, id_oferta, Flag, Inventario, id_tax, Cantidad, Precio,Total,Porc_descuento,descuentos, estado) select " & Conexion.Lblterminal & ", " & Conexion.LblCorrelativo & ", @numero:=@numero+1 Secuencia, c.cod_bonif, c.cod_padre," & LstDetalle.Items(0).Tag & ", 0 id_oferta, 'B' Flag, Inventariable, id_tax, Cantidad, Precio,0 Total, 0 Porc_descuento, 0 descuentos,0 " &
                                " from (tbl_bonificaciones c inner join tbl_articulos a on c.cod_bonif=a.id) " &
                                " where cod_padre='" & MySqlHelper.EscapeString(CStr(Me.Tag)) & "' and id_lp='" & MySqlHelper.EscapeString(LstDetalle.SelectedItems.Item(0).Text) & "' and cod_bonif='" & MySqlHelper.EscapeString(LstDetalle.SelectedItems.Item(0).SubItems(1).Text) & "' and flag=1")
            End If
            Me.Close()
        End If

    End Sub
End Class
