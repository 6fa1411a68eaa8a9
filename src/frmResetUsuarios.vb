Imports MySql.Data.MySqlClient

''' <summary>
''' Panel para ver y "desbloquear" accesos de usuarios que no pueden entrar.
'''
''' Muestra todos los usuarios del login centralizado y, por cada empresa, su
''' padrón tbl_usuarios, con el estado que indica exactamente por qué
''' una persona no puede ingresar:
'''   - sin acceso al sistema, sin empresa, inactivo, bloqueado, canal WEB, etc.
'''
''' Acciones (sobre los seleccionados):
'''   - Dar acceso: crea la identidad global si no la hay, crea el acceso a la
'''     empresa actual y le asigna una contraseña inicial.
'''   - Agregar empresa: para quien ya tiene identidad, le da acceso a OTRA
'''     empresa reutilizando su misma contraseña.
'''   - Quitar acceso: le quita el acceso a la empresa actual (no borra a la persona).
'''   - Restablecer clave / Desbloquear / Exigir cambio / (Des)activar.
'''   - Unificar duplicados: cuando una misma persona tiene varias identidades sueltas,
'''     las fusiona en una sola.
''' </summary>
Public Class frmResetUsuarios

    ' Marcador del combo para "todas las empresas"
    Private Const TODAS As String = "— Todas las empresas —"
    ''' <summary>
    ''' Shown as the company name of a global identity that has no row in tbl_accesos; Cargar picks
    ''' it when TieneAcceso is False, so an empty IdEmpresa never reaches the grid as a bare blank.
    ''' </summary>
    Private Const SIN_EMPRESA As String = "(sin empresa)"

    ''' <summary>Una fila del listado. Modelo plano -> permite ordenar y filtrar.</summary>
    Private Class Registro
        ''' <summary>
        ''' Empty for a global identity with no access row, because the load query maps a missing
        ''' a.id_empresa to ''; otherwise it holds tbl_empresas.id, which is also what CrearGlobal
        ''' and CrearAcceso receive as the company key.
        ''' </summary>
        Public Property IdEmpresa As String = ""
        Public Property NombreEmpresa As String = ""
        ''' <summary>
        ''' Set to True only in Cargar step 2, when the company's own tbl_usuarios was read and
        ''' contained this usuario_local; rows added in step 3 keep False.
        ''' </summary>
        Public Property ExisteEnEmpresa As Boolean   ' tiene fila en la tbl_usuarios de la empresa
        Public Property UsuarioLocal As String = ""
        Public Property NombreLocal As String = ""
        Public Property Rol As String = ""
        Public Property ActivoEmpresa As Boolean

        ''' <summary>
        ''' Zero means the row came only from a company's tbl_usuarios with no matching access row;
        ''' every action that works on identities filters on IdGlobal &gt; 0 for that reason.
        ''' </summary>
        Public Property IdGlobal As Integer
        Public Property Email As String = ""
        Public Property NombreGlobal As String = ""
        Public Property GlobalActivo As Boolean
        Public Property TieneHash As Boolean
        Public Property Bloqueado As Boolean
        Public Property DebeCambiar As Boolean
        Public Property UltimoAcceso As Date?
        Public Property Canal As String = ""
        ''' <summary>
        ''' Read from tbl_accesos.estado, with a missing access row read as 0; this is separate from
        ''' GlobalActivo, which is tbl_usuarios_globales.estado.
        ''' </summary>
        Public Property AccesoActivo As Boolean

        Public Property TieneAcceso As Boolean   ' hay fila en tbl_accesos para esta empresa

        Public ReadOnly Property Nombre As String
            Get
                ' The company's own name wins; the global name only shows when the row was never
                ' matched against a padrón, for example a global identity with no access at all.
                Return If(NombreLocal <> "", NombreLocal, NombreGlobal)
            End Get
        End Property

        ''' <summary>Por qué puede o no puede entrar.</summary>
        Public ReadOnly Property Diagnostico As String
            Get
                ' The checks run in a fixed order and the first failing one is the answer, so a
                ' row with no access and an active lockout reads "sin acceso al sistema", not
                ' "bloqueado por intentos"; Pintar compares against the exact text "puede entrar",
                ' so that literal must stay in sync.
                If Not TieneAcceso Then Return "sin acceso al sistema"
                If Not ExisteEnEmpresa Then Return "acceso sin usuario en la empresa"
                If IdGlobal = 0 Then Return "acceso sin identidad global"
                If Not ActivoEmpresa Then Return "inactivo en la empresa"
                If Not GlobalActivo Then Return "identidad desactivada"
                If Not AccesoActivo Then Return "acceso desactivado"
                If Canal.ToUpper() = "WEB" Then Return "solo canal WEB"
                If Bloqueado Then Return "bloqueado por intentos"
                If Not TieneHash Then Return "sin contraseña"
                Return "puede entrar"
            End Get
        End Property
    End Class

    '================== Datos ==================
    Private _registros As New List(Of Registro)
    ''' <summary>
    ''' Rows here are in the same order as the combo items after TODAS; EmpresaFiltro relies on that
    ''' one-position offset.
    ''' </summary>
    Private _empresas As DataTable
    ''' <summary>
    ''' Raised while CargarEmpresas refills the combo, so the SelectedIndexChanged handler does not
    ''' start a database load halfway through.
    ''' </summary>
    Private _cargando As Boolean = False

    ''' <summary>
    ''' The whole interface is built in code, and the controls exist before Load runs; the Load
    ''' handler then checks permissions and fills the data.
    ''' </summary>
    Public Sub New()
        Me.Text = "Accesos de usuarios"
        Me.Size = New Size(1250, 640)

        ConstruirInterfaz()
    End Sub

    ''' <summary>
    ''' Builds the toolbar, the grid and the footer; the grid columns added here must stay in the
    ''' same order as the SubItems that Pintar adds.
    ''' </summary>
    Private Sub ConstruirInterfaz()
        _tool = New ToolStrip With {.GripStyle = ToolStripGripStyle.Hidden, .Padding = New Padding(4, 2, 4, 2)}

        _cboEmpresa = New ToolStripComboBox With {.AutoSize = False, .Size = New Size(230, 23), .DropDownStyle = ComboBoxStyle.DropDownList}
        _txtFiltro = New ToolStripTextBox With {.AutoSize = False, .Size = New Size(180, 23), .BorderStyle = BorderStyle.FixedSingle,
            .ToolTipText = "Filtrar por usuario, nombre, correo o diagnóstico"}
        _chkSoloProblemas = New ToolStripButton("Solo los que no pueden entrar") With {.DisplayStyle = ToolStripItemDisplayStyle.Text, .CheckOnClick = True}
        _btnRefrescar = New ToolStripButton("↻ Refrescar") With {.DisplayStyle = ToolStripItemDisplayStyle.Text}
        _btnCrearAcceso = New ToolStripButton("➕ Dar acceso") With {.DisplayStyle = ToolStripItemDisplayStyle.Text,
            .ToolTipText = "Crea la identidad en sociedades y el acceso a esta empresa"}
        _btnAgregarEmpresa = New ToolStripButton("🏢 Agregar empresa") With {.DisplayStyle = ToolStripItemDisplayStyle.Text,
            .ToolTipText = "Da a esta persona acceso a otra empresa, con su misma contraseña"}
        _btnQuitarAcceso = New ToolStripButton("✖ Quitar acceso") With {.DisplayStyle = ToolStripItemDisplayStyle.Text,
            .ToolTipText = "Le quita el acceso a esta empresa (no borra al usuario)"}
        _btnReset = New ToolStripButton("🔑 Restablecer contraseña") With {.DisplayStyle = ToolStripItemDisplayStyle.Text}
        _btnDesbloquear = New ToolStripButton("🔓 Desbloquear") With {.DisplayStyle = ToolStripItemDisplayStyle.Text, .Overflow = ToolStripItemOverflow.Never}
        _btnExigirCambio = New ToolStripButton("⚠ Exigir cambio") With {.DisplayStyle = ToolStripItemDisplayStyle.Text}
        _btnActivar = New ToolStripButton("Activar / Desactivar") With {.DisplayStyle = ToolStripItemDisplayStyle.Text}
        _btnUnificar = New ToolStripButton("🔗 Unificar duplicados") With {.DisplayStyle = ToolStripItemDisplayStyle.Text,
            .Alignment = ToolStripItemAlignment.Right,
            .ToolTipText = "Fusiona en una sola identidad a quien tenga varias"}
        _btnQuitarHuerfanos = New ToolStripButton("🧹 Quitar huérfanos") With {.DisplayStyle = ToolStripItemDisplayStyle.Text,
            .Alignment = ToolStripItemAlignment.Right, .ForeColor = Color.FromArgb(150, 40, 40),
            .ToolTipText = "Elimina identidades que no tienen acceso a NINGUNA empresa (no pueden entrar)"}

        ' The two identity-wide cleanup buttons are right-aligned through their Alignment
        ' property, so they sit apart from the per-row actions even though they come last in this
        ' array.
        _tool.Items.AddRange(New ToolStripItem() {
            New ToolStripLabel("Empresa:"), _cboEmpresa, _btnRefrescar, New ToolStripSeparator(),
            _btnCrearAcceso, _btnAgregarEmpresa, _btnQuitarAcceso, New ToolStripSeparator(),
            _btnReset, _btnDesbloquear, _btnExigirCambio, _btnActivar, New ToolStripSeparator(),
            New ToolStripLabel("Buscar:"), _txtFiltro, _chkSoloProblemas, _btnUnificar, _btnQuitarHuerfanos})

        ' MultiSelect is on because Seleccion and the bulk actions work on every selected row;
        ' HideSelection off keeps the selection visible while a message box has focus.
        _lista = New ListView With {.View = View.Details, .FullRowSelect = True, .GridLines = True,
            .MultiSelect = True, .HideSelection = False, .Dock = DockStyle.Fill,
            .Font = New Font("Segoe UI", 9)}
        _lista.Columns.Add("Empresa", 155)
        _lista.Columns.Add("Usuario", 105)
        _lista.Columns.Add("Nombre", 215)
        _lista.Columns.Add("Rol", 100)
        _lista.Columns.Add("En la empresa", 95)
        _lista.Columns.Add("Correo (login)", 195)
        _lista.Columns.Add("Canal", 65)
        _lista.Columns.Add("Contraseña", 105)
        _lista.Columns.Add("Último acceso", 105)
        _lista.Columns.Add("Diagnóstico", 200)

        ' Its text is rewritten on every Pintar call with the shown/total/blocked counts.
        _lblPie = New Label With {.Dock = DockStyle.Bottom, .Height = 26, .TextAlign = ContentAlignment.MiddleLeft,
            .Padding = New Padding(8, 0, 0, 0), .BackColor = Color.FromArgb(245, 247, 250)}

        ' Docking is laid out from the last added control back to the first, so the toolbar and
        ' footer take their edges first and the Fill grid gets the space that is left.
        Controls.Add(_lista)
        Controls.Add(_lblPie)
        Controls.Add(_tool)
    End Sub

    ' -----------------------------------------------------------------------
    ' Carga
    ' -----------------------------------------------------------------------
    Private Sub frmResetUsuarios_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Managers only; the rest of Load is skipped so no company or user data is queried for
        ' anyone else.
        If Not Edocument.AcesoGerente() Then
            MessageBox.Show(Me, "No tiene permiso para administrar los accesos de usuarios.",
                            "Control de acceso", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' Close is posted with BeginInvoke so it runs after the Load handler has returned, not
            ' while the form is still being loaded.
            Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close))
            Return
        End If
        ' The company list has to come first: Cargar returns immediately while _empresas is
        ' Nothing, and EmpresaFiltro maps combo positions onto its rows.
        CargarEmpresas()
        Cargar()
    End Sub

    ''' <summary>
    ''' Only active companies with a database name are listed, because Cargar needs BDNom to query
    ''' each company's own tbl_usuarios.
    ''' </summary>
    Private Sub CargarEmpresas()
        Try
            _cargando = True
            _empresas = New DataTable
            Using c As New MySqlConnection(LoginCentral.CadenaSociedades())
                c.Open()
                Using da As New MySqlDataAdapter(
                    "SELECT id, Nombre, BDNom FROM tbl_empresas " &
                    " WHERE estado = 1 AND IFNULL(BDNom,'') <> '' ORDER BY Nombre", c)
                    da.Fill(_empresas)
                End Using
            End Using

            ' Item 0 is always the "all companies" marker, and company names follow in _empresas
            ' row order, which gives the one-position offset that EmpresaFiltro uses.
            _cboEmpresa.Items.Clear()
            _cboEmpresa.Items.Add(TODAS)
            For Each rowE As DataRow In _empresas.Rows
                _cboEmpresa.Items.Add(rowE("Nombre").ToString())
            Next
            ' Setting the index raises SelectedIndexChanged, which is ignored here because
            ' _cargando is still True; Load calls Cargar itself right after this.
            _cboEmpresa.SelectedIndex = 0
        Catch ex As Exception
            EventLogHelper.LogError("frmResetUsuarios.CargarEmpresas", ex, Nothing)
            MessageBox.Show(Me, "No se pudo leer la lista de empresas: " & ex.Message,
                            "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Reset in Finally so a failed load does not leave the combo permanently ignoring the
            ' user's choices.
            _cargando = False
        End Try
    End Sub

    ''' <summary>Empresa elegida en el combo. Nothing = todas.</summary>
    Private ReadOnly Property EmpresaFiltro As DataRow
        Get
            ' Index -1 (nothing selected) and 0 (the TODAS marker) both mean no filter.
            If _empresas Is Nothing OrElse _cboEmpresa.SelectedIndex <= 0 Then Return Nothing
            ' Combo index 3, for example, maps to _empresas row 2, because of the marker item at
            ' position 0.
            Dim idx = _cboEmpresa.SelectedIndex - 1
            If idx >= _empresas.Rows.Count Then Return Nothing
            Return _empresas.Rows(idx)
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds _registros from scratch in three passes: all global identities with their access
    ''' rows, then each company's padrón merged onto them, then whatever global rows no padrón
    ''' claimed; Pintar then renders the result.
    ''' </summary>
    Private Sub Cargar()
        ' Guards against a call before CargarEmpresas has succeeded, for example after it failed
        ' and left _empresas Nothing.
        If _empresas Is Nothing Then Return
        Try
            Cursor = Cursors.WaitCursor
            ' Replaced, not cleared, so nothing from a previous load survives, including company
            ' names that step 2 wrote onto shared Registro objects.
            _registros = New List(Of Registro)
            Dim noLeidas As New List(Of String)
            Dim idsNoLeidas As New HashSet(Of String)

            ' Empresas a recorrer
            Dim empresas As List(Of DataRow)
            ' With a company chosen, only that padrón is read; the global query below is still
            ' unfiltered, and step 3 does the company filtering for the rows left over.
            If EmpresaFiltro IsNot Nothing Then
                empresas = New List(Of DataRow) From {EmpresaFiltro}
            Else
                empresas = _empresas.Rows.Cast(Of DataRow).ToList()
            End If

            Using cn As New MySqlConnection(LoginCentral.CadenaSociedades())
                cn.Open()

                ' 1) Todos los usuarios del login centralizado con su acceso.
                Dim filasGlobales As New List(Of Registro)
                ' The LEFT JOIN gives one row per identity-and-access pair: an identity with
                ' access to three companies yields three rows, and one with none yields a single
                ' row with hay_acceso = 0 and empty company fields.
                Using cm As New MySqlCommand(
                    "SELECT IFNULL(a.id_empresa,'') AS id_empresa, " &
                    "       IFNULL(a.id_usuario_local,'') AS usuario_local, " &
                    "       IFNULL(a.canal,'') AS canal, IFNULL(a.estado,0) AS acceso_activo, " &
                    "       IF(a.id_usuario_global IS NULL,0,1) AS hay_acceso, " &
                    "       g.id AS id_global, IFNULL(g.email,'') AS email, " &
                    "       IFNULL(g.nombre,'') AS nombre_global, IFNULL(g.estado,0) AS global_activo, " &
                    "       IF(IFNULL(g.password_hash,'')='',0,1) AS tiene_hash, " &
                    "       IF(g.lockout_time > NOW(),1,0) AS bloqueado, " &
                    "       IFNULL(g.debe_cambiar_password,0) AS debe_cambiar, g.ultimo_acceso " &
                    "  FROM tbl_usuarios_globales g " &
                    "  LEFT JOIN tbl_accesos a ON a.id_usuario_global = g.id " &
                    " ORDER BY g.nombre", cn)
                    Using dr = cm.ExecuteReader()
                        While dr.Read()
                            ' These objects are reused as-is in step 2, which fills their
                            ' company-side fields in place, so the same Registro carries both the
                            ' global and the local state.
                            filasGlobales.Add(New Registro With {
                                .IdEmpresa = dr("id_empresa").ToString(),
                                .UsuarioLocal = dr("usuario_local").ToString(),
                                .Canal = dr("canal").ToString(),
                                .AccesoActivo = Convert.ToInt32(dr("acceso_activo")) = 1,
                                .TieneAcceso = Convert.ToInt32(dr("hay_acceso")) = 1,
                                .IdGlobal = Convert.ToInt32(dr("id_global")),
                                .Email = dr("email").ToString(),
                                .NombreGlobal = dr("nombre_global").ToString(),
                                .GlobalActivo = Convert.ToInt32(dr("global_activo")) = 1,
                                .TieneHash = Convert.ToInt32(dr("tiene_hash")) = 1,
                                .Bloqueado = Convert.ToInt32(dr("bloqueado")) = 1,
                                .DebeCambiar = Convert.ToInt32(dr("debe_cambiar")) = 1,
                                .UltimoAcceso = If(IsDBNull(dr("ultimo_acceso")), Nothing,
                                                   New Date?(Convert.ToDateTime(dr("ultimo_acceso"))))
                            })
                        End While
                    End Using
                End Using

                ' 2) Por cada empresa, el padrón real y el cruce por usuario_local.
                ' La clave global cubre el caso de un usuario_local que en una
                ' empresa figura dos veces con globales distintos (duplicado de
                ' data): de esas dos filas, una quedaría huerfana y se perdería.
                Dim yaMostrado As New HashSet(Of String)
                ' Each padrón lives in the company's own database, read here through the same
                ' connection by qualifying the table with the schema name.
                For Each rowE As DataRow In empresas
                    Dim bd = rowE("BDNom").ToString()
                    Dim idEmp = rowE("id").ToString()
                    Dim nombreEmp = rowE("Nombre").ToString()
                    ' Doubling backticks lets the name sit inside a backtick-quoted identifier,
                    ' even when the name itself contains one.
                    Dim bdSql = bd.Replace("`", "``")

                    Try
                        Using cmD As New MySqlCommand(
                            "SELECT id, Nombres, IFNULL(Rol,'') AS Rol, IFNULL(Estado,0) AS Estado " &
                            $"  FROM `{bdSql}`.tbl_usuarios ORDER BY Nombres", cn)
                            Using dr = cmD.ExecuteReader()
                                While dr.Read()
                                    Dim ul = dr("id").ToString()
                                    ' The match is by company id and by case-insensitive
                                    ' usuario_local, so "JPEREZ" in the padrón finds an access
                                    ' stored as "jperez"; when two accesses match, FirstOrDefault
                                    ' takes the first in query order.
                                    Dim fila = filasGlobales.FirstOrDefault(Function(a) a.IdEmpresa = idEmp _
                                                                   AndAlso String.Equals(a.UsuarioLocal, ul, StringComparison.OrdinalIgnoreCase))
                                    Dim r As Registro
                                    If fila IsNot Nothing Then
                                        r = fila
                                        ' The key includes the global id, so the same access row
                                        ' is added to the list only once even if a later padrón
                                        ' row matches it again; the fields below are still written
                                        ' on every match.
                                        If yaMostrado.Add(Clave(fila)) Then _registros.Add(fila)
                                    Else
                                        ' A padrón user with no matching access gets a fresh row:
                                        ' IdGlobal 0 and TieneAcceso False, so Diagnostico reports
                                        ' "sin acceso al sistema" and Dar acceso accepts it as a
                                        ' candidate.
                                        r = New Registro With {.IdEmpresa = idEmp, .UsuarioLocal = ul}
                                        _registros.Add(r)
                                    End If
                                    ' Written on both the matched global row and the new local
                                    ' one, so every row that came through a padrón ends up with
                                    ' the company name and local fields.
                                    r.NombreEmpresa = nombreEmp
                                    r.ExisteEnEmpresa = True
                                    r.NombreLocal = dr("Nombres").ToString()
                                    r.Rol = dr("Rol").ToString()
                                    r.ActivoEmpresa = Convert.ToInt32(dr("Estado")) = 1
                                End While
                            End Using
                        End Using
                    Catch ex As Exception
                        ' One unreadable company database does not stop the load; the company is
                        ' remembered so step 3 can mark its rows and the user gets a warning at
                        ' the end.
                        EventLogHelper.LogInfo("frmResetUsuarios: no se pudo leer el padron",
                                               $"empresa={nombreEmp} bd={bd} error={ex.Message}")
                        noLeidas.Add(nombreEmp)
                        idsNoLeidas.Add(idEmp)
                    End Try
                Next

                ' 3) Accesos huérfanos (apuntan a una empresa que no está en la lista).
                For Each g In filasGlobales
                    ' Anything already placed by a padrón is skipped; what is left are identities
                    ' with no access, accesses to companies that were not read or not listed, and
                    ' accesses whose usuario_local is missing from its padrón.
                    If yaMostrado.Contains(Clave(g)) Then Continue For
                    ' Si hay filtro de empresa y la fila huérfana no le pertenece, no la mostramos
                    If EmpresaFiltro IsNot Nothing AndAlso g.TieneAcceso AndAlso
                       g.IdEmpresa <> EmpresaFiltro("id").ToString() Then Continue For
                    ' The lookup goes through all companies, not just the filtered ones, so an
                    ' access to a listed company still shows that company's real name.
                    Dim dre = _empresas.Rows.Cast(Of DataRow)().FirstOrDefault(Function(rr) rr("id").ToString() = g.IdEmpresa)
                    ' A company id that is not in the list shows as the id plus "(no registrada)",
                    ' for example "20123 (no registrada)"; an identity with no access at all shows
                    ' SIN_EMPRESA.
                    g.NombreEmpresa = If(dre IsNot Nothing, dre("Nombre").ToString(),
                                         If(g.TieneAcceso, $"{g.IdEmpresa} (no registrada)", SIN_EMPRESA))
                    ' These rows never met their padrón, so ExisteEnEmpresa stays False and their
                    ' diagnosis may be wrong; the suffix marks that in the grid.
                    If idsNoLeidas.Contains(g.IdEmpresa) Then g.NombreEmpresa &= " (padrón no leído)"
                    _registros.Add(g)
                Next
            End Using

            ' Sorting by display name then company puts every access row of the same person
            ' together.
            _registros = _registros.OrderBy(Function(r) r.Nombre).ThenBy(Function(r) r.NombreEmpresa).ToList()
            Pintar()
            ' The warning comes after Pintar so the grid is already filled when the dialog
            ' appears.
            If noLeidas.Count > 0 Then
                MessageBox.Show(Me, "No se pudo leer el padrón de usuarios de: " & String.Join(", ", noLeidas) & vbCrLf &
                                "El diagnóstico de los usuarios de esas empresas no es confiable.",
                                "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            EventLogHelper.LogError("frmResetUsuarios.Cargar", ex, Nothing)
            MessageBox.Show(Me, "No se pudieron leer los usuarios: " & ex.Message,
                            "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Key format "empresa|usuario|global", for example "20123|jperez|7"; the user part is
    ''' lowercased to agree with the case-insensitive match in step 2.
    ''' </summary>
    Private Shared Function Clave(r As Registro) As String
        Return r.IdEmpresa & "|" & r.UsuarioLocal.ToLower() & "|" & CStr(r.IdGlobal)
    End Function

    ''' <summary>Vuelca _registros a la lista, aplicando filtro y el interruptor.</summary>
    Private Sub Pintar()
        ' BeginUpdate/EndUpdate stop the grid from redrawing once per added row.
        _lista.BeginUpdate()
        _lista.Items.Clear()

        ' Lowercasing both sides of the Contains checks below makes the search case-insensitive
        ' for the user, name, email and company fields.
        Dim filtro = If(_txtFiltro.Text, "").Trim().ToLower()
        Dim soloProblemas = _chkSoloProblemas.Checked
        Dim nSinPoderEntrar As Integer = 0

        ' Only rows that pass the toggle and text filter are drawn, but the blocked counter is
        ' kept over every loaded row.
        For Each r In _registros
            Dim diag = r.Diagnostico
            Dim puedeEntrar = (diag = "puede entrar")
            ' Counted before filtering, so the footer's "sin poder entrar" number does not change
            ' while typing in the search box.
            If Not puedeEntrar Then nSinPoderEntrar += 1

            ' With the toggle on, rows whose diagnosis is "puede entrar" are hidden.
            If soloProblemas AndAlso puedeEntrar Then Continue For
            If filtro.Length > 0 AndAlso
               Not r.UsuarioLocal.ToLower().Contains(filtro) AndAlso
               Not r.Nombre.ToLower().Contains(filtro) AndAlso
               Not r.Email.ToLower().Contains(filtro) AndAlso
               Not r.NombreEmpresa.ToLower().Contains(filtro) AndAlso
               Not diag.Contains(filtro) Then Continue For

            Dim it As New ListViewItem(r.NombreEmpresa)
            it.SubItems.Add(r.UsuarioLocal)
            it.SubItems.Add(r.Nombre)
            it.SubItems.Add(r.Rol)
            ' An em dash means the company's padrón has no such user, or was not read; otherwise
            ' it shows the local active flag.
            it.SubItems.Add(If(Not r.ExisteEnEmpresa, "—",
                               If(r.ActivoEmpresa, "activo", "INACTIVO")))
            it.SubItems.Add(r.Email)
            it.SubItems.Add(r.Canal)
            ' Rows with no identity have no password to report; otherwise the column shows whether
            ' a hash exists, plus a note when a password change is pending.
            Dim clveTxt As String = If(r.IdGlobal = 0, "—", If(r.TieneHash, "asignada", "SIN CLAVE"))
            If r.DebeCambiar Then clveTxt &= " (cambio pendiente)"
            it.SubItems.Add(clveTxt)
            it.SubItems.Add(If(r.UltimoAcceso.HasValue, r.UltimoAcceso.Value.ToString("dd/MM/yyyy HH:mm"), "nunca"))
            it.SubItems.Add(diag)
            ' Seleccion reads the Registro back from Tag, so each action works on the loaded data,
            ' not on the displayed text.
            it.Tag = r

            ' Red marks any row that cannot log in; a row inactive in its company is then set to
            ' gray, overriding the red.
            If Not puedeEntrar Then it.ForeColor = Color.FromArgb(150, 40, 40)
            If r.ExisteEnEmpresa AndAlso Not r.ActivoEmpresa Then it.ForeColor = Color.Gray

            _lista.Items.Add(it)
        Next

        _lista.EndUpdate()

        ' Reads the combo's current choice, which can differ from the data on screen if the last
        ' reload after a combo change failed.
        Dim nombreEmpresa = If(EmpresaFiltro Is Nothing, "todas las empresas", EmpresaFiltro("Nombre").ToString())
        _lblPie.Text = $"{nombreEmpresa} · {_lista.Items.Count} fila(s) mostradas de {_registros.Count} · " &
                       $"{nSinPoderEntrar} sin poder entrar"
    End Sub

    ''' <summary>Registros seleccionados en la lista.</summary>
    Private Function Seleccion() As List(Of Registro)
        ' Rows without a Registro in Tag are skipped; an empty result has already been reported to
        ' the user, so callers just return.
        Dim sel As New List(Of Registro)
        For Each it As ListViewItem In _lista.SelectedItems
            Dim r = TryCast(it.Tag, Registro)
            If r IsNot Nothing Then sel.Add(r)
        Next
        If sel.Count = 0 Then
            MessageBox.Show(Me, "Seleccione al menos un usuario de la lista.",
                            "Sin selección", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        Return sel
    End Function

    ''' <summary>Pide y valida una contraseña nueva (mín. 6). Cadena vacía si se cancela.</summary>
    Private Function PedirClave(titulo As String, mensaje As String) As String
        ' InputBox returns an empty string on Cancel, so cancel and an empty entry both end up as
        ' "".
        Dim clv = InputBox(mensaje, titulo, "")
        If clv.Trim().Length = 0 Then Return ""
        ' Length is measured after trimming: "  abc12  " counts as 5 and is refused, and the
        ' trimmed text is what gets stored.
        If clv.Trim().Length < 6 Then
            MessageBox.Show(Me, "Use al menos 6 caracteres.", "Contraseña muy corta",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return ""
        End If
        Return clv.Trim()
    End Function

    '================================================================================
    '  Acciones
    '================================================================================

    ''' <summary>
    ''' Da acceso al sistema a los usuarios seleccionados: crea la identidad global
    ''' si hace falta y el acceso a la empresa actual, con una contraseña inicial.
    ''' </summary>
    Private Sub _btnCrearAcceso_Click(sender As Object, e As EventArgs) Handles _btnCrearAcceso.Click
        Dim sel = Seleccion()
        If sel.Count = 0 Then Return

        ' Solo los que realmente figuran en el padrón de la empresa y no tienen acceso
        Dim candidatos = sel.Where(Function(r) Not r.TieneAcceso AndAlso r.ExisteEnEmpresa).ToList()
        If candidatos.Count = 0 Then
            MessageBox.Show(Me, "Los seleccionados ya tienen acceso, o no existen en el padrón de la empresa." & vbCrLf &
                            "Para dar acceso a otra empresa a quien ya tiene identidad, use ""Agregar empresa"".",
                            "Nada que hacer", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' One password is asked for the whole batch, and it is only used for identities that get
        ' created in this run.
        Dim nuevaClave = PedirClave("Dar acceso al sistema",
            $"Contraseña inicial para {candidatos.Count} usuario(s):" & vbCrLf & vbCrLf &
             "Se les exigirá cambiarla la primera vez que entren.")
        If nuevaClave = "" Then Return

        Dim creados As Integer = 0
        Try
            Using cn As New MySqlConnection(LoginCentral.CadenaSociedades())
                cn.Open()

                ' Each candidate gets its own lookup and prompt, and all work goes through one
                ' open connection.
                For Each r In candidatos
                    ' ¿Ya existe una identidad con ese usuario en otra empresa?
                    Dim gid = 0
                    Dim empPrevia = ""
                    ' Looks for an existing access with the same usuario_local in any company,
                    ' comparing under a case-insensitive collation; when several match, the lowest
                    ' identity id wins.
                    Using cmB As New MySqlCommand(
                        "SELECT g.id, IFNULL(e.Nombre, a.id_empresa) AS emp " &
                        "  FROM tbl_usuarios_globales g " &
                        "  JOIN tbl_accesos a ON a.id_usuario_global = g.id " &
                        "  LEFT JOIN tbl_empresas e ON e.id = a.id_empresa " &
                        " WHERE a.id_usuario_local COLLATE utf8mb4_general_ci " &
                        "     = @ul COLLATE utf8mb4_general_ci " &
                        " ORDER BY g.id LIMIT 1", cn)
                        cmB.Parameters.AddWithValue("@ul", r.UsuarioLocal)
                        Using dr = cmB.ExecuteReader()
                            If dr.Read() Then
                                gid = Convert.ToInt32(dr("id"))
                                empPrevia = dr("emp").ToString()
                            End If
                        End Using
                    End Using

                    ' Reusing the found identity leaves its current password in place, and the
                    ' password typed above is not applied to it.
                    If gid > 0 Then
                        ' Ya tiene identidad: preguntar si es la misma persona
                        Dim r3 = MessageBox.Show(Me,
                            $"El usuario '{r.UsuarioLocal}' ya tiene acceso en {empPrevia}." & vbCrLf & vbCrLf &
                            "¿Es la misma persona?" & vbCrLf &
                            "Sí — se le agrega esta empresa y conserva su única contraseña." & vbCrLf &
                            "No — se crea una identidad separada, con su propia contraseña.",
                            "Usuario ya existente", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                        ' Cancel stops the loop, but the rows already processed stay done, and the
                        ' count, log and reload below still run.
                        If r3 = DialogResult.Cancel Then Exit For
                        If r3 = DialogResult.No Then gid = 0
                    End If

                    ' A new identity is created when none was found or when the user answered No.
                    If gid = 0 Then gid = CrearGlobal(cn, r.IdEmpresa, r.UsuarioLocal, r.Nombre, nuevaClave)
                    ' A zero id means no identity could be found or created, so no access row is
                    ' written for this user.
                    If gid = 0 Then Continue For

                    ' The count goes up after each call, because CrearAcceso reports no result, so
                    ' an INSERT IGNORE that wrote nothing is still counted.
                    CrearAcceso(cn, gid, r.IdEmpresa, r.UsuarioLocal)
                    creados += 1
                Next
            End Using

            EventLogHelper.LogInfo("Alta de accesos al sistema",
                                   $"ejecutado_por={BDTools._usuarioLogueado} creados={creados}")
            MessageBox.Show(Me, $"Se dio acceso a {creados} usuario(s).", "Listo",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            Cargar()
        Catch ex As Exception
            EventLogHelper.LogError("frmResetUsuarios: alta de accesos", ex, Nothing)
            MessageBox.Show(Me, "No se pudo completar: " & ex.Message, "Error",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>Crea la identidad global y devuelve su id. 0 si falló.</summary>
    Private Function CrearGlobal(cn As MySqlConnection, ruc As String, usuarioLocal As String,
                                 nombre As String, claveInicial As String) As Integer
        ' The email column doubles as a login key built from company and local user: company
        ' "20123" and user "jperez" give "local:20123:jperez".
        Dim mail = $"local:{ruc}:{usuarioLocal}"
        ' The new identity starts active and non-admin, with the password change flag set.
        Using cmI As New MySqlCommand(
            "INSERT IGNORE INTO tbl_usuarios_globales " &
            "       (email, nombre, password_hash, is_admin, estado, fecha_creacion, debe_cambiar_password)" &
            " VALUES (@mail, @nom, SHA2(@clave,256), 0, 1, NOW(), 1)", cn)
            cmI.Parameters.AddWithValue("@mail", mail)
            cmI.Parameters.AddWithValue("@nom", nombre)
            cmI.Parameters.AddWithValue("@clave", claveInicial)
            cmI.ExecuteNonQuery()
        End Using

        ' The id is read back by email, not from the insert, so an insert ignored on an existing
        ' email still returns that existing identity's id.
        Using cmG As New MySqlCommand(
            "SELECT id FROM tbl_usuarios_globales WHERE email=@mail", cn)
            cmG.Parameters.AddWithValue("@mail", mail)
            ' A missing row gives Nothing from ExecuteScalar, which Val turns into 0, the failure
            ' value the caller checks for.
            Return CInt(Val(cmG.ExecuteScalar()))
        End Using
    End Function

    ''' <summary>
    ''' Writes one access row linking an identity to a company's local user, with both id columns
    ''' set to empty strings and the channel set to 'AMBOS'; Dar acceso and Agregar empresa both use
    ''' it.
    ''' </summary>
    Private Sub CrearAcceso(cn As MySqlConnection, gid As Integer, ruc As String, usuarioLocal As String)
        ' INSERT IGNORE means a duplicate or rejected row is dropped without an exception, and the
        ' caller gets no signal either way.
        Using cmA As New MySqlCommand(
            "INSERT IGNORE INTO tbl_accesos " &
            "       (id, id_usuario, id_usuario_global, id_empresa, id_usuario_local, canal, estado, fecha_creacion)" &
            " VALUES ('', '', @gid, @emp, @ul, 'AMBOS', 1, NOW())", cn)
            cmA.Parameters.AddWithValue("@gid", gid)
            cmA.Parameters.AddWithValue("@emp", ruc)
            cmA.Parameters.AddWithValue("@ul", usuarioLocal)
            cmA.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Da a una persona que ya tiene identidad, acceso a OTRA empresa reutilizando
    ''' su misma contraseña: una sola identidad y varias empresas en el login.
    ''' </summary>
    Private Sub _btnAgregarEmpresa_Click(sender As Object, e As EventArgs) Handles _btnAgregarEmpresa.Click
        Dim sel = Seleccion()
        If sel.Count = 0 Then Return
        ' Only one person is allowed, because the dialog asks for a single target company and
        ' local user.
        If sel.Count > 1 Then
            MessageBox.Show(Me, "Seleccione una sola persona para agregarle una empresa.",
                            "Selección múltiple", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Dim r = sel(0)
        ' An access can only be added to an existing identity, and rows built only from a padrón
        ' have IdGlobal 0.
        If r.IdGlobal = 0 Then
            MessageBox.Show(Me, "Esta persona todavía no tiene identidad en el login centralizado." & vbCrLf &
                            "Use ""Dar acceso"" primero.", "Sin identidad",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' The dialog gets the full company list, so any active company can be chosen, including
        ' ones the person already has.
        Using f As New frmAgregarEmpresaAcceso(_empresas, r.Nombre, r.UsuarioLocal)
            If f.ShowDialog(Me) <> DialogResult.OK Then Return
            Try
                Using cn As New MySqlConnection(LoginCentral.CadenaSociedades())
                    cn.Open()
                    ' The new access points at the same global id, so the person logs into the new
                    ' company with the password they already have.
                    CrearAcceso(cn, r.IdGlobal, f.IdEmpresa, f.UsuarioLocal)
                End Using
                EventLogHelper.LogInfo("Alta de empresa en acceso",
                                       $"ejecutado_por={BDTools._usuarioLogueado} global={r.IdGlobal} empresa={f.IdEmpresa}")
                MessageBox.Show(Me, $"{r.Nombre} ya puede entrar a {f.NombreEmpresa} con su misma contraseña.",
                                "Listo", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Cargar()
            Catch ex As Exception
                EventLogHelper.LogError("frmResetUsuarios: agregar empresa", ex, Nothing)
                MessageBox.Show(Me, "No se pudo agregar: " & ex.Message, "Error",
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Le quita a la persona el acceso a la empresa actual. No borra al usuario
    ''' ni su identidad: solo quita el acceso. La contraseña (por identidad) no cambia.
    ''' </summary>
    Private Sub _btnQuitarAcceso_Click(sender As Object, e As EventArgs) Handles _btnQuitarAcceso.Click
        ' Rows without an access or without an identity are dropped without a message; if nothing
        ' is left, the method just returns.
        Dim sel = Seleccion().Where(Function(r) r.TieneAcceso AndAlso r.IdGlobal > 0).ToList()
        If sel.Count = 0 Then Return

        ' The confirmation shows at most 15 lines, though every filtered row is processed.
        Dim lista = String.Join(vbCrLf, sel.Take(15).Select(
            Function(r) $"  · {r.Nombre} → {r.NombreEmpresa}"))
        If MessageBox.Show(Me,
            "Se quitará el acceso de:" & vbCrLf & vbCrLf & lista & vbCrLf & vbCrLf &
            "La persona y su usuario en la empresa no se borran; solo deja de poder entrar ahí." & vbCrLf &
            "¿Continuar?", "Quitar acceso", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then Return

        Try
            Dim n As Integer = 0
            Using cn As New MySqlConnection(LoginCentral.CadenaSociedades())
                cn.Open()
                For Each r In sel
                    ' The delete needs all three keys, so only this row's own access goes; the
                    ' person's accesses to other companies stay, even under the same
                    ' usuario_local.
                    Using cm As New MySqlCommand(
                        "DELETE FROM tbl_accesos WHERE id_usuario_global = @gid AND id_empresa = @emp " &
                        "  AND id_usuario_local COLLATE utf8mb4_general_ci = @ul COLLATE utf8mb4_general_ci", cn)
                        cm.Parameters.AddWithValue("@gid", r.IdGlobal)
                        cm.Parameters.AddWithValue("@emp", r.IdEmpresa)
                        cm.Parameters.AddWithValue("@ul", r.UsuarioLocal)
                        ' Adds up the rows actually deleted, for the log.
                        n += cm.ExecuteNonQuery()
                    End Using
                Next
            End Using
            EventLogHelper.LogInfo("Baja de accesos",
                                   $"ejecutado_por={BDTools._usuarioLogueado} accesos={n}")
            Cargar()
        Catch ex As Exception
            EventLogHelper.LogError("frmResetUsuarios: quitar acceso", ex, Nothing)
            MessageBox.Show(Me, "No se pudo quitar: " & ex.Message, "Error",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Shared by the identity-wide actions: it resolves the selection to distinct global ids,
    ''' substitutes them for the {IDS} placeholder and runs the statement. It returns 0 when nothing
    ''' applies and -1 on error, so callers that check n &gt; 0 skip the reload in both cases.
    ''' </summary>
    Private Function EjecutarSobreGlobales(sql As String, ParamArray extra() As MySqlParameter) As Integer
        Dim sel = Seleccion()
        If sel.Count = 0 Then Return 0

        ' Solo los que ya tienen identidad global
        Dim ids = sel.Where(Function(r) r.IdGlobal > 0).
                      Select(Function(r) r.IdGlobal).Distinct().ToList()
        ' Selected rows that have an identity are used and the rest are skipped; only a selection
        ' with no identity at all is reported.
        If ids.Count = 0 Then
            MessageBox.Show(Me, "Los seleccionados todavía no tienen identidad en el login centralizado." & vbCrLf &
                            "Use ""Dar acceso"" primero.", "Sin identidad",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return 0
        End If

        Try
            Using cn As New MySqlConnection(LoginCentral.CadenaSociedades())
                cn.Open()
                ' Distinct ids matter here: one person selected in three companies becomes a
                ' single entry, for example "7,12".
                Using cm As New MySqlCommand(sql.Replace("{IDS}", String.Join(",", ids)), cn)
                    If extra IsNot Nothing Then cm.Parameters.AddRange(extra)
                    Return cm.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("frmResetUsuarios: operacion sobre globales", ex, Nothing)
            MessageBox.Show(Me, "No se pudo completar: " & ex.Message, "Error",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' The error has already been shown and logged, so callers only need to avoid treating
            ' -1 as success.
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Asks for the new password before touching the selection, so cancelling the prompt never runs
    ''' Seleccion.
    ''' </summary>
    Private Sub _btnReset_Click(sender As Object, e As EventArgs) Handles _btnReset.Click
        Dim nuevaClave = PedirClave("Restablecer contraseña",
            "Contraseña nueva para los usuarios seleccionados:" & vbCrLf & vbCrLf &
             "Se les exigirá cambiarla la próxima vez que entren.")
        If nuevaClave = "" Then Return

        ' A reset also clears the failed-attempt counter and lockout, so a blocked user can log in
        ' with the new password straight away.
        Dim n = EjecutarSobreGlobales(
            "UPDATE tbl_usuarios_globales " &
            "   SET password_hash = SHA2(@clave,256), debe_cambiar_password = 1, " &
            "       login_attempts = 0, lockout_time = NULL " &
            " WHERE id IN ({IDS})",
            New MySqlParameter("@clave", nuevaClave))
        If n > 0 Then
            EventLogHelper.LogInfo("Restablecimiento de contraseñas",
                                   $"ejecutado_por={BDTools._usuarioLogueado} usuarios={n}")
            MessageBox.Show(Me, $"Contraseña restablecida para {n} usuario(s).", "Listo",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            Cargar()
        End If
    End Sub

    Private Sub _btnDesbloquear_Click(sender As Object, e As EventArgs) Handles _btnDesbloquear.Click
        ' Clears the same two columns the reset does, without touching the password or the change
        ' flag.
        Dim n = EjecutarSobreGlobales(
            "UPDATE tbl_usuarios_globales SET login_attempts = 0, lockout_time = NULL " &
            "WHERE id IN ({IDS})")
        If n > 0 Then Cargar()
    End Sub

    Private Sub _btnExigirCambio_Click(sender As Object, e As EventArgs) Handles _btnExigirCambio.Click
        Dim n = EjecutarSobreGlobales(
            "UPDATE tbl_usuarios_globales SET debe_cambiar_password = 1 WHERE id IN ({IDS})")
        If n > 0 Then Cargar()
    End Sub

    Private Sub _btnActivar_Click(sender As Object, e As EventArgs) Handles _btnActivar.Click
        ' Each identity flips on its own, so a mixed selection is swapped, not aligned: an active
        ' one becomes inactive and an inactive one becomes active.
        Dim n = EjecutarSobreGlobales(
            "UPDATE tbl_usuarios_globales SET estado = IF(estado = 1, 0, 1) WHERE id IN ({IDS})")
        If n > 0 Then
            EventLogHelper.LogInfo("Cambio de estado de accesos",
                                   $"ejecutado_por={BDTools._usuarioLogueado} usuarios={n}")
            Cargar()
        End If
    End Sub

    ''' <summary>
    ''' Fusiona identidades duplicadas: cuando una misma persona (mismo usuario_local y mismo nombre)
    ''' tiene más de un usuario global. Conserva el más antiguo y repunta los accesos
    ''' de las demás hacia él; después elimina las identidades sobrantes.
    ''' </summary>
    Private Sub _btnUnificar_Click(sender As Object, e As EventArgs) Handles _btnUnificar.Click
        Try
            ' ul|nombre -> lista de ids globales que comparten ese usuario_local y ese nombre
            ' (el mismo usuario_local en otra empresa puede ser otra persona)
            Dim grupos As New Dictionary(Of String, List(Of Integer))
            ' Keeps the first spelling seen for each group, for the confirmation list.
            Dim nombres As New Dictionary(Of String, String)   ' nombre para mostrar

            Using cn As New MySqlConnection(LoginCentral.CadenaSociedades())
                cn.Open()
                ' Only accesses with a usuario_local take part, ordered so that each group's ids
                ' come in ascending order.
                Using cm As New MySqlCommand(
                    "SELECT a.id_usuario_local AS ul, g.id AS gid, g.nombre " &
                    "  FROM tbl_accesos a " &
                    "  JOIN tbl_usuarios_globales g ON g.id = a.id_usuario_global " &
                    " WHERE IFNULL(a.id_usuario_local,'') <> '' " &
                    " ORDER BY a.id_usuario_local, g.id", cn)
                    Using dr = cm.ExecuteReader()
                        While dr.Read()
                            ' The key is trimmed, lowercased usuario_local plus name, so
                            ' "JPerez"/"Juan Pérez" and "jperez "/"juan pérez" fall in the same
                            ' group while the same login with another name does not.
                            Dim ul = dr("ul").ToString().Trim().ToLower() & "|" & dr("nombre").ToString().Trim().ToLower()
                            Dim gid = Convert.ToInt32(dr("gid"))
                            If Not grupos.ContainsKey(ul) Then
                                grupos(ul) = New List(Of Integer)
                                nombres(ul) = $"{dr("ul").ToString().Trim()} ({dr("nombre")})"
                            End If
                            ' An identity with several accesses under the same key appears several
                            ' times in the query, but is listed once per group.
                            If Not grupos(ul).Contains(gid) Then grupos(ul).Add(gid)
                        End While
                    End Using
                End Using

                ' Only groups with two or more distinct identities need merging.
                Dim dupes = grupos.Where(Function(g) g.Value.Count > 1).ToList()
                If dupes.Count = 0 Then
                    MessageBox.Show(Me, "No hay identidades duplicadas: cada persona tiene un solo usuario global.",
                                    "Todo en orden", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If

                Dim vista As New System.Text.StringBuilder()
                For Each g In dupes.Take(20)
                    vista.AppendLine($"  · {nombres(g.Key)} — {g.Value.Count} identidades")
                Next
                ' The prompt lists at most 20 groups and gives the count of the rest.
                If dupes.Count > 20 Then vista.AppendLine($"  … y {dupes.Count - 20} más")

                If MessageBox.Show(Me,
                    $"{dupes.Count} persona(s) tienen más de una identidad:" & vbCrLf & vbCrLf &
                    vista.ToString() & vbCrLf &
                    "Se conservará la identidad más antigua de cada una y sus accesos se reunirán bajo ella. " &
                    "La contraseña que queda es la de esa identidad." & vbCrLf & vbCrLf & "¿Continuar?",
                    "Unificar identidades", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return

                Dim eliminadas As Integer = 0
                ' The repointing and deletes share one transaction; if anything throws, the Using
                ' disposes it without Commit, so none of the changes remain.
                Using tran As MySqlTransaction = cn.BeginTransaction()
                    For Each par In dupes
                        ' The lowest id is the one kept, for example ids 7, 12, 30 keep 7, and 12
                        ' and 30 are removed.
                        Dim conservar = par.Value.Min()
                        Dim sobrantes = par.Value.Where(Function(i) i <> conservar).ToList()
                        Dim lstSob = String.Join(",", sobrantes)

                        ' Accesses are moved first, so by the time the surplus identities are
                        ' deleted, no access row still points at them.
                        Using cmU As New MySqlCommand(
                            $"UPDATE tbl_accesos SET id_usuario_global = {conservar} " &
                             $" WHERE id_usuario_global IN ({lstSob})", cn, tran)
                            cmU.ExecuteNonQuery()
                        End Using
                        Using cmD As New MySqlCommand(
                            $"DELETE FROM tbl_usuarios_globales WHERE id IN ({lstSob})", cn, tran)
                            cmD.ExecuteNonQuery()
                        End Using
                        eliminadas += sobrantes.Count
                    Next
                    ' Commit happens only after every group has been processed.
                    tran.Commit()
                End Using

                EventLogHelper.LogInfo("Unificacion de identidades",
                                       $"ejecutado_por={BDTools._usuarioLogueado} personas={dupes.Count} identidades_eliminadas={eliminadas}")
                MessageBox.Show(Me, $"{dupes.Count} persona(s) unificada(s); " &
                                    $"se eliminaron {eliminadas} identidades sobrantes.",
                                "Listo", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Using
            Cargar()
        Catch ex As Exception
            EventLogHelper.LogError("frmResetUsuarios.Unificar", ex, Nothing)
            MessageBox.Show(Me, "No se pudo unificar: " & ex.Message, "Error",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Borra las identidades huérfanas: usuarios globales que no tienen ningún
    ''' acceso a ninguna empresa y, por tanto, no pueden entrar a nada.
    ''' No toca a quien sí tenga empresa, ni la contraseña de nadie con acceso.
    ''' </summary>
    Private Sub _btnQuitarHuerfanos_Click(sender As Object, e As EventArgs) Handles _btnQuitarHuerfanos.Click
        Try
            Dim muestra As New List(Of String)
            Dim total As Integer = 0
            Using cn As New MySqlConnection(LoginCentral.CadenaSociedades())
                cn.Open()
                ' Counts and samples identities that no access row points to, for the confirmation
                ' prompt.
                Using cm As New MySqlCommand(
                    "SELECT IFNULL(g.nombre,'') AS nombre, IFNULL(g.email,'') AS email " &
                    "  FROM tbl_usuarios_globales g " &
                    "  LEFT JOIN tbl_accesos a ON a.id_usuario_global = g.id " &
                    " WHERE a.id_usuario_global IS NULL " &
                    " ORDER BY g.nombre", cn)
                    Using dr = cm.ExecuteReader()
                        While dr.Read()
                            total += 1
                            ' The preview stops at 25 names, while total keeps counting every
                            ' orphan.
                            If muestra.Count < 25 Then
                                muestra.Add($"  · {dr("nombre")}  ({dr("email")})")
                            End If
                        End While
                    End Using
                End Using

                If total = 0 Then
                    MessageBox.Show(Me, "No hay identidades huérfanas: todas tienen acceso a alguna empresa.",
                                    "Nada que limpiar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If

                Dim txt = String.Join(vbCrLf, muestra)
                If total > muestra.Count Then txt &= vbCrLf & $"  … y {total - muestra.Count} más"

                ' The default button is No, so pressing Enter does not confirm the delete.
                If MessageBox.Show(Me,
                    $"Se eliminarán {total} identidad(es) que NO tienen acceso a ninguna empresa " &
                    "(no pueden entrar a ningún lado):" & vbCrLf & vbCrLf & txt & vbCrLf & vbCrLf &
                    "No se toca a nadie que sí tenga empresa, ni el historial (que va por usuario/DNI, no por esta identidad)." & vbCrLf & vbCrLf &
                    "¿Continuar?", "Quitar huérfanos",
                    MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return

                Dim eliminadas As Integer
                ' The delete runs its own NOT EXISTS check and does not reuse the list above, so
                ' the number removed can differ from the count shown if accesses changed in
                ' between.
                Using cm As New MySqlCommand(
                    "DELETE g FROM tbl_usuarios_globales g " &
                    " WHERE NOT EXISTS (SELECT 1 FROM tbl_accesos a WHERE a.id_usuario_global = g.id)", cn)
                    eliminadas = cm.ExecuteNonQuery()
                End Using

                EventLogHelper.LogInfo("Limpieza de identidades huerfanas",
                                       $"ejecutado_por={BDTools._usuarioLogueado} eliminadas={eliminadas}")
                MessageBox.Show(Me, $"Se eliminaron {eliminadas} identidad(es) huérfana(s).",
                                "Listo", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Using
            Cargar()
        Catch ex As Exception
            EventLogHelper.LogError("frmResetUsuarios.QuitarHuerfanos", ex, Nothing)
            MessageBox.Show(Me, "No se pudo limpiar: " & ex.Message, "Error",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads from the database with the current company choice.
    ''' </summary>
    Private Sub _btnRefrescar_Click(sender As Object, e As EventArgs) Handles _btnRefrescar.Click
        Cargar()
    End Sub

    Private Sub _cboEmpresa_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _cboEmpresa.SelectedIndexChanged
        ' Combo changes that CargarEmpresas makes itself are ignored; user changes trigger a full
        ' reload, because the company choice decides which padrones are read.
        If _cargando Then Return
        Cargar()
    End Sub

    Private Sub _txtFiltro_TextChanged(sender As Object, e As EventArgs) Handles _txtFiltro.TextChanged
        ' Text changes only re-filter the rows already loaded, with no database access.
        Pintar()
    End Sub

    Private Sub _chkSoloProblemas_Click(sender As Object, e As EventArgs) Handles _chkSoloProblemas.Click
        ' The toggle works like the search box: it repaints from _registros without reloading.
        Pintar()
    End Sub

End Class
