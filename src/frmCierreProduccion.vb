' Closes open production runs and reconciles them against what was actually produced and consumed.
' Cargar lists productions with estado 1 and no fecha_cierre, and selecting one makes
' CargarCaptura load its ingredient lines into the grid, with each real quantity starting at the
' theoretical one. Edits to a grid cell or to the produced quantity recompute per-row waste and
' its cost, header yield and totals. btnCerrar_Click checks permission, requires a reason for any
' positive waste and obtains supervisor authorization. It then writes every grid row and calls
' sp_cerrar_produccion in a single transaction. The fields _idProd, _cantTeorica and _cargandoGrid
' carry state between loading, recalculation and closing.
Imports MySql.Data.MySqlClient

Partial Public Class frmCierreProduccion
    ''' <summary>
    ''' Holds the loaded production id; 0 means nothing is loaded, and RecalcularHeader and
    ''' btnCerrar_Click exit early on it.
    ''' </summary>
    Private _idProd As Integer = 0
    Private _idReceta As Integer = 0
    ''' <summary>
    ''' Recorded cant_producida of the loaded production, used as the baseline for finished-product
    ''' waste and yield.
    ''' </summary>
    Private _cantTeorica As Decimal = 0
    ''' <summary>
    ''' True while CargarCaptura fills the grid, so grid_CellEndEdit skips per-row recalculation
    ''' during the fill.
    ''' </summary>
    Private _cargandoGrid As Boolean = False
    ''' <summary>
    ''' Active waste reasons (id, nombre, categoria), shared by the header combo, the grid combo
    ''' column and CategoriaDeMotivo; replaced by an empty table if loading fails.
    ''' </summary>
    Private _dtMotivos As DataTable = Nothing

    ''' <summary>
    ''' Item type for cboMotivoTerm: ToString returns Nombre so the combo shows the name, while
    ''' MotivoDeCelda reads Id; Id 0 is the placeholder meaning no reason.
    ''' </summary>
    Private Class MotivoItem
        Public ReadOnly Id As Integer
        Public ReadOnly Nombre As String
        Public ReadOnly Categoria As String
        Public Sub New(pId As Integer, pNombre As String, pCat As String)
            Id = pId : Nombre = pNombre : Categoria = pCat
        End Sub
        Public Overrides Function ToString() As String
            Return Nombre
        End Function
    End Class

    Public Sub New()
        InitializeComponent()
        ' The filter box also reloads the list, so each keystroke in txtFiltro reruns the database
        ' query.
        AddHandler btnRefrescar.Click, Sub() Cargar()
        AddHandler btnSalir.Click, Sub() Me.Close()
        AddHandler btnCerrar.Click, AddressOf btnCerrar_Click
        AddHandler lista.SelectedIndexChanged, AddressOf lista_SelectionChanged
        AddHandler txtFiltro.TextChanged, Sub() Cargar()
        ' Both the header yield and the totals derive from the produced quantity, so both are
        ' refreshed on every change.
        AddHandler txtProducidoReal.TextChanged, Sub()
                                                     RecalcularHeader()
                                                     RecalcularTotales()
                                                 End Sub
        AddHandler grid.CellEndEdit, AddressOf grid_CellEndEdit
        AddHandler grid.CurrentCellDirtyStateChanged, AddressOf grid_DirtyChanged
    End Sub

    Private Sub frmCierreProduccion_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try : HtmlString.FormBaccolor(Me) : Catch : End Try
        ' Reasons load first because LimpiarCaptura sets cboMotivoTerm.SelectedIndex to 0, which
        ' needs the placeholder item added in CargarMotivos.
        CargarMotivos()
        Cargar()
        LimpiarCaptura()
    End Sub

    Private Sub CargarMotivos()
        Try
            _dtMotivos = BDTools.CargaDS("SELECT id, nombre, categoria FROM tbl_merma_motivos WHERE activo=1 ORDER BY orden, nombre").Tables(0)
        Catch ex As Exception
            EventLogHelper.LogError("frmCierreProduccion.CargarMotivos", ex, Nothing)
            _dtMotivos = New DataTable()
        End Try
        cboMotivoTerm.Items.Clear()
        ' The placeholder has Id 0, which the close validation treats as "no reason chosen".
        cboMotivoTerm.Items.Add(New MotivoItem(0, "— sin merma / no aplica —", ""))
        For Each r As DataRow In _dtMotivos.Rows
            cboMotivoTerm.Items.Add(New MotivoItem(Convert.ToInt32(r("id")), Convert.ToString(r("nombre")), Convert.ToString(r("categoria"))))
        Next
        cboMotivoTerm.SelectedIndex = 0
        PoblarComboGrid()
    End Sub

    ''' <summary>
    ''' Builds a separate id/nombre table whose first row is id 0, so the value 0 that CargarCaptura
    ''' writes into cMotivo matches a list entry; does nothing if the grid has no combo column named
    ''' cMotivo.
    ''' </summary>
    Private Sub PoblarComboGrid()
        Try
            Dim col As DataGridViewComboBoxColumn = TryCast(grid.Columns("cMotivo"), DataGridViewComboBoxColumn)
            If col Is Nothing Then Exit Sub
            Dim dt As New DataTable()
            dt.Columns.Add("id", GetType(Integer))
            dt.Columns.Add("nombre", GetType(String))
            dt.Rows.Add(0, "— sin merma —")
            If _dtMotivos IsNot Nothing Then
                For Each r As DataRow In _dtMotivos.Rows
                    dt.Rows.Add(Convert.ToInt32(r("id")), Convert.ToString(r("nombre")))
                Next
            End If
            col.DataSource = dt
            col.DisplayMember = "nombre"
            col.ValueMember = "id"
        Catch ex As Exception
            EventLogHelper.LogError("frmCierreProduccion.PoblarComboGrid", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the pending-production list from the database, optionally filtered by txtFiltro.
    ''' </summary>
    Private Sub Cargar()
        lista.Items.Clear()
        Try
            Dim filtro As String = txtFiltro.Text.Trim()
            Dim sql As String =
                "SELECT p.id, p.fecha, IFNULL(p.lote,'') lote, a.Descripcion, p.cant_producida, p.id_usuario " &
                "  FROM tbl_producciones p " &
                "  JOIN tbl_recetas r ON r.id = p.id_receta " &
                "  JOIN tbl_articulos a ON a.id = r.id_articulo_prod " &
                " WHERE p.estado = 1 AND p.fecha_cierre IS NULL "
            If filtro.Length > 0 Then
                ' The single @f parameter is used three times, matching the filter text anywhere
                ' in the product description, the lot or the id as text; e.g. "12" matches id 112.
                sql &= " AND (a.Descripcion LIKE @f OR p.lote LIKE @f OR CAST(p.id AS CHAR) LIKE @f) "
            End If
            ' Newest productions first, capped at 200 rows.
            sql &= " ORDER BY p.id DESC LIMIT 200"
            Dim dt As DataTable
            If filtro.Length > 0 Then
                dt = DatabaseHelper.ExecuteQuery(sql, New MySqlParameter("@f", "%" & filtro & "%"))
            Else
                ' Without a filter the query is run with an empty parameter array.
                dt = DatabaseHelper.ExecuteQuery(sql, New MySqlParameter(-1) {})
            End If
            For Each r As DataRow In dt.Rows
                Dim item As New ListViewItem(Convert.ToString(r("id")))
                item.SubItems.Add(Convert.ToDateTime(r("fecha")).ToString("dd/MM/yyyy HH:mm"))
                item.SubItems.Add(Convert.ToString(r("lote")))
                item.SubItems.Add(Convert.ToString(r("Descripcion")))
                item.SubItems.Add(Convert.ToDecimal(r("cant_producida")).ToString("N3"))
                item.SubItems.Add(Convert.ToString(r("id_usuario")))
                lista.Items.Add(item)
            Next
        Catch ex As Exception
            EventLogHelper.LogError("frmCierreProduccion.Cargar", ex, Nothing)
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No se pudo cargar la lista: " & ex.Message, MessageBoxEffects.MessageType.ErrorType)
        End Try
        ' Runs after the Try, so after a failure the label reports the count left in the cleared
        ' list.
        lblAyuda.Text = $"{lista.Items.Count} producción(es) por cerrar."
    End Sub

    Private Sub lista_SelectionChanged(sender As Object, e As EventArgs)
        ' The first column holds the production id; Val turns it into a number, and a non-numeric
        ' text gives 0.
        If lista.SelectedItems.Count = 0 Then LimpiarCaptura() Else CargarCaptura(CInt(Val(lista.SelectedItems(0).Text)))
    End Sub

    ''' <summary>
    ''' Returns the form to its no-selection state: ids and baseline zeroed, grid emptied, inputs
    ''' and the close button disabled.
    ''' </summary>
    Private Sub LimpiarCaptura()
        _idProd = 0 : _idReceta = 0 : _cantTeorica = 0
        grid.Rows.Clear()
        lblCab.Text = "Selecciona una producción de la lista para capturar su cierre."
        lblTeorico.Text = "" : lblRendReal.Text = ""
        txtProducidoReal.Text = "" : txtProducidoReal.Enabled = False
        cboMotivoTerm.Enabled = False
        cboMotivoTerm.SelectedIndex = 0
        lblMerma.Text = "Merma valorizada: S/ 0.00" : lblCostoReal.Text = ""
        btnCerrar.Enabled = False
    End Sub

    Private Sub CargarCaptura(idProd As Integer)
        Try
            ' The flag is raised before the grid is touched so cell events raised during the fill
            ' do not recalculate half-built rows.
            _cargandoGrid = True : grid.Rows.Clear()
            Dim dtMae As DataTable = DatabaseHelper.ExecuteQuery(
                "SELECT p.id_receta, p.cant_producida, a.Descripcion, IFNULL(a.UnidadMedida,'') um " &
                "  FROM tbl_producciones p JOIN tbl_recetas r ON r.id=p.id_receta " &
                "  JOIN tbl_articulos a ON a.id=r.id_articulo_prod WHERE p.id=@id",
                New MySqlParameter("@id", idProd))
            ' If the production is no longer found, the capture area is reset instead of being
            ' filled.
            If dtMae.Rows.Count = 0 Then LimpiarCaptura() : Exit Sub
            Dim rm As DataRow = dtMae.Rows(0)
            _idProd = idProd : _idReceta = Convert.ToInt32(rm("id_receta"))
            _cantTeorica = Convert.ToDecimal(rm("cant_producida"))
            lblCab.Text = $"Cierre #{idProd} · {Convert.ToString(rm("Descripcion"))}"
            lblTeorico.Text = $"Producido teórico: {_cantTeorica:N3} {Convert.ToString(rm("um"))}"

            txtProducidoReal.Enabled = True
            ' Writes the theoretical amount with up to five decimals (12.5 becomes "12.5"); this
            ' raises TextChanged, so the header recalculates here with _idProd already set.
            txtProducidoReal.Text = _cantTeorica.ToString("0.#####")
            cboMotivoTerm.Enabled = True : cboMotivoTerm.SelectedIndex = 0

            Dim dt As DataTable = DatabaseHelper.ExecuteQuery(
                "SELECT d.sec, d.id_insumo, IFNULL(a.Descripcion,'(?)') desc_ins, IFNULL(a.UnidadMedida,'') um, " &
                "       d.cantidad_consumida, d.costo_unit_snapshot " &
                "  FROM tbl_producciones_detalle d LEFT JOIN tbl_articulos a ON a.id=d.id_insumo " &
                " WHERE d.id_produccion=@id ORDER BY d.sec",
                New MySqlParameter("@id", idProd))
            ' Each detail row starts with real equal to theoretical, so waste and waste cost start
            ' at zero until the user edits cReal.
            For Each r As DataRow In dt.Rows
                Dim i As Integer = grid.Rows.Add()
                Dim row As DataGridViewRow = grid.Rows(i)
                row.Cells("cSec").Value = Convert.ToInt32(r("sec"))
                row.Cells("cInsumo").Value = Convert.ToString(r("id_insumo")) & " — " & Convert.ToString(r("desc_ins"))
                row.Cells("cUM").Value = Convert.ToString(r("um"))
                Dim teo As Decimal = Convert.ToDecimal(r("cantidad_consumida"))
                row.Cells("cTeorico").Value = teo
                row.Cells("cReal").Value = teo
                row.Cells("cMerma").Value = Decimal.Zero
                row.Cells("cMotivo").Value = 0
                row.Cells("cCategoria").Value = ""
                row.Cells("cSustento").Value = ""
                ' The cost comes from costo_unit_snapshot stored on the detail row and is used by
                ' RecalcularFila to value waste.
                row.Cells("cCosto").Value = Convert.ToDecimal(r("costo_unit_snapshot"))
                row.Cells("cCostoMerma").Value = Decimal.Zero
            Next
            ' The flag is cleared before the final recalculation so later user edits are processed
            ' normally.
            _cargandoGrid = False
            RecalcularHeader() : RecalcularTotales()
            btnCerrar.Enabled = True
        Catch ex As Exception
            ' Also cleared on failure so later edits still trigger recalculation.
            _cargandoGrid = False
            EventLogHelper.LogError("frmCierreProduccion.CargarCaptura", ex, $"id={idProd}")
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "No se pudo cargar el detalle: " & ex.Message, MessageBoxEffects.MessageType.ErrorType)
        End Try
    End Sub

    Private Sub grid_DirtyChanged(sender As Object, e As EventArgs)
        ' Commits the pending value at once, so selections such as a combo choice reach the cell
        ' value without waiting for the user to leave the cell.
        If grid.IsCurrentCellDirty Then grid.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

    Private Sub grid_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs)
        If _cargandoGrid OrElse e.RowIndex < 0 Then Exit Sub
        RecalcularFila(grid.Rows(e.RowIndex))
        RecalcularTotales()
    End Sub

    ''' <summary>
    ''' Waste is real minus theoretical, so only over-consumption is positive. With teo 10, real 12
    ''' and cost 3.5, merma is 2 and cCostoMerma is 7; with real 8, merma is -2 and both category
    ''' and cost are cleared. Errors are swallowed, so a failed row keeps its previous values.
    ''' </summary>
    Private Sub RecalcularFila(row As DataGridViewRow)
        Try
            Dim teo As Decimal = DecOrZero(row.Cells("cTeorico").Value)
            Dim real As Decimal = DecOrZero(row.Cells("cReal").Value)
            Dim costo As Decimal = DecOrZero(row.Cells("cCosto").Value)
            Dim merma As Decimal = real - teo
            row.Cells("cMerma").Value = merma
            Dim idMot As Integer = MotivoDeCelda(row.Cells("cMotivo").Value)
            ' The category is looked up from the row's chosen reason, and only while waste is
            ' positive.
            row.Cells("cCategoria").Value = If(merma > 0, CategoriaDeMotivo(idMot), "")
            row.Cells("cCostoMerma").Value = If(merma > 0, merma * costo, Decimal.Zero)
        Catch : End Try
    End Sub

    ''' <summary>
    ''' Finished-product waste is theoretical minus real, clamped at 0. With 100 theoretical and 95
    ''' real, the label shows 95.0% and 5.000 waste and the reason combo is shown; with 105 real, it
    ''' shows 105.0%, waste is 0 and the combo is hidden.
    ''' </summary>
    Private Sub RecalcularHeader()
        If _idProd = 0 Then Exit Sub
        Dim realT As Decimal = DecOrZero(txtProducidoReal.Text)
        Dim mermaTerm As Decimal = _cantTeorica - realT
        If mermaTerm < 0 Then mermaTerm = 0
        Dim rend As String = ""
        ' The yield text is built only when the baseline is positive, avoiding a division by zero.
        If _cantTeorica > 0 Then rend = $"Rendimiento real: {(realT / _cantTeorica) * 100:N1}%  ·  merma terminado {mermaTerm:N3}"
        lblRendReal.Text = rend
        Dim hayMermaT As Boolean = (mermaTerm > 0)
        lblMotivoTerm.Visible = hayMermaT : cboMotivoTerm.Visible = hayMermaT
    End Sub

    ''' <summary>
    ''' Sums the valued ingredient waste over all grid rows and adds the finished-product waste to
    ''' the label only when it is positive.
    ''' </summary>
    Private Sub RecalcularTotales()
        Dim mermaS As Decimal = 0
        For Each r As DataGridViewRow In grid.Rows
            If r.IsNewRow Then Continue For
            mermaS += DecOrZero(r.Cells("cCostoMerma").Value)
        Next
        Dim realT As Decimal = DecOrZero(txtProducidoReal.Text)
        Dim mermaT As Decimal = _cantTeorica - realT
        lblMerma.Text = $"Merma insumos valorizada: S/ {mermaS:N2}" & If(mermaT > 0, $"   ·   merma terminado: {mermaT:N3} u", "")
    End Sub

    Private Sub btnCerrar_Click(sender As Object, e As EventArgs)
        ' The permission check comes before any validation, so users without it never reach the
        ' authorization dialog.
        If Not PermisosHelper.PuedeVer("produccion.lotes.cerrar") Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Su perfil no tiene permiso para cerrar producciones.", MessageBoxEffects.MessageType.Warning) : Exit Sub
        End If
        If _idProd = 0 Then Exit Sub
        Dim producidoReal As Decimal = DecOrZero(txtProducidoReal.Text)
        ' An empty box is rejected explicitly because DecOrZero would turn it into 0; an explicit
        ' 0 passes.
        If txtProducidoReal.Text.Trim() = "" OrElse producidoReal < 0 Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Ingresa la cantidad realmente producida.", MessageBoxEffects.MessageType.Warning)
            txtProducidoReal.Focus() : Exit Sub
        End If
        ' Every row with positive waste must have a reason other than 0 before anything is
        ' written.
        For Each r As DataGridViewRow In grid.Rows
            If r.IsNewRow Then Continue For
            Dim mermaI As Decimal = DecOrZero(r.Cells("cMerma").Value)
            Dim idMotI As Integer = MotivoDeCelda(r.Cells("cMotivo").Value)
            If mermaI > 0 AndAlso idMotI = 0 Then
                MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Hay merma de insumo sin motivo. Clasifícala (normal/desmedro) antes de cerrar.", MessageBoxEffects.MessageType.Warning) : Exit Sub
            End If
        Next
        Dim mermaTerm As Decimal = _cantTeorica - producidoReal
        ' SelectedItem is a MotivoItem, and MotivoDeCelda extracts its Id; the placeholder yields
        ' 0.
        Dim idMotTerm As Integer = MotivoDeCelda(cboMotivoTerm.SelectedItem)
        If mermaTerm > 0 AndAlso idMotTerm = 0 Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "El terminado tiene merma: elige el motivo del terminado.", MessageBoxEffects.MessageType.Warning)
            cboMotivoTerm.Focus() : Exit Sub
        End If

        Dim supervisor As String = ""
        Try
            ' Cancelling or a failed authorization leaves the method directly; if the dialog
            ' throws, supervisor stays empty and the check below stops the close.
            Using frm As New frmAutorizacion("CERRARPRODUCCION", $"PROD-{_idProd}", $"Cierre de producción #{_idProd}")
                If frm.ShowDialog(Me) <> DialogResult.OK OrElse Not frm.Autorizado Then Exit Sub
                supervisor = frm.SupervisorIdentificado
            End Using
        Catch ex As Exception
            EventLogHelper.LogError("frmCierreProduccion.PIN", ex, Nothing)
        End Try
        If String.IsNullOrEmpty(supervisor) Then
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, "Cierre cancelado: se requiere un PIN válido.", MessageBoxEffects.MessageType.Warning) : Exit Sub
        End If

        ' Disabled while the transaction runs so the close cannot be started a second time.
        btnCerrar.Enabled = False
        Try
            DatabaseHelper.RunInTransaction(
                Sub(tx)
                    ' Each grid row updates its detail record by production id and sec. The reason
                    ' is stored only when waste is positive and a reason is chosen, otherwise
                    ' NULL, and an empty justification is stored as NULL.
                    For Each r As DataGridViewRow In grid.Rows
                        If r.IsNewRow Then Continue For
                        Dim secI As Integer = CInt(Val(Convert.ToString(r.Cells("cSec").Value)))
                        Dim realI As Decimal = DecOrZero(r.Cells("cReal").Value)
                        Dim mermaI As Decimal = DecOrZero(r.Cells("cMerma").Value)
                        Dim idMotI As Object = If(mermaI > 0 AndAlso MotivoDeCelda(r.Cells("cMotivo").Value) > 0, CObj(MotivoDeCelda(r.Cells("cMotivo").Value)), DBNull.Value)
                        Dim susI As String = Convert.ToString(r.Cells("cSustento").Value)
                        DatabaseHelper.ExecuteNonQuery(tx,
                            "UPDATE tbl_producciones_detalle SET cantidad_consumida_real=@r, id_motivo_merma=@m, sustento=@s " &
                            " WHERE id_produccion=@id AND sec=@sec",
                            New MySqlParameter("@r", realI), New MySqlParameter("@m", idMotI),
                            New MySqlParameter("@s", If(String.IsNullOrEmpty(susI), CObj(DBNull.Value), CObj(susI))),
                            New MySqlParameter("@id", _idProd), New MySqlParameter("@sec", secI))
                    Next
                    ' The stored procedure runs after all detail rows are updated, in the same
                    ' transaction, with the supervisor as user. The finished-product reason is
                    ' sent only when that waste is positive.
                    DatabaseHelper.ExecuteNonQuery(tx, "CALL sp_cerrar_produccion(@id, @real, @usu, @mterm)",
                        New MySqlParameter("@id", _idProd), New MySqlParameter("@real", producidoReal),
                        New MySqlParameter("@usu", supervisor),
                        New MySqlParameter("@mterm", If(mermaTerm > 0 AndAlso idMotTerm > 0, CObj(idMotTerm), DBNull.Value)))
                End Sub)
            ' A failure to record the authorization note is ignored and does not undo the
            ' completed close.
            Try : AutorizacionService.Anotar("CERRARPRODUCCION", supervisor, $"PROD-{_idProd}", $"Cierre OK, producido {producidoReal:N3}", True) : Catch : End Try
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, $"Producción #{_idProd} cerrada. Inventario ajustado a lo real.", MessageBoxEffects.MessageType.Hability)
            ' Clears the capture and reloads the list, where the closed production no longer
            ' matches the fecha_cierre IS NULL filter.
            LimpiarCaptura() : Cargar()
        Catch ex As Exception
            EventLogHelper.LogError("frmCierreProduccion.Cerrar", ex, $"id={_idProd}")
            MessageBox.Show(Me, "No se pudo cerrar (no se modificó nada):" & vbCrLf & vbCrLf & ex.Message, "Nano Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Try : btnCerrar.Enabled = True : Catch : End Try
        End Try
    End Sub

    ''' <summary>
    ''' Converts a cell value or text to Decimal. Null, DBNull and unparseable input give 0, and
    ''' commas are replaced with dots before an invariant-culture parse, so "1,5" and "1.5" both
    ''' give 1.5.
    ''' </summary>
    Private Shared Function DecOrZero(v As Object) As Decimal
        If v Is Nothing OrElse v Is DBNull.Value Then Return 0
        Dim d As Decimal
        If Decimal.TryParse(Convert.ToString(v).Replace(",", "."), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, d) Then Return d
        Return 0
    End Function

    ''' <summary>
    ''' Reads a reason id from either a MotivoItem (header combo) or the integer value of the grid
    ''' combo column; anything else gives 0.
    ''' </summary>
    Private Function MotivoDeCelda(v As Object) As Integer
        If v Is Nothing OrElse v Is DBNull.Value Then Return 0
        If TypeOf v Is MotivoItem Then Return DirectCast(v, MotivoItem).Id
        Dim i As Integer
        If Integer.TryParse(Convert.ToString(v), i) Then Return i
        Return 0
    End Function

    ''' <summary>
    ''' Linear search of _dtMotivos for the reason's category; ids of 0 or less, or ids not found,
    ''' give an empty string.
    ''' </summary>
    Private Function CategoriaDeMotivo(idMot As Integer) As String
        If idMot <= 0 OrElse _dtMotivos Is Nothing Then Return ""
        For Each r As DataRow In _dtMotivos.Rows
            If Convert.ToInt32(r("id")) = idMot Then Return Convert.ToString(r("categoria"))
        Next
        Return ""
    End Function
End Class
