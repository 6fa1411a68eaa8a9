''' <summary>Diálogo de configuración del servidor: IP + puerto + BD. Al escanear descubre las bases
''' y selecciona '<c>sociedades</c>' si existe (login central); si no, la primera encontrada.</summary>
Public Class frmConfigServidor

    ''' <summary>
    ''' The form has no designer layout, so every control exists only after ConstruirUI runs here;
    ''' CargarValores and the click handlers depend on the fields it assigns.
    ''' </summary>
    Public Sub New()
        ConstruirUI()
    End Sub

    Public Sub CargarValores(servidor As String, puerto As String, bd As String)
        ' A stored "localhost" is shown as an empty box, so the user must type a real server
        ' before Escanear will run.
        txtServidor.Text = If(String.Equals(servidor, "localhost", StringComparison.OrdinalIgnoreCase), "", servidor)
        txtPuerto.Text = If(String.IsNullOrWhiteSpace(puerto), "3306", puerto)
        ' Si hay BD previa que no es 'ralralio', se precarga como opción (se valida al escanear).
        If Not String.IsNullOrWhiteSpace(bd) AndAlso Not String.Equals(bd, "ralralio", StringComparison.OrdinalIgnoreCase) Then
            ' The earlier base is only offered as a choice. Escanear clears the list, and Guardar
            ' stays disabled until a scan succeeds, so this entry alone cannot be saved.
            cboBD.Items.Add(bd)
            cboBD.SelectedItem = bd
        End If
    End Sub

    Private Sub ConstruirUI()
        Text = "Configuración de servidor"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(440, 320)
        Font = New Font("Segoe UI", 9.0F)

        Dim lblTitulo As New Label With {.Text = "Conexión a la base de datos", .Font = New Font("Segoe UI", 12.0F, FontStyle.Bold), .Location = New Point(16, 14), .AutoSize = True}
        Dim lblSub As New Label With {.Text = "Indique el servidor y presione Escanear.", .ForeColor = Color.DimGray, .Location = New Point(18, 40), .AutoSize = True}

        ' Rows are laid out top to bottom by adding a fixed step to y, so inserting a row means
        ' shifting every later y.
        Dim y = 72
        Dim lblSrv As New Label With {.Text = "Servidor (IP o nombre):", .Location = New Point(16, y + 4), .AutoSize = True}
        txtServidor = New TextBox With {.Location = New Point(180, y), .Width = 170}
        Dim btnEscanear As New Button With {.Text = "Escanear", .Location = New Point(356, y - 1), .Width = 70, .Height = 26}
        y += 36
        Dim lblPto As New Label With {.Text = "Puerto:", .Location = New Point(16, y + 4), .AutoSize = True}
        txtPuerto = New TextBox With {.Location = New Point(180, y), .Width = 70, .Text = "3306"}
        y += 36
        Dim lblBD As New Label With {.Text = "Base de datos:", .Location = New Point(16, y + 4), .AutoSize = True}
        ' DropDownList lets the user pick only names the scan found or CargarValores preloaded,
        ' never free text.
        cboBD = New ComboBox With {.Location = New Point(180, y), .Width = 246, .DropDownStyle = ComboBoxStyle.DropDownList}
        y += 40

        ' Usuario del sistema: fijo, no editable.
        Dim lblUsr As New Label With {.Text = "Usuario del sistema:", .Location = New Point(16, y + 4), .AutoSize = True}
        ' Shown for information only. The connection user is fixed inside CadenaServicio, not read
        ' from this box.
        Dim txtUsr As New TextBox With {.Location = New Point(180, y), .Width = 170, .Text = "nanouser", .ReadOnly = True, .Enabled = False, .BackColor = SystemColors.Control}
        Dim lblNote As New Label With {.Text = "🔒 fijo", .Location = New Point(356, y + 4), .AutoSize = True, .ForeColor = Color.DimGray}
        y += 34

        ' Estado dinámico
        lblEstado = New Label With {.Location = New Point(16, y), .Size = New Size(410, 44), .ForeColor = Color.DimGray, .Text = "El usuario y la clave del sistema son fijos y no se editan aquí."}

        ' Closing with Cancel makes AsegurarConfiguracionServidor keep its current server, port
        ' and base without rereading the registry.
        Dim btnCancelar As New Button With {.Text = "Cancelar", .Location = New Point(340, 280), .Width = 86, .Height = 30, .DialogResult = DialogResult.Cancel}
        ' Disabled until a scan returns at least one base. The TextChanged handlers below disable
        ' it again whenever the server or port is edited.
        btnGuardar = New Button With {.Text = "Guardar", .Location = New Point(250, 280), .Width = 84, .Height = 30, .Enabled = False}

        AddHandler btnEscanear.Click, AddressOf Escanear_Click
        AddHandler btnGuardar.Click, AddressOf Guardar_Click
        ' Editing the server or port invalidates the last scan until a new one succeeds.
        AddHandler txtServidor.TextChanged, Sub(s, ev) btnGuardar.Enabled = False
        AddHandler txtPuerto.TextChanged, Sub(s, ev) btnGuardar.Enabled = False

        Controls.AddRange(New Control() {lblTitulo, lblSub, lblSrv, txtServidor, btnEscanear,
                                         lblPto, txtPuerto, lblBD, cboBD,
                                         lblUsr, txtUsr, lblNote, lblEstado, btnGuardar, btnCancelar})
        ' Esc triggers the Cancel button.
        CancelButton = btnCancelar
    End Sub

    Private Sub Escanear_Click(sender As Object, e As EventArgs)
        Dim srv = txtServidor.Text.Trim()
        ' An empty port falls back to 3306, the same default that GuardarConfigServidor and
        ' CadenaServicio use.
        Dim p = If(txtPuerto.Text.Trim().Length = 0, "3306", txtPuerto.Text.Trim())
        If srv.Length = 0 Then
            SetEstado("Escriba la IP o el nombre del servidor.", Color.Firebrick) : Return
        End If

        Cursor = Cursors.WaitCursor
        SetEstado("Escaneando " & srv & "…", Color.DimGray)
        ' The scan below blocks the UI thread for up to the 6-second connection timeout, so
        ' pending paints are processed first to show the status text and wait cursor.
        Application.DoEvents()
        Dim tieneSoc As Boolean = False, errMsg As String = ""
        Dim bases = ConfigServidorMod.EscanearServidor(srv, p, tieneSoc, errMsg)
        Cursor = Cursors.Default

        ' The list is cleared before the error check, so a failed scan also drops entries from a
        ' previous server and the preloaded base.
        cboBD.Items.Clear()
        If errMsg.Length > 0 Then
            btnGuardar.Enabled = False
            SetEstado(errMsg, Color.Firebrick)
            Return
        End If

        For Each b In bases
            cboBD.Items.Add(b)
        Next

        ' The query sorts 'sociedades' first, but it is selected by name so the choice does not
        ' depend on that order.
        If tieneSoc Then
            cboBD.SelectedItem = "sociedades"
            SetEstado("✓ Servidor con login CENTRAL (base 'sociedades'). Se conectará primero ahí; las empresas salen de su registro.", Color.ForestGreen)
            btnGuardar.Enabled = True
        ElseIf cboBD.Items.Count > 0 Then
            ' Without 'sociedades', the first item is the alphabetically first 'ralralio' base,
            ' e.g. 'ralralio' before 'ralralio2'.
            cboBD.SelectedIndex = 0
            SetEstado("Sin 'sociedades': login DIRECTO. Elija la base de la empresa (" & cboBD.Items.Count & " encontrada(s)).", Color.SteelBlue)
            btnGuardar.Enabled = True
        Else
            btnGuardar.Enabled = False
            SetEstado("Conectó, pero no hay bases 'sociedades' ni 'ralralio*' en este servidor.", Color.DarkOrange)
        End If
    End Sub

    Private Sub Guardar_Click(sender As Object, e As EventArgs)
        Dim srv = txtServidor.Text.Trim()
        Dim p = If(txtPuerto.Text.Trim().Length = 0, "3306", txtPuerto.Text.Trim())
        ' With no selection, SelectedItem is Nothing and converts to an empty string, which the
        ' check below rejects.
        Dim bd = Convert.ToString(cboBD.SelectedItem).Trim()
        If srv.Length = 0 OrElse bd.Length = 0 Then
            SetEstado("Escanee y elija una base antes de guardar.", Color.Firebrick) : Return
        End If
        ' The values are written to both registry hives. The caller then rereads them through
        ' LeerConfig, with the per-user entry taking precedence.
        ConfigServidorMod.GuardarConfigServidor(srv, p, bd)
        ' DialogResult is set before Close, so ShowDialog returns OK to the caller.
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub SetEstado(texto As String, color As Color)
        lblEstado.ForeColor = color
        lblEstado.Text = texto
    End Sub
End Class
