' Support code for the petty-cash (CajaChica) docking form: grid cell access that checks bounds,
' lookup dictionaries for document types and suppliers, MySQL command helpers bound to a
' transaction, the audit user name, the spending-limit indicator and the state combo. Lookups
' first try an exact dictionary key, then fall back to a substring scan of the cached lists. A
' state change flows from SelectedIndexChanged through CbEstado_CambioEstado, which checks the
' move against the allowed targets for _estadoCargado, may ask for an administrator PIN, and ends
' in AplicarBloqueoEstado to lock or unlock the inputs.
Imports MySql.Data.MySqlClient

Partial Public Class CajaChica
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

#Region "Helpers de acceso seguro al grid"

    ''' <summary>
    ''' True only when the grid exists, both indices are non-negative, and they fall inside the row
    ''' count, the column count and that row's cell count. The other helpers rely on this so that
    ''' bad indices give empty results or no-ops instead of exceptions.
    ''' </summary>
    Private Function CeldaExiste(rowIndex As Integer, colIndex As Integer) As Boolean
        If MGrid Is Nothing OrElse rowIndex < 0 OrElse colIndex < 0 Then Return False
        Return rowIndex < MGrid.Rows.Count AndAlso
               colIndex < MGrid.Columns.Count AndAlso
               MGrid.Rows(rowIndex).Cells.Count > colIndex
    End Function

    ''' <summary>
    ''' A missing cell, Nothing and DBNull all come back as an empty string, so callers cannot tell
    ''' an empty cell from an absent one. " 12.50 " comes back as "12.50".
    ''' </summary>
    Private Function ObtenerValorCelda(rowIndex As Integer, colIndex As Integer) As String
        If Not CeldaExiste(rowIndex, colIndex) Then Return String.Empty
        Dim c = MGrid.Rows(rowIndex).Cells(colIndex)
        If c Is Nothing OrElse c.Value Is Nothing OrElse IsDBNull(c.Value) Then Return String.Empty
        Return c.Value.ToString().Trim()
    End Function

    ''' <summary>
    ''' Invalid coordinates are ignored, and any exception from the assignment is swallowed, so the
    ''' caller gets no sign that the write failed.
    ''' </summary>
    Private Sub EstablecerValorCelda(rowIndex As Integer, colIndex As Integer, valor As Object)
        If Not CeldaExiste(rowIndex, colIndex) Then Return
        Try
            MGrid.Rows(rowIndex).Cells(colIndex).Value = valor
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Passes when the column count is at least TOTAL_COLUMNAS, so extra columns also count as
    ''' configured.
    ''' </summary>
    Private Function GridConfigurado() As Boolean
        Return MGrid IsNot Nothing AndAlso MGrid.Columns.Count >= TOTAL_COLUMNAS
    End Function

    ''' <summary>
    ''' Checks only the row range, not columns, and returns Nothing instead of throwing.
    ''' </summary>
    Private Function ObtenerFilaSegura(rowIndex As Integer) As DataGridViewRow
        If MGrid Is Nothing OrElse rowIndex < 0 OrElse rowIndex >= MGrid.Rows.Count Then Return Nothing
        Return MGrid.Rows(rowIndex)
    End Function

#End Region

