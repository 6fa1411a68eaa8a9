' Lets the user pick an active recipe and a destination warehouse, enter a quantity and a lot
' code, and then run a production against the database. Changes to the recipe, warehouse or
' quantity all lead to ActualizarRequeridos. It rebuilds the ingredient grid from the recipe
' detail, refills _faltantes with every ingredient short on stock and updates the cost label.
' ActualizarBotonEjecutar reads that shared state, so the execute button is enabled only with a
' recipe, a warehouse, a positive quantity, a non-blank lot and no shortages. Executing rechecks
' everything, asks for a supervisor PIN, then inserts the production header and calls
' sp_ejecutar_produccion inside one transaction.
Imports MySql.Data.MySqlClient

''' <summary>
''' Producción por lote bajo demanda. El usuario indica cuánto
''' produce: el sistema explota sus insumos (respetando la merma planeada),
''' muestra el consumo con lo disponible en stock y el costo estimado, y al
''' ejecutar —previa autorización con PIN— registra la producción
''' (sp_ejecutar_produccion), ingresa el terminado al almacén
''' y deja el lote en el registro para su rastreo.
''' </summary>
Partial Public Class frmProduccionLote

    ''' <summary>
    ''' Keyed by the combo's display text, which RecetaActual looks up again. A repeated text gets
    ''' the recipe id appended, so each recipe keeps its own key.
    ''' </summary>
    Private _recetas As New Dictionary(Of String, (Id As Integer, Articulo As String, Rend As Decimal, UM As String))
    ''' <summary>
    ''' Rebuilt by each ActualizarRequeridos call, with one readable entry per ingredient whose
    ''' gross requirement exceeds available stock; any entry here keeps execution blocked.
    ''' </summary>
    Private _faltantes As New List(Of String)
    ''' <summary>
    ''' Inserted at index 0 but never added to _recetas, so selecting it makes RecetaActual return
    ''' Id 0, which every caller treats as "no recipe".
    ''' </summary>
    Private Const PLACEHOLDER_RECETA As String = "— Elegir receta —"
    Private Const PLACEHOLDER_ALMACEN As String = "— Elegir almacén —"

    Public Sub New()
        InitializeComponent()
        ' Quantity and warehouse edits recompute the whole grid, while lot edits only re-evaluate
        ' the execute button, because the lot does not affect requirements.
        AddHandler btnCalcular.Click, AddressOf btnCalcular_Click
        AddHandler btnEjecutar.Click, AddressOf btnEjecutar_Click
        AddHandler btnCerrar.Click, Sub() Me.Close()
        AddHandler btnAnularProd.Click, AddressOf btnAnularProd_Click
        AddHandler btnCerrarProd.Click, AddressOf btnCerrarProd_Click
        AddHandler txtCantidad.TextChanged, Sub() ActualizarRequeridos()
        AddHandler cboReceta.SelectedIndexChanged, AddressOf cboReceta_Changed
        AddHandler cboAlmacen.SelectedIndexChanged, Sub() ActualizarRequeridos()
        AddHandler txtLote.TextChanged, Sub() ActualizarBotonEjecutar()
    End Sub

    Private Sub frmProduccionLote_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            HtmlString.FormBaccolor(Me)
        Catch
        End Try
        ' Recipes load first: their SelectedIndex = 0 fires cboReceta_Changed while cboAlmacen is
        ' still empty, so AlmacenActual returns 0 and the grid refresh exits early.
        CargarRecetas()
        CargarAlmacenes()
    End Sub

    Private Sub CargarRecetas()
        cboReceta.Items.Clear()
        _recetas.Clear()
        Dim dt = BDTools.CargaDS("SELECT r.id, r.id_articulo_prod, a.Descripcion, r.rendimiento, r.unidad_medida " &
                                 "FROM tbl_recetas r INNER JOIN tbl_articulos a ON a.id=r.id_articulo_prod " &
                                 "WHERE r.estado=1 ORDER BY a.Descripcion")
        For Each r As DataRow In dt.Tables(0).Rows
            Dim txt As String = $"{r("id_articulo_prod")} — {r("Descripcion")}"
            If _recetas.ContainsKey(txt) Then txt &= $" (receta {r("id")})"
            cboReceta.Items.Add(txt)
            _recetas(txt) = (Convert.ToInt32(r("id")), r("id_articulo_prod").ToString(),
                             Convert.ToDecimal(r("rendimiento")), If(IsDBNull(r("unidad_medida")), "", r("unidad_medida").ToString()))
        Next
        ' The placeholder is inserted after the loop, so every real recipe shifts down one index.
        cboReceta.Items.Insert(0, PLACEHOLDER_RECETA)
        cboReceta.SelectedIndex = 0
    End Sub

    Private Sub CargarAlmacenes()
        cboAlmacen.Items.Clear()
        Dim dt = BDTools.CargaDS("SELECT id, descripcion FROM tbl_almacenes WHERE IFNULL(estado,1)=1 ORDER BY descripcion")
        cboAlmacen.Items.Add(New ComboItem(PLACEHOLDER_ALMACEN, 0))
        For Each r As DataRow In dt.Tables(0).Rows
            cboAlmacen.Items.Add(New ComboItem(r("descripcion").ToString(), Convert.ToInt32(r("id"))))
        Next
        cboAlmacen.SelectedIndex = 0
    End Sub

    Private Sub cboReceta_Changed(sender As Object, e As EventArgs)
        Dim rec = RecetaActual()
        If rec.Id > 0 Then
            lblRend.Text = $"Rinde: {rec.Rend:N3} {rec.UM}"
            ' Defaults only fill empty boxes, so switching recipes keeps a quantity or lot the
            ' user already typed; the default lot is "L-", today's date as yyMMdd, then the recipe
            ' id.
            If String.IsNullOrWhiteSpace(txtCantidad.Text) Then txtCantidad.Text = rec.Rend.ToString("0.###")
            If String.IsNullOrWhiteSpace(txtLote.Text) Then txtLote.Text = $"L-{Date.Now:yyMMdd}-{rec.Id}"
        Else
            lblRend.Text = "Rinde: —"
        End If
        ActualizarRequeridos()
    End Sub

    Private Function RecetaActual() As (Id As Integer, Articulo As String, Rend As Decimal, UM As String)
        If cboReceta.SelectedItem Is Nothing Then Return (0, "", 0D, "")
        ' Looks up by display text, the same key CargarRecetas stored, including any " (receta
        ' id)" suffix.
        Dim k = cboReceta.SelectedItem.ToString()
        If _recetas.ContainsKey(k) Then Return _recetas(k)
        Return (0, "", 0D, "")
    End Function

    Private Function AlmacenActual() As Integer
        If cboAlmacen.SelectedItem Is Nothing Then Return 0
        Return CType(cboAlmacen.SelectedItem, ComboItem).Value
    End Function

    Private Sub btnCalcular_Click(sender As Object, e As EventArgs)
        ActualizarRequeridos()
    End Sub

    ''' <summary>Explota la receta con la cantidad ingresada y llena el grid
    ''' de insumos requeridos vs. disponibles, con el costo estimado.</summary>
    Private Sub ActualizarRequeridos()
        grid.Rows.Clear()
        _faltantes.Clear()
        Dim rec = RecetaActual()
        Dim idAlm = AlmacenActual()
        ' With no recipe or warehouse the grid and _faltantes are left empty; the button check
        ' then disables execution on the missing selection itself.
        If rec.Id <= 0 OrElse idAlm <= 0 Then
            ActualizarBotonEjecutar()
            Return
        End If
        Dim cantProd = DecOrZero(txtCantidad.Text)
        If rec.Rend <= 0 Then
            ActualizarBotonEjecutar()
            Return
        End If
        ' Converts the requested output into recipe batches: yield 10 and quantity 25 give 2.5
        ' batches; a zero or unparsable quantity gives 0, so every requirement becomes 0.
        Dim unidades As Decimal = If(cantProd > 0D, cantProd / rec.Rend, 0D)

        ' Available stock is summed over all tbl_stock rows for this warehouse and ingredient,
        ' treating NULLs and no rows as 0.
        Dim dt = BDTools.CargaDS("SELECT d.sec, d.id_insumo, a.Descripcion, IFNULL(a.unidad_medida_base,a.UMedida) um, " &
            "       d.cantidad, d.merma_pct, " &
            $"      IFNULL((SELECT SUM(IFNULL(Stock_Dispo,0)) FROM tbl_stock WHERE id_almacen={idAlm} AND id_articulo=d.id_insumo),0) disp, " &
            "       fn_costo_real_articulo(d.id_insumo) costo " &
            "FROM tbl_recetas_detalle d INNER JOIN tbl_articulos a ON a.id=d.id_insumo " &
            $"WHERE d.id_receta={rec.Id} ORDER BY d.sec")
        Dim costoTotal As Decimal = 0D
        For Each r As DataRow In dt.Tables(0).Rows
            Dim basePl As Decimal = Convert.ToDecimal(r("cantidad"))
            Dim merma As Decimal = Convert.ToDecimal(r("merma_pct"))
            Dim baseUbic As Decimal = basePl * unidades
            ' Planned waste is added on top of the scaled base: 4 per batch × 2.5 batches = 10,
            ' and with 5% merma the requirement is 10 × 1.05 = 10.5.
            Dim reqBruto As Decimal = baseUbic * (1D + merma / 100D)
            Dim disp As Decimal = Convert.ToDecimal(r("disp"))
            Dim costo As Decimal = Convert.ToDecimal(r("costo"))
            Dim insumo As String = $"{r("id_insumo")} — {r("Descripcion")}"
            ' The cost is charged on the gross requirement, so planned waste is included in the
            ' estimate.
            costoTotal += reqBruto * costo

            Dim i As Integer = grid.Rows.Add()
            Dim row = grid.Rows(i)
            row.Cells("Insumo").Value = insumo
            row.Cells("UM").Value = r("um").ToString()
            row.Cells("Base").Value = baseUbic.ToString("N4")
            row.Cells("MermaPlan").Value = merma.ToString("N1") & "%"
            row.Cells("Requerido").Value = reqBruto.ToString("N4")
            row.Cells("Disponible").Value = disp.ToString("N4")
            row.Cells("Costo").Value = costo.ToString("N5")
            row.Cells("Subtotal").Value = (reqBruto * costo).ToString("N2")
            ' A shortage compares the gross requirement, waste included, against stock in the
            ' chosen warehouse only.
            If reqBruto > disp Then
                row.DefaultCellStyle.BackColor = Color.FromArgb(255, 224, 224)
                row.DefaultCellStyle.ForeColor = Color.FromArgb(163, 45, 45)
                _faltantes.Add($"{insumo} (falta {(reqBruto - disp).ToString("N4")} {r("um")})")
            End If
        Next

        ' Per-unit cost divides by produced units, not by batches: total 52.50 for 25 units gives
        ' 2.10 per unit.
        Dim costoUnit As Decimal = If(cantProd > 0D, costoTotal / cantProd, 0D)
        lblCostoUnit.Text = $"Costo estimado: S/ {costoTotal:N2} total  ·  S/ {costoUnit:N5} / unidad"
        ActualizarBotonEjecutar()
    End Sub

    Private Sub ActualizarBotonEjecutar()
        Try
            Dim ok As Boolean = RecetaActual().Id > 0 AndAlso AlmacenActual() > 0 _
                AndAlso DecOrZero(txtCantidad.Text) > 0 AndAlso txtLote.Text.Trim().Length > 0 _
                AndAlso _faltantes.Count = 0
            btnEjecutar.Enabled = ok
        Catch
        End Try
    End Sub

    Private Sub btnEjecutar_Click(sender As Object, e As EventArgs)
        Dim rec = RecetaActual()
        Dim idAlm = AlmacenActual()
        Dim cant = DecOrZero(txtCantidad.Text)

        ' The permission is checked before any field validation, so an unauthorised profile never
        ' reaches the PIN dialog.
        If Not PermisosHelper.PuedeVer("produccion.lotes") Then
            MsgWarn("Su perfil no tiene permiso para ejecutar producciones.") : Return
        End If
        If rec.Id <= 0 Then MsgWarn("Selecciona una receta.") : Return
        If idAlm <= 0 Then MsgWarn("Selecciona un almacén.") : Return
        If cant <= 0 Then MsgWarn("Ingresa la cantidad a producir.") : Return
        If txtLote.Text.Trim().Length = 0 Then
            MsgWarn("Indica el lote. Es obligatorio para poder rastrear lo producido.")
            txtLote.Focus() : Return
        End If

        ' Requirements are recomputed right before executing, so the shortage check uses current
        ' stock rather than whatever the grid showed earlier.
        ActualizarRequeridos()
        If _faltantes.Count > 0 Then
            MsgWarn("Stock insuficiente: " & String.Join("  ·  ", _faltantes) & ".  Ajusta la cantidad o repone stock.") : Return
        End If

        Dim supervisor As String = ""
        Try
            Using frmAuth As New frmAutorizacion("EJECUTARPRODUCCION",
                    $"REC-{rec.Id}", $"Producir {cant:N3} {rec.UM} · lote {txtLote.Text.Trim()}")
                ' Cancelling here leaves the whole Sub silently, without the "PIN required"
                ' message below.
                If frmAuth.ShowDialog(Me) <> DialogResult.OK OrElse Not frmAuth.Autorizado Then Return
                supervisor = frmAuth.SupervisorIdentificado
            End Using
        Catch ex As Exception
            ' If the dialog throws, the error is only logged; supervisor stays empty and the next
            ' check cancels the run.
            EventLogHelper.LogError("frmProduccionLote.PIN", ex, Nothing)
        End Try
        If String.IsNullOrEmpty(supervisor) Then MsgWarn("Producción cancelada: se requiere un PIN válido.") : Return

        ' Disabled while the transaction runs; the Finally block re-evaluates it from the current
        ' state, success or failure.
        btnEjecutar.Enabled = False
        Try
            Dim idProd As Integer = DatabaseHelper.RunInTransaction(Function(tx)
                    ' Cabecera del lote con estado 0; luego sp_ejecutar_produccion la procesa.
                    DatabaseHelper.ExecuteNonQuery(tx,
                        "INSERT INTO tbl_producciones (id_receta, lote, cant_producida, id_almacen_destino, id_usuario, estado) " &
                        "VALUES (@rec, @lote, @cant, @alm, @usu, 0)",
                        New MySqlParameter("@rec", rec.Id), New MySqlParameter("@lote", txtLote.Text.Trim()),
                        New MySqlParameter("@cant", cant), New MySqlParameter("@alm", idAlm),
                        New MySqlParameter("@usu", supervisor))
                    ' MySQL's LAST_INSERT_ID is per connection, so it must run on the same
                    ' transaction connection as the INSERT to return this header's id.
                    Dim newId = Convert.ToInt32(DatabaseHelper.ExecuteScalar(tx, "SELECT LAST_INSERT_ID()"))
                    DatabaseHelper.ExecuteNonQuery(tx, "CALL sp_ejecutar_produccion(@id)",
                        New MySqlParameter("@id", newId))
                    Return newId
                End Function)

            ' The authorization log is written only after the transaction returns, and its failure
            ' is swallowed so an already committed production is not reported as failed.
            Try
                AutorizacionService.Anotar("EJECUTARPRODUCCION", supervisor, $"PROD-{idProd}",
                    $"Producción {cant:N3} {rec.UM}, lote {txtLote.Text.Trim()}", True)
            Catch
            End Try
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje,
                $"Producción #{idProd} ejecutada — terminado ingresado al almacén.", MessageBoxEffects.MessageType.Hability)
            ' Refreshes the grid because the production has just changed available stock.
            ActualizarRequeridos()
        Catch ex As Exception
            EventLogHelper.LogError("frmProduccionLote.Ejecutar", ex, $"receta={rec.Id} alm={idAlm}")
            MessageBox.Show("No se pudo ejecutar la producción (revertido):" & vbCrLf & vbCrLf & ex.Message,
                "Nano Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Try
                ActualizarBotonEjecutar()
            Catch
            End Try
        End Try
    End Sub

    Private Sub btnAnularProd_Click(sender As Object, e As EventArgs)
        Try
            Using dlg As New frmAnularProduccion()
                dlg.ShowDialog(Me)
            End Using
            ' The grid is refreshed after the dialog closes, since annulling in that dialog may
            ' change stock.
            ActualizarRequeridos()
        Catch ex As Exception
            EventLogHelper.LogError("frmProduccionLote.AbrirAnulacion", ex, Nothing)
        End Try
    End Sub

    Private Sub btnCerrarProd_Click(sender As Object, e As EventArgs)
        Try
            Using dlg As New frmCierreProduccion()
                dlg.ShowDialog(Me)
            End Using
            ActualizarRequeridos()
        Catch ex As Exception
            EventLogHelper.LogError("frmProduccionLote.AbrirCierre", ex, Nothing)
        End Try
    End Sub

    Private Sub MsgWarn(t As String)
        MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, t, MessageBoxEffects.MessageType.Warning)
    End Sub

    Private Function DecOrZero(v As Object) As Decimal
        ' Returns 0 for Nothing or DBNull; otherwise it returns whatever TryParseImporte leaves in
        ' d, which starts at 0.
        If v Is Nothing OrElse IsDBNull(v) Then Return 0D
        Dim d As Decimal = 0
        ResumenHelper.TryParseImporte(v.ToString(), d)
        Return d
    End Function

    ''' <summary>
    ''' Pairs a warehouse name with its id; ToString returns Text so the combo shows the name while
    ''' AlmacenActual reads Value, and the placeholder carries 0.
    ''' </summary>
    Private Class ComboItem
        Public Property Text As String
        Public Property Value As Integer
        Public Sub New(t As String, v As Integer)
            Text = t : Value = v
        End Sub
        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

End Class
