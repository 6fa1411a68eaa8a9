''' <summary>
''' Edits one sales document: the header is in tbl_ventah and the lines are in tbl_ventad. Both
''' tables are keyed by TxtDato1 (terminal), TxtDato2 (document number) and CboTipDoc.SelectedValue
''' (document type), so those three must be set before any query runs. A customer lookup on TxtDato3
''' paints LblDir yellow when it finds a match, and that color is the gate for adding items and
''' saving. Item entry is handed to the VentaItem dialog with this form passed in through
''' VentaItem.Venta. Bloqueos enables or disables all editing buttons together, based on the
''' header's estado or on whether a header row exists.
''' </summary>
Public Class Venta
    Private Sub TxtDato3_GotFocus(sender As Object, e As EventArgs) Handles TxtDato3.GotFocus
        ' Stores the focused customer box in RecControl before Enter opens Buscar.
        RecControl = TxtDato3
    End Sub
    Private Sub TxtDato3_KeyDown(sender As Object, e As KeyEventArgs) Handles TxtDato3.KeyDown
        If e.KeyCode = Keys.Enter Then Buscar.ShowDialog()
    End Sub

    Private Sub TxtDato3_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles TxtDato3.KeyPress
        ' Turns lowercase letters into uppercase by replacing the selection with the uppercase
        ' character. The keystroke is then marked handled so the lowercase one is not also
        ' inserted.
        If Char.IsLower(e.KeyChar) Then
            TxtDato3.SelectedText = Char.ToUpper(e.KeyChar)
            e.Handled = True
        End If
    End Sub
    Private Sub TxtDato3_TextChanged(sender As Object, e As EventArgs) Handles TxtDato3.TextChanged
        Dim SourceTableP As New DataSet
        ' Runs on every text change, so each keystroke re-queries tbl_clientes by ruc.
        SourceTableP = CargaDS("select nombre,direccion,id_condpago,id_listaprecios from tbl_clientes where ruc='" & MySql.Data.MySqlClient.MySqlHelper.EscapeString(TxtDato3.Text) & "'")
        ' Only exactly one match counts as a valid customer. With zero rows or duplicate ruc
        ' values the labels are cleared and LblDir turns red.
        If SourceTableP.Tables(0).Rows.Count = 1 Then
            LblRs.Text = SourceTableP.Tables(0).Rows(0).Item(0).ToString
            LblDir.Text = SourceTableP.Tables(0).Rows(0).Item(1).ToString
            ' The yellow back color is the valid-customer flag that NuevoItem and Guardar test.
            LblDir.BackColor = Color.Yellow
            ' The customer's payment condition and price list become the defaults in their combos.
            DtCondPago.SelectedValue = SourceTableP.Tables(0).Rows(0).Item(2)
            dtlistaprec.SelectedValue = SourceTableP.Tables(0).Rows(0).Item(3)
        Else
            LblRs.Text = ""
            LblDir.Text = ""
            LblDir.BackColor = Color.Red

        End If
        SourceTableP.Dispose()
    End Sub

    Private Sub CmdAddCliente_Click(sender As Object, e As EventArgs) Handles CmdAddCliente.Click
        ' Pre-fills the customer form with the typed ruc so a missing customer can be created
        ' under that code.
        Cliente.TxtRuc.Text = TxtDato3.Text
        Cliente.ShowDialog()
    End Sub

    Private Sub CmdNuevo_Click(sender As Object, e As EventArgs) Handles CmdNuevo.Click
        NuevoItem()
    End Sub

    Private Sub NuevoItem()
        If LblDir.BackColor <> Color.Yellow Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Debe seleccionar un cliente válido.", MessageBoxEffects.MessageType.Warning)
            TxtDato3.Focus()
        Else
            ' Locks document type and warehouse once items start, because the document type is
            ' part of the key used by every later query.
            CboTipDoc.Enabled = False
            DtAlm.Enabled = False
            ' Bonifica is set to "P" for a normal item here, "B" from the bonus menu, or taken
            ' from the row's Flag column when editing.
            Bonifica = "P"
            Cargar()
            VentaItem.Venta = Me
            VentaItem.ShowDialog()
        End If
    End Sub

    Private Sub Venta_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub

    Private Sub Venta_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Keyboard shortcuts mirror the toolbar: Insert adds, Ctrl+G saves, Delete removes. Each
        ' one runs only while its button is enabled, so locked documents ignore them.
        If e.KeyCode = Keys.Insert And CmdNuevo.Enabled = True Then
            NuevoItem()
        End If
        If e.KeyData = (Keys.G Or Keys.Control) And CmdGuardar.Enabled = True Then
            Guardar()
        End If
        If e.KeyCode = Keys.Delete And CmdEliminaritem.Enabled = True Then
            EliminarItem()
        End If
    End Sub

    Private Sub Venta_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Takes the active dock pane's back color. With no active pane, the null-conditional
        ' yields Nothing and the strip keeps its own color.
        ToolStrip.BackColor = If(Main.DockPanel.ActivePane?.BackColor, ToolStrip.BackColor)
        LstDetalle.Dock = DockStyle.Fill
        ' Combos are filled only for a blank form. CargaDocumento fills them itself when an
        ' existing document is opened.
        If TxtDato3.Text.Trim.Length = 0 Then
            Bloqueos(False)
            Cargar_Combo(DtCondPago, "Select id, Descripcion from tbl_condpago where estado=1")
            Cargar_Combo(DtAlm, "Select id, Descripcion from tbl_almacenes where estado=1")
            Cargar_Combo(CboTipDoc, "Select id, Descripcion from tbl_tipcomp where facturacion=1")
            Cargar_Combo(dtvendedor, "Select id, Nombres from tbl_usuarios where estado=1")
            Cargar_Combo(dtlistaprec, "Select id, Descripcion from tbl_listapreciosh where estado=1")
            Cargar_Combo(dtmoneda, "Select id, Descripcion from tbl_monedas where estado=1")
        End If
    End Sub
    Public Sub Cargar()
        ' The column order is relied on elsewhere: 0 is the secuencia that EliminarItem deletes
        ' by, 1 is Cantidad, 2 is the article id, 4 is Precio and 10 is Flag, which Editar reads.
        ' Discounts are multiplied by -1 for display.
        ListViewLS(LstDetalle, "select Secuencia Item,format(cantidad,2) Cantidad,id_Articulo,Descripcion,format(v.Precio,2) Precio,Subtotal,concat(format(v.Porc_Descuento,2),'%') F_Dcto, format((descuentos*-1),2) Dcto,Impuestos,Format(Venta,2) Total,Flag from (tbl_ventad v inner join tbl_articulos a on id_articulo=id) where id_terminal=" & TxtDato1.Text & " and id_venta=" & TxtDato2.Text & " and tipdoc='" & CboTipDoc.SelectedValue & "' order by secuencia", False, "", 0, -1)
    End Sub
    Public Sub Resumen()
        ' Recalculates the document in Sp_Calcularcomprobantes, passing the impuestos value of the
        ' selected price list. Price list and currency are then locked so the totals stay
        ' consistent, and the header is saved.
        UpdateRegistrosS("Call Sp_Calcularcomprobantes(" & TxtDato1.Text & ", " & TxtDato2.Text & ",'" & CboTipDoc.SelectedValue & "', " & BuscarDato("select impuestos from tbl_listapreciosh where id=" & dtlistaprec.SelectedValue & "", 0) & ")")
        dtlistaprec.Enabled = False
        dtmoneda.Enabled = False
        Guardar()
    End Sub
    Public Sub Totaliza()
        Dim SourceTableP As New DataSet
        SourceTableP = CargaDS("Select SubTotal, Impuestos,Descuentos,Venta Total,Estado from tbl_ventah where id_terminal=" & TxtDato1.Text & " and id_venta=" & TxtDato2.Text & " and tipdoc='" & CboTipDoc.SelectedValue & "'")
        ' With a header row present, its four totals are shown to two decimals and editing is
        ' enabled. With no header, zeros are shown and only CmdNuevo stays enabled so the first
        ' item can still be added.
        If SourceTableP.Tables(0).Rows.Count = 1 Then
            LblSub.Text = FormatNumber(CDbl(SourceTableP.Tables(0).Rows(0).Item(0).ToString), 2)
            LblIgv.Text = FormatNumber(CDbl(SourceTableP.Tables(0).Rows(0).Item(1).ToString), 2)
            LblDesc.Text = FormatNumber(CDbl(SourceTableP.Tables(0).Rows(0).Item(2).ToString), 2)
            LblTotal.Text = FormatNumber(CDbl(SourceTableP.Tables(0).Rows(0).Item(3).ToString), 2)
            Bloqueos(True)
        Else
            LblSub.Text = FormatNumber(0, 2)
            LblIgv.Text = FormatNumber(0, 2)
            LblDesc.Text = FormatNumber(0, 2)
            LblTotal.Text = FormatNumber(0, 2)
            Bloqueos(False)
            CmdNuevo.Enabled = True
        End If
        SourceTableP.Dispose()


    End Sub
    ''' <summary>
    ''' Switches all editing buttons at once. Editar also checks CmdEditar.Enabled, so this controls
    ''' double-click editing too.
    ''' </summary>
    Private Sub Bloqueos(ByVal Opcion As Boolean)
        CmdNuevo.Enabled = Opcion
        CmdAddCliente.Enabled = Opcion
        CmdEditar.Enabled = Opcion
        CmdGuardar.Enabled = Opcion
        CmdBonificar.Enabled = Opcion
        CmdModificarItem.Enabled = Opcion
        CmdEliminaritem.Enabled = Opcion
        CmdDescuento.Enabled = Opcion
    End Sub

    Private Sub CmdGuardar_Click(sender As Object, e As EventArgs) Handles CmdGuardar.Click
        Guardar()
    End Sub
    Private Sub Guardar()
        ' Saving requires the same valid-customer flag as adding items.
        If LblDir.BackColor <> Color.Yellow Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Debe seleccionar un cliente válido.", MessageBoxEffects.MessageType.Warning)
            TxtDato3.Focus()
        Else
            ' FechaHora combines the date picked in TxtDesde with the server's current_time, so
            ' the stored time is the moment of saving rather than a time chosen by the user.
            UpdateRegistrosS("update tbl_ventah set id_condPago='" & DtCondPago.SelectedValue & "', Cliente='" & MySql.Data.MySqlClient.MySqlHelper.EscapeString(LblRs.Text) & "',FechaHora=concat('" & Format(TxtDesde.Value, "yyyy-MM-dd") & "',' ',current_time),id_vendedor='" & dtvendedor.SelectedValue & "',id_listaprecios=" & dtlistaprec.SelectedValue & ",id_moneda=" & dtmoneda.SelectedValue & ", Comentarios='" & MySql.Data.MySqlClient.MySqlHelper.EscapeString(TxtComent.Text.ToUpper) & "' where id_terminal=" & TxtDato1.Text & " and id_venta=" & TxtDato2.Text & " and tipdoc='" & CboTipDoc.SelectedValue & "'")
            ' Copies the customer code onto every line of the document.
            UpdateRegistrosS("update tbl_ventad set id_cliente='" & MySql.Data.MySqlClient.MySqlHelper.EscapeString(TxtDato3.Text) & "' where id_terminal=" & TxtDato1.Text & " and id_venta=" & TxtDato2.Text & " and tipdoc='" & CboTipDoc.SelectedValue & "'")
            ' Moves lines still in estado 0 or 1 to 2. Lines already above 1 keep their value.
            UpdateRegistrosS("update tbl_ventad set estado=2 where id_terminal=" & TxtDato1.Text & " and id_venta=" & TxtDato2.Text & " and tipdoc='" & CboTipDoc.SelectedValue & "' and estado in(0,1)")
            Dim SourceTableP As DataSet
            SourceTableP = CargaDS("select estado from tbl_ventah where id_terminal=" & TxtDato1.Text & " and id_venta=" & TxtDato2.Text & " and tipdoc='" & CboTipDoc.SelectedValue & "'")
            If SourceTableP.Tables(0).Rows.Count = 1 Then
                ' Re-reads the header estado after saving. A value of 2 or less keeps the document
                ' editable, while a higher value, for example 3, disables every editing button. If
                ' no header row is found, the buttons are left as they were.
                If Val(SourceTableP.Tables(0).Rows(0).Item(0).ToString) <= 2 Then
                    Bloqueos(True)
                Else
                    Bloqueos(False)
                End If
            End If
            SourceTableP.Dispose()
        End If
    End Sub

    Private Sub CmdPrint_Click(sender As Object, e As EventArgs)
    End Sub

    Private Function seleccionarImpresora() As Boolean
        Dim pdi As New PrintDialog
        Dim pdg As New Drawing.Printing.PrinterSettings

        If pdg Is Nothing Then pdg = New Drawing.Printing.PrinterSettings

        'modificamos los valores que vienen por defecto en el dialogo para comodidad del usuario
        With pdi
            .AllowPrintToFile = False
            .AllowSelection = False
            .AllowSomePages = False
            .PrintToFile = False
            .ShowHelp = False
            .ShowNetwork = True
            .PrinterSettings = pdg

            ' Returns True only when the dialog is confirmed with OK. Cancelling returns False.
            If .ShowDialog = System.Windows.Forms.DialogResult.OK Then
                pdg = .PrinterSettings
            Else
                Return False
            End If
        End With

        Return True
    End Function

    Private Sub CmdBonificar_MenuItemActivated(ByVal sender As Object, ByVal e As Qios.DevSuite.Components.QMenuEventArgs) Handles CmdBonificar.MenuItemActivated
        ' Opens the item dialog in bonus mode. Unlike NuevoItem, this path does not check the
        ' customer flag or reload the list first.
        Bonifica = "B"
        VentaItem.Venta = Me
        VentaItem.ShowDialog()
    End Sub

    Private Sub LstDetalle_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles LstDetalle.MouseDoubleClick
        Editar()
    End Sub
    Private Sub Editar()
        If CmdEditar.Enabled = False Then
            Exit Sub
        End If
        If LstDetalle.SelectedItems.Count = 0 Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Seleccione un ítem para modificar.", MessageBoxEffects.MessageType.Warning)
        Else
            VentaItem.Venta = Me
            VentaItem.CmdAceptar.Text = "Modificar"
            ' Pre-fills the dialog from the selected row, using the Cargar column positions: 2 is
            ' the code, 1 is the quantity, 4 is the price and 10 is the flag.
            VentaItem.TxtCodigo.Text = LstDetalle.SelectedItems(0).SubItems(2).Text
            VentaItem.TxtCantidad.Text = LstDetalle.SelectedItems(0).SubItems(1).Text
            VentaItem.Lblprecio.Text = LstDetalle.SelectedItems(0).SubItems(4).Text
            Bonifica = LstDetalle.SelectedItems(0).SubItems(10).Text
            VentaItem.ShowDialog()
        End If
    End Sub

    Public Sub CargaDocumento(ByVal Terminal As Integer, ByVal Documento As Integer, ByVal Tipo As String)
        ' The combos must be filled before the SelectedValue assignments below, otherwise those
        ' values would find no matching item.
        Cargar_Combo(DtCondPago, "Select id, Descripcion from tbl_condpago where estado=1")
        Cargar_Combo(DtAlm, "Select id, Descripcion from tbl_almacenes where estado=1")
        Cargar_Combo(CboTipDoc, "Select id, Descripcion from tbl_tipcomp where facturacion=1")
        Cargar_Combo(dtvendedor, "Select id, Nombres from tbl_usuarios where estado=1")
        Cargar_Combo(dtlistaprec, "Select id, Descripcion from tbl_listapreciosh where estado=1")
        Cargar_Combo(dtmoneda, "Select id, Descripcion from tbl_monedas where estado=1")

        Dim SourceTableP As DataSet
        SourceTableP = CargaDS("select tipdoc,id_terminal,id_venta,FechaHora,id_Cliente,id_almacen,Id_CondPago,SubTotal,Descuentos,Impuestos,Venta,estado,Cliente,id_vendedor,id_moneda,id_listaprecios,Comentarios from tbl_ventah where id_terminal=" & Terminal & " and id_venta=" & Documento & " and tipdoc='" & Tipo & "'")
        If SourceTableP.Tables(0).Rows.Count = 1 Then
            CboTipDoc.SelectedValue = SourceTableP.Tables(0).Rows(0).Item(0).ToString
            TxtDato1.Text = SourceTableP.Tables(0).Rows(0).Item(1).ToString
            TxtDato2.Text = SourceTableP.Tables(0).Rows(0).Item(2).ToString
            TxtDesde.Text = Format(CDate(SourceTableP.Tables(0).Rows(0).Item(3).ToString), "dd/MM/yyyy")
            ' Setting TxtDato3 fires its TextChanged lookup, which sets the customer labels,
            ' payment condition and price list. The lines that follow then overwrite those with
            ' the values stored on the header.
            TxtDato3.Text = SourceTableP.Tables(0).Rows(0).Item(4).ToString
            LblRs.Text = SourceTableP.Tables(0).Rows(0).Item(12).ToString
            DtCondPago.SelectedValue = SourceTableP.Tables(0).Rows(0).Item(6)
            DtAlm.SelectedValue = SourceTableP.Tables(0).Rows(0).Item(5)
            ' The totals use the "##,##0.00" pattern here, whereas Totaliza uses FormatNumber with
            ' 2 decimals.
            LblSub.Text = Format(CDbl(SourceTableP.Tables(0).Rows(0).Item(7).ToString), "##,##0.00")
            LblDesc.Text = Format(CDbl(SourceTableP.Tables(0).Rows(0).Item(8).ToString), "##,##0.00")
            LblIgv.Text = Format(CDbl(SourceTableP.Tables(0).Rows(0).Item(9).ToString), "##,##0.00")
            LblTotal.Text = Format(CDbl(SourceTableP.Tables(0).Rows(0).Item(10).ToString), "##,##0.00")
            dtvendedor.SelectedValue = SourceTableP.Tables(0).Rows(0).Item(13).ToString
            dtmoneda.SelectedValue = SourceTableP.Tables(0).Rows(0).Item(14)
            dtlistaprec.SelectedValue = SourceTableP.Tables(0).Rows(0).Item(15)
            TxtComent.Text = SourceTableP.Tables(0).Rows(0).Item(16).ToString
            CboTipDoc.Enabled = False
            ' Uses the same estado rule as Guardar: 2 or less means the buttons are enabled.
            If Val(SourceTableP.Tables(0).Rows(0).Item(11).ToString) <= 2 Then
                Bloqueos(True)
            Else
                Bloqueos(False)
            End If
            ' An opened document keeps its price list and currency fixed, just as Resumen does
            ' after a recalculation.
            dtlistaprec.Enabled = False
            dtmoneda.Enabled = False
            Cargar()
        End If
        SourceTableP.Dispose()
    End Sub

    Private Sub CmdModificarItem_MenuItemActivated(ByVal sender As Object, ByVal e As Qios.DevSuite.Components.QMenuEventArgs) Handles CmdModificarItem.MenuItemActivated
        Editar()
    End Sub

    Private Sub CmdEditar_Click(sender As Object, e As EventArgs) Handles CmdEditar.Click
        Editar()
    End Sub

    Private Sub CmdEliminaritem_MenuItemActivated(ByVal sender As Object, ByVal e As Qios.DevSuite.Components.QMenuEventArgs) Handles CmdEliminaritem.MenuItemActivated
        EliminarItem()
    End Sub
    Private Sub EliminarItem()
        If LstDetalle.SelectedItems.Count = 0 Then
            Exit Sub
        End If
        Dim resultado As DialogResult = MessageBox.Show("¿Desea anular el ítem?", "Confirmar anulación", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If resultado = DialogResult.Yes Then
            ' Deletes the line by its secuencia, which is the first column of the selected row.
            UpdateRegistrosC("delete from tbl_ventad where tipdoc='" & CboTipDoc.SelectedValue & "' and id_terminal=" & TxtDato1.Text & " and id_venta=" & TxtDato2.Text & " and secuencia=" & LstDetalle.SelectedItems(0).Text & "")
            LstDetalle.SelectedItems(0).Remove()
            ' The order matters: Resumen recalculates and saves the header, Totaliza shows the new
            ' totals, and Cargar reloads the list so the displayed lines match the table.
            Resumen()
            Totaliza()
            Cargar()
        End If
    End Sub

    Private Sub CboTipDoc_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboTipDoc.SelectedIndexChanged
        ' The window title follows the selected document type.
        Me.Text = CboTipDoc.Text
    End Sub

    Private Sub TxtDato1_TextChanged(sender As Object, e As EventArgs) Handles TxtDato1.TextChanged

    End Sub

    Private Sub LabelLinkCliente_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LabelLinkCliente.LinkClicked
        ' The link opens the same search dialog as pressing Enter in the customer box.
        Buscar.ShowDialog()
    End Sub
End Class
