''' <summary>
''' A modal dialog that asks for one order-wide discount percentage and returns it to the caller
''' through DialogResult and the Porcentaje property. The text box only accepts digits, comma and
''' backspace, and both the property and the closing check turn the comma into a period before
''' parsing with the invariant culture, so "10,5" reads as 10.5. The Accept button closes with OK
''' through its DialogResult, while a FormClosing handler cancels that close when the text does not
''' parse or is above 100. The caller should read Porcentaje only after an OK result, because on
''' text that does not parse it quietly returns 0.
''' </summary>
Public Class FrmDsctoGlobal
    Inherits System.Windows.Forms.Form

    Private ReadOnly TxtPorcentaje As TextBox

    ' Devuelve el porcentaje introducido en formato invariante (ej. 10.5)
    Public ReadOnly Property Porcentaje As Double
        Get
            ' Parse failure leaves this at 0. For example, "1,2" becomes "1.2" and parses, but
            ' "1,2,3" becomes "1.2.3", fails and yields 0.
            Dim resultado As Double = 0
            Double.TryParse(TxtPorcentaje.Text.Replace(",", "."),
                            Globalization.NumberStyles.Any,
                            Globalization.CultureInfo.InvariantCulture,
                            resultado)
            Return resultado
        End Get
    End Property

    Public Sub New()
        Dim colorPrimario As System.Drawing.Color = System.Drawing.Color.FromArgb(33, 73, 117)
        Dim colorTexto As System.Drawing.Color = System.Drawing.Color.FromArgb(90, 94, 100)

        Me.Text = "Descuento global del pedido"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.ClientSize = New Size(420, 280)
        Me.BackColor = Color.White

        ' Panel superior
        Dim pnlCabecera As New Panel With {
            .Location = New Point(0, 0),
            .Size = New Size(420, 70),
            .BackColor = colorPrimario,
            .Dock = DockStyle.Top
        }
        Dim lblTitulo As New Label With {
            .Text = "Descuento global",
            .ForeColor = Color.White,
            .Font = New Font("Segoe UI Semibold", 14, FontStyle.Bold),
            .Location = New Point(18, 16),
            .AutoSize = False,
            .Size = New Size(380, 26)
        }
        Dim lblSubtitulo As New Label With {
            .Text = "Aplica un porcentaje de descuento a todas las posiciones del pedido",
            .ForeColor = Color.FromArgb(198, 214, 236),
            .Font = New Font("Segoe UI", 9.5),
            .Location = New Point(18, 42),
            .AutoSize = False,
            .Size = New Size(380, 20)
        }
        pnlCabecera.Controls.AddRange({lblTitulo, lblSubtitulo})

        Dim lblPct As New Label With {
            .Text = "Porcentaje de descuento",
            .ForeColor = colorTexto,
            .Font = New Font("Segoe UI Semibold", 9.5),
            .Location = New Point(18, 90),
            .AutoSize = False,
            .Size = New Size(380, 18)
        }

        TxtPorcentaje = New TextBox With {
            .Location = New Point(18, 112),
            .Size = New Size(380, 44),
            .Font = New Font("Segoe UI", 18, FontStyle.Bold),
            .BorderStyle = BorderStyle.FixedSingle,
            .TextAlign = HorizontalAlignment.Center,
            .Text = "0"
        }
        ' Periods, minus signs and letters are swallowed here, so a decimal can only be typed with
        ' a comma and a negative value cannot be typed at all.
        AddHandler TxtPorcentaje.KeyPress, Sub(s, e)
                                               If Not Char.IsDigit(e.KeyChar) AndAlso
                                                  e.KeyChar <> vbBack AndAlso
                                                  e.KeyChar <> "," Then
                                                   e.Handled = True
                                               End If
                                           End Sub

        Dim lblAyuda As New Label With {
            .Text = "Rango válido: 0 a 100% (0 = remover descuento)",
            .ForeColor = Color.FromArgb(150, 150, 150),
            .Font = New Font("Segoe UI", 8.5),
            .Location = New Point(18, 164),
            .AutoSize = False,
            .Size = New Size(380, 16)
        }

        ' Setting DialogResult makes the button close the dialog and return OK with no click
        ' handler, unless the FormClosing check below finds the percentage invalid.
        Dim btnAplicar As New Button With {
            .Text = "Aplicar descuento",
            .Location = New Point(18, 206),
            .Size = New Size(180, 46),
            .FlatStyle = FlatStyle.Flat,
            .BackColor = Color.FromArgb(39, 174, 96),
            .ForeColor = Color.White,
            .Font = New Font("Segoe UI Semibold", 10.5),
            .DialogResult = DialogResult.OK
        }
        btnAplicar.FlatAppearance.BorderSize = 0
        btnAplicar.FlatAppearance.MouseOverBackColor = Color.FromArgb(46, 204, 113)
        btnAplicar.FlatAppearance.MouseDownBackColor = Color.FromArgb(32, 153, 85)

        Dim btnCancelar As New Button With {
            .Text = "Cancelar",
            .Location = New Point(216, 206),
            .Size = New Size(182, 46),
            .FlatStyle = FlatStyle.Flat,
            .BackColor = Color.FromArgb(231, 76, 60),
            .ForeColor = Color.White,
            .Font = New Font("Segoe UI Semibold", 10.5),
            .DialogResult = DialogResult.Cancel
        }
        btnCancelar.FlatAppearance.BorderSize = 0
        btnCancelar.FlatAppearance.MouseOverBackColor = Color.FromArgb(244, 89, 75)
        btnCancelar.FlatAppearance.MouseDownBackColor = Color.FromArgb(192, 57, 43)

        Me.Controls.AddRange({pnlCabecera, lblPct, TxtPorcentaje, lblAyuda, btnAplicar, btnCancelar})

        ' AcceptButton makes Enter act like Aplicar and go through the same OK check, and
        ' CancelButton makes Esc close with Cancel.
        Me.AcceptButton = btnAplicar
        Me.CancelButton = btnCancelar

        ' Selecting the starting "0" when the dialog appears means the first digit typed replaces
        ' it instead of being appended to it.
        AddHandler Me.Shown, Sub(s, e)
                                 TxtPorcentaje.SelectAll()
                                 TxtPorcentaje.Focus()
                             End Sub

        ' Closing with OK needs a percentage that parses and is no more than 100.
        AddHandler Me.FormClosing, Sub(s, e)
                                       Dim valor As Double
                                       ' The check applies only to OK closes, so Cancel, Esc and
                                       ' the window close button always leave without validation.
                                       ' The comma is replaced the same way as in Porcentaje, so
                                       ' both read the same number.
                                       If Me.DialogResult = DialogResult.OK AndAlso
                                          (Not Double.TryParse(TxtPorcentaje.Text.Replace(",", "."),
                                                               Globalization.NumberStyles.Any,
                                                               Globalization.CultureInfo.InvariantCulture,
                                                               valor) OrElse valor > 100) Then
                                           e.Cancel = True
                                           MessageBox.Show("Introduzca un porcentaje entre 0 y 100.", Me.Text,
                                                           MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                           ' The text is reselected after the warning so the user
                                           ' can retype the value at once while the dialog stays
                                           ' open.
                                           TxtPorcentaje.SelectAll()
                                           TxtPorcentaje.Focus()
                                       End If
                                   End Sub
    End Sub

End Class
