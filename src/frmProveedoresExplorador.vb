' A docked window that lists suppliers from ProveedorRepository, filtered by a search text and an
' active-only checkbox, and launches editing, SUNAT lookups and an SIRE import. Cargar is the
' single refresh path: filter changes, closing the edit dialog and each finished sync all call it,
' and it rebuilds the ListView from a fresh DataTable. Each row keeps the supplier id in its Tag
' and the RUC in its second column, and IdSeleccionado and RucSeleccionado read them back from
' there. Long operations run on the UI thread and report progress through the status label.
Imports System.Data

''' <summary>
''' Explorador/maestro de proveedores: búsqueda por RUC/razón social, alta y edición.
''' </summary>
Public Class frmProveedoresExplorador
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ''' <summary>
    ''' One repository instance serves every operation of the form and lives as long as the form.
    ''' </summary>
    Private ReadOnly _repo As New ProveedorRepository
    Private _lv As ListView
    Private _txtFiltro As TextBox
    Private _chkSoloActivos As CheckBox
    Private _ts As ToolStrip
    ''' <summary>
    ''' Shows the row count after each Cargar, and doubles as progress text during the SIRE import
    ''' and the batch SUNAT sync until the next Cargar overwrites it.
    ''' </summary>
    Private _lblTotal As ToolStripStatusLabel

    Public Sub New()
        Me.Text = "Proveedores"
        Me.Size = New Size(1020, 580)
        ' InicializarUI must run first because Cargar reads _txtFiltro, _chkSoloActivos, _lv and
        ' _lblTotal.
        InicializarUI()
        Cargar()
    End Sub

    Private Sub InicializarUI()
        _ts = New ToolStrip With {.Dock = DockStyle.Top, .GripStyle = ToolStripGripStyle.Hidden,
                                 .RenderMode = ToolStripRenderMode.System, .AutoSize = False, .Height = 36,
                                 .ImageScalingSize = New Size(16, 16)}
        Dim btnNuevo As New ToolStripButton("➕ &Nuevo") With {.DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True, .ForeColor = Color.FromArgb(30, 64, 175)}
        Dim btnEditar As New ToolStripButton("✏ &Editar") With {.DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True, .ForeColor = Color.FromArgb(30, 64, 175)}
        Dim btnSunatRuc As New ToolStripButton("🌐 Sincronizar SUNAT") With {.DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True, .ForeColor = Color.FromArgb(0, 121, 91), .ToolTipText = "Consulta datos del RUC en SUNAT y actualiza el proveedor seleccionado"}
        Dim btnSunatTodos As New ToolStripButton("📥 Sincronizar todos sin dirección") With {.DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True, .ForeColor = Color.FromArgb(0, 121, 91), .ToolTipText = "Consulta SUNAT y completa los datos de todos los proveedores activos sin dirección"}
        Dim btnImportarSire As New ToolStripButton("🔗 Importar y enlazar del SIRE") With {.DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True, .ForeColor = Color.FromArgb(0, 90, 158), .ToolTipText = "Da de alta los RUC del registro de compras que falten en la maestra y enlaza los documentos que quedaron sin proveedor"}
        Dim btnRefrescar As New ToolStripButton("⟳ &Refrescar") With {.DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = True}
        ' Id 0 makes AbrirEditor use the parameterless editor constructor, which is the path for a
        ' new supplier.
        AddHandler btnNuevo.Click, Sub() AbrirEditor(0)
        ' With no selection IdSeleccionado returns 0, so this button then opens the same blank
        ' editor as Nuevo.
        AddHandler btnEditar.Click, Sub() AbrirEditor(IdSeleccionado())
        AddHandler btnSunatRuc.Click, Sub() SincronizarSunatSeleccionado()
        AddHandler btnSunatTodos.Click, Sub() SincronizarSunatTodos()
        AddHandler btnImportarSire.Click, Sub() ImportarYEnlazarDesdeSire()
        AddHandler btnRefrescar.Click, Sub() Cargar()
        _ts.Items.AddRange({btnNuevo, btnEditar, New ToolStripSeparator, btnSunatRuc, btnSunatTodos, New ToolStripSeparator, btnImportarSire, New ToolStripSeparator, btnRefrescar})

        Dim panelFiltro As New Panel With {.Dock = DockStyle.Top, .Height = 44, .BackColor = Color.FromArgb(248, 250, 252), .Padding = New Padding(10, 8, 10, 8)}
        Dim flow As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.LeftToRight, .WrapContents = False}
        flow.Controls.AddRange({New Label With {.Text = "Buscar (RUC, nombre, código):", .AutoSize = True, .Margin = New Padding(0, 7, 6, 0), .Font = New Font("Segoe UI", 9.0F, FontStyle.Bold)}, New TextBox()})
        ' The TextBox was added without a name as the second element of the AddRange array, so it
        ' is fetched back by index 1; reordering that array breaks this cast.
        _txtFiltro = DirectCast(flow.Controls(1), TextBox)
        _txtFiltro.Width = 320
        _txtFiltro.Margin = New Padding(0, 4, 16, 0)
        _txtFiltro.Font = New Font("Segoe UI", 9.5F)
        ' Every keystroke runs a full repository query and rebuilds the list.
        AddHandler _txtFiltro.TextChanged, Sub() Cargar()
        _chkSoloActivos = New CheckBox With {.Text = "Solo activos", .Checked = True, .AutoSize = True, .Margin = New Padding(0, 7, 0, 0)}
        AddHandler _chkSoloActivos.CheckedChanged, Sub() Cargar()
        flow.Controls.Add(_chkSoloActivos)
        panelFiltro.Controls.Add(flow)

        _lv = New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True,
                                .MultiSelect = False, .GridLines = True, .HideSelection = False,
                                .Font = New Font("Segoe UI", 9.5F), .BorderStyle = BorderStyle.FixedSingle,
                                .BackColor = Color.White}
        ' Column order matters: RucSeleccionado reads SubItems(1), the RUC column, which Cargar
        ' fills from the field "rfc".
        _lv.Columns.Add("Código", 90)
        _lv.Columns.Add("RUC", 100)
        _lv.Columns.Add("Nombre", 320)
        _lv.Columns.Add("Tipo", 100)
        _lv.Columns.Add("Teléfono", 110)
        _lv.Columns.Add("Email", 180)
        _lv.Columns.Add("Estado", 80)
        ' Unlike the Editar button, a double-click only opens the editor when a row is selected.
        AddHandler _lv.DoubleClick, Sub(s, e) If _lv.SelectedItems.Count > 0 Then AbrirEditor(IdSeleccionado())

        Dim status As New StatusStrip()
        _lblTotal = New ToolStripStatusLabel("0 proveedores")
        status.Items.Add(_lblTotal)

        ' Docking is laid out from the last-added control back to the first. The status strip is
        ' placed at the bottom, the toolbar at the top, the filter panel below the toolbar, and
        ' the Fill list takes the remaining space.
        Me.Controls.Add(_lv)
        Me.Controls.Add(panelFiltro)
        Me.Controls.Add(_ts)
        Me.Controls.Add(status)
    End Sub

    ''' <summary>
    ''' Runs the query with the current filter text and checkbox state, then replaces all list
    ''' items. Any failure is logged and shown instead of being raised to the caller.
    ''' </summary>
    Private Sub Cargar()
        Try
            Dim dt As DataTable = _repo.Listar(_txtFiltro.Text, _chkSoloActivos.Checked)
            _lv.BeginUpdate()
            _lv.Items.Clear()
            For Each r As DataRow In dt.Rows
                ' A null "activo" counts as 0, and only the value 1 renders as ACTIVO; for
                ' example, 2 shows INACTIVO in grey.
                Dim activo As Integer = If(r.IsNull("activo"), 0, Convert.ToInt32(r("activo")))
                Dim it As New ListViewItem(If(r.IsNull("codigo_proveedor"), "", r("codigo_proveedor").ToString()))
                it.SubItems.Add(If(r.IsNull("rfc"), "", r("rfc").ToString()))
                it.SubItems.Add(If(r.IsNull("nombre"), "", r("nombre").ToString()))
                it.SubItems.Add(If(r.IsNull("tipo_proveedor"), "", r("tipo_proveedor").ToString()))
                it.SubItems.Add(If(r.IsNull("telefono"), "", r("telefono").ToString()))
                it.SubItems.Add(If(r.IsNull("email"), "", r("email").ToString()))
                Dim subEstado = it.SubItems.Add(If(activo = 1, "ACTIVO", "INACTIVO"))
                subEstado.ForeColor = If(activo = 1, Color.FromArgb(22, 163, 74), Color.FromArgb(120, 120, 120))
                ' A null id is stored as 0, which IdSeleccionado treats like no selection. Editing
                ' such a row opens a new-supplier editor, and SUNAT sync refuses it.
                it.Tag = If(r.IsNull("id_proveedor"), 0, Convert.ToInt32(r("id_proveedor")))
                _lv.Items.Add(it)
            Next
            _lv.EndUpdate()
            _lblTotal.Text = $"{dt.Rows.Count} proveedor(es)"
        Catch ex As Exception
            EventLogHelper.LogError("frmProveedoresExplorador.Cargar", ex, Nothing)
            MessageBox.Show(Me, $"No se pudo cargar la lista: {ex.Message}", "Proveedores", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Returns 0 when nothing is selected; callers use 0 as the "none/new" marker.
    ''' </summary>
    Private Function IdSeleccionado() As Integer
        If _lv.SelectedItems.Count = 0 Then Return 0
        Return Convert.ToInt32(_lv.SelectedItems(0).Tag)
    End Function

    ''' <summary>RUC del proveedor seleccionado en el listado ("" si no hay selección).</summary>
    Private Function RucSeleccionado() As String
        If _lv.SelectedItems.Count = 0 Then Return ""
        ' Trimmed so that padding in the stored value does not fail the 11-character check in
        ' SincronizarSunatSeleccionado.
        Return _lv.SelectedItems(0).SubItems(1).Text.Trim()
    End Function

    Private Sub AbrirEditor(id As Integer)
        ' The Using block disposes the modal dialog once it closes. Cargar then runs whatever the
        ' dialog result, so a cancelled edit also reloads the list.
        Using dlg As frmEditarProveedor = If(id = 0, New frmEditarProveedor(), New frmEditarProveedor(id))
            dlg.ShowDialog(Me)
        End Using
        Cargar()
    End Sub

    ''' <summary>
    ''' Migración controlada desde el SIRE: recupera los RUC originales de las razones
    ''' sociales del registro de compras, da de alta como proveedores los que falten en
    ''' la maestra y enlaza los documentos que quedaron sin proveedor. No sobreescribe
    ''' el proveedor ya enlazado de ningún documento.
    ''' </summary>
    Private Sub ImportarYEnlazarDesdeSire()
        Dim pendientes As Integer
        Try
            ' Counting first means a database failure aborts before any data is changed.
            pendientes = _repo.ContarComprasSinEnlazar()
        Catch ex As Exception
            EventLogHelper.LogError("frmProveedoresExplorador.ImportarYEnlazarDesdeSire", ex, Nothing)
            MessageBox.Show(Me, "No se pudo consultar el registro de compras: " & ex.Message, "Importar del SIRE", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try

        ' With nothing pending, the import and linking steps are skipped entirely.
        If pendientes = 0 Then
            MessageBox.Show(Me, "No hay documentos de compra sin proveedor enlazado.", "Importar del SIRE", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        If MessageBox.Show(Me,
                $"Hay {pendientes:N0} documento(s) de compra sin proveedor enlazado.{vbCrLf}{vbCrLf}" &
                "Se dará de alta en la maestra los RUC que falten y se enlazarán los documentos." & vbCrLf &
                "No se modifica ningún dato del documento salvo el proveedor." & vbCrLf & vbCrLf &
                "¿Continuar?",
                "Importar y enlazar del SIRE",
                MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return

        Try
            ' The cursor and status label are set inside the Try so that the Finally restores the
            ' cursor on every exit.
            Cursor = Cursors.WaitCursor
            _lblTotal.Text = "Recuperando RUC desde el SIRE..."
            ' The work is synchronous on the UI thread, so DoEvents lets the new label paint. It
            ' also processes pending clicks, so toolbar buttons stay usable while this runs.
            Application.DoEvents()

            ' The steps run in the order the summary describes: recover RUCs, create missing
            ' suppliers, then link documents. Each count returned feeds the final message.
            Dim rucsRecuperados As Integer = _repo.RecuperarRucDesdeSire()

            _lblTotal.Text = "Dando de alta proveedores nuevos..."
            Application.DoEvents()
            Dim nuevos As Integer = _repo.ImportarProveedoresDesdeCompras()

            _lblTotal.Text = "Enlazando documentos..."
            Application.DoEvents()
            Dim enlazados As Integer = _repo.EnlazarComprasSinProveedor()

            ' Recounting after linking gives the number left over. For example, 120 pending with
            ' 100 linked leaves 20, which triggers the breakdown below.
            Dim pendientesRestantes As Integer = _repo.ContarComprasSinEnlazar()
            Cargar()

            Dim msg As String =
                $"RUC recuperados del SIRE: {rucsRecuperados:N0}{vbCrLf}" &
                $"Proveedores dados de alta: {nuevos:N0}{vbCrLf}" &
                $"Documentos enlazados: {enlazados:N0}"

            If pendientesRestantes > 0 Then
                msg &= $"{vbCrLf}{vbCrLf}Quedan {pendientesRestantes:N0} documento(s) sin enlazar:"
                Try
                    ' Expected to return rows with "motivo" and "docs" columns, one line per
                    ' reason in the message.
                    Dim dtMotivos As DataTable = _repo.ContarNoEnlazables()
                    If dtMotivos IsNot Nothing Then
                        For Each fila As DataRow In dtMotivos.Rows
                            msg &= $"{vbCrLf}   • {fila("motivo").ToString()}: {Convert.ToInt32(fila("docs")).ToString("N0")}"
                        Next
                    End If
                Catch
                    ' El detalle es informativo; no debe bloquear el cierre del proceso.
                End Try
                ' Explains the remaining cases to the user whenever any documents stay unlinked,
                ' whether or not the breakdown query succeeded.
                msg &= $"{vbCrLf}{vbCrLf}" &
                       "Los de importación no tienen RUC peruano y es correcto que queden así. " &
                       "Los duplicados requieren decidir cuál documento es el válido."
            End If

            ' New suppliers only carry RUC and name, so the message points to the batch SUNAT
            ' sync, which selects suppliers without an address.
            If nuevos > 0 Then
                msg &= $"{vbCrLf}{vbCrLf}Los proveedores nuevos entraron solo con RUC y razón social. " &
                       "Use «Sincronizar todos sin dirección» para completarlos con datos de SUNAT."
            End If

            MessageBox.Show(Me, msg, "Importar y enlazar del SIRE", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            EventLogHelper.LogError("frmProveedoresExplorador.ImportarYEnlazarDesdeSire", ex, Nothing)
            MessageBox.Show(Me, "Error al importar o enlazar: " & ex.Message, "Importar del SIRE", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>Consulta datos del RUC en SUNAT (API de consulta) y actualiza el proveedor seleccionado.</summary>
    Private Async Sub SincronizarSunatSeleccionado()
        ' Both the id and the RUC text are required. A row with a stored id of 0 or a blank RUC
        ' column is rejected here.
        Dim idProv As Integer = IdSeleccionado()
        Dim ruc As String = RucSeleccionado()
        If idProv = 0 OrElse String.IsNullOrWhiteSpace(ruc) Then
            MessageBox.Show(Me, "Seleccione un proveedor con RUC.", "Sincronizar SUNAT", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        ' Only the length is checked before querying; the characters themselves are not validated.
        If ruc.Length <> 11 Then
            MessageBox.Show(Me, "El RUC debe tener 11 dígitos.", "Sincronizar SUNAT", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Try
            Me.Cursor = Cursors.WaitCursor
            ' Await returns control to the message loop during the request. The Try around it
            ' catches failures that an Async Sub would otherwise not pass to any caller.
            Dim ri = Await RucApiClient.ConsultarAsync(ruc)
            If ri Is Nothing OrElse Not ri.Exitoso Then
                ' A null result and an unsuccessful result are handled alike. The null-conditional
                ' ?. guards MensajeError when ri is Nothing.
                MessageBox.Show(Me, "No se obtuvo respuesta: " & If(ri?.MensajeError, "(sin detalle)"), "Sincronizar SUNAT", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
            ' Prefers the full address and falls back to the fiscal address when the full one is
            ' null or empty.
            Dim direccion As String = If(Not String.IsNullOrEmpty(ri.DireccionCompleta), ri.DireccionCompleta, ri.DireccionFiscal)
            ' Writes the SUNAT name and address onto the selected supplier id, then the list is
            ' reloaded to show the change.
            _repo.ActualizarDesdeSunat(idProv, ri.RazonSocial, direccion)
            MessageBox.Show(Me, $"✅ Actualizado:{vbCrLf}{ri.RazonSocial}{vbCrLf}{direccion}", "Sincronizar SUNAT", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Cargar()
        Catch ex As Exception
            EventLogHelper.LogError("frmProveedoresExplorador.SincronizarSunat", ex, ruc)
            MessageBox.Show(Me, "Error al consultar SUNAT: " & ex.Message, "Sincronizar SUNAT", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Also runs after the early Return on an unsuccessful response, so the wait cursor is
            ' always cleared.
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>Sincroniza en lote todos los proveedores activos con RUC pero sin dirección usando SUNAT.</summary>
    Private Async Sub SincronizarSunatTodos()
        Dim dt As DataTable
        Try
            ' A query failure is reported, and the batch stops before any SUNAT call.
            dt = _repo.ListarSinDireccion()
        Catch ex As Exception
            EventLogHelper.LogError("frmProveedoresExplorador.SincronizarSunatTodos", ex, Nothing)
            MessageBox.Show(Me, "No se pudo consultar los proveedores: " & ex.Message, "Sincronizar SUNAT (lote)", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            MessageBox.Show(Me, "No hay proveedores con RUC sin dirección.", "Sincronizar SUNAT (lote)", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' The total is fixed from the rows fetched now and drives both the confirmation text and
        ' the progress counter.
        Dim total As Integer = dt.Rows.Count
        If MessageBox.Show(Me, $"Se consultarán {total} proveedor(es) en SUNAT. Esto puede tomar varios minutos.{vbCrLf}¿Continuar?", "Sincronizar SUNAT (lote)", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return

        Dim actualizados As Integer = 0
        Dim errores As Integer = 0

        Try
            Me.Cursor = Cursors.WaitCursor
            For Each row As DataRow In dt.Rows
                Dim idProv As Integer = Convert.ToInt32(row("id_proveedor"))
                Dim ruc As String = row("rfc").ToString().Trim()
                ' Shows the 1-based position of the current row. For example, after 3 updates and
                ' 1 error it shows 5/total.
                _lblTotal.Text = $"Sincronizando {actualizados + errores + 1}/{total} — RUC {ruc}"
                Application.DoEvents()

                ' The per-row Try keeps the loop going. A thrown exception and an unsuccessful
                ' response both count as one error, and so does a failure in ActualizarDesdeSunat.
                Try
                    Dim ri = Await RucApiClient.ConsultarAsync(ruc)
                    If ri IsNot Nothing AndAlso ri.Exitoso Then
                        _repo.ActualizarDesdeSunat(idProv, ri.RazonSocial, If(Not String.IsNullOrEmpty(ri.DireccionCompleta), ri.DireccionCompleta, ri.DireccionFiscal))
                        actualizados += 1
                    Else
                        errores += 1
                    End If
                Catch
                    errores += 1
                End Try
            Next
        Finally
            ' The outer block has only a Finally, so the cursor is restored even if the loop stops
            ' early.
            Me.Cursor = Cursors.Default
        End Try

        ' Reloading replaces the last progress text in the status label with the new supplier
        ' count, before the summary is shown.
        Cargar()
        MessageBox.Show(Me, $"Listo.{vbCrLf}✅ Actualizados: {actualizados}{vbCrLf}⚠ Con error: {errores}", "Sincronizar SUNAT (lote)", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

End Class
