''' <summary>
''' Edits or creates a preparation area in tbl_areas (rows with tipo 2) in a modal dialog. The
''' constructor builds the controls, then either loads the row for a positive id or sets defaults
''' for a new one. Guardar validates the name, the printer and name uniqueness, then writes the row.
''' After that it saves the station PIN through GuardarPinSiCambio, using the resolved id. _id and
''' _tienePin are shared state: _id chooses update versus insert and the title, and _tienePin
''' chooses the PIN help text.
''' </summary>
Public Class frmAreaPreparacionEdicion
    Inherits Form

    ''' <summary>0 = nueva área.</summary>
    Private _id As Integer
    Private _txtNombre As TextBox
    Private _cboDestino As ComboBox
    Private _cboImpresora As ComboBox
    Private _numAlerta As NumericUpDown
    Private _numOrden As NumericUpDown
    Private _chkActiva As CheckBox
    Private _txtPin As TextBox
    Private _lblPin As Label
    ''' <summary>Si el área ya tenía PIN al abrir la ventana.</summary>
    Private _tienePin As Boolean = False
    Private _lblAyudaDestino As Label

    ''' <summary>Nombre final del área, para que la pantalla que la abrió pueda seleccionarla.</summary>
    Public Property NombreArea As String = ""

    Public Sub New(id As Integer)
        _id = id
        ArmarInterfaz()
        ' Any id of 0 or less is treated as a new area, not only 0.
        If _id > 0 Then
            Cargar()
        Else
            ' Por defecto, el destino más cómodo: solo impresora
            _cboDestino.SelectedIndex = 0
            ' _tienePin is still False here, so a new area always shows the "no PIN" explanation.
            ExplicarPin()
        End If
    End Sub

    Private Sub ArmarInterfaz()
        ' _id is assigned before this call, so the title already reflects edit versus new.
        Text = If(_id > 0, "Editar área de preparación", "Nueva área de preparación")
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(470, 408)
        Font = New Font("Segoe UI", 9.0F)

        ' Each row moves down by a fixed step: 34 after a plain field, and 28 plus 38 around the
        ' two-line destination help label.
        Dim y As Integer = 18, x As Integer = 18
        Dim xCtl As Integer = 150, anchoCtl As Integer = 300

        Controls.Add(Etiqueta("Nombre:", x, y + 3))
        _txtNombre = New TextBox With {.Left = xCtl, .Top = y, .Width = anchoCtl, .MaxLength = 60}
        Controls.Add(_txtNombre)
        y += 34

        Controls.Add(Etiqueta("Destino:", x, y + 3))
        _cboDestino = New ComboBox With {.Left = xCtl, .Top = y, .Width = anchoCtl,
                                         .DropDownStyle = ComboBoxStyle.DropDownList}
        _cboDestino.Items.AddRange(New Object() {"Impresora", "Monitor", "Monitor e impresora"})
        ' Re-runs the help text and the printer enabling on every destination change, including
        ' the programmatic selections made in the constructor and in Cargar.
        AddHandler _cboDestino.SelectedIndexChanged, Sub() ExplicarDestino()
        Controls.Add(_cboDestino)
        y += 28

        _lblAyudaDestino = New Label With {.Left = xCtl, .Top = y, .Width = anchoCtl, .Height = 32,
                                           .ForeColor = Color.FromArgb(110, 118, 129),
                                           .Font = New Font("Segoe UI", 8.25F)}
        Controls.Add(_lblAyudaDestino)
        y += 38

        Controls.Add(Etiqueta("Impresora:", x, y + 3))
        _cboImpresora = New ComboBox With {.Left = xCtl, .Top = y, .Width = anchoCtl,
                                           .DropDownStyle = ComboBoxStyle.DropDown}
        CargarImpresoras()
        Controls.Add(_cboImpresora)
        y += 34

        Controls.Add(Etiqueta("Marcar atraso a los:", x, y + 3))
        _numAlerta = New NumericUpDown With {.Left = xCtl, .Top = y, .Width = 70, .Minimum = 1,
                                             .Maximum = 240, .Value = 10}
        Controls.Add(_numAlerta)
        Controls.Add(New Label With {.Text = "minutos", .Left = xCtl + 78, .Top = y + 3,
                                     .AutoSize = True, .ForeColor = Color.FromArgb(110, 118, 129)})
        y += 34

        Controls.Add(Etiqueta("Orden en pantalla:", x, y + 3))
        _numOrden = New NumericUpDown With {.Left = xCtl, .Top = y, .Width = 70, .Minimum = 0,
                                            .Maximum = 99, .Value = 0}
        Controls.Add(_numOrden)
        _chkActiva = New CheckBox With {.Text = "Activa", .Left = xCtl + 160, .Top = y + 1,
                                        .AutoSize = True, .Checked = True}
        Controls.Add(_chkActiva)
        y += 38

        ' ---- PIN de ingreso ----
        Controls.Add(Etiqueta("PIN de estación:", x, y + 3))
        _txtPin = New TextBox With {.Left = xCtl, .Top = y, .Width = 100, .MaxLength = 6,
                                    .UseSystemPasswordChar = True}
        Controls.Add(_txtPin)
        y += 26
        _lblPin = New Label With {.Left = xCtl, .Top = y, .Width = anchoCtl, .Height = 44,
                                  .ForeColor = Color.FromArgb(110, 118, 129),
                                  .Font = New Font("Segoe UI", 8.25F)}
        Controls.Add(_lblPin)
        y += 48

        Dim btnGuardar As New Button With {.Text = "Guardar", .Left = xCtl + 118, .Top = y,
                                           .Width = 90, .Height = 30, .DialogResult = DialogResult.None}
        AddHandler btnGuardar.Click, Sub() Guardar()
        Controls.Add(btnGuardar)
        Dim btnCancelar As New Button With {.Text = "Cancelar", .Left = xCtl + 214, .Top = y,
                                            .Width = 86, .Height = 30, .DialogResult = DialogResult.Cancel}
        Controls.Add(btnCancelar)
        CancelButton = btnCancelar

        ' No destination is selected yet (index -1), so this falls to the printer-only case until
        ' the constructor or Cargar picks an index.
        ExplicarDestino()
    End Sub

    Private Function Etiqueta(t As String, x As Integer, y As Integer) As Label
        Return New Label With {.Text = t, .Left = x, .Top = y, .AutoSize = True,
                               .ForeColor = Color.FromArgb(55, 65, 81)}
    End Function

    ''' <summary>Cuenta en una frase qué hace cada destino.</summary>
    Private Sub ExplicarDestino()
        Select Case _cboDestino.SelectedIndex
            Case 1 '  Monitor
                _lblAyudaDestino.Text = "La comanda aparece en el monitor de cocina. No se imprime nada."
                ' Disabling keeps whatever printer text is there, and Guardar still writes it to
                ' the row.
                _cboImpresora.Enabled = False
            Case 2 '  Ambas
                _lblAyudaDestino.Text = "Aparece en el monitor y además sale por impresora, como respaldo."
                _cboImpresora.Enabled = True
            Case Else '  Impresora
                _lblAyudaDestino.Text = "Solo sale por impresora. Es lo que funciona sin monitor de cocina."
                _cboImpresora.Enabled = True
        End Select
    End Sub

    Private Sub ExplicarPin()
        If _tienePin Then
            _lblPin.Text = "Esta área YA tiene PIN. Escriba uno nuevo para reemplazarlo, un guion (-) para " &
                           "quitarlo, o deje el campo vacío para dejarlo como está."
            _lblPin.ForeColor = Color.FromArgb(13, 110, 106)
        Else
            _lblPin.Text = "Sin PIN. Con uno configurado, esta área aparece en la pantalla de ingreso y su " &
                           "personal entra directo al monitor, sin ver el resto del sistema."
            _lblPin.ForeColor = Color.FromArgb(110, 118, 129)
        End If
    End Sub

    ''' <summary>Guarda el PIN de la estación según lo escrito en el campo.</summary>
    Private Function GuardarPinSiCambio(idArea As Integer) As Boolean
        ' Trimming means that " - " also counts as the removal marker and that blanks alone leave
        ' the PIN untouched.
        Dim pin As String = _txtPin.Text.Trim()
        ' Campo vacío: no se toca lo que ya haya.
        If pin.Length = 0 Then Return True
        ' El guion es la forma de quitar el PIN.
        If pin = "-" Then
            ComandasService.GuardarPin(idArea, "")
            Return True
        End If
        ' For example, "12345" or "12a456" is rejected, while "123456" passes.
        If pin.Length <> 6 OrElse Not pin.All(AddressOf Char.IsDigit) Then
            MessageBox.Show(Me, "El PIN debe tener exactamente 6 dígitos, solo números." & vbCrLf & vbCrLf &
                            "Escriba un guion (-) si quiere quitarlo.", "Áreas de preparación",
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            _txtPin.Focus()
            Return False
        End If
        ' Dos puestos con el mismo PIN son inseparables: uno de ellos no puede ingresar nunca.
        Dim resumen As String = ComandasService.ResumenPin(pin)
        Dim conIgual As String = Conexion.BuscarDato(
            "SELECT IFNULL(Descripcion,'') FROM tbl_areas " &
            " WHERE tipo = 2 AND id <> " & CStr(idArea) & " AND pin = '" & resumen & "' LIMIT 1", 0).Trim()
        If conIgual.Length > 0 Then
            MessageBox.Show(Me, "Ese PIN ya lo usa el área «" & conIgual & "»." & vbCrLf & vbCrLf &
                            "Cada puesto necesita un PIN distinto: al ingresar no se elige el área, se deduce de la clave marcada.",
                            "Áreas de preparación", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            _txtPin.Focus()
            Return False
        End If
        ' Returns True only after the PIN is stored; a False result makes Guardar leave the dialog
        ' open.
        ComandasService.GuardarPin(idArea, pin)
        Return True
    End Function

    Private Sub CargarImpresoras()
        Try
            ' If enumerating printers throws, the error is logged and the list keeps whatever was
            ' added so far. The user can still type a name.
            For Each imp As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
                _cboImpresora.Items.Add(imp)
            Next
        Catch ex As Exception
            EventLogHelper.LogError("frmAreaPreparacionEdicion.CargarImpresoras", ex, Nothing)
        End Try
    End Sub

    Private Sub Cargar()
        Try
            Dim ds As DataSet = BDTools.CargaDS(
                "SELECT Descripcion, destino, IFNULL(impresora,'') impresora," &
                "        minutos_alerta, IFNULL(orden,0) orden, activo," &
                "        IF(IFNULL(pin,'')='',0,1) tiene_pin" &
                "   FROM tbl_areas WHERE id=" & _id & " AND tipo=2")
            ' A missing row cancels the dialog instead of opening it with empty fields.
            If ds Is Nothing OrElse ds.Tables(0).Rows.Count = 0 Then
                MessageBox.Show(Me, "El área ya no existe.", "Áreas de preparación",
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                DialogResult = DialogResult.Cancel
                ' During construction the form is not shown yet, so the Load handler repeats the
                ' assignment once it is displayed. That closes the dialog right away.
                AddHandler Load, Sub() DialogResult = DialogResult.Cancel
                Return
            End If
            Dim r As DataRow = ds.Tables(0).Rows(0)
            _txtNombre.Text = r("Descripcion").ToString().Trim()
            _cboImpresora.Text = r("impresora").ToString()
            ' Clamping avoids the NumericUpDown range exception. A stored 300 becomes 240, and 0
            ' or non-numeric text (Val gives 0) becomes 1.
            _numAlerta.Value = Math.Max(1, Math.Min(240, CInt(Val(r("minutos_alerta").ToString()))))
            _numOrden.Value = Math.Max(0, Math.Min(99, CInt(Val(r("orden").ToString()))))
            _chkActiva.Checked = (Val(r("activo").ToString()) = 1)
            ' The query reduces the PIN to a 0/1 flag, so the dialog only knows whether a PIN
            ' exists, never its value.
            _tienePin = (Val(r("tiene_pin").ToString()) = 1)
            ' Inverse of DestinoElegido: "monitor" maps to index 1, "AMBAS" to 2, and anything
            ' else, including empty, to printer only.
            Select Case r("destino").ToString().ToUpperInvariant()
                Case "MONITOR" : _cboDestino.SelectedIndex = 1
                Case "AMBAS" : _cboDestino.SelectedIndex = 2
                Case Else : _cboDestino.SelectedIndex = 0
            End Select
            ' Only reached on the success path; the early return and the exception path leave the
            ' DataSet undisposed.
            ds.Dispose()
            ExplicarPin()
        Catch ex As Exception
            EventLogHelper.LogError("frmAreaPreparacionEdicion.Cargar", ex, "id=" & _id)
            MessageBox.Show(Me, "No se pudo leer el área: " & ex.Message, "Áreas de preparación",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            DialogResult = DialogResult.Cancel
            ' Same deferred cancel as for a missing row, so a read failure also closes the dialog
            ' once it is shown.
            AddHandler Load, Sub() DialogResult = DialogResult.Cancel
        End Try
    End Sub

    Private Sub Guardar()
        Dim nombre As String = _txtNombre.Text.Trim()
        If nombre.Length = 0 Then
            MessageBox.Show(Me, "Escriba el nombre del área.", "Áreas de preparación",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            _txtNombre.Focus() : Return
        End If
        Dim destino As String = DestinoElegido()
        ' The empty-printer warning applies to both printing destinations and can be overridden by
        ' answering Yes.
        If destino <> "MONITOR" AndAlso _cboImpresora.Text.Trim().Length = 0 Then
            If MessageBox.Show(Me, "El área sale por impresora pero no tiene ninguna configurada." & vbCrLf & vbCrLf &
                               "Sus comandas no se van a imprimir." & vbCrLf & vbCrLf &
                               "¿Guardar así de todas formas?", "Áreas de preparación",
                               MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then
                _cboImpresora.Focus() : Return
            End If
        End If
        ' Nombre único entre las áreas.
        Dim conIgual As String = Conexion.BuscarDato(
            "SELECT COUNT(*) FROM tbl_areas WHERE tipo=2 AND id<>" &
            _id & " AND UPPER(TRIM(Descripcion)) = '" & nombre.ToUpperInvariant().Replace("\", "\\").Replace("'", "''") & "'", 0)
        If Val(conIgual) > 0 Then
            MessageBox.Show(Me, "Ya existe un área de preparación llamada «" & nombre & "».", "Áreas de preparación",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            _txtNombre.Focus() : Return
        End If

        Try
            ' The same escaping is reused for the stored name and printer; the comparison above
            ' used the upper-cased form instead.
            Dim nombreSQL As String = nombre.Replace("\", "\\").Replace("'", "''")
            Dim impSQL As String = _cboImpresora.Text.Trim().Replace("\", "\\").Replace("'", "''")
            If _id > 0 Then
                ' The PIN is not part of this UPDATE; it is written separately afterward by
                ' GuardarPinSiCambio.
                BDTools.UpdateRegistrosS("UPDATE tbl_areas SET " &
                    $" Descripcion='{nombreSQL}', destino='{destino}', impresora='{impSQL}'," &
                    $" minutos_alerta={CInt(_numAlerta.Value)}, orden={CInt(_numOrden.Value)}," &
                    $" activo={If(_chkActiva.Checked, 1, 0)}" &
                    $" WHERE id={_id} AND tipo=2")
            Else
                ' New areas always get Estado 1, tipo 2, color #2980B9 and icon prefix m_, none of
                ' which the dialog lets the user edit.
                BDTools.UpdateRegistrosS(
                    "INSERT INTO tbl_areas (Descripcion, Estado, tipo, impresora, color, icono_prefix, orden, activo, destino, minutos_alerta) " &
                    $"VALUES ('{nombreSQL}', 1, 2, '{impSQL}', '#2980B9', 'm_', {CInt(_numOrden.Value)}, " &
                    $"{If(_chkActiva.Checked, 1, 0)}, '{destino}', {CInt(_numAlerta.Value)})")
            End If
            ' For an update the id is already known; for an insert it has to be found after the
            ' fact.
            Dim idArea As Integer = _id
            If idArea = 0 Then
                ' Because the uniqueness check ran first, the highest id with this normalized name
                ' should be the row just inserted. If the lookup returns 0, idArea stays 0.
                idArea = CInt(Val(Conexion.BuscarDato(
                    "SELECT IFNULL(MAX(id),0) FROM tbl_areas WHERE tipo=2 AND UPPER(TRIM(Descripcion))='" &
                    nombre.ToUpperInvariant().Replace("\", "\\").Replace("'", "''") & "'", 0)))
                ' A PIN refused below keeps the dialog open on the row just inserted.
                _id = idArea
            End If
            ' When no id was resolved, the PIN step is skipped and the save still counts as
            ' successful.
            If idArea > 0 Then
                ' The area row is already written at this point; a rejected PIN only keeps the
                ' dialog open for correction.
                If Not GuardarPinSiCambio(idArea) Then Return
            End If
            ' NombreArea is set only on success, so a canceled dialog leaves it empty for the
            ' caller.
            NombreArea = nombre
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            ' Any database error keeps the dialog open with the user's input intact, and logs the
            ' id and name.
            EventLogHelper.LogError("frmAreaPreparacionEdicion.Guardar", ex, "id=" & _id & " nombre=" & nombre)
            MessageBox.Show(Me, "No se pudo guardar: " & ex.Message, "Áreas de preparación",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Function DestinoElegido() As String
        ' Produces the stored destino strings read back by Cargar. An unselected combo (-1) also
        ' yields "IMPRESORA".
        Select Case _cboDestino.SelectedIndex
            Case 1 : Return "MONITOR"
            Case 2 : Return "AMBAS"
            Case Else : Return "IMPRESORA"
        End Select
    End Function
End Class
