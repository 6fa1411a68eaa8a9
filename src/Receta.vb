' Windows Forms editor for a production recipe: a produced article, yield, unit, portions, status,
' and a grid of ingredient lines holding quantity, planned waste % and standard and real unit
' costs. On load it fills an article lookup, builds the grid columns and, in edit mode, reads the
' header and lines from tbl_recetas and tbl_recetas_detalle. Every cell, yield or portion edit
' goes through RecalcularLinea for the row and RecalcularTotales for the summary labels; these
' computed figures are display only. Ingredient text is kept as "id — descripción", and
' ResolverArticulo turns it back into an article, first from the in-memory dictionary and then by
' querying. Saving validates everything, then in one transaction writes the header, replaces all
' detail lines and recomputes the stored totals, while _dirty drives the unsaved-changes prompt on
' close.
Imports WeifenLuo.WinFormsUI.Docking

Public Class Receta

    ''' <summary>
    ''' The caller sets this together with Tag "Editar" before showing the form; after the first
    ''' successful insert it holds the new recipe id, so later saves target that row.
    ''' </summary>
    Public IdRecetaEditar As Integer = 0 ' 0 = insertar ; >0 = editar

    ''' <summary>
    ''' Fixed at load and switched to True after a successful save; it chooses INSERT or UPDATE and
    ''' skips the produced-article check, since the product box is locked in edit mode.
    ''' </summary>
    Private _modoEdicion As Boolean = False
    ''' <summary>
    ''' Set by every edit handler and cleared at the end of load and after saving; only
    ''' btnCerrar_Click reads it.
    ''' </summary>
    Private _dirty As Boolean = False   ' cambios sin guardar
    Private _autoArticulos As New AutoCompleteStringCollection   ' fuente autocomplete
    ' texto "id — descripción" → datos del artículo
    Private _dicArticulos As New Dictionary(Of String, (id As String, Descripcion As String, um As String))(StringComparer.OrdinalIgnoreCase)


    Private Sub Receta_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Paleta por defecto:
        HtmlString.FormBaccolor(Me)
        ' Cargar autocomplete de artículos (insumos y productos terminados)
        CargarAutocompleteArticulos()

        ' Configurar columnas del grid
        ConfigurarGrid()

        ' Modo edición o inserción
        If Me.Tag IsNot Nothing AndAlso Me.Tag.ToString() = "Editar" AndAlso IdRecetaEditar > 0 Then
            _modoEdicion = True
            Me.Text = $"Editar receta N° {IdRecetaEditar}"
            CargarReceta(IdRecetaEditar)
        Else
            _modoEdicion = False
            Me.Text = "Nueva receta"
            ' Inserción: dejar selecciones por defecto
            CboEstado.SelectedIndex = 0
            TxtRendimiento.Text = "1"
            CmbUnidad.SelectedIndex = 0
        End If
        ' Setting the yield text, combo indexes and loaded rows fires the TextChanged,
        ' SelectedIndexChanged and RowsRemoved handlers, which all set _dirty, so it is reset here
        ' and a freshly opened form counts as unchanged.
        _dirty = False
    End Sub

    Private Sub Receta_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        Me.Dispose()
    End Sub

