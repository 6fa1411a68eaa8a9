Imports System.IO
''' <summary>
''' Form that issues a credit note against an existing sale. Carga must run first, because it fills
''' the labels that every later query reads; then the save button validates the input, creates the
''' note, updates the related records and prints.
''' </summary>
Public Class NotaCreditoManual


    ''' <summary>
    ''' Stores the source document's type, series and number in labels. The save handler builds all
    ''' of its SQL from these label texts, so it depends on this call having been made first.
    ''' </summary>
    Public Sub Carga(Tdoc As String, Serie As Integer, Corre As Integer)

        Try

            LblTdoc.Text = Tdoc
            LblSerie.Text = Serie
            LblDoc.Text = Corre

            ' Fills the reason combo with only the three listed reason ids; saving later reads
            ' both its SelectedValue and its displayed Text.
            Conexion.Cargar_Combo(CboMotanula, "select * from tbl_tiponc where id in('04','05','09')")

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub CmdSave_Click(sender As Object, e As EventArgs) Handles CmdSave.Click

        ' Blank input is rejected here; the next check rejects non-numeric or non-positive input.
        ' For example, "abc", "0" and "-5" all stop before any database work.
        If TxtMonto.Text.Trim.Length = 0 Then
            MsgBox("Ingrese un monto válido", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "NANO Invoice")
            Exit Sub
        Else
            If Not IsNumeric(TxtMonto.Text) OrElse CDbl(TxtMonto.Text) <= 0 Then
                MsgBox("Ingrese un monto válido", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "NANO Invoice")
                Exit Sub
            End If
        End If

        ' A selected value of "00" counts as no reason chosen.
        If CboMotanula.SelectedValue = "00" Then
            MessageBox.Show(Main, "Debe elegir un tipo de nota de credito", My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            CboMotanula.Focus()
            Exit Sub
        End If

        Dim respuesta As DialogResult
        respuesta = MessageBox.Show(Main, "Desea generar e imprimir el documento de todas maneras?", "NANO Invoice", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

        If respuesta = DialogResult.Yes Then
            Dim dsIMprt As New DataSet
            dsIMprt = CargaDS("select IMPRESORA,TIPO,PAPEL from tbl_imprinters where td='07' and serie=" & LblSerie.Text & " and terminal='" + My.Computer.Name + "'")
            ' Exactly one printer row for type '07', this series and this machine is required.
            ' Otherwise the user is asked to choose one, and the query is rerun so the following
            ' count check sees the new row.
            If dsIMprt.Tables(0).Rows.Count <> 1 Then
                If Not ImpresoraHelper.AsegurarImpresoraDocumento("07", CInt(Val(LblSerie.Text)), My.Computer.Name, "Seleccionar impresora para la Nota de Crédito") Then
                    CmdSave.Enabled = True
                    Exit Sub
                End If
                dsIMprt = CargaDS("select IMPRESORA,TIPO,PAPEL from tbl_imprinters where td='07' and serie=" & LblSerie.Text & " and terminal='" + My.Computer.Name + "'")
            End If


            If dsIMprt.Tables(0).Rows.Count = 1 Then
                ' Disabled while the note is generated so a second click cannot start another one.
                CmdSave.Enabled = False
                Dim x As Integer

                Dim data As New DataSet
                data = CargaDS("select id_cliente from tbl_ventah where id_terminal=" & LblSerie.Text & " and id_venta=" & LblDoc.Text & " and tipdoc='" & LblTdoc.Text & "'")
                ' The note is created only when the source sale matches this terminal, number and
                ' type; otherwise nothing is written, but the form still closes.
                If data.Tables(0).Rows.Count = 1 Then
                    ' The procedure returns the new note's number, which is stored in x.
                    ' Backslashes and single quotes in the description are doubled so they stay
                    ' inside the quoted SQL literal. The reason is saved as id, a hyphen, then the
                    ' combo text.
                    x = BuscarDato("CALL sp_ncreditomanual('" & LblTdoc.Text & "', " & LblSerie.Text & ", " & LblDoc.Text & ", " & CStr(CDbl(TxtMonto.Text)) & ", '" & TxtDescripcion.Text.ToUpper().Replace("\", "\\").Replace("'", "''") & "', '" & CboMotanula.SelectedValue & "-" & CboMotanula.Text & "')", 0)

                    ' Both follow-up procedures take x, so they must run after the note has been
                    ' created.
                    UpdateRegistrosS("CALL sp_Cuentasxcobrar(" & LblSerie.Text & ", " & CStr(x) & ", '07');")
                    UpdateRegistrosS("CALL sp_ncreditoabona(" & LblSerie.Text & "," & CStr(x) & ");")

                    ' Print errors are logged and shown as a warning but not rethrown, because the
                    ' note is already stored.
                    Try
                        Dim carpetaNotasTempo = Path.Combine(Path.GetTempPath(), "NotasTickets")
                        If Not Directory.Exists(carpetaNotasTempo) Then
                            Directory.CreateDirectory(carpetaNotasTempo)
                        End If

                        InvocaImpresiones.MandaImpresionComprobantes(
                            "07",
                            CInt(Val(LblSerie.Text)),
                            x,
                            carpetaNotasTempo,
                            True)
                    Catch exPrint As Exception
                        EventLogHelper.LogError("NotaCreditoManual.Imprimir", exPrint, $"07 {LblSerie.Text}-{x}")
                        MessageBox.Show(Main, $"La nota se generó, pero no se pudo imprimir el ticket:{vbCrLf}{exPrint.Message}",
                                        "Impresión", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End Try

                    Dim Tit As String
                    Tit = BuscarDato("SELECT left(Split_mysql(comentarios,':',1),1) s FROM tbl_ventah WHERE id_terminal=" & LblSerie.Text & " AND id_venta=" & x & " AND tipdoc='07'", 0)
                    Select Case Tit
                        Case "B"


                    End Select

                End If
                data.Dispose()
                CmdSave.Enabled = True
            Else
                CmdSave.Enabled = True
            End If
            ' Runs after every Yes answer that gets past the printer selection, whether or not a
            ' note was created.
            Me.Close()
        End If

    End Sub

    Private Sub NotaCreditoManual_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
End Class