#Region "Caché de tipos de documento"

    ''' <summary>
    ''' Rebuilds both indexes from _tiposDocumentoCache. Items with an empty key are left out of
    ''' that index, and a later duplicate overwrites an earlier one.
    ''' </summary>
    Private Sub IndexarTiposDocumento()
        _dicTipoDocPorId.Clear() : _dicTipoDocPorDesc.Clear()
        For Each tipo In _tiposDocumentoCache
            If Not String.IsNullOrEmpty(tipo.Id) Then _dicTipoDocPorId(tipo.Id) = tipo
            If Not String.IsNullOrEmpty(tipo.DescripcionUpper) Then _dicTipoDocPorDesc(tipo.DescripcionUpper) = tipo
        Next
    End Sub

    ''' <summary>
    ''' Adds or replaces one type without clearing, so it can extend an index already built by
    ''' IndexarTiposDocumento.
    ''' </summary>
    Private Sub IndexarTipo(tipo As TipoDocumentoCache)
        If tipo Is Nothing Then Return
        If Not String.IsNullOrEmpty(tipo.Id) Then _dicTipoDocPorId(tipo.Id) = tipo
        If Not String.IsNullOrEmpty(tipo.DescripcionUpper) Then _dicTipoDocPorDesc(tipo.DescripcionUpper) = tipo
    End Sub

    ''' <summary>
    ''' Keys are trimmed names with their stored casing; the last duplicate name wins.
    ''' </summary>
    Private Sub IndexarProveedores()
        _dicProveedorPorNombre.Clear()
        For Each p As ProveedorCache In _listaProveedores
            If Not String.IsNullOrEmpty(p.Nombre) Then _dicProveedorPorNombre(p.Nombre.Trim()) = p
        Next
    End Sub

    ''' <summary>
    ''' Tries an exact match on the trimmed, uppercased text, then returns the first cached type
    ''' whose description contains it. For example, " factura " misses an entry "FACTURA
    ''' ELECTRONICA" on exact match but hits it through Contains. List order decides between several
    ''' partial matches.
    ''' </summary>
    Private Function ObtenerIdTipoDocumento(descripcion As String) As String
        If String.IsNullOrEmpty(descripcion) Then Return String.Empty
        Dim descUp = descripcion.Trim().ToUpper()
        Dim tipo As TipoDocumentoCache = Nothing
        If _dicTipoDocPorDesc.TryGetValue(descUp, tipo) Then Return tipo.Id
        For Each t In _tiposDocumentoCache
            If t.DescripcionUpper.Contains(descUp) Then Return t.Id
        Next
        Return String.Empty
    End Function

    Private Function ObtenerDescripcionTipoDocumento(idTipo As String) As String
        If String.IsNullOrEmpty(idTipo) Then Return String.Empty
        Dim t As TipoDocumentoCache = Nothing
        If _dicTipoDocPorId.TryGetValue(idTipo, t) Then Return t.Descripcion
        Return String.Empty
    End Function

    ''' <summary>
    ''' Chr(0) serves as the "no prefix" result for an empty or unknown id.
    ''' </summary>
    Private Function ObtenerPrefijoTipoDocumento(idTipo As String) As Char
        If String.IsNullOrEmpty(idTipo) Then Return Chr(0)
        Dim t As TipoDocumentoCache = Nothing
        If _dicTipoDocPorId.TryGetValue(idTipo, t) Then Return t.Prefijo
        Return Chr(0)
    End Function

    ''' <summary>
    ''' Returns 0 when the name is empty or not found. After the trimmed exact lookup, it compares
    ''' uppercased names by substring, so "lima" matches the first supplier whose name contains
    ''' "LIMA".
    ''' </summary>
    Private Function ObtenerIdProveedor(nombreProveedor As String) As Integer
        If String.IsNullOrEmpty(nombreProveedor) Then Return 0
        Dim nom = nombreProveedor.Trim()
        Dim p As ProveedorCache = Nothing
        If _dicProveedorPorNombre.TryGetValue(nom, p) Then Return p.Id
        Dim nomUp = nom.ToUpper()
        For Each prov In _listaProveedores
            If prov.Nombre.ToUpper().Contains(nomUp) Then Return prov.Id
        Next
        Return 0
    End Function

    Private Function ExisteEnCache(idTipoDoc As String) As Boolean
        Return Not String.IsNullOrEmpty(idTipoDoc) AndAlso _dicTipoDocPorId.ContainsKey(idTipoDoc)
    End Function

    ''' <summary>
    ''' Prefers the id column. If that is empty, it resolves the visible description text, partial
    ''' matches included. The result is true only for a cached type flagged as factura or boleta.
    ''' </summary>
    Private Function EsTipoElectronico(rowIndex As Integer) As Boolean
        Dim idTipo = ObtenerValorCelda(rowIndex, COL_ID_TIPODOC)
        If String.IsNullOrEmpty(idTipo) Then idTipo = ObtenerIdTipoDocumento(ObtenerValorCelda(rowIndex, COL_TIPODOC))
        Dim tipo As TipoDocumentoCache = Nothing
        If Not String.IsNullOrEmpty(idTipo) AndAlso _dicTipoDocPorId.TryGetValue(idTipo, tipo) Then Return tipo.EsFactura OrElse tipo.EsBoleta
        Return False
    End Function

#End Region

#Region "Helpers de transacción MySQL"

    ''' <summary>
    ''' The command uses the transaction's own connection and transaction, so the statement joins
    ''' it, and commit or rollback stays with the caller. Returns the affected row count.
    ''' </summary>
    Private Function EjecutarNonQueryTx(tx As MySqlTransaction, sql As String, ParamArray prms() As MySqlParameter) As Integer
        Using cmd As New MySqlCommand(sql, tx.Connection, tx)
            If prms IsNot Nothing AndAlso prms.Length > 0 Then cmd.Parameters.AddRange(prms)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>
    ''' Returns the first column of the first row, as the same transaction sees it.
    ''' </summary>
    Private Function EjecutarScalarTx(tx As MySqlTransaction, sql As String, ParamArray prms() As MySqlParameter) As Object
        Using cmd As New MySqlCommand(sql, tx.Connection, tx)
            If prms IsNot Nothing AndAlso prms.Length > 0 Then cmd.Parameters.AddRange(prms)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Nothing becomes DBNull.Value, so the parameter is sent as SQL NULL.
    ''' </summary>
    Private Function P(nombre As String, valor As Object) As MySqlParameter
        Return New MySqlParameter(nombre, If(valor, System.DBNull.Value))
    End Function

