''' <summary>
''' Form that cancels a whole sale by issuing a credit note of type "07" against it. Carga must run
''' first: it stores the document type, series and number in labels, and CmdSave reads them back to
''' build every query. Saving first checks whether the sale can still be credited and asks for
''' confirmation. It then makes sure a printer is set up for this terminal and series. Next it
''' creates the note through a stored procedure, copies the free-transfer status and validates the
''' detail. Finally it posts receivables and payments and prints the ticket.
''' </summary>
Public Class NotasCredito

    ''' <summary>
    ''' Fills the reason combo from tbl_tiponc, then fixes it to the entry whose value is "01" and
    ''' disables it, so the user cannot choose another reason.
    ''' </summary>
    Public Sub Carga(ByVal Tdoc As String, ByVal Serie As Integer, ByVal Corre As Integer)
        Try
            LblTdoc.Text = Tdoc
            LblSerie.Text = Serie
            LblDoc.Text = Corre
            Conexion.Cargar_Combo(CboMotanula, "select * from tbl_tiponc")
            CboMotanula.SelectedValue = "01"
            CboMotanula.Enabled = False
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Disposing on close means this instance cannot be shown again, so each note needs a new form.
    ''' </summary>
    Private Sub NotasCredito_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Closes the form without creating a note.
    ''' </summary>
    Private Sub CmdSalir_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub

    Private Sub CmdSave_Click(sender As Object, e As EventArgs) Handles CmdSave.Click

        ' A sale line with saldo=0 and inventario=1 counts as already returned or cancelled. One
        ' such line is enough to block the whole cancellation.
        Dim Duplicados As Integer = Conexion.BuscarDato("SELECT COUNT(id_articulo) Items FROM tbl_ventad where id_terminal=" & LblSerie.Text & " and id_venta=" & LblDoc.Text & " and tipdoc='" & LblTdoc.Text & "' AND saldo=0 and inventario=1;", 0)
        If Duplicados > 0 Then
            MsgBox("No es posible anular esta operación por tener devoluciones parciales o haber sido anulada anteriormente", MsgBoxStyle.Critical, "NANO Invoice")
        Else

            ' ─── Pre-chequeo: ¿queda crédito disponible en el doc? ──────────────────────
            ' Sin esto, una nota con todo el documento ya acreditado nacería con líneas
            ' en cero y SUNAT la rechaza con 3286. Se cancela ANTES de pedir confirmación.
            Dim credDisp As Decimal = NotasValidacion.CreditoDisponible(LblTdoc.Text, Val(LblSerie.Text), Val(LblDoc.Text))
            ' Stops here while CmdSave is still enabled, so the user can pick another document
            ' without reopening anything.
            If credDisp <= 0 Then
                NotasValidacion.AvisarBloqueo(Me, "Este comprobante ya fue acreditado en su totalidad por notas de crédito anteriores." & vbCrLf & vbCrLf &
                                               "Emitir otra generaría una nota con todas sus líneas en cero, que SUNAT rechaza (código 3286)." & vbCrLf & vbCrLf &
                                               "Revise las notas de crédito ya emitidas contra este documento.")
                Return
            End If
            Dim dialogsunat As DialogResult
            dialogsunat = (MessageBox.Show(Main, "Desea generar e imprimir el documento de todas maneras?", "NANO Invoice", MessageBoxButtons.YesNo, MessageBoxIcon.Question))
            If dialogsunat = Windows.Forms.DialogResult.Yes Then
                ' Disabling the button keeps a second click from creating a duplicate note while
                ' the chain below runs. Each early exit re-enables it.
                CmdSave.Enabled = False

                ' ─── PASO 1: verificar que hay impresora específica antes de crear ─────────
                Dim ds_pre As New DataSet
                ds_pre = BDTools.CargaDS("select IMPRESORA,TIPO,PAPEL from tbl_imprinters where td='07' and serie=" & LblSerie.Text & " and terminal='" & My.Computer.Name & "'")
                ' Exactly one printer row must exist. Zero or several rows open the helper so the
                ' user can pick one, and then the query runs again. If that still does not give
                ' one row, the outer Else only re-enables the button and the form closes with no
                ' note created.
                If ds_pre.Tables(0).Rows.Count <> 1 Then
                    If Not ImpresoraHelper.AsegurarImpresoraDocumento("07", Val(LblSerie.Text), My.Computer.Name, "Seleccionar impresora para la Nota de Crédito") Then
                        CmdSave.Enabled = True
                        Return
                    End If
                    ' Recargar después de que el usuario seleccionó la impresora
                    ds_pre = BDTools.CargaDS("select IMPRESORA,TIPO,PAPEL from tbl_imprinters where td='07' and serie=" & LblSerie.Text & " and terminal='" & My.Computer.Name & "'")
                End If
                ' Solo si hay impresora: crear la nota
                Dim ds As New DataSet
                ds = ds_pre
                If ds.Tables(0).Rows.Count = 1 Then
                    Dim dsNC As New DataSet
                    ' The sale header must match exactly one row. Otherwise nothing is created,
                    ' and the form still closes below.
                    dsNC = BDTools.CargaDS("select id_cliente from tbl_ventah where id_terminal=" & LblSerie.Text & " and id_venta=" & LblDoc.Text & " and tipdoc='" & LblTdoc.Text & "'")
                    If dsNC.Tables(0).Rows.Count = 1 Then
                        ' The procedure returns the new note's number, which every later step
                        ' uses. The reason is sent as value, dash, then the combo's shown text.
                        Dim DocAnula As Integer = Conexion.BuscarDato("CALL sp_ncreditoanula('" & LblTdoc.Text & "', " & LblSerie.Text & ", " & LblDoc.Text & ", '" & CboMotanula.SelectedValue & "-" & CboMotanula.Text & "')", 0)
                        ' Si el documento de venta original fue gratuito, la nota
                        ' se marca también como gratuita.
                        If ValidacionComprobanteBase.EsTransferenciaGratuita(LblTdoc.Text, LblSerie.Text, LblDoc.Text) Then
                            ' Marking happens before ValidarDetalle, so the validation sees the
                            ' note with its free flag already set.
                            NotasValidacion.MarcarNotaComoGratuita(Val(LblSerie.Text), DocAnula, "07")
                        End If
                        ' BLOQUEO si el detalle de la nota no es válido para SUNAT.
                        Dim resDet As NotasValidacion.Resultado = NotasValidacion.ValidarDetalle("07", Val(LblSerie.Text), DocAnula)
                        ' By this point the note is already stored. On failure it is logged and
                        ' the user is warned. Receivables, payment posting and printing are all
                        ' skipped.
                        If Not resDet.EsValido Then
                            EventLogHelper.LogError("NotasCredito: nota creada con detalle inválido",
                                New System.Exception(resDet.Mensaje("07")),
                                $"07 {LblSerie.Text}-{DocAnula}")
                            NotasValidacion.AvisarBloqueo(Me, resDet.Mensaje("07") & vbCrLf &
                                $"La nota {DocAnula} quedó creada pero NO se envió a SUNAT." & vbCrLf &
                                "Corrija el detalle y reenvíela desde el Monitor SUNAT, o anúlela.")
                            dsNC.Dispose()
                            CmdSave.Enabled = True
                            Return
                        End If
                        ' Receivables are posted before the payment procedure runs for the same
                        ' note number.
                        BDTools.UpdateRegistrosS("CALL sp_Cuentasxcobrar(" & LblSerie.Text & ", " & DocAnula & ", '07');")
                        BDTools.UpdateRegistrosS("CALL sp_ncreditoabona(" & LblSerie.Text & "," & DocAnula & ");")
                        ' Impresión del ticket de la nota
                        Try
                            ' Ticket files go to a NotasTickets folder under the user's temp path,
                            ' which is created on first use.
                            Dim tmpDirNC As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "NotasTickets")
                            If Not System.IO.Directory.Exists(tmpDirNC) Then System.IO.Directory.CreateDirectory(tmpDirNC)
                            InvocaImpresiones.MandaImpresionComprobantes("07", Val(LblSerie.Text), DocAnula, tmpDirNC, True)
                        Catch exNC As Exception
                            EventLogHelper.LogError("NotasCredito.Imprimir", exNC, $"07 {LblSerie.Text}-{DocAnula}")
                            MessageBox.Show(Main, "La nota se generó, pero no se pudo imprimir el ticket:" & vbCrLf & exNC.Message, "Impresión", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        End Try
                        ' Reads the first character of the first ':'-separated field in the note's
                        ' comments.
                        Dim MostrarTermica As String = Conexion.BuscarDato("SELECT left(Split_mysql(comentarios,':',1),1) s FROM tbl_ventah WHERE id_terminal=" & LblSerie.Text & " AND id_venta=" & DocAnula & " AND tipdoc='07'", 0)
                    End If
                    dsNC.Dispose()
                    CmdSave.Enabled = True
                Else
                    CmdSave.Enabled = True
                End If
                ' Reached after any confirmed attempt that did not exit early, whether or not a
                ' note was created.
                Me.Close()
            End If
        End If
    End Sub
End Class
