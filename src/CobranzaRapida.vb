''' <summary>
''' Quick payment entry form. On load it fills the payment-method and bank-account combos. TxtAbono
''' passes each keystroke through Conexion.SoloNumeros, and on every change it recomputes the
''' remaining balance from LblLiquidacion, enabling save only for a parsed positive amount. Saving
''' checks amount and reference, inserts a header row, reads its generated id, inserts one detail
''' row tied to it, then closes the form, which disposes itself.
''' </summary>
Public Class CobranzaRapida

    Private Sub CobranzaRapida_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The combo value is the method id, later stored as tippag.
        Conexion.Cargar_Combo(Dtmetodo, "SELECT id, descripcion FROM tbl_metodos WHERE grupo=0 AND estado=1")
        ' The account number is the combo value, stored in the cuenta column.
        Conexion.Cargar_Combo(cboBanco, "SELECT cuenta id, concat(Banco,' ', Simbolo,'  ',Cuenta) Banco from vw_bancocuenta")
    End Sub

    Private Sub CmdSave_Click(sender As Object, e As EventArgs) Handles CmdSave.Click
        If TxtAbono.Text.Length = 0 Then
            MsgBox("Ingrese un monto", vbCritical, "NANO Invoice")
            Exit Sub
        End If
        If CDbl(TxtAbono.Text) <= 0 Then
            MsgBox("Ingrese un monto válido", vbCritical, "NANO Invoice")
            Exit Sub
        End If
        If TxtReferencia.Text.Length = 0 Then
            MsgBox("Ingrese una referencia para cancelar el documento", vbCritical, "NANO Invoice")
            Exit Sub
        End If
        BDTools.UpdateRegistrosE("INSERT INTO tbl_cuentaxcobrarv (fecha) VALUES (CURRENT_TIMESTAMP());")
        ' The header's generated id becomes the voucher linking the detail row.
        Dim doc As Integer = Conexion.BuscarDato("select last_insert_id()", 0)
        ' Resetting @numero makes @numero:=@numero+1 in the next insert yield sec = 1.
        BDTools.UpdateRegistrosS("Set @numero=0;")
        ' The amount is formatted with the invariant culture, so 12,5 parsed under a comma-decimal
        ' culture is written as 12.5.
        BDTools.UpdateRegistrosS("INSERT INTO tbl_cuentasxcobrard (voucher,id_terminal, id_venta, tipdoc, sec, fecha, tippag, referencia, Monto, otros, cuenta) VALUES (" & CStr(doc) & "," & LblSerie.Text & ", " & LblNumero.Text & ", '" & LblTipo.Tag & "', @numero:=@numero+1, '" & Format(TxtDesde.Value, "yyyy-MM-dd") & "'," & Dtmetodo.SelectedValue & ", '" & TxtReferencia.Text.ToUpper().Replace("\", "\\").Replace("'", "''") & "'," & CDbl(TxtAbono.Text).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", '" & TxtComentarios.Text.ToUpper().Replace("\", "\\").Replace("'", "''") & "','" & cboBanco.SelectedValue & "' );")
        Close()

    End Sub

    Private Sub CobranzaRapida_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Dispose()
    End Sub

    Private Sub TxtAbono_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxtAbono.KeyPress
        Conexion.SoloNumeros(TxtAbono, sender, e)
    End Sub

    Private Sub TxtAbono_TextChanged(sender As Object, e As EventArgs) Handles TxtAbono.TextChanged
        If (TxtAbono.Text.Length > 0) Then
            Dim monto As Double
            If (Double.TryParse(TxtAbono.Text, monto) AndAlso monto > 0) Then
                ' Example: liquidation 100.00 and amount 30 give a balance of 70; amounts above
                ' the liquidation give a negative balance.
                LblSaldo.Text = CDbl(LblLiquidacion.Text) - monto
                CmdSave.Enabled = True
            Else
                LblSaldo.Text = ("0.00")
                CmdSave.Enabled = False
            End If
        Else
            LblSaldo.Text = ("0.00")
            CmdSave.Enabled = False
        End If
    End Sub
End Class
