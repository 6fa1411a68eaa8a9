' Two forms maintain the sales areas (`tbl_areas` rows with `tipo = 1`). `frmSalones` lists them
' with counts of their tables and occupied tables. `frmSalonEdicion` is a modal dialog that
' creates or updates one of those rows. The list form passes the selected row's id to the dialog
' and reloads the list whenever the dialog returns OK. The list also switches the `activo` flag
' directly with an UPDATE, or opens `frmMesas` docked in the main window for the selected id.
' Several actions read their input back from the list's cell texts, so `Cargar` must keep the
' column order that those readers index into.
Imports System.Windows.Forms
Imports System.Drawing

''' <summary>
''' Mantenimiento de salones y canales: las pestañas que se ven en el punto
''' de venta.
''' </summary>
Public Class frmSalones
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ''' <summary>
    ''' Each item's Tag holds the integer id. Sub-items 1 to 5 hold name, order, table count,
    ''' occupied count and state text, and `ResumirEstado` and `AlternarActivo` read them back by
    ''' those indexes.
    ''' </summary>
    Private _lista As ListView
    Private _bitacora As PanelActividad
    Private _resumen As ToolStripLabel
    ''' <summary>
    ''' These three buttons act on the selected row, so `AjustarBotones` enables them only while a
    ''' row is selected.
    ''' </summary>
    Private _btnEditar As ToolStripButton
    Private _btnBaja As ToolStripButton
    Private _btnMesas As ToolStripButton

    Public Sub New()
        Me.Text = "Salones y canales"
        Me.Size = New System.Drawing.Size(820, 520)

        ' The first read of data is left to the Load handler; the constructor only builds the
        ' controls.
        ArmarInterfaz()
    End Sub

    Private Sub ArmarInterfaz()

        '-- Lista --------------------------------------------------------------
        _lista = New ListView With {
            .Dock = DockStyle.Fill,
            .View = View.Details,
            .FullRowSelect = True,
            .GridLines = False,
            .HideSelection = False,
            .MultiSelect = False,
            .Font = New Font("Segoe UI", 9.0!)
        }
        _lista.Columns.Add("Código", 70, HorizontalAlignment.Right)
        _lista.Columns.Add("Salón o canal", 240)
        _lista.Columns.Add("Orden", 70, HorizontalAlignment.Right)
        _lista.Columns.Add("Mesas", 70, HorizontalAlignment.Right)
        _lista.Columns.Add("Ocupadas", 80, HorizontalAlignment.Right)
        _lista.Columns.Add("Estado", 90)
        ' A double-click goes through `Editar`, which shows a warning instead of opening the
        ' dialog when nothing is selected.
        AddHandler _lista.DoubleClick, Sub() Editar()
        AddHandler _lista.SelectedIndexChanged, Sub() AjustarBotones()
        Me.Controls.Add(_lista)

        '-- Toolbar ------------------------------------------------------------
        Dim toolbar As New ToolStrip With {
            .Dock = DockStyle.Top,
            .GripStyle = ToolStripGripStyle.Hidden
        }
        toolbar.Items.Add(Boton("&Nuevo salón", "prom_nueva.png",
                                Color.FromArgb(13, 110, 106), AddressOf Nuevo))
        _btnEditar = Boton("&Editar", "prom_editar.png",
                           Color.FromArgb(30, 64, 175), AddressOf Editar)
        toolbar.Items.Add(_btnEditar)
        _btnBaja = Boton("&Activar / desactivar", "prom_cerrar.png",
                         Color.FromArgb(180, 95, 6), AddressOf AlternarActivo)
        toolbar.Items.Add(_btnBaja)
        toolbar.Items.Add(New ToolStripSeparator())
        _btnMesas = Boton("&Mesas del salón", "cfg_areas_preparacion.png",
                          Color.FromArgb(30, 64, 175), AddressOf AbrirMesas)
        toolbar.Items.Add(_btnMesas)
        toolbar.Items.Add(New ToolStripSeparator())
        toolbar.Items.Add(Boton("&Refrescar", "prom_buscar.png",
                                Color.FromArgb(30, 64, 175), AddressOf Cargar))
        toolbar.Items.Add(New ToolStripSeparator())
        toolbar.Items.Add(Boton("&Cerrar", "prom_cerrar.png",
                                Color.FromArgb(120, 120, 120), Sub() Me.Close()))

        ' Resumen a la derecha: cuántos salones hay y cuántos no tienen mesas.
        _resumen = New ToolStripLabel("") With {
            .Alignment = ToolStripItemAlignment.Right,
            .ForeColor = Color.FromArgb(90, 100, 112)
        }
        toolbar.Items.Add(_resumen)

        Me.Controls.Add(toolbar)
        ' WinForms lays out docked controls from the back of the z-order to the front. The toolbar
        ' is raised here, and the list is raised last so that, being Fill-docked, it takes only
        ' the space the other docked controls leave.
        toolbar.BringToFront()
        OCStandards.AplicarEstandarToolbar(toolbar)

        _bitacora = New PanelActividad(Me, 96)
        _lista.BringToFront()
    End Sub

    Private Function Boton(texto As String, icono As String, color As Color,
                           accion As Action) As ToolStripButton
        Dim b As New ToolStripButton(texto) With {
            .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText,
            .TextImageRelation = TextImageRelation.ImageBeforeText,
            .AutoSize = True,
            .ForeColor = color,
            .Image = OCStandards.Icono(icono)
        }
        ' When `OCStandards.Icono` returns no image, the button falls back to text only.
        If b.Image Is Nothing Then b.DisplayStyle = ToolStripItemDisplayStyle.Text
        ' The click handler just invokes the given delegate, so every toolbar button routes into
        ' one of this form's action methods or `Close`.
        AddHandler b.Click, Sub() accion()
        Return b
    End Function

    Private Sub frmSalones_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Cargar()
    End Sub

    Public Sub Cargar()
        Try
            ' `BeginUpdate` is paired with `EndUpdate` in the `Finally` block, which also runs on
            ' the early `Exit Sub` and on exceptions.
            _lista.BeginUpdate()
            _lista.Items.Clear()

            ' Conteo de mesas por salón, ocupadas aparte.
            Dim ds = BDTools.CargaDS(
                "SELECT a.id, a.Descripcion, IFNULL(a.orden, a.id) orden, a.activo, " &
                "       (SELECT COUNT(*) FROM tbl_mesas m WHERE m.id_area = a.id) mesas, " &
                "       (SELECT COUNT(*) FROM tbl_mesas m WHERE m.id_area = a.id AND m.Estado = 1) ocupadas " &
                "  FROM tbl_areas a WHERE a.tipo = 1 ORDER BY IFNULL(a.orden, a.id)")
            ' With no result set the list stays cleared, and the summary label keeps its previous
            ' text because `ResumirEstado` is skipped.
            If ds Is Nothing OrElse ds.Tables.Count = 0 Then Exit Sub

            For Each r As DataRow In ds.Tables(0).Rows
                Dim item As New ListViewItem(r("id").ToString())
                item.SubItems.Add(r("Descripcion").ToString().Trim())
                item.SubItems.Add(r("orden").ToString())
                item.SubItems.Add(r("mesas").ToString())
                item.SubItems.Add(r("ocupadas").ToString())

                ' Only a value that `Val` reads as 1 counts as active. An empty or NULL value
                ' reads as 0, so the row is shown as inactive.
                Dim activo As Boolean = Val(r("activo").ToString()) = 1
                item.SubItems.Add(If(activo, "Activo", "Inactivo"))
                ' `IdSeleccionado` returns this Tag, and callers treat 0 as "nothing selected", so
                ' a non-numeric id would behave like no selection.
                item.Tag = CInt(Val(r("id").ToString()))

                ' Ámbar si el salón no tiene mesas: su pestaña saldría vacía
                ' en el punto de venta.
                If Val(r("mesas").ToString()) = 0 Then
                    ' The amber colour takes priority over grey. An inactive area with no tables
                    ' is shown amber with the state text "Inactivo · sin mesas".
                    item.ForeColor = Color.FromArgb(180, 95, 6)
                    ' `AlternarActivo` tests this text with `StartsWith("Activo")`, so the suffix
                    ' does not change the result. "Inactivo" does not match because it starts with
                    ' "I".
                    item.SubItems(5).Text &= " · sin mesas"
                ElseIf Not activo Then
                    item.ForeColor = Color.FromArgb(140, 140, 140)
                End If

                _lista.Items.Add(item)
            Next

            ResumirEstado()
            AjustarBotones()

        Catch ex As Exception
            ' The error is logged and reported in the activity panel. Any rows added before the
            ' failure stay in the list.
            EventLogHelper.LogError("frmSalones.Cargar", ex, Nothing)
            _bitacora.Falla("Salones", "No se pudieron leer los salones: " & ex.Message)
        Finally
            _lista.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Counts rows whose Mesas cell is exactly "0", the text `COUNT(*)` gives for an area without
    ''' tables. For example, 5 rows with 2 zeros give "5 salones · 2 sin mesas asignadas" in amber.
    ''' </summary>
    Private Sub ResumirEstado()
        Dim total As Integer = _lista.Items.Count
        Dim sinMesas As Integer = 0
        For Each item As ListViewItem In _lista.Items
            If item.SubItems(3).Text = "0" Then sinMesas += 1
        Next

        If total = 0 Then
            _resumen.Text = "No hay salones. El punto de venta no mostrará ninguna pestaña."
            _resumen.ForeColor = Color.FromArgb(180, 95, 6)
        ElseIf sinMesas > 0 Then
            _resumen.Text = $"{total} salones · {sinMesas} sin mesas asignadas"
            _resumen.ForeColor = Color.FromArgb(180, 95, 6)
        Else
            _resumen.Text = $"{total} salones"
            _resumen.ForeColor = Color.FromArgb(90, 100, 112)
        End If
    End Sub

    Private Sub AjustarBotones()
        ' `MultiSelect` is off, so at most one row can be selected.
        Dim hay As Boolean = _lista.SelectedItems.Count > 0
        _btnEditar.Enabled = hay
        _btnBaja.Enabled = hay
        _btnMesas.Enabled = hay
    End Sub

    ''' <summary>
    ''' Returns 0 as the "no selection" value. The Tag was set to an Integer in `Cargar`, so `CInt`
    ''' simply unboxes it.
    ''' </summary>
    Private Function IdSeleccionado() As Integer
        If _lista.SelectedItems.Count = 0 Then Return 0
        Return CInt(_lista.SelectedItems(0).Tag)
    End Function

    '#########################################################################
    '  Acciones
    '#########################################################################

    Private Sub Nuevo()
        ' An id of 0 makes the dialog start empty and take its insert path. `NombreSalon` is read
        ' inside the `Using` block, before the dialog is disposed.
        Using f As New frmSalonEdicion(0)
            If f.ShowDialog(Me) = DialogResult.OK Then
                ' The list is reloaded before the success message so that the new row is already
                ' visible.
                Cargar()
                _bitacora.Exito("Salones", $"Salón «{f.NombreSalon}» creado.")
            End If
        End Using
    End Sub

    Private Sub Editar()
        Dim id As Integer = IdSeleccionado()
        ' In a single-line If, both the warning and the `Exit Sub` run only when the id is 0.
        If id = 0 Then _bitacora.Aviso("Salones", "Seleccione un salón para editarlo.") : Exit Sub

        Using f As New frmSalonEdicion(id)
            If f.ShowDialog(Me) = DialogResult.OK Then
                Cargar()
                _bitacora.Exito("Salones", $"Salón «{f.NombreSalon}» actualizado.")
            End If
        End Using
    End Sub

    Private Sub AbrirMesas()
        Dim id As Integer = IdSeleccionado()
        If id = 0 Then _bitacora.Aviso("Salones", "Seleccione un salón.") : Exit Sub

        Try
            ' The form is shown modeless as a document tab in the main form's `DockPanel`, so it
            ' is not disposed here. Failures are reported in a message box rather than in the
            ' activity panel.
            Dim f As New frmMesas() With {.SalonInicial = id}
            f.Show(My.Forms.Main.DockPanel, WeifenLuo.WinFormsUI.Docking.DockState.Document)
        Catch ex As Exception
            EventLogHelper.LogError("frmSalones.AbrirMesas", ex, $"id={id}")
            MessageBox.Show(Me, "No se pudo abrir el mantenimiento de mesas:" & vbCrLf & vbCrLf & ex.Message,
                            "Salones y canales", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Los salones se desactivan en vez de borrarse.
    ''' </summary>
    Private Sub AlternarActivo()
        Dim id As Integer = IdSeleccionado()
        If id = 0 Then _bitacora.Aviso("Salones", "Seleccione un salón.") : Exit Sub

        ' Name, state and counts come from the list as last loaded, not from a fresh query.
        Dim nombre As String = _lista.SelectedItems(0).SubItems(1).Text
        Dim estaActivo As Boolean = _lista.SelectedItems(0).SubItems(5).Text.StartsWith("Activo")
        Dim mesas As Integer = CInt(Val(_lista.SelectedItems(0).SubItems(3).Text))
        Dim ocupadas As Integer = CInt(Val(_lista.SelectedItems(0).SubItems(4).Text))

        ' Desactivar un salón con mesas ocupadas deja esas cuentas sin pantalla:
        ' la pestaña desaparece en el punto de venta.
        If estaActivo AndAlso ocupadas > 0 Then
            ' A confirmation is asked only when deactivating an area with occupied tables.
            ' Reactivating never asks.
            Dim resp As DialogResult = MessageBox.Show(
                Me, $"{nombre} tiene {ocupadas} mesa(s) ocupada(s)." & vbCrLf & vbCrLf &
                     "Al desactivarlo, su pestaña deja de verse en el punto de venta " &
                     "y esas cuentas quedan sin acceso hasta que vuelva a activarse." &
                     vbCrLf & vbCrLf & "¿Desactivarlo igual?",
                "Salones y canales", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
            ' Any answer other than Yes, including closing the box, leaves the state unchanged.
            If resp <> DialogResult.Yes Then Exit Sub
        End If

        Try
            ' The flag is flipped from the state shown in the list: "Activo" writes 0 and
            ' "Inactivo" writes 1. `tipo=1` limits the update to the same kind of rows the list
            ' shows.
            BDTools.UpdateRegistrosS(
                $"UPDATE tbl_areas SET activo={If(estaActivo, 0, 1)} WHERE id={id} AND tipo=1")
            Cargar()
            ' The suffix is added only when reactivating an area with zero tables. For example,
            ' reactivating "TERRAZA" with 0 tables gives "Salón «TERRAZA» reactivado. Todavía no
            ' tiene mesas asignadas."
            Dim msg As String =
                $"Salón «{nombre}» {If(estaActivo, "desactivado", "reactivado")}." &
                If(estaActivo OrElse mesas <> 0, "", " Todavía no tiene mesas asignadas.")
            ' A deactivation is logged as a warning and a reactivation as a success.
            If estaActivo Then
                _bitacora.Aviso("Salones", msg)
            Else
                _bitacora.Exito("Salones", msg)
            End If
        Catch ex As Exception
            EventLogHelper.LogError("frmSalones.AlternarActivo", ex, $"id={id}")
            _bitacora.Falla("Salones", "No se pudo cambiar el estado: " & ex.Message)
        End Try
    End Sub

    Private Sub frmSalones_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

    End Sub
End Class


''' <summary>
''' Alta y edición de un salón o canal. El nombre dado es el texto de la
''' pestaña en el punto de venta.
''' </summary>
Public Class frmSalonEdicion
    Inherits Form

    ''' <summary>
    ''' A value greater than 0 edits that row. Any other value leaves the fields empty and makes
    ''' `Guardar` insert a new row.
    ''' </summary>
    Private ReadOnly _id As Integer
    Private _txtNombre As TextBox
    Private _numOrden As NumericUpDown
    Private _chkActivo As CheckBox
    Private _cboImpresora As ComboBox
    Private _lblMesas As Label

    ''' <summary>
    ''' Set only after a successful save, so callers read it once `ShowDialog` has returned OK.
    ''' </summary>
    Public Property NombreSalon As String = ""

    Public Sub New(id As Integer)
        _id = id
        ' The controls must exist before `Cargar` writes into them, and `_id` must be assigned
        ' before `ArmarInterfaz` picks the window title from it.
        ArmarInterfaz()
        If _id > 0 Then Cargar()
    End Sub

    Private Sub ArmarInterfaz()
        Me.Text = If(_id > 0, "Editar salón o canal", "Nuevo salón o canal")
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(440, 300)
        Me.Font = New Font("Segoe UI", 9.0!)

        ' `y` is the running top coordinate; each row of controls advances it by a fixed step.
        Dim y = 20
        Const margen As Integer = 18
        Const izq As Integer = 140
        Const ancho As Integer = 274

        Me.Controls.Add(Etiqueta("Nombre:", margen, y + 3))
        _txtNombre = New TextBox With {.Left = izq, .Top = y, .Width = ancho,
                                       .MaxLength = 60, .CharacterCasing = CharacterCasing.Upper}
        Me.Controls.Add(_txtNombre)
        y += 26
        Me.Controls.Add(New Label With {
            .Text = "Es el texto de la pestaña en el punto de venta.",
            .Left = izq, .Top = y, .Width = ancho, .Height = 18,
            .ForeColor = Color.FromArgb(110, 118, 129),
            .Font = New Font("Segoe UI", 8.25!)
        })
        y += 28

        Me.Controls.Add(Etiqueta("Orden en pantalla:", margen, y + 3))
        _numOrden = New NumericUpDown With {.Left = izq, .Top = y, .Width = 70,
                                            .Minimum = 0, .Maximum = 99, .Value = 0}
        Me.Controls.Add(_numOrden)
        _chkActivo = New CheckBox With {.Text = "Activo", .Left = izq + 150,
                                        .Top = y + 1, .AutoSize = True, .Checked = True}
        Me.Controls.Add(_chkActivo)
        y += 34

        Me.Controls.Add(Etiqueta("Impresora precuenta:", margen, y + 3))
        _cboImpresora = New ComboBox With {.Left = izq, .Top = y, .Width = ancho,
                                           .DropDownStyle = ComboBoxStyle.DropDown}
        CargarImpresoras()
        Me.Controls.Add(_cboImpresora)
        y += 26
        Me.Controls.Add(New Label With {
            .Text = "Donde sale la precuenta de este ambiente. Vacío = impresora de caja.",
            .Left = izq, .Top = y, .Width = ancho, .Height = 18,
            .ForeColor = Color.FromArgb(110, 118, 129),
            .Font = New Font("Segoe UI", 8.25!)
        })
        y += 28

        ' Stays blank for a new area, because `Cargar` runs only when `_id` is greater than 0.
        _lblMesas = New Label With {.Left = izq, .Top = y, .Width = ancho, .Height = 30,
                                    .ForeColor = Color.FromArgb(110, 118, 129),
                                    .Font = New Font("Segoe UI", 8.25!)}
        Me.Controls.Add(_lblMesas)
        y += 38

        Dim btnOK As New Button With {.Text = "Guardar", .Left = izq + 92, .Top = y,
                                      .Width = 90, .Height = 30}
        ' The Save button has no `DialogResult`, so the dialog stays open when validation fails.
        ' `Guardar` sets OK only after a successful write.
        AddHandler btnOK.Click, Sub() Guardar()
        Me.Controls.Add(btnOK)
        Dim btnCancel As New Button With {.Text = "Cancelar", .Left = izq + 188, .Top = y,
                                          .Width = 86, .Height = 30,
                                          .DialogResult = DialogResult.Cancel}
        Me.Controls.Add(btnCancel)
        ' Esc triggers the Cancel button, so `ShowDialog` returns Cancel and the list is not
        ' reloaded.
        Me.CancelButton = btnCancel
    End Sub

    Private Function Etiqueta(t As String, x As Integer, y As Integer) As Label
        Return New Label With {.Text = t, .Left = x, .Top = y, .AutoSize = True,
                               .ForeColor = Color.FromArgb(55, 65, 81)}
    End Function

    Private Sub CargarImpresoras()
        Try
            ' If enumerating printers throws, the error is logged and the combo stays empty, but
            ' the dialog still opens.
            For Each p As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
                _cboImpresora.Items.Add(p)
            Next
        Catch ex As Exception
            EventLogHelper.LogError("frmSalonEdicion.CargarImpresoras", ex, Nothing)
        End Try
    End Sub

    Private Sub Cargar()
        Try
            Dim ds = BDTools.CargaDS(
                "SELECT Descripcion, IFNULL(orden, id) orden, activo, IFNULL(impresora,'') impresora, " &
                "       (SELECT COUNT(*) FROM tbl_mesas m WHERE m.id_area = tbl_areas.id) mesas " &
                "  FROM tbl_areas WHERE id = " & _id & " AND tipo = 1")
            ' When no matching row is found, the controls keep their defaults and no message is
            ' shown.
            If ds Is Nothing OrElse ds.Tables.Count = 0 OrElse ds.Tables(0).Rows.Count = 0 Then Exit Sub

            Dim r = ds.Tables(0).Rows(0)
            _txtNombre.Text = r("Descripcion").ToString().Trim()
            ' NumericUpDown.Value throws outside Minimum–Maximum, so the maximum is raised to fit a
            ' larger stored order and a negative one is clamped to 0.
            Dim orden As Integer = CInt(Val(r("orden").ToString()))
            _numOrden.Maximum = Math.Max(_numOrden.Maximum, orden)
            _numOrden.Value = Math.Max(0, orden)
            _chkActivo.Checked = Val(r("activo").ToString()) = 1
            ' Setting `Text` on an editable combo shows the stored name even when that printer is
            ' not installed here.
            _cboImpresora.Text = r("impresora").ToString()

            Dim mesas As Integer = CInt(Val(r("mesas").ToString()))
            _lblMesas.Text = If(mesas = 0,
                "Todavía no tiene mesas. Su pestaña saldrá vacía en el punto de venta.",
                $"Tiene {mesas} mesa(s) asignada(s).")
            ' Only the no-tables case turns amber. Otherwise the grey set in `ArmarInterfaz`
            ' remains.
            If mesas = 0 Then _lblMesas.ForeColor = Color.FromArgb(180, 95, 6)

        Catch ex As Exception
            EventLogHelper.LogError("frmSalonEdicion.Cargar", ex, $"id={_id}")
            MessageBox.Show(Me, "No se pudo leer el salón:" & vbCrLf & vbCrLf & ex.Message,
                            "Salones y canales", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub Guardar()
        ' The trimmed name is used for the duplicate check, for the SQL write and for
        ' `NombreSalon`.
        Dim nombre As String = _txtNombre.Text.Trim()
        If nombre.Length = 0 Then
            MessageBox.Show(Me, "El salón necesita un nombre.", "Salones y canales",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            _txtNombre.Focus()
            Exit Sub
        End If
        ' The escaped name is placed between single quotes in both the duplicate query and the
        ' write.
        Dim nomSql As String = MySql.Data.MySqlClient.MySqlHelper.EscapeString(nombre)

        Try
            ' No dos salones con el mismo nombre: en el punto de venta se
            ' distinguen por la pestaña.
            Dim existentes As Integer = CInt(Val(Conexion.BuscarDato(
                "SELECT COUNT(*) FROM tbl_areas WHERE tipo = 1 AND id <> " & _id &
                " AND UPPER(TRIM(Descripcion)) = UPPER(TRIM('" & nomSql & "'))", 0)))
            ' The row being edited is excluded by `id <> _id`, so saving an area under its own
            ' name passes. Trimming and `UPPER` make "Terraza " match "TERRAZA".
            If existentes > 0 Then
                MessageBox.Show(Me, $"Ya existe un salón llamado «{nombre}».", "Salones y canales",
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                _txtNombre.Focus()
                Exit Sub
            End If

            ' An empty combo text is stored as an empty string.
            Dim impSql As String = MySql.Data.MySqlClient.MySqlHelper.EscapeString(_cboImpresora.Text.Trim())
            ' An edit rewrites name, order, printer and active flag. An insert also writes `tipo`
            ' 1, which makes the new row appear in the list query, along with the fixed defaults
            ' in the VALUES clause.
            If _id > 0 Then
                BDTools.UpdateRegistrosS(
                    $"UPDATE tbl_areas SET Descripcion='{nomSql}', orden={Convert.ToInt32(_numOrden.Value)}, " &
                    $" impresora='{impSql}', activo={If(_chkActivo.Checked, 1, 0)} " &
                    $"WHERE id={_id} AND tipo=1")
            Else
                ' Alta: color, prefijo de icono, destino y minutos de alerta
                ' con sus valores por defecto.
                BDTools.UpdateRegistrosS(
                    "INSERT INTO tbl_areas (Descripcion, Estado, tipo, impresora, color, icono_prefix, " &
                    "orden, activo, destino, minutos_alerta) " &
                    $"VALUES ('{nomSql}', 1, 1, '{impSql}', '#2980B9', 'm_', {Convert.ToInt32(_numOrden.Value)}, " &
                    $"{If(_chkActivo.Checked, 1, 0)}, 'IMPRESORA', 10)")
            End If

            ' Assigned before `DialogResult` so the caller reads the saved name once the modal
            ' call returns.
            NombreSalon = nombre
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ' On failure the dialog stays open with the entered values, so the user can retry.
            EventLogHelper.LogError("frmSalonEdicion.Guardar", ex, $"id={_id} nombre={nombre}")
            MessageBox.Show(Me, "No se pudo guardar: " & ex.Message, "Salones y canales",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub frmSalonEdicion_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Closing a modal dialog without setting `DialogResult` makes `ShowDialog` return Cancel,
        ' so the caller does not reload.
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

End Class