#Region " Autocomplete "

    ''' <summary>Carga todos los artículos activos en el AutoCompleteStringCollection</summary>
    Private Sub CargarAutocompleteArticulos()
        ' Both collections are cleared so a repeated call doesn't accumulate entries; the
        ' dictionary is filled through its indexer, so a repeated key overwrites instead of
        ' throwing.
        _autoArticulos.Clear()
        _dicArticulos.Clear()

        ' The unit prefers unidad_medida_base and falls back to UMedida when it is null. Only
        ' estado=1 articles are listed here, although ResolverArticulo's database fallback does
        ' not filter on estado.
        Dim DS As DataSet = BDTools.CargaDS(
            "SELECT id, Descripcion, IFNULL(unidad_medida_base,UMedida) um " &
            "FROM tbl_articulos WHERE estado=1 ORDER BY Descripcion")

        For Each R As DataRow In DS.Tables(0).Rows
            ' Spaced em dash separator; every other method splits on " — " and takes the first
            ' part as the id, e.g. "A001 — Harina" gives "A001".
            Dim texto As String = $"{R("id")} — {R("Descripcion")}"
            _autoArticulos.Add(texto)
            _dicArticulos(texto) = (R("id").ToString(), R("Descripcion").ToString(), R("um").ToString())
        Next

        TxtProductoBusq.AutoCompleteMode = AutoCompleteMode.SuggestAppend
        TxtProductoBusq.AutoCompleteSource = AutoCompleteSource.CustomSource
        TxtProductoBusq.AutoCompleteCustomSource = _autoArticulos
    End Sub

#End Region

#Region " Grid "

    ''' <summary>
    ''' Clearing the columns first lets the method run again without duplicating them. The user
    ''' edits only Insumo, Cantidad and Merma; the others are computed or filled from article data.
    ''' AllowUserToAddRows leaves a trailing new row that every loop skips through IsNewRow.
    ''' </summary>
    Private Sub ConfigurarGrid()
        MGrid.Columns.Clear()
        MGrid.AutoGenerateColumns = False
        MGrid.AllowUserToAddRows = True
        MGrid.AllowUserToDeleteRows = True
        MGrid.RowHeadersWidth = 30
        MGrid.MultiSelect = False

        ' Fila 1 (izquierda)
        Dim colSec As New DataGridViewTextBoxColumn With {.Name = "Sec", .HeaderText = "Sec", .Width = 45, .ReadOnly = True}
        Dim colInsumo As New DataGridViewTextBoxColumn With {.Name = "Insumo", .HeaderText = "Insumo (id — descripción)", .Width = 280}
        ' UseColumnTextForButtonValue shows "…" on every row; clicks are recognised in
        ' CellContentClick by the column Name "Buscar".
        Dim colBuscar As New DataGridViewButtonColumn With {.Name = "Buscar", .HeaderText = "", .Text = "…", .UseColumnTextForButtonValue = True, .Width = 30}

        ' Fila 2 (derecha)
        Dim colCant As New DataGridViewTextBoxColumn With {.Name = "Cantidad", .HeaderText = "Cant. total", .Width = 85}
        Dim colUM As New DataGridViewTextBoxColumn With {.Name = "UM", .HeaderText = "UM", .Width = 50, .ReadOnly = True}
        Dim colCantUnit As New DataGridViewTextBoxColumn With {.Name = "CantUnit", .HeaderText = "Cant. unit", .Width = 85, .ReadOnly = True}
        Dim colMerma As New DataGridViewTextBoxColumn With {.Name = "Merma", .HeaderText = "Merma planif. %", .Width = 90}
        Dim colCostoStd As New DataGridViewTextBoxColumn With {.Name = "CostoStd", .HeaderText = "Costo std", .Width = 85, .ReadOnly = True}
        Dim colCostoReal As New DataGridViewTextBoxColumn With {.Name = "CostoReal", .HeaderText = "Costo real", .Width = 85, .ReadOnly = True}
        Dim colLinea As New DataGridViewTextBoxColumn With {.Name = "Linea", .HeaderText = "Línea total S/", .Width = 95, .ReadOnly = True}
        Dim colLineaUnit As New DataGridViewTextBoxColumn With {.Name = "LineaUnit", .HeaderText = "Línea unit S/", .Width = 95, .ReadOnly = True}

        ' These Name values are the keys used by every Cells("...") lookup in the class, so
        ' renaming a column means updating all of them.
        MGrid.Columns.AddRange(colSec, colInsumo, colBuscar, colCant, colUM, colCantUnit, colMerma, colCostoStd, colCostoReal, colLinea, colLineaUnit)

        ' Shading de las columnas auxiliares/calculadas (solo lectura)
        For Each nombre In {"Sec", "UM", "CantUnit", "CostoStd", "CostoReal", "Linea", "LineaUnit"}
            MGrid.Columns(nombre).DefaultCellStyle.BackColor = Color.FromArgb(244, 247, 250)
        Next
    End Sub

#End Region

