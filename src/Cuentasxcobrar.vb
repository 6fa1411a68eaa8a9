''' <summary>
''' Shows a customer's open receivables and starts collection on the chosen ones. Typing in TxtClie
''' looks up the customer's name and fills LstDetalle with every document whose balance is not zero,
''' then LblSaldo shows the summed balance column. Pressing F1 in TxtClie opens the Buscar dialog.
''' Checking rows and pressing CmdSave totals the checked balances and passes the list and that
''' amount to CobrarCliente.
''' </summary>
Public Class Cuentasxcobrar
    Public Sub Listar()
        Dim rs As New DataSet
        ' Backslashes and single quotes are doubled before the value is placed inside both queries
        ' below.
        Dim ruc As String = Replace(Replace(TxtClie.Text, "\", "\\"), "'", "''")
        rs = BDTools.CargaDS("select Nombre from tbl_clientes where ruc='" & ruc & "'")
        ' Only one exact match shows the name on yellow; zero or several rows clear the label and
        ' turn it red.
        If rs.Tables(0).Rows.Count = 1 Then
            LblCliente.Text = rs.Tables(0).Rows(0)(0).ToString
            LblCliente.BackColor = Color.Yellow
        Else
            LblCliente.Text = ""
            LblCliente.BackColor = Color.Red
        End If
        rs.Dispose()

        Dim sql As String
        ' The trailing ''X adds an empty ninth column, so Saldo stays at index 7, the column Sumar
        ' and Liquidacion read.
        sql = "SELECT Tipdoc, Serie, Documento, FechaHora, Vence, Total, Abono, Saldo,''X " &
            "FROM vw_cuentasxcobrar " &
            "WHERE saldo<>0 and id_cliente='" & ruc & "'"
        Call ModListview.ListViewLS(LstDetalle, sql, True, "", 0, -1)
    End Sub
    Private Function Sumar(Lista As ListView) As Double
        Dim Total As Double
        For Each w As ListViewItem In Lista.Items
            On Error Resume Next
            ' A row whose Saldo text fails to convert is skipped by On Error Resume Next.
            Total += w.SubItems(7).Text
        Next
        ' Rounds to two decimals, so a total of 10.456 becomes 10.46.
        Return Format(Total, "####,##0.00")
    End Function

    Private Function Liquidacion(Lista As ListView) As Double
        Dim Total As Double
        For Each w As ListViewItem In Lista.Items
            On Error Resume Next
            ' Only checked rows count, giving the amount to settle.
            If w.Checked = True Then Total += w.SubItems(7).Text
        Next
        Return Format(Total, "####,##0.00")
    End Function

    Private Sub Cuentasxcobrar_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub

    Private Sub TxtClie_TextChanged_1(sender As Object, e As EventArgs) Handles TxtClie.TextChanged
        Call Listar()
        LblSaldo.Text = Sumar(LstDetalle)
    End Sub

    Private Sub TxtClie_KeyDown(sender As Object, e As KeyEventArgs) Handles TxtClie.KeyDown
        If e.KeyCode = Keys.F1 Then
            Declaraciones.LastControl = TxtClie
            TxtClie.Focus()
            Buscar.Tag = "Cliente"
            Buscar.ShowDialog()
        End If
    End Sub

    Private Sub CmdSave_Click(sender As Object, e As EventArgs) Handles CmdSave.Click
        Dim montoLiquidacion As Double = Me.Liquidacion(LstDetalle)
        ' Zero or negative totals stop here, before any input is disabled.
        If montoLiquidacion <= 0 Then
            MsgBox("No hay monto pendiente de cobrar", MsgBoxStyle.Critical, "NANO Invoice")
            Exit Sub
        End If
        ' Inputs stay disabled while the dialog is open and are re-enabled after it closes.
        CmdSave.Enabled = False
        TxtClie.Enabled = False
        Dim Terminal As Integer = Lblterminal
        Dim n As Integer = 0
        For Each w As ListViewItem In LstDetalle.Items
            If w.Checked = True Then n += 1
        Next
        If n = 0 Then
            MsgBox("No hay documento seleccionados para cancelar", MsgBoxStyle.Critical, "NANO Invoice")
        Else
            CobrarCliente.ListaRecorrer(LstDetalle)
            CobrarCliente.LblLiquidacion.Text = montoLiquidacion
            CobrarCliente.ShowDialog()
        End If
        CmdSave.Enabled = True
        TxtClie.Enabled = True
    End Sub

    Private Sub LstDetalle_ItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles LstDetalle.ItemChecked
        If e.Item.Checked Then
            ' Sumar adds every row, checked or not, so the total does not depend on which rows are
            ' checked.
            LblSaldo.Text = Sumar(LstDetalle)
        End If
    End Sub

    Private Sub Cuentasxcobrar_Load(sender As Object, e As EventArgs) Handles Me.Load
        ToolStrip.BackColor = If(Main.DockPanel.ActivePane?.BackColor, ToolStrip.BackColor)
    End Sub
End Class
