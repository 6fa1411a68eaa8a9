''' <summary>
''' Administración de las áreas de preparación (tipo = 2). Son los destinos a
''' los que llega una comanda de artículos. Aquí se crean, editan o
''' desactivan — no se borran, porque históricamente les cuelgan comandas y
''' pedidos. El reparto de productos a cada área se hace en el mantenimiento
''' de artículos (checklist).
''' </summary>
Public Class frmAreasPreparacion
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    Private _lista As ListView
    Private _bitacora As PanelActividad
    Private _resumen As ToolStripLabel
    Private _btnEditar As ToolStripButton
    Private _btnBaja As ToolStripButton

    Public Sub New()
        Text = "Áreas de preparación"
        Size = New Size(880, 520)
        ArmarInterfaz()
    End Sub

    Private Sub ArmarInterfaz()
        _lista = New ListView() With {
            .Dock = DockStyle.Fill,
            .View = View.Details,
            .FullRowSelect = True,
            .GridLines = False,
            .HideSelection = False,
            .MultiSelect = False,
            .Font = New Font("Segoe UI", 9.0!)
        }
        ' Column order matters: ResumirEstado reads sub-item 5 as the article count, and
        ' AlternarActiva reads sub-item 1 as the name and sub-item 6 as the state, so inserting or
        ' reordering columns here shifts those indices.
        _lista.Columns.Add("Código", 70, HorizontalAlignment.Right)
        _lista.Columns.Add("Área de preparación", 210)
        _lista.Columns.Add("Destino", 110)
        _lista.Columns.Add("Impresora", 200)
        _lista.Columns.Add("Atraso", 70, HorizontalAlignment.Right)
        _lista.Columns.Add("Artículos", 80, HorizontalAlignment.Right)
        _lista.Columns.Add("Estado", 80)
        ' Double-click goes through the same path as the Edit button, so with nothing selected it
        ' only posts a notice to the activity panel.
        AddHandler _lista.DoubleClick, Sub() Editar()
        AddHandler _lista.SelectedIndexChanged, Sub() AjustarBotones()
        Controls.Add(_lista)

        Dim tb As New ToolStrip() With {.Dock = DockStyle.Top, .GripStyle = ToolStripGripStyle.Hidden}
        ' Boton wires each click to its action, so the toolbar items carry their own handlers and
        ' need no shared click dispatcher.
        tb.Items.Add(Boton("&Nueva área", "prom_nueva.png", Color.FromArgb(13, 110, 106), AddressOf Nueva))
        _btnEditar = Boton("&Editar", "prom_editar.png", Color.FromArgb(30, 64, 175), AddressOf Editar)
        tb.Items.Add(_btnEditar)
        _btnBaja = Boton("&Activar / desactivar", "prom_cerrar.png", Color.FromArgb(180, 95, 6), AddressOf AlternarActiva)
        tb.Items.Add(_btnBaja)
        tb.Items.Add(New ToolStripSeparator())
        tb.Items.Add(Boton("&Refrescar", "prom_buscar.png", Color.FromArgb(30, 64, 175), AddressOf Cargar))
        tb.Items.Add(New ToolStripSeparator())
        tb.Items.Add(Boton("&Cerrar", "prom_cerrar.png", Color.FromArgb(120, 120, 120), Sub() Close()))
        _resumen = New ToolStripLabel("") With {.Alignment = ToolStripItemAlignment.Right, .ForeColor = Color.FromArgb(90, 100, 112)}
        tb.Items.Add(_resumen)
        Controls.Add(tb)
        ' WinForms docks controls from the back of the z-order forward, so the toolbar is brought
        ' to the front here and the Fill list is brought in front of everything at the end of this
        ' method, letting the list take only the space left over.
        tb.BringToFront()
        OCStandards.AplicarEstandarToolbar(tb)

        ' The activity panel is built before Load, because Cargar and every action report through
        ' it.
        _bitacora = New PanelActividad(Me, 96)
        _lista.BringToFront()
    End Sub

    Private Function Boton(texto As String, icono As String, color As Color, accion As Action) As ToolStripButton
        Dim b As New ToolStripButton(texto) With {
            .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText,
            .TextImageRelation = TextImageRelation.ImageBeforeText,
            .AutoSize = True,
            .ForeColor = color,
            .Image = OCStandards.Icono(icono)
        }
        ' A missing icon image falls back to a text-only button, so the button is not left with an
        ' empty image slot.
        If b.Image Is Nothing Then b.DisplayStyle = ToolStripItemDisplayStyle.Text
        AddHandler b.Click, Sub() accion()
        Return b
    End Function

    Private Sub frmAreasPreparacion_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Cargar()
    End Sub

    Public Sub Cargar()
        Try
            ' BeginUpdate is paired with EndUpdate in the Finally block, so repainting resumes
            ' even on the early Return below or on an exception.
            _lista.BeginUpdate()
            _lista.Items.Clear()
            ' The subquery counts article assignments per area, and areas with a null orden sort
            ' by their id, mixed in among the numbered ones.
            Dim ds = BDTools.CargaDS("SELECT a.id, a.Descripcion, a.destino, IFNULL(a.impresora,'') impresora, " & _
                       "       a.minutos_alerta, a.activo, " & _
                       "       (SELECT COUNT(*) FROM tbl_articulo_areas_atencion aa WHERE aa.id_area=a.id) articulos " & _
                       "  FROM tbl_areas a WHERE a.tipo=2 ORDER BY IFNULL(a.orden,a.id)")
            ' An empty or missing result leaves the list cleared but skips AjustarBotones and
            ' ResumirEstado, so the summary label keeps its previous text.
            If ds Is Nothing OrElse ds.Tables.Count = 0 Then Return
            For Each dr As DataRow In ds.Tables(0).Rows
                Dim it As New ListViewItem(dr("id").ToString())
                it.SubItems.Add(dr("Descripcion").ToString().Trim())
                it.SubItems.Add(NombreDestino(dr("destino").ToString()))
                it.SubItems.Add(If(dr("impresora").ToString().Trim().Length = 0, "(sin configurar)", dr("impresora").ToString()))
                it.SubItems.Add(dr("minutos_alerta").ToString() & " min")
                it.SubItems.Add(dr("articulos").ToString())
                ' Val turns anything non-numeric into 0, so only a stored 1 counts as active.
                Dim activa As Boolean = Val(dr("activo").ToString()) = 1
                it.SubItems.Add(If(activa, "Activa", "Inactiva"))
                ' The numeric id kept in Tag is what IdSeleccionado returns; a non-numeric id
                ' would become 0 and be treated as no selection.
                it.Tag = CInt(Val(dr("id").ToString()))
                ' Un área sin impresora (y que no sea de monitor únicamente) es un
                ' problema silencioso: aquí saltamos a la vista de inmediato.
                Dim destino As String = dr("destino").ToString().ToUpperInvariant()
                ' For example, destino "AMBAS" with a blank printer is flagged, while "MONITOR"
                ' with a blank printer is not.
                Dim sinImpresora As Boolean = destino <> "MONITOR" AndAlso dr("impresora").ToString().Trim().Length = 0
                ' Inactive rows are only greyed, never tinted red, even when they lack a printer
                ' or articles.
                If Not activa Then
                    it.ForeColor = Color.FromArgb(150, 150, 150)
                ElseIf sinImpresora OrElse Val(dr("articulos").ToString()) = 0 Then
                    it.BackColor = Color.FromArgb(253, 232, 230)   ' rojo suave: requiere atención
                End If
                _lista.Items.Add(it)
            Next
            ds.Dispose()
            ' Items.Clear drops any selection, so after every reload both selection-dependent
            ' buttons end up disabled.
            AjustarBotones()
            ResumirEstado()
        Catch ex As Exception
            EventLogHelper.LogError("frmAreasPreparacion.Cargar", ex, Nothing)
            _bitacora.Falla("Áreas", "No se pudieron leer las áreas: " & ex.Message)
        Finally
            _lista.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Any value other than MONITOR or AMBAS, including an empty one, is shown as printer-only.
    ''' </summary>
    Private Shared Function NombreDestino(valor As String) As String
        Select Case valor.ToUpperInvariant()
            Case "MONITOR" : Return "Monitor"
            Case "AMBAS" : Return "Monitor e impresora"
            Case Else : Return "Impresora"
        End Select
    End Function

    ''' <summary>Avisos operativos: sin áreas no hay comandas posibles; un área
    ''' sin artículos asignados no muestra nada a la cocina.</summary>
    Private Sub ResumirEstado()
        ' With no rows the label turns red and a notice is posted, and the per-area count below is
        ' skipped.
        If _lista.Items.Count = 0 Then
            _resumen.Text = "No hay áreas de preparación: el botón Comandar no puede funcionar."
            _resumen.ForeColor = Color.FromArgb(163, 45, 45)
            _bitacora.Aviso("Áreas", "No hay ninguna área de preparación. Cree al menos una para poder comandar.")
            Return
        End If
        Dim sinArticulos As Integer = 0
        For Each it As ListViewItem In _lista.Items
            ' The displayed text of the count column is compared, which holds "0" exactly when the
            ' subquery found no assignments.
            If it.SubItems(5).Text = "0" Then sinArticulos += 1
        Next
        ' For example, 4 areas with one lacking articles gives "4 área(s) · 1 sin artículos
        ' asignados" in amber; with none lacking, just "4 área(s)" in grey.
        _resumen.Text = $"{_lista.Items.Count} área(s)" & If(sinArticulos > 0, $" · {sinArticulos} sin artículos asignados", "")
        _resumen.ForeColor = If(sinArticulos > 0, Color.FromArgb(180, 95, 6), Color.FromArgb(90, 100, 112))
    End Sub

    Private Sub AjustarBotones()
        Dim hay As Boolean = _lista.SelectedItems.Count > 0
        _btnEditar.Enabled = hay
        _btnBaja.Enabled = hay
    End Sub

    ''' <summary>
    ''' Returning 0 signals that nothing is selected; Editar and AlternarActiva both stop on 0.
    ''' </summary>
    Private Function IdSeleccionado() As Integer
        If _lista.SelectedItems.Count = 0 Then Return 0
        Return CInt(_lista.SelectedItems(0).Tag)
    End Function

    Private Sub Nueva()
        ' The edit form receives 0 here, where Editar passes the selected id, and the list reloads
        ' only when the dialog returns OK.
        Using frm As New frmAreaPreparacionEdicion(0)
            If frm.ShowDialog(Me) = DialogResult.OK Then
                _bitacora.Exito("Áreas", $"Área «{frm.NombreArea}» creada.")
                Cargar()
            End If
        End Using
    End Sub

    Private Sub Editar()
        Dim id As Integer = IdSeleccionado()
        If id = 0 Then
            _bitacora.Aviso("Áreas", "Seleccione un área para editarla.")
            Return
        End If
        Using frm As New frmAreaPreparacionEdicion(id)
            If frm.ShowDialog(Me) = DialogResult.OK Then
                _bitacora.Exito("Áreas", $"Área «{frm.NombreArea}» actualizada.")
                Cargar()
            End If
        End Using
    End Sub

    ''' <summary>Desactiva o reactiva el área seleccionada. No borra: las comandas
    ''' y pedidos históricos conservan el área y su nombre.</summary>
    Private Sub AlternarActiva()
        Dim id As Integer = IdSeleccionado()
        If id = 0 Then
            _bitacora.Aviso("Áreas", "Seleccione un área.")
            Return
        End If
        ' Name and state come from the displayed row, so they reflect the last Cargar rather than
        ' a fresh read.
        Dim nombre As String = _lista.SelectedItems(0).SubItems(1).Text
        Dim estaActiva As Boolean = _lista.SelectedItems(0).SubItems(6).Text = "Activa"
        Dim accion As String = If(estaActiva, "desactivar", "reactivar")
        ' ProperCase capitalizes the verb for the question, e.g. "desactivar" becomes
        ' "Desactivar"; any answer other than Yes leaves the area untouched.
        If MessageBox.Show(Me, $"¿{StrConv(accion, VbStrConv.ProperCase)} el área «{nombre}»?" & vbCrLf & vbCrLf &
                If(estaActiva,
                   "Deja de recibir comandas y desaparece del checklist de áreas del artículo. El reparto de artículos se conserva.",
                   "Vuelve a recibir comandas con el reparto de artículos que ya tenía."),
                "Áreas de preparación", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        Try
            ' The new value is the opposite of the displayed state (Activa writes 0, otherwise 1),
            ' and the tipo=2 condition keeps the update to preparation areas only.
            BDTools.UpdateRegistrosS($"UPDATE tbl_areas SET activo={If(estaActiva, 0, 1)} WHERE id={id} AND tipo=2")
            _bitacora.Exito("Áreas", $"Área «{nombre}» {If(estaActiva, "desactivada", "reactivada")}.")
            Cargar()
        Catch ex As Exception
            EventLogHelper.LogError("frmAreasPreparacion.AlternarActiva", ex, $"id={id}")
            _bitacora.Falla("Áreas", "No se pudo cambiar el estado: " & ex.Message)
        End Try
    End Sub

    Private Sub frmAreasPreparacion_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
    End Sub
End Class
