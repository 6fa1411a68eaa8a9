' Runs a dialog that creates or edits one transport leg (Tramo). On Load it fills the responsible,
' vehicle and driver combos from MySQL, and each combo starts with a placeholder item whose Id is
' 0. If CargarTramo was called first, Load then preselects that leg's values. The selected
' responsible's Tipo sets the modality label (01 or 02) and whether vehicle and driver can be
' chosen, and picking a vehicle can fill in an empty responsible. Aceptar validates the selection,
' builds a new Tramo into Resultado and closes with OK. The _cargandoUI flag keeps selection
' handlers from changing other combos while Load is setting them.
Imports MySql.Data.MySqlClient

Public Class TramoEditor
    ''' <summary>
    ''' Stays Nothing unless Aceptar passes validation, so a caller should read it only after the
    ''' dialog returns OK.
    ''' </summary>
    Public Resultado As Tramo = Nothing
    ''' <summary>
    ''' Set only by CargarTramo. When it is not Nothing, Load preloads its values, Aceptar copies
    ''' its Orden, and a failed combo load disables Aceptar.
    ''' </summary>
    Private _editar As Tramo = Nothing
    ''' <summary>
    ''' True only while Load fills and preselects the combos, so the vehicle handler and the agency
    ''' reset in ActualizarModalidad skip their side effects.
    ''' </summary>
    Private _cargandoUI As Boolean = False

    ' ── Cargar para editar o crear ───────────────────────────
    Public Sub CargarTramo(t As Tramo)
        ' Load reads _editar once, so this must be called before the form is shown for edit mode
        ' to take effect.
        _editar = t
    End Sub

    Private Sub TramoEditor_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Clearing and selecting combo items raises SelectedIndexChanged, so the flag is set
        ' before any combo is touched.
        _cargandoUI = True
        CargarResponsables()
        CargarVehiculos()
        CargarChoferes()
        ' Today is the default date. Edit mode replaces it below only when a real date was stored.
        dtpFecha.Value = DateTime.Today
        If _editar IsNot Nothing Then
            ' ── Pre-carga para EDITAR ────────────────────────────
            SeleccionarResponsable(_editar.IdTranspEmp)
            ' Each Seleccionar call falls back to the placeholder when the stored id is not among
            ' the loaded active rows.
            SeleccionarVehiculo(_editar.IdCamion)
            SeleccionarChofer(_editar.IdChofer)
            txtPartida.Text = _editar.PuntoPartida
            txtLlegada.Text = _editar.PuntoLlegada
            ' DateTime.MinValue counts as "no date". Assigning it would also throw, because it is
            ' earlier than the DateTimePicker's minimum date.
            If _editar.FechaTraslado <> DateTime.MinValue Then
                dtpFecha.Value = _editar.FechaTraslado
            End If
            txtRecogeNombre.Text = _editar.RecogeNombre
            txtRecogeDoc.Text = _editar.RecogeDoc
            txtRecogeTel.Text = _editar.RecogeTelefono
        Else
            ' ── CREANDO: forzar selección explícita ───────
            cboResponsable.SelectedIndex = 0   ' "— Propio / privado —"
            ' Index 0 is the Id 0 placeholder that each Cargar method adds first, which Aceptar
            ' treats as nothing chosen.
            cboVehiculo.SelectedIndex = 0   ' "— Sin vehículo —"
            cboChofer.SelectedIndex = 0   ' "— Sin chofer —"
        End If
        ' The flag is cleared before ActualizarModalidad runs, so an agency responsible resets
        ' vehicle and driver to the placeholder here, even in edit mode.
        _cargandoUI = False
        ActualizarModalidad()
    End Sub

    ' ── Combos ───────────────────────────────────────────────
    Private Class ItemResp
        ''' <summary>
        ''' Tipo is "P" (own), "A" (agency) or anything else, which counts as public transport.
        ''' ToString returns Texto because the ComboBox shows each item's ToString.
        ''' </summary>
        Public Id As Integer
        Public Tipo As String
        Public Ruc As String
        Public Razon As String
        Public Texto As String
        Public Overrides Function ToString() As String
            Return Texto
        End Function
    End Class
    Private Class ItemVeh
        Public Id As Integer
        Public Placa As String
        ''' <summary>
        ''' Holds 0 when the vehicle has no linked company, and the vehicle handler then ignores it.
        ''' </summary>
        Public IdTranspEmp As Integer
        Public Texto As String
        Public Overrides Function ToString() As String
            Return Texto
        End Function
    End Class
    Private Class ItemChofer
        Public Id As Integer
        Public Nombre As String
        Public Texto As String
        Public Overrides Function ToString() As String
            Return Texto
        End Function
    End Class

    ''' <summary>
    ''' Tries a query that reads the tipo column first. If anything in that block throws, the error
    ''' is swallowed and a second query loads every company as "T".
    ''' </summary>
    Private Sub CargarResponsables()
        cboResponsable.Items.Clear()
        ' Opción "Propio / privado" arriba + el resto del directorio
        cboResponsable.Items.Add(New ItemResp() With {
                .Id = 0, .Tipo = "P", .Texto = "— Propio / privado —"})
        Dim conTipo As Boolean = False
        Try
            Using cn As New MySqlConnection(BDTools.cnString)
                cn.Open()
                Dim sql As String =
                    "SELECT id, RazonSocial, RUC, COALESCE(tipo,'T') AS tipo FROM tbl_transp_empresas " &
                    "WHERE Estado=1 ORDER BY (COALESCE(tipo,'T')='P') DESC, RazonSocial"
                Using cmd As New MySqlCommand(sql, cn)
                    Using dr = cmd.ExecuteReader()
                        Do While dr.Read()
                            ' The value is normalised to upper case with no spaces, so " p "
                            ' matches "P" in EtiquetaTipo and ActualizarModalidad.
                            Dim tipo As String = dr("tipo").ToString().Trim().ToUpper()
                            Dim razon As String = If(IsDBNull(dr("RazonSocial")), "", dr("RazonSocial").ToString())
                            cboResponsable.Items.Add(New ItemResp() With {
                                .Id = Convert.ToInt32(dr("id")),
                                .Tipo = If(tipo = "", "T", tipo),
                                .Ruc = If(IsDBNull(dr("RUC")), "", dr("RUC").ToString()),
                                .Razon = razon,
                                .Texto = razon & "  [" & EtiquetaTipo(tipo) & "]"})
                        Loop
                    End Using
                End Using
            End Using
            ' Set only if the whole first query completes, and that alone decides whether the
            ' fallback runs.
            conTipo = True
        Catch
        End Try
        If Not conTipo Then
            ' Columna `tipo` aún no existe: cargar sin clasificar (todos a transporte)
            Try
                Using cn As New MySqlConnection(BDTools.cnString)
                    cn.Open()
                    Using cmd As New MySqlCommand(
                        "SELECT id, RazonSocial, RUC FROM tbl_transp_empresas WHERE Estado=1 ORDER BY RazonSocial", cn)
                        Using dr = cmd.ExecuteReader()
                            Do While dr.Read()
                                Dim razon As String = If(IsDBNull(dr("RazonSocial")), "", dr("RazonSocial").ToString())
                                cboResponsable.Items.Add(New ItemResp() With {
                                    .Id = Convert.ToInt32(dr("id")),
                                    .Tipo = "T",
                                    .Ruc = If(IsDBNull(dr("RUC")), "", dr("RUC").ToString()),
                                    .Razon = razon,
                                    .Texto = razon & "  [Público]"})
                            Loop
                        End Using
                    End Using
                End Using
            Catch ex As Exception
                MessageBox.Show("No se pudieron cargar los responsables: " & ex.Message,
                                "Tramo", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' Only in edit mode: with the list missing, the preselection falls back to the
                ' placeholder, so accepting would save the leg with a 0 responsible.
                If _editar IsNot Nothing Then btnAceptar.Enabled = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Uses the same two-step pattern as CargarResponsables. The first query also reads the
    ''' vehicle's linked company, and the fallback omits that column.
    ''' </summary>
    Private Sub CargarVehiculos()
        cboVehiculo.Items.Clear()
        cboVehiculo.Items.Add(New ItemVeh() With {.Id = 0, .Texto = "— Sin vehículo —"})
        Dim conTransp As Boolean = False
        Try
            Using cn As New MySqlConnection(BDTools.cnString)
                cn.Open()
                Using cmd As New MySqlCommand(
                    "SELECT id, Placa, id_transp_emp FROM tbl_movilidades " &
                    "WHERE Estado=1 ORDER BY Placa", cn)
                    Using dr = cmd.ExecuteReader()
                        Do While dr.Read()
                            cboVehiculo.Items.Add(New ItemVeh() With {
                                .Id = Convert.ToInt32(dr("id")),
                                .Placa = If(IsDBNull(dr("Placa")), "", dr("Placa").ToString()),
                                .IdTranspEmp = If(IsDBNull(dr("id_transp_emp")), 0, Convert.ToInt32(dr("id_transp_emp"))),
                                .Texto = If(IsDBNull(dr("Placa")), "", dr("Placa").ToString())})
                        Loop
                    End Using
                End Using
            End Using
            conTransp = True
        Catch
        End Try
        ' In this branch IdTranspEmp keeps its default of 0 for every vehicle, so vehicle
        ' selection never auto-fills the responsible.
        If Not conTransp Then
            ' Esquema sin la columna id_transp_emp: cargar vehículos igual
            Try
                Using cn As New MySqlConnection(BDTools.cnString)
                    cn.Open()
                    Using cmd As New MySqlCommand(
                        "SELECT id, Placa FROM tbl_movilidades WHERE Estado=1 ORDER BY Placa", cn)
                        Using dr = cmd.ExecuteReader()
                            Do While dr.Read()
                                cboVehiculo.Items.Add(New ItemVeh() With {
                                    .Id = Convert.ToInt32(dr("id")),
                                    .Placa = If(IsDBNull(dr("Placa")), "", dr("Placa").ToString()),
                                    .Texto = If(IsDBNull(dr("Placa")), "", dr("Placa").ToString())})
                            Loop
                        End Using
                    End Using
                End Using
            Catch ex As Exception
                MessageBox.Show("No se pudieron cargar los vehículos: " & ex.Message,
                                "Tramo", MessageBoxButtons.OK, MessageBoxIcon.Error)
                If _editar IsNot Nothing Then btnAceptar.Enabled = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Unlike the other two loaders there is only one query, so any failure goes straight to the
    ''' message.
    ''' </summary>
    Private Sub CargarChoferes()
        cboChofer.Items.Clear()
        cboChofer.Items.Add(New ItemChofer() With {.Id = 0, .Texto = "— Sin chofer —"})
        Try
            Using cn As New MySqlConnection(BDTools.cnString)
                cn.Open()
                Using cmd As New MySqlCommand(
                    "SELECT id, Nombres FROM tbl_transportistas WHERE estado=1 ORDER BY Nombres", cn)
                    Using dr = cmd.ExecuteReader()
                        Do While dr.Read()
                            Dim nom As String = If(IsDBNull(dr("Nombres")), "", dr("Nombres").ToString())
                            cboChofer.Items.Add(New ItemChofer() With {
                                .Id = Convert.ToInt32(dr("id")), .Nombre = nom, .Texto = nom})
                        Loop
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show("No se pudieron cargar los choferes: " & ex.Message,
                            "Tramo", MessageBoxButtons.OK, MessageBoxIcon.Error)
            If _editar IsNot Nothing Then btnAceptar.Enabled = False
        End Try
    End Sub

    ''' <summary>
    ''' Maps "P" to Propia and "A" to Agencia. Nothing, "", "T" or any other code maps to Público;
    ''' If(t, "") prevents a null reference.
    ''' </summary>
    Private Function EtiquetaTipo(t As String) As String
        Select Case (If(t, "")).Trim().ToUpper()
            Case "P" : Return "Propia"
            Case "A" : Return "Agencia"
            Case Else : Return "Público"
        End Select
    End Function

    ''' <summary>
    ''' Searches linearly by Id and selects the first match, or the placeholder if none matches.
    ''' Changing SelectedIndex raises the handler, which recomputes the modality.
    ''' </summary>
    Private Sub SeleccionarResponsable(id As Integer)
        For i As Integer = 0 To cboResponsable.Items.Count - 1
            Dim it As ItemResp = TryCast(cboResponsable.Items(i), ItemResp)
            If it IsNot Nothing AndAlso it.Id = id Then
                cboResponsable.SelectedIndex = i
                Return
            End If
        Next
        cboResponsable.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Same search as SeleccionarResponsable. When the flag is off, selecting a vehicle can also
    ''' trigger cboVehiculo_SelectedIndexChanged.
    ''' </summary>
    Private Sub SeleccionarVehiculo(id As Integer)
        For i As Integer = 0 To cboVehiculo.Items.Count - 1
            Dim it As ItemVeh = TryCast(cboVehiculo.Items(i), ItemVeh)
            If it IsNot Nothing AndAlso it.Id = id Then
                cboVehiculo.SelectedIndex = i
                Return
            End If
        Next
        cboVehiculo.SelectedIndex = 0
    End Sub

    Private Sub SeleccionarChofer(id As Integer)
        For i As Integer = 0 To cboChofer.Items.Count - 1
            Dim it As ItemChofer = TryCast(cboChofer.Items(i), ItemChofer)
            If it IsNot Nothing AndAlso it.Id = id Then
                cboChofer.SelectedIndex = i
                Return
            End If
        Next
        cboChofer.SelectedIndex = 0
    End Sub

    ' ── Modalidad SUNAT automática (derivada, no se elige) ──
    '   privado -> 02 ; empresa de transporte / agencia -> 01
    ' Ademas: con una AGENCIA no se transporta en movilidad propia,
    ' por eso se desactiva el vehiculo y el chofer.
    Private Sub ActualizarModalidad()
        ' With nothing selected, tipo is treated as "P", so the label shows private (02) and both
        ' combos stay enabled.
        Dim ir As ItemResp = TryCast(cboResponsable.SelectedItem, ItemResp)
        Dim tipo As String = If(ir IsNot Nothing, ir.Tipo, "P")
        ' Example: tipo "A" gives esPub True and label 01, and esAgencia True then disables
        ' vehicle and driver. Tipo "P" gives 02 with both enabled.
        Dim esPub As Boolean = (tipo = "T" OrElse tipo = "A")
        If esPub Then
            lblModalidad.Text = "🚚 Público (01)"
            lblModalidad.BackColor = Color.FromArgb(255, 244, 220)
            lblModalidad.ForeColor = Color.FromArgb(133, 79, 11)
        Else
            lblModalidad.Text = "🏠 Privado (02)"
            lblModalidad.BackColor = Color.FromArgb(225, 245, 238)
            lblModalidad.ForeColor = Color.FromArgb(15, 110, 86)
        End If
        Dim esAgencia As Boolean = (tipo = "A")
        cboVehiculo.Enabled = Not esAgencia
        cboChofer.Enabled = Not esAgencia
        ' Outside loading, switching to an agency also clears any vehicle and driver already
        ' chosen, so Aceptar cannot save them with an agency.
        If esAgencia AndAlso Not _cargandoUI Then
            cboVehiculo.SelectedIndex = 0
            cboChofer.SelectedIndex = 0
        End If
    End Sub

    Private Sub cboResponsable_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboResponsable.SelectedIndexChanged
        ActualizarModalidad()
    End Sub

    Private Sub cboVehiculo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboVehiculo.SelectedIndexChanged
        ' Si el responsable está en "Propio / privado", alinearlo con el
        ' transportista del vehículo elegido; si ya hay uno puesto, no se toca.
        If _cargandoUI Then Exit Sub
        Dim iv As ItemVeh = TryCast(cboVehiculo.SelectedItem, ItemVeh)
        ' Placeholder rows and vehicles without a linked company leave the responsible unchanged.
        If iv Is Nothing OrElse iv.Id = 0 OrElse iv.IdTranspEmp <= 0 Then Exit Sub
        Dim ir As ItemResp = TryCast(cboResponsable.SelectedItem, ItemResp)
        ' Example: a vehicle linked to company 7 while the responsible is the placeholder selects
        ' company 7. If 7 is not in the list, the responsible stays at the placeholder.
        If ir Is Nothing OrElse ir.Id = 0 Then
            SeleccionarResponsable(iv.IdTranspEmp)
        End If
    End Sub

    ' ── Aceptar / Cancelar ───────────────────────────────────
    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        Dim ir As ItemResp = TryCast(cboResponsable.SelectedItem, ItemResp)
        Dim iv As ItemVeh = TryCast(cboVehiculo.SelectedItem, ItemVeh)
        Dim ic As ItemChofer = TryCast(cboChofer.SelectedItem, ItemChofer)
        ' Id > 0 excludes the placeholders, and it also guards every ir and iv access below.
        Dim tieneResp As Boolean = (ir IsNot Nothing AndAlso ir.Id > 0)
        Dim tieneVeh As Boolean = (iv IsNot Nothing AndAlso iv.Id > 0)
        ' Basta un RESPONSABLE (transportista) o un VEHÍCULO; no es obligatorio tener los dos.
        If Not tieneResp AndAlso Not tieneVeh Then
            MessageBox.Show("Indica al menos un responsable (transportista) o un vehículo para el tramo.",
                            "Tramo", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            cboResponsable.Focus() : Exit Sub
        End If
        Dim t As New Tramo()
        ' The placeholder has Tipo "P", so a leg with only a vehicle gets modality "02", matching
        ' the label.
        Dim tipoR As String = If(ir IsNot Nothing, ir.Tipo, "P")
        ' Modalidad SUNAT automática: privado -> 02 ; empresa -> 01
        t.Modalidad = If(tipoR = "T" OrElse tipoR = "A", "01", "02")
        ' Fields for an unchosen responsible or vehicle get 0 and empty strings, not Nothing.
        t.IdTranspEmp = If(tieneResp, ir.Id, 0)
        t.RucTransp = If(tieneResp, ir.Ruc, "")
        t.RazonTransp = If(tieneResp, ir.Razon, "")
        t.IdCamion = If(tieneVeh, iv.Id, 0)
        t.Placa = If(tieneVeh, iv.Placa, "")
        ' The driver is optional. When none is chosen, IdChofer and ChoferNombre keep whatever
        ' defaults the new Tramo has.
        If ic IsNot Nothing AndAlso ic.Id > 0 Then
            t.IdChofer = ic.Id : t.ChoferNombre = ic.Nombre
        End If
        t.PuntoPartida = txtPartida.Text.Trim()
        t.PuntoLlegada = txtLlegada.Text.Trim()
        ' .Date drops the time of day, so only the calendar date is stored.
        t.FechaTraslado = dtpFecha.Value.Date
        t.RecogeNombre = txtRecogeNombre.Text.Trim()
        t.RecogeDoc = txtRecogeDoc.Text.Trim()
        t.RecogeTelefono = txtRecogeTel.Text.Trim()
        ' Resultado is a fresh object, so Orden is the only value copied from _editar that the
        ' form does not show.
        If _editar IsNot Nothing Then t.Orden = _editar.Orden   ' conservar el orden al editar
        Resultado = t
        ' Setting DialogResult is what tells the caller to read Resultado.
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        ' Resultado stays Nothing on cancel, so the caller keeps the original leg.
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

End Class
