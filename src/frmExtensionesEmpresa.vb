''' <summary>
''' Edits a company's key/value "extensions" in a two-column grid and writes changes through
''' ExtensionesEmpresaRepository. On load the form builds the cell editors and the header row, then
''' fills one row per stored record and tags each row with the key it was loaded under. Row 0 is the
''' fixed header, so data rows start at index 1 and the count subtracts one. The row tags and
''' _extensionesOriginales track which keys exist in storage, so deleting or renaming a row removes
''' the stored record. Saving first validates every key and only then upserts row by row, reloading
''' from storage when all writes succeed.
''' </summary>
Public Class frmExtensionesEmpresa

    Private _empresaId As String
    Private _empresaNombre As String
    ''' <summary>
    ''' Keys known to be stored, compared ignoring case; cleared and refilled on every load and
    ''' consulted by delete.
    ''' </summary>
    Private _extensionesOriginales As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    Private _editorExt As SourceGrid.Cells.Editors.TextBox
    Private _editorCont As SourceGrid.Cells.Editors.TextBox

    ''' <summary>
    ''' A null or blank id only shows a warning and no form is created; otherwise the form opens as
    ''' a document tab in the main dock panel.
    ''' </summary>
    Public Shared Sub Abrir(empresaId As String, Optional empresaNombre As String = "")
        If String.IsNullOrWhiteSpace(empresaId) Then
            MessageBox.Show("Debe seleccionar una empresa primero.", "Aviso",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Dim frm As New frmExtensionesEmpresa(empresaId, empresaNombre)
        frm.Show(Main.DockPanel, WeifenLuo.WinFormsUI.Docking.DockState.Document)
    End Sub

    Public Sub New(empresaId As String, empresaNombre As String)
        InitializeComponent()
        _empresaId = empresaId
        _empresaNombre = empresaNombre
    End Sub

    Private Sub frmExtensionesEmpresa_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        UIStyleHelper.AplicarEstiloFormulario(Me)
        UIStyleHelper.AplicarToolStrip(toolbar)
        ActualizarConteo()
        InicializarEditores()
        ConfigurarEncabezados()
        CargarExtensiones()
    End Sub

    ' ==========================================
    ' EDITORES EN LÍNEA
    ' ==========================================

    Private Sub InicializarEditores()
        ' Columna Extensión: editor de texto con límite de 20 caracteres
        _editorExt = New SourceGrid.Cells.Editors.TextBox(GetType(String))
        ' The 20-character limit only restricts what is typed through this editor, not what is
        ' loaded from storage.
        _editorExt.Control.MaxLength = 20

        ' Columna Contenido: editor de texto libre
        _editorCont = New SourceGrid.Cells.Editors.TextBox(GetType(String))
    End Sub

    ' ==========================================
    ' ENCABEZADOS DEL GRID
    ' ==========================================

    Private Sub ConfigurarEncabezados()
        ' Resizing to one row drops any existing rows and leaves just the header, which FixedRows
        ' marks as fixed; this is why every loop starts at row 1.
        grid.Redim(1, 2)
        grid.FixedRows = 1
        grid.FixedColumns = 0
        grid.SelectionMode = SourceGrid.GridSelectionMode.Row

        grid.Columns(0).Width = 260
        grid.Columns(1).AutoSizeMode = SourceGrid.AutoSizeMode.EnableStretch
        grid.AutoStretchColumnsToFitWidth = True

        grid.BackColor = UIStyleHelper.LightColor
        grid.BorderStyle = BorderStyle.None

        Dim viewHeader As New SourceGrid.Cells.Views.ColumnHeader()
        viewHeader.BackColor = UIStyleHelper.PrimaryColor
        viewHeader.ForeColor = Color.White
        viewHeader.Font = New Font("Segoe UI", 9, FontStyle.Bold)
        viewHeader.TextAlignment = DevAge.Drawing.ContentAlignment.MiddleCenter

        grid(0, 0) = New SourceGrid.Cells.ColumnHeader("Extensión (clave)") With {.View = viewHeader}
        grid(0, 1) = New SourceGrid.Cells.ColumnHeader("Contenido / Valor") With {.View = viewHeader}
    End Sub

    ' ==========================================
    ' CARGA DE DATOS
    ' ==========================================

    Private Sub CargarExtensiones()
        ' Repeatedly removes index 1 until only the header remains, so a reload never duplicates
        ' rows.
        While grid.RowsCount > 1
            grid.Rows.Remove(1)
        End While
        _extensionesOriginales.Clear()

        Dim dt = ExtensionesEmpresaRepository.GetByEmpresa(_empresaId)
        For Each drw As DataRow In dt.Rows
            Dim ext = drw("Extension").ToString()
            ' A database null is shown as an empty string, so the cell never holds DBNull.
            Dim cont = If(drw("Contenido") Is DBNull.Value, "", drw("Contenido").ToString())
            _extensionesOriginales.Add(ext)
            AgregarFilaGrid(ext, cont)
            ' The tag keeps the key as loaded, even after the cell text is edited, so save can
            ' detect a renamed key.
            grid.Rows(grid.RowsCount - 1).Tag = ext
        Next

        ActualizarConteo()
        grid.AutoSizeCells()
    End Sub

    Private Sub AgregarFilaGrid(ext As String, cont As String)
        ' The row count before insertion is the new last index: a header plus three rows gives
        ' index 4.
        Dim idx = grid.RowsCount
        grid.Rows.Insert(idx)
        grid(idx, 0) = New SourceGrid.Cells.Cell(ext, _editorExt)
        grid(idx, 1) = New SourceGrid.Cells.Cell(cont, _editorCont)
    End Sub

    ' ==========================================
    ' BOTONES TOOLBAR
    ' ==========================================

    Private Sub btnAgregar_Click(sender As Object, e As EventArgs) Handles btnAgregar.Click
        AgregarFilaGrid("", "")
        ActualizarConteo()
        ' The new row is always last; focusing and scrolling there lets the user start typing the
        ' key.
        Dim nuevoIdx = grid.RowsCount - 1
        grid.Selection.Focus(New SourceGrid.Position(nuevoIdx, 0), True)
        grid.ShowCell(New SourceGrid.Position(nuevoIdx, 0), False)
    End Sub

    Private Sub btnEliminar_Click(sender As Object, e As EventArgs) Handles btnEliminar.Click
        Dim pos = grid.Selection.ActivePosition
        ' Row 0 is the header, and a negative row means nothing is selected; both are ignored.
        If pos.Row <= 0 Then Return

        Dim extAEliminar = If(grid(pos.Row, 0).Value?.ToString(), "")
        Dim msg = If(String.IsNullOrWhiteSpace(extAEliminar),
                     "¿Eliminar la fila seleccionada?",
                     $"¿Eliminar la extensión ""{extAEliminar}""?")
        If MessageBox.Show(msg, "Confirmar eliminación",
                           MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then Return

        ' Rows added with btnAgregar have no tag, so they are only removed from the grid; tagged
        ' rows are deleted from storage immediately, without waiting for Guardar.
        Dim extOriginal = If(TryCast(grid.Rows(pos.Row).Tag, String), "")
        If Not String.IsNullOrWhiteSpace(extOriginal) AndAlso _extensionesOriginales.Contains(extOriginal) Then
            ExtensionesEmpresaRepository.Delete(_empresaId, extOriginal)
            _extensionesOriginales.Remove(extOriginal)
        End If

        grid.Rows.Remove(pos.Row)
        ActualizarConteo()
    End Sub

    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        ' Moving focus to the header cell ends any in-place edit so the loops below read committed
        ' values.
        grid.Selection.Focus(New SourceGrid.Position(0, 0), True)

        ' Validar antes de guardar
        Dim vistas As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For fila As Integer = 1 To grid.RowsCount - 1
            ' Keys are trimmed and compared ignoring case, so " Foo" and "foo" count as
            ' duplicates; one bad row stops the save before anything is written.
            Dim extVista = If(grid(fila, 0).Value?.ToString().Trim(), "")
            If String.IsNullOrWhiteSpace(extVista) Then
                MessageBox.Show("Hay filas con la extensión (clave) vacía. Complételas o elimínelas.",
                                "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                grid.Selection.Focus(New SourceGrid.Position(fila, 0), True)
                Exit Sub
            End If
            If Not vistas.Add(extVista) Then
                MessageBox.Show($"La extensión ""{extVista}"" está duplicada. Las claves deben ser únicas.",
                                "Validación", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                grid.Selection.Focus(New SourceGrid.Position(fila, 0), True)
                Exit Sub
            End If
        Next

        Dim errores As Integer = 0
        For fila As Integer = 1 To grid.RowsCount - 1
            Dim extG = grid(fila, 0).Value?.ToString().Trim()
            Dim contG = If(grid(fila, 1).Value?.ToString(), "")
            Dim extOrig = TryCast(grid.Rows(fila).Tag, String)
            ' A failed upsert only counts an error and leaves that row's tag and old stored key
            ' untouched.
            If Not ExtensionesEmpresaRepository.Upsert(_empresaId, extG, contG) Then
                errores += 1
            Else
                ' A loaded key that no longer appears in the grid was renamed, so the old record
                ' is deleted after the new one is written. Row tagged "A" edited to "B": upsert B,
                ' "A" is not in vistas, delete A. Edited to "a": vistas contains it ignoring case,
                ' so nothing is deleted.
                If Not String.IsNullOrEmpty(extOrig) AndAlso Not vistas.Contains(extOrig) Then
                    ExtensionesEmpresaRepository.Delete(_empresaId, extOrig)
                    _extensionesOriginales.Remove(extOrig)
                End If
                _extensionesOriginales.Add(extG)
                ' Updating the tag keeps a retry after partial failure from deleting the same old
                ' key again.
                grid.Rows(fila).Tag = extG
            End If
        Next

        ' Only a fully successful save reloads; after errors the edited grid stays as it is so the
        ' user can try again.
        If errores = 0 Then
            MessageBox.Show("Extensiones guardadas correctamente.", "Éxito",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            CargarExtensiones()
        Else
            MessageBox.Show($"Se produjeron {errores} error(es) al guardar.", "Advertencia",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub btnCerrar_Click(sender As Object, e As EventArgs) Handles btnCerrar.Click
        Me.Close()
    End Sub

    ' ==========================================
    ' MISC
    ' ==========================================

    Private Sub ActualizarConteo()
        ' RowsCount minus one excludes the header row from the shown count.
        lblEmpresaStrip.Text = $"Empresa: {_empresaNombre}  [{_empresaId}]  |  {grid.RowsCount - 1} extensión(es)"
    End Sub

End Class
