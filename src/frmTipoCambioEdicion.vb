''' <summary>
''' Alta o corrección manual de un tipo de cambio. Se usa cuando la fecha no se
''' pudo obtener de SUNAT (por ejemplo, lo ingresó otro módulo y no está en
''' tbl_tc). Al guardarse queda marcado como MANUAL, así se puede distinguir del
''' publicado por la SUNAT si después hay que contrastarlo.
''' La compra y la venta son independientes: se guarda justo lo que se ingresó.
''' </summary>
Public Class frmTipoCambioEdicion

    ''' <summary>
    ''' These properties carry the starting values in. They change only after Guardar_Click passes
    ''' every check, so after a cancel they still hold the constructor values.
    ''' </summary>
    Public Property Fecha As Date
    Public Property Compra As Decimal
    Public Property Venta As Decimal

    ''' <summary>
    ''' The properties are assigned before Armar runs because Armar reads them to fill the date
    ''' picker and the text boxes.
    ''' </summary>
    Public Sub New(fecha As Date, compra As Decimal, venta As Decimal)
        Me.Fecha = fecha
        Me.Compra = compra
        Me.Venta = venta
        Armar()
    End Sub

    Private Sub Armar()
        Text = "Registrar tipo de cambio"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        ClientSize = New Size(440, 254)
        BackColor = Color.White
        Font = New Font("Segoe UI", 9.0F)

        ' Aviso: para que no se confunda dato cargado a mano con uno oficial.
        Dim aviso = New Label() With {
            .Text = "El valor se guardará marcado como MANUAL, para poder distinguirlo del publicado por SUNAT.",
            .Dock = DockStyle.Top, .Height = 46,
            .TextAlign = ContentAlignment.MiddleLeft,
            .BackColor = Color.FromArgb(242, 244, 247),
            .ForeColor = Color.FromArgb(70, 80, 92),
            .Padding = New Padding(10, 0, 10, 0)
        }
        Controls.Add(aviso)

        ' Fecha must fall within the picker's MinDate and MaxDate range, otherwise setting Value
        ' throws.
        _dtp = New DateTimePicker() With {
            .Format = DateTimePickerFormat.[Short], .Value = Fecha,
            .Location = New Point(150, 70), .Width = 140
        }
        ' The handler is attached after Value is already set, so it does not fire before
        ' _lblReferencia exists. From then on, each date change refreshes the hint.
        AddHandler _dtp.ValueChanged, Sub() MostrarReferencia()

        ' A value of zero or less starts as an empty box (see Campo), so 0 means "not known".
        _txtCompra = Campo(150, 104, Compra)
        _txtVenta = Campo(150, 138, Venta)

        Controls.Add(Etiqueta("Fecha:", 70))
        Controls.Add(Etiqueta("Compra:", 104))
        Controls.Add(Etiqueta("Venta:", 138))
        Controls.Add(_dtp)
        Controls.Add(_txtCompra)
        Controls.Add(_txtVenta)

        _lblReferencia = New Label() With {
            .Location = New Point(26, 172), .Size = New Size(390, 20),
            .ForeColor = Color.FromArgb(120, 134, 150)
        }
        Controls.Add(_lblReferencia)

        Dim btnGuardar = New Button() With {
            .Text = "Guardar", .Location = New Point(240, 206), .Size = New Size(90, 30),
            .FlatStyle = FlatStyle.Flat, .BackColor = Color.FromArgb(13, 110, 106),
            .ForeColor = Color.White
        }
        btnGuardar.FlatAppearance.BorderSize = 0
        ' Guardar has no DialogResult of its own, so both a click and Enter go through the checks
        ' in Guardar_Click instead of closing straight away.
        AddHandler btnGuardar.Click, AddressOf Guardar_Click

        Dim btnCancelar = New Button() With {
            .Text = "Cancelar", .Location = New Point(336, 206), .Size = New Size(90, 30),
            .DialogResult = DialogResult.Cancel, .FlatStyle = FlatStyle.Flat,
            .ForeColor = Color.FromArgb(90, 100, 112)
        }
        btnCancelar.FlatAppearance.BorderColor = Color.FromArgb(208, 213, 221)

        Controls.Add(btnGuardar)
        Controls.Add(btnCancelar)
        AcceptButton = btnGuardar
        CancelButton = btnCancelar

        ' This call is needed for the starting date, because ValueChanged fires only on later
        ' changes.
        MostrarReferencia()
    End Sub

    Private Function Etiqueta(t As String, y As Integer) As Label
        Return New Label() With {
            .Text = t, .Location = New Point(26, y + 3), .Size = New Size(118, 20),
            .TextAlign = ContentAlignment.MiddleRight,
            .ForeColor = Color.FromArgb(55, 65, 81)
        }
    End Function

    ''' <summary>
    ''' N4 uses the current culture. For example, 3.75 shows as "3,7500" under a comma-decimal
    ''' culture, and Leer turns that back into 3.75.
    ''' </summary>
    Private Function Campo(x As Integer, y As Integer, valor As Decimal) As TextBox
        Return New TextBox() With {
            .Location = New Point(x, y), .Width = 100,
            .TextAlign = HorizontalAlignment.Right,
            .Text = If(valor > 0D, valor.ToString("N4"), "")
        }
    End Function

    ''' <summary>
    ''' With consultarSunat False, Obtener only reads tbl_tc, first the exact date and then the
    ''' latest earlier one, and never writes anything.
    ''' </summary>
    Private Sub MostrarReferencia()
        Try
            Dim r = TipoCambioService.Obtener(_dtp.Value.Date, TipoCambioService.MONEDA_DOLAR, consultarSunat:=False)
            ' An exact-date row with a positive venta was found: Fecha equals FechaSolicitada and
            ' Origen is Guardado.
            If r.Hay AndAlso Not r.EsArrastre Then
                _lblReferencia.Text = String.Format("Ya hay uno registrado: venta {0:N4}. Guardar lo reemplaza.", r.Venta)
                _lblReferencia.ForeColor = Color.FromArgb(180, 95, 6)
            ElseIf r.Hay Then
                ' Only an earlier row exists, so its date is shown to make clear how old the value
                ' is.
                _lblReferencia.Text = String.Format("Esa fecha no tiene registro. El anterior es {0:N4}, del {1:dd/MM/yyyy}.", r.Venta, r.Fecha)
                _lblReferencia.ForeColor = Color.FromArgb(120, 134, 150)
            Else
                ' There is no row at all. A read error also lands here, because the read helpers
                ' return Nothing when they fail.
                _lblReferencia.Text = "No hay ningún tipo de cambio anterior guardado."
                _lblReferencia.ForeColor = Color.FromArgb(120, 134, 150)
            End If
        Catch
            ' Any exception only blanks the hint, so editing can continue.
            _lblReferencia.Text = ""
        End Try
    End Sub

    ''' <summary>
    ''' The checks run in this order: venta is required, compra gets a default, compra above venta
    ''' needs confirmation, an out-of-range venta needs confirmation, and a future date is rejected.
    ''' Nothing is written to the properties until all of them pass.
    ''' </summary>
    Private Sub Guardar_Click(sender As Object, e As EventArgs)
        Dim valorVenta As Decimal = Leer(_txtVenta)
        Dim valorCompra As Decimal = Leer(_txtCompra)

        ' Text that cannot be parsed also ends up here, because Leer returns 0 when parsing fails.
        If valorVenta <= 0D Then
            MessageBox.Show(Me, "El tipo de cambio de venta es obligatorio y debe ser mayor que cero.",
                            "Falta la venta", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            _txtVenta.Focus()
            Exit Sub
        End If
        ' La compra es opcional: si no se informa, equivale a la venta.
        If valorCompra <= 0D Then valorCompra = valorVenta

        ' Aviso si la compra es mayor que la venta, que es lo contrario de lo habitual.
        If valorCompra > valorVenta Then
            ' Button2 (No) is the default button, so pressing Enter does not accept by accident.
            ' Any answer other than Yes leaves the dialog open. For example, compra 3.80 with
            ' venta 3.75 triggers this question.
            If MessageBox.Show(Me,
                               String.Format("La compra ({0:N4}) es mayor que la venta ({1:N4}), que es lo contrario de lo habitual.", valorCompra, valorVenta) &
                               vbCrLf & vbCrLf & "¿Guardar de todas formas?",
                               "Revise los valores", MessageBoxButtons.YesNo, MessageBoxIcon.Warning,
                               MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Exit Sub
        End If

        ' Aviso si el valor cae fuera del rango razonable para el dólar.
        If valorVenta < 1D OrElse valorVenta > 10D Then
            ' For example, 37.50 (a misplaced decimal point) is above 10 and triggers the
            ' question. The values 1 and 10 themselves pass without a question.
            If MessageBox.Show(Me,
                               String.Format("{0:N4} está fuera del rango habitual del dólar (1 a 10 soles).", valorVenta) &
                               vbCrLf & vbCrLf & "¿Es correcto?",
                               "Valor inusual", MessageBoxButtons.YesNo, MessageBoxIcon.Warning,
                               MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Exit Sub
        End If

        ' No se registran fechas futuras: el tipo de cambio aún no es conocido.
        If _dtp.Value.Date > Date.Today Then
            ' Only the date part is compared, so today's date is accepted.
            MessageBox.Show(Me, "No se puede registrar un tipo de cambio de una fecha futura.",
                            "Fecha futura", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            _dtp.Focus()
            Exit Sub
        End If

        ' The date is taken from the picker, so the caller receives the date the user may have
        ' changed.
        Fecha = _dtp.Value.Date
        Me.Compra = valorCompra
        Me.Venta = valorVenta
        ' Setting DialogResult ends a ShowDialog. Close also closes the form when it was shown
        ' with Show.
        DialogResult = DialogResult.OK
        Close()
    End Sub

    ''' <summary>
    ''' Parsing trims the text, turns commas into dots and reads it with the invariant culture. For
    ''' example, "3,7512" becomes 3.7512, while "1,234.5" becomes "1.234.5", fails and gives 0.
    ''' Because TryParse leaves v at 0 when it fails, 0 means "missing" to the caller.
    ''' </summary>
    Private Function Leer(t As TextBox) As Decimal
        Dim v As Decimal = 0D
        Decimal.TryParse(If(t.Text, "").Trim().Replace(",", "."),
                         System.Globalization.NumberStyles.Any,
                         System.Globalization.CultureInfo.InvariantCulture, v)
        Return v
    End Function

End Class
