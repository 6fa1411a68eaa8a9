' Maintains modifier question groups and their answer options in two linked lists: selecting a
' group row loads that group's options into the right-hand list. Each row's Tag holds the database
' id as an Integer, and the selection helpers return 0 when nothing is selected, which every
' action treats as "no selection". Each create, edit or deactivate action opens a dialog or runs
' an update, then calls Cargar. Cargar rebuilds the group list, restores the previous group
' selection, refreshes the toolbar summary and reloads the options. Status messages go to the
' activity panel, and unexpected errors are also written to the event log.
Imports System.Windows.Forms
Imports System.Drawing
Imports WeifenLuo.WinFormsUI.Docking

''' <summary>
''' Grupos de modificadores ("elija 1", "elija 2") y las opciones que cada uno ofrece.
'''
''' Uso: tbl_modificador_grupos (grupo) y tbl_pos_modificadores (opción suya, precio_extra).
''' Se amarra a artículos en tbl_articulo_modificadores.
'''
''' Un grupo sin opciones o sin artículos asignados queda inaccesible: la lista lo señala.
''' </summary>
Public Class frmModificadores
    Inherits DockContent

    ''' <summary>
    ''' Group list, read back by column index. The Opciones column (index 3) counts only active
    ''' options, the Artículos column (index 4) counts article assignments, and Resumir compares
    ''' their text.
    ''' </summary>
    Private _grupos As ListView
    Private _opciones As ListView
    ''' <summary>
    ''' Activity panel that receives the success, warning and failure messages for the actions on
    ''' this form.
    ''' </summary>
    Private _bitacora As PanelActividad
    ''' <summary>
    ''' Right-aligned toolbar label that Resumir fills with the group count and the most serious
    ''' configuration problem found.
    ''' </summary>
    Private _resumen As ToolStripLabel

    ''' <summary>
    ''' These buttons are kept as fields so AjustarBotones can enable them from the current
    ''' selection. The new-group, refresh and close buttons have no field and are never disabled.
    ''' </summary>
    Private _btnEdGrupo As ToolStripButton
    Private _btnNvaOpcion As ToolStripButton
    Private _btnEdOpcion As ToolStripButton
    Private _btnQuitarOpcion As ToolStripButton

    Sub New()
        Me.Text = "Modificadores"
        Me.Size = New Size(940, 560)
        ArmarInterfaz()
    End Sub

    Private Sub ArmarInterfaz()

        ' Opciones en un panel a la derecha, grupos llenan el resto.
        Dim pOpciones As New Panel With {
            .Dock = DockStyle.Right,
            .Width = 430,
            .Padding = New Padding(10, 0, 0, 0)
        }

        _opciones = New ListView With {
            .Dock = DockStyle.Fill,
            .View = View.Details,
            .FullRowSelect = True,
            .GridLines = False,
            .HideSelection = False,
            .MultiSelect = False,
            .Font = New System.Drawing.Font("Segoe UI", 9)
        }
        _opciones.Columns.Add("Opción", 220)
        _opciones.Columns.Add("Orden", 60, HorizontalAlignment.Right)
        _opciones.Columns.Add("Cobra", 80, HorizontalAlignment.Right)
        _opciones.Columns.Add("Estado", 70)
        ' Doble clic en la lista de respuestas → editar.
        AddHandler _opciones.DoubleClick, Sub() EditarOpcion()
        ' Changing the option selection only updates the button states; nothing is reloaded.
        AddHandler _opciones.SelectedIndexChanged, Sub() AjustarBotones()

        pOpciones.Controls.Add(_opciones)
        ' The label is added after the list, so it sits behind it in z-order and docks to the top
        ' first. The list then fills what is left of the panel.
        pOpciones.Controls.Add(New Label With {
            .Dock = DockStyle.Top, .Height = 26,
            .Text = "  Respuestas posibles",
            .TextAlign = ContentAlignment.MiddleLeft,
            .ForeColor = Color.FromArgb(107, 118, 132),
            .Font = New System.Drawing.Font("Segoe UI", 9)
        })
        Me.Controls.Add(pOpciones)

        _grupos = New ListView With {
            .Dock = DockStyle.Fill,
            .View = View.Details,
            .FullRowSelect = True,
            .GridLines = False,
            .HideSelection = False,
            .MultiSelect = False,
            .Font = New System.Drawing.Font("Segoe UI", 9)
        }
        _grupos.Columns.Add("Pregunta", 200)
        _grupos.Columns.Add("Respuesta", 90)
        _grupos.Columns.Add("Obligatorio", 80)
        _grupos.Columns.Add("Opciones", 70, HorizontalAlignment.Right)
        _grupos.Columns.Add("Artículos", 70, HorizontalAlignment.Right)
        _grupos.Columns.Add("Estado", 70)
        ' Doble clic en la lista de preguntas → editar.
        AddHandler _grupos.DoubleClick, Sub() EditarGrupo()
        ' Changing the group selection reloads the option list for the newly selected group.
        AddHandler _grupos.SelectedIndexChanged, Sub() CargarOpciones()
        Me.Controls.Add(_grupos)

        Dim tb As New ToolStrip With {.Dock = DockStyle.Top, .GripStyle = ToolStripGripStyle.Hidden}
        tb.Items.Add(Boton("&Nueva pregunta", Color.FromArgb(13, 110, 106), AddressOf NuevoGrupo))
        _btnEdGrupo = Boton("&Editar pregunta", Color.FromArgb(30, 64, 175), AddressOf EditarGrupo)
        tb.Items.Add(_btnEdGrupo)
        tb.Items.Add(New ToolStripSeparator())
        _btnNvaOpcion = Boton("Nueva &opción", Color.FromArgb(13, 110, 106), AddressOf NuevaOpcion)
        tb.Items.Add(_btnNvaOpcion)
        _btnEdOpcion = Boton("Editar o&pción", Color.FromArgb(30, 64, 175), AddressOf EditarOpcion)
        tb.Items.Add(_btnEdOpcion)
        _btnQuitarOpcion = Boton("&Quitar opción", Color.FromArgb(180, 95, 6), AddressOf QuitarOpcion)
        tb.Items.Add(_btnQuitarOpcion)
        tb.Items.Add(New ToolStripSeparator())
        tb.Items.Add(Boton("&Refrescar", Color.FromArgb(30, 64, 175), AddressOf Cargar))
        tb.Items.Add(New ToolStripSeparator())
        tb.Items.Add(Boton("&Cerrar", Color.FromArgb(120, 120, 120), Sub() Me.Close()))

        _resumen = New ToolStripLabel("") With {
            .Alignment = ToolStripItemAlignment.Right,
            .ForeColor = Color.FromArgb(90, 100, 112)
        }
        tb.Items.Add(_resumen)

        Me.Controls.Add(tb)
        OCStandards.AplicarEstandarToolbar(tb)

        _bitacora = New PanelActividad(Me, 92)

        ' Docking is resolved from the back of the z-order forward. These calls make the toolbar
        ' dock first at the top and the options panel next on the right. The group list docks
        ' last, so it fills only the remaining space.
        tb.BringToFront() : pOpciones.BringToFront() : _grupos.BringToFront()
    End Sub

    ''' <summary>
    ''' Wraps a parameterless action in a Click handler that ignores sender and arguments. It
    ''' returns the button so callers can keep a reference for enabling or disabling it.
    ''' </summary>
    Private Function Boton(texto As String, color As Color, accion As Action) As ToolStripButton
        Dim b As New ToolStripButton(texto) With {
            .DisplayStyle = ToolStripItemDisplayStyle.Text,
            .AutoSize = True,
            .ForeColor = color
        }
        AddHandler b.Click, Sub(s, e) accion()
        Return b
    End Function

    Private Sub frmModificadores_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Cargar()
    End Sub

    ''' <summary>
    ''' Reloads the groups. The current selection is read before the list is cleared, because
    ''' clearing loses it. For example, if group 7 was selected, it is selected again after the
    ''' reload, or the first row is selected if group 7 is gone. Also bound to the Refrescar button.
    ''' </summary>
    Public Sub Cargar()
        Try
            Dim idSel As Integer = GrupoSeleccionado()
            _grupos.BeginUpdate()
            _grupos.Items.Clear()

            ' The subqueries count active options and article assignments per group, and groups
            ' with a null orden sort by their id.
            Dim dsG As DataSet = BDTools.CargaDS(
                "SELECT g.id, g.nombre, g.seleccion, g.obligatorio, g.activo, " &
                "       (SELECT COUNT(*) FROM tbl_pos_modificadores m " &
                "         WHERE m.id_grupo = g.id AND m.activo = 1) opciones, " &
                "       (SELECT COUNT(*) FROM tbl_articulo_modificadores am " &
                "         WHERE am.id_grupo = g.id) articulos " &
                "  FROM tbl_modificador_grupos g ORDER BY IFNULL(g.orden, g.id)")
            ' An empty result leaves the list cleared, and the Finally block still calls
            ' EndUpdate. Resumir and CargarOpciones do not run, so the summary and the option list
            ' keep their previous content.
            If dsG Is Nothing OrElse dsG.Tables.Count = 0 Then Exit Sub

            For Each r As DataRow In dsG.Tables(0).Rows
                Dim it As New ListViewItem(r("nombre").ToString.Trim)
                ' Any seleccion value other than UNA, including an empty one, is shown as "Elige
                ' varias".
                it.SubItems.Add(If(r("seleccion").ToString = "UNA", "Elige una", "Elige varias"))
                it.SubItems.Add(If(Val(r("obligatorio").ToString) = 1, "Sí", "No"))
                it.SubItems.Add(r("opciones").ToString)
                it.SubItems.Add(r("articulos").ToString)
                Dim activo As Boolean = Val(r("activo").ToString) = 1
                it.SubItems.Add(If(activo, "Activa", "Inactiva"))
                ' Val turns a non-numeric or null id into 0, which the selection helpers treat as
                ' no selection.
                it.Tag = CInt(Val(r("id").ToString))

                ' Un grupo sin opciones o sin artículos queda inaccesible: se señala
                If Val(r("opciones").ToString) = 0 Then
                    it.ForeColor = Color.FromArgb(192, 57, 43)
                    ' Only the first matching case marks the row. A group with 0 options and 0
                    ' articles shows only "sin opciones" in red. An inactive group turns grey only
                    ' when it has both options and articles.
                    it.SubItems(5).Text &= " · sin opciones"
                ElseIf Val(r("articulos").ToString) = 0 Then
                    it.ForeColor = Color.FromArgb(180, 95, 6)
                    it.SubItems(5).Text &= " · sin artículos"
                ElseIf Not activo Then
                    it.ForeColor = Color.FromArgb(140, 140, 140)
                End If

                _grupos.Items.Add(it)
            Next

            ' Selecting a row raises SelectedIndexChanged, which loads the options. The explicit
            ' CargarOpciones call below still runs, so the option list is also cleared when the
            ' group list comes back empty.
            Reseleccionar(idSel)
            Resumir()
            CargarOpciones()

        Catch ex As Exception
            EventLogHelper.LogError("frmModificadores.Cargar", ex, Nothing)
            _bitacora.Falla("Modificadores", "No se pudieron leer las preguntas: " & ex.Message)
        Finally
            _grupos.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Selects the row whose Tag equals id. An id of 0, or one no longer in the list, falls back to
    ''' the first row, and an empty list leaves nothing selected.
    ''' </summary>
    Private Sub Reseleccionar(id As Integer)
        If id = 0 Then
            If _grupos.Items.Count > 0 Then _grupos.Items(0).Selected = True
            Exit Sub
        End If
        For Each it As ListViewItem In _grupos.Items
            If CInt(it.Tag) = id Then
                it.Selected = True
                Exit Sub
            End If
        Next
        If _grupos.Items.Count > 0 Then _grupos.Items(0).Selected = True
    End Sub

    ''' <summary>
    ''' Compares the count columns with the text "0", so it relies on Cargar writing the counts as
    ''' plain numbers. Missing options outrank missing articles: with 5 groups, 1 without options
    ''' and 2 without articles, the label reads "5 preguntas · 1 sin opciones (no se pueden
    ''' responder)" in red.
    ''' </summary>
    Private Sub Resumir()
        Dim inutiles As Integer = 0, sinArt As Integer = 0
        For Each it As ListViewItem In _grupos.Items
            If it.SubItems(3).Text = "0" Then inutiles += 1
            If it.SubItems(4).Text = "0" Then sinArt += 1
        Next

        If _grupos.Items.Count = 0 Then
            _resumen.Text = "No hay preguntas configuradas."
            _resumen.ForeColor = Color.FromArgb(180, 95, 6)
        ElseIf inutiles > 0 Then
            _resumen.Text = $"{_grupos.Items.Count} preguntas · {inutiles} sin opciones (no se pueden responder)"
            _resumen.ForeColor = Color.FromArgb(192, 57, 43)
        ElseIf sinArt > 0 Then
            _resumen.Text = $"{_grupos.Items.Count} preguntas · {sinArt} sin artículos asignados"
            _resumen.ForeColor = Color.FromArgb(180, 95, 6)
        Else
            _resumen.Text = $"{_grupos.Items.Count} pregunta(s)"
            _resumen.ForeColor = Color.FromArgb(90, 100, 112)
        End If
    End Sub

    ''' <summary>
    ''' Returns the selected group's id, or 0 when there is no selection or the list does not exist
    ''' yet.
    ''' </summary>
    Private Function GrupoSeleccionado() As Integer
        If _grupos Is Nothing OrElse _grupos.SelectedItems.Count = 0 Then Return 0
        Return CInt(_grupos.SelectedItems(0).Tag)
    End Function

    Private Function OpcionSeleccionada() As Integer
        If _opciones Is Nothing OrElse _opciones.SelectedItems.Count = 0 Then Return 0
        Return CInt(_opciones.SelectedItems(0).Tag)
    End Function

    ''' <summary>
    ''' Lists every option of the selected group, active or not, ordered by orden with id as the
    ''' fallback, and greys out the inactive ones. The list can therefore differ from the group's
    ''' Opciones count, which counts only active options.
    ''' </summary>
    Private Sub CargarOpciones()
        Try
            _opciones.BeginUpdate()
            _opciones.Items.Clear()
            Dim idG As Integer = GrupoSeleccionado()
            ' With no group selected, the list stays empty and the buttons are not adjusted here.
            If idG = 0 Then Exit Sub

            Dim dsO As DataSet = BDTools.CargaDS(
                "SELECT id, nombre, orden, precio_extra, activo FROM tbl_pos_modificadores " &
                " WHERE id_grupo = " & idG & " ORDER BY IFNULL(orden, id)")
            If dsO Is Nothing OrElse dsO.Tables.Count = 0 Then Exit Sub

            For Each r As DataRow In dsO.Tables(0).Rows
                Dim it As New ListViewItem(r("nombre").ToString.Trim)
                ' A null orden shows as empty text.
                it.SubItems.Add(r("orden").ToString)
                Dim extra As Decimal = CDec(Val(r("precio_extra").ToString))
                ' A zero, empty or null price shows a dash. Any other price is formatted with two
                ' decimals, so 1.5 becomes "S/ 1.50".
                it.SubItems.Add(If(extra = 0, "—", "S/ " & extra.ToString("N2")))
                Dim activo As Boolean = Val(r("activo").ToString) = 1
                it.SubItems.Add(If(activo, "Activa", "Inactiva"))
                If Not activo Then it.ForeColor = Color.FromArgb(140, 140, 140)
                it.Tag = CInt(Val(r("id").ToString))
                _opciones.Items.Add(it)
            Next

            AjustarBotones()

        Catch ex As Exception
            EventLogHelper.LogError("frmModificadores.CargarOpciones", ex, Nothing)
        Finally
            _opciones.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Group-level buttons need a selected group and option-level buttons need a selected option,
    ''' with an id of 0 counting as no selection.
    ''' </summary>
    Private Sub AjustarBotones()
        Dim hayG As Boolean = GrupoSeleccionado() > 0
        Dim hayO As Boolean = OpcionSeleccionada() > 0
        _btnEdGrupo.Enabled = hayG
        _btnNvaOpcion.Enabled = hayG
        _btnEdOpcion.Enabled = hayO
        _btnQuitarOpcion.Enabled = hayO
    End Sub

    ''' <summary>
    ''' Id 0 asks the group dialog for a new group. Nombre is read inside the Using block, before
    ''' the dialog is disposed.
    ''' </summary>
    Private Sub NuevoGrupo()
        Using f As New frmModificadorGrupo(0)
            If f.ShowDialog(Me) = DialogResult.OK Then
                Cargar()
                _bitacora.Exito("Modificadores", $"Pregunta «{f.Nombre}» creada.")
            End If
        End Using
    End Sub

    Private Sub EditarGrupo()
        Dim idG As Integer = GrupoSeleccionado()
        If idG = 0 Then
            _bitacora.Aviso("Modificadores", "Seleccione una pregunta.") : Exit Sub
        End If
        Using f As New frmModificadorGrupo(idG)
            If f.ShowDialog(Me) = DialogResult.OK Then
                Cargar()
                _bitacora.Exito("Modificadores", $"Pregunta «{f.Nombre}» actualizada.")
            End If
        End Using
    End Sub

    Private Sub NuevaOpcion()
        Dim idG As Integer = GrupoSeleccionado()
        If idG = 0 Then
            _bitacora.Aviso("Modificadores", "Elija primero la pregunta.") : Exit Sub
        End If
        Using f As New frmModificadorOpcion(0, idG)
            If f.ShowDialog(Me) = DialogResult.OK Then
                ' Cargar keeps the selected group, but the option list is rebuilt with no option
                ' selected.
                Cargar()
                _bitacora.Exito("Modificadores", $"Opción «{f.Nombre}» agregada.")
            End If
        End Using
    End Sub

    Private Sub EditarOpcion()
        Dim idO As Integer = OpcionSeleccionada()
        If idO = 0 Then
            _bitacora.Aviso("Modificadores", "Seleccione una opción.") : Exit Sub
        End If
        ' The current group id is passed along with the option id. It is nonzero here, because
        ' options are only listed for a selected group.
        Using f As New frmModificadorOpcion(idO, GrupoSeleccionado())
            If f.ShowDialog(Me) = DialogResult.OK Then
                Cargar()
                _bitacora.Exito("Modificadores", $"Opción «{f.Nombre}» actualizada.")
            End If
        End Using
    End Sub

    Private Sub QuitarOpcion()
        Dim idO As Integer = OpcionSeleccionada()
        If idO = 0 Then
            _bitacora.Aviso("Modificadores", "Seleccione una opción.") : Exit Sub
        End If
        ' The name is read before Cargar rebuilds the list, because the selected item is gone
        ' afterwards.
        Dim nombre As String = _opciones.SelectedItems(0).Text

        ' No se borra una opción ya usada en pedidos: rompería el historial. Se da
        ' de baja (activo = 0) y solo deja de ofrecerse.
        Dim usos As Integer = CInt(Val(Conexion.BuscarDato(
            "SELECT COUNT(*) FROM tbl_pedidod_modificadores WHERE id_opcion = " & idO, 0)))

        ' The usage count only changes the confirmation text. With 3 uses, the message says the
        ' option appeared on 3 order lines and is not deleted; either way the same deactivation
        ' runs.
        Dim msg = $"¿Dar de baja «{nombre}»?" & vbCrLf & vbCrLf &
            If(usos > 0,
               $"Se usó en {usos} línea(s) de pedido. No se borra: deja de ofrecerse y lo vendido " &
               "sigue quedando registrado.",
               "Dejará de ofrecerse al tomar el pedido.")
        If MessageBox.Show(Me, msg, "Modificadores",
                           MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub

        Try
            ' Sets activo to 0 without deleting the row. After the reload, the option still
            ' appears as Inactiva and the group's Opciones count drops by one.
            BDTools.UpdateRegistrosS("UPDATE tbl_pos_modificadores SET activo = 0 WHERE id = " & idO)
            Cargar()
            _bitacora.Aviso("Modificadores", $"«{nombre}» quedó fuera de servicio.")
        Catch ex As Exception
            EventLogHelper.LogError("frmModificadores.QuitarOpcion", ex, idO.ToString())
            _bitacora.Falla("Modificadores", "No se pudo dar de baja: " & ex.Message)
        End Try
    End Sub

    Private Sub frmModificadores_FormClosed(sender As Object, e As FormClosedEventArgs) _
    Handles Me.FormClosed

    End Sub

End Class
