Public Class Buscar
    Public Property AlSeleccionar As System.Action

    Public Property IdAlmacen As Integer = 0

    '' si una búsqueda trae más filas que este tope, la lista se corta
    '' y se le pide al usuario que siga tecleando para acotar
    Private Const TOPE As Integer = 50

    '' deja que la persona siga tecleando antes de pegarle al servidor,
    '' en redes remotas cada búsqueda por tecla se va al caño uno por uno
    Private WithEvents _esperaTecleo As New Timer With {.Interval = 300}
    Private Shared ReadOnly FondoSinPrecio As Color = Color.FromArgb(253, 232, 230) '' coral muy suave: "no está listo para vender"
    Private Shared ReadOnly FondoSinStock As Color = Color.FromArgb(255, 245, 224) '' ámbar muy suave: "fuera de stock"

    '' avísale al usuario si no le está saliendo lo que espera sin
    '' llenarle la ventana de avisos
    Private Sub MostrarAviso(texto As String)
        Me.Text = If(texto = "", "Búsquedas", "Búsquedas — " & texto)
    End Sub

    Private Sub CmdBuscar_Click(sender As Object, e As EventArgs) Handles CmdBuscar.Click
        Filtrar()
    End Sub

    Private Sub Filtrar()
        _esperaTecleo.Stop()
        Dim termino As String = TxtBuscar.Text.Trim().Replace("\", "\\").Replace("'", "''")
        '' los espacios del término se vuelven comodines: las palabras deben
        '' aparecer en el mismo orden, con cualquier cosa entre ellas
        Dim patron As String = "%" & termino.Replace(" ", "%") & "%"
        Dim Sql As String = ""
        Select Case CStr(Me.Tag)
            Case "Ubigeo", "Ubigeoc", "Ubigeoc1", "Ubigeot"
                Sql = "select * from vw_ubigeo where Distrito like '" & patron & "'"
            Case "Pais"
                Sql = "select * from tbl_upaises where nombre like '" & patron & "'"
            Case "Ruc", "Cliente"
                Sql = "select Ruc Id, Nombre, comercial from tbl_clientes where nombre like '" & patron & "' or comercial like '" & patron & "'"
            Case "Vendedor"
                Sql = "select id, Nombres Nombre from tbl_vendedores where nombres like '" & patron & "'"
            Case "Articulo"
                '' por almacén: cada fila trae el stock disponible del
                '' artículo en el almacén elegido; en servicios
                '' (inventariable=0) la columna de stock queda vacía
                Dim colStock As String = "'' AS Stock"
                Dim joinStock As String = ""
                If IdAlmacen > 0 Then
                    colStock = "case when ifnull(a.inventariable,0)=0 then '' else format(ifnull(s.Stock_Dispo,0),0) end AS Stock"
                    joinStock = " left join tbl_articulos a on a.id = p.id_articulo " &
                                " left join tbl_stock s on s.id_articulo = p.id_articulo " &
                                "   and s.id_almacen = " & IdAlmacen & " "
                End If
                '' el orden: primero lo que empieza por el texto en la
                '' descripción, luego lo que empieza por el texto en el
                '' código, al final el resto; dentro de cada grupo por descripción
                Dim iniDesc = termino.Replace(" ", "%") & "%"
                Dim rankInicio As String = " case when p.Descripcion like '" & iniDesc & "' then 1 " &
                                           "      when p.id_articulo like '" & iniDesc & "' then 2 " &
                                           "      else 3 end "
                Sql = "select p.id_articulo Id, p.Descripcion, p.Umedida, format(p.precio,2) Precio, " & colStock &
                      " from vw_listapreciosd p " & joinStock &
                      " where p.id=" & Conexion.ListaPrecios &
                      " and (p.descripcion like '" & patron & "' or p.id_articulo like '" & patron & "')" &
                      " order by " & rankInicio & ", p.Descripcion"
            Case "Inventario", "Componente", "Generico"
                Sql = "select a.Id, a.Descripcion, Abreviatura UM from (tbl_Articulos a inner join tbl_umedida m on umedida=m.id) where (a.descripcion like '" & patron & "' or a.id like '" & patron & "') and inventariable=1"
            Case Else
                Exit Sub
        End Select
        '' red lenta o servidor lejano: que se sepa que está
        '' buscando
        Try
            MostrarAviso("buscando…")
            Me.Cursor = Cursors.AppStarting
            Application.DoEvents()
            ModListview.ListViewLS(LstDetalle, Sql & " limit " & (TOPE + 1), False, "", 0, -1)
            If LstDetalle.Items.Count > TOPE Then
                '' se pidió una fila de más solo para saber si hay más
                '' resultados que el tope; se quita antes de mostrar
                While LstDetalle.Items.Count > TOPE
                    LstDetalle.Items.RemoveAt(LstDetalle.Items.Count - 1)
                End While
                MostrarAviso($"mostrando los primeros {TOPE}, escriba más para acotar")
            ElseIf LstDetalle.Items.Count = 0 AndAlso termino.Length > 0 Then
                MostrarAviso($"sin resultados para ""{TxtBuscar.Text.Trim()}"" — pruebe con menos letras o por código")
            Else
                MostrarAviso("")
            End If
            MarcarFilasQueFrenanLaVenta()
            If LstDetalle.Items.Count > 0 Then LstDetalle.Items(0).Selected = True
        Catch ex As System.Exception
            EventLogHelper.LogError("Buscar.Filtrar", ex, $"tag={Me.Tag}")
            MostrarAviso("no se pudo completar la búsqueda")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    '' en la búsqueda de artículos, las filas sin precio se pintan de
    '' coral y las que no tienen stock (cuando se lleva inventario) de
    '' ámbar; el precio manda sobre el stock
    Private Sub MarcarFilasQueFrenanLaVenta()
        If CStr(Me.Tag) <> "Articulo" Then Exit Sub
        Dim colPrecio As Integer = IndiceColumna("Precio")
        Dim colStock As Integer = IndiceColumna("Stock")
        If colPrecio < 0 AndAlso colStock < 0 Then Exit Sub
        AlinearNumerosALaDerecha(colPrecio, colStock)
        AjustarAnchosArticulo()
        For Each ItemPa As ListViewItem In LstDetalle.Items
            Dim sinPrecio As Boolean = False
            Dim sinStock As Boolean = False
            If colPrecio >= 0 AndAlso colPrecio < ItemPa.SubItems.Count Then
                sinPrecio = (ValorNumerico(ItemPa.SubItems(colPrecio).Text) = 0D)
            End If
            If colStock >= 0 AndAlso colStock < ItemPa.SubItems.Count Then
                Dim stock As String = ItemPa.SubItems(colStock).Text.Trim()
                sinStock = (stock.Length > 0 AndAlso ValorNumerico(stock) = 0D)
            End If
            ItemPa.ForeColor = LstDetalle.ForeColor
            If sinPrecio Then
                ItemPa.BackColor = FondoSinPrecio
            ElseIf sinStock Then
                ItemPa.BackColor = FondoSinStock
            Else
                ItemPa.BackColor = LstDetalle.BackColor
            End If
        Next
    End Sub

    '' precio y stock pegados a la derecha
    Private Sub AlinearNumerosALaDerecha(ParamArray columnas() As Integer)
        For Each indice As Integer In columnas
            If indice > 0 AndAlso indice < LstDetalle.Columns.Count Then _
                LstDetalle.Columns(indice).TextAlign = HorizontalAlignment.Right
        Next
    End Sub

    '' las demás columnas angostas para que la Descripción ocupe el resto
    Private Sub AjustarAnchosArticulo()
        If LstDetalle.Columns.Count = 0 Then Exit Sub
        Dim colDesc As Integer = IndiceColumna("Descripcion")
        Dim libre As Integer = LstDetalle.ClientSize.Width - 6
        Dim angostas As Integer = 0
        For i As Integer = 0 To LstDetalle.Columns.Count - 1
            If i = colDesc Then
                Continue For
            End If
            Dim ancho As Integer = Math.Min(Math.Max(LstDetalle.Columns(i).Width, 55), 110)
            LstDetalle.Columns(i).Width = ancho
            angostas += ancho
        Next
        '' el espacio sobrante para la descripción
        If colDesc >= 0 Then LstDetalle.Columns(colDesc).Width = Math.Max(120, libre - angostas)
    End Sub

    Private Function IndiceColumna(encabezado As String) As Integer
        For i As Integer = 0 To LstDetalle.Columns.Count - 1
            If String.Equals(LstDetalle.Columns(i).Text.Trim(), encabezado, StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Return -1
    End Function

    Private Function ValorNumerico(texto As String) As Decimal
        Dim v As Decimal = 0D
        Decimal.TryParse(texto.Replace(",", "").Trim(), System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, v)
        Return v
    End Function

    Private Sub TxtBuscar_TextChanged(sender As Object, e As EventArgs) Handles TxtBuscar.TextChanged
        _esperaTecleo.Stop()
        _esperaTecleo.Start()
    End Sub

    Private Sub _esperaTecleo_Tick(sender As Object, e As EventArgs) Handles _esperaTecleo.Tick
        _esperaTecleo.Stop()
        Filtrar()
    End Sub

    Private Sub TxtBuscar_KeyDown(sender As Object, e As KeyEventArgs) Handles TxtBuscar.KeyDown
        If e.KeyCode = Keys.Enter Then
            _esperaTecleo.Stop()
            Filtrar()
            If LstDetalle.Items.Count > 0 Then
                LstDetalle.Focus()
                LstDetalle.Items(0).Selected = True
                LstDetalle.Items(0).Focused = True
                LstDetalle.EnsureVisible(0)
            End If
            e.SuppressKeyPress = True
        ElseIf e.KeyCode = Keys.Down AndAlso LstDetalle.Items.Count > 0 Then
            LstDetalle.Focus()
            LstDetalle.Items(0).Selected = True
            LstDetalle.Items(0).Focused = True
            e.SuppressKeyPress = True
        End If
    End Sub

    Private Sub LstDetalle_KeyDown(sender As Object, e As KeyEventArgs) Handles LstDetalle.KeyDown
        If e.KeyCode = Keys.Enter Then
            Seleccionar()
            e.SuppressKeyPress = True
        ElseIf e.KeyCode = Keys.Up AndAlso LstDetalle.SelectedIndices.Count > 0 AndAlso LstDetalle.SelectedIndices(0) = 0 Then
            TxtBuscar.Focus()
            TxtBuscar.SelectionStart = TxtBuscar.Text.Length
            TxtBuscar.SelectionLength = 0
            e.SuppressKeyPress = True
        ElseIf e.KeyCode = Keys.Escape Then
            TxtBuscar.Focus()
            TxtBuscar.SelectAll()
            e.SuppressKeyPress = True
        End If
    End Sub

    Private Sub Buscar_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape AndAlso Not LstDetalle.Focused Then
            Me.AlSeleccionar = Nothing
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    Private Sub CodigoSeleccionado(Optional Codigo As String = "")
        LastControlContent = Codigo
    End Sub

    Private Sub LstDetalle_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles LstDetalle.MouseDoubleClick
        If LstDetalle.SelectedItems.Count = 0 Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Debe seleccionar un ítem de la lista.", MessageBoxEffects.MessageType.Warning)
            Return
        End If
        Seleccionar()
    End Sub

    Private Sub Seleccionar()
        If LstDetalle.SelectedItems.Count = 0 Then Return
        Dim Select0 As String = LstDetalle.SelectedItems(0).Text
        Dim Accion As System.Action = Me.AlSeleccionar
        Select Case CStr(Me.Tag)
            Case "Ubigeo"
                ClienteAdd.TxtUbigeo.Text = Select0
                ClienteAdd.TxtUbigeo.Focus()
            Case "Ubigeoc"
                Cliente.TxtUbigeo.Text = Select0
                Cliente.TxtUbigeo.Focus()
            Case "Ubigeoc1"
                CodigoSeleccionado(Select0)
            Case "Inventario"
                RegInventarioItem.TxtCodigo.Text = Select0
                RegInventarioItem.TxtCodigo.Focus()
            Case "Componente"
                ArticuloComp.TxtDato0.Text = Select0
                ArticuloComp.TxtDato0.Focus()
            Case Else
                LastControl.Text = Select0
                LastControl.Focus()
        End Select
        Me.DialogResult = DialogResult.OK
        Me.Close()
        If Accion IsNot Nothing Then
            Try
                Accion.Invoke()
            Catch ex As System.Exception
                EventLogHelper.LogError("Buscar: acción al seleccionar", ex, $"tag={Me.Tag}")
            End Try
        End If
    End Sub

    Private Sub Buscar_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Me.AlSeleccionar = Nothing
        _esperaTecleo.Stop()
        Me.Dispose()
    End Sub

End Class
