''' <summary>
''' Form that records a manual debit note against an existing sale document and prints its ticket.
''' Carga fills the labels with the source document type, series and number, and loads the reason
''' list; CmdSave_Click reads those labels back. Saving validates the amount and reason and asks for
''' confirmation. It then makes sure a printer is set up for type "08" on this series and terminal,
''' creates the note with a stored procedure, updates receivables and prints.
''' </summary>
Public Class NotaDebitoManual

    ''' <summary>
    ''' CmdSave_Click builds every query from the label values set here. Any error, including a
    ''' failure to load the reason list, is only shown in a message box.
    ''' </summary>
    Public Sub Carga(ByVal Tdoc As String, ByVal Serie As Integer, ByVal Corre As Integer)
        Try
            Me.LblTdoc.Text = Tdoc
            Me.LblSerie.Text = Serie
            Me.LblDoc.Text = Corre
            Call Conexion.Cargar_Combo(Me.CboMotanula, "select * from tbl_tipond")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    Private Sub CmdSave_Click(sender As Object, e As EventArgs) Handles CmdSave.Click

        If TxtMonto.Text.Trim.Length = 0 Then
            MsgBox("Ingrese un monto válido", MsgBoxStyle.Critical, "NANO Invoice")
            Exit Sub
        End If
        ' IsNumeric runs first, so OrElse never compares non-numeric text with zero. For example,
        ' "abc" stops at IsNumeric, while "0" or "-5" fail the second test.
        If Not IsNumeric(TxtMonto.Text) OrElse TxtMonto.Text <= 0 Then
            MsgBox("Ingrese un monto válido", MsgBoxStyle.Critical, "NANO Invoice")
            Exit Sub
        End If

        ' The reason value "00" is treated as no reason chosen.
        If Me.CboMotanula.SelectedValue = "00" Then
            MessageBox.Show(Main, "Debe elegir un tipo de nota de credito", My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            CboMotanula.Focus()
            Exit Sub
        End If
        If TxtMonto.Text <= 0 Then
            MessageBox.Show(Main, "El monto del documento debe ser mayor a cero", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        Dim res As DialogResult
        res = MessageBox.Show(Main, "Desea generar e imprimir el documento de todas maneras?", "NANO Invoice", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If res <> DialogResult.Yes Then Exit Sub

        Dim df As New DataSet
        ' A printer is looked up by document type "08", the series and this machine's name, and
        ' exactly one row is expected.
        df = BDTools.CargaDS("select IMPRESORA,TIPO,PAPEL from tbl_imprinters where td='" & "08" & "' and serie=" & LblSerie.Text & " and terminal='" & My.Computer.Name & "'")
        If df.Tables(0).Rows.Count <> 1 Then
            ' With no match, or more than one, the user picks a printer. Cancelling leaves the
            ' form open; otherwise the lookup runs again to pick up the new row.
            If Not ImpresoraHelper.AsegurarImpresoraDocumento("08", Val(LblSerie.Text), My.Computer.Name, "Seleccionar impresora para la Nota de Débito") Then
                Me.CmdSave.Enabled = True
                Exit Sub
            End If

            df = BDTools.CargaDS("select IMPRESORA,TIPO,PAPEL from tbl_imprinters where td='" & "08" & "' and serie=" & LblSerie.Text & " and terminal='" & My.Computer.Name & "'")
        End If

        If df.Tables(0).Rows.Count = 1 Then
            ' Disabled while saving so a second click cannot create a duplicate note.
            Me.CmdSave.Enabled = False
            Dim cc As New DataSet
            Dim rpt As String
            ' The source sale must match exactly one row; otherwise no note is created, yet the
            ' form still closes.
            cc = BDTools.CargaDS("select id_cliente from tbl_ventah where id_terminal=" & LblSerie.Text & " and id_venta=" & LblDoc.Text & " and tipdoc='" & MySql.Data.MySqlClient.MySqlHelper.EscapeString(LblTdoc.Text) & "'")
            If cc.Tables(0).Rows.Count = 1 Then
                Dim corre As Integer
                ' The first column of the procedure's result becomes the new note number. The
                ' reason is sent as "code-text", and the description is uppercased.
                corre = Conexion.BuscarDato("CALL sp_ndebitomanual('" & MySql.Data.MySqlClient.MySqlHelper.EscapeString(LblTdoc.Text) & "', " & LblSerie.Text & ", " & LblDoc.Text & ", " & CDbl(TxtMonto.Text) & ", '" & MySql.Data.MySqlClient.MySqlHelper.EscapeString(TxtDescripcion.Text.ToUpper) & "', '" & MySql.Data.MySqlClient.MySqlHelper.EscapeString(CboMotanula.SelectedValue & "-" & CboMotanula.Text) & "')", 0)
                BDTools.UpdateRegistrosS("CALL sp_Cuentasxcobrar(" & LblSerie.Text & ", " & corre & ", '08');")
                Try
                    Dim carpetaNotas As String = IO.Path.Combine(IO.Path.GetTempPath(), "NotasTickets")
                    If Not IO.Directory.Exists(carpetaNotas) Then IO.Directory.CreateDirectory(carpetaNotas)
                    ' A print failure is logged and shown as a warning only, because the note and
                    ' receivable are already saved.
                    InvocaImpresiones.MandaImpresionComprobantes("08", Val(LblSerie.Text), corre, carpetaNotas, True)
                Catch ex As Exception
                    EventLogHelper.LogError("NotaDebitoManual.Imprimir", ex, $"08 {LblSerie.Text}-{corre}")
                    MessageBox.Show(Main,
                "La nota se generó, pero no se pudo imprimir el ticket:" & vbCrLf & ex.Message,
                "Impresión", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End Try

                rpt = Conexion.BuscarDato("SELECT left(Split_mysql(comentarios,':',1),1) s FROM tbl_ventah WHERE id_terminal=" & LblSerie.Text & " AND id_venta=" & corre & " AND tipdoc='" & "08" & "'", 0)
                If rpt <> "B" Then

                Else

                End If
            End If
            cc.Dispose()
            Me.CmdSave.Enabled = True
        Else
            Me.CmdSave.Enabled = True
        End If
        ' Runs on every path without an early exit, including when the printer or the sale was not
        ' found.
        Me.Close()
    End Sub


End Class
