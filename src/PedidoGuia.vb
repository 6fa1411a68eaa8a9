''' <summary>
''' A modal form that emits dispatch guides for orders selected in a ListView, which the caller
''' hands over through LstView. On load the series box is filled from the first selected row, and
''' that fills the document box with the next guide correlative for that series. The document box in
''' turn enables or disables the apply button. Applying runs each selected order through
''' FlujoPedido.EjecutarFlujoComprobante, skipping orders already referenced in tbl_guiash, and
''' writes the outcome into the row's fourth column. EstadoEmision, kept in the label's Tag, decides
''' whether the flow uses the fixed guide, inventory and PDF steps.
''' </summary>
Public Class PedidoGuia
    Public LstView As ListView

    ' Estado de la emisión al momento de abrir el modal
    Public Property EstadoEmision As String
        Get
            ' Before the setter runs the Tag is Nothing, so this returns an empty string and every
            ' "Finalizado" check is false.
            Return If(LblEstadoGuia.Tag IsNot Nothing, LblEstadoGuia.Tag.ToString(), String.Empty)
        End Get
        Set(value As String)
            LblEstadoGuia.Tag = value
        End Set
    End Property

    ' ═══════════════════════════════════════════════════════════════
    '  BOTÓN "Aplicar" — emitir guía de despacho vía flujo unificado
    ' ═══════════════════════════════════════════════════════════════
    Private Sub CmdAplicar_Click(sender As Object, e As EventArgs) Handles CmdAplicar.Click
        If LstView Is Nothing OrElse LstView.SelectedItems.Count = 0 Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Seleccione un pedido para guiar.", MessageBoxEffects.MessageType.Warning)
            Return
        End If

        For Each item As ListViewItem In LstView.Items
            If Not item.Selected Then Continue For
            EmitirGuiaPorItem(item)
        Next

        ' The form closes even when some orders were skipped as duplicates or failed, since each
        ' of those was already reported in its own message box.
        Close()
    End Sub

    Private Sub EmitirGuiaPorItem(item As ListViewItem)
        ' Column 0 holds the terminal (series) and column 1 the sale number; column 3 must exist
        ' because the status is written there.
        Dim idTerminal As String = item.Text
        Dim idVenta As String = item.SubItems(1).Text

        ' Guides reference their order in comentarios as "Pedido:TTT-VVVVVV", so terminal "1" and
        ' sale "42" match 'Pedido:001-000042'; single quotes are doubled to keep the literal
        ' intact.
        Dim ds As DataSet = BDTools.CargaDS("SELECT id_venta FROM tbl_guiash " &
                            $"WHERE comentarios='Pedido:{idTerminal.PadLeft(3, "0"c).Replace("'", "''")}-{idVenta.PadLeft(6, "0"c).Replace("'", "''")}'")

        Try
            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
                MessageBox.Show($"El pedido {idTerminal}-{idVenta} ya tiene guía emitida.",
                                "Guía duplicada", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
        Finally
            ' Runs on both the early return and the fall-through, so the dataset is released
            ' before the flow starts.
            ds?.Dispose()
        End Try

        ' Both columns must hold numeric text, because CInt converts them here.
        Dim ctxP As New FlujoPedido.FlujoCtx With {
            .Serie = CInt(idTerminal),
            .Pedido = CInt(idVenta)
        }
        ctxP.IdCliente = BuscarDato($"SELECT id_cliente FROM tbl_pedidoh WHERE id_terminal={ctxP.Serie} AND id_venta={ctxP.Pedido}", 0)

        Dim ctx As FlujoPedido.FlujoCtx = ctxP

        ' Only a finished order gets a fixed document type "09" and step list; otherwise the
        ' flow's own defaults apply.
        If EstadoEmision = "Finalizado" Then
            ' Pedido ya completado: guía + inventario + comprobante PDF
            ctx.TipDoc = "09"
            ctx.PasosOverride = "GUIA,INVENTARIO,PDF"
        End If

        Dim fallo As List(Of FlujoPedido.PasoResultado) = Nothing
        Dim ok = FlujoPedido.EjecutarFlujoComprobante(ctx, fallo)
        If ok Then
            item.SubItems(3).Text = If(EstadoEmision = "Finalizado", "Finalizado", "Guiado")
        Else
            ' The last recorded step result is the one reported, or a generic message when none
            ' was recorded.
            Dim lastF As FlujoPedido.PasoResultado = fallo.LastOrDefault()
            Dim msg = If(lastF Is Nothing, "El flujo no completó todos los pasos.",
                         $"Falla en paso '{lastF.Paso}': {lastF.Mensaje}")

            MessageBox.Show(msg, $"Emisión de guía {idTerminal}-{idVenta}",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Returns silently when the type has no mapping or no voucher number comes back. When the PDF
    ''' fails, the row status stays unchanged but the receivable is still created.
    ''' </summary>
    Private Sub EmitirComprobantePorPedido(item As ListViewItem, idTerminal As String, idVenta As String, tipDoc As String, idCliente As String)
        ' Convertir tipDoc BD (19/39, 91/93) a código de comprobante (01/03)
        Dim tipDocRest = MapearTipoDocComprobante(tipDoc)
        If String.IsNullOrEmpty(tipDocRest) Then Return

        Dim idComprobante As String = ComprobantePedido(tipDocRest, CInt(idTerminal), CInt(idVenta), 0)
        If String.IsNullOrEmpty(idComprobante) Then Return

        ' Marcar estado del comprobante según tipDoc
        Select Case tipDoc
            ' For example tipDoc "19" maps to "01" and marks the voucher estado 3, while "91" also
            ' maps to "01" but marks estado 2.
            Case "19", "39"
                BDTools.UpdateRegistrosS("UPDATE tbl_ventah SET estado=3 " +
                                         $"WHERE id_terminal={CInt(idTerminal)} AND id_venta={idComprobante} AND tipdoc='{tipDocRest}'")
            Case "91", "93"
                BDTools.UpdateRegistrosS("UPDATE tbl_ventah SET estado=2 " +
                                         $"WHERE id_terminal={CInt(idTerminal)} AND id_venta={idComprobante} AND tipdoc='{tipDocRest}'")
        End Select

        ' Usar tipDocRest para impresión (01/03)
        Try
            Dim qpath1 As String = Invocador.Creararchivo(idCliente, "Documentos", "")
            PDFInvocador.PdfFacturas(tipDocRest, CInt(idTerminal), CInt(idComprobante), qpath1, True)
            item.SubItems(3).Text = "Finalizado"
        Catch ex As Exception
            EventLogHelper.LogError("GuiarDOC: error al imprimir comprobante (PDF A4)", ex, $"td={tipDocRest} term={idTerminal} doc={idComprobante}")
        End Try

        ' Crear CxC para documentos guardados
        BDTools.UpdateRegistrosS($"CALL sp_Cuentasxcobrar({CInt(idTerminal)}, {idComprobante}, '{tipDocRest}');")
    End Sub

    ''' <summary>
    ''' Any code outside the four known ones yields an empty string, which callers treat as "do
    ''' nothing".
    ''' </summary>
    Private Function MapearTipoDocComprobante(tipDoc As String) As String
        Select Case tipDoc
            Case "19", "91" : Return "01"
            Case "39", "93" : Return "03"
            Case Else : Return String.Empty
        End Select
    End Function

    Private Sub PedidoGuia_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The labels show the zero-padded value, so "7" becomes "007", or "—" when the box is
        ' blank.
        AddHandler TxtSerie.TextChanged, Sub() LblSerieGuia.Text = If(String.IsNullOrWhiteSpace(TxtSerie.Text), "—", TxtSerie.Text.PadLeft(3, "0"c))
        AddHandler TxtDocumento.TextChanged, Sub() LblNumeroGuia.Text = If(String.IsNullOrWhiteSpace(TxtDocumento.Text), "—", TxtDocumento.Text.PadLeft(6, "0"c))

        If LstView IsNot Nothing AndAlso LstView.SelectedItems.Count > 0 Then
            ' Setting the series raises TxtSerie_TextChanged, which fills the document number.
            TxtSerie.Text = LstView.SelectedItems(0).Text
        End If
    End Sub

    Private Sub CmdCancelar_Click(sender As Object, e As EventArgs) Handles CmdCancelar.Click
        Me.Close()
    End Sub

    Private Sub TxtSerie_TextChanged(sender As Object, e As EventArgs) Handles TxtSerie.TextChanged
        Dim serie As Integer
        ' Clearing the document box also disables CmdAplicar through TxtDocumento_TextChanged.
        If String.IsNullOrWhiteSpace(TxtSerie.Text) OrElse Not Integer.TryParse(TxtSerie.Text, serie) Then
            TxtDocumento.Text = String.Empty
            Return
        End If

        ' The proposed guide number is the terminal's stored correlative plus one for document
        ' type "09".
        TxtDocumento.Text = BuscarDato($"SELECT correlativo+1 FROM tbl_terminales WHERE id={serie} AND tipdoc='09' FOR UPDATE", 0)
    End Sub

    Private Sub TxtDocumento_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxtDocumento.KeyPress
        SoloNumeros(TxtDocumento, sender, e)
    End Sub

    Private Sub TxtDocumento_TextChanged(sender As Object, e As EventArgs) Handles TxtDocumento.TextChanged
        Dim valor As Double
        ' "0" or an empty box disables applying, while "15" enables it.
        CmdAplicar.Enabled = TxtDocumento.Text.Trim().Length > 0 AndAlso
                             Double.TryParse(TxtDocumento.Text, valor) AndAlso
                             valor > 0
    End Sub

End Class
