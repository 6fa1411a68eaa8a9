''' <summary>
''' Mesa maintenance window. It lists tables, optionally filtered by a salon, and offers create,
''' edit, delete, batch creation and export. On Load the salon combo is filled first and then the
''' list; every later change of the combo, the Refrescar button, or a successful dialog or delete
''' reloads the list through Cargar. The list's Tag values and column positions are shared state:
''' IdSeleccionado, ResumirEstado and Eliminar read them back. Outcomes are reported in the activity
''' panel, and errors are also written to the event log.
''' </summary>
Public Class frmMesas
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ''' <summary>
    ''' One row per mesa, with the numeric id kept in each item's Tag for IdSeleccionado.
    ''' </summary>
    Private _lista As ListView
    Private _bitacora As PanelActividad
    Private _resumen As ToolStripLabel
    Private _cboSalon As ToolStripComboBox
    Private _btnEditar As ToolStripButton
    Private _btnEliminar As ToolStripButton

    ''' <summary>Si vale diferente de cero, al abrir se posiciona en ese salón.</summary>
    Public Property SalonInicial As Integer = 0

    ''' <summary>
    ''' Only the controls are built here; data is read in Load, once SalonInicial can already have
    ''' been set by the caller.
    ''' </summary>
    Public Sub New()
        Me.Text = "Mesas"
        Me.Size = New Size(900, 560)
        ArmarInterfaz()
    End Sub

    Private Sub ArmarInterfaz()
        _lista = New ListView With {
            .Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True,
            .GridLines = False, .HideSelection = False, .MultiSelect = False,
            .Font = New Font("Segoe UI", 9)}
        ' Column order matters: index 1 (name), 3 (salon) and 4 (state text) are read by position
        ' in ResumirEstado and Eliminar.
        _lista.Columns.Add("Código", 70, HorizontalAlignment.Right)
        _lista.Columns.Add("Mesa", 200)
        _lista.Columns.Add("Número", 80, HorizontalAlignment.Right)
        _lista.Columns.Add("Salón", 180)
        _lista.Columns.Add("Estado", 110)
        AddHandler _lista.DoubleClick, AddressOf Editar
        AddHandler _lista.SelectedIndexChanged, AddressOf AjustarBotones
        ' Clicking a header sorts the rows already loaded; nothing is re-queried.
        AddHandler _lista.ColumnClick, Sub(s, e)
                                           ModListview.SortMyListView(_lista, e.Column, False, True, False)
                                       End Sub
        Me.Controls.Add(_lista)

        Dim ts As New ToolStrip With {.Dock = DockStyle.Top, .GripStyle = ToolStripGripStyle.Hidden}
        ts.Items.Add(Boton("&Nueva mesa", "prom_nueva.png", Color.FromArgb(13, 110, 106), AddressOf Nueva))
        _btnEditar = Boton("&Editar", "prom_editar.png", Color.FromArgb(30, 64, 175), AddressOf Editar)
        ts.Items.Add(_btnEditar)
        _btnEliminar = Boton("E&liminar", "prom_cerrar.png", Color.FromArgb(180, 95, 6), AddressOf Eliminar)
        ts.Items.Add(_btnEliminar)
        ts.Items.Add(New ToolStripSeparator())
        ts.Items.Add(Boton("Alta en &lote", "prom_nueva.png", Color.FromArgb(13, 110, 106), AddressOf AltaEnLote))
        ts.Items.Add(New ToolStripSeparator())
        ts.Items.Add(New ToolStripLabel("Salón:") With {.ForeColor = Color.FromArgb(90, 100, 112)})
        _cboSalon = New ToolStripComboBox With {.Width = 170, .AutoSize = False}
        _cboSalon.ComboBox.DropDownStyle = ComboBoxStyle.DropDownList
        ' Because this handler is attached before CargarSalones runs, setting SelectedIndex there
        ' also runs Cargar before Load calls it.
        AddHandler _cboSalon.SelectedIndexChanged, AddressOf Cargar
        ts.Items.Add(_cboSalon)
        ts.Items.Add(New ToolStripSeparator())
        ts.Items.Add(Boton("E&xportar", "prom_buscar.png", Color.FromArgb(30, 64, 175), AddressOf Exportar))
        ts.Items.Add(Boton("&Refrescar", "prom_buscar.png", Color.FromArgb(30, 64, 175), AddressOf Cargar))
        ts.Items.Add(New ToolStripSeparator())
        ts.Items.Add(Boton("&Cerrar", "prom_cerrar.png", Color.FromArgb(120, 120, 120), Sub() Me.Close()))

        _resumen = New ToolStripLabel("") With {
            .Alignment = ToolStripItemAlignment.Right,
            .ForeColor = Color.FromArgb(90, 100, 112)}
        ts.Items.Add(_resumen)
        Me.Controls.Add(ts)
        ' Of the docked controls, the one brought to front last is laid out first, so the toolbar
        ' is placed before the others.
        ts.BringToFront()
        OCStandards.AplicarEstandarToolbar(ts)
        _bitacora = New PanelActividad(Me, 96)
        ' The Fill-docked list goes to the front last, so it takes only the space left by the
        ' toolbar and the activity panel.
        _lista.BringToFront()
    End Sub

    ''' <summary>
    ''' Wraps a parameterless action in a Click handler, so Nueva, Editar and the rest need no
    ''' sender or event arguments. When the icon cannot be loaded, the button shows text only.
    ''' </summary>
    Private Function Boton(texto As String, icono As String, colorTexto As Color, accion As Action) As ToolStripButton
        Dim b As New ToolStripButton(texto) With {
            .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText,
            .TextImageRelation = TextImageRelation.ImageBeforeText,
            .AutoSize = True, .ForeColor = colorTexto, .Image = OCStandards.Icono(icono)}
        If b.Image Is Nothing Then b.DisplayStyle = ToolStripItemDisplayStyle.Text
        AddHandler b.Click, Sub(s, e) accion.Invoke()
        Return b
    End Function

    ''' <summary>
    ''' Salons are loaded first so SalonFiltrado already has a selection when the list query is
    ''' built.
    ''' </summary>
    Private Sub frmMesas_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CargarSalones()
        Cargar()
    End Sub

    Private Sub CargarSalones()
        Try
            _cboSalon.Items.Clear()
            _cboSalon.Items.Add(New ElementoSalon(0, "(Todos)"))
            ' Only areas with tipo=1 are offered, ordered by their orden column, or by id where
            ' orden is null.
            Dim ds = BDTools.CargaDS("SELECT id, Descripcion FROM tbl_areas WHERE tipo=1 ORDER BY IFNULL(orden,id)")
            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
                For Each r As DataRow In ds.Tables(0).Rows
                    _cboSalon.Items.Add(New ElementoSalon(CInt(Val(r("id").ToString)), r("Descripcion").ToString.Trim))
                Next
            End If
            _cboSalon.SelectedIndex = 0
            If SalonInicial > 0 Then
                ' El llamador pidio un salon puntual: lo posicionamos en el.
                For i As Integer = 0 To _cboSalon.Items.Count - 1
                    If DirectCast(_cboSalon.Items(i), ElementoSalon).Id = SalonInicial Then
                        _cboSalon.SelectedIndex = i
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            EventLogHelper.LogError("frmMesas.CargarSalones", ex, Nothing)
        End Try
    End Sub

    Private Function SalonFiltrado() As Integer
        If _cboSalon.SelectedItem Is Nothing Then Return 0
        Return DirectCast(_cboSalon.SelectedItem, ElementoSalon).Id
    End Function

    ''' <summary>
    ''' Rebuilds the whole list from the database. The Return inside Try still passes through
    ''' Finally, so BeginUpdate is always matched by EndUpdate.
    ''' </summary>
    Public Sub Cargar()
        Try
            _lista.BeginUpdate()
            _lista.Items.Clear()
            Dim ds As DataSet
            Dim salonId = SalonFiltrado()
            ' Orden: por salón y, dentro de cada uno, por número — un "2" va
            ' antes que "10", a diferencia de un orden de texto puro.
            ds = BDTools.CargaDS("SELECT m.id, m.Descripcion, m.Numero, m.id_area, " &
                "       IFNULL(a.Descripcion,'(sin salón)') salon, " &
                "       m.Estado, IFNULL(e.Estado,'?') estado_txt " &
                "  FROM tbl_mesas m " &
                "  LEFT JOIN tbl_areas a ON a.id = m.id_area AND a.tipo = 1 " &
                "  LEFT JOIN tbl_mesasestado e ON e.id = m.Estado " &
                If(salonId > 0, " WHERE m.id_area = " & salonId & " ", " ") &
                " ORDER BY IFNULL(a.orden, a.id), CAST(m.Numero AS UNSIGNED), m.id")
            ' With no result set the list stays empty, and the summary and buttons are not
            ' refreshed.
            If ds Is Nothing OrElse ds.Tables.Count = 0 Then Return
            For Each r As DataRow In ds.Tables(0).Rows
                Dim li As New ListViewItem(r("id").ToString())
                li.SubItems.Add(r("Descripcion").ToString().Trim())
                li.SubItems.Add(r("Numero").ToString().Trim())
                li.SubItems.Add(r("salon").ToString().Trim())
                li.SubItems.Add(r("estado_txt").ToString())
                li.Tag = CInt(Val(r("id").ToString()))
                ' States 1 and 2 each get their own text color; any other state keeps the default
                ' color.
                Select Case CInt(Val(r("Estado").ToString()))
                    Case 1 : li.ForeColor = Color.FromArgb(192, 57, 43)
                    Case 2 : li.ForeColor = Color.FromArgb(180, 95, 6)
                End Select
                ' Mesa sin salón: la marcamos para que no pase desapercibida.
                If IsDBNull(r("id_area")) OrElse Val(r("id_area").ToString()) = 0 OrElse r("salon").ToString().StartsWith("(sin") Then
                    li.ForeColor = Color.FromArgb(140, 140, 140)
                    li.SubItems(3).Text = "(sin salón)"
                End If
                _lista.Items.Add(li)
            Next
            ResumirEstado()
            AjustarBotones()
        Catch ex As Exception
            EventLogHelper.LogError("frmMesas.Cargar", ex, Nothing)
            _bitacora.Falla("Mesas", "No se pudieron leer las mesas: " & ex.Message)
        Finally
            _lista.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Counts by the displayed text of columns 4 and 3, so it depends on the state description
    ''' being exactly "Ocupada". For 12 rows, 3 of them occupied and 1 without a salon, it shows "12
    ''' mesas · 3 ocupadas · 1 sin salón" in the warning color.
    ''' </summary>
    Private Sub ResumirEstado()
        Dim total = _lista.Items.Count
        Dim ocupadas As Integer = 0, sinSalon As Integer = 0
        For Each li As ListViewItem In _lista.Items
            If li.SubItems(4).Text = "Ocupada" Then ocupadas += 1
            If li.SubItems(3).Text = "(sin salón)" Then sinSalon += 1
        Next
        If total = 0 Then
            _resumen.Text = "No hay mesas en este salón."
            _resumen.ForeColor = Color.FromArgb(180, 95, 6)
        ElseIf sinSalon > 0 Then
            _resumen.Text = String.Format("{0} mesas · {1} ocupadas · {2} sin salón", total, ocupadas, sinSalon)
            _resumen.ForeColor = Color.FromArgb(180, 95, 6)
        Else
            _resumen.Text = String.Format("{0} mesas · {1} ocupadas", total, ocupadas)
            _resumen.ForeColor = Color.FromArgb(90, 100, 112)
        End If
    End Sub

    ''' <summary>
    ''' Edit and delete are enabled only while a row is selected; Cargar calls this after clearing,
    ''' so both buttons start disabled.
    ''' </summary>
    Private Sub AjustarBotones()
        Dim hay = _lista.SelectedItems.Count > 0
        _btnEditar.Enabled = hay
        _btnEliminar.Enabled = hay
    End Sub

    ''' <summary>
    ''' Returns 0 when nothing is selected; callers use 0 as "no mesa".
    ''' </summary>
    Private Function IdSeleccionado() As Integer
        If _lista.SelectedItems.Count = 0 Then Return 0
        Return CInt(_lista.SelectedItems(0).Tag)
    End Function

    Private Sub Nueva()
        Using dlg As New frmMesaEdicion(0, SalonFiltrado())
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                Cargar()
                _bitacora.Exito("Mesas", String.Format("Mesa «{0}» creada.", dlg.NombreMesa))
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Reached from both the button and a double-click on the list. The second constructor argument
    ''' is 0 here, unlike in Nueva.
    ''' </summary>
    Private Sub Editar()
        Dim id = IdSeleccionado()
        If id = 0 Then
            _bitacora.Aviso("Mesas", "Seleccione una mesa para editarla.")
            Exit Sub
        End If
        Using dlg As New frmMesaEdicion(id, 0)
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                Cargar()
                _bitacora.Exito("Mesas", String.Format("Mesa «{0}» actualizada.", dlg.NombreMesa))
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Refuses occupied mesas and asks for confirmation before issuing a single-row DELETE by id,
    ''' then reloads the list.
    ''' </summary>
    Private Sub Eliminar()
        Dim id = IdSeleccionado()
        If id = 0 Then
            _bitacora.Aviso("Mesas", "Seleccione una mesa.")
            Exit Sub
        End If
        Dim nombre = _lista.SelectedItems(0).SubItems(1).Text
        ' The occupied check uses the state text loaded by the last Cargar, not a fresh read.
        If _lista.SelectedItems(0).SubItems(4).Text = "Ocupada" Then
            _bitacora.Aviso("Mesas", String.Format("«{0}» está ocupada. Cierre su cuenta antes de eliminarla.", nombre))
            Exit Sub
        End If
        If MessageBox.Show(Me, String.Format("¿Eliminar la mesa «{0}»?", nombre), "Mesas",
                           MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
        Try
            BDTools.UpdateRegistrosS("DELETE FROM tbl_mesas WHERE id=" & id & " LIMIT 1")
            Cargar()
            _bitacora.Exito("Mesas", String.Format("Mesa «{0}» eliminada.", nombre))
        Catch ex As Exception
            ' The id is passed to the log so the failed row can be identified.
            EventLogHelper.LogError("frmMesas.Eliminar", ex, String.Format("id={0}", id))
            _bitacora.Falla("Mesas", "No se pudo eliminar: " & ex.Message)
        End Try
    End Sub

    Private Sub AltaEnLote()
        ' El lote se crea dentro de un salón: el del filtro. Sin salón los
        ' números serían ambiguos en un restaurante con varios espacios.
        Dim salonId = SalonFiltrado()
        If salonId = 0 Then
            _bitacora.Aviso("Mesas", "Elija primero un salón en el filtro: el lote se crea dentro de uno.")
            Exit Sub
        End If
        ' The dialog receives both the salon id and its display name taken from the filter entry.
        Using dlg As New frmMesasLote(salonId, DirectCast(_cboSalon.SelectedItem, ElementoSalon).Nombre)
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                Cargar()
                _bitacora.Exito("Mesas", String.Format("Se crearon {0} mesa(s).", dlg.Creadas))
                ' Skipped numbers are reported separately, and only when there were any.
                If dlg.Omitidas > 0 Then _bitacora.Aviso("Mesas", String.Format("{0} número(s) ya existían en el salón y se omitieron.", dlg.Omitidas))
            End If
        End Using
    End Sub

    Private Sub Exportar()
        Try
            Dim exporter As New xmlClassExport()
            ' Exports the list as currently shown, including the active filter and any column
            ' sort.
            Dim outputFile = exporter.ExportListView(_lista)
            ExcelXmlExporter.OpenWithSpreadsheetApp(outputFile)
        Catch ex As Exception
            EventLogHelper.LogError("frmMesas.Exportar", ex, Nothing)
            _bitacora.Falla("Mesas", "No se pudo exportar: " & ex.Message)
        End Try
    End Sub

    Private Sub frmMesas_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
    End Sub

    ''' <summary>Entrada existente en el filtro de salón: se muestra su nombre y
    ''' se conserva su id para filtrar.</summary>
    Private Class ElementoSalon
        Public ReadOnly Id As Integer
        Public ReadOnly Nombre As String
        Public Sub New(valorId As Integer, valorNombre As String)
            Me.Id = valorId
            Me.Nombre = valorNombre
        End Sub
        ''' <summary>
        ''' The combo displays each entry by calling ToString, so only the name is shown while the
        ''' id stays available for filtering.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Nombre
        End Function
    End Class
End Class