#Region " Cargar ficha (modo editar) "

    ''' <summary>
    ''' Loads one recipe header plus its lines into the controls; the id is an Integer, so it goes
    ''' straight into the SQL text.
    ''' </summary>
    Private Sub CargarReceta(idRec As Integer)
        Dim DS As DataSet = BDTools.CargaDS(
            $"SELECT r.*, a.Descripcion FROM tbl_recetas r " &
            $"INNER JOIN tbl_articulos a ON a.id=r.id_articulo_prod WHERE r.id={idRec}")

        ' A missing recipe (or one whose product article no longer joins) warns and closes the
        ' form.
        If DS.Tables(0).Rows.Count = 0 Then
            MessageBox.Show("Receta no encontrada.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.Close()
            Exit Sub
        End If

        Dim R As DataRow = DS.Tables(0).Rows(0)

        ' Encabezado
        TxtProductoBusq.Text = $"{R("id_articulo_prod")} — {R("Descripcion")}"
        ' The produced article cannot be changed in edit mode; the UPDATE in btnGuardar_Click
        ' never touches id_articulo_prod.
        TxtProductoBusq.ReadOnly = True
        TxtDescripcion.Text = R("descripcion").ToString()
        ' Written with an invariant dot so DecOrZero reads it back exactly, e.g. 2.5 becomes
        ' "2.500".
        TxtRendimiento.Text = CDec(R("rendimiento")).ToString("F3", Globalization.CultureInfo.InvariantCulture)
        Dim UM As String = R("unidad_medida").ToString()
        ' A unit not in the design-time list is appended first so that assigning SelectedItem
        ' actually selects it.
        If Not CmbUnidad.Items.Contains(UM) Then CmbUnidad.Items.Add(UM)
        CmbUnidad.SelectedItem = UM
        ' A null porciones leaves the box blank, which DecOrZero reads as 0, so the per-portion
        ' label shows "—" and saving writes NULL.
        If Not IsDBNull(R("porciones")) Then TxtPorciones.Text = CDec(R("porciones")).ToString("0.###", Globalization.CultureInfo.InvariantCulture)
        TxtUnidadPorcion.Text = If(IsDBNull(R("unidad_porcion")), "", R("unidad_porcion").ToString())
        ' Any estado other than 1 maps to "Inactiva".
        CboEstado.SelectedIndex = If(CInt(R("estado")) = 1, 0, 1)  ' 0=Activa, 1=Inactiva

        ' Detalle
        Dim DSDet As DataSet = BDTools.CargaDS(
            $"SELECT d.sec, d.id_insumo, a.Descripcion, IFNULL(a.unidad_medida_base,a.UMedida) um, " &
            $"       d.cantidad, d.merma_pct, d.costo_std_snapshot, d.costo_real_vigente " &
            $"  FROM tbl_recetas_detalle d INNER JOIN tbl_articulos a ON a.id=d.id_insumo " &
            $" WHERE d.id_receta={idRec} ORDER BY d.sec")

        ' The inner join drops lines whose ingredient is missing from tbl_articulos. Costs come
        ' from the stored snapshot columns and are not re-queried, so an edited recipe keeps its
        ' saved prices until an ingredient is applied again.
        MGrid.Rows.Clear()
        For Each FR As DataRow In DSDet.Tables(0).Rows
            Dim idx As Integer = MGrid.Rows.Add()
            Dim Fila As DataGridViewRow = MGrid.Rows(idx)
            Fila.Cells("Sec").Value = FR("sec")
            Fila.Cells("Insumo").Value = $"{FR("id_insumo")} — {FR("Descripcion")}"
            ' Formatted with the current culture; DecOrZero turns a comma into a dot, so "1,50000"
            ' still reads as 1.5.
            Fila.Cells("Cantidad").Value = CDec(FR("cantidad")).ToString("F5")
            Fila.Cells("UM").Value = FR("um").ToString()
            Fila.Cells("Merma").Value = CDec(FR("merma_pct")).ToString("F2")
            Fila.Cells("CostoStd").Value = CDec(FR("costo_std_snapshot")).ToString("F5")
            Fila.Cells("CostoReal").Value = CDec(FR("costo_real_vigente")).ToString("F5")
            RecalcularLinea(Fila)
        Next

        ' Totals are computed once after every row's line values are set.
        RecalcularTotales()
    End Sub

#End Region

#Region " Cálculos de línea (solo visual, no persisten) "

    ''' <summary>
    ''' Linea = Cantidad × (1 + Merma/100) × CostoReal; CantUnit = Cantidad / yield without waste;
    ''' LineaUnit = Linea / yield. Example: quantity 2, waste 5, real cost 3, yield 4 gives 2.1 × 3
    ''' = 6.3, CantUnit 0.5, LineaUnit 1.575. Standard cost is used only in the totals.
    ''' </summary>
    Private Sub RecalcularLinea(row As DataGridViewRow)
        Try
            Dim cantTotal As Decimal = DecOrZero(row.Cells("Cantidad").Value)
            Dim merma As Decimal = DecOrZero(row.Cells("Merma").Value)
            Dim costoReal As Decimal = DecOrZero(row.Cells("CostoReal").Value)

            ' Cantidad efectiva incluyendo la merma planificada
            Dim cantConMerma As Decimal = cantTotal * (1 + merma / 100)
            Dim lineaTotal As Decimal = cantConMerma * costoReal

            row.Cells("Linea").Value = lineaTotal.ToString("F4")

            ' The yield is re-read from the text box on every call; zero, negative or unreadable
            ' text gives "0.0000" in both unit columns.
            Dim rendimiento As Decimal = DecOrZero(TxtRendimiento.Text)
            If rendimiento > 0 Then
                Dim cantUnit As Decimal = cantTotal / rendimiento
                Dim lineaUnit As Decimal = lineaTotal / rendimiento
                row.Cells("CantUnit").Value = cantUnit.ToString("F4")
                row.Cells("LineaUnit").Value = lineaUnit.ToString("F4")
            Else
                row.Cells("CantUnit").Value = "0.0000"
                row.Cells("LineaUnit").Value = "0.0000"
            End If
        Catch
            ' Any arithmetic failure, such as a Decimal overflow, zeroes the computed cells
            ' instead of propagating.
            row.Cells("Linea").Value = "0.0000"
            row.Cells("CantUnit").Value = "0.0000"
            row.Cells("LineaUnit").Value = "0.0000"
        End Try
    End Sub

    ''' <summary>
    ''' Nothing and DBNull give 0. Every comma is turned into a dot before the invariant parse with
    ''' NumberStyles.Any, so "12,5" gives 12.5; text that still fails, e.g. "1,234.5" becoming
    ''' "1.234.5", gives 0.
    ''' </summary>
    Private Function DecOrZero(v As Object) As Decimal
        If v Is Nothing OrElse IsDBNull(v) Then Return 0
        Dim d As Decimal
        If Decimal.TryParse(v.ToString().Replace(",", "."), Globalization.NumberStyles.Any,
                            Globalization.CultureInfo.InvariantCulture, d) Then Return d
        Return 0
    End Function

    ''' <summary>
    ''' Sums both real and standard lot cost with waste applied, then divides by yield for unit
    ''' cost. Example: two lines costing 6.3 and 4.2 real with yield 4 show S/ 10.50 total and S/
    ''' 2.62500 per unit.
    ''' </summary>
    Private Sub RecalcularTotales()
        Dim costoTotalReal As Decimal = 0
        Dim costoTotalStd As Decimal = 0

        For Each Fila As DataGridViewRow In MGrid.Rows
            If Fila.IsNewRow Then Continue For
            Dim CantReal As Decimal = DecOrZero(Fila.Cells("Cantidad").Value)
            Dim Merma As Decimal = DecOrZero(Fila.Cells("Merma").Value)
            ' Cantidad por lote incluyendo la merma planificada
            costoTotalReal += CantReal * (1 + Merma / 100) * DecOrZero(Fila.Cells("CostoReal").Value)
            costoTotalStd += CantReal * (1 + Merma / 100) * DecOrZero(Fila.Cells("CostoStd").Value)
        Next

        Dim Rendimiento As Decimal = DecOrZero(TxtRendimiento.Text)
        Dim CostoUnidadReal As Decimal = If(Rendimiento > 0, costoTotalReal / Rendimiento, 0)
        Dim CostoUnidadStd As Decimal = If(Rendimiento > 0, costoTotalStd / Rendimiento, 0)

        ' Lote (total del lote)
        LblCostoTotalReal.Text = $"S/ {costoTotalReal:N2}"
        LblCostoUnitReal.Text = $"S/ {CostoUnidadReal:N5}"
        LblCostoTotalStd.Text = $"S/ {costoTotalStd:N2}"
        LblCostoUnitStd.Text = $"S/ {CostoUnidadStd:N5}"

        ' Por porción: si hay porciones digitadas mostramos el costo de cada ración
        ' tomando el lote listo como base.
        Dim Porciones As Decimal = DecOrZero(TxtPorciones.Text)
        ' Portion cost divides the whole real lot cost, not the per-unit cost, by the portions,
        ' e.g. 63 over 12 portions shows S/ 5.2500 followed by the portion unit text.
        If Porciones > 0 Then
            Dim costoPorcion As Decimal = costoTotalReal / Porciones
            LblCostoPorcion.Text = $"S/ {costoPorcion:N4} / {TxtUnidadPorcion.Text}"
        Else
            LblCostoPorcion.Text = "—"
        End If

        ' Variación real vs estándar
        If costoTotalStd > 0 Then
            ' Example: real 110 against standard 100 gives +10.0 %, shown in red; 5 up to 10 is
            ' amber; anything below 5, including negatives, is green. The format string prints an
            ' explicit sign.
            Dim variacionPct As Decimal = ((costoTotalReal - costoTotalStd) / costoTotalStd) * 100
            LblVariacion.Text = $"{variacionPct:+0.0;-0.0;0.0} %"
            If variacionPct >= 10 Then
                LblVariacion.ForeColor = Color.FromArgb(163, 45, 45)
            ElseIf variacionPct >= 5 Then
                LblVariacion.ForeColor = Color.FromArgb(212, 130, 30)
            Else
                LblVariacion.ForeColor = Color.FromArgb(39, 109, 17)
            End If
        Else
            LblVariacion.Text = "—"
            LblVariacion.ForeColor = Color.DimGray
        End If
    End Sub

#End Region

#Region " Eventos Grid "

    ''' <summary>
    ''' Only the Insumo column is validated; an edit in any column recomputes the row and totals and
    ''' marks the form dirty. Exceptions go to the event log, not to the user.
    ''' </summary>
    Private Sub MGrid_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles MGrid.CellEndEdit
        If e.RowIndex < 0 Then Exit Sub
        Dim Fila As DataGridViewRow = MGrid.Rows(e.RowIndex)

        Try
            ' Validar ID de insumo al escribirlo a mano
            If MGrid.Columns(e.ColumnIndex).Name = "Insumo" Then
                ' The typed text may be a full dictionary key or a bare id. A hit rewrites the
                ' cell in canonical form and fetches costs; a miss turns the row red and zeroes
                ' its UM and costs.
                Dim Escrito As String = If(Fila.Cells("Insumo").Value Is Nothing, "", Fila.Cells("Insumo").Value.ToString().Trim())
                If Escrito = "" Then
                    ' Se vació la celda → quitar el resaltado de error
                    MarcarFila(Fila, True)
                Else
                    Dim A = ResolverArticulo(Escrito)
                    If A.id <> "" Then
                        AplicarInsumo(Fila, A.id, A.Descripcion, A.um)
                    Else
                        ' ID inexistente → mostrarlo en rojo para corregir
                        MarcarFila(Fila, False)
                    End If
                End If
            End If

            RecalcularLinea(Fila)
            RecalcularTotales()
            _dirty = True
        Catch ex As Exception
            EventLogHelper.LogError("Receta.CellEndEdit", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the product search for the clicked row, pre-filtered with the id currently in the cell
    ''' (the whole text when it has no separator).
    ''' </summary>
    Private Sub MGrid_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles MGrid.CellContentClick
        If e.RowIndex < 0 Then Exit Sub
        If MGrid.Columns(e.ColumnIndex).Name <> "Buscar" Then Exit Sub

        Dim Fila As DataGridViewRow = MGrid.Rows(e.RowIndex)
        Dim TextoActual As String = If(Fila.Cells("Insumo").Value Is Nothing, "", Fila.Cells("Insumo").Value.ToString())
        Dim BuscarId As String = TextoActual.Split({" — "}, StringSplitOptions.None)(0).Trim()

        Try
            Using frm As New frmBuscarProducto
                If BuscarId <> "" Then frm.FiltroInicial = BuscarId
                If frm.ShowDialog(Me) = DialogResult.OK AndAlso frm.ProductoSeleccionado IsNot Nothing Then
                    Dim P As Producto = frm.ProductoSeleccionado
                    ' Las recetas referencian tbl_articulos: usar ID de artículo (Codigo)
                    Dim idIns As String = P.Codigo
                    ' The picked product's Codigo is resolved against tbl_articulos; when that
                    ' fails the product's own description and unit are applied, but the row is
                    ' still rejected on save, since the save resolves each ingredient again.
                    Dim A = ResolverArticulo(idIns)
                    If A.id <> "" Then
                        AplicarInsumo(Fila, A.id, A.Descripcion, A.um)
                    Else
                        AplicarInsumo(Fila, idIns, P.Descripcion, P.UnidadMedida)
                    End If
                    RecalcularLinea(Fila)
                    RecalcularTotales()
                    _dirty = True
                End If
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("Receta.BuscarInsumo", ex, Nothing)
        End Try
    End Sub

    ''' <summary>Carga los datos de un insumo (descripción, UM y costos estándar/real) en la fila.</summary>
    Private Sub AplicarInsumo(row As DataGridViewRow, idIns As String, desc As String, um As String)
        row.Cells("Insumo").Value = $"{idIns} — {desc}"
        row.Cells("UM").Value = um
        Dim idEsc As String = EscSql(idIns)
        ' Val returns 0 for empty or non-numeric results; costo_estandar null becomes 0 in SQL.
        Dim costoStd As Decimal = CDec(Val(Conexion.BuscarDato(
            $"SELECT IFNULL(costo_estandar,0) FROM tbl_articulos WHERE id='{idEsc}'", 0)))
        ' Real cost is the latest tbl_costomovil entry by Ejercicio, Periodo and ultimodia,
        ' falling back to costo_estandar when the article has no entry.
        Dim costoReal As Decimal = CDec(Val(Conexion.BuscarDato(
            $"SELECT IFNULL((SELECT cm.costo FROM tbl_costomovil cm WHERE cm.id_articulo='{idEsc}' " &
            $"ORDER BY cm.Ejercicio DESC, cm.Periodo DESC, cm.ultimodia DESC LIMIT 1), " &
            $"(SELECT IFNULL(costo_estandar,0) FROM tbl_articulos WHERE id='{idEsc}'))", 0)))
        row.Cells("CostoStd").Value = costoStd.ToString("F5")
        row.Cells("CostoReal").Value = costoReal.ToString("F5")
        ' Valores numéricos por defecto para que la línea no quede vacía
        If row.Cells("Cantidad").Value Is Nothing OrElse row.Cells("Cantidad").Value.ToString() = "" Then
            row.Cells("Cantidad").Value = "0"
        End If
        If row.Cells("Merma").Value Is Nothing OrElse row.Cells("Merma").Value.ToString() = "" Then
            row.Cells("Merma").Value = "0"
        End If
        MarcarFila(row, True)
    End Sub

    ''' <summary>Aplica o quita el resaltado de validación de la fila (insumo inexistente).</summary>
    Private Sub MarcarFila(row As DataGridViewRow, ok As Boolean)
        ' ErrorText shows the error icon in the row header; clearing it together with the back
        ' color removes both marks.
        If row Is Nothing Then Exit Sub
        If ok Then
            row.Cells("Insumo").Style.BackColor = Color.Empty
            row.ErrorText = ""
        Else
            row.Cells("Insumo").Style.BackColor = Color.FromArgb(253, 236, 235)
            row.ErrorText = "Insumo no encontrado: elígelo con el botón […]."
            ' Evita "ecos" de costos/línea de una búsqueda anterior en una fila inválida
            row.Cells("UM").Value = ""
            row.Cells("CostoStd").Value = "0.00000"
            row.Cells("CostoReal").Value = "0.00000"
        End If
    End Sub

    ''' <summary>Escapa un texto para incluirlo entre comillas simples en SQL.</summary>
    Private Shared Function EscSql(valor As String) As String
        ' Backslashes are doubled, since MySQL treats them as escapes inside quotes, and single
        ' quotes are doubled, e.g. O'B\x becomes O''B\\x.
        Return valor.Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>Devuelve los datos del artículo a partir de "id — descripción" o un id suelto.
    ''' Si no existe en tbl_articulos, devuelve id vacío.</summary>
    Private Function ResolverArticulo(texto As String) _
        As (id As String, Descripcion As String, um As String)
        ' An empty id in the returned tuple is the "not found" signal every caller tests.
        If String.IsNullOrWhiteSpace(texto) Then Return ("", "", "")
        Dim A As (id As String, Descripcion As String, um As String)
        ' A dictionary hit returns without any query; only active articles are in it.
        If _dicArticulos.TryGetValue(texto, A) Then Return (A.id, A.Descripcion, A.um)

        ' Otherwise the id before the separator is checked in tbl_articulos without an estado
        ' filter, then the description and unit are read in two more queries; the typed id, not
        ' the stored one, is returned.
        Dim idParte As String = texto.Split({" — "}, StringSplitOptions.None)(0).Trim()
        Dim correcto As String = Conexion.BuscarDato(
            $"SELECT id FROM tbl_articulos WHERE id='{EscSql(idParte)}'", 0)
        If correcto IsNot Nothing AndAlso correcto.Length > 0 Then
            Dim sql As String = $"SELECT Descripcion FROM tbl_articulos WHERE id='{EscSql(idParte)}'"
            Dim Descripcion As String = Conexion.BuscarDato(sql, 0)
            Dim um As String = Conexion.BuscarDato(
                $"SELECT IFNULL(unidad_medida_base,UMedida) FROM tbl_articulos WHERE id='{EscSql(idParte)}'", 0)
            Return (idParte, Descripcion, um)
        End If

        Return ("", "", "")
    End Function


    ''' <summary>
    ''' Shared by three text boxes. Every line's unit columns depend on the yield, so all rows are
    ''' recomputed; portions and portion unit only change the portion label, but take the same path.
    ''' </summary>
    Private Sub TxtRendimiento_TextChanged(sender As Object, e As EventArgs) Handles TxtRendimiento.TextChanged, TxtPorciones.TextChanged, TxtUnidadPorcion.TextChanged
        ' Al cambiar rendimiento recalcula CantUnit y LineaUnit de todas las filas
        For Each Fila As DataGridViewRow In MGrid.Rows
            If Fila.IsNewRow Then Continue For
            RecalcularLinea(Fila)
        Next
        RecalcularTotales()
        _dirty = True
    End Sub

    ' RowsRemoved, not UserDeletedRow: under Mono the Delete key removes the row without raising
    ' UserDeletedRow.
    Private Sub MGrid_RowsRemoved(sender As Object, e As DataGridViewRowsRemovedEventArgs) Handles MGrid.RowsRemoved
        ' Also raised by Rows.Clear in CargarReceta, which is why the load resets _dirty
        ' afterwards.
        RecalcularTotales()
        _dirty = True
    End Sub

    ''' <summary>
    ''' Header fields that don't enter the cost math only mark the form as changed.
    ''' </summary>
    Private Sub Encabezado_Changed(sender As Object, e As EventArgs) Handles TxtDescripcion.TextChanged, CmbUnidad.SelectedIndexChanged, CboEstado.SelectedIndexChanged
        _dirty = True
    End Sub

#End Region

#Region " Guardar "

    ''' <summary>
    ''' Validation stops at the first failure with a message and writes nothing: product id from the
    ''' text prefix, product existence for new recipes, positive yield, then per line an existing
    ''' ingredient, no repeated id (ignoring case) and quantity above 0.
    ''' </summary>
    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        Dim tx As MySql.Data.MySqlClient.MySqlTransaction = Nothing
        Try
            ' --- Validar encabezado ---
            Dim idArticuloProd As String = TxtProductoBusq.Text.Split({" — "}, StringSplitOptions.None)(0).Trim()
            If String.IsNullOrWhiteSpace(idArticuloProd) Then
                MessageBox.Show("Selecciona el artículo terminado que produce la receta.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            If Not _modoEdicion AndAlso ResolverArticulo(idArticuloProd).id = "" Then
                MessageBox.Show("El artículo terminado no existe.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            Dim Rendimiento As Decimal = DecOrZero(TxtRendimiento.Text)
            If Rendimiento <= 0 Then
                MessageBox.Show("Rendimiento debe ser mayor que cero.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' --- Validar detalle: rechazar insumo inexistente, duplicados y cantidad 0 ---
            Dim usados As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each Fila As DataGridViewRow In MGrid.Rows
                If Fila.IsNewRow Then Continue For
                Dim TextoIns As String = If(Fila.Cells("Insumo").Value Is Nothing, "", Fila.Cells("Insumo").Value.ToString().Trim())
                If TextoIns = "" Then Continue For ' fila vacía (se ignora al guardar)

                Dim A = ResolverArticulo(TextoIns)
                If A.id = "" Then
                    MarcarFila(Fila, False)
                    MessageBox.Show("Hay un insumo no encontrado. Corrígelo (usa el botón […]) antes de guardar.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                If Not usados.Add(A.id) Then
                    MessageBox.Show($"El insumo '{A.id}' está repetido. Consolídalo en una sola línea.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                If DecOrZero(Fila.Cells("Cantidad").Value) <= 0 Then
                    MessageBox.Show($"El insumo '{A.id}' tiene cantidad 0. Ingresa la cantidad o quita la línea.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
            Next

            ' With nothing selected the unit defaults to "g"; combo index 0 ("Activa") is stored
            ' as 1, anything else as 0.
            Dim UnidadMedida As String = If(CmbUnidad.SelectedItem Is Nothing, "g", CmbUnidad.SelectedItem.ToString())
            Dim Estado As Integer = If(CboEstado.SelectedIndex = 0, 1, 0)
            Dim Porciones As Decimal = DecOrZero(TxtPorciones.Text)
            Dim UnidadPorcion As String = EscSql(TxtUnidadPorcion.Text.Trim())
            Dim Descripcion As String = EscSql(TxtDescripcion.Text.Trim())

            Dim RendStr As String = Rendimiento.ToString("F5", Globalization.CultureInfo.InvariantCulture)
            ' Zero or blank portions and a blank portion unit are written as SQL NULL; numbers use
            ' an invariant dot so they parse as SQL literals.
            Dim PorcStr As String = If(Porciones > 0, Porciones.ToString("F3", Globalization.CultureInfo.InvariantCulture), "NULL")
            Dim UnidPorcStr As String = If(UnidadPorcion.Length > 0, $"'{UnidadPorcion}'", "NULL")

            ' --- UPSERT cabecera ---
            ' Header, detail lines and totals share one transaction: an error in any statement
            ' rolls all of them back, so the stored recipe keeps its previous lines.
            tx = DatabaseHelper.BeginTransaction()
            If Not _modoEdicion Then
                DatabaseHelper.ExecuteNonQuery(tx,
                    $"INSERT INTO tbl_recetas (id_articulo_prod, descripcion, rendimiento, unidad_medida, porciones, unidad_porcion, estado, usuario_creacion) " &
                    $"VALUES ('{EscSql(idArticuloProd)}', '{Descripcion}', {RendStr}, '{EscSql(UnidadMedida)}', " &
                    $"{PorcStr}, {UnidPorcStr}, {Estado}, '{EscSql(BDTools._usuarioLogueado)}')")

                ' Reads back the highest id for this product inside the same transaction and
                ' adopts it as the id for the lines and later saves.
                IdRecetaEditar = CInt(Val(DatabaseHelper.ExecuteScalar(tx,
                    $"SELECT id FROM tbl_recetas WHERE id_articulo_prod='{EscSql(idArticuloProd)}' ORDER BY id DESC LIMIT 1")))
            Else
                DatabaseHelper.ExecuteNonQuery(tx,
                    $"UPDATE tbl_recetas SET descripcion='{Descripcion}', rendimiento={RendStr}, unidad_medida='{EscSql(UnidadMedida)}', " &
                    $"  porciones={PorcStr}, unidad_porcion={UnidPorcStr}, estado={Estado}, fecha_actualizacion=NOW() " &
                    $" WHERE id={IdRecetaEditar}")
            End If

            ' --- REPLACE detalle ---
            DatabaseHelper.ExecuteNonQuery(tx, $"DELETE FROM tbl_recetas_detalle WHERE id_receta={IdRecetaEditar}")

            Dim sec As Integer = 0
            For Each Fila As DataGridViewRow In MGrid.Rows
                If Fila.IsNewRow Then Continue For
                Dim TextoIns As String = If(Fila.Cells("Insumo").Value Is Nothing, "", Fila.Cells("Insumo").Value.ToString())
                If String.IsNullOrWhiteSpace(TextoIns) Then Continue For
                Dim idInsumo As String = TextoIns.Split({" — "}, StringSplitOptions.None)(0).Trim()
                If String.IsNullOrWhiteSpace(idInsumo) Then Continue For
                sec += 1

                ' Costs are the values shown in the grid, as applied or loaded, not re-queried at
                ' save time.
                Dim CantStr As String = DecOrZero(Fila.Cells("Cantidad").Value).ToString("F5", Globalization.CultureInfo.InvariantCulture)
                Dim MermaStr As String = DecOrZero(Fila.Cells("Merma").Value).ToString("F2", Globalization.CultureInfo.InvariantCulture)
                Dim CosStd As String = DecOrZero(Fila.Cells("CostoStd").Value).ToString("F5", Globalization.CultureInfo.InvariantCulture)
                Dim CosReal As String = DecOrZero(Fila.Cells("CostoReal").Value).ToString("F5", Globalization.CultureInfo.InvariantCulture)

                DatabaseHelper.ExecuteNonQuery(tx,
                    $"INSERT INTO tbl_recetas_detalle (id_receta, sec, id_insumo, cantidad, merma_pct, costo_std_snapshot, costo_real_vigente) " &
                    $"VALUES ({IdRecetaEditar}, {sec}, '{EscSql(idInsumo)}', {CantStr}, {MermaStr}, {CosStd}, {CosReal})")
            Next

            ' --- Recalcular totales en cabecera ---
            DatabaseHelper.ExecuteNonQuery(tx,
                $"UPDATE tbl_recetas r INNER JOIN (" &
                $"SELECT id_receta, " &
                $"SUM(cantidad*(1+merma_pct/100)*costo_real_vigente) totReal, " &
                $"SUM(cantidad*(1+merma_pct/100)*costo_std_snapshot) totStd " &
                $"FROM tbl_recetas_detalle WHERE id_receta={IdRecetaEditar} GROUP BY id_receta" &
                $") t ON t.id_receta=r.id " &
                $"SET r.costo_real_total=t.totReal, r.costo_real_unit=CASE WHEN r.rendimiento>0 THEN t.totReal/r.rendimiento ELSE 0 END, " &
                $"r.costo_std_total=t.totStd, r.costo_std_unit=CASE WHEN r.rendimiento>0 THEN t.totStd/r.rendimiento ELSE 0 END")
            DatabaseHelper.CommitTransaction(tx)
            ' Clearing tx keeps the Catch below from trying to roll back an already committed
            ' transaction if a later step throws.
            tx = Nothing
            ' Switching to edit mode once the new recipe is committed makes a second save on the
            ' same screen run the UPDATE on this id instead of inserting another recipe.
            _modoEdicion = True

            _dirty = False
            Me.Text = $"Editar receta N° {IdRecetaEditar}"
            MessageBox.Show("Receta guardada.", "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            ' The rollback's own failure, including tx still being Nothing when validation-free
            ' errors occur before BeginTransaction, is swallowed so the original message is shown.
            Try : DatabaseHelper.RollbackTransaction(tx) : Catch : End Try
            MessageBox.Show("Error al guardar: " & ex.Message, "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region " Cerrar "

    ''' <summary>
    ''' Asks for confirmation only when _dirty is set; Close then raises FormClosed, which disposes
    ''' the form.
    ''' </summary>
    Private Sub btnCerrar_Click(sender As Object, e As EventArgs) Handles btnCerrar.Click
        If _dirty Then
            If MessageBox.Show("Hay cambios sin guardar. ¿Cerrar de todas formas?", "NANO Invoice",
                               MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                Exit Sub
            End If
        End If
        Me.Close()
    End Sub

#End Region

End Class
