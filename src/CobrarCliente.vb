''' <summary>
''' Records a customer payment against the checked documents in a list handed over by the caller.
''' ListaRecorrer must be called before saving, or the form walks its own empty list. Load fills the
''' payment-method and bank-account combos, and typing an amount updates the remaining balance and
''' enables saving. Saving checks the input, creates one voucher header, inserts one detail row per
''' checked document, then closes the form.
''' </summary>
Public Class CobrarCliente
    Private Sub CobrarCliente_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Cargar_Combo(Dtmetodo, "SELECT id, descripcion FROM tbl_metodos WHERE grupo=0 AND estado=1")
        Cargar_Combo(cboBanco, "SELECT cuenta id, concat(Banco,' ', Simbolo,'  ',Cuenta) Banco from vw_bancocuenta")
    End Sub


    Private Sub CmdSave_Click(sender As Object, e As EventArgs) Handles CmdSave.Click
        If TxtAbono.Text.Length = 0 Then
            MsgBox("Ingrese un monto", vbCritical, "NANO Invoice")
        ElseIf TxtAbono.Text <= 0 Then
            MsgBox("Ingrese un monto válido", vbCritical, "NANO Invoice")
        ElseIf TxtReferencia.Text.Length = 0 Then
            MsgBox("Ingrese una referencia para cancelar el documento", vbCritical, "NANO Invoice")
        Else
            UpdateRegistrosE("INSERT INTO tbl_cuentaxcobrarv (fecha) VALUES (CURRENT_TIMESTAMP());")
            ' The header's generated id becomes the voucher that links every detail row inserted
            ' below.
            Dim idvoucher As Integer = BuscarDato("select last_insert_id()", 0)
            ' Each detail insert runs @numero:=@numero+1, so resetting it here numbers this
            ' voucher's rows 1, 2, 3 and so on.
            UpdateRegistrosS("Set @numero=0;")
            ' Starts at the full payment and shrinks as each document takes its share.
            Dim restante As Double = CDbl(TxtAbono.Text)
            For Each item As ListViewItem In ListviewSaldo.Items
                If item.Checked = True Then

                    Dim montocancelado As Double = 0.0

                    ' Each checked document is capped at its own balance in column 5. The amount
                    ' left after previous documents is reduced as each one is paid, so every one is
                    ' compared against what remains: 100 against a balance of 60 pays 60; against 150 it pays 100.
                    If restante > CDbl(item.SubItems(5).Text) Then
                        montocancelado = item.SubItems(5).Text
                    ElseIf restante = CDbl(item.SubItems(5).Text) Then
                        montocancelado = item.SubItems(5).Text
                    ElseIf restante < CDbl(item.SubItems(5).Text) Then
                        montocancelado = restante
                    End If
                    restante -= montocancelado

                    ' The caller's list shows the amount paid and the new balance. For example, a
                    ' balance of 60 paid with 60 shows 0.00, and the format pads 5 to 05.00.
                    item.SubItems(6).Text = Format(montocancelado, "##,##00.00")
                    item.SubItems(7).Text = Format((item.SubItems(5).Text - item.SubItems(6).Text), "##,##00.00")
                    ' The amount is stored as a positive number with invariant culture, so the
                    ' decimal separator is always a dot.
                    UpdateRegistrosS("INSERT INTO tbl_cuentasxcobrard (voucher,id_terminal, id_venta, tipdoc, sec, fecha, tippag, referencia, Monto, otros, cuenta) VALUES (" & idvoucher & ",'" & EscaparSql(item.SubItems(1).Text) & "', '" & EscaparSql(item.SubItems(2).Text) & "', '" & EscaparSql(item.Text) & "', @numero:=@numero+1, '" & Format(TxtDesde.Value, "yyyy-MM-dd") & "','" & EscaparSql(Convert.ToString(Dtmetodo.SelectedValue)) & "', '" & EscaparSql(TxtReferencia.Text.ToUpper) & "'," & If(montocancelado < 0, montocancelado * -1, montocancelado).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", '" & EscaparSql(TxtComentarios.Text.ToUpper) & "','" & EscaparSql(Convert.ToString(cboBanco.SelectedValue)) & "' );")
                    item.Checked = False
                End If
            Next
            ListviewSaldo.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Doubling backslashes and single quotes keeps the text inside a quoted SQL literal, and
    ''' Nothing becomes an empty string.
    ''' </summary>
    Private Shared Function EscaparSql(texto As String) As String
        If texto Is Nothing Then Return ""
        Return texto.Replace("\", "\\").Replace("'", "''")
    End Function

    Dim ListviewSaldo As New ListView
    ''' <summary>
    ''' The form keeps the caller's own ListView, so the column changes and unchecking made while
    ''' saving show up there.
    ''' </summary>
    Public Sub ListaRecorrer(List As ListView)
        ListviewSaldo = List
    End Sub

    Private Sub CobrarCliente_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub

    Private Sub TxtAbono_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxtAbono.KeyPress
        SoloNumeros(TxtAbono, sender, e)
    End Sub

    Private Sub TxtAbono_TextChanged(sender As Object, e As EventArgs) Handles TxtAbono.TextChanged
        If TxtAbono.Text.Length > 0 Then

            Dim monto As Double
            ' Text that is not numeric, or is zero or less, disables saving.
            If Double.TryParse(TxtAbono.Text, monto) AndAlso monto > 0 Then
                ' For example, a settlement of 500 with an amount of 120 shows 380.
                LblSaldo.Text = LblLiquidacion.Text - monto
                CmdSave.Enabled = True
            Else
                LblSaldo.Text = "0.00"
                CmdSave.Enabled = False
            End If
        Else
            LblSaldo.Text = "0.00"
            CmdSave.Enabled = False
        End If
    End Sub

End Class
