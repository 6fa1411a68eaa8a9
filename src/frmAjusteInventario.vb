' Records an inventory adjustment: the user picks a warehouse, a direction (outgoing or incoming)
' and a reason, writes a justification and fills a grid of item lines. Editing an item cell takes
' the id before the " — " separator and looks up its description, unit and cost. The row value and
' form total are then recomputed. Guardar validates the form and writes the header and all detail
' rows in one transaction, as a draft or as pending approval. The saved id is kept in _idAjuste so
' later saves rewrite the same adjustment instead of creating another.
Imports MySql.Data.MySqlClient

Public Class frmAjusteInventario
    ''' <summary>
    ''' Zero means the adjustment has not been saved yet; after the first successful Guardar it
    ''' holds the header id, which switches later saves from INSERT to UPDATE plus detail
    ''' replacement.
    ''' </summary>
    Private _idAjuste As Integer = 0

    ''' <summary>
    ''' Draft and send share Guardar and differ only in the state string written to the header.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        AddHandler btnAgregar.Click, Sub() grid.Rows.Add()
        AddHandler btnQuitar.Click, AddressOf btnQuitar_Click
        AddHandler btnBorrador.Click, Sub() Guardar("BORRADOR")
        AddHandler btnEnviar.Click, Sub() Guardar("PENDIENTE")
        AddHandler btnCerrar.Click, Sub() Me.Close()
        AddHandler grid.CellEndEdit, AddressOf grid_CellEndEdit
    End Sub

    ''' <summary>
    ''' A NULL estado counts as active, so such warehouses are listed too; each entry carries its id
    ''' through ComboItem.
    ''' </summary>
    Private Sub frmAjusteInventario_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try : HtmlString.FormBaccolor(Me) : Catch : End Try
        ' Almacenes activos.
        Dim ds As DataSet = BDTools.CargaDS("SELECT id, descripcion FROM tbl_almacenes WHERE IFNULL(estado,1)=1 ORDER BY descripcion")
        For Each r As DataRow In ds.Tables(0).Rows
            cboAlmacen.Items.Add(New ComboItem(r("descripcion").ToString(), Convert.ToInt32(r("id"))))
        Next
        ' With no active warehouse nothing is selected, and Guardar then stops with a warning.
        If cboAlmacen.Items.Count > 0 Then cboAlmacen.SelectedIndex = 0
        ' Guardar maps index 1 to "Ingreso" and any other index to "Salida", so this item order
        ' matters.
        cboClase.Items.AddRange(New Object() {"Salida (pérdida/merma)", "Ingreso (sobrante hallado)"})
        cboClase.SelectedIndex = 0
        cboMotivo.Items.AddRange(New Object() {"PERDIDA", "MERMA", "INVESTIGACION", "ROTURA", "VENCIMIENTO", "ROBO", "DIFERENCIA_CONTEO", "OTRO"})
        cboMotivo.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' The placeholder new row cannot be removed; the total is recomputed because the removed row's
    ''' Valor must stop counting.
    ''' </summary>
    Private Sub btnQuitar_Click(sender As Object, e As EventArgs)
        If grid.CurrentRow IsNot Nothing AndAlso Not grid.CurrentRow.IsNewRow Then
            grid.Rows.Remove(grid.CurrentRow)
            RecalcularTotal()
        End If
    End Sub

    ''' <summary>
    ''' Only the Articulo column triggers a lookup, but every edit recomputes the row and total, so
    ''' changing Cantidad or Costo updates Valor immediately.
    ''' </summary>
    Private Sub grid_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs)
        Try
            Dim row As DataGridViewRow = grid.Rows(e.RowIndex)
            If grid.Columns(e.ColumnIndex).Name = "Articulo" Then
                Dim texto As String = If(row.Cells("Articulo").Value, "").ToString().Trim()
                ' For "A100 — Tornillo" this yields "A100", so re-editing a cell already filled by
                ' a lookup resolves the same id; plain "A100" works as well.
                Dim idArt As String = texto.Split(New String() {" — "}, StringSplitOptions.None)(0).Trim()
                If idArt.Length > 0 Then
                    Dim desc As String = BuscarDatoArticulo("SELECT Descripcion FROM tbl_articulos WHERE id=@id", idArt)
                    ' An empty result means no matching item; the typed text stays and UM and
                    ' Costo are left as they were.
                    If desc IsNot Nothing AndAlso desc.Length > 0 Then
                        row.Cells("Articulo").Value = String.Format("{0} — {1}", idArt, desc)
                        Dim um As String = BuscarDatoArticulo("SELECT IFNULL(unidad_medida_base,UMedida) FROM tbl_articulos WHERE id=@id", idArt)
                        row.Cells("UM").Value = If(um, "").ToString()
                        ' Conversion.Val reads the invariant-culture text from BuscarDatoArticulo;
                        ' text that does not start with a number gives 0.
                        Dim costo As Double = Conversion.Val(BuscarDatoArticulo("SELECT fn_costo_real_articulo(@id)", idArt))
                        row.Cells("Costo").Value = costo.ToString()
                    End If
                End If
            End If
            RecalcularFila(row)
            RecalcularTotal()
        Catch ex As Exception
            EventLogHelper.LogError("frmAjusteInventario.grid_CellEndEdit", ex)
            MsgWarn("No se pudieron obtener los datos del artículo; revisa la unidad y el costo de la fila." & vbCrLf & ex.Message)
        End Try
    End Sub

    Private Function BuscarDatoArticulo(ByVal sql As String, ByVal idArt As String) As String
        Dim tx As MySqlTransaction = Nothing
        Try
            tx = DatabaseHelper.BeginTransaction()
            Dim valor As Object
            Using cmd As New MySqlCommand(sql, tx.Connection, tx)
                cmd.Parameters.AddWithValue("@id", idArt)
                valor = cmd.ExecuteScalar()
            End Using
            ' Clearing tx after commit tells the Finally block not to roll back; it rolls back
            ' only when an error struck before commit, and swallows rollback errors so the
            ' original exception propagates.
            DatabaseHelper.CommitTransaction(tx) : tx = Nothing
            If valor Is Nothing OrElse IsDBNull(valor) Then Return ""
            Return Convert.ToString(valor, Globalization.CultureInfo.InvariantCulture)
        Finally
            If tx IsNot Nothing Then
                Try
                    DatabaseHelper.RollbackTransaction(tx)
                Catch
                End Try
            End If
        End Try
    End Function

    ''' <summary>
    ''' Cells that are empty or do not parse count as zero; for example Cantidad 3 and Costo 12.5
    ''' give Valor 37.50, rounded to two decimals.
    ''' </summary>
    Private Sub RecalcularFila(row As DataGridViewRow)
        Dim cant As Decimal = DecOrZero(row.Cells("Cantidad").Value)
        Dim costo As Decimal = DecOrZero(row.Cells("Costo").Value)
        row.Cells("Valor").Value = (cant * costo).ToString("N2")
    End Sub

    ''' <summary>
    ''' Sums the rounded Valor text of every real row; Guardar does not use this label and
    ''' recomputes the total from quantity times cost.
    ''' </summary>
    Private Sub RecalcularTotal()
        Dim total As Decimal = 0
        For Each r As DataGridViewRow In grid.Rows
            If Not r.IsNewRow Then total += DecOrZero(r.Cells("Valor").Value)
        Next
        lblTotal.Text = String.Format("Valor del ajuste: S/ {0:N2}", total)
    End Sub

    Private Sub Guardar(ByVal estadoDestino As String)
        Dim idAlm As Integer = If(cboAlmacen.SelectedItem Is Nothing, 0, DirectCast(cboAlmacen.SelectedItem, ComboItem).Value)
        If idAlm <= 0 Then MsgWarn("Selecciona un almacén.") : Return
        ' The length is checked after trimming, so padding with spaces does not satisfy the
        ' ten-character minimum.
        If txtJustificacion.Text.Trim().Length < 10 Then MsgWarn("La justificación es obligatoria (mínimo 10 caracteres). Explica el motivo del ajuste.") : Return

        Dim clase As String = If(cboClase.SelectedIndex = 1, "Ingreso", "Salida")
        Dim motivo As String = cboMotivo.SelectedItem.ToString()
        ' Líneas con artículo y cantidad.
        Dim lineas As New List(Of ValueTuple(Of String, Decimal, Decimal))()
        For Each r As DataGridViewRow In grid.Rows
            If r.IsNewRow Then Continue For
            Dim texto As String = If(r.Cells("Articulo").Value, "").ToString().Trim()
            If texto.Length = 0 Then Continue For
            Dim idArt As String = texto.Split(New String() {" — "}, StringSplitOptions.None)(0).Trim()
            Dim cant As Decimal = DecOrZero(r.Cells("Cantidad").Value)
            ' Rows without an id, or with zero or negative quantity, are skipped silently; the
            ' direction of the adjustment comes from clase, not from the sign.
            If idArt.Length = 0 OrElse cant <= 0 Then Continue For
            lineas.Add(New ValueTuple(Of String, Decimal, Decimal)(idArt, cant, DecOrZero(r.Cells("Costo").Value)))
        Next
        If lineas.Count = 0 Then MsgWarn("Agrega al menos un artículo con cantidad mayor a cero.") : Return

        Dim valorTotal As Decimal = lineas.Sum(Function(l) l.Item2 * l.Item3)
        Dim tx As MySqlTransaction = Nothing
        Try
            tx = DatabaseHelper.BeginTransaction()
            ' For an existing adjustment the header is updated and all its detail rows are deleted
            ' then reinserted, so the stored lines always mirror the current grid.
            If _idAjuste > 0 Then
                DatabaseHelper.ExecuteNonQuery(tx, "UPDATE tbl_ajustes_inventario SET id_almacen=@alm, clase=@clase, motivo=@motivo, justificacion=@just, estado=@estado, solicitante=@sol, valor_total=@total WHERE id=@id",
                    New MySqlParameter() {
                        New MySqlParameter("@alm", idAlm), New MySqlParameter("@clase", clase), New MySqlParameter("@motivo", motivo),
                        New MySqlParameter("@just", txtJustificacion.Text.Trim()), New MySqlParameter("@estado", estadoDestino),
                        New MySqlParameter("@sol", BDTools._usuarioLogueado), New MySqlParameter("@total", valorTotal), New MySqlParameter("@id", _idAjuste)})
                DatabaseHelper.ExecuteNonQuery(tx, "DELETE FROM tbl_ajustes_inventario_detalle WHERE id_ajuste=@aj", New MySqlParameter() {New MySqlParameter("@aj", _idAjuste)})
            Else
            DatabaseHelper.ExecuteNonQuery(tx, "INSERT INTO tbl_ajustes_inventario (id_almacen, clase, motivo, justificacion, estado, solicitante, valor_total) VALUES (@alm,@clase,@motivo,@just,@estado,@sol,@total)",
                New MySqlParameter() {
                    New MySqlParameter("@alm", idAlm), New MySqlParameter("@clase", clase), New MySqlParameter("@motivo", motivo),
                    New MySqlParameter("@just", txtJustificacion.Text.Trim()), New MySqlParameter("@estado", estadoDestino),
                    New MySqlParameter("@sol", BDTools._usuarioLogueado), New MySqlParameter("@total", valorTotal)})
            End If
            ' LAST_INSERT_ID is read inside the same transaction, so it returns the id generated
            ' by the header INSERT just executed; it is only queried for a new adjustment.
            Dim idAj As Integer = If(_idAjuste > 0, _idAjuste, Convert.ToInt32(DatabaseHelper.ExecuteScalar(tx, "SELECT LAST_INSERT_ID()")))
            Dim sec As Integer = 0
            For Each l In lineas
                sec += 1
                DatabaseHelper.ExecuteNonQuery(tx, "INSERT INTO tbl_ajustes_inventario_detalle (id_ajuste,sec,id_articulo,cantidad,costo_unit,valor) VALUES (@aj,@sec,@art,@cant,@costo,@valor)",
                    New MySqlParameter() {
                        New MySqlParameter("@aj", idAj), New MySqlParameter("@sec", sec), New MySqlParameter("@art", l.Item1),
                        New MySqlParameter("@cant", l.Item2), New MySqlParameter("@costo", l.Item3),
                        New MySqlParameter("@valor", l.Item2 * l.Item3)})
            Next
            ' Clearing tx keeps the Catch block from rolling back an already committed transaction
            ' if showing the message fails.
            DatabaseHelper.CommitTransaction(tx) : tx = Nothing
            ' A later call to Guardar updates the adjustment whose id is stored here
            ' instead of inserting a new header.
            _idAjuste = idAj
            Dim msg As String = If(estadoDestino = "PENDIENTE",
                String.Format("Ajuste #{0} enviado a aprobación. Un aprobador de inventario debe autorizarlo para que impacte el stock.", idAj),
                String.Format("Ajuste #{0} guardado como borrador.", idAj))
            MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, msg, MessageBoxEffects.MessageType.Hability)
            ' A draft leaves the form open for further edits; a sent adjustment closes it.
            If estadoDestino = "PENDIENTE" Then Me.Close()
        Catch ex As Exception
            ' Rollback errors are swallowed so the original exception is the one logged and shown.
            Try
                If tx IsNot Nothing Then DatabaseHelper.RollbackTransaction(tx)
            Catch
            End Try
            EventLogHelper.LogError("frmAjusteInventario.Guardar", ex)
            MessageBox.Show("No se pudo guardar el ajuste:" & vbCrLf & ex.Message, "NANO Invoice", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub MsgWarn(ByVal t As String)
        MessageBoxEffects.ShowMessageToolsTrip(Main.LblMensaje, t, MessageBoxEffects.MessageType.Warning)
    End Sub

    ''' <summary>
    ''' Null and DBNull give 0; otherwise it returns whatever d holds after TryParseImporte,
    ''' starting from 0, and the parse call's own result is ignored.
    ''' </summary>
    Private Function DecOrZero(ByVal v As Object) As Decimal
        If v Is Nothing OrElse IsDBNull(v) Then Return 0D
        Dim d As Decimal = 0D
        ResumenHelper.TryParseImporte(v.ToString(), d)
        Return d
    End Function

    Private Function NuevoLbl(ByVal t As String, ByVal x As Integer, ByVal y As Integer) As System.Windows.Forms.Label
        Return New System.Windows.Forms.Label With {.Text = t, .Location = New System.Drawing.Point(x, y), .AutoSize = True}
    End Function

    ''' <summary>
    ''' Pairs a warehouse description with its id; the ToString override is what the combo displays,
    ''' and Guardar casts SelectedItem back to read Value.
    ''' </summary>
    Private Class ComboItem
        Public Property Text As String
        Public Property Value As Integer
        Sub New(ByVal t As String, ByVal v As Integer)
            Text = t : Value = v
        End Sub
        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

End Class
