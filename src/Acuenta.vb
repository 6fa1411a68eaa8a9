''' <summary>
''' Records an advance payment against an open order. Loading the form builds one toggle button per
''' active payment method and looks up the next document number. Choosing a method sets
''' `MetodoPago`. Typing an amount recalculates the balance and change labels. Confirming validates
''' the input, checks that a printer is configured, and writes the payment, a document-flow row, and
''' either a payment row or a temporary row, then prints the ticket. After saving, it refreshes
''' `DocumentoEmis`, disables editing there and closes. `_procesandoAcuenta` stops a second save
''' from starting while one is running.
''' </summary>
Public Class Acuenta
    ''' <summary>
    ''' 0 means no method has been chosen yet. The validations treat 1 as cash and any larger id as
    ''' a method that needs a card number.
    ''' </summary>
    Private MetodoPago As Integer = 0
    ''' <summary>
    ''' This one field is reused for every button created. Each button gets its own handler through
    ''' `AddHandler`, so reassigning the field does not detach earlier buttons.
    ''' </summary>
    Private WithEvents tp As RadioButton
    Private _procesandoAcuenta As Boolean = False

    Public Sub MetodosLoad()
        Dim ds As New DataSet
        ' Column 0 (the id) becomes the button's name suffix and `Tag`, and column 1 becomes its
        ' caption. Rows come back sorted by description.
        ds = BDTools.CargaDS("Select id, descripcion from tbl_metodos where estado=1 AND GRUPO=0 order by descripcion")
        ' Clearing first keeps a repeated call from stacking duplicate buttons in the panel.
        pan_pag.Controls.Clear()
        If ds.Tables(0).Rows.Count > 0 Then
            For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                tp = New RadioButton
                tp.Name = "opt" + ds.Tables(0).Rows(i)(0).ToString
                tp.Tag = ds.Tables(0).Rows(i)(0).ToString
                tp.Text = ds.Tables(0).Rows(i)(1).ToString
                tp.Size = New Size(175, 49)
                tp.TabIndex = i
                tp.UseVisualStyleBackColor = False
                tp.BackColor = Color.FromArgb(44, 62, 80)
                tp.ForeColor = Color.White
                tp.FlatAppearance.CheckedBackColor = Color.FromArgb(39, 174, 96)
                tp.FlatAppearance.BorderSize = 0
                tp.FlatStyle = FlatStyle.Flat
                tp.Appearance = Appearance.Button
                tp.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Regular)
                ' `CheckedChanged` fires when a button is unchecked as well as when it is checked,
                ' and `tp_click` does not test `Checked`.
                AddHandler tp.CheckedChanged, AddressOf tp_click
                pan_pag.Controls.Add(tp)
            Next
        End If
        ds.Dispose()
    End Sub

    Private Sub tp_click(sender As Object, e As EventArgs)
        ' `Tag` holds the id as a string, so this relies on implicit conversion. For example, a
        ' `Tag` of "3" gives `MetodoPago` 3, which then enables the card number box.
        MetodoPago = sender.Tag
        TxtMonto.Enabled = True
        ' Method 1 needs no card number, so the box is disabled and turned white. Any higher id
        ' enables it and highlights it yellow.
        If Val(sender.Tag) > 1 Then
            TxtCardnumber.Enabled = True
            TxtCardnumber.BackColor = Color.FromArgb(255, 255, 180)
        Else
            TxtCardnumber.Enabled = False
            TxtCardnumber.BackColor = Color.White
        End If
        TxtMonto.Focus()
    End Sub

    Private Sub Acuenta_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        MyBase.Dispose()
    End Sub

    Private Sub Acuenta_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        MetodosLoad()
        ' The series, order number and `TipDoc` come from values set outside this form.
        LblSerie.Text = Lblterminal
        LblPedido.Text = LblCorrelativo
        Cargar_Combo(DtTipo, "select id, descripcion from tbl_tipcomp where facturacion=1 and id in('03','01') order by id desc")
        ' The next document number is the terminal's `Correlativo` plus 1 for the selected type.
        ' `DtTipo_SelectedIndexChanged` recalculates it when the assignment below changes the
        ' selection.
        Lbldocumento.Text = BuscarDato("select Correlativo+1 from tbl_terminales where id=" + LblSerie.Text + " and tipdoc='" & DtTipo.SelectedValue & "'", 0)
        DtTipo.SelectedValue = TipDoc
        ' The combo is locked so the document type stays the one passed in as `TipDoc`.
        DtTipo.Enabled = False
    End Sub

    Private Sub DtTipo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DtTipo.SelectedIndexChanged
        Lbldocumento.Text = BuscarDato("select Correlativo+1 from tbl_terminales where id=" + LblSerie.Text + " and tipdoc='" & DtTipo.SelectedValue & "'", 0)
    End Sub

    Private Sub CmdAperturar_Click(sender As Object, e As EventArgs) Handles CmdAperturar.Click
        ' Guard: ignore click while already processing (Enter + Button both firing)
        If _procesandoAcuenta Then Exit Sub
        ' The `Finally` block clears the flag but leaves the button disabled.
        ' `TxtMonto_TextChanged` turns it back on once the amount is valid.
        _procesandoAcuenta = True
        CmdAperturar.Enabled = False
        Try
            EjecutarGuardarAcuenta()
        Finally
            _procesandoAcuenta = False
        End Try
    End Sub

    Private Sub EjecutarGuardarAcuenta()
        Dim Monto As Double = 0, Total As Double = 0, Saldo As Double = 0
        ' A failed parse leaves the value at 0, so an empty amount falls into the checks below.
        Double.TryParse(TxtMonto.Text, Monto)
        Double.TryParse(LblTotal.Text, Total)
        Double.TryParse(LblSaldo.Text, Saldo)

        ' Validations
        If Monto <= 0 AndAlso MetodoPago = 1 Then
            MessageBox.Show("El monto en efectivo no puede ser cero.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        If Monto <= 0 AndAlso MetodoPago > 1 Then
            MessageBox.Show("Ingrese el monto del anticipo.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        If Monto > Total AndAlso MetodoPago > 1 Then
            MessageBox.Show("El anticipo no puede ser mayor al monto del pedido.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' With no method and a zero amount, none of the earlier checks match (they require
        ' `MetodoPago` 1 or greater than 1), so this message is the one shown. Cash may exceed the
        ' total, because only methods above 1 are capped.
        If MetodoPago = 0 Then
            MessageBox.Show("Elija un método de pago.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If MessageBox.Show("¿Desea generar e imprimir el pago a cuenta?", "NANO Invoice", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then Exit Sub

        Dim rs As New DataSet
        rs = BDTools.CargaDS("select IMPRESORA,TIPO,PAPEL from tbl_imprinters where td='" & TipDoc & "' and serie=" & Lblterminal & " and terminal='" & My.Computer.Name & "'")

        ' Exactly one printer row must match this document type, series and machine name.
        ' Otherwise nothing is saved and the form closes.
        If rs.Tables(0).Rows.Count <> 1 Then
            MessageBox.Show("Debe configurar una impresora para emitir documentos.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            rs.Dispose()
            DocumentoEmis.HabilitaEditar(False)
            Close()
            Exit Sub
        End If

        ' Guardar pago en tbl_pagoacuenta
        Dim montoAplicado As Double = 0
        ' For a total of 50 and cash of 80, the balance shows 0.00, so the applied amount is 50.
        ' For an amount of 20, the balance is 30, so the applied amount is 20. A negative balance
        ' leaves it at 0.
        If Saldo = 0 Then
            montoAplicado = Total - Saldo
        ElseIf Saldo > 0 Then
            montoAplicado = Monto
        End If

        ' `INSERT IGNORE` skips the row if the key already exists. Amounts use invariant culture
        ' so the decimal separator is a dot.
        BDTools.UpdateRegistrosS("INSERT IGNORE INTO tbl_pagoacuenta (`id_terminal`, `Pedido`, `Tipdoc`, `id_Venta`, `Monto`) VALUES (" + LblSerie.Text + ", " + LblPedido.Text + ", '" & DtTipo.SelectedValue & "', " & Lbldocumento.Text & ", " & montoAplicado.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")")

        ' Generar flujo de documentos de pago a cuenta (Evento='Y')
        Try
            ' The order is recorded as both the origin (`PD`) and the previous document, linked to
            ' the new document. A failure here is only logged and the save continues.
            BDTools.UpdateRegistrosS(
                "INSERT IGNORE INTO tbl_flujodocumentos " & _
                "(Evento, Fecha, TDPedido, SeriePedido, NumeroPedido, " & _
                " TDAnterior, SerieAnterior, NumeroAnterior, " & _
                " TipDoc, SerieDoc, NumeroDoc) " & _
                "VALUES ('Y', NOW(), " &
                String.Format("'PD', {0}, {1}, ", LblSerie.Text, LblPedido.Text) &
                String.Format("'PD', {0}, {1}, ", LblSerie.Text, LblPedido.Text) &
                String.Format("'{0}', {1}, {2})", DtTipo.SelectedValue, LblSerie.Text, Lbldocumento.Text))
        Catch exFlujoY As Exception
            EventLogHelper.LogError("Acuenta - flujo anticipo Y", exFlujoY,
                String.Format("ped={0} td={1}", LblPedido.Text, DtTipo.SelectedValue))
        End Try

        ' Asignar IdCajaActiva
        Dim idCajaAcuenta As Integer = 0
        ' Looks up the newest open cash register for this series. `IdCajaActiva` changes only when
        ' a value comes back, and a non-numeric value sets it to 0.
        Dim objCa As Object = BuscarDato(String.Format("SELECT id FROM tbl_cajah WHERE estado=0 AND serie={0} ORDER BY id DESC LIMIT 1", Lblterminal), 0)
        If objCa IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(objCa.ToString()) Then
            Integer.TryParse(objCa.ToString(), idCajaAcuenta)
            IdCajaActiva = idCajaAcuenta
        End If

        ' Guardar pago en tbl_pagos
        Dim Secuencia As Integer = Val(BuscarDato("select max(secuencia) from tbl_pagos where id_terminal=" & Lblterminal & " and id_venta=" & Lbldocumento.Text & " and tipdoc='" & TipDoc & "'", 0)) + 1
        Dim rs4 As New DataSet
        rs4 = BDTools.CargaDS("select id_cliente from tbl_ventah where id_terminal=" & Lblterminal & " and id_venta=" & Lbldocumento.Text & " and tipdoc='" & TipDoc & "'")
        ' If a sale header exists, a full payment row is written with total, method, applied
        ' amount, amount tendered, change and card number. With no header, the amount is added to
        ' the order's temporary row instead. With more than one header, nothing is written.
        If rs4.Tables(0).Rows.Count = 1 Then
            BDTools.UpdateRegistrosS("INSERT IGNORE INTO tbl_pagos VALUES(" & Lblterminal & "," & Lbldocumento.Text & "," & Secuencia & "," & Total.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & MetodoPago & "," & montoAplicado.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & Monto.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & (Monto - Total).ToString("F2").Replace(",", ".") & ",'" & MySql.Data.MySqlClient.MySqlHelper.EscapeString(TxtCardnumber.Text.ToUpper) & "',1,0," & Tc.ToString(System.Globalization.CultureInfo.InvariantCulture) & ",'" & TipDoc & "')")
        ElseIf rs4.Tables(0).Rows.Count = 0 Then
            BDTools.UpdateRegistrosS("INSERT INTO tbl_temporales (id_serie, id_pedido, id_tpago, FechaHora, Monto) VALUES (" & Lblterminal & ", " & LblCorrelativo & "," & MetodoPago & ", now(), " & montoAplicado.ToString(System.Globalization.CultureInfo.InvariantCulture) & ") ON DUPLICATE KEY UPDATE Monto = Monto + VALUES(Monto)")
        End If

        ' Imprimir el ticket del pago a cuenta
        Try
            ' The ticket folder under the temp path is created if it does not exist before
            ' printing.
            Dim carpeta As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "AcuentaTickets")
            If Not System.IO.Directory.Exists(carpeta) Then System.IO.Directory.CreateDirectory(carpeta)
            InvocaImpresiones.MandaImpresionComprobantes(TipDoc, Lblterminal, CInt(Lbldocumento.Text), carpeta, True)
        Catch exPrint As Exception
            EventLogHelper.LogError("Acuenta - imprimir ticket", exPrint,
                $"terminal={Lblterminal} doc={Lbldocumento.Text} tipo={TipDoc}")
            ' The payment is already stored at this point, so a print failure only warns the user.
            MessageBox.Show("El pago se registró, pero no se pudo imprimir el ticket: " & exPrint.Message,
                "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

        rs4.Dispose()
        ' The caller's totals are refreshed before its editing is disabled and this form closes.
        DocumentoEmis.Totaliza()
        rs.Dispose()
        DocumentoEmis.HabilitaEditar(False)
        Close()
    End Sub

    Private Sub CmdCancelar_Click(sender As Object, e As EventArgs) Handles CmdCancelar.Click
        Me.Close()
    End Sub

    Private Sub TxtMonto_Click(sender As Object, e As EventArgs) Handles TxtMonto.Click
        TxtMonto.SelectAll()
    End Sub

    Private Sub TxtMonto_KeyDown(sender As Object, e As KeyEventArgs) Handles TxtMonto.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter runs the same path as the button, which is why the handler has its re-entry
            ' guard.
            CmdAperturar_Click(sender, e)
        End If
    End Sub

    Private Sub TxtMonto_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxtMonto.KeyPress
        SoloNumeros(TxtMonto, sender, e)
    End Sub

    Private Sub TxtMonto_TextChanged(sender As Object, e As EventArgs) Handles TxtMonto.TextChanged
        If LblTotal.Text.Trim.Length = 0 Then Exit Sub
        Dim monto As Double = 0, total As Double = 0
        Double.TryParse(LblTotal.Text, total)

        ' An empty, non-numeric or zero amount resets the balance to the full total and disables
        ' saving. With a total of 100, entering 30 shows a balance of 70.00, and entering 120
        ' shows change of 20.00 and a balance of 0.00.
        If Not (TxtMonto.Text.Trim.Length <> 0 AndAlso Double.TryParse(TxtMonto.Text, monto)) OrElse monto = 0 Then
            LblSaldo.Text = Format(total, "N2")
            LblVuelto.Text = "0.00"
            CmdAperturar.Enabled = False
        Else
            If monto > total Then
                LblVuelto.Text = Format(monto - total, "N2")
                LblSaldo.Text = "0.00"
            ElseIf monto < total Then
                LblVuelto.Text = "0.00"
                LblSaldo.Text = Format(total - monto, "N2")
            Else
                LblVuelto.Text = "0.00"
                LblSaldo.Text = "0.00"
            End If
            CmdAperturar.Enabled = True
        End If
    End Sub

    Private Sub CmdKey_Click(sender As Object, e As EventArgs)
        LastControl = TxtMonto
        ' The keypad is pre-filled only when the current amount is positive.
        If Val(TxtMonto.Text) > 0 Then
            KeypadNum.TxtDato.Text = TxtMonto.Text
        End If
        KeypadNum.ShowDialog()
    End Sub
End Class
