''' <summary>
''' Simulador de accesos. Elige un usuario y te muestra, recurso por recurso, si podría
''' VER / insertar / editar / eliminar y "de dónde sale" cada permiso.
''' </summary>
Public Class frmSimuladorAccesos

    ''' <summary>
    ''' Result of the most recent successful simulation, read by Pintar on every repaint so that
    ''' filtering never queries again. It stays Nothing until the first simulation, and a failed
    ''' simulation leaves the previous table in place.
    ''' </summary>
    Private _datos As DataTable

    ''' <summary>
    ''' The whole layout is built in code. The Fill list is added before the Top panel so that the
    ''' panel takes its strip first and the list fills only the space left below it.
    ''' </summary>
    Public Sub New()
        Text = "Simulador de accesos"
        StartPosition = FormStartPosition.CenterParent
        Size = New Size(1000, 640)
        MinimumSize = New Size(820, 480)
        Font = New Font("Segoe UI", 9.0F)

        Dim top As New Panel With {.Dock = DockStyle.Top, .Height = 76, .Padding = New Padding(12, 10, 12, 6)}

        Dim lblUsuario As New Label With {.Text = "Usuario:", .AutoSize = True, .Location = New Point(12, 14)}
        cboUsuario = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(70, 10), .Width = 240}
        btnSimular = New Button With {.Text = "Simular", .Location = New Point(322, 9), .Width = 90, .Height = 26}

        Dim lblBuscar As New Label With {.Text = "Buscar:", .AutoSize = True, .Location = New Point(430, 14)}
        txtFiltro = New TextBox With {.Location = New Point(482, 10), .Width = 200}
        chkSoloConcedidos = New CheckBox With {.Text = "Solo lo concedido", .AutoSize = True, .Location = New Point(696, 12)}

        lblResumen = New Label With _
        {
            .AutoSize = False,
            .Location = New Point(12, 44),
            .Size = New Size(950, 24),
            .Font = New Font("Segoe UI", 9.5F, FontStyle.Bold),
            .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right,
            .Text = "Elija un usuario y pulse Simular."
        }
        top.Controls.AddRange(New Control() {lblUsuario, cboUsuario, btnSimular, lblBuscar, txtFiltro, chkSoloConcedidos, lblResumen})

        lvw = New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .GridLines = True, .MultiSelect = False, .HideSelection = False}
        lvw.Columns.Add("Area", 110)
        lvw.Columns.Add("Recurso", 230)
        lvw.Columns.Add("Descripcion", 230)
        lvw.Columns.Add("Ver", 45, HorizontalAlignment.Center)
        lvw.Columns.Add("Ins", 45, HorizontalAlignment.Center)
        lvw.Columns.Add("Edi", 45, HorizontalAlignment.Center)
        lvw.Columns.Add("Eli", 45, HorizontalAlignment.Center)
        lvw.Columns.Add("De donde sale", 230)

        Me.Controls.Add(lvw)
        Me.Controls.Add(top)

        ' Selecting the first user here raises SelectedIndexChanged, so the form opens already
        ' showing that user's simulation.
        CargarUsuarios()
    End Sub

    Private Sub CargarUsuarios()
        Try
            Dim dt As DataTable = DatabaseHelper.ExecuteQuery("SELECT id, IFNULL(Nombres,'') AS nom FROM tbl_usuarios ORDER BY id")
            cboUsuario.Items.Clear()
            If dt IsNot Nothing Then
                For Each r As DataRow In dt.Rows
                    Dim id As String = Convert.ToString(r("id"))
                    Dim nom As String = Convert.ToString(r("nom")).Trim()
                    ' Items look like "7  -  Ana", or just "7" when the name is blank.
                    ' UsuarioElegido depends on this exact separator to recover the id.
                    cboUsuario.Items.Add(If(nom = "", id, String.Format("{0}  -  {1}", id, nom)))
                Next
            End If
            If cboUsuario.Items.Count > 0 Then cboUsuario.SelectedIndex = 0
        Catch ex As Exception
            EventLogHelper.LogError("frmSimuladorAccesos.CargarUsuarios", ex, Nothing)
            MessageBox.Show("No se pudieron cargar los usuarios: " & ex.Message, "Simulador de accesos", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Gets the id back from the item text. For "7  -  Ana" the separator sits at index 1, so this
    ''' returns "7". Text without a separator is returned whole, and a missing selection gives "".
    ''' </summary>
    Private Function UsuarioElegido() As String
        Dim s As String = Convert.ToString(cboUsuario.SelectedItem)
        If s = "" Then Return ""
        Dim sep As Integer = s.IndexOf("  -  ")
        Return If(sep > 0, s.Substring(0, sep), s).Trim()
    End Function

    ''' <summary>
    ''' Fills _datos and the summary text, which is returned through the ByRef resumen argument. It
    ''' then colours the summary and repaints. With no user selected it does nothing.
    ''' </summary>
    Private Sub Simular()
        Dim usuario As String = UsuarioElegido()
        If usuario = "" Then Exit Sub

        Cursor = Cursors.WaitCursor
        Try
            ' The inner Try logs and shows any failure. The outer Finally puts the cursor back
            ' even when the error dialog is shown.
            Try
                Dim resumen As String = ""
                _datos = PermisosHelper.SimularAccesos(usuario, resumen)
                lblResumen.Text = resumen
                ' The colour depends only on the summary's prefix: green for "ACCESO TOTAL",
                ' orange for "RESTRINGIDO", and firebrick for anything else.
                If resumen.StartsWith("ACCESO TOTAL") Then
                    lblResumen.ForeColor = Color.FromArgb(0, 120, 60)
                ElseIf resumen.StartsWith("RESTRINGIDO") Then
                    lblResumen.ForeColor = Color.FromArgb(190, 95, 0)
                Else
                    lblResumen.ForeColor = Color.Firebrick
                End If
                Pintar()
            Catch ex As Exception
                EventLogHelper.LogError("frmSimuladorAccesos.Simular", ex, usuario)
                MessageBox.Show("No se pudo simular: " & ex.Message, "Simulador de accesos", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub Pintar()
        ' EndUpdate sits in the Finally block, so the list repaints even when the early Exit Sub
        ' below runs.
        lvw.BeginUpdate()
        Try
            lvw.Items.Clear()
            If _datos Is Nothing Then Exit Sub

            Dim filtro As String = txtFiltro.Text.Trim().ToLowerInvariant()
            Dim soloConcedidos As Boolean = chkSoloConcedidos.Checked

            For Each r As DataRow In _datos.Rows
                Dim ver As String = Convert.ToString(r("ver"))
                ' Only rows whose view value is exactly "SI" count as granted. Insert, edit and
                ' delete values play no part in this check.
                If soloConcedidos AndAlso ver <> "SI" Then Continue For

                Dim clave As String = Convert.ToString(r("clave"))
                Dim descripcion As String = Convert.ToString(r("descripcion"))
                ' A case-insensitive substring match on either the key or the description. With
                ' "fac", a key "FACTURAS" passes. An empty filter lets every row through.
                If filtro <> "" AndAlso Not clave.ToLowerInvariant().Contains(filtro) AndAlso Not descripcion.ToLowerInvariant().Contains(filtro) Then Continue For

                Dim it As New ListViewItem(Convert.ToString(r("categoria")))
                it.SubItems.Add(clave)
                it.SubItems.Add(descripcion)
                it.SubItems.Add(ver)
                it.SubItems.Add(Convert.ToString(r("insertar")))
                it.SubItems.Add(Convert.ToString(r("editar")))
                it.SubItems.Add(Convert.ToString(r("eliminar")))
                it.SubItems.Add(Convert.ToString(r("origen")))
                ' Rows that cannot be viewed stay in the list but are greyed out.
                If ver <> "SI" Then it.ForeColor = Color.Gray
                lvw.Items.Add(it)
            Next

            ' The title counts only the rows shown after filtering. It is left as it was when
            ' there is no data yet.
            Text = String.Format("Simulador de accesos  -  {0} recurso(s)", lvw.Items.Count)
        Finally
            lvw.EndUpdate()
        End Try
    End Sub

    Private Sub btnSimular_Click(sender As Object, e As EventArgs) Handles btnSimular.Click
        Simular()
    End Sub

    Private Sub cboUsuario_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboUsuario.SelectedIndexChanged
        Simular()
    End Sub

    Private Sub txtFiltro_TextChanged(sender As Object, e As EventArgs) Handles txtFiltro.TextChanged
        ' Typing only refilters the cached table and never runs a new simulation.
        Pintar()
    End Sub

    Private Sub chkSoloConcedidos_CheckedChanged(sender As Object, e As EventArgs) Handles chkSoloConcedidos.CheckedChanged
        ' Toggling the checkbox also refilters the cached table instead of simulating again.
        Pintar()
    End Sub
End Class
