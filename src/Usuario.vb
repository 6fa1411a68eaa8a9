''' <summary>
''' Windows Forms editor that creates or updates a user in the current company's tbl_usuarios and
''' gives that user access in one of two ways, chosen by ModoCentral. In central mode it keeps a
''' global login identity plus per-company rows in tbl_accesos. Otherwise it keeps a MySQL account
''' with grants on each database. Typing an id of three or more characters loads data in this order:
''' series, then company or database checkboxes, then the user record, module permissions and
''' profile. CmdAceptar_Click validates, writes the user row, then saves access, module-permission
''' exceptions and series, collecting failures in _errorAlGuardar. _concedidoPorPerfil and
''' _empresasSincronizadas carry what the load learned into the save, and the clone button copies an
''' existing user's setup into every company it can reach.
''' </summary>
Public Class Usuario

    ' Nombre interno con el que se marcan los checkboxes de empresa.
    Private Const PREFIJO_EMPRESA As String = "chkEMP"

    ' El usuario maestro entra a todo: no necesita asignación de empresas.
    Private Const USUARIO_MAESTRO As String = "admin"

    ' ==================== Pestaña "Permisos del sistema" ====================
    Private _tabPermisos As TabPage
    ''' <summary>
    ''' Rows hold the module code both in the Codigo cell and in Tag; the save reads the cell. The
    ''' grid stays Nothing until ConstruirPestanaPermisos runs, which is why the load and save
    ''' methods test it first.
    ''' </summary>
    Private _gridPermisos As DataGridView
    ''' <summary>
    ''' Items are KeyValuePair(Of Integer, String) pairs of profile id and name; key 0 is the "no
    ''' profile" placeholder, which AplicarPerfil_Click turns into a delete.
    ''' </summary>
    Private _cboPerfil As ComboBox
    ''' <summary>
    ''' Shows either the module count after a successful load or, in red, the missing-catalogue
    ''' notice after a failed one.
    ''' </summary>
    Private _lblAvisoPermisos As Label

    ''' <summary>
    ''' Read on every use rather than cached; each query against tbl_empresas, tbl_accesos or
    ''' tbl_usuarios_globales in this form sits behind a check of this property.
    ''' </summary>
    Private ReadOnly Property ModoCentral As Boolean
        Get
            Return LoginCentralActivo
        End Get
    End Property

    ' Selector de empresa del grid de series.
    Private WithEvents _cboEmpSeries As ComboBox
    ' Selector de empresa de la pestaña de permisos.
    Private WithEvents _cboEmpPermisos As ComboBox

    ' Empresas disponibles para este usuario (key=Nombre, value=BDNom).
    Private _empresasDisponibles As New List(Of KeyValuePair(Of String, String))
    ' Evita que el handler de SelectedIndexChanged se ejecute mientras se
    ' inicializa el combo.
    Private _cargandoSelector As Boolean = False

    ' Permisos que el perfil del usuario le concede, por código de módulo.
    ' Sirve para distinguir "acceso por perfil" de "acceso por excepción" y
    ' poder retirarle a un usuario un permiso que le da el perfil.
    Private ReadOnly _concedidoPorPerfil As New Dictionary(Of String, Boolean())(StringComparer.OrdinalIgnoreCase)

    ' Indica si los checkboxes de empresa se marcaron contra tbl_accesos;
    ' solo entonces se revocan los accesos de las empresas desmarcadas.
    Private _empresasSincronizadas As Boolean = False

    ' Se activa si no se pudieron guardar los permisos o las series.
    Private _errorAlGuardar As Boolean = False

    ' --- Carga del formulario ---
    Private Sub Usuario_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Order matters: the company list must be filled before either selector is built, because
        ' NuevoSelectorEmpresa copies it into combo items and BdDe maps the selected index back
        ' into that same list.
        Try
            ' En modo centralizado la segunda pestaña lista empresas; la
            ' tercera contiene las series de documentos.
            QTabPage2.Text = If(ModoCentral, "Empresas", "Bases de datos")
            QTabPage3.Text = "Series y documentos"

            CargarEmpresasDisponibles()
            ConstruirSelectorDeSeries()
            Try
                ' On a new form TxtId is normally empty, so this first call matches no assignments
                ' and lists every terminal unchecked; its own Try lets the permissions tab be
                ' built even if the terminals query fails.
                CargarSeriesDelUsuario(TxtId.Text.Trim)
            Catch ex As Exception
                EventLogHelper.LogError("Usuario_Load.series", ex, Nothing)
            End Try

            ' Pestaña de permisos del sistema.
            ConstruirPestanaPermisos()
        Catch ex As Exception
            ' Any failure before this point is only logged, so the form still opens with whatever
            ' parts were built.
            EventLogHelper.LogError("Usuario_Load", ex, Nothing)
        End Try
    End Sub

    ' Arma la lista de empresas del usuario. En modo centralizado son las
    ' empresas activas del sistema (tbl_empresas); si no, solo la empresa actual.
    Private Sub CargarEmpresasDisponibles()
        ' Clearing first keeps the list from duplicating if the method runs again; the combos are
        ' built from it right afterwards.
        _empresasDisponibles.Clear()
        If Not ModoCentral Then
            ' In legacy mode the list has exactly one entry, so ConstruirSelectorDeSeries adds no
            ' company combo and BdDe falls back to BDNom.
            _empresasDisponibles.Add(New KeyValuePair(Of String, String)(FacturaTransferenciaGratuitaCompleta.NomEmpresa, BDNom))
            Return
        End If

        Try
            ' Queries use the central connection string; tables in a company database are reached
            ' elsewhere in this form by qualifying them with that database's name.
            Using cn As New MySql.Data.MySqlClient.MySqlConnection(LoginCentral.CadenaSociedades())
                cn.Open()
                Using cmd As New MySql.Data.MySqlClient.MySqlCommand(
                    "SELECT Nombre, BDNom FROM tbl_empresas " &
                    " WHERE estado = 1 AND IFNULL(BDNom,'') <> '' ORDER BY Nombre", cn)
                    Using rd As MySql.Data.MySqlClient.MySqlDataReader = cmd.ExecuteReader()
                        Do While rd.Read()
                            ' Key is the display name and Value the database name; the ORDER BY
                            ' Nombre order becomes the item order of every company combo.
                            _empresasDisponibles.Add(New KeyValuePair(Of String, String)(
                                rd("Nombre").ToString(),
                                rd("BDNom").ToString()))
                        Loop
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' Rows read before the failure stay in the list, and the login company is appended
            ' after them, so a selector always has at least one entry.
            EventLogHelper.LogError("Usuario.CargarEmpresasDisponibles", ex, Nothing)
            ' Como respaldo, se ofrece por lo menos la empresa del Login.
            _empresasDisponibles.Add(New KeyValuePair(Of String, String)(FacturaTransferenciaGratuitaCompleta.NomEmpresa, BDNom))
        End Try
    End Sub

    ' Crea un ComboBox de empresas (ordenado como la lista). El llamador lo
    ' inserta donde le corresponde.
    Private Function NuevoSelectorEmpresa() As ComboBox
        ' Each call builds an independent combo whose item i is the Key of
        ' _empresasDisponibles(i); BdDe depends on that index alignment, so items must never be
        ' sorted or added separately.
        Dim cbo As New ComboBox With {
            .DropDownStyle = ComboBoxStyle.DropDownList,
            .Size = New Size(250, 23)
        }
        ' Only display names go into the combo; the database name is recovered later by index
        ' through BdDe.
        For Each par In _empresasDisponibles
            cbo.Items.Add(par.Key)
        Next
        ' Arranca en la empresa en que el usuario está logueado ahora mismo.
        Dim idx As Integer = _empresasDisponibles.FindIndex(
            Function(e) String.Equals(e.Value, BDNom, StringComparison.OrdinalIgnoreCase))
        ' FindIndex returns -1 when BDNom is not in the list, and Math.Max turns that into 0.
        ' Example: with [A→db1, B→db2] and BDNom "DB2", index 1 is chosen (case-insensitive); with
        ' "db9", index 0. The index is set before the caller assigns the combo to its WithEvents
        ' field, so this selection fires no handler here.
        If cbo.Items.Count > 0 Then cbo.SelectedIndex = Math.Max(0, idx)
        Return cbo
    End Function

    ' BD a la que pertenece el item seleccionado.
    Private Function BdDe(cbo As ComboBox) As String
        ' Falls back to the login database when there is no combo (for example, _cboEmpSeries is
        ' never created with only one company) or no valid selection.
        If cbo Is Nothing OrElse cbo.SelectedIndex < 0 Then Return BDNom
        If cbo.SelectedIndex >= _empresasDisponibles.Count Then Return BDNom
        ' Reads the list by the combo index, relying on the alignment set up in
        ' NuevoSelectorEmpresa.
        Return _empresasDisponibles(cbo.SelectedIndex).Value
    End Function

    ' Configura el ListView de series y, si hay más de una empresa
    ' disponible, inserta un combo de empresa encima.
    Private Sub ConstruirSelectorDeSeries()
        ' Configurar el ListView.
        If lstDetalle IsNot Nothing Then
            ' Checkboxes mark which terminals are assigned; the three columns are added only once.
            ' CargarSeriesDelUsuario, GuardarSeriesDeUsuario and CmdAceptar_Click read subitem 0
            ' as type and subitem 2 as series, matching this column order.
            lstDetalle.CheckBoxes = True
            lstDetalle.View = View.Details
            lstDetalle.FullRowSelect = True
            lstDetalle.HeaderStyle = ColumnHeaderStyle.Nonclickable
            lstDetalle.Dock = DockStyle.Fill
            If lstDetalle.Columns.Count = 0 Then
                lstDetalle.Columns.Add("Tipo", 70)
                lstDetalle.Columns.Add("Documento", 240)
                lstDetalle.Columns.Add("Serie", 90)
            End If
        End If

        ' El selector de empresa solo tiene sentido si hay más de una.
        If _cboEmpSeries IsNot Nothing OrElse _empresasDisponibles.Count <= 1 Then Return

        ' Reached only on the first call and only when two or more companies are available.
        Dim panSup As New Panel With {
            .Dock = DockStyle.Top,
            .Height = 36,
            .Padding = New Padding(6, 6, 6, 4)
        }
        Dim lbl As New Label With {.Text = "Empresa:", .AutoSize = True, .Location = New Point(6, 11)}
        ' Created by NuevoSelectorEmpresa, so it starts on the login company; only later user
        ' changes trigger a reload of the series list.
        _cboEmpSeries = NuevoSelectorEmpresa()
        _cboEmpSeries.Location = New Point(66, 7)
        panSup.Controls.AddRange({lbl, _cboEmpSeries})
        ' Ojo: el panSup va por encima del ListView porque el ListView tiene Dock=Fill.
        QTabPage3.Controls.Add(panSup)
        ' Docking follows reverse z-order, so bringing the list to the front makes it dock last;
        ' its Fill then takes only the space under the Top panel instead of sliding beneath it.
        lstDetalle.BringToFront()
    End Sub

    ' Crea la pestaña de permisos del sistema: empresa, perfil y una grilla
    ' con los permisos efectivos (perfil + excepciones) por módulo.
    Private Sub ConstruirPestanaPermisos()
        ' Makes repeat calls a no-op so the tab is never added to TabControl1 twice.
        If _tabPermisos IsNot Nothing Then Return

        _tabPermisos = New TabPage("Permisos del sistema") With {.Padding = New Padding(3)}

        Dim panSup As New Panel With {
            .Dock = DockStyle.Top, .Height = 68, .Padding = New Padding(6, 6, 6, 4)}

        Dim lblEmp As New Label With {.Text = "Empresa:", .AutoSize = True, .Location = New Point(6, 11)}
        ' Must exist before CargarPerfiles runs, because the profile query reads BdDe of this
        ' combo to choose the company database.
        _cboEmpPermisos = NuevoSelectorEmpresa()
        _cboEmpPermisos.Location = New Point(66, 7)

        Dim lblPerfil As New Label With {.Text = "Perfil:", .AutoSize = True, .Location = New Point(6, 42)}
        _cboPerfil = New ComboBox With {
            .Location = New Point(66, 38), .Size = New Size(250, 23), .DropDownStyle = ComboBoxStyle.DropDownList}

        Dim btnPerfil As New Button With {.Text = "Aplicar perfil", .Location = New Point(326, 37), .Size = New Size(110, 25)}
        ' The button is a local variable; its click is wired by AddHandler because it has no
        ' WithEvents field.
        AddHandler btnPerfil.Click, AddressOf AplicarPerfil_Click

        _lblAvisoPermisos = New Label With {
            .Location = New Point(446, 42), .AutoSize = True, .ForeColor = Color.Gray,
            .Text = "Se guardan junto con el usuario."}

        panSup.Controls.AddRange({lblEmp, _cboEmpPermisos, lblPerfil, _cboPerfil, btnPerfil, _lblAvisoPermisos})

        ' Cell selection without added or deleted rows keeps the row set equal to the module
        ' catalogue loaded by CargarPermisosDelUsuario.
        _gridPermisos = New DataGridView With {
            .Dock = DockStyle.Fill, .AutoGenerateColumns = False,
            .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
            .RowHeadersWidth = 24, .MultiSelect = False,
            .SelectionMode = DataGridViewSelectionMode.CellSelect}
        ' The column Names (Codigo, Ver, Insertar, Editar, Eliminar) are the keys
        ' GuardarPermisosDeModulos reads; only the four checkbox columns are editable.
        _gridPermisos.Columns.AddRange(New DataGridViewColumn() {
            New DataGridViewTextBoxColumn With {.Name = "Categoria", .HeaderText = "Categoría", .Width = 110, .ReadOnly = True},
            New DataGridViewTextBoxColumn With {.Name = "Codigo", .HeaderText = "Código", .Width = 120, .ReadOnly = True},
            New DataGridViewTextBoxColumn With {.Name = "Descripcion", .HeaderText = "Módulo", .Width = 260, .ReadOnly = True},
            New DataGridViewCheckBoxColumn With {.Name = "Ver", .HeaderText = "Ver", .Width = 55},
            New DataGridViewCheckBoxColumn With {.Name = "Insertar", .HeaderText = "Insertar", .Width = 70},
            New DataGridViewCheckBoxColumn With {.Name = "Editar", .HeaderText = "Editar", .Width = 65},
            New DataGridViewCheckBoxColumn With {.Name = "Eliminar", .HeaderText = "Eliminar", .Width = 70}})

        ' The grid is added before the panel, so the panel lies behind it in z-order and is docked
        ' first; the Fill grid then takes the space under it.
        _tabPermisos.Controls.Add(_gridPermisos)
        _tabPermisos.Controls.Add(panSup)
        TabControl1.TabPages.Add(_tabPermisos)

        ' Profiles are per company, so they are loaded only once the permissions company combo
        ' exists.
        CargarPerfiles()
    End Sub

    ' Llena el combo de perfiles activos.
    Private Sub CargarPerfiles()
        Try
            _cboPerfil.Items.Clear()
            ' The placeholder at index 0 uses key 0, which AplicarPerfil_Click and
            ' SeleccionarPerfilDelUsuario both read as "no profile".
            _cboPerfil.Items.Add(New KeyValuePair(Of Integer, String)(0, "— Sin perfil —"))
            Using cn As New MySql.Data.MySqlClient.MySqlConnection(LoginCentral.CadenaSociedades())
                cn.Open()
                ' Lists the profiles of the database chosen in the permissions combo; a NULL
                ' activo counts as active, and the list is ordered by name.
                Using cmd As New MySql.Data.MySqlClient.MySqlCommand(
                    $"SELECT id_perfil, nombre FROM `{BdDe(_cboEmpPermisos)}`.tbl_perfiles_acceso " &
                    "WHERE IFNULL(activo,1)=1 ORDER BY nombre", cn)
                    Using rd As MySql.Data.MySqlClient.MySqlDataReader = cmd.ExecuteReader()
                        Do While rd.Read()
                            _cboPerfil.Items.Add(New KeyValuePair(Of Integer, String)(
                                Convert.ToInt32(rd("id_perfil")), rd("nombre").ToString()))
                        Loop
                    End Using
                End Using
            End Using
            ' KeyValuePair exposes Key and Value properties, so the combo shows the profile name
            ' and the Key serves as the value.
            _cboPerfil.DisplayMember = "Value"
            _cboPerfil.ValueMember = "Key"
            ' Starts on the placeholder; SeleccionarPerfilDelUsuario later moves the selection to
            ' the user's actual profile.
            _cboPerfil.SelectedIndex = 0
        Catch ex As Exception
            ' After a failure the combo keeps the placeholder and any profiles read before the
            ' error.
            EventLogHelper.LogError("Usuario.CargarPerfiles", ex, Nothing)
        End Try
    End Sub

    ' Asigna (o retira, si es "Sin perfil") el perfil elegido al usuario en la
    ' empresa indicada.
    Private Sub AplicarPerfil_Click(sender As Object, e As EventArgs)
        ' Without a selected profile there is nothing to apply.
        If _cboPerfil.SelectedItem Is Nothing Then Return
        ' The id is required because every statement below is keyed on it.
        Dim usuario As String = TxtId.Text.Trim
        If usuario.Length = 0 Then
            MsgBox("Escriba primero el código del usuario.", MsgBoxStyle.Exclamation, "NANO Invoice")
            Return
        End If

        ' SelectedItem is the KeyValuePair added by CargarPerfiles, so the cast recovers the id
        ' and the name.
        Dim perfil = CType(_cboPerfil.SelectedItem, KeyValuePair(Of Integer, String))
        Try
            Dim bd As String = BdDe(_cboEmpPermisos)
            Using cn As New MySql.Data.MySqlClient.MySqlConnection(LoginCentral.CadenaSociedades())
                cn.Open()
                Dim sql As String
                ' Key 0 deletes all of the user's profile rows in that database. Any other key
                ' inserts a row, and on a duplicate-key conflict it updates the existing row's
                ' profile, date and assigner instead of adding a second one.
                If perfil.Key = 0 Then
                    sql = $"DELETE FROM `{bd}`.tbl_usuarios_perfil WHERE id_usuario = @u"
                Else
                    sql = $"INSERT INTO `{bd}`.tbl_usuarios_perfil (id_usuario, id_perfil, usuario_asignacion) " &
                          "VALUES (@u, @p, @quien) ON DUPLICATE KEY UPDATE id_perfil = @p, " &
                          "fecha_asignacion = NOW(), usuario_asignacion = @quien"
                End If
                Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sql, cn)
                    cmd.Parameters.AddWithValue("@u", usuario)
                    ' @p is bound in both cases; the DELETE simply does not reference it.
                    cmd.Parameters.AddWithValue("@p", perfil.Key)
                    cmd.Parameters.AddWithValue("@quien", _usuarioLogueado)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            ' Reloading refreshes both the grid and _concedidoPorPerfil for the new profile.
            ' Without it, a later save would compute exceptions against the old profile's grants.
            CargarPermisosDelUsuario(usuario)
            If perfil.Key = 0 Then
                MsgBox("Perfil retirado. Quedan solo los permisos marcados a mano.",
                       MsgBoxStyle.Information, "NANO Invoice")
            Else
                ' The message names the database the profile went to, which comes from the
                ' permissions combo and not necessarily from the login company.
                MsgBox($"Perfil '{perfil.Value}' aplicado en {bd}.{vbCrLf}{vbCrLf}" &
                       "Las casillas marcadas son los accesos que ya concede el perfil. " &
                       "Lo que marque encima se guarda como permiso propio del usuario.",
                       MsgBoxStyle.Information, "NANO Invoice")
            End If
        Catch ex As Exception
            EventLogHelper.LogError("Usuario.AplicarPerfil", ex, Nothing)
            MsgBox("No se pudo aplicar el perfil: " & ex.Message, MsgBoxStyle.Critical, "NANO Invoice")
        End Try
    End Sub

    ' Muestra los permisos EFECTIVOS del usuario en la empresa elegida: lo que
    ' le concede el perfil más las excepciones.
    '   - sin excepción: la grilla muestra el estado que da el perfil;
    '   - con excepción: una negativa anula el permiso, una positiva lo suma.
    Private Sub CargarPermisosDelUsuario(usuario As String)
        ' Nothing to fill until ConstruirPestanaPermisos has built the grid.
        If _gridPermisos Is Nothing Then Return
        _gridPermisos.Rows.Clear()
        ' The same company combo decides where GuardarPermisosDeModulos writes, so loading and
        ' saving stay on one database.
        Dim bd As String = BdDe(_cboEmpPermisos)
        Try
            ' One row per active catalogue module. pf holds, per module, the highest value of each
            ' flag across the user's assigned profiles, and p is the user's own exception row. For
            ' each flag, a negative exception forces 0; otherwise the result is the greater of the
            ' exception and the profile value. Example: profile ver 1 with exception -1 gives v=0;
            ' profile insertar 0 with exception 1 gives i=1; with no exception row, IFNULL yields
            ' 0 and the profile value shows. pfv to pfd return the profile values alone.
            Using cn As New MySql.Data.MySqlClient.MySqlConnection(LoginCentral.CadenaSociedades())
                cn.Open()
                ' Lo que el perfil concede se calcula en vivo cruzando las
                ' plantillas del perfil (MAX por módulo).
                Using cmd As New MySql.Data.MySqlClient.MySqlCommand(
                    "SELECT m.categoria, m.codigo, m.descripcion, " &
                    "       IF(IFNULL(p.puede_ver,0)      < 0, 0, GREATEST(IFNULL(p.puede_ver,0),      IFNULL(pf.v,0))) v, " &
                    "       IF(IFNULL(p.puede_insertar,0) < 0, 0, GREATEST(IFNULL(p.puede_insertar,0), IFNULL(pf.i,0))) i, " &
                    "       IF(IFNULL(p.puede_editar,0)   < 0, 0, GREATEST(IFNULL(p.puede_editar,0),   IFNULL(pf.e,0))) e, " &
                    "       IF(IFNULL(p.puede_eliminar,0) < 0, 0, GREATEST(IFNULL(p.puede_eliminar,0), IFNULL(pf.d,0))) d, " &
                    "       IFNULL(pf.v,0) pfv, IFNULL(pf.i,0) pfi, IFNULL(pf.e,0) pfe, IFNULL(pf.d,0) pfd " &
                    $"  FROM `{bd}`.tbl_modulos_catalogo m " &
                    $"  LEFT JOIN `{bd}`.tbl_permisos_modulo p ON p.modulo = m.codigo AND p.id_usuario = @u " &
                    "  LEFT JOIN ( " &
                    "       SELECT pm.modulo, " &
                    "              MAX(IFNULL(pm.puede_ver,0))      v, " &
                    "              MAX(IFNULL(pm.puede_insertar,0)) i, " &
                    "              MAX(IFNULL(pm.puede_editar,0))   e, " &
                    "              MAX(IFNULL(pm.puede_eliminar,0)) d " &
                    $"         FROM `{bd}`.tbl_usuarios_perfil up " &
                    $"         INNER JOIN `{bd}`.tbl_perfiles_modulo pm ON pm.id_perfil = up.id_perfil " &
                    "        WHERE up.id_usuario = @u " &
                    "        GROUP BY pm.modulo " &
                    "  ) pf ON pf.modulo = m.codigo " &
                    " WHERE m.activo = 1 " &
                    "ORDER BY m.categoria, m.orden, m.descripcion", cn)
                    ' @u is used by both joins, tying the exception row and the profile subquery
                    ' to the same user.
                    cmd.Parameters.AddWithValue("@u", usuario)
                    Using rd As MySql.Data.MySqlClient.MySqlDataReader = cmd.ExecuteReader()
                        ' Cleared only once the reader is open; if the query fails, the grid is
                        ' empty but the map keeps the previous contents, and a save then returns
                        ' early because the grid has no rows.
                        _concedidoPorPerfil.Clear()
                        Do While rd.Read()
                            Dim codigo As String = rd("codigo").ToString()
                            ' Rows.Add takes values in column order: three texts, then four
                            ' booleans. A flag counts as checked only when its value is exactly 1.
                            Dim idx As Integer = _gridPermisos.Rows.Add(
                                rd("categoria").ToString(), codigo, rd("descripcion").ToString(),
                                Convert.ToInt32(rd("v")) = 1, Convert.ToInt32(rd("i")) = 1,
                                Convert.ToInt32(rd("e")) = 1, Convert.ToInt32(rd("d")) = 1)
                            _gridPermisos.Rows(idx).Tag = codigo
                            ' Stored in the order ver, insertar, editar, eliminar;
                            ' GuardarPermisosDeModulos reads indexes 0 to 3 in that same order.
                            _concedidoPorPerfil(codigo) = {Convert.ToInt32(rd("pfv")) = 1,
                                Convert.ToInt32(rd("pfi")) = 1, Convert.ToInt32(rd("pfe")) = 1,
                                Convert.ToInt32(rd("pfd")) = 1}
                        Loop
                    End Using
                End Using
            End Using
            ' Runs only after every row has loaded; the success text is reset to grey in case an
            ' earlier failure turned it red.
            _lblAvisoPermisos.Text = $"{_gridPermisos.Rows.Count} módulos. Se guardan junto con el usuario."
            _lblAvisoPermisos.ForeColor = Color.Gray
            ' Selects the profile in the combo by querying the assignment row again, against the
            ' same database as the grid.
            SeleccionarPerfilDelUsuario(usuario, bd)
        Catch ex As Exception
            ' Any failure shows the missing-catalogue notice in red and leaves the grid empty, so
            ' module permissions are skipped on save.
            EventLogHelper.LogError("Usuario.CargarPermisosDelUsuario", ex, $"bd={bd}")
            _lblAvisoPermisos.Text = "Esta empresa no tiene el catálogo de módulos instalado."
            _lblAvisoPermisos.ForeColor = Color.FromArgb(150, 40, 40)
        End Try
    End Sub

    ' Pone en el combo de perfiles el perfil actual del usuario en esta empresa.
    Private Sub SeleccionarPerfilDelUsuario(usuario As String, bd As String)
        Try
            If _cboPerfil Is Nothing Then Return
            ' The combo is refilled only if it is completely empty, and then against the company
            ' in the permissions combo.
            If _cboPerfil.Items.Count = 0 Then CargarPerfiles()
            Dim perfilId As Integer = 0
            Using cn As New MySql.Data.MySqlClient.MySqlConnection(LoginCentral.CadenaSociedades())
                cn.Open()
                Using cmd As New MySql.Data.MySqlClient.MySqlCommand(
                    $"SELECT id_perfil FROM `{bd}`.tbl_usuarios_perfil WHERE id_usuario=@u LIMIT 1", cn)
                    cmd.Parameters.AddWithValue("@u", usuario)
                    ' No assignment returns Nothing and a NULL id returns DBNull; both leave
                    ' perfilId at 0, which selects the placeholder.
                    Dim r = cmd.ExecuteScalar()
                    If r IsNot Nothing AndAlso Not IsDBNull(r) Then perfilId = Convert.ToInt32(r)
                End Using
            End Using
            Dim idx As Integer = 0
            ' Linear search by key. An id missing from the list, such as an inactive profile
            ' filtered out by CargarPerfiles, also falls back to index 0.
            For i As Integer = 0 To _cboPerfil.Items.Count - 1
                Dim it = CType(_cboPerfil.Items(i), KeyValuePair(Of Integer, String))
                If it.Key = perfilId Then idx = i : Exit For
            Next
            _cboPerfil.SelectedIndex = idx
        Catch ex As Exception
            EventLogHelper.LogError("Usuario.SeleccionarPerfilDelUsuario", ex, $"bd={bd}")
        End Try
    End Sub

    ' Carga las series asignadas al usuario en la empresa elegida en el combo.
    Private Sub CargarSeriesDelUsuario(usuario As String)
        ' Uses the database chosen in the series combo, or BDNom when that combo was never
        ' created.
        Dim bd As String = BdDe(_cboEmpSeries)
        ' Cleared before querying, so a failure leaves the list empty instead of showing another
        ' company's series.
        lstDetalle.Items.Clear()
        Try
            Using cn As New MySql.Data.MySqlClient.MySqlConnection(LoginCentral.CadenaSociedades())
                cn.Open()
                Dim asignados As New HashSet(Of String)
                Using cmd As New MySql.Data.MySqlClient.MySqlCommand(
                    $"SELECT tipdoc, id_terminal FROM `{bd}`.tbl_usuterminal WHERE id_usuario = @u", cn)
                    cmd.Parameters.AddWithValue("@u", usuario)
                    Using rd As MySql.Data.MySqlClient.MySqlDataReader = cmd.ExecuteReader()
                        Do While rd.Read()
                            asignados.Add($"{rd("tipdoc")}|{rd("id_terminal")}")
                        Loop
                    End Using
                End Using
                ' Lists every terminal in the view and names known types; other types show as
                ' "Tipo " plus the code. FIELD gives 0 to types outside its list, so those sort
                ' ahead of PD; the rest follow in the order PD, 01, 03, 07, 08, 09, then by TIPDOC
                ' and id.
                Using cmd As New MySql.Data.MySqlClient.MySqlCommand(
                    "SELECT TIPDOC, CASE TIPDOC " &
                    "          WHEN '01' THEN 'Facturas' WHEN '03' THEN 'Boletas' " &
                    "          WHEN '07' THEN 'Notas de crédito' WHEN '08' THEN 'Notas de débito' " &
                    "          WHEN '09' THEN 'Guías de remisión' WHEN 'PD' THEN 'Pedidos' " &
                    "          ELSE CONCAT('Tipo ', TIPDOC) END AS Documento, id " &
                    $"  FROM `{bd}`.vw_terminales ORDER BY FIELD(TIPDOC,'PD','01','03','07','08','09'), TIPDOC, id", cn)
                    Using rd As MySql.Data.MySqlClient.MySqlDataReader = cmd.ExecuteReader()
                        Do While rd.Read()
                            ' Subitem order (type, description, series) matches the columns set up
                            ' in ConstruirSelectorDeSeries.
                            Dim itm As New ListViewItem(rd("TIPDOC").ToString())
                            itm.SubItems.Add(rd("Documento").ToString())
                            itm.SubItems.Add(rd("id").ToString())
                            ' A terminal is checked when its "type|id" key matches one of the
                            ' user's assignments.
                            itm.Checked = asignados.Contains($"{rd("TIPDOC")}|{rd("id")}")
                            lstDetalle.Items.Add(itm)
                        Loop
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' Errors are logged with the database name, and the list keeps whatever items loaded
            ' before the failure.
            EventLogHelper.LogError("Usuario.CargarSeriesDelUsuario", ex, $"bd={bd}")
        End Try
    End Sub

    Private Sub _cboEmpSeries_SelectedIndexChanged(sender As Object, e As EventArgs) _
        Handles _cboEmpSeries.SelectedIndexChanged
        ' Skipped while _cargandoSelector is set.
        If _cargandoSelector Then Return
        ' Changing company discards unsaved checks; GuardarSeriesDeUsuario saves only the company
        ' selected at save time.
        CargarSeriesDelUsuario(TxtId.Text.Trim)
    End Sub

    Private Sub TxtId_Leave(sender As Object, e As EventArgs) Handles TxtId.Leave
        ' CargarSeriesDelUsuario logs its own query errors; this empty Catch only swallows errors
        ' raised outside that method's Try.
        Try : CargarSeriesDelUsuario(TxtId.Text.Trim) : Catch : End Try
    End Sub

    Private Sub _cboEmpPermisos_SelectedIndexChanged(sender As Object, e As EventArgs) _
        Handles _cboEmpPermisos.SelectedIndexChanged
        ' Both reloads query by user id, so nothing happens without one. Profiles are reloaded
        ' first because they belong to the newly chosen database.
        If _cargandoSelector OrElse TxtId.Text.Trim.Length = 0 Then Return
        CargarPerfiles()
        ' Also refills _concedidoPorPerfil, so a later save compares against this company's
        ' profile.
        CargarPermisosDelUsuario(TxtId.Text.Trim)
    End Sub

    ' Valor a guardar en la EXCEPCIÓN (tbl_permisos_modulo) de una marca,
    ' dado lo que el perfil ya concede solo.
    '   Marcada y el perfil no la trae  -> SI (1): es una concesión extra.
    '   Marcada y el perfil sí la trae  -> sin excepción (0): ya le llega por perfil.
    '   Desmarcada y el perfil la trae  -> NO (-1): revocación sobre el perfil.
    '   Desmarcada y el perfil no       -> sin excepción (0): no la tiene.
    Private Function ValorPermiso(marcado As Boolean, loDaElPerfil As Boolean) As Integer
        ' Mirrors the load query: with profile ver 1 and exception -1 the box shows unchecked, and
        ' saving it unchanged yields -1 again, so a load and save round trip keeps the same
        ' exception.
        If marcado Then Return If(loDaElPerfil, 0, 1)
        Return If(loDaElPerfil, -1, 0)
    End Function

    ' Persiste los cambios de la pestaña de permisos: en tbl_permisos_modulo
    ' sólo se graban las EXCEPCIONES respecto del perfil del usuario (ver
    ' ValorPermiso), con un nivel grueso (eliminar = 3; insertar o editar = 2;
    ' ver = 1). Si no queda ninguna excepción, la fila se borra.
    Private Sub GuardarPermisosDeModulos()
        ' Nothing is saved when the grid was never built or loaded no modules, for example after a
        ' failed catalogue query.
        If _gridPermisos Is Nothing OrElse _gridPermisos.Rows.Count = 0 Then Return
        ' Confirma la última casilla marcada (Mono la deja en edición al pasar a Guardar).
        _gridPermisos.EndEdit()
        ' Must be the company the grid was loaded from; changing the permissions combo reloads the
        ' grid, which keeps the two in step.
        Dim bd As String = BdDe(_cboEmpPermisos)
        Try
            Using cn As New MySql.Data.MySqlClient.MySqlConnection(LoginCentral.CadenaSociedades())
                cn.Open()
                ' All modules are written in one transaction; if any statement throws, Commit is
                ' never reached and the uncommitted work is discarded when the connection closes.
                Dim tx As MySql.Data.MySqlClient.MySqlTransaction = cn.BeginTransaction()
                For Each fila As DataGridViewRow In _gridPermisos.Rows
                    ' An empty or Nothing code cell becomes "" and the row is skipped.
                    Dim codigo As String = If(fila.Cells("Codigo").Value, "").ToString()
                    ' A module missing from _concedidoPorPerfil is treated as granting nothing, so
                    ' each checked box becomes a +1 exception.
                    If codigo.Length = 0 Then Continue For
                    ' Lo que el perfil ya concede solo (cargado en la pestaña).
                    Dim concedidoPerfil = If(_concedidoPorPerfil.ContainsKey(codigo),
                                  _concedidoPorPerfil(codigo), New Boolean() {False, False, False, False})

                    ' Cada casilla se decide aparte contra lo que da el perfil.
                    Dim pv As Integer = ValorPermiso(CBool(fila.Cells("Ver").Value), concedidoPerfil(0))
                    Dim pi As Integer = ValorPermiso(CBool(fila.Cells("Insertar").Value), concedidoPerfil(1))
                    Dim pe As Integer = ValorPermiso(CBool(fila.Cells("Editar").Value), concedidoPerfil(2))
                    Dim pd As Integer = ValorPermiso(CBool(fila.Cells("Eliminar").Value), concedidoPerfil(3))

                    ' Nivel grueso de la excepción.
                    Dim nivel As Integer =
                        If(pd = 1, 3, If(pe = 1 OrElse pi = 1, 2, If(pv = 1, 1, 0)))

                    ' nivel counts only positive exceptions: eliminar gives 3, otherwise insertar
                    ' or editar gives 2, otherwise ver gives 1, otherwise 0. Example: pv=1, pi=0,
                    ' pe=-1, pd=0 gives nivel 1; pv=-1 with the rest 0 gives nivel 0, but the row
                    ' is still written because pv is non-zero. Only when all four are 0 is the row
                    ' deleted.
                    If pv = 0 AndAlso pi = 0 AndAlso pe = 0 AndAlso pd = 0 Then
                        ' Nada que diferir del perfil.
                        Using cmd As New MySql.Data.MySqlClient.MySqlCommand(
                                $"DELETE FROM `{bd}`.tbl_permisos_modulo WHERE id_usuario=@u AND modulo=@m", cn, tx)
                            ' The same trimmed id is used here as in the profile and series saves.
                            cmd.Parameters.AddWithValue("@u", TxtId.Text.Trim)
                            cmd.Parameters.AddWithValue("@m", codigo)
                            cmd.ExecuteNonQuery()
                        End Using
                    Else
                        ' Keeps one exception row per user and module. ON DUPLICATE KEY rewrites
                        ' all four flags, so a flag that returned to 0 is stored as 0 too.
                        Using cmd As New MySql.Data.MySqlClient.MySqlCommand(
                                $"INSERT INTO `{bd}`.tbl_permisos_modulo " &
                                "       (id_usuario, modulo, nivel, puede_ver, puede_insertar, puede_editar, puede_eliminar, usuario_asignacion) " &
                                "VALUES (@u, @m, @n, @v, @i, @e, @d, @quien) " &
                                "ON DUPLICATE KEY UPDATE nivel=@n, puede_ver=@v, puede_insertar=@i, " &
                                "       puede_editar=@e, puede_eliminar=@d, fecha_modificacion=NOW(), usuario_asignacion=@quien", cn, tx)
                            cmd.Parameters.AddWithValue("@u", TxtId.Text.Trim)
                            cmd.Parameters.AddWithValue("@m", codigo)
                            cmd.Parameters.AddWithValue("@n", nivel)
                            cmd.Parameters.AddWithValue("@v", pv)
                            cmd.Parameters.AddWithValue("@i", pi)
                            cmd.Parameters.AddWithValue("@e", pe)
                            cmd.Parameters.AddWithValue("@d", pd)
                            cmd.Parameters.AddWithValue("@quien", _usuarioLogueado)
                            cmd.ExecuteNonQuery()
                        End Using
                    End If
                Next
                ' Commit is reached only after every row succeeded.
                tx.Commit()
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("Usuario.GuardarPermisosDeModulos", ex, $"bd={bd}")
            ' Tells CmdAceptar_Click to skip its success message, since the user has already seen
            ' this error.
            _errorAlGuardar = True
            MsgBox("No se pudieron guardar los permisos del sistema: " & ex.Message, MsgBoxStyle.Critical, "NANO Invoice")
        End Try
    End Sub

    ' Persiste los cambios en "Series y documentos" (lstDetalle) para la
    ' empresa actualmente seleccionada en el combo, en tbl_usuterminal.
    Private Sub GuardarSeriesDeUsuario()
        ' Writes to the company in the series combo, the same one whose list is on screen.
        Dim bd As String = BdDe(_cboEmpSeries)
        Try
            Using cn As New MySql.Data.MySqlClient.MySqlConnection(LoginCentral.CadenaSociedades())
                cn.Open()
                ' Replace-all in one transaction: every assignment of the user in that database is
                ' deleted and the checked items are reinserted, so unchecked terminals disappear.
                Dim tx As MySql.Data.MySqlClient.MySqlTransaction = cn.BeginTransaction()
                Using del As New MySql.Data.MySqlClient.MySqlCommand(
                    $"DELETE FROM `{bd}`.tbl_usuterminal WHERE id_usuario = @u", cn, tx)
                    del.Parameters.AddWithValue("@u", TxtId.Text.Trim)
                    del.ExecuteNonQuery()
                End Using
                For Each itm As ListViewItem In lstDetalle.Items
                    ' Only checked items are inserted.
                    If Not itm.Checked Then Continue For
                    ' The column list is omitted, so the three values map to the table's columns
                    ' in declared order; IGNORE drops a row that would duplicate an existing key.
                    Using ins As New MySql.Data.MySqlClient.MySqlCommand(
                        $"INSERT IGNORE INTO `{bd}`.tbl_usuterminal VALUES (@u, @t, @s)", cn, tx)
                        ins.Parameters.AddWithValue("@u", TxtId.Text.Trim)
                        ins.Parameters.AddWithValue("@t", itm.Text)
                        ' Subitem 2 is the series column filled from the view's id.
                        ins.Parameters.AddWithValue("@s", itm.SubItems(2).Text)
                        ins.ExecuteNonQuery()
                    End Using
                Next
                tx.Commit()
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("Usuario.GuardarSeriesDeUsuario", ex, $"bd={bd}")
            _errorAlGuardar = True
            MsgBox("No se pudieron guardar las series: " & ex.Message, MsgBoxStyle.Critical, "NANO Invoice")
        End Try
    End Sub

    Private ReadOnly Property EsUsuarioMaestro As Boolean
        Get
            ' Compares the trimmed, lower-cased id, so " Admin " also counts as the master user.
            Return TxtId.Text.Trim.ToLower() = USUARIO_MAESTRO
        End Get
    End Property

    ' Escapa un valor para usarlo dentro de un literal de texto SQL.
    Private Function EscaparSql(valor As String) As String
        ' Nothing becomes "". Backslashes are doubled first and single quotes second, for use
        ' inside a single-quoted literal; example: a\'b becomes a\\''b.
        If valor Is Nothing Then Return ""
        Return valor.Replace("\", "\\").Replace("'", "''")
    End Function

    ' Grabar.
    Private Sub CmdAceptar_Click(sender As Object, e As EventArgs) Handles CmdAceptar.Click
        ' True when any checkbox in gpbd is checked, whether it is a company box or a database
        ' box.
        Dim base As Boolean = False
        For Each check As CheckBox In gpbd.Controls
            If check.Checked Then base = True
        Next

        ' Un usuario activo debe tener al menos una empresa o base de datos.
        ' admin entra a todo: no necesita tener empresas asignadas.
        If Not base AndAlso ChkEst.Checked = True AndAlso Not EsUsuarioMaestro Then
            ' The message depends on the mode, because the group lists companies in one mode and
            ' databases in the other.
            MsgBox(If(ModoCentral,
                   "Debe indicar al menos una empresa a la que tendrá acceso",
                   "Debe indicar al menos una base de datos de trabajo"),
                   MsgBoxStyle.Critical, "NANO Invoice")
        Else
            ' Series marcadas, contadas por tipo de documento: un usuario solo
            ' entra a un punto de venta por tipo de documento.
            Dim seriesMarcadas As Integer = 0
            ' Counts checked items by type code. Example: 01/F001 and 01/F002 both checked give
            ' seriesPorTipo("01") = 2, which stops the save below.
            Dim seriesPorTipo As New Dictionary(Of String, Integer)
            For Each itm As ListViewItem In lstDetalle.Items
                If itm.Checked Then
                    Dim k As String = itm.Text.Trim
                    seriesPorTipo(k) = If(seriesPorTipo.ContainsKey(k), seriesPorTipo(k), 0) + 1
                    seriesMarcadas += 1
                End If
            Next

            ' Administrators skip both series checks, so they can be saved with no series or with
            ' several of one type.
            If Not chkadmin.Checked Then
                If seriesMarcadas <= 0 Then
                    MsgBox("Marque al menos un tipo de documento en 'Series y documentos' " &
                           "(Factura, Boleta, Pedido, Nota de crédito, etc.).",
                           MsgBoxStyle.Critical, "NANO Invoice")
                    Exit Sub
                End If
                ' nunca más de una serie del mismo tipo de documento
                For Each tip As String In seriesPorTipo.Keys
                    If seriesPorTipo(tip) > 1 Then
                        MsgBox("No puede inscribirse en más de una serie del mismo tipo de documento (" &
                               tip & ").", MsgBoxStyle.Critical, "NANO Invoice")
                        Exit Sub
                    End If
                Next
            End If

            ' Alta o actualización en la BD de la empresa
            If (VerificarRegistro("select id from tbl_usuarios where id='" & EscaparSql(TxtId.Text.ToLower) & "'") = False) Then
                ' en bd de la empresa
                Dim Str2 As String = "insert into tbl_usuarios (id, Nombres, Direccion,Rol, Pos, Sistema, Vendedor, Estado, Imagen) VALUES (@id,@Nombres,@Direccion,@Rol,@pos,@Sys,@Vendedor,@Estado,@Imagen)"
                'values to db
                Dim cmd2 As New MySql.Data.MySqlClient.MySqlCommand()
                ' Inserts into the current company's tbl_usuarios over the shared cnMySQL
                ' connection. The id is stored lower-cased and the name upper-cased, Pos is fixed
                ' at 1, and Sistema and Vendedor at 0.
                With cmd2
                    .CommandText = Str2
                    .Connection = cnMySQL
                    .Parameters.AddWithValue("@id", TxtId.Text.Trim.ToLower)
                    .Parameters.AddWithValue("@Nombres", TxtNomb.Text.Trim.ToUpper)
                    .Parameters.AddWithValue("@Direccion", TxtDir.Text.ToUpper)
                    .Parameters.AddWithValue("@Rol", If(chkadmin.Checked, "Administrador", "Usuario"))
                    .Parameters.AddWithValue("@pos", 1)
                    .Parameters.AddWithValue("@Sys", 0)
                    .Parameters.AddWithValue("@Vendedor", 0)
                    .Parameters.AddWithValue("@Estado", If(ChkEst.Checked = True, 1, 0))
                    ' The picture is stored as bytes produced by Imagen_Bytes from the picture
                    ' box.
                    .Parameters.AddWithValue("@Imagen", Imagen_Bytes(pic_foto.Image))
                    .ExecuteNonQuery()
                End With
                cmd2.Dispose()
            Else
                ' The update binds the same values as the insert, so both branches leave the same
                ' row contents.
                Dim Str2 As String = "UPDATE tbl_usuarios SET Nombres=@Nombres,Direccion=@Direccion,Rol=@Rol,pos=@pos,Sistema=@Sys,Vendedor=@Vendedor, Estado=@Estado, Imagen=@Imagen WHERE id=@id"
                Dim cmd2 As New MySql.Data.MySqlClient.MySqlCommand()
                With cmd2
                    .CommandText = Str2
                    .Connection = cnMySQL
                    .Parameters.AddWithValue("@id", TxtId.Text.Trim.ToLower)
                    .Parameters.AddWithValue("@Nombres", TxtNomb.Text.Trim.ToUpper)
                    .Parameters.AddWithValue("@Direccion", TxtDir.Text.ToUpper)
                    .Parameters.AddWithValue("@Rol", If(chkadmin.Checked, "Administrador", "Usuario"))
                    .Parameters.AddWithValue("@pos", 1)
                    .Parameters.AddWithValue("@Sys", 0)
                    .Parameters.AddWithValue("@Vendedor", 0)
                    .Parameters.AddWithValue("@Estado", If(ChkEst.Checked = True, 1, 0))
                    .Parameters.AddWithValue("@Imagen", Imagen_Bytes(pic_foto.Image))
                    .ExecuteNonQuery()
                End With
                cmd2.Dispose()
            End If

            ' A False from GuardarAccesoCentral ends the save here, skipping menu permissions,
            ' module permissions and series; the tbl_usuarios write above stays.
            If ModoCentral Then
                ' Identidad global en el login centralizado y accesos a las
                ' empresas marcadas; luego los permisos de menú locales.
                If Not GuardarAccesoCentral() Then Return
                ' Menu permissions are rebuilt only in the current company's database; other
                ' companies receive them only through cloning.
                GuardarPermisosLocales()
            Else
                ' Modo legacy: usuario MySQL propio y grants por base de datos.
                GuardarAccesoLegacy()
            End If

            ' Permisos del sistema (perfil + excepciones) y series.
            _errorAlGuardar = False
            ' The flag is reset just before the two saves that can set it; the series save still
            ' runs when the permissions save failed.
            GuardarPermisosDeModulos()
            ' Runs whenever the list has items. Because the save deletes first, an administrator
            ' saved with nothing checked loses that company's assignments.
            If seriesMarcadas > 0 OrElse lstDetalle.Items.Count > 0 Then
                GuardarSeriesDeUsuario()
            End If

            ' Success is reported only if neither save raised its flag.
            If Not _errorAlGuardar Then MsgBox("Se guardó la información", MsgBoxStyle.Information, "NANO Invoice")
        End If
    End Sub

    ' Modo centralizado: da de alta/actualiza la identidad global del usuario y
    ' marca las empresas a las que tendrá acceso. Además asegura que el usuario
    ' exista en la BD de cada empresa marcada.
    Private Function GuardarAccesoCentral() As Boolean
        Dim idLocal As String = TxtId.Text.Trim.ToLower()
        ' The password comes from the repeat box. GreenYellow on TxtPass is the "boxes match"
        ' colour set by ValidaPass; two empty boxes also match, hence the extra length test.
        Dim clave As String = TxtRepass.Text.Trim()
        ' La contraseña solo se (re)graba cuando se escribió una nueva, repetida
        ' e igual: el campo en blanco al editar NO borra la contraseña del login.
        Dim conClave As Boolean = (TxtPass.BackColor = Color.GreenYellow AndAlso
                                   clave.Length > 0)

        Try
            ' No transaction is used, so each statement below stays applied even if a later one
            ' fails.
            Using cn As New MySql.Data.MySqlClient.MySqlConnection(LoginCentral.CadenaSociedades())
                cn.Open()

                ' 1) Identidad global, si todavía no tiene una.
                Dim idGlobal As Integer = 0
                ' Looks for an identity only through tbl_accesos rows for this local id, compared
                ' case-insensitively; an identity with no access rows is not found. Val turns a
                ' missing result into 0.
                Using cmd As New MySql.Data.MySqlClient.MySqlCommand(
                    "SELECT g.id FROM tbl_usuarios_globales g " &
                    "  JOIN tbl_accesos a ON a.id_usuario_global = g.id " &
                    " WHERE a.id_usuario_local COLLATE utf8mb4_general_ci " &
                    "     = @ul COLLATE utf8mb4_general_ci ORDER BY g.id LIMIT 1", cn)
                    cmd.Parameters.AddWithValue("@ul", idLocal)
                    idGlobal = CInt(Val(cmd.ExecuteScalar()))
                End Using

                ' 0 means no linked identity, so a new identity is created, and it needs a
                ' password.
                If idGlobal = 0 Then
                    ' Usuario nuevo: necesita obligatoriamente una contraseña
                    ' inicial, que deberá cambiar en su primer ingreso.
                    If Not conClave Then
                        MsgBox("Escriba la contraseña inicial (dos veces, deben coincidir)." & vbCrLf &
                               "Es la primera vez que se le da acceso al sistema.",
                               MsgBoxStyle.Exclamation, "NANO Invoice")
                        Return False
                    End If
                    ' The email column holds a key built as "local:", the RucEmpresa value, ":"
                    ' and the local id. MySQL hashes the password with SHA2-256, and
                    ' debe_cambiar_password starts at 1.
                    Using cmd As New MySql.Data.MySqlClient.MySqlCommand(
                        "INSERT INTO tbl_usuarios_globales " &
                        "       (email, nombre, password_hash, is_admin, estado, fecha_creacion, debe_cambiar_password) " &
                        "VALUES (@mail, @nom, SHA2(@clave,256), @adm, 1, NOW(), 1)", cn)
                        cmd.Parameters.AddWithValue("@mail", $"local:{RucEmpresa()}:{idLocal}")
                        cmd.Parameters.AddWithValue("@nom", TxtNomb.Text.Trim.ToUpper)
                        cmd.Parameters.AddWithValue("@clave", clave)
                        cmd.Parameters.AddWithValue("@adm", If(chkadmin.Checked, 1, 0))
                        cmd.ExecuteNonQuery()
                        ' The new auto-increment id becomes the global id used in every access row
                        ' written below.
                        idGlobal = CInt(cmd.LastInsertedId)
                    End Using
                Else
                    ' Identidad existente: se actualizan nombre, estado y rol.
                    Using cmd As New MySql.Data.MySqlClient.MySqlCommand(
                        "UPDATE tbl_usuarios_globales " &
                        "SET nombre = @nom, estado = @est, is_admin = @adm " &
                        " WHERE id = @gid", cn)
                        ' Email and password are left alone here; the password is rewritten only
                        ' in the block below, when a new one was typed.
                        cmd.Parameters.AddWithValue("@nom", TxtNomb.Text.Trim.ToUpper)
                        cmd.Parameters.AddWithValue("@est", If(ChkEst.Checked, 1, 0))
                        cmd.Parameters.AddWithValue("@adm", If(chkadmin.Checked, 1, 0))
                        cmd.Parameters.AddWithValue("@gid", idGlobal)
                        cmd.ExecuteNonQuery()
                    End Using
                    ' A new password also clears login_attempts and lockout_time and sets
                    ' debe_cambiar_password again.
                    If conClave Then
                        Using cmd As New MySql.Data.MySqlClient.MySqlCommand(
                            "UPDATE tbl_usuarios_globales " &
                            "   SET password_hash = SHA2(@clave,256), debe_cambiar_password = 1, " &
                            "       login_attempts = 0, lockout_time = NULL " &
                            " WHERE id = @gid", cn)
                            cmd.Parameters.AddWithValue("@clave", clave)
                            cmd.Parameters.AddWithValue("@gid", idGlobal)
                            cmd.ExecuteNonQuery()
                        End Using
                    End If
                End If

                ' 2) Accesos a empresa y altas en las BDs locales. El admin entra
                ' a todas las empresas por definición: no se le tocan accesos.
                If Not EsUsuarioMaestro Then
                    ' Only boxes named with PREFIJO_EMPRESA are read; each Tag is "id|BDNom" as
                    ' built by CargaTablas. Example: Tag "7|emp_db" gives id "7" and database
                    ' "emp_db". A Tag without "|" leaves the database empty, and
                    ' AsegurarUsuarioEnEmpresa then does nothing.
                    For Each ctrl As Control In gpbd.Controls
                        Dim ck As CheckBox = TryCast(ctrl, CheckBox)
                        If ck Is Nothing OrElse Not ck.Name.StartsWith(PREFIJO_EMPRESA) Then Continue For
                        Dim partes() As String = If(ck.Tag, "").ToString().Split("|"c)
                        Dim idEmpresa As String = partes(0)
                        Dim bd As String = If(partes.Length > 1, partes(1), "")
                        ' A box without a company id cannot form an access row and is skipped.
                        If idEmpresa = "" Then Continue For

                        If ck.Checked Then
                            ' Runs before the access row. If it throws, the method logs, shows the
                            ' error and returns False, and the statements already executed stay
                            ' applied.
                            AsegurarUsuarioEnEmpresa(cn, bd, idLocal)
                            ' id and id_usuario are written as empty strings. On a duplicate key
                            ' only estado is set back to 1; canal and the other columns keep their
                            ' values.
                            Using cmd As New MySql.Data.MySqlClient.MySqlCommand(
                                "INSERT INTO tbl_accesos " &
                                "       (id, id_usuario, id_usuario_global, id_empresa, id_usuario_local, canal, estado, fecha_creacion) " &
                                "VALUES ('', '', @gid, @emp, @ul, 'AMBOS', 1, NOW()) " &
                                "ON DUPLICATE KEY UPDATE estado = 1", cn)
                                cmd.Parameters.AddWithValue("@gid", idGlobal)
                                cmd.Parameters.AddWithValue("@emp", idEmpresa)
                                cmd.Parameters.AddWithValue("@ul", idLocal)
                                cmd.ExecuteNonQuery()
                            End Using
                        ElseIf _empresasSincronizadas Then
                            ' Desmarcada: se revoca el acceso, solo si las casillas
                            ' se marcaron antes contra los accesos reales.
                            Using cmd As New MySql.Data.MySqlClient.MySqlCommand(
                                "DELETE FROM tbl_accesos " &
                                " WHERE id_usuario_global = @gid AND id_empresa = @emp " &
                                "   AND id_usuario_local COLLATE utf8mb4_general_ci " &
                                "     = @ul COLLATE utf8mb4_general_ci", cn)
                                ' The delete matches global id, company and local id, so access
                                ' rows of other identities for the same company stay.
                                cmd.Parameters.AddWithValue("@gid", idGlobal)
                                cmd.Parameters.AddWithValue("@emp", idEmpresa)
                                cmd.Parameters.AddWithValue("@ul", idLocal)
                                cmd.ExecuteNonQuery()
                            End Using
                        End If
                    Next
                End If
            End Using
            ' True lets CmdAceptar_Click continue with menu permissions, module permissions and
            ' series.
            Return True
        Catch ex As Exception
            ' Logged with the local id, and False makes CmdAceptar_Click stop the save.
            EventLogHelper.LogError("Usuario.GuardarAccesoCentral", ex, $"usuario={idLocal}")
            MsgBox("No se pudo guardar el acceso al sistema: " & ex.Message, MsgBoxStyle.Critical, "NANO Invoice")
            Return False
        End Try
    End Function

    ' Asegura que el usuario exista en la tbl_usuarios de otra BD de empresa.
    Private Sub AsegurarUsuarioEnEmpresa(cn As MySql.Data.MySqlClient.MySqlConnection, bd As String, usuarioLocal As String)
        ' Skips the login database, because CmdAceptar_Click already wrote tbl_usuarios there; the
        ' name comparison ignores case.
        If bd = "" OrElse String.Equals(bd, BDNom, StringComparison.OrdinalIgnoreCase) Then Return
        Try
            ' INSERT IGNORE leaves an existing row untouched, so name and role are set only when
            ' the user is first created in that company.
            Using cmd As New MySql.Data.MySqlClient.MySqlCommand(
                $"INSERT IGNORE INTO `{bd}`.tbl_usuarios (id, Nombres, Direccion, Rol, Pos, Sistema, Vendedor, Estado) " &
                "VALUES (@id, @nom, '', @rol, 1, 0, 0, 1)", cn)
                cmd.Parameters.AddWithValue("@id", usuarioLocal)
                cmd.Parameters.AddWithValue("@nom", TxtNomb.Text.Trim.ToUpper)
                cmd.Parameters.AddWithValue("@rol", If(chkadmin.Checked, "Administrador", "Usuario"))
                cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("Usuario.AsegurarUsuarioEnEmpresa", ex, $"bd={bd} usuario={usuarioLocal}")
            ' Rethrown so GuardarAccesoCentral stops its loop and returns False.
            Throw
        End Try
    End Sub

    ' Copia los permisos de menú (tbl_controlaccess) desde la plantilla
    ' 'admin' o 'Usuario', según el rol.
    Private Sub GuardarPermisosLocales()
        ' Deleting first makes the copy a full replacement. Administrators copy the "admin"
        ' template rows, then have every permission set to 1 except panAdmin, which is set to 0;
        ' other users copy the "Usuario" template as is.
        Dim usuario As String = TxtId.Text.Trim()
        UpdateRegistrosE("DELETE FROM tbl_controlaccess WHERE id_user IN('" & EscaparSql(usuario) & "');")
        If chkadmin.Checked Then
            UpdateRegistrosE("INSERT IGNORE INTO tbl_controlaccess SELECT id,'" & EscaparSql(usuario) & "', Permiso FROM tbl_controlaccess WHERE id_user IN('admin')")
            UpdateRegistrosE("UPDATE tbl_controlaccess SET permiso=1 WHERE id_user IN('" & EscaparSql(usuario) & "');")
            UpdateRegistrosE("UPDATE tbl_controlaccess SET permiso=0 WHERE id_user IN('" & EscaparSql(usuario) & "') AND ID='panAdmin';")
        Else
            UpdateRegistrosE("INSERT IGNORE INTO tbl_controlaccess SELECT id,'" & EscaparSql(usuario) & "', Permiso FROM tbl_controlaccess WHERE id_user IN('Usuario')")
        End If
    End Sub

    ' Lee el RUC de la empresa activa desde la BD de la empresa actual.
    Private Function RucEmpresa() As String
        ' Takes the first id of tbl_empresa in the current database; any error or an empty table
        ' returns "0".
        Try
            Dim dsEmp As DataSet = CargaDS("SELECT id FROM tbl_empresa LIMIT 1")
            If dsEmp.Tables(0).Rows.Count > 0 Then Return dsEmp.Tables(0).Rows(0)(0).ToString()
        Catch
        End Try
        Return "0"
    End Function

    Private Sub GuardarAccesoLegacy()
        ' Creates an account for host "%" when the name is not found in mysql.user, using the
        ' repeat box as password.
        If (VerificarRegistro("select user from mysql.user where user='" & EscaparSql(TxtId.Text) & "' and host='%'") = False) Then
            UpdateRegistrosS("CREATE USER '" + EscaparSql(TxtId.Text.Trim) + "'@'%' IDENTIFIED BY '" + EscaparSql(TxtRepass.Text.Trim) + "';")
        End If

        ' Administrators also get a vendor row before the per-database grants.
        If chkadmin.Checked Then
            UpdateRegistrosS("INSERT IGNORE INTO tbl_vendedores (id, Nombres,Estado) VALUES ('" + EscaparSql(TxtId.Text) + "', 'Administrador', '1');")
            AccesosAdmin()
        Else
            AccesosUser()
        End If

        ' Runs only when both boxes show the match colour. The password is set for every host
        ' entry of that user name, not only "%".
        If TxtPass.BackColor = Color.GreenYellow AndAlso TxtPass.BackColor = TxtRepass.BackColor Then
            Dim user As String = EscaparSql(TxtId.Text.Trim.ToLower)
            Dim passnom As String = EscaparSql(TxtRepass.Text)
            Dim dsVarios As New DataSet
            dsVarios = CargaDS($"SELECT user, host FROM mysql.user WHERE user='{user}'")
            If dsVarios.Tables(0).Rows.Count > 0 Then
                For Each drV As Object In dsVarios.Tables(0).Rows
                    UpdateRegistrosS($"SET PASSWORD FOR '{drV("user")}'@'{drV("host")}' = PASSWORD('{passnom}');")
                Next
            End If
            dsVarios.Dispose()
            ' Issued after the password changes so that privilege edits reach the grant tables in
            ' memory.
            UpdateRegistrosS("FLUSH PRIVILEGES;")
        End If

    End Sub

    Private Sub AccesosUser()
        ' Only checkboxes named chkBD are handled. Each database first loses all privileges and is
        ' then regranted only when its box is checked and the user is active; otherwise it stays
        ' revoked.
        For Each check As CheckBox In gpbd.Controls
            'Valido el nombre de los check de bases de datos y ubicando los usuarios.
            If Strings.Left(check.Name, 5) = "chkBD" Then
                If check.Checked = True And ChkEst.Checked = True Then
                    'PARA USER  
                    UpdateRegistrosE("REVOKE ALL PRIVILEGES ON " & check.Text & ".* FROM '" & EscaparSql(TxtId.Text.Trim) & "'@'%';")
                    UpdateRegistrosE("REVOKE GRANT OPTION ON " & check.Text & ".* FROM '" & EscaparSql(TxtId.Text.Trim) & "'@'%';")
                    UpdateRegistrosE("GRANT SELECT, EXECUTE, SHOW VIEW, ALTER, ALTER ROUTINE, CREATE, CREATE ROUTINE, CREATE TEMPORARY TABLES, CREATE VIEW, DELETE, DROP, EVENT, INDEX, INSERT, REFERENCES, TRIGGER, UPDATE, LOCK TABLES ON " & check.Text & ".* TO '" & EscaparSql(TxtId.Text.Trim) & "'@'%';")
                    ' For each checked database the same menu-permission replacement from the
                    ' "Usuario" template runs again, so the result matches running it once.
                    UpdateRegistrosE("DELETE FROM tbl_controlaccess WHERE id_user IN('" & EscaparSql(TxtId.Text.Trim) & "');")
                    UpdateRegistrosE("INSERT IGNORE INTO tbl_controlaccess SELECT id,'" & EscaparSql(TxtId.Text.Trim) & "', Permiso FROM tbl_controlaccess WHERE id_user IN('Usuario')")
                Else
                    'Quitar accesos del usuario en esta base de datos
                    UpdateRegistrosE("REVOKE ALL PRIVILEGES ON " & check.Text & ".* FROM '" & EscaparSql(TxtId.Text.Trim) & "'@'%';")
                    UpdateRegistrosE("REVOKE GRANT OPTION ON " & check.Text & ".* FROM '" & EscaparSql(TxtId.Text.Trim) & "'@'%';")
                End If
            End If
        Next

        ' Compares the texts directly instead of the colours, so a non-empty matching pair sets
        ' the "%" password again here.
        If TxtRepass.Text.Trim.Length > 0 AndAlso TxtRepass.Text = TxtPass.Text Then
            UpdateRegistrosE("SET PASSWORD FOR '" & EscaparSql(TxtId.Text.Trim) & "'@'%' = PASSWORD('" & EscaparSql(TxtRepass.Text.Trim) & "');")
        End If
        UpdateRegistrosE("FLUSH PRIVILEGES;")

    End Sub
    Private Sub AccesosAdmin()
        ' Set when at least one database went through the revoke branch, which also happens for
        ' every database when the user is inactive.
        Dim qDrop As Boolean = False

        For Each check As CheckBox In gpbd.Controls
            'Valido el nombre de los check de bases de datos y ubicando los usuarios.
            If Strings.Left(check.Name, 5) = "chkBD" Then
                If check.Checked = True And ChkEst.Checked = True Then
                    'PARA ADMIN 
                    UpdateRegistrosE("REVOKE ALL PRIVILEGES ON " & check.Text & ".* FROM '" & EscaparSql(TxtId.Text.Trim) & "'@'%';")
                    UpdateRegistrosE("REVOKE GRANT OPTION ON " & check.Text & ".* FROM '" & EscaparSql(TxtId.Text.Trim) & "'@'%';")
                    ' Same privilege list as for users, plus WITH GRANT OPTION, and global RELOAD
                    ' on the next line.
                    UpdateRegistrosE("GRANT SELECT, EXECUTE, SHOW VIEW, ALTER, ALTER ROUTINE, CREATE, CREATE ROUTINE, CREATE TEMPORARY TABLES, CREATE VIEW, DELETE, DROP, EVENT, INDEX, INSERT, REFERENCES, TRIGGER, UPDATE, LOCK TABLES ON " & check.Text & ".* TO '" & EscaparSql(TxtId.Text.Trim) & "'@'%' WITH GRANT OPTION;")
                    UpdateRegistrosE("GRANT RELOAD ON *.* TO '" & EscaparSql(TxtId.Text.Trim) & "'@'%';")
                    UpdateRegistrosE("INSERT IGNORE INTO tbl_controlaccess SELECT id,'" & EscaparSql(TxtId.Text.Trim) & "', Permiso FROM tbl_controlaccess WHERE id_user IN('admin')")
                    ' Mirrors GuardarPermisosLocales: everything set to 1 and panAdmin set to 0.
                    UpdateRegistrosE("UPDATE tbl_controlaccess SET permiso=1 WHERE id_user IN('" & EscaparSql(TxtId.Text.Trim) & "');")
                    UpdateRegistrosE("UPDATE tbl_controlaccess SET permiso=0 WHERE id_user IN('" & EscaparSql(TxtId.Text.Trim) & "') AND ID='panAdmin';")
                Else
                    'Quitar accesos del usuario en esta base de datos
                    UpdateRegistrosE("REVOKE ALL PRIVILEGES ON " & check.Text & ".* FROM '" & EscaparSql(TxtId.Text.Trim) & "'@'%';")
                    UpdateRegistrosE("REVOKE GRANT OPTION ON " & check.Text & ".* FROM '" & EscaparSql(TxtId.Text.Trim) & "'@'%';")
                    ' Menu rows are removed only when no database remains checked or the user is
                    ' inactive.
                    If Not HayAlgunaBaseMarcada() Then UpdateRegistrosE("DELETE FROM tbl_controlaccess WHERE id_user IN('" & EscaparSql(TxtId.Text.Trim) & "');")

                    'eliminamos el usuario mysql.user siempre y cuando NO tenga permisos en NINGUNA base de datos
                    qDrop = True
                End If
            End If
        Next

        ' The account is dropped only if some database was revoked and none remains checked.
        ' Example: an inactive user sends every database to the revoke branch, so the account is
        ' dropped; with one database still checked, a matching password is applied instead.
        If qDrop AndAlso Not HayAlgunaBaseMarcada() Then
            UpdateRegistrosE("DROP USER '" & EscaparSql(TxtId.Text.Trim) & "'@'%';")
        ElseIf TxtRepass.Text.Trim.Length > 0 AndAlso TxtRepass.Text = TxtPass.Text Then
            UpdateRegistrosE("SET PASSWORD FOR '" & EscaparSql(TxtId.Text.Trim) & "'@'%' = PASSWORD('" & EscaparSql(TxtRepass.Text.Trim) & "');")
        End If

        UpdateRegistrosE("FLUSH PRIVILEGES;")
    End Sub

    Private Function HayAlgunaBaseMarcada() As Boolean
        ' An inactive user counts as having no database; otherwise any checked box in gpbd counts.
        If Not ChkEst.Checked Then Return False
        For Each check As CheckBox In gpbd.Controls
            If check.Checked Then Return True
        Next
        Return False
    End Function

    Private Sub Usuario_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        MyBase.Dispose()
    End Sub

    Private Sub CmdSalir_Click(sender As Object, e As EventArgs) Handles CmdSalir.Click
        Me.Close()
    End Sub

    ' CLONAR USUARIO. Crea un usuario nuevo copiando de uno existente (el
    ' "molde") sus empresas, permisos de menú, excepciones de permisos por
    ' módulo y series. La copia debe cambiar la contraseña en su primer ingreso.
    Private Sub CmdClonar_Click(sender As Object, e As EventArgs) Handles CmdClonar.Click
        ' The source is whichever id is in TxtId, and it must exist in the current company's
        ' tbl_usuarios.
        Dim origen As String = TxtId.Text.Trim.ToLower()
        If origen.Length = 0 OrElse Not VerificarRegistro(
            "select id from tbl_usuarios where id='" & EscaparSql(origen) & "'") Then
            MsgBox("Primero abre (editar) el usuario que quieres clonar.",
                   MsgBoxStyle.Exclamation, "Clonar usuario")
            Return
        End If
        ' Cloning creates a central identity, so it is offered only when the central login is
        ' active.
        If Not ModoCentral Then
            MsgBox("La clonación está disponible solo con el login centralizado.",
                   MsgBoxStyle.Exclamation, "Clonar usuario")
            Return
        End If
        ' The master user is turned away before the dialog opens.
        If origen = USUARIO_MAESTRO Then
            MsgBox($"El usuario maestro '{USUARIO_MAESTRO}' no se clona: " &
                   "entra a todo por ser quien es.", MsgBoxStyle.Exclamation, "Clonar usuario")
            Return
        End If

        Dim nuevoId As String = "", nuevoNom As String = "", clave As String = ""
        ' Cancelling the dialog leaves the database untouched.
        If Not PedirDatosClon(origen, nuevoId, nuevoNom, clave) Then Return

        Dim cloneadas As Integer = 0
        ' ClonarUsuario catches its own exceptions, so the cursor is always restored on the next
        ' line.
        Me.Cursor = Cursors.WaitCursor
        Dim resultado As Boolean = ClonarUsuario(origen, nuevoId, nuevoNom, clave, cloneadas)
        Me.Cursor = Cursors.Default
        ' On failure ClonarUsuario has already shown its own message, so only success is reported
        ' here.
        If resultado Then
            MsgBox($"Usuario '{nuevoId}' creado como copia de '{origen}'." & vbCrLf &
                   $"Empresas configuradas: {cloneadas}." & vbCrLf &
                   "En su primer ingreso se le pedirá cambiar la contraseña.",
                   MsgBoxStyle.Information, "Clonar usuario")
        End If
    End Sub

    ' Pide el nuevo usuario, su nombre y su clave inicial, validándolos en el
    ' momento para no llegar al clon y que falle por un nombre repetido.
    Private Function PedirDatosClon(origen As String, ByRef nuevoId As String,
                                    ByRef nuevoNom As String, ByRef clave As String) As Boolean
        ' Builds a modal dialog in code; Using disposes it and its controls after the values have
        ' been read back.
        Using f As New Form
            f.Text = "Clonar usuario — molde: " & origen
            f.FormBorderStyle = FormBorderStyle.FixedDialog
            f.StartPosition = FormStartPosition.CenterParent
            f.MaximizeBox = False : f.MinimizeBox = False
            f.ClientSize = New Size(372, 212)
            f.Font = New Font("Segoe UI", 9.0!)

            Dim lblId As New Label With {.Text = "Nuevo usuario:", .Location = New Point(16, 18), .AutoSize = True}
            ' Lower-case id and upper-case name match how ids and names are stored by the save and
            ' clone code.
            Dim txtNuevoId As New TextBox With {.Location = New Point(150, 15), .Size = New Size(200, 23),
                                                .CharacterCasing = CharacterCasing.Lower}
            Dim lblNom As New Label With {.Text = "Nombre:", .Location = New Point(16, 52), .AutoSize = True}
            Dim txtNom As New TextBox With {.Location = New Point(150, 49), .Size = New Size(200, 23),
                                            .CharacterCasing = CharacterCasing.Upper}
            Dim lblPass As New Label With {.Text = "Contraseña:", .Location = New Point(16, 86), .AutoSize = True}
            Dim txtClave As New TextBox With {.Location = New Point(150, 83), .Size = New Size(200, 23),
                                              .UseSystemPasswordChar = True}
            Dim lblPass2 As New Label With {.Text = "Repetir:", .Location = New Point(16, 120), .AutoSize = True}
            Dim txtClave2 As New TextBox With {.Location = New Point(150, 117), .Size = New Size(200, 23),
                                               .UseSystemPasswordChar = True}

            ' DialogResult OK closes the dialog after the click handler runs, unless the handler
            ' sets f.DialogResult back to None, which is how each failed check keeps it open.
            Dim btnOk As New Button With {.Text = "Clonar", .Location = New Point(160, 162), .Size = New Size(90, 32),
                                          .DialogResult = DialogResult.OK}
            Dim btnCancel As New Button With {.Text = "Cancelar", .Location = New Point(260, 162), .Size = New Size(90, 32),
                                              .DialogResult = DialogResult.Cancel}

            f.Controls.AddRange(New Control() {lblId, txtNuevoId, lblNom, txtNom, lblPass, txtClave, lblPass2, txtClave2, btnOk, btnCancel})
            f.AcceptButton = btnOk
            f.CancelButton = btnCancel

            ' The name is prefilled from the source user and can be edited.
            txtNom.Text = TxtNomb.Text.Trim.ToUpper()

            AddHandler btnOk.Click, Sub(s, ev)
                ' Checks run in order: empty id, same as source, already in this company, password
                ' too short, passwords different.
                Dim id As String = txtNuevoId.Text.Trim.ToLower()
                If id.Length = 0 Then
                    MsgBox("Escribe el nuevo usuario.", MsgBoxStyle.Exclamation) : f.DialogResult = DialogResult.None : Return
                End If
                If id = origen Then
                    MsgBox("El nuevo usuario debe ser distinto del origen.", MsgBoxStyle.Exclamation) : f.DialogResult = DialogResult.None : Return
                End If
                ' Checks only the current company's tbl_usuarios; ClonarUsuario separately refuses
                ' ids that already have a central identity.
                If VerificarRegistro("select id from tbl_usuarios where id='" & EscaparSql(id) & "'") Then
                    MsgBox("Ya existe un usuario con ese nombre de usuario en esta empresa.",
                           MsgBoxStyle.Exclamation) : f.DialogResult = DialogResult.None : Return
                End If
                ' The length is counted on the text as typed, and the password is later used
                ' without trimming.
                If txtClave.Text.Length < 4 Then
                    MsgBox("La contraseña debe tener al menos 4 caracteres.",
                           MsgBoxStyle.Exclamation) : f.DialogResult = DialogResult.None : Return
                End If
                If txtClave.Text <> txtClave2.Text Then
                    MsgBox("Las contraseñas no coinciden.", MsgBoxStyle.Exclamation) : f.DialogResult = DialogResult.None
                End If
            End Sub

            ' Values are read only after OK, once the handler has let the dialog close.
            If f.ShowDialog(Me) <> DialogResult.OK Then Return False
            nuevoId = txtNuevoId.Text.Trim.ToLower()
            nuevoNom = txtNom.Text.Trim.ToUpper()
            clave = txtClave.Text
            Return True
        End Using
    End Function

    ' Valida el nombre de BD antes de interpolarlo en identificadores SQL.
    Private Function BdValida(bd As String) As Boolean
        ' Accepts letters, digits and underscore, at least one character. Example: "emp_01"
        ' passes, while "emp-01" and "" fail. Companies whose database name fails are skipped and
        ' not counted.
        Return bd IsNot Nothing AndAlso System.Text.RegularExpressions.Regex.IsMatch(bd, "^[A-Za-z0-9_]+$")
    End Function

    ' Copia el acceso del molde al nuevo usuario. Devuelve True si se creó la
    ' identidad; cuántas empresas se lograron configurar va por parámetro.
    Private Function ClonarUsuario(origen As String, destino As String, nombre As String,
                                   clave As String, ByRef empresasConfig As Integer) As Boolean
        origen = origen.Trim.ToLower()
        destino = destino.Trim.ToLower()
        empresasConfig = 0
        Dim quien As String = _usuarioLogueado
        ' The new identity's admin flag comes from the form's admin box, not from the source's
        ' identity.
        Dim rolNuevo As Integer = If(chkadmin.Checked, 1, 0)

        Try
            Using cn As New MySql.Data.MySqlClient.MySqlConnection(LoginCentral.CadenaSociedades())
                cn.Open()

                ' Si el nombre de usuario ya tiene identidad propia, no se toca.
                Dim globalExistente As Integer = 0
                ' Same lookup as GuardarAccesoCentral: an identity reached through any access row
                ' for the new id blocks the clone.
                Using cmd As New MySql.Data.MySqlClient.MySqlCommand(
                    "SELECT g.id FROM tbl_usuarios_globales g " &
                    "  JOIN tbl_accesos a ON a.id_usuario_global = g.id " &
                    " WHERE a.id_usuario_local COLLATE utf8mb4_general_ci " &
                    "     = @ul COLLATE utf8mb4_general_ci ORDER BY g.id LIMIT 1", cn)
                    cmd.Parameters.AddWithValue("@ul", destino)
                    globalExistente = CInt(Val(cmd.ExecuteScalar()))
                End Using
                If globalExistente > 0 Then
                    MsgBox($"Ya existe una identidad de login con el usuario '{destino}'. " &
                           "Elige otro.", MsgBoxStyle.Exclamation, "Clonar usuario")
                    Return False
                End If

                ' La identidad nueva nace obligada a cambiar la clave en el
                ' primer ingreso.
                Dim idGlobal As Integer
                ' The identity is created before any company is configured and is not removed if
                ' later steps fail; success is reported even when no company gets configured.
                Using cmd As New MySql.Data.MySqlClient.MySqlCommand(
                    "INSERT INTO tbl_usuarios_globales " &
                    "       (email, nombre, password_hash, is_admin, estado, fecha_creacion, debe_cambiar_password) " &
                    "VALUES (@mail, @nom, SHA2(@clave,256), @adm, 1, NOW(), 1)", cn)
                    cmd.Parameters.AddWithValue("@mail", $"local:{RucEmpresa()}:{destino}")
                    cmd.Parameters.AddWithValue("@nom", nombre)
                    cmd.Parameters.AddWithValue("@clave", clave)
                    cmd.Parameters.AddWithValue("@adm", rolNuevo)
                    cmd.ExecuteNonQuery()
                    idGlobal = CInt(cmd.LastInsertedId)
                End Using

                ' Empresas activas a las que accede el molde.
                Dim empresas As New List(Of String())
                ' Reads the source's active access rows in active companies that have a database
                ' name; a NULL canal becomes "AMBOS".
                Using cmd As New MySql.Data.MySqlClient.MySqlCommand(
                    "SELECT a.id_empresa, e.BDNom, a.canal FROM tbl_accesos a " &
                    "  JOIN tbl_empresas e ON e.id = a.id_empresa " &
                    " WHERE a.id_usuario_local COLLATE utf8mb4_general_ci " &
                    "     = @ul COLLATE utf8mb4_general_ci " &
                    "   AND a.estado = 1 AND e.estado = 1 AND IFNULL(e.BDNom,'') <> ''", cn)
                    cmd.Parameters.AddWithValue("@ul", origen)
                    Using rd As MySql.Data.MySqlClient.MySqlDataReader = cmd.ExecuteReader()
                        Do While rd.Read()
                            empresas.Add({rd(0).ToString(), rd(1).ToString(),
                                If(IsDBNull(rd(2)), "AMBOS", rd(2).ToString())})
                        Loop
                    End Using
                End Using

                For Each e As String() In empresas
                    Dim idEmpresa As String = e(0), bd As String = e(1), canal As String = e(2)
                    If Not BdValida(bd) Then Continue For
                    ' Per company, in order: copy the tbl_usuarios row with the new name, estado 1
                    ' and pin NULL; add an access row for the new identity with the source's
                    ' canal; then replace menu permissions, module exceptions and terminal
                    ' assignments with the source's. If the source has no tbl_usuarios row in that
                    ' company, the first insert adds nothing but the other steps still run.
                    Try
                        ' Persona en la empresa, con los datos y el rol del molde.
                        Using cmd As New MySql.Data.MySqlClient.MySqlCommand(
                            $"INSERT INTO `{bd}`.tbl_usuarios " &
                            "       (id, Nombres, Direccion, Rol, Imagen, Pos, Sistema, Vendedor, Estado, pin) " &
                            "SELECT @d, @nom, Direccion, Rol, Imagen, Pos, Sistema, Vendedor, 1, NULL " &
                            $"  FROM `{bd}`.tbl_usuarios WHERE id = @o " &
                            "ON DUPLICATE KEY UPDATE Nombres=VALUES(Nombres), Rol=VALUES(Rol), Pos=VALUES(Pos), " &
                            "       Sistema=VALUES(Sistema), Vendedor=VALUES(Vendedor), Estado=VALUES(Estado)", cn)
                            cmd.Parameters.AddWithValue("@d", destino)
                            cmd.Parameters.AddWithValue("@nom", nombre)
                            cmd.Parameters.AddWithValue("@o", origen)
                            ' On a duplicate id the existing row takes the source's role, position
                            ' and flags, while its address and image are kept.
                            cmd.ExecuteNonQuery()
                        End Using
                        ' Acceso a la empresa apuntando a la identidad nueva.
                        Using cmd As New MySql.Data.MySqlClient.MySqlCommand(
                            "INSERT INTO tbl_accesos " &
                            "       (id, id_usuario, id_usuario_global, id_empresa, id_usuario_local, canal, estado, fecha_creacion) " &
                            "VALUES ('', '', @gid, @emp, @d, @canal, 1, NOW()) " &
                            "ON DUPLICATE KEY UPDATE estado = 1", cn)
                            cmd.Parameters.AddWithValue("@gid", idGlobal)
                            cmd.Parameters.AddWithValue("@emp", idEmpresa)
                            cmd.Parameters.AddWithValue("@d", destino)
                            cmd.Parameters.AddWithValue("@canal", canal)
                            ' Keeps the source's canal; on a duplicate key only estado is set back
                            ' to 1.
                            cmd.ExecuteNonQuery()
                        End Using
                        ' Permisos de menú (tbl_controlaccess) tal cual.
                        Using cmd As New MySql.Data.MySqlClient.MySqlCommand(
                            $"DELETE FROM `{bd}`.tbl_controlaccess WHERE id_user = @d", cn)
                            cmd.Parameters.AddWithValue("@d", destino)
                            cmd.ExecuteNonQuery()
                        End Using
                        ' Each copy deletes before inserting, so running the clone again replaces
                        ' the data rather than merging it.
                        Using cmd As New MySql.Data.MySqlClient.MySqlCommand(
                            $"INSERT IGNORE INTO `{bd}`.tbl_controlaccess (id, id_user, Permiso) " &
                            $"SELECT id, @d, Permiso FROM `{bd}`.tbl_controlaccess WHERE id_user = @o", cn)
                            cmd.Parameters.AddWithValue("@d", destino)
                            cmd.Parameters.AddWithValue("@o", origen)
                            cmd.ExecuteNonQuery()
                        End Using
                        ' Excepciones de permisos por módulo, tal cual.
                        Using cmd As New MySql.Data.MySqlClient.MySqlCommand(
                            $"DELETE FROM `{bd}`.tbl_permisos_modulo WHERE id_usuario = @d", cn)
                            cmd.Parameters.AddWithValue("@d", destino)
                            cmd.ExecuteNonQuery()
                        End Using
                        ' Exceptions are copied with their flags and nivel, while the dates become
                        ' NOW() and the assigner becomes the logged-in user.
                        Using cmd As New MySql.Data.MySqlClient.MySqlCommand(
                            $"INSERT INTO `{bd}`.tbl_permisos_modulo " &
                            "       (id_usuario, modulo, nivel, fecha_asignacion, usuario_asignacion, fecha_modificacion, " &
                            "        puede_ver, puede_insertar, puede_editar, puede_eliminar) " &
                            "SELECT @d, modulo, nivel, NOW(), @quien, NOW(), puede_ver, puede_insertar, puede_editar, puede_eliminar " &
                            $"  FROM `{bd}`.tbl_permisos_modulo WHERE id_usuario = @o", cn)
                            cmd.Parameters.AddWithValue("@d", destino)
                            cmd.Parameters.AddWithValue("@o", origen)
                            cmd.Parameters.AddWithValue("@quien", quien)
                            cmd.ExecuteNonQuery()
                        End Using
                        ' Puntos de venta (tbl_usuterminal), también tal cual.
                        Using cmd As New MySql.Data.MySqlClient.MySqlCommand(
                            $"DELETE FROM `{bd}`.tbl_usuterminal WHERE id_usuario = @d", cn)
                            cmd.Parameters.AddWithValue("@d", destino)
                            cmd.ExecuteNonQuery()
                        End Using
                        Using cmd As New MySql.Data.MySqlClient.MySqlCommand(
                            $"INSERT IGNORE INTO `{bd}`.tbl_usuterminal (id_usuario, tipdoc, id_terminal) " &
                            $"SELECT @d, tipdoc, id_terminal FROM `{bd}`.tbl_usuterminal WHERE id_usuario = @o", cn)
                            cmd.Parameters.AddWithValue("@d", destino)
                            cmd.Parameters.AddWithValue("@o", origen)
                            cmd.ExecuteNonQuery()
                        End Using
                        ' Counted only when every statement for that company succeeded. Without a
                        ' transaction, a failing step leaves the earlier steps for that company
                        ' applied.
                        empresasConfig += 1
                    Catch ex As Exception
                        ' Una empresa mal armada no tumba las demás.
                        EventLogHelper.LogError("Usuario.ClonarUsuario (empresa)", ex, $"bd={bd} destino={destino}")
                    End Try
                Next
            End Using
            ' True once the identity exists, whatever the company count.
            Return True
        Catch ex As Exception
            EventLogHelper.LogError("Usuario.ClonarUsuario", ex, $"origen={origen} destino={destino}")
            MsgBox("No se pudo clonar el usuario: " & ex.Message, MsgBoxStyle.Critical, "Clonar usuario")
            Return False
        End Try
    End Function

    Private Sub CargaTablas()
        ' Disposing a control removes it from its parent, so the first item keeps changing until
        ' the collection is empty.
        Do While gpbd.Controls.Count > 0
            gpbd.Controls(0).Dispose()
        Loop
        gpbd.Controls.Clear()

        If ModoCentral Then
            ' En modo centralizado los checkboxes son por ID de empresa
            ' (tbl_empresas.id). Se cargan solo las empresas activas y con
            ' BDNom válida; el usuario elegirá a cuáles se les da acceso.
            gpbd.Text = "Empresas a las que tendrá acceso"
            Try
                ' Boxes start at y = 20 and are spaced 22 pixels apart.
                Dim y As Integer = 20
                Using cn As New MySql.Data.MySqlClient.MySqlConnection(LoginCentral.CadenaSociedades())
                    cn.Open()
                    Using cmd As New MySql.Data.MySqlClient.MySqlCommand(
                        "SELECT id, Nombre, BDNom FROM tbl_empresas " &
                        " WHERE estado = 1 AND IFNULL(BDNom,'') <> '' ORDER BY Nombre", cn)
                        Using rd As MySql.Data.MySqlClient.MySqlDataReader = cmd.ExecuteReader()
                            Dim i As Integer = 0
                            Do While rd.Read()
                                ' The name is PREFIJO_EMPRESA plus a running index, and Tag
                                ' carries "id|BDNom", the format GuardarAccesoCentral and
                                ' MarcarEmpresasConAcceso split on "|".
                                Dim chEmp As New CheckBox With {
                                    .Name = PREFIJO_EMPRESA & i,
                                    .TabIndex = i,
                                    .Location = New Point(16, y),
                                    .Size = New Size(320, 19),
                                    .Text = rd("Nombre").ToString(),
                                    .Tag = rd("id").ToString() & "|" & rd("BDNom").ToString()
                                }
                                gpbd.Controls.Add(chEmp)
                                y += 22 : i += 1
                            Loop
                        End Using
                    End Using
                End Using
            Catch ex As Exception
                EventLogHelper.LogError("Usuario.CargaTablas (empresas)", ex, Nothing)
            End Try
            ' Applied after the boxes exist, so the group can be disabled and relabelled for the
            ' master user.
            AplicarReglaUsuarioMaestro()
            Return
        End If

        'Modo legacy: una BD real por checkbox.
        gpbd.Text = "Bases de datos de trabajo"
        Dim ds As DataSet = New DataSet
        ' Legacy mode lists the databases matching the LIKE pattern. Every box starts checked, and
        ' chkadmin_CheckedChanged can later set them all to the admin box's state.
        ds = CargaDS("show databases like '%ralralio%'")
        If ds.Tables(0).Rows.Count > 0 Then
            Dim y As Integer = 20
            For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                Dim chkBd As New CheckBox
                chkBd.Name = "chkBD" & i
                chkBd.TabIndex = i
                chkBd.Location = New Point(16, y)
                chkBd.Size = New Size(225, 17)
                chkBd.Text = ds.Tables(0).Rows(i).Item(0).ToString
                gpbd.Controls.Add(chkBd)
                chkBd.Checked = True
                ' Legacy boxes use a 20-pixel spacing.
                y = y + 20
            Next
        End If
        ds.Dispose()
    End Sub

    ' admin entra a todas las empresas por definición: la lista de empresas
    ' queda deshabilitada para él.
    Private Sub AplicarReglaUsuarioMaestro()
        If Not ModoCentral Then Return
        Dim esAdmin As Boolean = EsUsuarioMaestro
        ' A disabled group keeps its checks but cannot be edited; GuardarAccesoCentral also skips
        ' the company loop for this user.
        gpbd.Enabled = Not esAdmin
        gpbd.Text = If(esAdmin,
                       "Empresas — admin entra a todas sin necesidad de asignación",
                       "Empresas a las que tendrá acceso")
    End Sub

    ' Marca, entre los checkboxes de empresa de la pestaña 2, los que
    ' cruzan con los accesos que el usuario local ya tiene en tbl_accesos.
    ' Además fija _empresasSincronizadas.
    Private Sub MarcarEmpresasConAcceso(usuarioLocal As String)
        ' Legacy database boxes are never marked from tbl_accesos.
        If Not ModoCentral Then Return
        If usuarioLocal Is Nothing OrElse usuarioLocal.Trim.Length = 0 Then Return

        Try
            ' Includes access rows in any estado; only the company id is compared.
            Dim idsOk As New HashSet(Of String)
            Using cn As New MySql.Data.MySqlClient.MySqlConnection(LoginCentral.CadenaSociedades())
                cn.Open()
                Using cmd As New MySql.Data.MySqlClient.MySqlCommand(
                    "SELECT id_empresa FROM tbl_accesos " &
                    " WHERE id_usuario_local COLLATE utf8mb4_general_ci " &
                    "     = @ul COLLATE utf8mb4_general_ci", cn)
                    cmd.Parameters.AddWithValue("@ul", usuarioLocal)
                    Using rd As MySql.Data.MySqlClient.MySqlDataReader = cmd.ExecuteReader()
                        Do While rd.Read()
                            idsOk.Add(rd(0).ToString())
                        Loop
                    End Using
                End Using
            End Using
            Dim nMarcas As Integer = 0
            For Each ctrl As Control In gpbd.Controls
                Dim ck As CheckBox = TryCast(ctrl, CheckBox)
                If ck Is Nothing OrElse Not ck.Name.StartsWith(PREFIJO_EMPRESA) Then Continue For
                ' The id is the part before "|" in the Tag; a box without a Tag compares as "".
                Dim idEmp As String = If(ck.Tag, "").ToString().Split("|"c)(0)
                ck.Checked = idsOk.Contains(idEmp)
                nMarcas += 1
            Next
            ' True only when the query succeeded and at least one company box exists; otherwise
            ' unchecked boxes are never treated as revocations.
            _empresasSincronizadas = (nMarcas > 0)
        Catch ex As Exception
            EventLogHelper.LogError("Usuario.MarcarEmpresasConAcceso", ex, Nothing)
            _empresasSincronizadas = False
        End Try
    End Sub

    Private Sub Usuario_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' Cuando edita un usuario, marcar las empresas donde ya tiene acceso.
        Try
            ' An empty id means a new user, so there is nothing to mark.
            Dim usuarioLocal = TxtId.Text.Trim.ToLower()
            If usuarioLocal.Length = 0 Then Return
            MarcarEmpresasConAcceso(usuarioLocal)
        Catch ex As Exception
            EventLogHelper.LogError("Usuario_Shown", ex, Nothing)
        End Try
    End Sub

    Public Sub Cargar(ByVal ID As String)
        ' Busca en la tabla de Usuarios el registro
        Dim ds As DataSet = New DataSet
        ' Reads by exact id from the current company database. Columns are read by position (0 id,
        ' 1 name, 2 address, 3 role, 4 image, 8 state), so they depend on tbl_usuarios column
        ' order.
        ds = CargaDS("select * from tbl_usuarios where id='" + EscaparSql(ID) + "'")
        ' Si lo encuentra lo carga en el formulario
        If ds.Tables(0).Rows.Count() = 1 Then
            With ds.Tables(0).Rows(0)
                TxtId.Text = .Item(0).ToString
                ' The id is locked once loaded, because every save keys on it.
                TxtId.Enabled = False
                TxtNomb.Text = .Item(1).ToString
                TxtDir.Text = .Item(2).ToString
                ' The role text "Administrador" checks the box. In legacy mode, a change of state
                ' fires chkadmin_CheckedChanged, which sets every database box to the same state.
                chkadmin.Checked = If(.Item(3).ToString = "Administrador", 1, 0)
                Try
                    pic_foto.Image = Bytes_Imagen(.Item(4))
                Catch
                    pic_foto.Image = Nothing
                End Try
                ' A NULL state reads as inactive; any other value is converted to Boolean.
                ChkEst.Checked = If(IsDBNull(.Item(8)) OrElse .Item(8) Is Nothing, False, .Item(8))

                ' Needs the boxes CargaTablas has just rebuilt; it also sets
                ' _empresasSincronizadas, which later decides whether unchecked companies are
                ' revoked.
                MarcarEmpresasConAcceso(ID.Trim.ToLower())
                ' Permisos del sistema del usuario, en la empresa en que está.
                CargarPermisosDelUsuario(ID.Trim)
                ' Focus goes to the password box, since the other fields are already filled.
                TxtPass.Focus()
            End With
        End If
    End Sub
    'Repass
    Private Sub TxtRepass_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TxtRepass.TextChanged
        ' Both boxes re-validate on every keystroke in either one.
        ValidaPass()
    End Sub
    'Valida las pass
    Private Sub ValidaPass()
        'Valida Pass primer ingreso
        If TxtRepass.Text = TxtPass.Text Then
            ' Both boxes get the same colour, and GreenYellow is what GuardarAccesoCentral and
            ' GuardarAccesoLegacy read as "passwords match"; two empty boxes also match.
            TxtRepass.BackColor = Color.GreenYellow
            TxtPass.BackColor = Color.GreenYellow
        Else
            TxtRepass.BackColor = Color.Red
            TxtPass.BackColor = Color.Red
        End If
    End Sub
    'Check To Admin, evento
    Private Sub chkadmin_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkadmin.CheckedChanged
        ' En modo centralizado las empresas se marcan aparte.
        If ModoCentral Then Return
        ' Todos los CheckBox deben estar marcados
        For Each check As CheckBox In gpbd.Controls
            ' In legacy mode, checking admin checks every database box and unchecking clears them
            ' all.
            check.Checked = chkadmin.Checked
        Next
    End Sub

    Private Sub CmdExaminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdExaminar.Click
        Using openFileDialog1 = New OpenFileDialog
            With openFileDialog1
                .CheckFileExists = True
                .ShowReadOnly = False
                ' FilterIndex 2 preselects the image filter; ImageLocation then loads the picture
                ' from the chosen file.
                .Filter = "All Files|*.*|Bitmap Files (*)|*.bmp;*.gif;*.jpg;*.png"
                .FilterIndex = 2
                If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    pic_foto.ImageLocation = .FileName
                End If
            End With
        End Using
    End Sub

    Private Sub TxtPass_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TxtPass.TextChanged
        ValidaPass()
    End Sub

    Private Sub TxtId_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TxtId.TextChanged
        ' Below three characters nothing is looked up. From the third character on, every change
        ' queries existence and reloads series, checkboxes and the user record.
        If TxtId.Text.Trim.Length < 3 Then
            LblAut.BackColor = Color.Transparent
        Else
            ' Verde si el usuario ya existe: en modo centralizado por su
            ' identidad de login; en modo legacy por el user del MySQL.
            If ModoCentral Then
                ' Green means an access row already exists for this id; red covers both "new" and
                ' a failed query.
                LblAut.BackColor = If(TieneIdentidadCentral(TxtId.Text.Trim.ToLower()),
                                      Color.Green, Color.Red)
            ElseIf VerificarRegistro("select user from mysql.user where user='" &
                   EscaparSql(TxtId.Text) & "' and host='%'") Then
                LblAut.BackColor = Color.Green
            Else
                LblAut.BackColor = Color.Red
            End If

            ' Cargar las series asignadas al usuario, sus empresas y sus datos.
            CargarSeriesDelUsuario(TxtId.Text.Trim)
            ' Rebuilds the boxes before Cargar, so MarcarEmpresasConAcceso marks the new set.
            CargaTablas()
            ' Cargar fills the form only when exactly one row matches, and then disables TxtId.
            Cargar(TxtId.Text)
        End If
    End Sub

    ' ¿El usuario ya tiene una identidad real en el login centralizado?
    Private Function TieneIdentidadCentral(usuarioLocal As String) As Boolean
        ' Counts access rows for the local id case-insensitively; any error counts as "no
        ' identity".
        Try
            Using cn As New MySql.Data.MySqlClient.MySqlConnection(LoginCentral.CadenaSociedades())
                cn.Open()
                Using cmd As New MySql.Data.MySqlClient.MySqlCommand(
                    "SELECT COUNT(*) FROM tbl_accesos " &
                    " WHERE id_usuario_local COLLATE utf8mb4_general_ci " &
                    "     = @ul COLLATE utf8mb4_general_ci", cn)
                    cmd.Parameters.AddWithValue("@ul", usuarioLocal)
                    Return CInt(Val(cmd.ExecuteScalar())) > 0
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

End Class