#End Region

#Region "Usuario para auditoría"

    ''' <summary>
    ''' Uses the application login when it is not blank, otherwise the operating-system account
    ''' name.
    ''' </summary>
    Private Function UsuarioAuditoria() As String
        If Not String.IsNullOrWhiteSpace(BDTools._usuarioLogueado) Then Return BDTools._usuarioLogueado
        Return Environment.UserName
    End Function

#End Region

#Region "Controles extra: Límite y Estado"

    ''' <summary>
    ''' Any change to the budget, the due date or the delivered amount recalculates the indicator.
    ''' TxtEntregado is read-only and greyed, but its TextChanged still fires when code fills it.
    ''' </summary>
    Private Sub InicializarControlesExtra()
        AddHandler txtMontoLimite.KeyPress, AddressOf TextBox_KeyPress_SoloNumeros
        AddHandler txtMontoLimite.TextChanged, AddressOf LimiteControl_Changed
        AddHandler dtpFechaLimite.ValueChanged, AddressOf LimiteControl_Changed
        AddHandler TxtEntregado.TextChanged, AddressOf LimiteControl_Changed
        TxtEntregado.ReadOnly = True : TxtEntregado.TabStop = False
        TxtEntregado.BackColor = Color.FromArgb(238, 238, 238) : TxtEntregado.Cursor = Cursors.[Default]
        TxtUsuario.TabIndex = 0 : dtmoneda.TabIndex = 1 : cbEstado.TabIndex = 2 : TxtDesde.TabIndex = 3
        dtpFechaLimite.TabIndex = 4 : txtMontoLimite.TabIndex = 5 : TxtComent.TabIndex = 6 : MGrid.TabIndex = 7
    End Sub

    Private Sub LimiteControl_Changed(sender As Object, e As EventArgs)
        ActualizarIndicadorLimite()
    End Sub

    ''' <summary>
    ''' The effective limit is the lower of delivered and budget when both are positive. With only
    ''' delivered it is delivered. Without a positive delivered amount it shows a grey notice and
    ''' stops, even if a budget exists. Commas are stripped before parsing. Example: delivered 500,
    ''' budget 400, spent 350 gives a limit of 400, 50 available and 87.5 rounded to 88%, which
    ''' shows the orange warning.
    ''' </summary>
    Private Sub ActualizarIndicadorLimite()
        Dim entregado As Decimal, tieneEntregado As Boolean = Decimal.TryParse(TxtEntregado.Text.Replace(",", ""), entregado) AndAlso entregado > 0
        Dim presupuesto As Decimal, tienePresupuesto As Boolean = Decimal.TryParse(txtMontoLimite.Text.Replace(",", ""), presupuesto) AndAlso presupuesto > 0
        Dim limiteEfectivo As Decimal, textoReferencia As String
        If tieneEntregado AndAlso tienePresupuesto : limiteEfectivo = Math.Min(entregado, presupuesto) : textoReferencia = If(presupuesto < entregado, $"Presupuesto: S/ {Format(presupuesto, "##,##0.00")} (Entregado: S/ {Format(entregado, "##,##0.00")})", $"Entregado: S/ {Format(entregado, "##,##0.00")}")
        ElseIf tieneEntregado : limiteEfectivo = entregado : textoReferencia = $"Entregado: S/ {Format(entregado, "##,##0.00")}"
        Else : lblIndicadorLimite.Text = "⚠ Sin monto entregado" : lblIndicadorLimite.ForeColor = Color.Gray : Return
        End If
        ' Sums only rows that pass EsFilaValida and skips the new-row placeholder; amounts that
        ' fail to parse add nothing.
        Dim totalGasto As Decimal = 0
        For Each r As DataGridViewRow In MGrid.Rows
            If r.IsNewRow OrElse Not EsFilaValida(r.Index) Then Continue For
            Dim v = ObtenerValorCelda(r.Index, COL_MONTO) : Dim m As Decimal
            If Decimal.TryParse(v.Replace(",", ""), m) Then totalGasto += m
        Next
        Dim disponible = limiteEfectivo - totalGasto, porcentaje = If(limiteEfectivo > 0, Math.Round((totalGasto / limiteEfectivo) * 100, 0), 0D)
        ' The due date counts only when a budget exists, the picker's checkbox is checked and the
        ' date is before today.
        Dim fechaVencida = tienePresupuesto AndAlso dtpFechaLimite.Checked AndAlso dtpFechaLimite.Value.Date < DateTime.Today
        ' Precedence: expired date, then overspent, then at least 80% used, then the green normal
        ' state.
        If fechaVencida : lblIndicadorLimite.Text = $"⛔ FECHA VENCIDA | {textoReferencia}  Usado: S/ {Format(totalGasto, "##,##0.00")}  Disp: S/ {Format(disponible, "##,##0.00")}" : lblIndicadorLimite.ForeColor = Color.DarkRed
        ElseIf disponible < 0 : lblIndicadorLimite.Text = $"⛔ EXCEDIDO S/ {Format(Math.Abs(disponible), "##,##0.00")} | {textoReferencia}  Usado: S/ {Format(totalGasto, "##,##0.00")}" : lblIndicadorLimite.ForeColor = Color.DarkRed
        ElseIf porcentaje >= 80 : lblIndicadorLimite.Text = $"⚠ {porcentaje}% usado | {textoReferencia}  Disp: S/ {Format(disponible, "##,##0.00")}" : lblIndicadorLimite.ForeColor = Color.DarkOrange
        Else : lblIndicadorLimite.Text = $"✅ {textoReferencia}  Usado: S/ {Format(totalGasto, "##,##0.00")}  Disp: S/ {Format(disponible, "##,##0.00")} ({porcentaje}%)" : lblIndicadorLimite.ForeColor = Color.FromArgb(0, 130, 0)
        End If
    End Sub

    Private Sub PoblarEstados()
        cbEstado.Items.Clear()
        ' Each entry's key becomes the item value and its value becomes the displayed text.
        For Each kv In CajaChicaEstados.TodosLosEstados()
            cbEstado.Items.Add(New ComboBoxItem(kv.Value, kv.Key, Nothing))
        Next
    End Sub

    ''' <summary>
    ''' With nothing selected, it falls back to the state loaded from storage.
    ''' </summary>
    Private Function EstadoSeleccionado() As Integer
        Dim ci = TryCast(cbEstado.SelectedItem, ComboBoxItem)
        If ci IsNot Nothing Then Return Convert.ToInt32(ci.Value)
        Return _estadoCargado
    End Function

    ''' <summary>
    ''' Selects the item whose value equals code; if none matches, it selects the first item, and an
    ''' empty combo is left alone.
    ''' </summary>
    Private Sub SeleccionarEstado(code As Integer)
        For i = 0 To cbEstado.Items.Count - 1
            Dim ci = TryCast(cbEstado.Items(i), ComboBoxItem)
            If ci IsNot Nothing AndAlso Convert.ToInt32(ci.Value) = code Then cbEstado.SelectedIndex = i : Exit Sub
        Next
        If cbEstado.Items.Count > 0 Then cbEstado.SelectedIndex = 0
    End Sub

    Private Sub CbEstado_CambioEstado()
        ' Ignored until the form has loaded and while data is loading, so filling the combo does
        ' not trigger validation.
        If Not _formLoaded OrElse _isLoadingData Then Return
        Dim nuevo = EstadoSeleccionado()
        If nuevo = _estadoCargado Then AplicarBloqueoEstado() : Return
        ' The selection is allowed only if it appears in DestinosValidos for the loaded state;
        ' otherwise the combo is reverted and a warning is shown.
        If Not Array.IndexOf(CajaChicaEstados.DestinosValidos(_estadoCargado), nuevo) >= 0 Then RevertirEstadoCombo() : MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"No se puede pasar de '{CajaChicaEstados.NombreEstado(_estadoCargado)}' a '{CajaChicaEstados.NombreEstado(nuevo)}'.", MessageBoxEffects.MessageType.Warning) : Return
        ' Cleared on every change so that an authorization from an earlier selection does not
        ' carry over.
        _autorizadorCierre = ""
        ' Closing or annulling needs an administrator. The current user is recorded if they are
        ' one; otherwise a PIN dialog runs, and an empty result cancels the change.
        If nuevo = CajaChicaEstados.EST_CERRADA OrElse nuevo = CajaChicaEstados.EST_ANULADA Then
            If CajaChicaEstados.EsAdministradorActual() Then
                _autorizadorCierre = BDTools._usuarioLogueado
            Else
                Dim pin = CajaChicaEstados.PedirPinAdministrador(Me, If(String.IsNullOrWhiteSpace(LblNumero.Text), "Caja Chica (nueva)", "Caja Chica #" & LblNumero.Text), $"{CajaChicaEstados.AccionAuditoria(nuevo)} caja chica — requiere administrador")
                If String.IsNullOrEmpty(pin) Then RevertirEstadoCombo() : MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"'{CajaChicaEstados.NombreEstado(nuevo)}' requiere autorización de un ADMINISTRADOR.", MessageBoxEffects.MessageType.Warning) : Return
                _autorizadorCierre = pin
            End If
            AplicarBloqueoEstado()
        Else : AplicarBloqueoEstado()
        End If
    End Sub

    ''' <summary>
    ''' The handler is detached while reselecting, so this change made by code does not rerun
    ''' CbEstado_CambioEstado.
    ''' </summary>
    Private Sub RevertirEstadoCombo()
        RemoveHandler cbEstado.SelectedIndexChanged, AddressOf cbEstado_SelectedIndexChanged
        SeleccionarEstado(_estadoCargado)
        AddHandler cbEstado.SelectedIndexChanged, AddressOf cbEstado_SelectedIndexChanged
    End Sub

    Private Sub cbEstado_SelectedIndexChanged(sender As Object, e As EventArgs)
        CbEstado_CambioEstado()
    End Sub

    ''' <summary>
    ''' Locks everything when the selected state is not editable; TxtEntregado stays read-only in
    ''' every state. Save stays enabled when locked only if the selection differs from the loaded
    ''' state, so the state change itself can still be saved. A locked tab gets an amber background.
    ''' </summary>
    Private Sub AplicarBloqueoEstado()
        Dim estado = EstadoSeleccionado() : Dim bloqueado = Not CajaChicaEstados.EsEditable(estado)
        TxtEntregado.ReadOnly = True : TxtUsuario.ReadOnly = bloqueado : TxtComent.ReadOnly = bloqueado : TxtDesde.Enabled = Not bloqueado
        dtmoneda.Enabled = Not bloqueado : dtpFechaLimite.Enabled = Not bloqueado : txtMontoLimite.ReadOnly = bloqueado
        MGrid.ReadOnly = bloqueado : MGrid.AllowUserToAddRows = Not bloqueado : MGrid.AllowUserToDeleteRows = Not bloqueado
        btnSave.Enabled = Not bloqueado OrElse EstadoSeleccionado() <> _estadoCargado
        TabPage1.BackColor = If(bloqueado, Color.FromArgb(255, 243, 205), SystemColors.Control)
    End Sub

#End Region

End Class
