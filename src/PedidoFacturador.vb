''' <summary>
''' Issues a billing document for an existing order from a docked form. CargarPedido must run first:
''' it fills the document-type combo with types 01 and 03, shows the order's series and number in
''' labels, and keeps the incoming type code in the combo's Tag. CmdSave_Click validates the
''' selection, checks logistics data for Tag codes 19 and 39, then runs
''' FlujoPedido.EjecutarFlujoComprobante with a FlujoCtx built from the labels. On success it
''' refreshes the selected row of LstView through ActualizaPedido and closes the form, which
''' disposes it.
''' </summary>
Public Class PedidoFacturador
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent
    Private Sub CmdCancelar_Click(sender As Object, e As EventArgs) Handles CmdCancelar.Click
        Close()
    End Sub
    Private Sub CmdSave_Click(sender As Object, e As EventArgs) Handles CmdSave.Click
        ' A nonzero document number means one was already issued, so saving does nothing. This
        ' conversion sits outside the Try, so non-numeric text throws here unhandled.
        If CInt(TxtDocumento.Text) <> 0 Then Exit Sub

        Dim tipDoc As String = If(DtTipo.SelectedValue Is Nothing, "", DtTipo.SelectedValue.ToString())
        If String.IsNullOrWhiteSpace(tipDoc) OrElse tipDoc.Length <> 2 Then
            MessageBox.Show("Seleccione un tipo de comprobante válido antes de emitir.",
                            "Validación", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Dim tag As String = If(DtTipo.Tag Is Nothing, "", DtTipo.Tag.ToString())

        Try
            ' Only Tag codes 19 and 39 require the logistics fields. The check runs only when
            ' exactly one tbl_pedidoh row matches; with zero or several rows the flow proceeds
            ' unchecked.
            If {"19", "39"}.Contains(tag) Then
                Dim dsLog As DataSet = BDTools.CargaDS(
                    $"SELECT IFNULL(fechapartida,'') fechapartida, IFNULL(dirEntrega,'') dirEntrega, IFNULL(id_camion,0) id_camion, IFNULL(id_chofer,0) id_chofer FROM tbl_pedidoh WHERE id_terminal={CInt(LblSeriePedido.Text)} AND id_venta={CInt(LblNumeroPedido.Text)}")
                If dsLog IsNot Nothing AndAlso dsLog.Tables.Count > 0 AndAlso dsLog.Tables(0).Rows.Count = 1 Then
                    Dim fh As String = dsLog.Tables(0).Rows(0)("fechapartida").ToString()
                    Dim dir As String = dsLog.Tables(0).Rows(0)("dirEntrega").ToString()
                    Dim idc As Integer = 0, idch As Integer = 0
                    Integer.TryParse(dsLog.Tables(0).Rows(0)("id_camion").ToString(), idc)
                    Integer.TryParse(dsLog.Tables(0).Rows(0)("id_chofer").ToString(), idch)
                    dsLog.Dispose()
                    Dim fechaOk As Boolean = (Not String.IsNullOrWhiteSpace(fh)) AndAlso (fh <> "0000-00-00")
                    ' All four fields must pass. The date must be non-blank and not "0000-00-00",
                    ' truck and driver ids must be positive, and the address must be non-blank.
                    ' For example, a null id_camion comes back as 0 through IFNULL and blocks
                    ' issuing.
                    If Not (fechaOk AndAlso idc > 0 AndAlso idch > 0) OrElse String.IsNullOrWhiteSpace(dir) Then
                        MessageBox.Show("Para emitir este tipo de documento (Guía) debe completar la pestaña Logística: " &
                                        "Fecha de inicio de traslado, Camión, Chofer y Dirección de entrega.",
                                        "Validación", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                Else
                    dsLog?.Dispose()
                End If
            End If

            Dim ctx As New FlujoPedido.FlujoCtx With {
                .Serie = CInt(LblSeriePedido.Text),
                .Pedido = CInt(LblNumeroPedido.Text),
                .TipDoc = tipDoc,
                .Documento = 0,
                .IdCliente = Conexion.BuscarDato($"SELECT id_cliente FROM tbl_pedidoh WHERE id_terminal={CInt(LblSeriePedido.Text)} AND id_venta={CInt(LblNumeroPedido.Text)}", 0)
            }

            Dim pasosRealizados As List(Of FlujoPedido.PasoResultado) = Nothing
            Dim completo As Boolean = FlujoPedido.EjecutarFlujoComprobante(ctx, pasosRealizados)

            ' The number is shown even when the flow stops partway, so a second click exits at the
            ' nonzero guard instead of issuing again.
            If ctx.Documento > 0 Then TxtDocumento.Text = ctx.Documento.ToString()

            If Not completo Then
                ' The failure message names the last step the flow reported. If the list is empty,
                ' a generic message is shown.
                Dim ultimo = pasosRealizados.LastOrDefault()
                Dim msg As String = If(ultimo Is Nothing, "El flujo no completó todos los pasos.",
                                        $"Falla en paso '{ultimo.Paso}': {ultimo.Mensaje}")
                MessageBox.Show(msg, "Flujo incompleto", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' LstView is assigned by the caller. If no row is selected, the refresh is skipped.
            ActualizaPedido(LstView)
            Close()

        Catch ex As Exception
            EventLogHelper.LogError("PedidoFacturador.CmdSave_Click", ex,
                $"serie={LblSeriePedido.Text} pedido={LblNumeroPedido.Text} tipdoc={tipDoc} tag={tag}")
            MessageBox.Show($"No se pudo emitir el comprobante: {ex.Message}", "Error",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public LstView As New ListView
    Private Sub ActualizaPedido(Lst As ListView)
        ' The row to refresh comes from the list's selection, not from the labels. Column 0 holds
        ' the series and subitem 1 holds the order; Compromisos is written to subitem 3 and Estado
        ' to subitem 15.
        If Lst.SelectedItems.Count = 0 Then Exit Sub
        Dim serie As String = Lst.SelectedItems(0).Text
        Dim pedido As String = Lst.SelectedItems(0).SubItems(1).Text
        Try
            Dim cSql As String = $"select Compromisos, Estado from tbl_pedidoh WHERE id_terminal={CInt(serie)} AND id_venta={CInt(pedido)}"
            Dim ds As DataSet = BDTools.CargaDS(cSql)
            If ds.Tables(0).Rows.Count = 1 Then
                Lst.SelectedItems(0).SubItems(3).Text = ds.Tables(0).Rows(0)(0).ToString()
                Lst.SelectedItems(0).SubItems(15).Text = ds.Tables(0).Rows(0)(1).ToString()
            End If
            ds.Dispose()
        Catch ex As Exception
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Error al actualizar el pedido: {ex.Message}",
                                                    MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    Public Sub CargarPedido(ByVal Serie As Integer, ByVal Pedido As Integer, ByVal Tdoc As String)
        Conexion.Cargar_Combo(DtTipo,
            "select id, descripcion from tbl_tipcomp where facturacion=1 and id in('01','03')")
        LblSeriePedido.Text = Serie
        LblNumeroPedido.Text = Pedido

        ' The code is padded to two characters, so "1" becomes "01". Codes 19 and 91 select 01,
        ' and 39 and 93 select 03. Tag keeps the raw unpadded code, which the logistics check
        ' compares against.
        Dim sTipo As String = Tdoc.PadLeft(2, "0")
        DtTipo.Tag = Tdoc

        Select Case Tdoc
            Case "19" : sTipo = "01"
            Case "91" : sTipo = "01"
            Case "39" : sTipo = "03"
            Case "93" : sTipo = "03"
        End Select
        DtTipo.SelectedValue = sTipo
    End Sub

    ''' <summary>
    ''' Disposing on close means the form instance cannot be shown again.
    ''' </summary>
    Private Sub PedidoFacturador_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Dispose()
    End Sub
End Class
