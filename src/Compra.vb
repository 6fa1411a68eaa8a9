''' <summary>
''' Records a purchase document in tbl_regcompras. Typing a RUC shows the matching name from
''' tbl_clientes, and typing a total splits it into subtotal and IGV using the factor loaded at
''' startup. Saving is only enabled while that total is a positive number, and the insert reads the
''' subtotal and IGV labels that the total handler filled. After a save the fields are cleared for
''' the next entry.
''' </summary>
Public Class Compra

    ''' <summary>
    ''' Doubles backslashes and single quotes so the text can sit inside a single-quoted SQL
    ''' literal, e.g. O'Neil becomes O''Neil.
    ''' </summary>
    Private Function EscaparSql(valor As String) As String
        Return valor.Replace("\", "\\").Replace("'", "''")
    End Function

    Private Sub TxtRuc_TextChanged(sender As Object, e As EventArgs) Handles TxtRuc.TextChanged

        ' Runs on every keystroke, so the name label tracks partial RUCs as they are typed.
        LblCliente.Text = Conexion.BuscarDato("select nombre from tbl_clientes c where ruc='" & EscaparSql(TxtRuc.Text) & "'", 0).ToUpper

    End Sub

    Private Sub Compra_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' Only document types with facturacion 0 or 1 are offered; id becomes the combo's selected
        ' value.
        Conexion.Cargar_Combo(dtTipo, "select id, descripcion from tbl_tipcomp where facturacion in(0,1)")

        TxtfVence.Text = ""

        TxtFactor.Text = Conexion.FactorIGV
    End Sub

    Private Sub CmdGuardar_Click(sender As Object, e As EventArgs) Handles CmdGuardar.Click
        If TxtRuc.Text.Trim.Length = 0 Then
            TxtRuc.Focus()
            Exit Sub
        End If

        ' An empty factor or exchange rate is stored as 0 rather than blocking the save.
        If TxtFactor.Text.Trim.Length = 0 Then TxtFactor.Text = 0
        If TxtTc.Text.Trim.Length = 0 Then TxtTc.Text = 0
        If Not IsNumeric(TxtTc.Text) Then
            TxtTc.Focus()
            Exit Sub
        End If

        If TxtSerie.Text.Trim.Length = 0 Then
            TxtSerie.Focus()
            Exit Sub
        End If

        If TxtCorre.Text.Trim.Length = 0 OrElse Not IsNumeric(TxtCorre.Text) Then
            TxtCorre.Focus()
            Exit Sub
        End If

        If IsDate(TxtfEmision.Text) = False Then
            TxtfEmision.Focus()
            Exit Sub
        End If
        ' An empty or invalid due date is replaced by the minimum date, so it is saved as
        ' 0001-01-01.
        If IsDate(TxtfVence.Text) = False Then TxtfVence.Text = "01-01-0001"
        Dim Vencimiento As String = Format(CDate(TxtfVence.Text), "yyyy-MM-dd")
        If IsDate(TxtfVence.Text) = False Then Vencimiento = "0001-01-01"
        ' Str always writes a period as the decimal separator, whatever the culture. On a key
        ' clash the amounts, dates, factor and rate are overwritten, while the supplier, type,
        ' series and correlative stay as they were.
        BDTools.UpdateRegistrosS(("INSERT INTO tbl_regcompras (id_proveedor, tipdoc, serie, correlativo, femision, fvencimiento, subtotal, igv, total, facigv,tcambio) VALUES ('" & EscaparSql(TxtRuc.Text) & "', '" & dtTipo.SelectedValue & "', '" & EscaparSql(TxtSerie.Text.ToUpper) & "', " & CInt(TxtCorre.Text) & ", '" & Format(CDate(TxtfEmision.Text), "yyyy-MM-dd") & "', '" & Vencimiento & "', " & Str(CDbl(LblSubTotal.Text)) & ", " & Str(CDbl(LblIgv.Text)) & ", " & Str(CDbl(TxtTotal.Text)) & "," & Str(CDbl(TxtFactor.Text)) & "," & Str(CDbl(TxtTc.Text)) & ") ON DUPLICATE KEY UPDATE subtotal=" & Str(CDbl(LblSubTotal.Text)) & ",igv=" & Str(CDbl(LblIgv.Text)) & ",total=" & Str(CDbl(TxtTotal.Text)) & ", femision='" & Format(CDate(TxtfEmision.Text), "yyyy-MM-dd") & "', fvencimiento='" & Vencimiento & "', facigv=" & Str(CDbl(TxtFactor.Text)) & ", tcambio=" & Str(CDbl(TxtTc.Text)) & ""))


        TxtSerie.Text = ""
        TxtCorre.Text = ""
        TxtfEmision.Text = ""
        TxtfVence.Text = ""
        TxtTotal.Text = ""
        dtTipo.SelectedValue = ""
        TxtRuc.Text = ""
        LblCliente.Text = "Nombre"
        ' The factor is reloaded because the user may have edited it.
        TxtFactor.Text = Conexion.FactorIGV
        TxtRuc.Focus()
    End Sub

    Private Sub TxtTotal_TextChanged(sender As Object, e As EventArgs) Handles TxtTotal.TextChanged
        If TxtTotal.Text.Trim.Length = 0 Then
            CmdGuardar.Enabled = False
            LblSubTotal.Text = "0.00"
            LblIgv.Text = "0.00"
        ElseIf Not IsNumeric(TxtTotal.Text) OrElse CDbl(TxtTotal.Text) = 0 Then
            CmdGuardar.Enabled = False
            LblSubTotal.Text = "0.00"
            LblIgv.Text = "0.00"
        ElseIf CDbl(TxtTotal.Text) > 0 Then
            ' Example: a total of 118 with factor 18 gives a subtotal of 118 / 1.18 = 100 and an
            ' IGV of 100 × 0.18 = 18.
            LblSubTotal.Text = CDbl(TxtTotal.Text) / (1 + (CDbl(TxtFactor.Text) / 100))
            LblIgv.Text = CDbl(LblSubTotal.Text) * (CDbl(TxtFactor.Text) / 100)
            CmdGuardar.Enabled = True
        Else
            CmdGuardar.Enabled = False
        End If
    End Sub

    Private Sub CmdSalir_Click(sender As Object, e As EventArgs) Handles CmdSalir.Click
        Me.Close()
    End Sub

    Private Sub Compra_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        Me.Dispose()
    End Sub
End Class
